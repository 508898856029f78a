// Stand-in for Nini.Config.IConfig (Nini library, not served): one INI section's keys.
using System;
using System.Globalization;

namespace Nini.Config
{
    public interface IConfig
    {
        string Name { get; }
        bool Contains(string key);
        string Get(string key);
        string Get(string key, string defaultValue);
        string GetString(string key);
        string GetString(string key, string defaultValue);
        int GetInt(string key);
        int GetInt(string key, int defaultValue);
        double GetDouble(string key);
        string[] GetKeys();
        void Set(string key, object value);
        void Remove(string key);
    }

    internal class IniConfig : IConfig
    {
        private readonly Nini.Ini.IniSection _section;
        internal IniConfig(Nini.Ini.IniSection section) { _section = section; }

        public string Name { get { return _section.Name; } }
        public bool Contains(string key) { return _section.Contains(key); }
        public string Get(string key) { return _section.GetValue(key); }
        public string Get(string key, string defaultValue) { return _section.GetValue(key) ?? defaultValue; }
        public string GetString(string key) { return Get(key); }
        public string GetString(string key, string defaultValue) { return Get(key, defaultValue); }

        public int GetInt(string key)
        {
            string v = Get(key);
            if (v == null) throw new ArgumentException("Schlüssel nicht gefunden: " + key);
            return int.Parse(v, CultureInfo.InvariantCulture);
        }

        public int GetInt(string key, int defaultValue)
        {
            string v = Get(key);
            return v == null ? defaultValue : int.Parse(v, CultureInfo.InvariantCulture);
        }

        // Numbers are read in the current culture, the one the program writes them in (CStr).
        public double GetDouble(string key)
        {
            string v = Get(key);
            if (v == null) throw new ArgumentException("Schlüssel nicht gefunden: " + key);
            return double.Parse(v, CultureInfo.CurrentCulture);
        }

        public string[] GetKeys() { return _section.GetKeys(); }
        public void Set(string key, object value) { _section.Set(key, value == null ? string.Empty : value.ToString()); }
        public void Remove(string key) { _section.Remove(key); }
    }
}
