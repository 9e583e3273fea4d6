namespace MitaRen
{
    public partial class BeamSectionDx
    {
        /// <summary>
        /// Closed outline of the section for a dxTypes.beam type, centred on the bounding box:
        /// x across the flanges (Bf, or Bfbot and Tfbot at the bottom of an asymmetric H), y
        /// along the depth H. Hollow shapes (Tp walls) are one loop that runs round the outside
        /// and back round the hole; circles are two half-circle bulges. Empty or custom types
        /// give an empty polyline.
        /// </summary>
        public Polyline3D GetSectionGeneratorByType(int type)
        {
            Polyline3D p = new Polyline3D() { isClosed = true };
            double h = H / 2, b = Bf / 2, w = Tw / 2;
            System.Action<double, double, double> V = (x, y, bulge) =>
            {
                PolylineVertexDx v = new PolylineVertexDx() { x = x, y = y };
                v.SetBulge(bulge);
                p.AddVertex(v);
            };
            switch (type)
            {
                case dxTypes.beam.HBEAM:
                case dxTypes.beam.HBEAM_ASYMETRIC:
                    double bb = type == dxTypes.beam.HBEAM ? b : Bfbot / 2, tb = type == dxTypes.beam.HBEAM ? Tf : Tfbot;
                    double[] xy = { -bb, -h, bb, -h, bb, -h + tb, w, -h + tb, w, h - Tf, b, h - Tf, b, h, -b, h, -b, h - Tf, -w, h - Tf, -w, -h + tb, -bb, -h + tb };
                    for (int i = 0; i < xy.Length; i += 2) V(xy[i], xy[i + 1], 0);
                    break;
                case dxTypes.beam.CHANNEL_SINGLE:
                    V(-b, -h, 0); V(b, -h, 0); V(b, -h + Tf, 0); V(-b + Tw, -h + Tf, 0);
                    V(-b + Tw, h - Tf, 0); V(b, h - Tf, 0); V(b, h, 0); V(-b, h, 0);
                    break;
                case dxTypes.beam.LBEAM:
                    V(-b, -h, 0); V(b, -h, 0); V(b, -h + Tf, 0); V(-b + Tw, -h + Tf, 0); V(-b + Tw, h, 0); V(-b, h, 0);
                    break;
                case dxTypes.beam.RECTANGLE_SOLID:
                    V(-b, -h, 0); V(b, -h, 0); V(b, h, 0); V(-b, h, 0);
                    break;
                case dxTypes.beam.RECTANGLE_HOLLOW:
                    V(-b, -h, 0); V(b, -h, 0); V(b, h, 0); V(-b, h, 0); V(-b, -h, 0);
                    V(-b + Tp, -h + Tp, 0); V(-b + Tp, h - Tp, 0); V(b - Tp, h - Tp, 0); V(b - Tp, -h + Tp, 0); V(-b + Tp, -h + Tp, 0);
                    break;
                case dxTypes.beam.CYLINDER:
                    V(-h, 0, 1); V(h, 0, 1);
                    break;
                case dxTypes.beam.PIPE:
                    V(-h, 0, 1); V(h, 0, 1); V(-h, 0, 0);
                    V(-h + Tp, 0, -1); V(h - Tp, 0, -1); V(-h + Tp, 0, 0);
                    break;
            }
            return p;
        }
    }
}
