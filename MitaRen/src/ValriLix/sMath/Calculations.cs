using System;

namespace ValriLix.sMath
{
    /// <summary>
    /// Survey computations. Azimuths are measured from +y clockwise, in radians.
    /// </summary>
    public static class CoGo
    {
        /// <summary>
        /// First fundamental problem: the point at distance dist from p along azimuth az. From
        /// (0,0), az = PI/2 and dist 2 give (2,0).
        /// </summary>
        public static double[] ThemeliodesA(double[] p, double az, double dist)
        {
            return new double[] { p[0] + dist * Math.Sin(az), p[1] + dist * Math.Cos(az) };
        }
    }

    /// <summary>
    /// Plan line helpers on {x, y[, z]} arrays.
    /// </summary>
    public static class CalculationsLine
    {
        public static double[] GetMidPoint(double[] a, double[] b)
        {
            int n = Math.Min(a.Length, b.Length);
            double[] m = new double[n];
            for (int i = 0; i < n; i++) m[i] = (a[i] + b[i]) / 2.0;
            return m;
        }

        /// <summary>
        /// Side of p against the line a-b: 1 left, -1 right, 0 on the line (within a tolerance
        /// scaled to the segment length).
        /// </summary>
        public static int WhichSide(double[] p, double[] a, double[] b)
        {
            double cross = (b[0] - a[0]) * (p[1] - a[1]) - (p[0] - a[0]) * (b[1] - a[1]);
            double scale = Math.Abs(b[0] - a[0]) + Math.Abs(b[1] - a[1]);
            if (Math.Abs(cross) <= 1e-12 * (scale * scale + 1e-300)) return 0;
            return cross > 0 ? 1 : -1;
        }
    }

    /// <summary>
    /// Plan polygon helpers on {x, y[, z]} arrays.
    /// </summary>
    public static class CalculationsPolygon
    {
        /// <summary>
        /// Weights of a, b and c for p; they sum to 1 and are all in [0,1] inside the triangle. A
        /// degenerate triangle gives {1,0,0}.
        /// </summary>
        public static double[] BarycentricCoordsTriangle(double[] p, double[] a, double[] b, double[] c)
        {
            double det = (b[1] - c[1]) * (a[0] - c[0]) + (c[0] - b[0]) * (a[1] - c[1]);
            if (det == 0) return new double[] { 1, 0, 0 };
            double l1 = ((b[1] - c[1]) * (p[0] - c[0]) + (c[0] - b[0]) * (p[1] - c[1])) / det;
            double l2 = ((c[1] - a[1]) * (p[0] - c[0]) + (a[0] - c[0]) * (p[1] - c[1])) / det;
            return new double[] { l1, l2, 1 - l1 - l2 };
        }

        /// <summary>
        /// True when p is inside the triangle; a point on an edge counts only with includeEdges.
        /// </summary>
        public static bool PointInTriangle(double[] p, double[] a, double[] b, double[] c, bool includeEdges)
        {
            int s1 = CalculationsLine.WhichSide(p, a, b);
            int s2 = CalculationsLine.WhichSide(p, b, c);
            int s3 = CalculationsLine.WhichSide(p, c, a);
            bool hasNeg = s1 < 0 || s2 < 0 || s3 < 0;
            bool hasPos = s1 > 0 || s2 > 0 || s3 > 0;
            if (hasNeg && hasPos) return false;
            if (s1 == 0 || s2 == 0 || s3 == 0) return includeEdges && (hasNeg || hasPos);
            return true;
        }
    }
}
