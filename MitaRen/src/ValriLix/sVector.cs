namespace ValriLix
{
    /// <summary>
    /// Plan point or vector. sVector3 adds the elevation, and topo points derive from it, so a
    /// topo point can be read as either.
    /// </summary>
    public class sVector2
    {
        public double x;
        public double y;
        public sVector2() { }
        public sVector2(double x, double y) { this.x = x; this.y = y; }
    }

    public class sVector3 : sVector2
    {
        public double z;
        public sVector3() { }
        public sVector3(double x, double y, double z) : base(x, y) { this.z = z; }
    }
}

namespace ValriLix
{
    /// <summary>Base of the classes that hand a triangulation its points (HelixPile's NodeProvider).</summary>
    public abstract class VertexProvider { }
}
