using System;
using System.Runtime.InteropServices;
using ALRINOR.Zeno.CoordinateSystem;

namespace ALRINOR
{

    namespace Zeno
    {
        namespace GNSS
        {
            /// <summary>
            /// Defines the type of GNSS solution for a position.
            /// </summary>
            [Guid( "F7FD90A6-A40F-4110-BD33-B074BC0D1708" ),
             ComVisible( true )]
            public enum GNSSSolutionType
            {
                /// <summary>
                /// Unknown solution type.
                /// </summary>
                Unknown = 0,
                /// <summary>
                /// Navigated solution type
                /// </summary>
                Navigated,
                /// <summary>
                /// Real-time code solution type.
                /// </summary>
                RealTimeCode,
                /// <summary>
                /// Real-time fixed phase solution type.
                /// </summary>
                RealTimePhaseFixed,
                /// <summary>
                /// Real-time float phase solution type.
                /// </summary>
                RealTimePhaseFloat,
                /// <summary>
                /// Post-processed code solution type.
                /// </summary>
                PostProcessedCode,
                /// <summary>
                /// Post-processed fixed phase solution type.
                /// </summary>
                PostProcessedPhaseFixed,
                /// <summary>
                /// Post-processed float phase solution type.
                /// </summary>
                PostProcessedPhaseFloat,
                Code = RealTimeCode,
                Fixed = RealTimePhaseFloat,
                PhaseFixed = RealTimePhaseFixed
            };

            /// <summary>
            /// Represents the interface standard for a GNSS position.
            /// </summary>
            [Guid( "5FEE2FE7-9246-4D6D-9646-A477165D6F66" ),
            ComVisible( true ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown )]
            public interface IGNSSPosition
            {
                /// <summary>
                /// Gets/sets the geographic longitude of a position.
                /// </summary>
                Double Longitude { get; set; }

                /// <summary>
                /// Gets/sets the geographic latitude of a position.
                /// </summary>
                Double Latitude { get; set; }

                /// <summary>
                /// Gets/sets the height of a position.
                /// </summary>
                Double Height { get; set; }

                /// <summary>
                /// Gets/sets the time of a position.
                /// </summary>
                DateTime Time { get; set; }

                /// <summary>
                /// Gets/sets the type of position.
                /// </summary>
                GNSSSolutionType Type { get; set; }

                /// <summary>
                /// Projects a geographical position to an spatial reference.
                /// </summary>
                /// <param name="SpatialRef">Reference spatial reference</param>
                /// <param name="Pt">Reference to projected point</param>
                void Project( ISpatialReference SpatialRef, ALRINOR.Zeno.CoordinateSystem.IPoint Pt );
            }
        }
    }
}
