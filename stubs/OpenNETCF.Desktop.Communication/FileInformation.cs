// Stand-in for OpenNETCF.Desktop.Communication.FileInformation: one entry of a device folder listing.
using System;
using System.IO;

namespace OpenNETCF.Desktop.Communication
{
    public class FileInformation
    {
        internal FileInformation(string lokalerPfad)
        {
            FileSystemInfo info = Directory.Exists(lokalerPfad) ? (FileSystemInfo)new DirectoryInfo(lokalerPfad) : new FileInfo(lokalerPfad);
            FileName = info.Name;
            CreateTime = info.CreationTime;
            LastAccessTime = info.LastAccessTime;
            LastWriteTime = info.LastWriteTime;
            bool ordner = info is DirectoryInfo;
            FileSize = ordner ? 0 : ((FileInfo)info).Length;
            // Only Directory, Normal and ReadOnly are set; Hidden, System, Archive and the other
            // flags of the local entry are not carried over, where the device reports its own
            // attributes.
            var a = ordner ? RAPI.RAPIFileAttributes.Directory : RAPI.RAPIFileAttributes.Normal;
            if ((info.Attributes & System.IO.FileAttributes.ReadOnly) != 0) a = (a & ~RAPI.RAPIFileAttributes.Normal) | RAPI.RAPIFileAttributes.ReadOnly;
            FileAttributes = (int)a;
        }

        public DateTime CreateTime { get; private set; }
        public DateTime LastAccessTime { get; private set; }
        public DateTime LastWriteTime { get; private set; }
        public int FileAttributes { get; private set; }
        public string FileName { get; private set; }
        public long FileSize { get; private set; }
    }
}
