using System;

namespace ALRINOR.Zeno.GNSS.NMEA
{
    /// <summary>
    /// Represents an interface for NMEA GST message.
    /// </summary>
    interface IGSTMessage : INMEAMessage
    {
        /// <summary>
        /// Gets the standard deviation of latitude.
        /// </summary>
        Double StdDevLat { get; }

        /// <summary>
        /// Gets the standard deviation of longitude.
        /// </summary>
        Double StdDevLon { get; }

        /// <summary>
        /// Gets the standard deviation of height.
        /// </summary>
        Double StdDevHeight { get; }

        /// <summary>
        /// Gets the orientation of the semi major axis.
        /// </summary>
        Double OrientationSemiMajorAxis { get; }

        /// <summary>
        /// Gets the standard dev of the semi major axis.
        /// </summary>
        Double StdDevSemiMajorAxis { get; }

        /// <summary>
        /// Gets the standard dev of the semi minor axis.
        /// </summary>
        Double StdDevSemiMinorAxis { get; }

        /// <summary>
        /// Gets the standard deviation of the range inputs.
        /// </summary>
        Double StdDevRangeInputs { get; }

        /// <summary>
        /// Gets the time of envelope. 
        /// </summary>
        DateTime PositionTime { get; }
    }
}
