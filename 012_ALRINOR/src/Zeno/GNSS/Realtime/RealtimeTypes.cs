using System;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    // Kinds and formats of realtime (RTK/DGPS) correction sources, with the names their callers use.

    public enum RealtimeDeviceConnectionType
    {
        Direct = 0,
        ComPort,
        Bluetooth,
        Internal,
        External,
        // One thing under the names its callers use: the serial cable, the internal modem.
        SerialPort = ComPort,
        Cable = ComPort,
        InternalGSM = Internal
    }

    public enum RealtimeSourceConnectionType
    {
        INTERNET = 0,
        EXTERNAL,
        INTERNALGPS,
        DIALUP,
        // The NTRIP caster over the internet; IP: the base station dialled up (the dial-up
        // station page's "Internet/RTK").
        Internet = INTERNET,
        Network = INTERNET,
        IP = DIALUP
    }

    public enum RTKDataFormat
    {
        RTCM_1_2 = 0,
        RTCM_9_2,
        RTCM_18_19,
        RTCM_20_21,
        RTCM_v3,
        CMR_plus,
        AlrinorCMR,
        LRK,
        SBAS,
        eNovatelRTCMRTData
    }

    public enum RealtimeProfileType
    {
        None = 0,
        UNKNOWN,
        SBAS,
        NETWORK,
        SINGLEBASE,
        DIALUP,
        NTRIP_CLIENT,
        SERIAL_PORT,
        BaseStart,
        RoverStop,
        // The names the dialog and the wizards use for what RealtimeProfile.Type returns
        // (Code: the SBAS code corrections, which have no properties to edit).
        Internet = NETWORK,
        Dialup = DIALUP,
        Radio = SINGLEBASE,
        RadioProfile = SINGLEBASE,
        Code = SBAS
    }

    public enum RealtimeDeviceType
    {
        GSM = 0,
        CDMA,
        GSMExternal,
        CDMAExternal
    }

    public enum RadioDeviceType
    {
        Radio = 0,
        RadioBeacon,
        RadioCGR,
        Grx1200,
        Grx1200Pro,
        Grx1200plusGNSS,
        // The names the radio selection page (in the order of its list) and the radio properties page use.
        PG = Radio,
        GB = RadioBeacon,
        CGR = RadioCGR,
        UhfPlus = Radio,
        Beacon = RadioBeacon
    }

    public enum RTKNetworkType
    {
        SingleBase = 0,
        Nearest,
        AutoSelect,
        VRS,
        FKP,
        MAX,
        IMAX
    }
}
