using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{

    namespace Zeno
    {
        /// <summary>
        /// Values are distinct bits, so types can be or-ed into one value: TPS | GNSS gives 0x3.
        /// Unknown (0) is the default and has no bit set, so it never tests true as a bit.
        /// </summary>
        enum SurveyDeviceDriverType
        {
            Unknown = 0x0,
            TPS = 0x1,
            GNSS = 0x2,
            /// <summary>
            /// Level takes the next free bit after GNSS; a new type would need 0x8 to keep the bits
            /// distinct.
            /// </summary>
            Level = 0x4,
            Gnss = GNSS
        };


        /// <summary>
        /// Represents the interface of a survey device driver.
        /// </summary>
        interface ISurveyDeviceDriver
        {
            /// <summary>
            /// Gets the global unique identifier of the survey device driver.
            /// </summary>
            Guid ID { get; }

            /// <summary>
            /// Gets the device image.
            /// </summary>
            System.Drawing.Image Image { get; }

            /// <summary>
            /// Gets the survey device driver type.
            /// </summary>
            SurveyDeviceDriverType Type { get; }

            /// <summary>
            /// Gets the survey device driver name.
            /// </summary>
            String Name { get; }

            /// <summary>
            /// Gets a description of the survey driver.
            /// </summary>
            String Description { get; }

            /// <summary>
            /// Gets the driver manufacturer.
            /// </summary>
            String Manufacturer { get; }

            /// <summary>
            /// Gets the survey device instance of the survey device driver.
            /// </summary>
            ISurveyDevice Device { get; }

            /// <summary>
            /// Determines if the survey device driver is embedded into the firmware.
            /// </summary>
            /// <returns>True if embedded, false otherwise</returns>
            bool IsDeviceEmbedded();

            /// <summary>
            /// Determines if the survey device driver is installed.
            /// </summary>
            /// <returns>True if installed, false otherwise.</returns>
            bool IsDriverInstalled();
        }
    }
}
