// Stand-in for Trimble's SDK mock total station driver: a sensor that answers with the angles and distance
// of Trimble.Ssi.Mock.MockInstrument, turns, searches, locks and tracks like a robotic total station.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Trimble.Ssi.Connection;
using Trimble.Ssi.Interfaces;
using Trimble.Ssi.Interfaces.Joystick;
using Trimble.Ssi.Interfaces.Power;
using Trimble.Ssi.Interfaces.SensorProperties;
using Trimble.Ssi.Interfaces.Servo;
using Trimble.Ssi.Interfaces.Tilt;
using Trimble.Ssi.Interfaces.TotalStation;
using Trimble.Ssi.Interfaces.TotalStation.Observations;
using Trimble.Ssi.Interfaces.TotalStation.Search;
using Trimble.Ssi.Interfaces.TotalStation.Targets;
using Trimble.Ssi.Mock;

namespace Trimble.Ssi.Driver.MockTotalStation
{
    public sealed class MockTotalStationDriver : IDriver, IDriverInformation
    {
        public IDriverInformation Information => this;
        public string DisplayName => "Mock Total Station";
        public ISensor CreateSensor() => new MockTotalStationSensor();
        public void Dispose() { }
    }

    public sealed class MockTotalStationSensor : ISensor, ISsiTargets, ISsiMeasurement, ISsiTracking, ISsiSearch, ISsiServo,
        ISsiJoystick, ISsiTilt, ISsiTrackLight, ISsiIdleAngles, ISsiPpmCorrectionParameter, ISsiPower, ISsiSensorProperties
    {
        private ConnectionState _state = ConnectionState.Closed;
        private ITarget _target;
        private TrackLightState _trackLight = TrackLightState.Off;
        private volatile bool _cancelMeasure, _cancelSearch;
        private Timer _tracking;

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
            => SsiAsyncResult.Run(() => { StopTracking(); _state = ConnectionState.Closed; return null; }, callback, state);
        public void EndDisconnect(IAsyncResult result) => SsiAsyncResult.End(result);
        public void Dispose() { StopTracking(); _state = ConnectionState.Closed; }
        public T GetInterface<T>() where T : class => _state == ConnectionState.Open ? this as T : null;

        private void CheckOpen()
        {
            if (_state != ConnectionState.Open) throw new InvalidOperationException("Sensor not connected");
        }

        // --- targets ---
        public IEnumerable<TargetType> ListSupportedTargetTypes() => new[] { TargetType.Prism, TargetType.PrismAdvanced, TargetType.DirectReflex, TargetType.Trimble360 };
        public ITarget CreateTarget(TargetType type) => new MockTarget(type);
        public ITarget GetTarget() { CheckOpen(); return _target; }
        public void SetTarget(ITarget target)
        {
            CheckOpen();
            var t = (MockTarget)target;
            t.Locked = t.WorkingMode == WorkingMode.Lock && MockInstrument.TargetInView && _target is MockTarget old && old.Locked;
            _target = t;
        }
        public IAsyncResult BeginSetTarget(ITarget target, AsyncCallback callback, object state)
            => SsiAsyncResult.Run(() => { SetTarget(target); return null; }, callback, state);
        public void EndSetTarget(IAsyncResult result) => SsiAsyncResult.End(result);

        // --- measurement ---
        public IEnumerable<MeasurementParameterType> ListSupportedMeasurementParameterTypes(MeasurementType type)
            => new[] { MeasurementParameterType.DistancePrecision, MeasurementParameterType.Mode };
        public IMeasurementParameter CreateMeasurementParameter(MeasurementParameterType type) => new MockMeasurementParameter(type);
        public IAsyncResult BeginMeasure(MeasurementSettings settings, AsyncCallback callback, object state)
        {
            CheckOpen();
            _cancelMeasure = false;
            return SsiAsyncResult.Run(() =>
            {
                Thread.Sleep(MockInstrument.MeasureTimeMs);
                if (_cancelMeasure) throw new Trimble.Ssi.OperationCanceledException();
                bool withDistance = settings.Type == MeasurementType.AngleAndDistance;
                if (withDistance && !MockInstrument.TargetInView) throw new NoTargetException();
                return Observe(withDistance || MockInstrument.TargetInView);
            }, callback, state);
        }
        public IObservationContainer EndMeasure(IAsyncResult result) => (IObservationContainer)SsiAsyncResult.End(result);
        public void CancelMeasure() => _cancelMeasure = true;

        private static IObservationContainer Observe(bool withDistance)
            => new MockObservations(new SphericalAngles(MockInstrument.HorizontalAngle, MockInstrument.VerticalAngle),
                                    withDistance ? (double?)MockInstrument.SlopeDistance : null);

        // --- tracking ---
        public event EventHandler<TrackingObservationsEventArgs> NewTrackingObservations;
        public void StartTracking(TrackingMode mode)
        {
            CheckOpen();
            StopTracking();
            _tracking = new Timer(_ =>
            {
                if (MockInstrument.TargetInView) NewTrackingObservations?.Invoke(this, new TrackingObservationsEventArgs(Observe(true)));
            }, null, 0, 100);
        }
        public void StopTracking() { _tracking?.Dispose(); _tracking = null; }

        // --- search ---
        public ISearchParameter CreateParameter(SearchParameterType type) => new MockSearchParameter();
        public void Search(ISearchParameter parameter)
        {
            CheckOpen();
            _cancelSearch = false;
            Thread.Sleep(100);
            if (_cancelSearch) throw new Trimble.Ssi.OperationCanceledException();
            if (!MockInstrument.TargetInView) throw new NoTargetException();
            if (_target is MockTarget t && t.WorkingMode == WorkingMode.Lock) t.Locked = true;
        }
        public IAsyncResult BeginSearch(ISearchParameter parameter, AsyncCallback callback, object state)
            => SsiAsyncResult.Run(() => { Search(parameter); return null; }, callback, state);
        public void EndSearch(IAsyncResult result) => SsiAsyncResult.End(result);
        public void CancelSearch() => _cancelSearch = true;

        // --- servo, joystick ---
        public ITurnToParameter CreateTurnToParameter(TurnToParameterType type) => new MockTurnTo(type);
        public void TurnTo(ITurnToParameter parameter)
        {
            CheckOpen();
            var p = (MockTurnTo)parameter;
            if (p.Type == TurnToParameterType.Angles)
            {
                MockInstrument.HorizontalAngle = p.Angles.HorizontalAngle;
                MockInstrument.VerticalAngle = p.Angles.VerticalAngle;
            }
            else MockInstrument.HorizontalAngle = p.HorizontalAngle;
            if (_target is MockTarget t) t.Locked = false;
        }
        public IJoystickTurn CreateTurn(JoystickTurnType type) => new MockJoystickTurn();
        public void StartJoystick(IJoystickTurn turn) => CheckOpen();
        public void StopJoystick() => CheckOpen();

        // --- tilt, track light, idle angles, ppm, power, properties ---
        public LevelTilt GetTilt() { CheckOpen(); return new LevelTilt(MockInstrument.TiltTrunnion, MockInstrument.TiltSighting, TiltState.Valid); }
        public TrackLightState GetTrackLightState() => _trackLight;
        public void SetTrackLightState(TrackLightState state) { CheckOpen(); _trackLight = state; }
        public SphericalAngles GetIdleAngles() { CheckOpen(); return new SphericalAngles(MockInstrument.HorizontalAngle, MockInstrument.VerticalAngle); }
        public double RefractiveIndex => 274.41;
        public double CarrierWaveLength => 79.39;
        public IEnumerable<T> GetPowerSources<T>() where T : IPowerSource
            => new IPowerSource[] { new MockBattery() }.OfType<T>();
        public T GetProperty<T>() where T : class, ISensorProperty => new MockProperties() as T;

        private sealed class MockBattery : IInternalBattery { public int Level => MockInstrument.BatteryLevel; }
        private sealed class MockProperties : ISensorNameProperty, ISensorSerialNumberProperty, ISensorModelProperty, ISensorFirmwareProperty
        {
            string ISensorNameProperty.Value => "Mock Total Station";
            string ISensorSerialNumberProperty.Value => "00000000";
            string ISensorModelProperty.Value => "Mock";
            string ISensorFirmwareProperty.Value => "1.0";
        }
    }

