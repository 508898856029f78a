// Stand-in for Microsoft.WindowsCE.Forms.LogFontCharSet: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontCharSet : byte { ANSI = 0, Default = 1, Symbol = 2 }
}
