using System.Collections.Generic;
using ValriLix.Entities;

namespace ValriLix.Entities
{
    /// <summary>
    /// Survey point: a position with a point name.
    /// </summary>
    public class sTopoPoint : sVector3
    {
        public string Name;
    }
}

namespace ValriLix
{
    /// <summary>
    /// Serializable list of survey points, the input of a terrain triangulation.
    /// </summary>
    public class TopoPointCollection
    {
        public string Name;
        public List<sTopoPoint> Points = new List<sTopoPoint>();

        public void AddTopoPoint(sTopoPoint p)
        {
            if (p != null) Points.Add(p);
        }

        public void AddTopoPoints(IEnumerable<sTopoPoint> list)
        {
            if (list == null) return;
            foreach (var p in list) AddTopoPoint(p);
        }
    }
}
