// Stand-in for OpenNETCF.Desktop.Communication.CERegistry (the device registry over RAPI): the
// stand-in device keeps its registry in the file "\Windows\registry.ini" of its folder, one INI section
// per key path below HKEY_LOCAL_MACHINE ("[Ident]", "Name = ..."). A key that is not there is Nothing.
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace OpenNETCF.Desktop.Communication
{
    public static class CERegistry
    {
        public static CERegistryKey LocalMachine { get { return new CERegistryKey(string.Empty); } }
    }

    public class CERegistryKey
    {
        private readonly string _pfad;
        internal CERegistryKey(string pfad) { _pfad = pfad; }

        public string Name { get { return _pfad; } }

        private static Dictionary<string, Dictionary<string, string>> Lesen()
        {
            var schlüssel = new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);
            string datei = Geraet.Lokal("\\Windows\\registry.ini");
            if (!File.Exists(datei)) return schlüssel;
            Dictionary<string, string> aktuell = null;
            foreach (string zeile in File.ReadAllLines(datei, Encoding.UTF8))
            {
                string t = zeile.Trim();
                if (t.StartsWith("[") && t.EndsWith("]"))
                {
                    string name = t.Substring(1, t.Length - 2).Trim('\\', ' ');
                    if (!schlüssel.TryGetValue(name, out aktuell))
                        schlüssel[name] = aktuell = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                }
                else if (aktuell != null && t.Contains("="))
                {
                    int eq = t.IndexOf('=');
                    aktuell[t.Substring(0, eq).Trim()] = t.Substring(eq + 1).Trim();
                }
            }
            return schlüssel;
        }

        public CERegistryKey OpenSubKey(string name)
        {
            string pfad = (_pfad.Length == 0 ? name : _pfad + "\\" + name).Trim('\\');
            foreach (string k in Lesen().Keys)
                if (string.Equals(k, pfad, StringComparison.OrdinalIgnoreCase) || k.StartsWith(pfad + "\\", StringComparison.OrdinalIgnoreCase))
                    return new CERegistryKey(pfad);
            return null;
        }

        private Dictionary<string, string> Werte()
        {
            Dictionary<string, string> w;
            return Lesen().TryGetValue(_pfad, out w) ? w : new Dictionary<string, string>();
        }

        public string[] GetValueNames() { return new List<string>(Werte().Keys).ToArray(); }

        /// <summary>
        /// Every value comes back as the string written in the file, where the device registry
        /// gives DWORD values as numbers and binary values as byte arrays.
        /// </summary>
        public object GetValue(string name)
        {
            string v;
            return Werte().TryGetValue(name, out v) ? v : null;
        }
    }
}
