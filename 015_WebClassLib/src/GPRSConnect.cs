using System.Net.NetworkInformation;

namespace WebClassLib
{
    /// <summary>
    /// The mobile data link the device opens before it talks to the caster. On a desktop host the
    /// network is the host's own and is up or down outside the program; there is no modem to dial.
    /// </summary>
    public class GPRSConnect
    {
        public bool IsConnect
        {
            get { return NetworkInterface.GetIsNetworkAvailable(); }
        }

        public void Connect()
        {
        }
    }
}
