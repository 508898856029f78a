// Stand-in for Trimble's SDK mock GNSS driver: a sensor that reports the position of
// Trimble.Ssi.Mock.MockGnssReceiver once a second, streams its satellites, and runs an RTK survey whose NTRIP
// correction source logs in to the caster it names (NTRIP 1.0) and counts the correction bytes it receives.
using System;
using System.Collections.Generic;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Trimble.Ssi.Connection;
using Trimble.Ssi.Interfaces.Gnss;
using Trimble.Ssi.Interfaces.Gnss.Positioning;
using Trimble.Ssi.Interfaces.Gnss.Rtk;
using Trimble.Ssi.Interfaces.Gnss.Satellites;
using Trimble.Ssi.Interfaces.Power;
using Trimble.Ssi.Interfaces.SensorProperties;
using Trimble.Ssi.Mock;

namespace Trimble.Ssi.Driver.MockGnss
{
    public sealed class MockGnssDriver : IDriver, IDriverInformation
    {
        public IDriverInformation Information => this;
        public string DisplayName => "Mock GNSS";
        public ISensor CreateSensor() => new MockGnssSensor();
        public void Dispose() { }
    }

    public sealed class MockGnssSensor : ISensor, ISsiPositioning, ISsiSatellites, ISsiRtkSurvey, ISsiPower, ISsiSensorProperties
    {
        private ConnectionState _state = ConnectionState.Closed;
        private Timer _positions, _satellites;
        private SurveyState _survey = SurveyState.None;
        private TcpClient _caster;
        private DateTime _lastCorrection = DateTime.MinValue;

        // --- connection ---
        public ConnectionState ConnectionState => _state;
        public IConnectionParameter CreateConnectionParameter(ConnectionParameterType type) => new ConnectionParameter(type);
        public IAsyncResult BeginConnect(ConnectionSettings settings, AsyncCallback callback, object state)
        {
            _state = ConnectionState.Connecting;
            return SsiAsyncResult.Run(() => { _state = ConnectionState.Open; return null; }, callback, state);
        }
        public void EndConnect(IAsyncResult result) => SsiAsyncResult.End(result);
        public void CancelConnect() => _state = ConnectionState.Closed;
        public IAsyncResult BeginDisconnect(AsyncCallback callback, object state)
            => SsiAsyncResult.Run(() => { Stop(); _state = ConnectionState.Closed; return null; }, callback, state);
        public void EndDisconnect(IAsyncResult result) => SsiAsyncResult.End(result);
        public void Dispose() { Stop(); _state = ConnectionState.Closed; }
        public T GetInterface<T>() where T : class => _state == ConnectionState.Open ? this as T : null;

        private void Stop()
        {
            StopPositioning();
            StopSatelliteStreaming();
            EndSurvey();
        }

        // --- positioning ---
        public event EventHandler<PositioningObservationEventArgs> NewPositioningObservations;
        public void StartPositioning(PositioningSettings settings)
        {
            StopPositioning();
            _positions = new Timer(_ => Observe(), null, 0, 1000);
        }
        public void StopPositioning() { if (_positions != null) { _positions.Dispose(); _positions = null; } }

        private void Observe()
        {
            var o = new Observation
            {
                Coordinates = new Coordinates(MockGnssReceiver.Latitude * Math.PI / 180, MockGnssReceiver.Longitude * Math.PI / 180, MockGnssReceiver.Height),
                GpsTime = DateTime.UtcNow,
                HDOP = MockGnssReceiver.Hdop, PDOP = MockGnssReceiver.Pdop, VDOP = MockGnssReceiver.Vdop,
                HorizontalPrecision = MockGnssReceiver.HorizontalPrecision, VerticalPrecision = MockGnssReceiver.VerticalPrecision,
                Age = _lastCorrection == DateTime.MinValue ? TimeSpan.Zero : DateTime.UtcNow - _lastCorrection,
            };
            var c = new ObservationContainer();
            c.Add(ObservationType.Coordinate, o);
            c.Add(ObservationType.GpsTime, o);
            c.Add(ObservationType.DilutionOfPrecision, o);
            c.Add(ObservationType.Precision, o);
            if (_survey == SurveyState.Started) c.Add(ObservationType.CorrectionAge, o);
            NewPositioningObservations?.Invoke(this, new PositioningObservationEventArgs(c));
        }

