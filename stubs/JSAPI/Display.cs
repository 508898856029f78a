// Stand-in for JSAPI.Display (GEOscan device library): the backlight brightness (0..255), kept in the process.
namespace JSAPI
{
    public static class Display
    {
        public static class Backlight
        {
            public static class Brightness
            {
                private static int _current = 255;

                public static int Current
                {
                    get { return _current; }
                    set { _current = value < 0 ? 0 : (value > 255 ? 255 : value); }
                }
            }
        }
    }
}
