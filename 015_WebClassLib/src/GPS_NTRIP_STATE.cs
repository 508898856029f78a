namespace WebClassLib
{
    /// <summary>
    /// States GpsNtripLib raises. The names its callers wait for or check stand beside the names
    /// the client raises and share their values.
    /// </summary>
    public enum GPS_NTRIP_STATE
    {
        CONNECT,
        DISCONNECT,
        LOGIN,
        RECEIVE,
        GETMOUNTPOINT_END,
        PARSE_EXCEPTION,
        MOUNTPOINT_ERR,
        GpsNtripServerLoginError,

        CONNECTED = LOGIN,
        GpsNtripServerLoginAcknowlegde = LOGIN,
        GpsServerIsOffline = DISCONNECT,
        LOGOUT = DISCONNECT,
        SOURCE_TABLE = GETMOUNTPOINT_END,
        GpsServerGetSourcetableLoginError = MOUNTPOINT_ERR,
        GpsServerGetSourceTableError = PARSE_EXCEPTION
    }
}
