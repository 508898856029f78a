/*
 * Serializes object graphs to XML and reads them back through reflection. Writing sends every
 * value through WriteValue. A null value writes a null="true" marker, a simple value writes its
 * text, a dictionary writes Entry/Key/Value elements, another enumerable writes Item children, and
 * any other object writes one element per instance field. Every element except a null one records
 * its runtime type's FullName. Reading loads the whole input into an XmlDocument on first use,
 * then ReadValue rebuilds the graph recursively. The type attribute is resolved through the
 * caller's known types first, then by name lookups.
 */
using System;
using System.Collections;
using System.Globalization;
using System.IO;
using System.Reflection;
using System.Xml;
using System.Xml.Serialization;

namespace ALRINOR.Zeno.Utilities
{
    /// <summary>
    /// Writes and reads the engine's settings objects (profiles, GNSS settings, NMEA ports) as XML.
    /// Objects are written field by field, private fields included, under the element name their
    /// XmlElement attribute gives; XmlIgnore fields are skipped. Each object element carries its
    /// type name, so Deserialize rebuilds the same classes (the known types the callers pass).
    /// </summary>
    internal class XmlFormatter : IDisposable
    {
        private readonly XmlWriter m_writer;
        private readonly XmlReader m_reader;
        private XmlDocument m_doc;
        /// <summary>
        /// Set from each Deserialize call and consulted by FindType before any name lookup.
        /// </summary>
        private Type[] m_arrKnownTypes = new Type[0];

        /// <summary>
        /// Each instance works in one direction: the writer constructor leaves the reader null and
        /// the reader constructor leaves the writer null.
        /// </summary>
        public XmlFormatter(XmlWriter writer) { m_writer = writer; }
        public XmlFormatter(XmlReader reader) { m_reader = reader; }

        public static XmlWriter CreateWriter(Stream stream)
        {
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            return XmlWriter.Create(stream, settings);
        }

        public static XmlReader CreateReader(Stream stream)
        {
            return XmlReader.Create(stream);
        }

        public XmlWriter Writer { get { return m_writer; } }

        public void Serialize(string strTag, object obj)
        {
            WriteValue(strTag, obj);
        }

        /// <summary>Finds the first element named strTag and rebuilds the object written there.</summary>
        public object Deserialize(string strTag, Type[] knownTypes)
        {
            // The reader is consumed only once. Later Deserialize calls on the same instance
            // search the document already loaded.
            if (m_doc == null)
            {
                m_doc = new XmlDocument();
                m_doc.Load(m_reader);
            }
            m_arrKnownTypes = knownTypes ?? new Type[0];
            // GetElementsByTagName searches all descendants, so the first match in document order
            // is used wherever it is nested.
            XmlNodeList nodes = m_doc.GetElementsByTagName(strTag);
            if (nodes.Count == 0) return null;
            return ReadValue((XmlElement)nodes[0], null);
        }

        public void Dispose()
        {
            // The writer is flushed but not closed, so the caller can keep using it or the stream.
            if (m_writer != null) m_writer.Flush();
            if (m_reader != null) m_reader.Close();
        }

        #region Writing
        private void WriteValue(string strName, object obj)
        {
            // EncodeLocalName escapes characters that are not valid in XML names, and ReadValue
            // decodes field element names the same way when matching.
            m_writer.WriteStartElement(XmlConvert.EncodeLocalName(strName));
            if (obj == null)
            {
                m_writer.WriteAttributeString("null", "true");
            }
            else
            {
                Type t = obj.GetType();
                m_writer.WriteAttributeString("type", t.FullName);
                // Order matters here. A string is also an IEnumerable, and a dictionary is also an
                // enumerable, so each must be tested before the wider case.
                if (IsSimple(t))
                {
                    m_writer.WriteString(ToText(obj));
                }
                else if (obj is IDictionary)
                {
                    foreach (DictionaryEntry de in (IDictionary)obj)
                    {
                        m_writer.WriteStartElement("Entry");
                        WriteValue("Key", de.Key);
                        WriteValue("Value", de.Value);
                        m_writer.WriteEndElement();
                    }
                }
                else if (obj is IEnumerable)
                {
                    foreach (object item in (IEnumerable)obj)
                        WriteValue("Item", item);
                }
                else
                {
                    foreach (FieldInfo fi in GetFields(t))
                        WriteValue(FieldName(fi), fi.GetValue(obj));
                }
            }
            m_writer.WriteEndElement();
        }
        #endregion

        #region Reading
        private object ReadValue(XmlElement el, Type declared)
        {
            if (el.GetAttribute("null") == "true") return null;
            // The recorded type wins over the declared one. The declared type is used only when
            // the attribute is missing or cannot be resolved.
            Type t = FindType(el.GetAttribute("type")) ?? declared;
            if (t == null) return null;
            if (IsSimple(t)) return FromText(el.InnerText, t);

