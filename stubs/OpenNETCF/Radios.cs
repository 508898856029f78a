// Stand-in for OpenNETCF.WindowsMobile.Radios: lists the switchable radios of the device. This machine is
// a desktop whose network is always up: it has one phone radio, kept on.
using System.Collections.Generic;

namespace OpenNETCF.WindowsMobile
{
    public static class Radios
    {
        private static readonly List<IRadio> _radios = new List<IRadio> { new PhoneRadio() };

        public static IList<IRadio> GetRadios() { return _radios; }
    }
}