        // --- satellites ---
        public event EventHandler<SatelliteUpdateEventArgs> SatellitesUpdate;
        public IEnumerable<SatelliteMaskParameterType> ListSupportedSatelliteMaskParameterTypes()
            => (SatelliteMaskParameterType[])Enum.GetValues(typeof(SatelliteMaskParameterType));
        public ISatelliteMaskParameter CreateSatelliteMaskParameter(SatelliteMaskParameterType type) => new SatelliteMaskParameter(type);
        public SatelliteMask Mask { get; private set; }
        public void SetSatelliteMask(SatelliteMask mask) { Mask = mask; }
        public void StartSatelliteStreaming()
        {
            StopSatelliteStreaming();
            _satellites = new Timer(_ =>
            {
                var list = new List<ISatellite>();
                for (int i = 0; i < MockGnssReceiver.Satellites; i++)
                    list.Add(new Satellite { Number = i * 3 + 2, SatelliteType = SatelliteType.GPS, Used = true,
                        Azimuth = (i * 40 % 360) * Math.PI / 180, Elevation = (15 + i * 7 % 70) * Math.PI / 180, SNR1 = 40 + i % 10 });
                SatellitesUpdate?.Invoke(this, new SatelliteUpdateEventArgs(new SatelliteContainer(list)));
            }, null, 0, 1000);
        }
        public void StopSatelliteStreaming() { if (_satellites != null) { _satellites.Dispose(); _satellites = null; } }

        // --- RTK survey over NTRIP ---
        public SurveyState SurveyState => _survey;
        public event EventHandler<ReferenceStationUpdateEventArgs> ReferenceStationUpdated;
        public ICorrectionDataSource CreateCorrectionDataSource(CorrectionDataSourceType type) => new CorrectionDataSourceNTRIP();
        public IEnumerable<LinkParameterType> ListSupportedLinkParameterTypes() => new[] { LinkParameterType.ControllerInternet, LinkParameterType.InternalInternet };
        public ILinkParameter CreateLinkParameter(LinkParameterType type) => new LinkParameter(type);

        public IAsyncResult BeginStartSurvey(SurveySettings settings, AsyncCallback callback, object state)
        {
            _survey = SurveyState.Starting;
            return SsiAsyncResult.Run(() => { StartSurvey((CorrectionDataSourceNTRIP)settings.Source); return null; }, callback, state);
        }
        public void EndStartSurvey(IAsyncResult result) => SsiAsyncResult.End(result);

        private void StartSurvey(CorrectionDataSourceNTRIP ntrip)
        {
            try
            {
                if (string.IsNullOrEmpty(ntrip.MountPoint))
                    ntrip.RequestMountPoint(() => SourceTable(ntrip));
                var c = new TcpClient();
                c.Connect(ntrip.ServerAddress, ntrip.ServerPort);
                var s = c.GetStream();
                string req = "GET /" + ntrip.MountPoint + " HTTP/1.0\r\nUser-Agent: NTRIP MockGnss\r\nAuthorization: Basic " +
                    Convert.ToBase64String(Encoding.ASCII.GetBytes(ntrip.User + ":" + ntrip.Password)) + "\r\n\r\n";
                byte[] r = Encoding.ASCII.GetBytes(req);
                s.Write(r, 0, r.Length);
                string status = ReadLine(s);
                if (!status.StartsWith("ICY 200")) { c.Close(); throw new InvalidOperationException("NTRIP: " + status); }
                _caster = c;
                _survey = SurveyState.Started;
                MockGnssReceiver.CorrectionBytes = 0;
                new Thread(() =>
                {
                    var buf = new byte[4096];
                    try
                    {
                        int n;
                        while ((n = s.Read(buf, 0, buf.Length)) > 0) { MockGnssReceiver.CorrectionBytes += n; _lastCorrection = DateTime.UtcNow; }
                    }
                    catch (Exception) { }
                    if (_survey == SurveyState.Started) _survey = SurveyState.CorrectionLinkSuspended;
                }) { IsBackground = true }.Start();
            }
            catch (Exception) { _survey = SurveyState.None; throw; }
        }

        private static string ReadLine(NetworkStream s)
        {
            var sb = new StringBuilder();
            int b;
            while (!sb.ToString().EndsWith("\r\n") && (b = s.ReadByte()) >= 0) sb.Append((char)b);
            return sb.ToString().Trim();
        }

        private static IEnumerable<string[]> SourceTable(CorrectionDataSourceNTRIP ntrip)
        {
            var list = new List<string[]>();
            using (var c = new TcpClient(ntrip.ServerAddress, ntrip.ServerPort))
            {
                var s = c.GetStream();
                byte[] r = Encoding.ASCII.GetBytes("GET / HTTP/1.0\r\nUser-Agent: NTRIP MockGnss\r\n\r\n");
                s.Write(r, 0, r.Length);
                string line;
                while ((line = ReadLine(s)) != "" && !line.StartsWith("ENDSOURCETABLE"))
                    if (line.StartsWith("STR;")) list.Add(line.Split(';'));
            }
            return list;
        }

        public void EndSurvey()
        {
            if (_caster != null) { _caster.Close(); _caster = null; }
            _survey = SurveyState.None;
        }

