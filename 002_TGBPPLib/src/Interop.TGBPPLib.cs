/*
 * Declares two COM interfaces for talking to a native component. Each is bound by its GUID and
 * derives from IUnknown, so calls go through vtable slots in the order the members are declared
 * here, and reordering, adding or removing members would break calls.
 */
namespace TGBPPLib
{
    using System;
    using System.Runtime.InteropServices;
    
    
    [ComImport()]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    [Guid("2527EF7B-5F6E-4168-9EC7-BA004E9C1C36")]
    public interface IGenericDevice
    {
        
        /// <summary>
        /// The progress callback is passed to native code as a COM interface pointer; ReConnect
        /// takes the same two arguments.
        /// </summary>
        void Connect([In()] DeviceConnectionFlags ConnectionFlags, [In()] [MarshalAs(UnmanagedType.Interface)] _IProgressReport Callback);
        
        void RestartInstrument();
        
        void Disconnect();
        
        void ReConnect([In()] DeviceConnectionFlags ConnectionFlags, [In()] [MarshalAs(UnmanagedType.Interface)] _IProgressReport Callback);
        
        [DispId(1610678276)]
        bool IsConnected
        {
            get;
        }
        
        /// <summary>
        /// The marshaller converts each returned BSTR into a managed string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetSerial();
        
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFW();
        
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetType();
        
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetDeviceName();
        
        bool InstrumentNeedsService();
        
        void StartInstrumentEvents([In()] bool on);
    }
    
    [ComImport()]
    [Guid("04DEE5C2-CB15-4106-9D66-26CDF28804F8")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface ISurveyToolsServer
    {
        
        /// <summary>
        /// The returned object is marshalled as a COM interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        DeviceManager GetDeviceManager();
    }
}
