// Stand-in for Trimble's SSI SDK GNSS interfaces (Trimble.Ssi.Interfaces.Gnss.*) that 006_NorbeTiaGPS calls:
// positioning, satellites, satellite mask and RTK survey over NTRIP. Declarations only; no GNSS mock driver here.
using System;
using System.Collections.Generic;

namespace Trimble.Ssi.Interfaces.Gnss
{
    public enum ObservationType { Coordinate, CorrectionAge, DilutionOfPrecision, ExtendedDilutionOfPrecision, GpsTime, Precision }

    public interface IGnssObservation { }
    public interface IObservationContainer
    {
        bool HasObservation<T>(ObservationType type) where T : class, IGnssObservation;
        T GetObservation<T>(ObservationType type) where T : class, IGnssObservation;
    }

    public enum SatelliteMaskParameterType { MinElevation, TrackGPS, TrackGlonass, TrackGalileo, TrackBeiDou }
    public interface ISatelliteMaskParameter { SatelliteMaskParameterType Type { get; } }
    public interface ISatelliteMaskParameterMinElevation : ISatelliteMaskParameter { double MinElevation { get; set; } }
    public interface ISatelliteMaskParameterTrackGPS : ISatelliteMaskParameter { bool TrackGPS { get; set; } }
    public interface ISatelliteMaskParameterTrackGlonass : ISatelliteMaskParameter { bool TrackGlonass { get; set; } }
    public interface ISatelliteMaskParameterTrackGalileo : ISatelliteMaskParameter { bool TrackGalileo { get; set; } }
    public interface ISatelliteMaskParameterTrackBeiDou : ISatelliteMaskParameter { bool TrackBeiDou { get; set; } }

    public sealed class SatelliteMask
    {
        public SatelliteMask(IEnumerable<ISatelliteMaskParameter> parameters)
        {
            Parameters = new List<ISatelliteMaskParameter>(parameters ?? new ISatelliteMaskParameter[0]);
        }
        public IList<ISatelliteMaskParameter> Parameters { get; }
    }
}

namespace Trimble.Ssi.Interfaces.Gnss.Positioning
{
    public sealed class Coordinates
    {
        public Coordinates(double latitude, double longitude, double height) { Latitude = latitude; Longitude = longitude; Height = height; }
        /// <summary>Latitude and longitude in radians, height in metres.</summary>
        public double Latitude { get; }
        public double Longitude { get; }
        public double Height { get; }
    }

    public interface ICoordinateObservation : IGnssObservation { Coordinates Coordinates { get; } }
    public interface ICorrectionAgeObservation : IGnssObservation { TimeSpan Age { get; } }
    public interface IDilutionOfPrecisionObservation : IGnssObservation { double HDOP { get; } double PDOP { get; } double VDOP { get; } }
    public interface IExtendedDilutionOfPrecisionObservation : IGnssObservation { double HDOP { get; } double PDOP { get; } double VDOP { get; } }
    public interface IGpsTimeObservation : IGnssObservation { DateTime GpsTime { get; } }
    public interface IPrecisionObservation : IGnssObservation { double HorizontalPrecision { get; } double VerticalPrecision { get; } }

    public sealed class PositioningSettings { }

    public class PositioningObservationEventArgs : EventArgs
    {
        private readonly IObservationContainer _observations;
        public PositioningObservationEventArgs(IObservationContainer observations) { _observations = observations; }
        public IObservationContainer GetObservations() => _observations;
    }

    public interface ISsiPositioning
    {
        event EventHandler<PositioningObservationEventArgs> NewPositioningObservations;
        void StartPositioning(PositioningSettings settings);
        void StopPositioning();
    }
}

namespace Trimble.Ssi.Interfaces.Gnss.Satellites
{
    public enum SatelliteType { GPS, Glonass, Galileo, BeiDou }

