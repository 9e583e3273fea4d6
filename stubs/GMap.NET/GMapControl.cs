// Stand-in for GMap.NET.WindowsForms (GMapControl, overlays, markers). A plain WinForms control
// with no map tiles: it fills its area with EmptyTileColor, draws the markers of its overlays and
// then raises Paint for the caller's drawing. Position is the control centre; pixel conversion
// uses 256-pixel Web Mercator tiles at the current zoom. The map pans by dragging with DragButton
// and zooms with the mouse wheel.
using System;
using System.Collections.ObjectModel;
using System.Drawing;
using System.Windows.Forms;
using GMap.NET.MapProviders;

namespace GMap.NET.WindowsForms
{
    public enum HelperLineOptions { DontShow, ShowAlways, ShowOnModifierKey }
    public enum ScaleModes { Integer, Fractional }

    public class GMapMarker
    {
        public GMapMarker(PointLatLng pos) { Position = pos; }
        public PointLatLng Position { get; set; }
        public string ToolTipText { get; set; }
    }

    /// <summary>
    /// Holds markers alone; GMap.NET's overlay also carries routes and polygons, so PolygonsEnabled
    /// and RoutesEnabled act on nothing here.
    /// </summary>
    public class GMapOverlay
    {
        public GMapOverlay(string id) { Id = id; }
        public string Id { get; }
        public ObservableCollection<GMapMarker> Markers { get; } = new ObservableCollection<GMapMarker>();
    }

    public class GMapControl : UserControl
    {
        PointLatLng position;
        double zoom;
        Point? dragFrom;

        public GMapControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
            // Only changes to the Overlays list repaint here; a marker added to an existing
            // overlay shows at the next repaint, whereas GMap.NET's overlays refresh the control
            // themselves.
            Overlays.CollectionChanged += (s, e) => Invalidate();
        }

        public ObservableCollection<GMapOverlay> Overlays { get; } = new ObservableCollection<GMapOverlay>();
        public GMapProvider MapProvider { get; set; } = GMapProviders.GoogleMap;
        /// <summary>
        /// Bearing is only stored; neither drawing nor FromLatLngToLocal rotates by it, whereas
        /// GMap.NET turns the map by the bearing.
        /// </summary>
        public float Bearing { get; set; }
        public bool CanDragMap { get; set; } = true;
        public MouseButtons DragButton { get; set; } = MouseButtons.Right;
        public Color EmptyTileColor { get; set; } = Color.Navy;
        public bool GrayScaleMode { get; set; }
        public bool NegativeMode { get; set; }
        public HelperLineOptions HelperLineOption { get; set; }
        public int LevelsKeepInMemory { get; set; }
        public bool MarkersEnabled { get; set; } = true;
        public bool PolygonsEnabled { get; set; } = true;
        public bool RoutesEnabled { get; set; } = true;
        public bool MouseWheelZoomEnabled { get; set; } = true;
        public MouseWheelZoomType MouseWheelZoomType { get; set; }
        public int RetryLoadTile { get; set; }
        public ScaleModes ScaleMode { get; set; }
        public Color SelectedAreaFillColor { get; set; }
        public bool ShowTileGridLines { get; set; }
        public int MinZoom { get; set; }
        public int MaxZoom { get; set; } = 24;

        /// <summary>Zoom level, kept within MinZoom..MaxZoom (when MinZoom &lt;= MaxZoom).</summary>
        public double Zoom
        {
            get => zoom;
            set
            {
                if (MinZoom <= MaxZoom) value = Math.Max(MinZoom, Math.Min(MaxZoom, value));
                if (value != zoom) { zoom = value; Invalidate(); }
            }
        }

        /// <summary>The geographic point at the control centre.</summary>
        public PointLatLng Position
        {
            get => position;
            set { position = value; Invalidate(); }
        }

        public GPoint FromLatLngToLocal(PointLatLng p)
        {
            var w = World(p); var c = World(position);
            return new GPoint((long)Math.Round(w.X - c.X + Width / 2.0), (long)Math.Round(w.Y - c.Y + Height / 2.0));
        }

