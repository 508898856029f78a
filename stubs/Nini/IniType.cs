// Stand-in for Nini.Ini.IniType (Nini library, not served): the kind of an INI line.
namespace Nini.Ini
{
    public enum IniType { Section, Empty, Comment, KeyAndValue }
}
