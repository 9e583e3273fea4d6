using System;
using System.Collections.Generic;
using ValriLix.sMath;

namespace ValriLix.Dtm
{
    public partial class sDtm
    {
        /// <summary>
        /// The longest triangle edge in plan. A point inside a triangle lies within this distance
        /// of each of its corners, so it is a safe search range. 0 with no triangles.
        /// </summary>
        public double VertexSearchRange
        {
            get
            {
                double max = 0;
                foreach (var t in triangleDictionary.Values)
                    for (int i = 0; i < 3; i++)
                    {
                        sDtmVertexL a = terrainPoints[t.vertexIndex(i)], b = terrainPoints[t.vertexIndex(i + 1)];
                        max = Math.Max(max, Math.Sqrt((a.x - b.x) * (a.x - b.x) + (a.y - b.y) * (a.y - b.y)));
                    }
                return max;
            }
        }

        /// <summary>
        /// Triangles that contain p in plan. Triangles whose first corner is farther than range
        /// from p on either axis are skipped; a range of 0 or less checks them all. With
        /// includingEdges a point on an edge or corner matches every triangle sharing it.
        /// </summary>
        public List<sDtmTriangleL> FindTriangleContainingPointInRange(sDtmVertexL p, bool includingEdges, double range)
        {
            var result = new List<sDtmTriangleL>();
            double[] pt = { p.x, p.y };
            foreach (var t in triangleDictionary.Values)
            {
                sDtmVertexL a = terrainPoints[t.v0], b = terrainPoints[t.v1], c = terrainPoints[t.v2];
                if (range > 0 && (Math.Abs(a.x - p.x) > range || Math.Abs(a.y - p.y) > range)) continue;
                if (CalculationsPolygon.PointInTriangle(pt, new[] { a.x, a.y }, new[] { b.x, b.y }, new[] { c.x, c.y }, includingEdges))
                    result.Add(t);
            }
            return result;
        }
    }
}
