// Stand-in for Trimble's SSI SDK core (Trimble.Ssi): drivers, sensors, driver manager, angles and exceptions.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace Trimble.Ssi
{
    /// <summary>Horizontal and vertical angle in radians.</summary>
    public sealed class SphericalAngles
    {
        public SphericalAngles(double horizontalAngle, double verticalAngle)
        {
            HorizontalAngle = horizontalAngle;
            VerticalAngle = verticalAngle;
        }
        public double HorizontalAngle { get; }
        public double VerticalAngle { get; }
    }

    public interface IDriverInformation
    {
        string DisplayName { get; }
    }

    public interface IDriver : IDisposable
    {
        IDriverInformation Information { get; }
        ISensor CreateSensor();
    }

    public interface ISensor : IDisposable
    {
        Connection.ConnectionState ConnectionState { get; }
        Connection.IConnectionParameter CreateConnectionParameter(Connection.ConnectionParameterType type);
        IAsyncResult BeginConnect(Connection.ConnectionSettings settings, AsyncCallback callback, object state);
        void EndConnect(IAsyncResult result);
        void CancelConnect();
        IAsyncResult BeginDisconnect(AsyncCallback callback, object state);
        void EndDisconnect(IAsyncResult result);
        /// <summary>The interface of type T the sensor offers, or null.</summary>
        T GetInterface<T>() where T : class;
    }

    public class OperationCanceledException : Exception
    {
        public OperationCanceledException() : base("Operation canceled") { }
    }

    public class SensorBusyException : Exception
    {
        public SensorBusyException() : base("Sensor busy") { }
    }

    /// <summary>Result of an asynchronous SDK call: runs the work on a pool thread, then calls back.</summary>
    public sealed class SsiAsyncResult : IAsyncResult
    {
        private readonly System.Threading.ManualResetEvent _done = new System.Threading.ManualResetEvent(false);
        public object AsyncState { get; }
        public object Result { get; private set; }
        public Exception Error { get; private set; }
        public bool IsCompleted { get; private set; }
        public bool CompletedSynchronously => false;
        public System.Threading.WaitHandle AsyncWaitHandle => _done;

        private SsiAsyncResult(object state) { AsyncState = state; }

        public static SsiAsyncResult Run(Func<object> work, AsyncCallback callback, object state)
        {
            var ar = new SsiAsyncResult(state);
            System.Threading.ThreadPool.QueueUserWorkItem(_ =>
            {
                try { ar.Result = work(); }
                catch (Exception ex) { ar.Error = ex; }
                ar.IsCompleted = true;
                ar._done.Set();
                callback?.Invoke(ar);
            });
            return ar;
        }

        /// <summary>Waits for the work and hands back its result or throws its error.</summary>
        public static object End(IAsyncResult result)
        {
            var ar = (SsiAsyncResult)result;
            ar._done.WaitOne();
            if (ar.Error != null) throw ar.Error;
            return ar.Result;
        }
    }
}

namespace Trimble.Ssi.Core
{
    /// <summary>Version of this SDK stand-in.</summary>
    public static class SdkInfo
    {
        public const string Version = "stand-in";
    }
}

namespace Trimble.Ssi.DriverManagement
{
    public sealed class IsvDetails
    {
        public IsvDetails(string name, string key)
        {
            Name = name;
            Key = key;
        }
        public string Name { get; }
        public string Key { get; }
    }

    public interface IDriverManager
    {
        void RegisterDriverAssembly(Assembly assembly);
        IList<IDriverInformation> ListAvailableDrivers();
        IDriver CreateDriver(IDriverInformation information);
    }

    /// <summary>Finds the IDriver classes of the registered driver assemblies and creates them.</summary>
    public sealed class DriverManager : IDriverManager
    {
        private readonly List<Type> _drivers = new List<Type>();

        public DriverManager(IsvDetails details)
        {
            Details = details;
        }

        public IsvDetails Details { get; }

        public void RegisterDriverAssembly(Assembly assembly)
        {
            foreach (var t in assembly.GetTypes().Where(t => typeof(IDriver).IsAssignableFrom(t) && !t.IsAbstract && t.IsPublic))
                if (!_drivers.Contains(t)) _drivers.Add(t);
        }

        public IList<IDriverInformation> ListAvailableDrivers()
        {
            return _drivers.Select(t => (IDriverInformation)new DriverInformation(t)).ToList();
        }

        public IDriver CreateDriver(IDriverInformation information)
        {
            return (IDriver)Activator.CreateInstance(((DriverInformation)information).DriverType);
        }

        private sealed class DriverInformation : IDriverInformation
        {
            public DriverInformation(Type t) { DriverType = t; }
            public Type DriverType { get; }
            public string DisplayName => DriverType.FullName;
        }
    }
}
