using System.Collections.Generic;

namespace MitaRen
{
    /// <summary>
    /// A network of tunnel (utility) lines; each line is a chain of nodes carrying the cross
    /// sections cut at that node.
    /// </summary>
    public class TunnelNetworkDx : DeepExEntity
    {
        public List<TunnelLineDx> TunnelLines = new List<TunnelLineDx>();

        /// <summary>
        /// Makes the first node the network's reference: Transform.Position takes its position
        /// and every node position becomes relative to it, so moving the network moves all its
        /// lines. Does nothing for a network without nodes.
        /// </summary>
        public void SetPositionReference()
        {
            Vertex reference = null;
            foreach (TunnelLineDx line in TunnelLines)
                foreach (TunnelNodeDx node in line.tunnelNodes)
                {
                    if (reference == null) reference = Transform.Position + node.Position;
                    node.Position = Transform.Position + node.Position - reference;
                }
            if (reference != null) Transform.Position = reference;
        }
    }

    public class TunnelLineDx : DeepExEntity
    {
        public List<TunnelNodeDx> tunnelNodes = new List<TunnelNodeDx>();
    }

    public class TunnelNodeDx
    {
        public Vertex Position = new Vertex();
        public List<TunnelExtractedSection> extractedSectionList = new List<TunnelExtractedSection>();
    }

    /// <summary>
    /// A tunnel cross section: outer outline and the openings cut in it.
    /// </summary>
    public class TunnelExtractedSection
    {
        public Polyline3D OuterPerimeter = new Polyline3D();
        public List<Polyline3D> InnerPerimeters = new List<Polyline3D>();
    }
}
