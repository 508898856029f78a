// Stand-in for an NTRIP caster, as a console program: address, port, credentials and mount points
// come from NtripCaster.exe.config; correction bytes read from standard input go to every mount point,
// and it serves on after the input ends.
using System;
using System.Configuration;

namespace NtripCaster
{
    public static class Program
    {
        public static void Main()
        {
            var s = ConfigurationManager.AppSettings;
            Caster caster = new Caster(s["Address"], int.Parse(s["Port"]));
            caster.User = s["User"];
            caster.Password = s["Password"];
            caster.MountPoints.AddRange(s["MountPoints"].Split(','));
            caster.Start();
            Console.Error.WriteLine("NTRIP caster on {0}:{1}", s["Address"], caster.Port);
            byte[] buffer = new byte[1024];
            using (var input = Console.OpenStandardInput())
            {
                int n;
                while ((n = input.Read(buffer, 0, buffer.Length)) > 0)
                {
                    byte[] data = new byte[n];
                    Array.Copy(buffer, data, n);
                    foreach (string m in caster.MountPoints) caster.SendCorrections(m, data);
                }
            }
            // Keeps serving after the input ends, until the program is stopped.
            System.Threading.Thread.Sleep(System.Threading.Timeout.Infinite);
        }
    }
}
