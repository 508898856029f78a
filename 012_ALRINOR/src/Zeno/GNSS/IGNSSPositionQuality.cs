using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Represents the interface standard for a GNSS position quality.
    /// </summary>
    [Guid( "E2A04979-25D6-490b-932F-3576B38F7209" ),
    ComVisible( true ),
    InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
    public interface IGNSSPositionQuality
    {
        /// <summary>
        /// Gets/sets the standard deviation of longitude. 
        /// </summary>
        Double StdDevLongitude { get; set; }

        /// <summary>
        /// Gets/sets the standard deviation of latitude. 
        /// </summary>
        Double StdDevLatitude { get; set; }

        /// <summary>
        /// Gets/sets the standard deviation of height. 
        /// </summary>
        Double StdDevHeight { get; set; }

        /// <summary>
        /// Calculates the overall standard deviation of 2D position.
        /// </summary>
        Double StdDevPos2D { get; }

        /// <summary>
        /// Calculates the overall standard deviation of 3D position.
        /// </summary>
        Double StdDevPos3D { get; }
    }
}
