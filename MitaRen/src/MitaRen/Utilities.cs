/*
 * Groups small static helpers: tag text made from a prefix and a zero-padded number, XML
 * serialization to and from files, streams and strings, angle normalization, and filtering a list
 * by exact runtime type. The serialize and deserialize helpers catch exceptions and report failure
 * as false, null or default(T). ExportToSingleLineXmlString serializes into a memory stream and
 * flattens the text. ImportFromXMLString wraps a string in a stream before deserializing.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MitaRen
{
    public partial class Utilities
    {
        public class Tags{

            /// <summary>
            /// Pads the index with leading zeros to at least digits places. Prefix "S", index 7 and
            /// digits 3 give "S007", while index 1234 gives "S1234" because longer numbers are not
            /// cut.
            /// </summary>
            public static String getTagForIndex(string prefix, int index, int digits)
            {
                string fmt = "D" + digits;
                return (prefix + index.ToString(fmt));
            }
        }

        public partial class XML{
            /// <summary>
            /// FileMode.Create replaces an existing file. Any failure, whether in building the
            /// serializer, opening the file or writing, returns false instead of throwing.
            /// </summary>
            public static Boolean ExportToXML(Object objectToExport, string filename)
            {
                try
                {
                   System.Xml.Serialization.XmlSerializer writer = new
                         System.Xml.Serialization.XmlSerializer(objectToExport.GetType());
                   using (System.IO.StreamWriter file = new System.IO.StreamWriter(new System.IO.FileStream(filename, System.IO.FileMode.Create)))
                   {
                       writer.Serialize(file, objectToExport);
                   }
                   return true;
                }
                catch (Exception)
                {
                    return false;
                }
            }

            public static System.IO.Stream ExportToXMLstream(Object objectToExport)
            {
                try
                {
                    System.Xml.Serialization.XmlSerializer writer = new
                        System.Xml.Serialization.XmlSerializer(objectToExport.GetType());
                    // The memory stream is returned open and becomes the caller's to dispose.
                    System.IO.Stream ms = new System.IO.MemoryStream();
                    System.IO.StreamWriter file = new System.IO.StreamWriter(ms);
                    writer.Serialize(file, objectToExport);
                    // Rewinding lets a reader start at the first byte, as
                    // ExportToSingleLineXmlString does.
                    ms.Position = 0;
                    return ms;
                }
                catch (Exception)
                {
                    return null;
                }
            }

            /// <summary>
            /// A missing file or bad content both come back as default(T), which is null for
            /// reference types, so callers cannot tell which case happened.
            /// </summary>
            public static T ImportFromXML<T>(string filename)
            {
                try
                {
                    using (System.IO.Stream s = new System.IO.FileStream(filename, System.IO.FileMode.Open))
                    {
                        return ImportFromXMLstream<T>(s);
                    }
                }
                catch
                {
                    return default(T);
                }
            }

            public static T ImportFromXMLstream<T>(System.IO.Stream stream)
            {
                try
                {
                    System.Xml.Serialization.XmlSerializer reader =
                        new System.Xml.Serialization.XmlSerializer(typeof(T));
                    // The reader is not disposed here, so the caller's stream stays open after the
                    // call.
                    System.IO.StreamReader file = new System.IO.StreamReader(stream);
                    return (T)reader.Deserialize(file); 
                }
                catch
                {
                    return default(T);
                }
            }

            public static T ImportFromXMLString<T>(string xmlString)
            {
                return ImportFromXMLstream<T>(GenerateStreamFromString(xmlString));
            }

            public static System.IO.Stream GenerateStreamFromString(string s)
            {
                var stream = new System.IO.MemoryStream();
                var writer = new System.IO.StreamWriter(stream);
                writer.Write(s);
                writer.Flush();
                // Rewound after the flush so the deserializer reads the written text from its
                // start.
                stream.Position = 0;
                return stream;
            }


            /// <summary>
            /// Null or empty input is returned unchanged.
            /// </summary>
            public static string RemoveLineEndingsAndTrim(string value)
            {
                if (string.IsNullOrEmpty(value))
                {
                    return value;
                }
                string lineSeparator = ((char)0x2028).ToString();
                string paragraphSeparator = ((char)0x2029).ToString();

                // Splits on Environment.NewLine, trims carriage returns, line feeds and spaces
                // from both ends of each piece, and then removes every remaining line break. The
                // pieces end up joined with nothing between them. Example with a "\r\n" newline:
                // "<a>\r\n  <b/>\r\n</a>" becomes "<a><b/></a>". Spaces inside a line are kept.
                return string.Join(Environment.NewLine, value.Split(
                        new[] { Environment.NewLine }, StringSplitOptions.None).Select(l=>l.Trim('\r', '\n',' ')).ToArray())
                    .Replace("\r\n", string.Empty)
                    .Replace("\n", string.Empty)
                    .Replace("\r", string.Empty)
                    .Replace(lineSeparator, string.Empty)
                    .Replace(paragraphSeparator, string.Empty);

            }


            public static string ExportToSingleLineXmlString(object objectToExport)
            {
                System.IO.Stream ms = ExportToXMLstream(objectToExport);
                if (ms != null)
                {
                    // The trailing "\r\n" makes each call produce exactly one line. Null means
                    // serialization failed.
                    return RemoveLineEndingsAndTrim(new System.IO.StreamReader(ms).ReadToEnd())+"\r\n";
                }
                else { return null; }
            }

            
        }

        public class Calculations
        {
            /// <summary>
            /// Adding five turns before the remainder keeps results in the 0 to 360 range for
            /// inputs down to -1800. For example, -30 becomes 1770 % 360 = 330.
            /// </summary>
            public static double NormalizeAngle0to360(double ang)
            {
                return ((ang + 360.0 * 5) % 360.0);
            }

            /// <summary>
            /// Shifts by 180, wraps and shifts back. For example, 190 gives 2170 % 360 = 10, minus
            /// 180 = -170.
            /// </summary>
            public static double NormalizeAngleMinus180to180(double ang)
            {
                return ((ang + 360.0 * 5 + 180.0) % 360.0 - 180.0);
            }
        }

        /// <summary>
        /// Converts objects of the specified base class to a specific generic type.        /// </summary>
        public static List<T> GetSpecificTypesFromBaseList<T, B> (ref List<B> sourceList)
        {
            //Create output List of specific types
            List<T> specificTypeList = new List<T>();

            //iterate over entire base list
            foreach (var baseItem in sourceList)
            {
                //Verbose but it works: Isolate current item type of current item 
                var currType = ((object)baseItem).GetType();
                //If match, type cast to the required generic and add to output
                if (currType == typeof(T))
                {
                    // Because the check compares exact runtime types, an item whose type derives
                    // from T is skipped. The cast through object lets the conversion compile for
                    // any pairing of B and T.
                    var concreteItem = (T)(object)baseItem;
                    specificTypeList.Add(concreteItem);
                }
            }
            return specificTypeList;
        }
    }
}
