namespace WebClassLib
{
    /// <summary>
    /// Caster address, credentials and mount point of an NTRIP session, and what it last received.
    /// </summary>
    public class GpsNtripInfo
    {
        public string IPstring { get; set; }
        public int Portname { get; set; }
        public string Username { get; set; }
        public string Password { get; set; }
        public string SelectedPoint { get; set; }
        public MountPoint[] MountPointArray { get; set; }
        public string RcvdString { get; set; }
        public GPS_NTRIP_STATE ntripState { get; set; }
    }

    /// <summary>
    /// One entry (STR line) of the caster's source table.
    /// </summary>
    public class MountPoint
    {
        public string SourcePoint { get; set; }
    }
}
