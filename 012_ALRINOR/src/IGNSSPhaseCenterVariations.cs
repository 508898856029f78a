using System;

namespace ALRINOR
{
    namespace Zeno
    {
        namespace GNSS
        {
            /// <summary>
            /// Defines the type of phase center variations.
            /// </summary>
            enum GNSSPhaseCenterVariationType
            {
                /// <summary>
                /// Unknown is 0, so an uninitialised value of this type reads as Unknown. The two
                /// real kinds follow as 1 and 2.
                /// </summary>
                Unknown = 0,
                AzimuthElevationDependent = 1,
                SphericalHarmonics = 2
            };

            /// <summary>
            /// This interface represents the parameter set for phase center variations.
            /// </summary>
            interface IGNSSPhaseCenterVariations
            {
                /// <summary>
                /// Gets the type of phase center variations
                /// </summary>
                GNSSPhaseCenterVariationType Type { get; }
            }
        }
    }
}
