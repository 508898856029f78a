// Stand-in for the Windows CE device behind RAPI: its file system is a local folder. The folder comes
// from the setting RAPI_Geraeteordner (environment variable of that name, else the appSettings key of
// that name in the program's .config). Without the setting or the folder no device is connected.
// Device paths ("\Program Files\GEO mobile\x.ini") are resolved below that folder, ignoring case as
// Windows CE does.
using System;
using System.Configuration;
using System.IO;

namespace OpenNETCF.Desktop.Communication
{
    internal static class Geraet
    {
        internal const string Einstellung = "RAPI_Geraeteordner";

        internal static string Wurzel
        {
            get
            {
                string w = Environment.GetEnvironmentVariable(Einstellung);
                if (string.IsNullOrEmpty(w))
                {
                    try { w = ConfigurationManager.AppSettings[Einstellung]; } catch (ConfigurationException) { w = null; }
                }
                return string.IsNullOrEmpty(w) ? null : Path.GetFullPath(w);
            }
        }

        internal static bool Vorhanden { get { string w = Wurzel; return w != null && Directory.Exists(w); } }

        /// <summary>Local path of a device path; existing entries are matched without regard to case.</summary>
        internal static string Lokal(string geraetepfad)
        {
            string wurzel = Wurzel;
            if (wurzel == null) throw new RAPIException("Kein Gerät verbunden.");
            string aktuell = wurzel;
            foreach (string teil in (geraetepfad ?? string.Empty).Split(new[] { '\\', '/' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string kandidat = Path.Combine(aktuell, teil);
                if (!File.Exists(kandidat) && !Directory.Exists(kandidat) && Directory.Exists(aktuell))
                {
                    foreach (string eintrag in Directory.EnumerateFileSystemEntries(aktuell))
                        if (string.Equals(Path.GetFileName(eintrag), teil, StringComparison.OrdinalIgnoreCase)) { kandidat = eintrag; break; }
                }
                aktuell = kandidat;
            }
            return aktuell;
        }
    }

    public class RAPIException : Exception
    {
        public RAPIException(string message) : base(message) { }
    }
}
