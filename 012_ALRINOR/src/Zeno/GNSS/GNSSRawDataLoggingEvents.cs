/*
 * Declares parameterless delegates for point occupation and logging state changes, plus one that
 * carries the new estimated position accuracy as a double.
 */
namespace ALRINOR.Zeno.GNSS
{
    internal abstract class GNSSRawDataLoggingEvents
    {
        protected GNSSRawDataLoggingEvents()
        {
        }

        #region Events

        public delegate void OnPointOccupationStartedEventHandler();
        public delegate void OnPointOccupationStoppedEventHandler();
        public delegate void OnPointOccupationAbortedEventHandler();
        public delegate void OnLoggingStartedEventHandler();
        public delegate void OnLoggingStoppedEventHandler();
        public delegate void OnEstimatedPositionAccuracyChangedEventHandler(double NewAccuracy);

        #endregion
    }
}
