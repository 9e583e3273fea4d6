/*
 * Places one wale segment in space. WaleSectionTag names its cross-section, the transform holds
 * its start point and azimuth, and Dimension holds length, width and height. Connection tags for
 * each end and for the wall default to "NONE".
 */
using System;
using ValriLix;
using ValriLix.sMath;
using ValriLix.CadStructures;

namespace MitaRen
{
    public partial class WaleSegmentDx : DeepExEntity
    {
        public string WaleSectionTag = "";
        public int Type = 0;
        public double AngleStartHor = 0.0;
        public double AngleStartVer = 0.0;
        public double AngleEndHor = 0.0;
        public double AngleEndVer = 0.0;
        public int ConnectionTypeStart = 0;
        public int ConnectionTypeEnd = 0;
        public string ConnectionTagStart = "NONE";
        public string ConnectionTagEnd = "NONE";
        public string ConnectionTagWall = "NONE";
        public ComponentCollectionDx Components = new ComponentCollectionDx();
        public Vertex Dimension = new Vertex(1.0, 0.5, 10.0);


        /// <summary>
        /// Uses the same mapping as the support setup. The position is copied and the azimuth goes
        /// into Rotation.x. Length goes to x, width to y and height to z, although height comes
        /// before width in the arguments.
        /// </summary>
        public void SetupByNodesAndAzimuth(Vertex startPoint, double azimuth, double length, double height, double width)
        {
            Transform.Position = new Vertex(startPoint.x, startPoint.y, startPoint.z);
            Transform.Rotation = new ObjectRotation(azimuth, 0, 0);
            Dimension.x = length;
            Dimension.y = width;
            Dimension.z = height;
        }      
    }
}
