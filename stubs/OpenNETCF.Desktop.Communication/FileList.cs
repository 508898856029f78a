// Stand-in for OpenNETCF.Desktop.Communication.FileList: the entries a device folder listing returns.
using System.Collections.Generic;

namespace OpenNETCF.Desktop.Communication
{
    public class FileList : List<FileInformation>
    {
    }
}
