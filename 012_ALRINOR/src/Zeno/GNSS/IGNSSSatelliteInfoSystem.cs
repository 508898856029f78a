using System.Collections.Generic;

namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Interface providing access to the satellite information of a GNSS device.
        /// </summary>
        interface IGNSSSatelliteInfoSystem
        {
            /// <summary>
            /// Gets the number of tracked satellites of a satellite system.
            /// </summary>
            /// <param name="System">Satellite system.</param>
            /// <returns>Number of tracked satellites.</returns>
            int QueryNumTrackedSatellites( GNSSSystem System );

            /// <summary>
            /// Gets the number of visible satellites of a satellite system.
            /// </summary>
            /// <param name="System">Satellite system.</param>
            /// <returns>Number of visible satellites.</returns>
            int QueryNumVisibleSatellites( GNSSSystem System );

            /// <summary>
            /// Gets the information of all satellites.
            /// </summary>
            /// <returns>Collection with satellite info.</returns>
            IEnumerable<IGNSSSatelliteInfo> GetSatellites();
        }
    }
}
