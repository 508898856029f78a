using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// Represents the interface standard for a GNSS position dilution of precision.
    /// </summary>
    [Guid( "6A1895EF-64AD-4f16-8962-4CD8E5757B7F" ),
    ComVisible( true ),
    InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
    public interface IGNSSPositionDOP
    {
        /// <summary>
        /// Gets/sets the horizontal dilution of precision.
        /// </summary>
        Double HDOP { get; set; }

        /// <summary>
        /// Gets/sets the position dilution of precision.
        /// </summary>
        Double PDOP { get; set; }

        /// <summary>
        /// Gets/sets the vertical dilution of precision.
        /// </summary>
        Double VDOP { get; set; }

        /// <summary>
        /// Gets/sets the geometric dilution of precision.
        /// </summary>
        Double GDOP { get; set; }

        /// <summary>
        /// Gets/sets the time dilution of precision.
        /// </summary>
        Double TDOP { get; set; }
    }
}
