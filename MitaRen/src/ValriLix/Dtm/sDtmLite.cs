/*
 * Serializable snapshot of a terrain model as plain vertex and triangle lists. It is exchanged
 * with sDtm through importFromDTMlite and generateDTMlite, and written to or read from XML with
 * XmlSerializer. flipYZ and normalizeTriangles edit the lists in place. The XML methods never
 * throw: export reports failure as false, and both imports report it as null.
 */
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace ValriLix.Dtm
{
    public class sDtmLite
    {
        public List<sDtmVertexL> vertexList = new List<sDtmVertexL>();
        public List<sDtmTriangleL> triangleList = new List<sDtmTriangleL>();
        public sDtmLite() { }

        /// <summary>
        /// Swaps y and z on every vertex; applying it twice restores the data.
        /// </summary>
        public void flipYZ()
        {
            foreach (sDtmVertexL v in this.vertexList)
            {
                double temp = v.z;
                v.z = v.y;
                v.y = temp;
            }
        }

        /// <summary>
        /// Returns how many triangles fixDirection had to flip. vertexList is indexed by position,
        /// so triangle vertex numbers must be list positions.
        /// </summary>
        public int normalizeTriangles(bool makeClockwise)
        {
            int count = 0;
            foreach (sDtmTriangleL t in this.triangleList)
            {
                if (t.fixDirection(makeClockwise, ref this.vertexList))
                    count++;
            }
            return count;
        }

        public bool exportToXML(string filename)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(this.GetType());
                using (StreamWriter stream = new StreamWriter(new FileStream(filename, FileMode.Create)))
                {
                    serializer.Serialize(stream, this);
                }
                return true;
            }
            catch { return false; }
        }

        /// <summary>
        /// Prohibits DTDs and sets no resolver, so a document with a DTD is rejected and no
        /// external entities are fetched.
        /// </summary>
        private static XmlReader CreateSafeReader(TextReader reader)
        {
            XmlReaderSettings settings = new XmlReaderSettings();
            settings.DtdProcessing = DtdProcessing.Prohibit;
            settings.XmlResolver = null;
            return XmlReader.Create(reader, settings);
        }

        public static sDtmLite importFromXML(string filename)
        {
            try
            {
                XmlSerializer deserializer = new XmlSerializer(typeof(sDtmLite));
                using (StreamReader stream = new StreamReader(new FileStream(filename, FileMode.Open)))
                using (XmlReader reader = CreateSafeReader(stream))
                {
                    return (sDtmLite)deserializer.Deserialize(reader);
                }
            }
            catch { }
            return null;
        }
        /// <summary>
        /// Neither the reader nor the stream is disposed, so the stream stays open for the caller.
        /// </summary>
        public static sDtmLite importFromXMLstream(System.IO.Stream stream)
        {
            try
            {
                XmlSerializer deserializer = new XmlSerializer(typeof(sDtmLite));
                StreamReader streamR = new StreamReader(stream);
                return (sDtmLite)deserializer.Deserialize(CreateSafeReader(streamR));
            }
            catch { }
            return null;
        }
    }
}
