// Stand-in for Microsoft.WindowsCE.Forms.LogFontQuality: the GDI LOGFONT values.
namespace Microsoft.WindowsCE.Forms
{
    public enum LogFontQuality : byte { Default = 0, Draft = 1, Proof = 2, NonAntiAliased = 3, AntiAliased = 4, ClearType = 5 }
}
