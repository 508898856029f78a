// Stand-in for Nini.Config.IniConfigSource (Nini library, not served): the sections of an INI file
// as configs, read and written through Nini.Ini.IniDocument.
using System;
using Nini.Ini;

namespace Nini.Config
{
    public class IniConfigSource
    {
        private IniDocument _document = new IniDocument();
        private readonly ConfigCollection _configs;
        private string _savePath;
        private bool _caseSensitive = true;

        public IniConfigSource() { _configs = new ConfigCollection(this); }
        public IniConfigSource(string filePath) : this() { Load(filePath); }
        public IniConfigSource(IniDocument document) : this() { _document = document; Rebuild(); }

        public ConfigCollection Configs { get { return _configs; } }
        public string SavePath { get { return _savePath; } }

        public bool CaseSensitive
        {
            get { return _caseSensitive; }
            set
            {
                _caseSensitive = value;
                foreach (IniSection s in _document.Sections) s.IgnoreCase = !value;
            }
        }

        internal IniDocument Document { get { return _document; } }

        public void Load(string filePath)
        {
            _savePath = filePath;
            _document = new IniDocument(filePath);
            Rebuild();
        }

        private void Rebuild()
        {
            _configs.Clear();
            foreach (IniSection s in _document.Sections)
            {
                s.IgnoreCase = !_caseSensitive;
                _configs.Attach(new IniConfig(s));
            }
        }

        public IConfig AddConfig(string name) { return _configs.Add(name); }

        internal IConfig NewConfig(string name)
        {
            IniSection s = _document.Sections[name];
            if (s == null) { s = new IniSection(name); _document.Sections.Add(s); }
            s.IgnoreCase = !_caseSensitive;
            return new IniConfig(s);
        }

        public void Save()
        {
            if (_savePath == null) throw new InvalidOperationException("Kein Pfad zum Speichern angegeben.");
            Save(_savePath);
        }

        public void Save(string path)
        {
            _savePath = path;
            _document.Save(path);
        }
    }
}
