// Stand-in for OpenNETCF.Enum2 (the Compact Framework lacked Enum.GetValues): the desktop Enum does the work.
namespace OpenNETCF
{
    public static class Enum2
    {
        public static System.Enum[] GetValues(System.Type enumType) { System.Array a = System.Enum.GetValues(enumType); System.Enum[] r = new System.Enum[a.Length]; a.CopyTo(r, 0); return r; }
    }
}
