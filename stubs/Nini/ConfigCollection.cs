// Stand-in for Nini.Config.ConfigCollection (Nini library, not served): the configs of a source.
using System.Collections;
using System.Collections.Generic;

namespace Nini.Config
{
    public class ConfigCollection : IEnumerable
    {
        private readonly List<IConfig> _list = new List<IConfig>();
        private readonly IniConfigSource _owner;

        internal ConfigCollection(IniConfigSource owner) { _owner = owner; }

        public int Count { get { return _list.Count; } }
        public IConfig this[int index] { get { return _list[index]; } }

        public IConfig this[string name]
        {
            get
            {
                foreach (IConfig c in _list)
                    if (c.Name == name) return c;
                return null;
            }
        }

        public IConfig Add(string name)
        {
            IConfig c = this[name];
            if (c != null) return c;
            c = _owner.NewConfig(name);
            _list.Add(c);
            return c;
        }

        internal void Attach(IConfig config) { _list.Add(config); }
        internal void Clear() { _list.Clear(); }
        public IEnumerator GetEnumerator() { return _list.GetEnumerator(); }
    }
}
