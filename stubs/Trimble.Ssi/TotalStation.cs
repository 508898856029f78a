// Stand-in for Trimble's SSI SDK total-station interfaces (Trimble.Ssi.Interfaces.*): targets, measurement,
// tracking, search, servo, joystick, tilt, track light, idle angles, ppm, power and sensor properties.
using System;
using System.Collections.Generic;

namespace Trimble.Ssi.Interfaces
{
    public interface ISsiPpmCorrectionParameter
    {
        double RefractiveIndex { get; }
        double CarrierWaveLength { get; }
    }
}

namespace Trimble.Ssi.Interfaces.Power
{
    public interface IPowerSource { }
    public interface IInternalBattery : IPowerSource { int Level { get; } }
    public interface ISsiPower { IEnumerable<T> GetPowerSources<T>() where T : IPowerSource; }
}

namespace Trimble.Ssi.Interfaces.SensorProperties
{
    public interface ISensorProperty { }
    public interface ISensorNameProperty : ISensorProperty { string Value { get; } }
    public interface ISensorSerialNumberProperty : ISensorProperty { string Value { get; } }
    public interface ISensorModelProperty : ISensorProperty { string Value { get; } }
    public interface ISensorFirmwareProperty : ISensorProperty { string Value { get; } }
    public interface ISensorFirmwareWarrantyDateProperty : ISensorProperty { DateTime Value { get; } }
    public interface ISsiSensorProperties { T GetProperty<T>() where T : class, ISensorProperty; }
}

namespace Trimble.Ssi.Interfaces.Tilt
{
    public enum TiltState { Unvalidated, Valid, OutOfRange }
    public sealed class LevelTilt
    {
        public LevelTilt(double trunnion, double sighting, TiltState state) { Trunnion = trunnion; Sighting = sighting; State = state; }
        public double Trunnion { get; }
        public double Sighting { get; }
        public TiltState State { get; }
    }
    public interface ISsiTilt { LevelTilt GetTilt(); }
}

namespace Trimble.Ssi.Interfaces.Servo
{
    public enum TurnToParameterType { Angles, HorizontalAngle }
    public interface ITurnToParameter { TurnToParameterType Type { get; } }
    public interface ITurnToParameterAngle : ITurnToParameter { SphericalAngles Angles { get; set; } }
    public interface ITurnToParameterHorizontalAngle : ITurnToParameter { double HorizontalAngle { get; set; } }
    public interface ISsiServo
    {
        ITurnToParameter CreateTurnToParameter(TurnToParameterType type);
        void TurnTo(ITurnToParameter parameter);
    }
}

namespace Trimble.Ssi.Interfaces.Joystick
{
    public enum JoystickTurnType { VariableDirection }
    public interface IJoystickTurn { JoystickTurnType Type { get; } }
    public interface IJoystickTurnVariableDirection : IJoystickTurn
    {
        double MaximumSpeed { get; }
        double HorizontalSpeed { get; set; }
        double VerticalSpeed { get; set; }
    }
    public interface ISsiJoystick
    {
        IJoystickTurn CreateTurn(JoystickTurnType type);
        void StartJoystick(IJoystickTurn turn);
        void StopJoystick();
    }
}

namespace Trimble.Ssi.Interfaces.TotalStation
{
    public enum TrackLightState { Off, On }
    public interface ISsiTrackLight
    {
        TrackLightState GetTrackLightState();
        void SetTrackLightState(TrackLightState state);
    }
    public interface ISsiIdleAngles { SphericalAngles GetIdleAngles(); }
}

namespace Trimble.Ssi.Interfaces.TotalStation.Observations
{
    public enum MeasurementType { AngleAndDistance, AngleAndOrDistance }
    public enum MeasurementParameterType { DistancePrecision, Mode }
    public enum MeasurementMode { Default, Fast }
    public enum TrackingMode { AnglesAndDistance }

    public interface IObservation { }
    public interface IAngleObservation : IObservation { SphericalAngles Angles { get; } }
    public interface IDistanceObservation : IObservation { double SlopeDistance { get; } }
    public interface IObservationContainer { T GetObservation<T>() where T : class, IObservation; }

    public interface IMeasurementParameter { MeasurementParameterType Type { get; } }
    public interface IMeasurementParameterDistancePrecision : IMeasurementParameter
    {
        double StandardDeviation { get; set; }
        double StandardDeviationMinLimit { get; }
        double StandardDeviationMaxLimit { get; }
    }
    public interface IMeasurementParameterMode : IMeasurementParameter { MeasurementMode Mode { get; set; } }