    public interface ISatellite
    {
        int Number { get; }
        SatelliteType SatelliteType { get; }
        /// <summary>Radians.</summary>
        double Elevation { get; }
        /// <summary>Radians.</summary>
        double Azimuth { get; }
        double SNR1 { get; }
        bool Used { get; }
    }

    public interface ISatelliteContainer { IEnumerable<ISatellite> Satellites { get; } }

    public class SatelliteUpdateEventArgs : EventArgs
    {
        public SatelliteUpdateEventArgs(ISatelliteContainer container) { SatelliteContainer = container; }
        public ISatelliteContainer SatelliteContainer { get; }
    }

    public interface ISsiSatellites
    {
        event EventHandler<SatelliteUpdateEventArgs> SatellitesUpdate;
        IEnumerable<SatelliteMaskParameterType> ListSupportedSatelliteMaskParameterTypes();
        ISatelliteMaskParameter CreateSatelliteMaskParameter(SatelliteMaskParameterType type);
        void SetSatelliteMask(SatelliteMask mask);
        void StartSatelliteStreaming();
        void StopSatelliteStreaming();
    }
}

namespace Trimble.Ssi.Interfaces.Gnss.Rtk
{
    public enum SurveyState { None, Starting, Started, CorrectionLinkSuspended }
    public enum CorrectionDataSourceType { Ntrip }
    public enum CorrectionDataFormat { CMR, RTCM3 }
    public enum LinkParameterType { InternalInternet, ControllerInternet }

    public interface ICorrectionDataSource { CorrectionDataSourceType Type { get; } }

    public class MountPointRequestedEventArgs : EventArgs
    {
        private readonly Func<IEnumerable<string[]>> _load;
        public MountPointRequestedEventArgs(Func<IEnumerable<string[]>> load) { _load = load; }
        /// <summary>The caster's source table, one string array per STR line.</summary>
        public IEnumerable<string[]> LoadMountPointSourceTable() => _load();
    }

    public interface ICorrectionDataSourceNTRIPSettings : ICorrectionDataSource
    {
        event EventHandler<MountPointRequestedEventArgs> MountPointRequested;
        CorrectionDataFormat DataFormat { get; set; }
        string MountPoint { get; set; }
        string ServerAddress { get; set; }
        int ServerPort { get; set; }
        string User { get; set; }
        string Password { get; set; }
    }

    public interface ILinkParameter { LinkParameterType Type { get; } }
    public interface ILinkParameterControllerInternetSettings : ILinkParameter { }
    public interface ILinkParameterInternalInternetSettings : ILinkParameter
    {
        string APN { get; set; }
        string User { get; set; }
        string Password { get; set; }
        string Pin { get; set; }
    }

    public sealed class SurveySettings
    {
        public SurveySettings(ILinkParameter link, ICorrectionDataSource source) { Link = link; Source = source; }
        public ILinkParameter Link { get; }
        public ICorrectionDataSource Source { get; }
    }

    public sealed class ReferenceStation
    {
        public ReferenceStation(int id) { ID = id; }
        public int ID { get; }
    }

    public class ReferenceStationUpdateEventArgs : EventArgs
    {
        public ReferenceStationUpdateEventArgs(ReferenceStation station) { ReferenceStation = station; }
        public ReferenceStation ReferenceStation { get; }
    }

    public interface ISsiRtkSurvey
    {
        event EventHandler<ReferenceStationUpdateEventArgs> ReferenceStationUpdated;
        SurveyState SurveyState { get; }
        ICorrectionDataSource CreateCorrectionDataSource(CorrectionDataSourceType type);
        IEnumerable<LinkParameterType> ListSupportedLinkParameterTypes();
        ILinkParameter CreateLinkParameter(LinkParameterType type);
        IAsyncResult BeginStartSurvey(SurveySettings settings, AsyncCallback callback, object state);
        void EndStartSurvey(IAsyncResult result);
        void EndSurvey();
    }
}
