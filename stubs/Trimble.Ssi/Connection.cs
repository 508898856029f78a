// Stand-in for Trimble's SSI SDK connection types (Trimble.Ssi.Connection).
// The project names connection types and states of two SDK generations; where two names mean one thing
// (the name a caller passes and the name ConnectionSettings_initialisieren handles), they share one value here.
using System.Collections.Generic;

namespace Trimble.Ssi.Connection
{
    public enum ConnectionType
    {
        None = 0,
        AutoConnect = 1,
        ComPort = 2,
        Bluetooth = 3,
        InternalBluetooth = 4,
        Radio = 5,
        Radio_Bluetooth = 6,
        Network_Sensor_IP_Socket = 7,
        Serial = 8,
        Usb = 9,
        PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH = 10,
        BLUETOOTH_PERSONAL_SOCKETS = 11,
        SHARE_WITH_TCU = 12,
        // newer names for the same connections
        AutomaticUsb = AutoConnect,
        DirectSerial = ComPort,
        GeoTransmitterClik10 = Radio,
        Bluetooth_DeviceAddress = InternalBluetooth,
        TcpIP = Network_Sensor_IP_Socket,
        Mock = None,
    }

    public enum ConnectionState
    {
        Closed = 0,
        Connecting = 1,
        Open = 2,
        Error = 3,
        CLOSED_PARTIALLY = 4,
        REFRESH_INFORMATION = 5,
        // the same open state under its other names
        Good = Open,
        Connected = Open,
    }

    public enum ConnectionParameterType
    {
        Serial,
        Radio,
        Tachymeter_Bluetooth,
        Network_Sensor_Bluetooth,
        Network_Sensor_Bluetooth_Socket,
        Network_Sensor_IP_Socket,
        PHYSICAL_PORT_SENSOR_ALWAYS_CONNECTED_BLUETOOTH,
        BLUETOOTH_PERSONAL_SOCKETS,
        TCPIP,
    }

    public interface IConnectionParameter
    {
        ConnectionParameterType Type { get; }
    }

    public interface IConnectionParameterSerialSettings : IConnectionParameter { int Port { get; set; } }
    public interface IConnectionParameterBluetoothSettings : IConnectionParameter { int Port { get; set; } }
    public interface IConnectionParameterRadioSettings : IConnectionParameter
    {
        int Channel { get; set; }
        int NetworkId { get; set; }
    }
    public interface IConnectionParameterBluetoothSocketSettings : IConnectionParameter
    {
        object BluetoothParameter { get; set; }
        object CreateBluetoothParameter(string address);
    }
    public interface IConnectionParameterBluetoothRadioSettings : IConnectionParameterRadioSettings
    {
        object BluetoothParameter { get; set; }
        object CreateBluetoothParameter(string address);
    }
    public interface IConnectionParameterIPSettings : IConnectionParameter { }

    /// <summary>One parameter object that serves every parameter kind.</summary>
    public sealed class ConnectionParameter : IConnectionParameterSerialSettings, IConnectionParameterBluetoothSettings,
        IConnectionParameterBluetoothSocketSettings, IConnectionParameterBluetoothRadioSettings, IConnectionParameterIPSettings
    {
        public ConnectionParameter(ConnectionParameterType type) { Type = type; }
        public ConnectionParameterType Type { get; }
        public int Port { get; set; }
        public int Channel { get; set; }
        public int NetworkId { get; set; }
        public object BluetoothParameter { get; set; }
        public object CreateBluetoothParameter(string address) => address;
    }

    public class ConnectionSettings
    {
        public ConnectionSettings(ConnectionType type, params IConnectionParameter[] parameters)
        {
            Type = type;
            Parameters = new List<IConnectionParameter>(parameters ?? new IConnectionParameter[0]);
        }
        public ConnectionType Type { get; }
        public IList<IConnectionParameter> Parameters { get; }
    }
}
