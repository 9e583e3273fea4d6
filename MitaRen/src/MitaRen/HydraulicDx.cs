using System;
using System.Collections.Generic;

namespace MitaRen
{
    /// <summary>
    /// A part of a hydraulic strut or wale along its axis. Length is the part's own length and
    /// LengthFull the full stroke of a telescopic part; with usePosition, Transform.Position.x
    /// is its distance from the element start.
    /// </summary>
    public class HydraulicComponentDx : FlexibleComponentDx
    {
        public int Type;
        public double Length;
        public double LengthFull;
        public bool isReverse;
        public bool usePosition;
    }

    /// <summary>
    /// End plate connection of a hydraulic strut.
    /// </summary>
    public class StrutConnector
    {
        public string Id;
        public int Type;
        public double tP;
        public double D;
        public double B;
        public int PlateCountStrut;
        public int PlateCountWall;
    }

    public partial class HydraulicSectionDx
    {
        public BeamSectionDx BeamMain;
        public BeamSectionDx BeamInner;
        public BeamSectionDx BeamOuter;
        public BeamSectionDx BeamTransition;
        public StrutConnector ConnectorStart;
        public StrutConnector ConnectorEnd;

        /// <summary>
        /// The widest of the four beams across the element: flange width, or depth when the
        /// section is turned (rotated). 0 when no beam is set.
        /// </summary>
        public double GetMaxWidth(bool rotated)
        {
            double max = 0;
            foreach (BeamSectionDx b in new[] { BeamMain, BeamInner, BeamOuter, BeamTransition })
                if (b != null) max = Math.Max(max, rotated ? b.H : b.Bf);
            return max;
        }
    }

    public partial class ComponentCollectionDx
    {
        /// <summary>
        /// The hydraulic parts in list order. The items are the collection's own, not copies.
        /// </summary>
        public List<HydraulicComponentDx> GetHydraulicComponents()
        {
            return Utilities.GetSpecificTypesFromBaseList<HydraulicComponentDx, FlexibleComponentDx>(ref this.ComponentList);
        }
    }

    public partial class SupportDx
    {
        public bool isHydraulic = false;
    }

    public partial class WaleSegmentDx
    {
        /// <summary>
        /// Set backs of the ends where the wale butts against a neighbouring wale.
        /// </summary>
        public double OffsetStart = 0.0;
        public double OffsetEnd = 0.0;
        /// <summary>
        /// Section turned by Transform.Rotation.z, with width and height swapped in Dimension.
        /// </summary>
        public bool isRotated = false;

        /// <summary>
        /// Depth of the wale (Dimension.z) measured across a cut at angleDeg from square, as
        /// GenerateWaleBeam takes it: 0.6 at 60 degrees gives 1.2.
        /// </summary>
        public double GetAngledWidth(double angleDeg)
        {
            return Dimension.z / Math.Abs(Math.Cos(ValriLix.Util.DegToRad(angleDeg)));
        }
    }
}