    internal sealed class MockTarget : IDirectReflexTarget, ITrimble360Target, ITrimbleMultiTrackTarget
    {
        public MockTarget(TargetType type)
        {
            TargetType = type;
            WorkingMode = type == TargetType.Prism || type == TargetType.DirectReflex ? WorkingMode.NoTrack : WorkingMode.Lock;
        }
        public TargetType TargetType { get; }
        public bool Locked { get; set; }
        public bool UseLaserPointer { get; set; }
        public int TargetId { get; set; }
        public WorkingMode WorkingMode { get; set; }
        public TargetState State => Locked && MockInstrument.TargetInView ? TargetState.Locked : TargetState.NotLocked;
        public bool IsSupported(WorkingMode mode) => TargetType != TargetType.Prism && TargetType != TargetType.DirectReflex;
        public IEnumerable<WorkingMode> ListSupportedWorkingModes()
            => IsSupported(WorkingMode.Lock) ? new[] { WorkingMode.NoTrack, WorkingMode.Lock, WorkingMode.ConstrainX } : new[] { WorkingMode.NoTrack };
        Trimble360CheckIdMode ITrimble360Target.CheckIdMode { get; set; }
        TrimbleMultiTrackCheckIdMode ITrimbleMultiTrackTarget.CheckIdMode { get; set; }
    }

