using System.Collections.Generic;
using ValriLix.Entities;

namespace ValriLix.Dtm
{
    /// <summary>
    /// Building surface mesh, kept twice: in geographic coordinates and in project coordinates,
    /// with triangles that index both lists.
    /// </summary>
    public class sMeshBuilding
    {
        public List<sDtmVertexL> vertexGeoCoordList = new List<sDtmVertexL>();
        public List<sDtmVertexL> vertexList = new List<sDtmVertexL>();
        public List<sBuildingMeshTriangleL> triangleList = new List<sBuildingMeshTriangleL>();
    }

    /// <summary>
    /// Mesh triangle with the values at its three corners (H, Q, colour), its kind and its normal.
    /// </summary>
    public class sBuildingMeshTriangleL : sDtmTriangleL
    {
        public double H1, H2, H3;
        public double Q1, Q2, Q3;
        public double Color1, Color2, Color3;
        public int Type;
        public sVector3 Normal = new sVector3();
    }

    /// <summary>
    /// Triangulations of point sets whose layout is known in advance.
    /// </summary>
    public static class sExternalTriangulators
    {
        /// <summary>
        /// Points laid out row by row, rowPoints to a row: each grid cell gives two triangles
        /// (counterclockwise). Vertex ids are list positions; points past the last full row are
        /// kept as vertices but not triangulated.
        /// </summary>
        public static sDtmLite TriangulatePointGrid(List<sTopoPoint> points, int rowPoints)
        {
            var lite = new sDtmLite();
            for (int i = 0; i < points.Count; i++)
                lite.vertexList.Add(new sDtmVertexL { x = points[i].x, y = points[i].y, z = points[i].z, id = i, Name = points[i].Name });
            int rows = rowPoints > 1 ? points.Count / rowPoints : 0;
            for (int r = 0; r < rows - 1; r++)
                for (int c = 0; c < rowPoints - 1; c++)
                {
                    int i = r * rowPoints + c;
                    lite.triangleList.Add(new sDtmTriangleL { v0 = i, v1 = i + 1, v2 = i + rowPoints + 1, id = lite.triangleList.Count, isActive = true });
                    lite.triangleList.Add(new sDtmTriangleL { v0 = i, v1 = i + rowPoints + 1, v2 = i + rowPoints, id = lite.triangleList.Count, isActive = true });
                }
            lite.normalizeTriangles(false);
            return lite;
        }
    }
}
