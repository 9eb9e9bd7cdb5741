// Stand-in for Silverlight's IsolatedStorageSettings: the application's settings, kept in a file
// (SILVERLIGHT_SETTINGS, default isolated-settings.xml in the user's application data folder) and
// written back each time a value is set (Silverlight saves them when the application ends). Values are strings, numbers and booleans.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace System.IO.IsolatedStorage
{
    public sealed class IsolatedStorageSettings
    {
        private static IsolatedStorageSettings applicationSettings;
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();
        private readonly string path;

        private IsolatedStorageSettings(string path)
        {
            this.path = path;
            if (!File.Exists(path)) return;
            foreach (XElement e in XElement.Load(path).Elements("value"))
            {
                string type = (string)e.Attribute("type");
                string text = e.Value;
                // A value of any other type comes back as its text after a reload, so a long is
                // read back as a string; Silverlight keeps the stored object's type.
                values[(string)e.Attribute("key")] = type == "Int32" ? (object)int.Parse(text) : type == "Boolean" ? (object)bool.Parse(text)
                    : type == "Double" ? (object)double.Parse(text, System.Globalization.CultureInfo.InvariantCulture) : text;
            }
        }

        public static IsolatedStorageSettings ApplicationSettings
        {
            get
            {
                if (applicationSettings == null)
                {
                    string path = System.Environment.GetEnvironmentVariable("SILVERLIGHT_SETTINGS");
                    if (string.IsNullOrEmpty(path))
                    {
                        path = Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData), "isolated-settings.xml");
                    }
                    applicationSettings = new IsolatedStorageSettings(path);
                }
                return applicationSettings;
            }
        }

        public object this[string key]
        {
            get { return values[key]; }
            set { lock (values) { values[key] = value; Save(); } }
        }

        public bool Contains(string key) { return values.ContainsKey(key); }

        private void Save()
        {
            string folder = Path.GetDirectoryName(Path.GetFullPath(path));
            Directory.CreateDirectory(folder);
            new XElement("settings", values.Where(v => v.Value != null).Select(v => new XElement("value",
                new XAttribute("key", v.Key), new XAttribute("type", v.Value.GetType().Name),
                Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture)))).Save(path);
        }
    }
}
