// Stand-in for GMap.NET's core types (GMap.NET namespace and GMap.NET.MapProviders): geographic
// and pixel points, the shared access-mode setting and the map providers. No online service is
// reached: providers only carry their name, and the geocoder answers that it is unavailable.
using System.Collections.Generic;

namespace GMap.NET
{
    public struct PointLatLng
    {
        public PointLatLng(double lat, double lng) { Lat = lat; Lng = lng; }
        public double Lat { get; set; }
        public double Lng { get; set; }
        public override string ToString() => $"{{Lat={Lat}, Lng={Lng}}}";
    }

    public struct GPoint
    {
        public GPoint(long x, long y) { X = x; Y = y; }
        public long X { get; set; }
        public long Y { get; set; }
        public override string ToString() => $"{{X={X}, Y={Y}}}";
    }

    /// <summary>Where tiles may come from; kept only (this stand-in loads no tiles).</summary>
    public enum AccessMode { ServerOnly, ServerAndCache, CacheOnly }

    public enum MouseWheelZoomType { MousePositionAndCenter, MousePositionWithoutCenter, ViewCenter }

    public enum GeoCoderStatusCode { Unknown, OK, NoResult, ServiceUnavailable }

    /// <summary>Process-wide map settings.</summary>
    public class GMaps
    {
        public static GMaps Instance { get; } = new GMaps();
        public AccessMode Mode { get; set; } = AccessMode.ServerAndCache;
    }
}

namespace GMap.NET.MapProviders
{
    /// <summary>A named map source. Geocoding needs the online service, which is not reachable.</summary>
    public class GMapProvider
    {
        internal GMapProvider(string name) { Name = name; }
        public string Name { get; }
        public PointLatLng? GetPoint(string keywords, out GeoCoderStatusCode status)
        {
            status = GeoCoderStatusCode.ServiceUnavailable;
            return null;
        }
        public override string ToString() => Name;
    }

    public static class GMapProviders
    {
        public static readonly GMapProvider GoogleMap = new GMapProvider("GoogleMap");
        public static readonly GMapProvider GoogleSatelliteMap = new GMapProvider("GoogleSatelliteMap");
        public static readonly GMapProvider GoogleTerrainMap = new GMapProvider("GoogleTerrainMap");
        public static readonly GMapProvider OpenStreet4UMap = new GMapProvider("OpenStreet4UMap");
        static readonly List<GMapProvider> All = new List<GMapProvider> { GoogleMap, GoogleSatelliteMap, GoogleTerrainMap, OpenStreet4UMap };

        /// <summary>The provider of that name, or null.</summary>
        public static GMapProvider TryGetProvider(string name) => All.Find(p => p.Name == name);
    }
}
