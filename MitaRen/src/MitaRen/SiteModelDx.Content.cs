using System.Collections.Generic;
using ValriLix;
using ValriLix.Entities;
using static MitaRen.DeepExProject;

namespace MitaRen
{
    /// <summary>
    /// Survey points, soils and borings, tunnels and result graphs of a site model.
    /// </summary>
    public partial class SiteModelDx
    {
        public List<TopoPointCollection> PointCollections = new List<TopoPointCollection>();
        public List<SoilTypeDx> SoilTypesList = new List<SoilTypeDx>();
        public List<BoringDx> BoringsList = new List<BoringDx>();
        public List<TunnelNetworkDx> TunnelNetworksList = new List<TunnelNetworkDx>();
        public List<GraphDx> ResultGraphsList = new List<GraphDx>();

        /// <summary>
        /// Adds the points as a new collection, which becomes the active one.
        /// </summary>
        public void AddTopoPointCollection(List<sTopoPoint> points)
        {
            TopoPointCollection c = new TopoPointCollection();
            c.AddTopoPoints(points);
            PointCollections.Add(c);
        }

        /// <summary>
        /// The last added collection, or null when there is none.
        /// </summary>
        public TopoPointCollection ActivePoints()
        {
            return PointCollections.Count > 0 ? PointCollections[PointCollections.Count - 1] : null;
        }

        /// <summary>
        /// Soil tags are unique; a duplicate throws and leaves the list unchanged.
        /// </summary>
        public void AddSoil(SoilTypeDx soil)
        {
            if (SoilTypesList.Exists(s => s.Tag == soil.Tag)) throw new DuplicateDefinitionException("Duplicate Soil Type Definition");
            SoilTypesList.Add(soil);
        }

        public void AddBoring(BoringDx boring)
        {
            if (BoringsList.Exists(b => b.Tag == boring.Tag)) throw new DuplicateDefinitionException("Duplicate Boring Definition");
            BoringsList.Add(boring);
        }

        public void ResetBorings()
        {
            BoringsList.Clear();
        }

        public void AddTunnelNetwork(TunnelNetworkDx network)
        {
            if (TunnelNetworksList.Exists(t => t.Tag == network.Tag)) throw new DuplicateDefinitionException("Duplicate Tunnel Network Definition");
            TunnelNetworksList.Add(network);
        }

        public void ResetTunnels()
        {
            TunnelNetworksList.Clear();
        }

        public void AddResultsGraph(GraphDx graph)
        {
            if (ResultGraphsList.Exists(g => g.Tag == graph.Tag)) throw new DuplicateDefinitionException("Duplicate Results Graph Definition");
            ResultGraphsList.Add(graph);
        }

        public void ResetResultGraphs()
        {
            ResultGraphsList.Clear();
        }

        /// <summary>
        /// Signed turn from this wale to the next, in -180 to 180 degrees: 0 for a straight run
        /// or no wale at the end, 90 for a square corner turning one way and -90 the other.
        /// </summary>
        public double GetWaleAngleToNextNormalized(WaleSegmentDx w)
        {
            return Utilities.Calculations.NormalizeAngleMinus180to180(GetWaleAngleToNext(w) - 180.0);
        }

        public double GetWaleAngleFromPreviousNormalized(WaleSegmentDx w)
        {
            return Utilities.Calculations.NormalizeAngleMinus180to180(GetWaleAngleFromPrevious(w) - 180.0);
        }
    }
}
