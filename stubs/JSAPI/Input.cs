// Stand-in for JSAPI.Input (GEOscan device library): the touchscreen switch, kept in the process.
namespace JSAPI
{
    public static class Input
    {
        public static class Touchscreen
        {
            private static bool _enabled = true;

            public static bool Enabled
            {
                get { return _enabled; }
                set { _enabled = value; }
            }
        }
    }
}
