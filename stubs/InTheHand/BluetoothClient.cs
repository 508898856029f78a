// Stand-in for InTheHand.Net.Sockets.BluetoothClient (32feet): an RFCOMM link. The link is a TCP
// connection to 127.0.0.1 on the port that INTHEHAND_BLUETOOTH_DEVICES gives the device address.
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Sockets;
using System.Threading.Tasks;
using InTheHand.Net.Bluetooth;

namespace InTheHand.Net.Sockets
{
    public class BluetoothClient : IDisposable
    {
        private readonly TcpClient _tcp = new TcpClient(AddressFamily.InterNetwork);
        private BluetoothEndPoint _remote;
        private readonly Dictionary<long, string> _pins = new Dictionary<long, string>();

        public IAsyncResult BeginConnect(BluetoothEndPoint remoteEP, AsyncCallback requestCallback, object state)
        {
            Task task = Task.Factory.StartNew(delegate(object s)
            {
                StandInDevice device = StandInDevices.Find(remoteEP.Address);
                if (device == null || BluetoothRadio.PrimaryRadio.Mode == RadioMode.PowerOff)
                {
                    throw new SocketException((int)SocketError.HostUnreachable);
                }
                _tcp.Connect(IPAddress.Loopback, device.Port);
                _remote = remoteEP;
            }, state);
            if (requestCallback != null) task.ContinueWith(delegate(Task t) { requestCallback(t); });
            return task;
        }

        public void SetPin(BluetoothAddress device, string pin)
        {
            _pins[device.ToInt64()] = pin;
        }

        public BluetoothDeviceInfo[] DiscoverDevices(int maxDevices, bool authenticated, bool remembered, bool unknown, bool discoverableOnly)
        {
            List<BluetoothDeviceInfo> found = new List<BluetoothDeviceInfo>();
            if (BluetoothRadio.PrimaryRadio.Mode == RadioMode.PowerOff) return found.ToArray();
            foreach (StandInDevice device in StandInDevices.All())
            {
                if (found.Count >= maxDevices) break;
                found.Add(new BluetoothDeviceInfo(device.Address));
            }
            return found.ToArray();
        }

        public bool Connected
        {
            get { return _tcp.Client != null && _tcp.Client.Connected; }
        }

        public Socket Client
        {
            get { return _tcp.Client; }
        }

        public int Available
        {
            get { return _tcp.Available; }
        }

        public BluetoothEndPoint RemoteEndPoint
        {
            get { return Connected ? _remote : null; }
        }

        public NetworkStream GetStream()
        {
            return _tcp.GetStream();
        }

        public void Close()
        {
            _tcp.Close();
        }

        public void Dispose()
        {
            Close();
        }
    }
}
