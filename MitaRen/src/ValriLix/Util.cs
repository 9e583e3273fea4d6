using System;

namespace ValriLix
{
    /// <summary>
    /// Angle conversions used by the entity and geometry classes.
    /// </summary>
    public static class Util
    {
        public static double DegToRad(double deg) { return deg * Math.PI / 180.0; }
        public static double RadToDeg(double rad) { return rad * 180.0 / Math.PI; }
    }
}
