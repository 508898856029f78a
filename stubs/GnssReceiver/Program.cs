// Runs the GNSS receiver stand-in by hand until Enter is pressed.
// Usage: mono GnssReceiver.exe <pty path | bt> [NMEA|SOUTH|GNSS|SIC|OWI|GREIS|ALTUS]
//   pty path: the far end of a socat pty pair whose other end the program opens as its COM port;
//   bt: listens on 127.0.0.1 and prints the INTHEHAND_BLUETOOTH_DEVICES value for the program.
using System;

namespace GnssReceiver
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            string family = args.Length > 1 ? args[1].ToUpperInvariant() : "NMEA";
            Dialect d = family == "SOUTH" ? new SouthDialect() : family == "GNSS" ? new GnssDialect() : family == "SIC" ? new SicDialect()
                : family == "OWI" ? new OwiDialect() : family == "GREIS" ? new GreisDialect() : family == "ALTUS" ? (Dialect)new AltusDialect() : new Dialect();
            using (Receiver r = args.Length > 0 && args[0] != "bt" ? Receiver.OnPty(args[0], d) : Receiver.Listening(d))
            {
                if (args.Length == 0 || args[0] == "bt") Console.WriteLine("INTHEHAND_BLUETOOTH_DEVICES=" + r.BluetoothSetting("00A0F0123456", "GNSS"));
                Console.WriteLine("GNSS receiver stand-in (" + family + "); Enter ends it.");
                Console.ReadLine();
            }
        }
    }
}
