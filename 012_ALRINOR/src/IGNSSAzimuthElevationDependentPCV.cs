using System;
using System.Collections.Generic;

namespace ALRINOR
{
    namespace Zeno
    {

        namespace GNSS
        {
            /// <summary>
            /// Interface used to get and set the phase correction values for a certain antenna type.
            /// </summary>
            interface IGNSSAzimuthElevationDependentPCV
            {
                /// <summary>
                /// Gets/sets the azimuth interval.
                /// </summary>
                Int16 AzimuthInterval { get; set; }

                /// <summary>
                /// Gets/sets elevation interval.
                /// </summary>
                Int16 ElevationInterval { get; set; }

                /// <summary>
                /// Sets azimuth elevation dependent corrections for a specified antenna type.
                /// </summary>
                /// <param name="Type">Antenna type to set corrections for</param>
                /// <param name="lstCorrections">List of PCVs</param>
                void SetCorrections( GNSSAntennaType Type, List<double> lstCorrections );

                /// <summary>
                /// Gets azimuth elevation dependent corrections for a specified antenna type.
                /// </summary>
                /// <param name="Type">Antenna type to get corrections for</param>
                /// <param name="lstCorrections">List to be filled with values</param>
                void GetCorrections( GNSSAntennaType Type, out  List<double> lstCorrections );

                /// <summary>
                /// Gets azimuth elevation dependent NGS standard corrections for a specified antenna type.
                /// </summary>
                /// <param name="Type">Antenna type to get corrections for</param>
                /// <param name="lstCorrections">List to be filled with values</param>
                void GetNGSStandardCorrections( GNSSAntennaType Type, out  List<double> lstCorrections );
            }
        }
    }
}
