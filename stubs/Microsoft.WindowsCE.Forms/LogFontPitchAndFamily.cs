// Stand-in for Microsoft.WindowsCE.Forms.LogFontPitchAndFamily: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontPitchAndFamily : byte { Default = 0, Fixed = 1, Variable = 2 }
}
