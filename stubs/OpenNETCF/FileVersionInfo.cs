// Stand-in for OpenNETCF.Diagnostics.FileVersionInfo: reads the version of a file through the desktop framework.
namespace OpenNETCF.Diagnostics
{
    public class FileVersionInfo
    {
        private readonly System.Diagnostics.FileVersionInfo _info;

        private FileVersionInfo(System.Diagnostics.FileVersionInfo info) { _info = info; }

        public static FileVersionInfo GetVersionInfo(string fileName)
        {
            return new FileVersionInfo(System.Diagnostics.FileVersionInfo.GetVersionInfo(fileName));
        }

        public int FileMajorPart { get { return _info.FileMajorPart; } }
    }
}
