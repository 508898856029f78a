// Stand-in for OpenNETCF.WindowsMobile.PhoneRadio: the phone (cellular) radio of a Windows Mobile device.
namespace OpenNETCF.WindowsMobile
{
    public class PhoneRadio : IRadio
    {
        private RadioState _state = RadioState.On;
        public RadioState RadioState { get { return _state; } set { _state = value; } }
    }
}
