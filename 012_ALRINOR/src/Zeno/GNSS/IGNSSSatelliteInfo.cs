using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Represents the interface used to access the satellite info used by GNSS rover applicationset al.
    /// </summary>
    interface IGNSSSatelliteInfo
    {
        /// <summary>
        /// Gets/sets the number of the satellite.
        /// </summary>
        int SatelliteNr { get; set; }

        /// <summary>
        /// Gets/sets the SignalNoiseRatio of the satellite.
        /// </summary>
        int SignalNoiseRatio { get; set; }

        /// <summary>
        /// Gets/sets the Azimuth of the satellite.
        /// </summary>
        int Azimuth { get; set; }

        /// <summary>
        /// Gets/sets the Elevation of the satellite.
        /// </summary>
        int Elevation { get; set; }

        /// <summary>
        /// Gets the type of the satellite.
        /// </summary>
        GNSSSystem Type { get; }
    }
}