            // Passing true allows non-public parameterless constructors. Arrays have no such
            // constructor, so they are built after their items are read.
            object obj = t.IsArray ? null : Activator.CreateInstance(t, true);
            if (obj is IDictionary)
            {
                IDictionary dict = (IDictionary)obj;
                foreach (XmlElement entry in ChildElements(el))
                {
                    XmlElement k = (XmlElement)entry.SelectSingleNode("Key"), v = (XmlElement)entry.SelectSingleNode("Value");
                    dict[ReadValue(k, null)] = ReadValue(v, null);
                }
            }
            else if (t.IsArray)
            {
                ArrayList lst = new ArrayList();
                // Items are read with the element type as fallback, then copied into a typed array
                // of the exact count.
                foreach (XmlElement item in ChildElements(el)) lst.Add(ReadValue(item, t.GetElementType()));
                Array arr = Array.CreateInstance(t.GetElementType(), lst.Count);
                lst.CopyTo(arr);
                obj = arr;
            }
            else if (obj is IList)
            {
                // Items are read with no declared type, so each one depends on its own type
                // attribute.
                foreach (XmlElement item in ChildElements(el)) ((IList)obj).Add(ReadValue(item, null));
            }
            else
            {
                foreach (FieldInfo fi in GetFields(t))
                {
                    XmlElement child = null;
                    foreach (XmlElement c in ChildElements(el))
                        if (XmlConvert.DecodeName(c.LocalName) == FieldName(fi)) { child = c; break; }
                    // A field with no matching element keeps the value the constructor gave it,
                    // and elements with no matching field are ignored.
                    if (child != null) fi.SetValue(obj, ReadValue(child, fi.FieldType));
                }
            }
            return obj;
        }

        private static System.Collections.Generic.IEnumerable<XmlElement> ChildElements(XmlElement el)
        {
            foreach (XmlNode n in el.ChildNodes)
                if (n is XmlElement) yield return (XmlElement)n;
        }

        private Type FindType(string strName)
        {
            if (string.IsNullOrEmpty(strName)) return null;
            // Known types are checked first. Type.GetType finds a bare full name only in the
            // calling assembly or the core library, so this assembly and then all loaded
            // assemblies are tried after it.
            foreach (Type t in m_arrKnownTypes)
                if (t.FullName == strName) return t;
            Type found = Type.GetType(strName) ?? typeof(XmlFormatter).Assembly.GetType(strName);
            if (found == null)
                foreach (Assembly a in AppDomain.CurrentDomain.GetAssemblies())
                    if ((found = a.GetType(strName)) != null) break;
            return found;
        }
        #endregion

        #region Helpers
        private static bool IsSimple(Type t)
        {
            return t.IsPrimitive || t.IsEnum || t == typeof(string) || t == typeof(decimal) || t == typeof(Guid) || t == typeof(DateTime) || t == typeof(TimeSpan);
        }

        private static string ToText(object obj)
        {
            if (obj is DateTime) return ((DateTime)obj).ToString("o", CultureInfo.InvariantCulture);
            // Double and float use "R" so they read back to the same value. Enums are excluded and
            // written by their names, which Enum.Parse reads back.
            if (obj is IFormattable && !(obj is Enum)) return ((IFormattable)obj).ToString(obj is double || obj is float ? "R" : null, CultureInfo.InvariantCulture);
            return obj.ToString();
        }

        private static object FromText(string s, Type t)
        {
            if (t == typeof(string)) return s;
            if (t.IsEnum) return Enum.Parse(t, s);
            if (t == typeof(Guid)) return new Guid(s);
            // RoundtripKind keeps the DateTime's Kind, matching the "o" format used when writing.
            if (t == typeof(DateTime)) return DateTime.Parse(s, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind);
            if (t == typeof(TimeSpan)) return TimeSpan.Parse(s, CultureInfo.InvariantCulture);
            return Convert.ChangeType(s, t, CultureInfo.InvariantCulture);
        }

        private static System.Collections.Generic.List<FieldInfo> GetFields(Type t)
        {
            System.Collections.Generic.List<FieldInfo> lst = new System.Collections.Generic.List<FieldInfo>();
            // The walk goes from the type toward its bases, so a derived class's fields come
            // before those it inherits.
            for (Type c = t; c != null && c != typeof(object); c = c.BaseType)
                foreach (FieldInfo fi in c.GetFields(BindingFlags.Instance | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly))
                {
                    if (fi.IsNotSerialized || fi.IsDefined(typeof(XmlIgnoreAttribute), true)) continue;
                    // Delegate-typed fields, such as event backing fields, are skipped.
                    if (typeof(Delegate).IsAssignableFrom(fi.FieldType)) continue;
                    lst.Add(fi);
                }
            return lst;
        }

        private static string FieldName(FieldInfo fi)
        {
            XmlElementAttribute[] attrs = (XmlElementAttribute[])fi.GetCustomAttributes(typeof(XmlElementAttribute), true);
            if (attrs.Length > 0 && !string.IsNullOrEmpty(attrs[0].ElementName)) return attrs[0].ElementName;
            // The default name is the declaring type plus the field name, for example Foo.m_nPort,
            // so same-named fields in a base and a derived class get distinct elements.
            return fi.DeclaringType.Name + "." + fi.Name;
        }
        #endregion
    }
}
