// Stand-in for JSAPI.Device (GEOscan device library): the serial number of this machine,
// read from its firmware table (DMI); empty where the machine does not show one.
using System.IO;

namespace JSAPI
{
    public static class Device
    {
        public static string SerialNumber()
        {
            const string path = "/sys/class/dmi/id/product_serial";
            return File.Exists(path) ? File.ReadAllText(path).Trim() : string.Empty;
        }
    }
}
