// Stand-in for OpenNETCF.Windows.Forms.PowerStatus (Smart Device Framework): the power state of this
// machine, read from Linux's power-supply folder (/sys/class/power_supply) at each call.
using System.IO;

namespace OpenNETCF.Windows.Forms
{
    public class PowerStatus
    {
        private const string Folder = "/sys/class/power_supply";

        private static string Read(string supply, string name)
        {
            string path = Path.Combine(supply, name);
            return File.Exists(path) ? File.ReadAllText(path).Trim() : string.Empty;
        }

        private static string[] Supplies(string type)
        {
            if (!Directory.Exists(Folder)) return new string[0];
            return System.Array.FindAll(Directory.GetDirectories(Folder), d => Read(d, "type") == type);
        }

        public PowerLineStatus PowerLineStatus
        {
            get
            {
                string[] mains = Supplies("Mains");
                if (mains.Length == 0) return PowerLineStatus.Unknown;
                return System.Array.Exists(mains, d => Read(d, "online") == "1") ? PowerLineStatus.Online : PowerLineStatus.Offline;
            }
        }

        public BatteryChargeStatus BatteryChargeStatus
        {
            get
            {
                string[] batteries = Supplies("Battery");
                if (batteries.Length == 0) return BatteryChargeStatus.NoSystemBattery;
                if (Read(batteries[0], "status") == "Charging") return BatteryChargeStatus.Charging;
                int percent;
                if (!int.TryParse(Read(batteries[0], "capacity"), out percent)) return BatteryChargeStatus.Unknown;
                return percent < 5 ? BatteryChargeStatus.Critical : (percent < 33 ? BatteryChargeStatus.Low : BatteryChargeStatus.High);
            }
        }

        /// <summary>Charge of the first battery in percent; 255 where there is none or it cannot be read.</summary>
        public int BatteryLifePercent
        {
            get
            {
                string[] batteries = Supplies("Battery");
                int percent;
                if (batteries.Length == 0 || !int.TryParse(Read(batteries[0], "capacity"), out percent)) return 255;
                return percent;
            }
        }
    }
}
