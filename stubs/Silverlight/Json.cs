// Stand-in for Silverlight's System.Json (JsonValue), which no registry serves: it reads JSON through
// the framework's own JSON reader (System.Runtime.Serialization.Json) and keeps the XML it maps to.
using System;
using System.Linq;
using System.Runtime.Serialization.Json;
using System.Text;
using System.Xml;
using System.Xml.Linq;

namespace System.Json
{
    public class JsonValue
    {
        private readonly XElement element;
        private JsonValue(XElement element) { this.element = element; }

        public static JsonValue Parse(string jsonString)
        {
            using (XmlDictionaryReader reader = JsonReaderWriterFactory.CreateJsonReader(Encoding.UTF8.GetBytes(jsonString), XmlDictionaryReaderQuotas.Max))
            {
                return new JsonValue(XElement.Load(reader));
            }
        }

        /// <summary>The member of an object with that key (KeyNotFoundException when there is none).</summary>
        public JsonValue this[string key]
        {
            get
            {
                XElement member = element.Elements().FirstOrDefault(e => ((string)e.Attribute("item") ?? e.Name.LocalName) == key);
                if (member == null) throw new System.Collections.Generic.KeyNotFoundException(key);
                return new JsonValue(member);
            }
        }

        /// <summary>The text of a string, number or boolean.</summary>
        public static explicit operator string(JsonValue value)
        {
            return value == null || (string)value.element.Attribute("type") == "null" ? null : value.element.Value;
        }
    }
}
