// Stand-in for OpenNETCF.Desktop.Communication.RAPI (remote API to a Windows CE device): every call
// works on the stand-in device's folder (see Geraet.cs). CreateProcess is recorded in the device's
// file "\Windows\prozesse.log" (program and command line, one line each), as the device would run it.
using System;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;

namespace OpenNETCF.Desktop.Communication
{
    public class RAPI : IDisposable
    {
        [Flags]
        public enum RAPIFileAttributes
        {
            ReadOnly = 0x1, Hidden = 0x2, System = 0x4, Directory = 0x10, Archive = 0x20, InROM = 0x40,
            Normal = 0x80, Temporary = 0x100
        }

        public enum RAPIFileTime
        {
            CreateTime = 0, Creation = 0,
            LastAccessTime = 1, LastAccess = 1,
            LastWriteTime = 2, LastWrite = 2
        }

        private bool _connected;

        public bool DevicePresent { get { return Geraet.Vorhanden; } }
        public bool Connected { get { return _connected && Geraet.Vorhanden; } }

        public void Connect()
        {
            if (!Geraet.Vorhanden) throw new RAPIException("Es ist kein Gerät verbunden.");
            _connected = true;
        }

        public void Disconnect() { _connected = false; }
        public void Dispose() { Disconnect(); }

        private void Prüfe()
        {
            if (!Connected) throw new RAPIException("Keine Verbindung zum Gerät.");
        }

        public bool DeviceFileExists(string remoteFileName)
        {
            Prüfe();
            string p = Geraet.Lokal(remoteFileName);
            return File.Exists(p) || Directory.Exists(p);
        }

        public void CopyFileToDevice(string localFileName, string remoteFileName) { CopyFileToDevice(localFileName, remoteFileName, false); }

        // One device link carries one transfer at a time (010 starts two copies of a CAB in parallel).
        private static readonly object _Leitung = new object();

        public void CopyFileToDevice(string localFileName, string remoteFileName, bool overwrite)
        {
            Prüfe();
            lock (_Leitung) File.Copy(localFileName, Geraet.Lokal(remoteFileName), overwrite);
        }

        public void CopyFileFromDevice(string localFileName, string remoteFileName) { CopyFileFromDevice(localFileName, remoteFileName, false); }

        public void CopyFileFromDevice(string localFileName, string remoteFileName, bool overwrite)
        {
            Prüfe();
            File.Copy(Geraet.Lokal(remoteFileName), localFileName, overwrite);
        }

        public void CopyFileOnDevice(string existingFileName, string newFileName, bool overwrite)
        {
            Prüfe();
            File.Copy(Geraet.Lokal(existingFileName), Geraet.Lokal(newFileName), overwrite);
        }

        public void CreateDeviceDirectory(string pathName)
        {
            Prüfe();
            Directory.CreateDirectory(Geraet.Lokal(pathName));
        }

        /// <summary>A Windows CE shortcut file: the length of the target, "#", the target.</summary>
        public void CreateDeviceShortcut(string shortcutName, string target)
        {
            Prüfe();
            File.WriteAllText(Geraet.Lokal(shortcutName), target.Length + "#" + target, Encoding.ASCII);
        }

        public void DeleteDeviceFile(string fileName)
        {
            Prüfe();
            string p = Geraet.Lokal(fileName);
            if (!File.Exists(p)) throw new RAPIException("Datei nicht gefunden: " + fileName);
            File.Delete(p);
        }

        public void CreateProcess(string applicationName) { CreateProcess(applicationName, string.Empty); }

        public void CreateProcess(string applicationName, string commandLine)
        {
            Prüfe();
            if (!File.Exists(Geraet.Lokal(applicationName))) throw new RAPIException("Programm nicht gefunden: " + applicationName);
            string log = Geraet.Lokal("\\Windows\\prozesse.log");
            Directory.CreateDirectory(Path.GetDirectoryName(log));
            File.AppendAllText(log, applicationName + " " + commandLine + Environment.NewLine);
            // Unlike the device, which starts the program and returns at once, a shell script
            // beside the program (its path plus ".sh") is run here with /bin/sh in the script's
            // folder. The call waits until the script ends, and the command line is passed on
            // unquoted.
            string skript = Geraet.Lokal(applicationName) + ".sh";
            if (!File.Exists(skript)) return;
            var start = new System.Diagnostics.ProcessStartInfo("/bin/sh", "\"" + skript + "\" " + commandLine);
            start.WorkingDirectory = Path.GetDirectoryName(skript);
            start.UseShellExecute = false;
            using (var prozess = System.Diagnostics.Process.Start(start)) prozess.WaitForExit();
        }

        public FileList EnumFiles(string fileName)
        {
            Prüfe();
            var liste = new FileList();
            string name = fileName ?? string.Empty;
            int trenner = name.LastIndexOfAny(new[] { '\\', '/' });
            string ordner = trenner < 0 ? string.Empty : name.Substring(0, trenner);
            string muster = trenner < 0 ? name : name.Substring(trenner + 1);
            string lokal = Geraet.Lokal(ordner);
            if (!Directory.Exists(lokal)) return liste;
            foreach (string eintrag in Directory.EnumerateFileSystemEntries(lokal))
            {
                string n = Path.GetFileName(eintrag);
                if (Regex.IsMatch(n, "^" + Regex.Escape(muster).Replace("\\*", ".*").Replace("\\?", ".") + "$", RegexOptions.IgnoreCase))
                    liste.Add(new FileInformation(eintrag));
            }
            return liste;
        }

        public void GetDeviceSystemInfo(out SYSTEM_INFO pSI)
        {
            Prüfe();
            // Fixed values: always ARM and one processor, with page size and the other fields left
            // at zero, where a real device reports its own.
            pSI = new SYSTEM_INFO();
            pSI.wProcessorArchitecture = ProcessorArchitecture.ARM;
            pSI.dwNumberOfProcessors = 1;
        }

        public void SetDeviceFileAttributes(string fileName, RAPIFileAttributes attributes)
        {
            Prüfe();
            string p = Geraet.Lokal(fileName);
            if (!File.Exists(p)) throw new RAPIException("Datei nicht gefunden: " + fileName);
            // Only ReadOnly is carried over; Hidden, System, Archive and the other flags are
            // dropped, where the device stores them all.
            File.SetAttributes(p, (attributes & RAPIFileAttributes.ReadOnly) != 0 ? FileAttributes.ReadOnly : FileAttributes.Normal);
        }

        public void SetDeviceFileTime(string fileName, RAPIFileTime desiredTime, DateTime newTime)
        {
            Prüfe();
            string p = Geraet.Lokal(fileName);
            switch (desiredTime)
            {
                case RAPIFileTime.CreateTime: File.SetCreationTime(p, newTime); break;
                case RAPIFileTime.LastAccessTime: File.SetLastAccessTime(p, newTime); break;
                default: File.SetLastWriteTime(p, newTime); break;
            }
        }
    }
}
