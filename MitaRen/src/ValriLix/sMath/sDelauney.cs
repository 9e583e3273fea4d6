using System;
using System.Collections.Generic;
using ValriLix.Dtm;

namespace ValriLix.sMath
{
    /// <summary>
    /// Plan Delaunay triangulation by incremental insertion (Bowyer-Watson). Vertex numbers are
    /// positions in the imported list; the three corners of the enclosing super triangle take the
    /// numbers Count, Count+1 and Count+2, so triangles that use them lie outside the hull.
    /// triangles[0..maxTriangles] are counterclockwise.
    /// </summary>
    public class sDelauney
    {
        public struct dTriangle
        {
            public long v0;
            public long v1;
            public long v2;
        }

        public dTriangle[] triangles = new dTriangle[0];
        /// <summary>
        /// Index of the last triangle, so -1 when there are none.
        /// </summary>
        public int maxTriangles = -1;

        private List<double[]> points = new List<double[]>();

        public void ImportTerrainFromVertexL(List<sDtmVertexL> vertexList)
        {
            points.Clear();
            foreach (var v in vertexList) points.Add(new double[] { v.x, v.y });
        }

        private class Tri
        {
            public int a, b, c;
            public double cx, cy, r2;
            public bool complete;
        }

        public void Triangulate()
        {
            int n = points.Count;
            triangles = new dTriangle[0];
            maxTriangles = -1;
            if (n < 3) return;

            var pts = new List<double[]>(points);
            double minX = double.MaxValue, minY = double.MaxValue, maxX = double.MinValue, maxY = double.MinValue;
            foreach (var p in pts)
            {
                minX = Math.Min(minX, p[0]); maxX = Math.Max(maxX, p[0]);
                minY = Math.Min(minY, p[1]); maxY = Math.Max(maxY, p[1]);
            }
            double d = Math.Max(Math.Max(maxX - minX, maxY - minY), 1e-9) * 20, mx = (minX + maxX) / 2, my = (minY + maxY) / 2;
            pts.Add(new[] { mx - d, my - d });
            pts.Add(new[] { mx + d, my - d });
            pts.Add(new[] { mx, my + d });

            // Inserting in order of x lets a triangle be closed for good once the sweep has
            // passed its circumcircle.
            var order = new List<int>();
            for (int i = 0; i < n; i++) order.Add(i);
            order.Sort((i, j) => pts[i][0] != pts[j][0] ? pts[i][0].CompareTo(pts[j][0]) : pts[i][1].CompareTo(pts[j][1]));

            var open = new List<Tri> { MakeTri(pts, n, n + 1, n + 2) };
            var done = new List<Tri>();
            double tol = 1e-12 * d;
            int prev = -1;
            foreach (int ip in order)
            {
                double px = pts[ip][0], py = pts[ip][1];
                // A repeated point would only add zero-area triangles, so it is skipped.
                if (prev >= 0 && Math.Abs(pts[prev][0] - px) <= tol && Math.Abs(pts[prev][1] - py) <= tol) continue;
                prev = ip;

                var edges = new Dictionary<long, int[]>();
                for (int j = open.Count - 1; j >= 0; j--)
                {
                    Tri t = open[j];
                    double dx = px - t.cx, dy = py - t.cy;
                    if (dx > 0 && dx * dx > t.r2)
                    {
                        done.Add(t);
                        open.RemoveAt(j);
                        continue;
                    }
                    if (dx * dx + dy * dy > t.r2) continue;
                    ToggleEdge(edges, t.a, t.b);
                    ToggleEdge(edges, t.b, t.c);
                    ToggleEdge(edges, t.c, t.a);
                    open.RemoveAt(j);
                }
                // Edges seen twice were shared by two removed triangles and are gone; the rest
                // bound the cavity and are joined to the new point.
                foreach (var e in edges.Values) open.Add(MakeTri(pts, e[0], e[1], ip));
            }
            done.AddRange(open);

            var result = new List<dTriangle>();
            foreach (var t in done) result.Add(new dTriangle { v0 = t.a, v1 = t.b, v2 = t.c });
            triangles = result.ToArray();
            maxTriangles = triangles.Length - 1;
        }

        private static void ToggleEdge(Dictionary<long, int[]> edges, int a, int b)
        {
            long key = a < b ? ((long)a << 32) | (uint)b : ((long)b << 32) | (uint)a;
            if (!edges.Remove(key)) edges.Add(key, new[] { a, b });
        }

        private static Tri MakeTri(List<double[]> pts, int a, int b, int c)
        {
            double ax = pts[a][0], ay = pts[a][1], bx = pts[b][0], by = pts[b][1], cx = pts[c][0], cy = pts[c][1];
            double det = (bx - ax) * (cy - ay) - (by - ay) * (cx - ax);
            if (det < 0) { int s = b; b = c; c = s; double sx = bx, sy = by; bx = cx; by = cy; cx = sx; cy = sy; det = -det; }
            var t = new Tri { a = a, b = b, c = c };
            if (det == 0)
            {
                // Collinear corners: an endless circumcircle, so the triangle is always replaced.
                t.cx = (ax + bx + cx) / 3; t.cy = (ay + by + cy) / 3; t.r2 = double.MaxValue;
                return t;
            }
            double a2 = ax * ax + ay * ay, b2 = bx * bx + by * by, c2 = cx * cx + cy * cy, D = 2 * ((bx - ax) * (cy - ay) - (by - ay) * (cx - ax));
            t.cx = ((b2 - a2) * (cy - ay) - (c2 - a2) * (by - ay)) / D;
            t.cy = ((c2 - a2) * (bx - ax) - (b2 - a2) * (cx - ax)) / D;
            t.r2 = (ax - t.cx) * (ax - t.cx) + (ay - t.cy) * (ay - t.cy);
            return t;
        }
    }
}
