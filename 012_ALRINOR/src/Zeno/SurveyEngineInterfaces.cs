using System;
using System.Runtime.InteropServices;

namespace ALRINOR.Zeno
{
    // The survey-engine interfaces that GNSSSurveyEngine, GNSSSettings and GNSSStatusBar implement,
    // with the members their callers use through them.

    public interface ISurveyEngine
    {
        ISurveyDevice Device { get; set; }
        void Startup();
        void Shutdown();
    }

    public interface ISurveyEngineUI
    {
        void ShowAboutDialog(IntPtr hwnd);
        void ShowSettingsDialog(IntPtr hwnd);
    }

    public interface ISurveyEngineSettings
    {
        void Set(int nID, object objData);
        void Get(int nID, out object objData);
    }

    public interface ISurveyStatusbar
    {
    }

    public interface ISurveyStatusbar2
    {
        void OnDeviceChanged(ISurveyDevice dev);
    }

    public interface ISurveyStatusbarEvents
    {
        event SurveyStatusbarEvents.OnStatusbarClosedEventHandler OnStatusbarClosed;
    }

    /// <summary>COM source interface of the status bar events.</summary>
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface _ISurveyStatusbarEvents
    {
        void OnStatusbarClosed();
    }

    /// <summary>A status bar control that shows data of the current survey device.</summary>
    public interface ISurveyStatusbarControl
    {
        ISurveyDevice Device { get; set; }
    }

    interface IProcessStatusEvents
    {
        event ProcessStatusEvents.OnProcessCompletedEventHandler OnProcessCompleted;
    }
}

namespace ALRINOR.Zeno.GNSS
{
    public interface IGNSSSurveyEngine
    {
        bool SearchAntenna();
    }
}

namespace ALRINOR.Zeno.GNSS.Realtime
{
    /// <summary>Connects the engine's current realtime profile (corrections source) to the receiver.</summary>
    public interface IGNSSRealtimeCorrections
    {
        void Connect();
        void Disconnect();
        bool IsConnected();
    }
}
