using ALRINOR.Zeno.CoordinateSystem;
using System;
using System.Runtime.InteropServices;

namespace ALRINOR
{
    namespace Zeno
    {

        namespace GNSS
        {
            /// <summary>
            /// GSNS observation logging state.
            /// </summary>
            [Guid( "F2CD5DBD-FB3A-4511-BD22-F2784AA1147A" ),
            ComVisible( true )]
            public enum GNSSObservationLoggingState
            {
                /// <summary>
                /// Numbering starts at 1, so the default value 0 of this enum matches no named
                /// member, not even Unknown. The enum is COM visible, so changing these numbers
                /// changes what COM clients receive.
                /// </summary>
                Unknown = 1,
                Static = 2,
                Kinematic = 3
            };

            /// <summary>
            /// Represents the interface used to control the observation logging of of GNSS devices.
            /// </summary>
            [Guid( "1579E353-E024-44DF-8A64-9774230E41A9" ),
            InterfaceType( ComInterfaceType.InterfaceIsIUnknown ),
            ComVisible( true )]
            public interface IGNSSRawDataLogging
            {
                /// <summary>
                /// Gets/sets the name of the GNSS storage where the logged data is stored
                /// </summary>
                String StorageName { get; set; }

                /// <summary>
                /// Gets/sets the logging rate in static state.
                /// A value of 0 means that the rate is not changed any more.
                /// </summary>
                double LoggingRateStatic { get; set; }

                /// <summary>
                /// Gets/sets the logging rate in kinematic state. 
                /// A value of 0 means that the rate is not changed any more.
                /// </summary>
                double LoggingRateKinematic { get; set; }

                /// <summary>
                /// Gets an estimation for the accuracy of the position GNSS observations are logged
                /// with. The value is in meters.
                /// </summary>
                double EstimatedPositionAccuracy { get; }

                /// <summary>
                /// Gets the current GNSS observation logging state.
                /// </summary>
                GNSSObservationLoggingState LoggingState { get; }

                /// <summary>
                /// Gets all supported observation message formats.
                /// </summary>
                GNSSMessageFormat[] SupportedMessageFormats { get; }

                /// <summary>
                /// Gets all supported observation message logging formats.
                /// </summary>
                GNSSLoggingFormat[] SupportedLoggingFormats { get; }

                /// <summary>
                /// Gets/sets the currently used logging format.
                /// </summary>
                GNSSLoggingFormat CurrentLoggingFormat { get; set; }

                /// <summary>
                /// Determines if observations logging is in progress.
                /// </summary>
                /// <returns>True if observation logging is in progress, false otherwise.</returns>
                bool IsLogging();

                /// <summary>
                /// Starts a 'permanent' observation logging action. 
                /// </summary>
                void StartLogging();

                /// <summary>
                /// Stops a 'permanent' observation logging action.
                /// This method e.g. leaves the dynamic state in an automatic dynamic
                /// session determination mode.
                /// </summary>
                void StopLogging();

                /// <summary>
                /// Starts a 'point' observation occupation action.
                /// Depending on the features of the underlying device 
                /// there is no result returned by this method due to sychronous 
                /// operation of GNSS devices. 
                /// Another StopPointOccupation needs to be issued in order to
                /// stop the observation data logging and get hold of logging results.
                /// </summary>
                void StartPointOccupation();

                /// <summary>
                /// Aborts an ongoing 'point' observation occupation.
                /// No data result can be obtained after calling AbortPointOccupation
                /// </summary>
                void AbortPointOccupation();

                /// <summary>
                /// Stops a 'point' observation occupation action.
                /// </summary>
                /// <param name="ulPointNum" > the point number. </param>
                /// <param name="strPointID" > the point id. </param>
                /// <param name="Pos"> interface of the IGNSSPosition object with measurment result data is returned.</param>
                /// <param name="Obs"> interface of the IGNSSObservation object with measurment result data is returned.</param>
                void StopPointOccupation( UInt32 ulPointNum, String strPointID, out IGNSSPosition Pos, out IGNSSObservation Obs );
            }

            /// <summary>
            /// Represents the events of the IGNSSRawDataLogging interface.
            /// </summary>
            interface IGNSSRawDataLoggingEvents
            {
                /// <summary>
                /// Fired when the observation logging of GNSS data is started.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnLoggingStartedEventHandler OnLoggingStarted;

                /// <summary>
                /// Fired when the observation logging of GNSS data is stopped.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnLoggingStoppedEventHandler OnLoggingStopped;

                /// <summary>
                /// Fired when the observation logging of GNSS point data is started.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationStarted;

                /// <summary>
                /// Fired when the observation logging of the GNSS point data is stopped.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationStopped;

                /// <summary>
                /// Fires when the observation logging of GNSS point is aborted.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnPointOccupationStartedEventHandler OnPointOccupationAborted;

                /// <summary>
                /// Fires when the accuracy of GNSS positions to be logged changes
                /// e.g. when the number of satellites in view changes.
                /// </summary>
                event GNSSRawDataLoggingEvents.OnEstimatedPositionAccuracyChangedEventHandler OnEstimatedPositionAccuracyChanged;
            }
        };
    }
};