        // --- power and properties ---
        public IEnumerable<T> GetPowerSources<T>() where T : IPowerSource
        {
            IPowerSource b = new Battery();
            return b is T t ? new[] { t } : new T[0];
        }
        private sealed class Battery : IInternalBattery { public int Level => MockGnssReceiver.BatteryLevel; }

        public T GetProperty<T>() where T : class, ISensorProperty => new Properties() as T;
        private sealed class Properties : ISensorNameProperty, ISensorSerialNumberProperty, ISensorModelProperty, ISensorFirmwareProperty, ISensorFirmwareWarrantyDateProperty
        {
            string ISensorNameProperty.Value => "Mock GNSS";
            string ISensorSerialNumberProperty.Value => "0000000001";
            string ISensorModelProperty.Value => "Mock GNSS";
            string ISensorFirmwareProperty.Value => Core.SdkInfo.Version;
            DateTime ISensorFirmwareWarrantyDateProperty.Value => DateTime.Today.AddYears(1);
        }
    }
}

namespace Trimble.Ssi.Driver.MockGnss
{
    /// <summary>Observations of one epoch, by type.</summary>
    internal sealed class ObservationContainer : IObservationContainer
    {
        private readonly Dictionary<ObservationType, IGnssObservation> _items = new Dictionary<ObservationType, IGnssObservation>();
        public void Add(ObservationType type, IGnssObservation o) { _items[type] = o; }
        public bool HasObservation<T>(ObservationType type) where T : class, IGnssObservation { IGnssObservation o; return _items.TryGetValue(type, out o) && o is T; }
        public T GetObservation<T>(ObservationType type) where T : class, IGnssObservation { IGnssObservation o; _items.TryGetValue(type, out o); return o as T; }
    }

    /// <summary>One epoch's figures, serving every observation interface.</summary>
    internal sealed class Observation : ICoordinateObservation, ICorrectionAgeObservation, IDilutionOfPrecisionObservation,
        IExtendedDilutionOfPrecisionObservation, IGpsTimeObservation, IPrecisionObservation
    {
        public Coordinates Coordinates { get; set; }
        public TimeSpan Age { get; set; }
        public double HDOP { get; set; }
        public double PDOP { get; set; }
        public double VDOP { get; set; }
        public DateTime GpsTime { get; set; }
        public double HorizontalPrecision { get; set; }
        public double VerticalPrecision { get; set; }
    }

    internal sealed class SatelliteMaskParameter : ISatelliteMaskParameterMinElevation, ISatelliteMaskParameterTrackGPS,
        ISatelliteMaskParameterTrackGlonass, ISatelliteMaskParameterTrackGalileo, ISatelliteMaskParameterTrackBeiDou
    {
        public SatelliteMaskParameter(SatelliteMaskParameterType type) { Type = type; }
        public SatelliteMaskParameterType Type { get; }
        public double MinElevation { get; set; }
        public bool TrackGPS { get; set; }
        public bool TrackGlonass { get; set; }
        public bool TrackGalileo { get; set; }
        public bool TrackBeiDou { get; set; }
    }

    internal sealed class Satellite : ISatellite
    {
        public int Number { get; set; }
        public SatelliteType SatelliteType { get; set; }
        public double Azimuth { get; set; }
        public double Elevation { get; set; }
        public double SNR1 { get; set; }
        public bool Used { get; set; }
    }

    internal sealed class SatelliteContainer : ISatelliteContainer
    {
        public SatelliteContainer(IEnumerable<ISatellite> satellites) { Satellites = new List<ISatellite>(satellites); }
        public IEnumerable<ISatellite> Satellites { get; }
    }

    internal sealed class CorrectionDataSourceNTRIP : ICorrectionDataSourceNTRIPSettings
    {
        public CorrectionDataSourceType Type => CorrectionDataSourceType.Ntrip;
        public CorrectionDataFormat DataFormat { get; set; }
        public string MountPoint { get; set; }
        public string Password { get; set; }
        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string User { get; set; }
        public event EventHandler<MountPointRequestedEventArgs> MountPointRequested;
        /// <summary>Asks the application for a mount point; the source table is loaded on its request.</summary>
        public void RequestMountPoint(Func<IEnumerable<string[]>> load) { MountPointRequested?.Invoke(this, new MountPointRequestedEventArgs(load)); }
    }

    internal sealed class LinkParameter : ILinkParameterControllerInternetSettings, ILinkParameterInternalInternetSettings
    {
        public LinkParameter(LinkParameterType type) { Type = type; }
        public LinkParameterType Type { get; }
        public string APN { get; set; }
        public string User { get; set; }
        public string Password { get; set; }
        public string Pin { get; set; }
    }
}
