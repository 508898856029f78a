using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{
    namespace Zeno
    {
        namespace GNSS
        {
            /// <summary>
            /// Represents the interface used to retrieve the antenna offests of a device.
            /// </summary>
            [Guid( "1CB3BC2A-F67A-4C94-9461-9700597B80C2" ),
            ComVisible( true ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
            public interface IGNSSAntennaOffsets // Represents a list of antenna offsets to be used in a survey
            {
                /// <summary>
                /// Gets/sets the offset to the antenna phase center to east. 
                /// </summary>
                double OffsetE { get; set; }

                /// <summary>
                /// Gets/sets the offset to the antenna phase center to north. 
                /// </summary>
                double OffsetN { get; set; }

                /// <summary>
                /// Gets/sets the offset to the antenna phase center to up. 
                /// </summary>
                double OffsetH { get; set; }

                /// <summary>
                /// Sets all offsets of the interface. 
                /// </summary>
                /// <param name="dOfsE">East componentn of a GNSS antenna offset</param>
                /// <param name="dOfsN">North offset of a GNSS antenna</param>
                /// <param name="dOfsH">Height offset of a GNSS antenna</param>
                void SetOffsets( double dOfsE, double dOfsN, double dOfsH );

                /// <summary>
                /// Gets all offsets of the interface. 
                /// </summary>
                /// <param name="dOfsE">East componentn of a GNSS antenna offset</param>
                /// <param name="dOfsN">North offset of a GNSS antenna</param>
                /// <param name="dOfsH">Height offset of a GNSS antenna</param>
                void GetOffsets( out double dOfsE, out double dOfsN, out double dOfsH );
            }
        }
    }
}