        /// <summary>Asks the provider's geocoder; offline it reports that the service is unavailable.</summary>
        public GeoCoderStatusCode SetPositionByKeywords(string keys)
        {
            var p = (MapProvider ?? GMapProviders.GoogleMap).GetPoint(keys, out var status);
            if (status == GeoCoderStatusCode.OK && p.HasValue) Position = p.Value;
            return status;
        }

        /// <summary>A picture of the control as it is drawn now.</summary>
        public Image ToImage()
        {
            var bmp = new Bitmap(Math.Max(1, Width), Math.Max(1, Height));
            DrawToBitmap(bmp, new Rectangle(0, 0, bmp.Width, bmp.Height));
            return bmp;
        }

        // Web Mercator world pixel coordinates at the current zoom (256-pixel tiles).
        PointF64 World(PointLatLng p)
        {
            double size = 256 * Math.Pow(2, zoom);
            double lat = Math.Max(-85.05112878, Math.Min(85.05112878, p.Lat)) * Math.PI / 180;
            double s = Math.Sin(lat);
            return new PointF64((p.Lng + 180) / 360 * size, (0.5 - Math.Log((1 + s) / (1 - s)) / (4 * Math.PI)) * size);
        }

        PointLatLng FromWorld(double x, double y)
        {
            double size = 256 * Math.Pow(2, zoom);
            double lng = x / size * 360 - 180;
            double lat = 90 - 360 * Math.Atan(Math.Exp((y / size - 0.5) * 2 * Math.PI)) / Math.PI;
            return new PointLatLng(lat, lng);
        }

        struct PointF64 { public double X, Y; public PointF64(double x, double y) { X = x; Y = y; } }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (CanDragMap && e.Button == DragButton) dragFrom = e.Location;
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            if (dragFrom.HasValue)
            {
                var c = World(position);
                position = FromWorld(c.X - (e.X - dragFrom.Value.X), c.Y - (e.Y - dragFrom.Value.Y));
                dragFrom = e.Location;
                Invalidate();
            }
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            dragFrom = null;
            base.OnMouseUp(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            // Zooms one whole level per notch about the view centre whatever MouseWheelZoomType
            // says, whereas GMap.NET by default zooms toward the mouse position.
            if (MouseWheelZoomEnabled) Zoom = Math.Round(zoom) + Math.Sign(e.Delta);
            base.OnMouseWheel(e);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            g.Clear(EmptyTileColor);
            using (var b = new SolidBrush(Color.FromArgb(200, Color.White)))
                g.DrawString($"No map tiles (offline)   {position.Lat:0.000000}, {position.Lng:0.000000}   zoom {zoom:0.#}", Font, b, 4, Height - Font.Height - 4);
            if (MarkersEnabled)
                foreach (var o in Overlays)
                    foreach (var m in o.Markers)
                    {
                        var p = FromLatLngToLocal(m.Position);
                        g.FillEllipse(Brushes.Red, p.X - 5, p.Y - 5, 10, 10);
                        g.DrawEllipse(Pens.White, p.X - 5, p.Y - 5, 10, 10);
                        // ToolTipText is always drawn beside the dot, whereas GMap.NET by default
                        // shows it only while the mouse is over the marker.
                        if (!string.IsNullOrEmpty(m.ToolTipText)) g.DrawString(m.ToolTipText, Font, Brushes.White, p.X + 7, p.Y - 7);
                    }
            base.OnPaint(e);
        }
    }
}

namespace GMap.NET.WindowsForms.Markers
{
    public enum GMarkerGoogleType { none, green, yellow, red, blue, green_dot, yellow_dot, red_dot, blue_dot }

    /// <summary>A pin marker; drawn by the control as a dot.</summary>
    public class GMarkerGoogle : GMapMarker
    {
        public GMarkerGoogle(PointLatLng p, GMarkerGoogleType type) : base(p) { Type = type; }
        public GMarkerGoogleType Type { get; }
    }
}
