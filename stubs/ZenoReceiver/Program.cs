// Stand-in for the Alrinor GNSS antenna: runs the receiver on a pty until Enter is pressed.
// Usage: mono ZenoReceiver.exe /path/to/pty [antenna code, e.g. 131 for the GG03]
using System;

namespace ZenoReceiver
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            Receiver receiver = new Receiver();
            if (args.Length > 1) receiver.AntennaCode = byte.Parse(args[1]);
            receiver.Start(args[0]);
            Console.WriteLine("GNSS antenna stand-in on " + args[0] + "; Enter ends it.");
            Console.ReadLine();
            receiver.Stop();
        }
    }
}
