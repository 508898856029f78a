using System;

namespace ALRINOR {
    namespace Zeno {

        /// <summary>
        /// This interface is used to validate the quality gates values. This interface is 
        /// implemented in all TPS, GNSS device drivers.
        /// The CheckQualityGates method is a blocking method.
        /// </summary>
        interface IQualityGatesInspector {
            /// <summary>
            /// Validates user defined limits for quality indicators against actual values.
            /// </summary>
            /// <returns>
            /// True:
            /// Check successfull (directly calculated or stored from an older run).
            /// False:
            /// Any value comparision failed.
            /// Exception: 
            /// Some device error
            /// </returns>
            bool CheckQualityGates( object Pos );

            /// <summary>
            /// Initializes inspectors internal data buffer to be empty again.
            /// All values (Identifier, Time) are set to their default value.
            /// </summary>
            void Reset();
        }
    }
}
