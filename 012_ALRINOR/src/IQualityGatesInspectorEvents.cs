
namespace ALRINOR {

    namespace Zeno {

        using OnLimitsExceededStateMessageEventHandler = QualityGatesInspectorEvents.OnLimitsExceededStateMessageEventHandler;

        /// <summary>
        /// This interface is used to access the quality gates inspector events. This interface is 
        /// implemented in all TPS, GNSS device drivers.
        /// </summary>
        interface IQualityGatesInspectorEvents {
            /// <summary>
            /// Throws an Error message "Quality gateses exceeded" in the case
            /// the quality gates specified in the Project Settings are exceeded.
            /// </summary>
            event OnLimitsExceededStateMessageEventHandler OnLimitsExceededStateChanged;
        }
    }
}
