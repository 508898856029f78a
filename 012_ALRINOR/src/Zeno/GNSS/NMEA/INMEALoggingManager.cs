using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents an interface for a NMEA logging manager.
    /// </summary>
    interface INMEALoggingManager
    {
        /// <summary>
        /// Gets all logging ports.
        /// </summary>
        INMEALoggingPort[] GetPorts();

        /// <summary>
        /// Activates a NMEA logging port.
        /// </summary>
        /// <param name="PortName">The name of the port.</param>
        void ActivatePort( String PortName );

        /// <summary>
        /// Deactivates a NMEA logging port.
        /// </summary>
        /// <param name="PortName">The name of the port.</param>
        void DeactivatePort( String PortName );
    }
}
