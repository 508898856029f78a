// Stand-in for Microsoft.WindowsCE.Forms.LogFontPrecision: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontPrecision : byte { Default = 0, String = 1, Character = 2, Stroke = 3, TrueType = 4 }
}
