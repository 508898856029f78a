// Stand-in for OpenNETCF.Desktop.Communication.SYSTEM_INFO and ProcessorArchitecture: the device's
// system information (the stand-in device is an ARM device).
namespace OpenNETCF.Desktop.Communication
{
    public enum ProcessorArchitecture : ushort
    {
        Intel = 0, MIPS = 1, Alpha = 2, PPC = 3, SHX = 4, ARM = 5, IA64 = 6, Alpha64 = 7, Unknown = 0xFFFF
    }

    public struct SYSTEM_INFO
    {
        public ProcessorArchitecture wProcessorArchitecture;
        public ushort wReserved;
        public int dwPageSize;
        public int dwNumberOfProcessors;
    }
}