    internal sealed class MockObservations : IObservationContainer, IAngleObservation, IDistanceObservation
    {
        private readonly double? _distance;
        public MockObservations(SphericalAngles angles, double? distance) { Angles = angles; _distance = distance; }
        public SphericalAngles Angles { get; }
        public double SlopeDistance => _distance ?? 0;
        public T GetObservation<T>() where T : class, IObservation
            => typeof(T) == typeof(IDistanceObservation) && _distance == null ? null : this as T;
    }

    internal sealed class MockMeasurementParameter : IMeasurementParameterDistancePrecision, IMeasurementParameterMode
    {
        public MockMeasurementParameter(MeasurementParameterType type) { Type = type; }
        public MeasurementParameterType Type { get; }
        public double StandardDeviation { get; set; } = 0.003;
        public double StandardDeviationMinLimit => 0.001;
        public double StandardDeviationMaxLimit => 0.01;
        public MeasurementMode Mode { get; set; }
    }

    internal sealed class MockSearchParameter : ISearchParameterRelativeAngles
    {
        public SearchParameterType Type => SearchParameterType.RelativeAngles;
        public double HorizontalAngle { get; set; }
        public double VerticalAngle { get; set; }
        public double HorizontalAngleMaximum => 2 * Math.PI;
        public double VerticalAngleMaximum => Math.PI / 2;
    }

    internal sealed class MockTurnTo : ITurnToParameterAngle, ITurnToParameterHorizontalAngle
    {
        public MockTurnTo(TurnToParameterType type) { Type = type; }
        public TurnToParameterType Type { get; }
        public SphericalAngles Angles { get; set; }
        public double HorizontalAngle { get; set; }
    }

    internal sealed class MockJoystickTurn : IJoystickTurnVariableDirection
    {
        public JoystickTurnType Type => JoystickTurnType.VariableDirection;
        public double MaximumSpeed => 1.0;
        public double HorizontalSpeed { get; set; }
        public double VerticalSpeed { get; set; }
    }
}
