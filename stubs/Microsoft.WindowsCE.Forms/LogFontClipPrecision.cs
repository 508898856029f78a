// Stand-in for Microsoft.WindowsCE.Forms.LogFontClipPrecision: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontClipPrecision : byte { Default = 0, Character = 1, Stroke = 2 }
}
