// Stand-in for Microsoft.WindowsCE.Forms.LogFontWeight: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontWeight { DoNotCare = 0, Thin = 100, Normal = 400, Bold = 700, Black = 900 }
}
