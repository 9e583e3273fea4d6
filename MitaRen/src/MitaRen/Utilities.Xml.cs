using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace MitaRen
{
    public partial class Utilities
    {
        public partial class XML
        {
            /// <summary>
            /// The object as an XML string, without the &lt;?xml?&gt; declaration when
            /// omitDeclaration is set. Null on any serialization failure.
            /// </summary>
            public static string ExportToXMLString(object objectToExport, bool omitDeclaration)
            {
                try
                {
                    XmlSerializer writer = new XmlSerializer(objectToExport.GetType());
                    StringBuilder sb = new StringBuilder();
                    XmlWriterSettings settings = new XmlWriterSettings() { OmitXmlDeclaration = omitDeclaration, Indent = true };
                    using (XmlWriter xw = XmlWriter.Create(sb, settings))
                    {
                        writer.Serialize(xw, objectToExport);
                    }
                    return sb.ToString();
                }
                catch
                {
                    return null;
                }
            }

            /// <summary>
            /// Deep copy by writing the object to XML and reading it back, so only what
            /// XmlSerializer writes (public fields and properties) is copied. Default(T) on
            /// failure.
            /// </summary>
            public static T CloneThroughSerialization<T>(T source)
            {
                if (source == null) return default(T);
                using (Stream ms = ExportToXMLstream(source))
                {
                    return ms == null ? default(T) : ImportFromXMLstream<T>(ms);
                }
            }
        }
    }
}
