using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{

    namespace Zeno
    {
        namespace GNSS
        {
            /// <summary>
            /// Represents the interface used to retrieve observations.
            /// </summary>
            [Guid( "7358539D-C55E-4445-9E59-FAB8E38A6D19" ),
            ComVisible( true ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
            public interface IGNSSObservation
            {
                /// <summary>
                /// Gets/sets GNSS systems used to compute the position.
                /// </summary>
                GNSSSystemFlag System { get; set; }

                /// <summary>
                /// Gets/sets the type of solution used to computed a position.
                /// </summary>
                GNSSSolutionType Solution { get; set; }

                /// <summary>
                /// Gets/sets the antenna height of a GNSS position.
                /// </summary>
                Double AntennaHeight { get; set; }

                /// <summary>
                /// Gets/sets the observation time.
                /// </summary>
                UInt32 ObsTimeStatic { get; set; }

                /// <summary>
                /// Gets/sets the observation start time.
                /// </summary>
                DateTime ObsStartTime { get; set; }

                /// <summary>
                /// Gets/sets the number of used satellites.
                /// </summary>
                Int32 NumUsedSatellites { get; set; }

                /// <summary>
                /// Gets/sets the number of visible satellites.
                /// </summary>
                Int32 NumVisibleSatellites { get; set; }

                /// <summary>
                /// Gets the GNSS antenna used for a measurement.
                /// </summary>
                IGNSSAntenna Antenna { get; set; }
            }
        }
    }
}
