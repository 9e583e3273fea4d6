using System;
using System.Collections.Generic;
using ValriLix.Entities;

namespace ValriLix.Projections
{
    /// <summary>
    /// Coordinate conversion between EPSG systems on the WGS 84 ellipsoid: 4326 (geographic,
    /// in EPSG axis order, so x is the latitude and y the longitude, in degrees) and the UTM
    /// zones 32601-32660 (north) and 32701-32760 (south), easting in x and northing in y.
    /// NAD83 UTM zones 26901-26923 are taken as on WGS 84 (they differ by about a metre).
    /// Transverse Mercator by the series of Snyder (USGS PP 1395), millimetre-exact in a zone.
    /// </summary>
    public static class Reprojection
    {
        const double A = 6378137.0, F = 1 / 298.257223563, K0 = 0.9996;
        static readonly double E2 = F * (2 - F), EP2 = E2 / (1 - E2);

        /// <summary>
        /// Returns new points in the same order, keeping names and z. An unknown code throws
        /// NotSupportedException.
        /// </summary>
        public static List<sTopoPoint> ReprojectListFromCodes(List<sTopoPoint> points, int fromEpsg, int toEpsg)
        {
            var res = new List<sTopoPoint>();
            foreach (var p in points)
            {
                double lat, lon, x, y;
                ToGeographic(fromEpsg, p.x, p.y, out lat, out lon);
                FromGeographic(toEpsg, lat, lon, out x, out y);
                res.Add(new sTopoPoint { Name = p.Name, x = x, y = y, z = p.z });
            }
            return res;
        }

        static void Zone(int epsg, out int zone, out bool south)
        {
            zone = 0; south = false;
            if (epsg > 32600 && epsg <= 32660) zone = epsg - 32600;
            else if (epsg > 32700 && epsg <= 32760) { zone = epsg - 32700; south = true; }
            else if (epsg > 26900 && epsg <= 26923) zone = epsg - 26900;
            else if (epsg != 4326) throw new NotSupportedException("EPSG:" + epsg + " is not supported");
        }

        static void ToGeographic(int epsg, double x, double y, out double lat, out double lon)
        {
            int zone; bool south;
            Zone(epsg, out zone, out south);
            if (zone == 0) { lat = x; lon = y; return; }
            double e4 = E2 * E2, e6 = e4 * E2, e1 = (1 - Math.Sqrt(1 - E2)) / (1 + Math.Sqrt(1 - E2));
            double mu = (y - (south ? 10000000.0 : 0)) / K0 / (A * (1 - E2 / 4 - 3 * e4 / 64 - 5 * e6 / 256));
            double p1 = mu + (3 * e1 / 2 - 27 * Math.Pow(e1, 3) / 32) * Math.Sin(2 * mu) + (21 * e1 * e1 / 16 - 55 * Math.Pow(e1, 4) / 32) * Math.Sin(4 * mu)
                + 151 * Math.Pow(e1, 3) / 96 * Math.Sin(6 * mu) + 1097 * Math.Pow(e1, 4) / 512 * Math.Sin(8 * mu);
            double s = Math.Sin(p1), c = Math.Cos(p1), t = Math.Tan(p1) * Math.Tan(p1), cc = EP2 * c * c;
            double n = A / Math.Sqrt(1 - E2 * s * s), r = A * (1 - E2) / Math.Pow(1 - E2 * s * s, 1.5), d = (x - 500000.0) / (n * K0);
            lat = p1 - n * Math.Tan(p1) / r * (d * d / 2 - (5 + 3 * t + 10 * cc - 4 * cc * cc - 9 * EP2) * Math.Pow(d, 4) / 24
                + (61 + 90 * t + 298 * cc + 45 * t * t - 252 * EP2 - 3 * cc * cc) * Math.Pow(d, 6) / 720);
            lon = (d - (1 + 2 * t + cc) * Math.Pow(d, 3) / 6 + (5 - 2 * cc + 28 * t - 3 * cc * cc + 8 * EP2 + 24 * t * t) * Math.Pow(d, 5) / 120) / c;
            lat = Util.RadToDeg(lat);
            lon = zone * 6 - 183 + Util.RadToDeg(lon);
        }

        static void FromGeographic(int epsg, double lat, double lon, out double x, out double y)
        {
            int zone; bool south;
            Zone(epsg, out zone, out south);
            if (zone == 0) { x = lat; y = lon; return; }
            double e4 = E2 * E2, e6 = e4 * E2, p = Util.DegToRad(lat);
            double s = Math.Sin(p), c = Math.Cos(p), t = Math.Tan(p) * Math.Tan(p), cc = EP2 * c * c;
            double n = A / Math.Sqrt(1 - E2 * s * s), a = c * Util.DegToRad(lon - (zone * 6 - 183));
            double m = A * ((1 - E2 / 4 - 3 * e4 / 64 - 5 * e6 / 256) * p - (3 * E2 / 8 + 3 * e4 / 32 + 45 * e6 / 1024) * Math.Sin(2 * p)
                + (15 * e4 / 256 + 45 * e6 / 1024) * Math.Sin(4 * p) - 35 * e6 / 3072 * Math.Sin(6 * p));
            x = 500000.0 + K0 * n * (a + (1 - t + cc) * Math.Pow(a, 3) / 6 + (5 - 18 * t + t * t + 72 * cc - 58 * EP2) * Math.Pow(a, 5) / 120);
            y = K0 * (m + n * Math.Tan(p) * (a * a / 2 + (5 - t + 9 * cc + 4 * cc * cc) * Math.Pow(a, 4) / 24
                + (61 - 58 * t + t * t + 600 * cc - 330 * EP2) * Math.Pow(a, 6) / 720)) + (south ? 10000000.0 : 0);
        }
    }
}