    public sealed class MeasurementSettings
    {
        public MeasurementSettings(MeasurementType type) : this(type, null) { }
        public MeasurementSettings(MeasurementType type, IEnumerable<IMeasurementParameter> parameters)
        {
            Type = type;
            Parameters = new List<IMeasurementParameter>(parameters ?? new IMeasurementParameter[0]);
        }
        public MeasurementType Type { get; }
        public IList<IMeasurementParameter> Parameters { get; }
    }

    public interface ISsiMeasurement
    {
        IEnumerable<MeasurementParameterType> ListSupportedMeasurementParameterTypes(MeasurementType type);
        IMeasurementParameter CreateMeasurementParameter(MeasurementParameterType type);
        IAsyncResult BeginMeasure(MeasurementSettings settings, AsyncCallback callback, object state);
        IObservationContainer EndMeasure(IAsyncResult result);
        void CancelMeasure();
    }

    public class TrackingObservationsEventArgs : EventArgs
    {
        private readonly IObservationContainer _measurement;
        public TrackingObservationsEventArgs(IObservationContainer measurement) { _measurement = measurement; }
        public IObservationContainer GetMeasurement() => _measurement;
    }

    public interface ISsiTracking
    {
        event EventHandler<TrackingObservationsEventArgs> NewTrackingObservations;
        void StartTracking(TrackingMode mode);
        void StopTracking();
    }

    public class InvalidMeasurementException : Exception
    {
        public InvalidMeasurementException(string message, bool stdDevNotReached, bool tiltOutOfRange, bool wrongTargetDistance) : base(message)
        {
            IsStdDevNotReached = stdDevNotReached;
            IsTiltOutOfRange = tiltOutOfRange;
            IsWrongTargetDistance = wrongTargetDistance;
        }
        public bool IsStdDevNotReached { get; }
        public bool IsTiltOutOfRange { get; }
        public bool IsWrongTargetDistance { get; }
    }
}

namespace Trimble.Ssi.Interfaces.TotalStation.Search
{
    public enum SearchParameterType { RelativeAngles }
    public interface ISearchParameter { SearchParameterType Type { get; } }
    public interface ISearchParameterRelativeAngles : ISearchParameter
    {
        double HorizontalAngle { get; set; }
        double VerticalAngle { get; set; }
        double HorizontalAngleMaximum { get; }
        double VerticalAngleMaximum { get; }
    }
    public interface ISsiSearch
    {
        ISearchParameter CreateParameter(SearchParameterType type);
        void Search(ISearchParameter parameter);
        IAsyncResult BeginSearch(ISearchParameter parameter, AsyncCallback callback, object state);
        void EndSearch(IAsyncResult result);
        void CancelSearch();
    }
}

namespace Trimble.Ssi.Interfaces.TotalStation.Targets
{
    public enum TargetType { Prism, PrismAdvanced, DirectReflex, Trimble360, MultiTrackPrism }
    public enum TargetState { NotLocked, Locked }
    public enum WorkingMode { NoTrack, Lock, ConstrainX }
    public enum Trimble360CheckIdMode { CheckFullLock, DisableCheckIdLock, CheckIdPermanent }
    public enum TrimbleMultiTrackCheckIdMode { CheckFullLock, DisableCheckIdLock }

    public interface ITarget { TargetType TargetType { get; } }
    public interface IDirectReflexTarget : ITarget { bool UseLaserPointer { get; set; } }
    public interface IPrismIdTarget : ITarget { int TargetId { get; set; } }
    public interface IPrismAdvancedTarget : ITarget
    {
        WorkingMode WorkingMode { get; set; }
        TargetState State { get; }
        bool IsSupported(WorkingMode mode);
        IEnumerable<WorkingMode> ListSupportedWorkingModes();
    }
    public interface ITrimble360Target : IPrismAdvancedTarget, IPrismIdTarget { Trimble360CheckIdMode CheckIdMode { get; set; } }
    public interface ITrimbleMultiTrackTarget : IPrismAdvancedTarget, IPrismIdTarget { TrimbleMultiTrackCheckIdMode CheckIdMode { get; set; } }

    public interface ISsiTargets
    {
        IEnumerable<TargetType> ListSupportedTargetTypes();
        ITarget CreateTarget(TargetType type);
        ITarget GetTarget();
        void SetTarget(ITarget target);
        IAsyncResult BeginSetTarget(ITarget target, AsyncCallback callback, object state);
        void EndSetTarget(IAsyncResult result);
    }

    public class NoTargetException : Exception
    {
        public NoTargetException() : base("E_NoTarget: no target found") { }
    }
    public class TargetLostException : Exception
    {
        public TargetLostException() : base("E_TargetLost: target lost") { }
    }
}
