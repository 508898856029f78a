/*
 * Declares the COM event types the GPS interface interop code refers to: an empty flags enum, two
 * empty interfaces, seventeen parameterless delegates, an event interface with one event per
 * delegate, and a sink helper with one delegate field per event plus a cookie. The delegates, the
 * events and the sink fields are listed in the same order, so the nth delegate, the nth event and
 * the nth sink field belong together. Every delegate takes no parameters, so a handler learns only
 * that its event fired and receives no data with it.
 */
namespace TGBPPLib
{
    using System;
    using System.Runtime.InteropServices;

    // Types the two interop files use and the first commit lacks, written from those uses only:
    // the files pass no arguments through the handlers, name no flag and call no member of
    // DeviceManager or _IProgressReport, so none are declared here.

    public enum DeviceConnectionFlags
    {
    }

    /// <summary>
    /// Has no members, so it works only as a type name in signatures; nothing can be called through
    /// a reference of this type.
    /// </summary>
    public interface _IProgressReport
    {
    }

    /// <summary>
    /// Also memberless: a DeviceManager reference can be stored and passed along but offers no
    /// operations.
    /// </summary>
    public interface DeviceManager
    {
    }

    /// <summary>
    /// Each handler type returns void and takes no arguments, so raising one needs no event data
    /// and any parameterless void method can subscribe.
    /// </summary>
    public delegate void _IGPSInterfaceEvents_DataUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_SatsUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_RefStationUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_BatteryUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_ModemResponseEventHandler();
    public delegate void _IGPSInterfaceEvents_PacketEventHandler();
    public delegate void _IGPSInterfaceEvents_NmeaOutputEventHandler();
    public delegate void _IGPSInterfaceEvents_DatumRTCMParametersUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_DatumRTCMGridResidualsUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_NtripErrorEventHandler();
    public delegate void _IGPSInterfaceEvents_GPSTiltDataUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_GPSReceiverFileListUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_GPSSessionListUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_GPSDataLoggingInfoUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_GPSDataLoggingFileStreamEventHandler();
    public delegate void _IGPSInterfaceEvents_GNSSConnectionUpdateEventHandler();
    public delegate void _IGPSInterfaceEvents_NtripByteCountEventHandler();

    /// <summary>
    /// ComVisible(false) keeps this managed event interface out of COM type export; it serves .NET
    /// callers that subscribe with += and -=.
    /// </summary>
    [ComVisible(false)]
    public interface _IGPSInterfaceEvents_Event
    {
        /// <summary>
        /// Each event is typed by the delegate of the same name declared above, so a handler made
        /// for one event cannot be attached to another without conversion.
        /// </summary>
        event _IGPSInterfaceEvents_DataUpdateEventHandler DataUpdate;
        event _IGPSInterfaceEvents_SatsUpdateEventHandler SatsUpdate;
        event _IGPSInterfaceEvents_RefStationUpdateEventHandler RefStationUpdate;
        event _IGPSInterfaceEvents_BatteryUpdateEventHandler BatteryUpdate;
        event _IGPSInterfaceEvents_ModemResponseEventHandler ModemResponse;
        event _IGPSInterfaceEvents_PacketEventHandler Packet;
        event _IGPSInterfaceEvents_NmeaOutputEventHandler NmeaOutput;
        event _IGPSInterfaceEvents_DatumRTCMParametersUpdateEventHandler DatumRTCMParametersUpdate;
        event _IGPSInterfaceEvents_DatumRTCMGridResidualsUpdateEventHandler DatumRTCMGridResidualsUpdate;
        event _IGPSInterfaceEvents_NtripErrorEventHandler NtripError;
        event _IGPSInterfaceEvents_GPSTiltDataUpdateEventHandler GPSTiltDataUpdate;
        event _IGPSInterfaceEvents_GPSReceiverFileListUpdateEventHandler GPSReceiverFileListUpdate;
        event _IGPSInterfaceEvents_GPSSessionListUpdateEventHandler GPSSessionListUpdate;
        event _IGPSInterfaceEvents_GPSDataLoggingInfoUpdateEventHandler GPSDataLoggingInfoUpdate;
        event _IGPSInterfaceEvents_GPSDataLoggingFileStreamEventHandler GPSDataLoggingFileStream;
        event _IGPSInterfaceEvents_GNSSConnectionUpdateEventHandler GNSSConnectionUpdate;
        event _IGPSInterfaceEvents_NtripByteCountEventHandler NtripByteCount;
    }

    /// <summary>One sink per subscription: the cookie of its advise and the handler it carries.</summary>
    internal sealed class _IGPSInterfaceEvents_SinkHelper
    {
        /// <summary>
        /// In the COM connection point model the cookie returned by Advise identifies this
        /// connection, and Unadvise needs it to end the connection.
        /// </summary>
        public int m_dwCookie;
        /// <summary>
        /// These delegate fields match the events of _IGPSInterfaceEvents_Event one for one; as
        /// reference fields they stay null until a handler is assigned.
        /// </summary>
        public _IGPSInterfaceEvents_DataUpdateEventHandler m_DataUpdateDelegate;
        public _IGPSInterfaceEvents_SatsUpdateEventHandler m_SatsUpdateDelegate;
        public _IGPSInterfaceEvents_RefStationUpdateEventHandler m_RefStationUpdateDelegate;
        public _IGPSInterfaceEvents_BatteryUpdateEventHandler m_BatteryUpdateDelegate;
        public _IGPSInterfaceEvents_ModemResponseEventHandler m_ModemResponseDelegate;
        public _IGPSInterfaceEvents_PacketEventHandler m_PacketDelegate;
        public _IGPSInterfaceEvents_NmeaOutputEventHandler m_NmeaOutputDelegate;
        public _IGPSInterfaceEvents_DatumRTCMParametersUpdateEventHandler m_DatumRTCMParametersUpdateDelegate;
        public _IGPSInterfaceEvents_DatumRTCMGridResidualsUpdateEventHandler m_DatumRTCMGridResidualsUpdateDelegate;
        public _IGPSInterfaceEvents_NtripErrorEventHandler m_NtripErrorDelegate;
        public _IGPSInterfaceEvents_GPSTiltDataUpdateEventHandler m_GPSTiltDataUpdateDelegate;
        public _IGPSInterfaceEvents_GPSReceiverFileListUpdateEventHandler m_GPSReceiverFileListUpdateDelegate;
        public _IGPSInterfaceEvents_GPSSessionListUpdateEventHandler m_GPSSessionListUpdateDelegate;
        public _IGPSInterfaceEvents_GPSDataLoggingInfoUpdateEventHandler m_GPSDataLoggingInfoUpdateDelegate;
        public _IGPSInterfaceEvents_GPSDataLoggingFileStreamEventHandler m_GPSDataLoggingFileStreamDelegate;
        public _IGPSInterfaceEvents_GNSSConnectionUpdateEventHandler m_GNSSConnectionUpdateDelegate;
        public _IGPSInterfaceEvents_NtripByteCountEventHandler m_NtripByteCountDelegate;
    }
}
