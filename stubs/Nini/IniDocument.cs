// Stand-in for Nini.Ini.IniDocument (Nini library, not served): reads and writes an INI file
// ("[Section]" lines, "key = value" lines, ";" or "#" comments), keeping sections and keys in file order.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace Nini.Ini
{
    public enum IniFileType { Standard, PythonStyle, SambaStyle, MysqlStyle, WindowsStyle }

    public class IniDocument
    {
        private readonly IniSectionCollection _sections = new IniSectionCollection();
        private IniFileType _fileType = IniFileType.Standard;

        public IniDocument() { }
        public IniDocument(string filePath) { Load(filePath); }
        public IniDocument(string filePath, IniFileType type) { _fileType = type; Load(filePath); }
        public IniDocument(TextReader reader) { Load(reader); }

        public IniSectionCollection Sections { get { return _sections; } }
        public IniFileType FileType { get { return _fileType; } set { _fileType = value; } }

        public void Load(string filePath)
        {
            using (var reader = new StreamReader(filePath, Encoding.UTF8, true))
                Load(reader);
        }

        public void Load(TextReader reader)
        {
            _sections.Clear();
            IniSection current = null;
            string line;
            while ((line = reader.ReadLine()) != null)
            {
                string t = line.Trim();
                // Comment and blank lines are dropped here, so Save writes back only sections and
                // keys. Nini's IniDocument keeps them as items of their sections and writes them
                // out again.
                if (t.Length == 0 || t.StartsWith(";") || t.StartsWith("#")) continue;
                if (t.StartsWith("[") && t.EndsWith("]"))
                {
                    string name = t.Substring(1, t.Length - 2).Trim();
                    current = _sections[name];
                    if (current == null) { current = new IniSection(name); _sections.Add(current); }
                    continue;
                }
                int eq = t.IndexOf('=');
                if (eq < 0 && _fileType == IniFileType.WindowsStyle) continue;
                if (current == null) { current = new IniSection(string.Empty); _sections.Add(current); }
                string key = eq < 0 ? t : t.Substring(0, eq).Trim();
                string value = eq < 0 ? string.Empty : t.Substring(eq + 1).Trim();
                if (value.Length >= 2 && value.StartsWith("\"") && value.EndsWith("\"")) value = value.Substring(1, value.Length - 2);
                current.Set(key, value);
            }
        }

        public void Save(string filePath)
        {
            using (var writer = new StreamWriter(filePath, false, new UTF8Encoding(false)))
                Save(writer);
        }

        public void Save(TextWriter writer)
        {
            for (int i = 0; i < _sections.Count; i++)
            {
                IniSection s = _sections[i];
                if (i > 0) writer.WriteLine();
                if (s.Name.Length > 0) writer.WriteLine("[" + s.Name + "]");
                foreach (string key in s.GetKeys())
                    writer.WriteLine(key + " = " + s.GetValue(key));
            }
        }
    }

    public class IniSection
    {
        private readonly List<KeyValuePair<string, string>> _items = new List<KeyValuePair<string, string>>();
        private readonly string _name;

        public IniSection(string name) { _name = name; }
        public string Name { get { return _name; } }
        public int ItemCount { get { return _items.Count; } }

        // The item at a position: its key and value as read (comments and empty lines are not kept).
        public IniItem GetItem(int index) { return new IniItem(_items[index].Key, _items[index].Value, IniType.KeyAndValue); }

        internal bool IgnoreCase { get; set; }

        private int IndexOf(string key)
        {
            var cmp = IgnoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            for (int i = 0; i < _items.Count; i++)
                if (string.Equals(_items[i].Key, key, cmp)) return i;
            return -1;
        }

        public string GetValue(string key)
        {
            int i = IndexOf(key);
            return i < 0 ? null : _items[i].Value;
        }

        public bool Contains(string key) { return IndexOf(key) >= 0; }

        public string[] GetKeys()
        {
            var keys = new string[_items.Count];
            for (int i = 0; i < _items.Count; i++) keys[i] = _items[i].Key;
            return keys;
        }

        public void Set(string key, string value)
        {
            int i = IndexOf(key);
            if (i < 0) _items.Add(new KeyValuePair<string, string>(key, value));
            else _items[i] = new KeyValuePair<string, string>(_items[i].Key, value);
        }

        public void Remove(string key)
        {
            int i = IndexOf(key);
            if (i >= 0) _items.RemoveAt(i);
        }
    }

    public class IniSectionCollection : IEnumerable
    {
        private readonly List<IniSection> _list = new List<IniSection>();

        public int Count { get { return _list.Count; } }
        public IniSection this[int index] { get { return _list[index]; } }

        public IniSection this[string name]
        {
            get
            {
                foreach (IniSection s in _list)
                    if (s.Name == name) return s;
                return null;
            }
        }

        public void Add(IniSection section) { _list.Add(section); }
        public void Remove(string name) { _list.RemoveAll(s => s.Name == name); }
        internal void Clear() { _list.Clear(); }
        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }
}
