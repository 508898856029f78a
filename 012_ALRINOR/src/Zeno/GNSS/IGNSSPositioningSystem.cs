namespace ALRINOR.Zeno.GNSS
{
    namespace Devices
    {
        /// <summary>
        /// Used to access the positioning sytem of a GNSS device.
        /// </summary>
        interface IGNSSPositioningSystem
        {
            /// <summary>
            /// Gets the standard deviation of height. 
            /// </summary>
            double StdDevHeight { get; }

            /// <summary>
            /// Gets the standard deviation of posstion. 
            /// </summary>
            double StdDevPosition { get; }

            /// <summary>
            /// Gets the actual position.
            /// </summary>
            GNSS.IGNSSPosition Position { get; }

            /// <summary>
            /// Gets the type of position.
            /// </summary>
            GNSS.GNSSSolutionType PositionType { get; }

            /// <summary>
            /// Gets/sets antenna height of GNSS position.
            /// </summary>
            double AntennaHeight { get; set; }

            /// <summary>
            /// Starts point observation mode of rover device.
            /// </summary>
            void StartPointOccupation();

            /// <summary>
            /// Aborts point observation mode of rover device.
            /// </summary>
            void AbortPointOccupation();

            /// <summary>
            /// Stops point observation mode of rover device.
            /// </summary>
            void StopPointOccupation( out GNSS.IGNSSPosition Pos, out GNSS.IGNSSObservation Obs );

            /// <summary>
            /// Measures a GNSS point. Calling this function blocks duration of measurement!
            /// </summary>
            /// <param name="lNumObsToAverage">Number of observations</param>
            /// MeasurePoint() will return position information that ave at least
            /// the accuracy that is defined in this parameter.
            /// If set to 0 MeasurePoint returns whatever accuracy is available at point
            /// measurement time.
            /// <param name="Pos">IGNSSPosition interface.</param>
            /// <param name="Obs">IGNSSObservation interface.</param>
            void MeasurePoint( int lNumObsToAverage, out GNSS.IGNSSPosition Pos, out GNSS.IGNSSObservation Obs );
        }
    }
}
