// Stand-in for Nini.Ini.IniItem (Nini library, not served): one line of an INI section, its key and value.
namespace Nini.Ini
{
    public class IniItem
    {
        public IniItem(string name, string value, IniType type) { Name = name; Value = value; Type = type; }

        public string Name { get; set; }
        public string Value { get; set; }
        public IniType Type { get; set; }
    }
}
