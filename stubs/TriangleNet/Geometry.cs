// Stand-in for Triangle.NET's TriangleNet.Geometry.Point and Vertex: a 2D mesh node with an id,
// as resultGravityWall.vb builds and reads them (New Vertex(x, y), X, Y, CType(v, Point).ID).
namespace TriangleNet.Geometry
{
    public class Point
    {
        public int ID { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public Point() { }
        public Point(double x, double y) { X = x; Y = y; }
        public override string ToString() => $"[{ID}] {X}, {Y}";
    }

    public class Vertex : Point
    {
        public Vertex() { }
        public Vertex(double x, double y) : base(x, y) { }
    }
}
