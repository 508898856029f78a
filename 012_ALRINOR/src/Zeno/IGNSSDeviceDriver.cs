using ALRINOR.Zeno.Ports;
using ALRINOR.Zeno.GNSS;

namespace ALRINOR.Zeno
{
    /// <summary>
    /// Provides additional functions on top of the ISurveyDeviceDriver Interface.
    /// </summary>
    interface IGNSSDeviceDriver
    {
        /// <summary>
        /// Gets the list of antennas supported by the device.
        /// </summary>
        IGNSSAntenna[] SupportedAntennas { get; }

        /// <summary>
        /// Gets true if antenna name is defined in the device xml description file.
        /// </summary>
        /// <param name="strName"></param>
        /// <returns></returns>
        bool IsAntennaNameValid(string strName);

        /// <summary>
        /// Gets the Alrinor name of the antenna currently connected to a virtual port.
        /// </summary>
        /// <param name="vtPort">virtual port providing connection</param>
        /// <param name="strAntennaName">Alrinor name of antenna in case of success</param>
        /// <returns>true if name could be retrieved, including loading of external configuration</returns>
        bool IsConnectedAntennaSupported(IVirtualPort vtPort, out string strAntennaName);
    }
}
