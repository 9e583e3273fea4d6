using System;
using System.Xml.Serialization;

namespace ValriLix.Dtm
{
    /// <summary>
    /// Terrain vertex: position, id and name. Its XML matches the program's own sDtmVertexL
    /// (elements x, y, z, id, name), so a terrain written by one can be read by the other.
    /// </summary>
    public class sDtmVertexL : IUniqueId<int>
    {
        public double x;
        public double y;
        public double z;
        public int id;
        [XmlElement("name")]
        public string Name;

        public sDtmVertexL getClone()
        {
            return (sDtmVertexL)MemberwiseClone();
        }

        /// <summary>
        /// Per-axis test within precision, a square box rather than a distance; z counts only
        /// when check3D is set.
        /// </summary>
        public bool CheckCoincidence(sDtmVertexL other, bool check3D, double precision = 0.000001)
        {
            bool same = Math.Abs(x - other.x) < precision && Math.Abs(y - other.y) < precision;
            return check3D ? same && Math.Abs(z - other.z) < precision : same;
        }

        public int GetID() { return id; }
        public void SetID(int newId) { id = newId; }
    }

    /// <summary>
    /// Surface kinds, numbered as the program's Surface3D.Type codes.
    /// </summary>
    public enum sType
    {
        Natural = 0,
        Excavation = 1,
        Water = 2,
        Topo = 3,
        Foundation = 4
    }
}
