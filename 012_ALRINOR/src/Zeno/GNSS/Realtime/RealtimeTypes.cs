using System;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    // Kinds and formats of realtime (RTK/DGPS) correction sources, with the names their callers use.

    public enum RealtimeDeviceConnectionType
    {
        Direct = 0,
        ComPort,
        SerialPort,
        Bluetooth,
        Cable,
        Internal,
        InternalGSM,
        External
    }

    public enum RealtimeSourceConnectionType
    {
        INTERNET = 0,
        EXTERNAL,
        INTERNALGPS,
        DIALUP,
        IP,
        Internet,
        Network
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
        Internet,
        Dialup,
        Radio,
        Code,
        SBAS,
        NETWORK,
        SINGLEBASE,
        DIALUP,
        NTRIP_CLIENT,
        SERIAL_PORT,
        RadioProfile,
        BaseStart,
        RoverStop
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
        PG,
        GB,
        CGR,
        UhfPlus,
        Beacon,
        Grx1200,
        Grx1200Pro,
        Grx1200plusGNSS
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
