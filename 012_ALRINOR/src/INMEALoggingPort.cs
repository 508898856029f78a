using System;
using System.Runtime.InteropServices;

namespace ALRINOR {
    namespace Zeno {
        namespace GNSS {
            namespace NMEA {
                /// <summary>
                ///  Represents a NMEA logging device.
                /// </summary>
                [Guid( "48A38877-6593-4f39-B55E-9F3FC699E7FB" ),
                InterfaceType( ComInterfaceType.InterfaceIsIUnknown ),
                ComVisible( true )]
                public interface INMEALoggingPort {
                    /// <summary>
                    /// Gets the name of the NMEA logging port.
                    /// </summary>
                    String PortName { get; }

                    /// <summary>
                    /// Gets/sets the display name of the NMEA logging port.
                    /// </summary>
                    String DisplayName { get; set; }

                    /// <summary>
                    /// Gets/sets the activation state of the NMEA logging por.
                    /// </summary>
                    bool Active { get; set; }

                    /// <summary>
                    /// Gets/sets a flag determining if the NMEA logging device is connected via bluetooth.
                    /// </summary>
                    bool IsBluetoothPort { get; set; }

                    /// <summary>
                    /// Gets/sets the logging port communication parameters.
                    /// </summary>
                    Ports.ISerialPort Settings { get; set; }

                    /// <summary>
                    /// Opens the NMEA logging device for NMEA message logging.
                    /// </summary>
                    void Open();

                    /// <summary>
                    /// Closes the NMEA logging device.
                    /// </summary>
                    void Close();

                    /// <summary>
                    /// Writes a message to the NMEA logging device.
                    /// </summary>
                    /// <param name="strMessage">Message to be written.</param>
                    void WriteLine( String strMessage );
                }
            }
        }
    }
}
