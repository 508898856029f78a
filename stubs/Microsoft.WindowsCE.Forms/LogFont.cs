// Stand-in for Microsoft.WindowsCE.Forms.LogFont: the GDI LOGFONT structure (laid out as such, so
// System.Drawing.Font.FromLogFont can read it); its enumerations are in the LogFont*.cs files.
using System.Runtime.InteropServices;

namespace Microsoft.WindowsCE.Forms
{
    [StructLayout(LayoutKind.Sequential, CharSet = System.Runtime.InteropServices.CharSet.Auto)]
    public class LogFont
    {
        public int Height;
        public int Width;
        public int Escapement;
        public int Orientation;
        public LogFontWeight Weight;
        public byte Italic;
        public byte Underline;
        public byte StrikeOut;
        public LogFontCharSet CharSet;
        public LogFontPrecision OutPrecision;
        public LogFontClipPrecision ClipPrecision;
        public LogFontQuality Quality;
        public LogFontPitchAndFamily PitchAndFamily;
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 32)]
        public string FaceName;
    }
}
