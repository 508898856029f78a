using System;
using System.Diagnostics;
using System.IO;
using System.Threading;
using ALRINOR.Zeno.GNSS;

namespace ALRINORZeno.Tests
{
    /// <summary>A pty pair from socat: A is the engine's end, B the peer's end.</summary>
    internal sealed class PtyPair : IDisposable
    {
        private readonly string folder = Path.Combine(Path.GetTempPath(), "pty_" + Guid.NewGuid().ToString("N"));
        private readonly Process socat;

        public string A { get { return Path.Combine(folder, "a"); } }
        public string B { get { return Path.Combine(folder, "b"); } }

        public PtyPair()
        {
            Directory.CreateDirectory(folder);
            // raw and echo=0 pass bytes through unchanged without echoing them back; ignoreeof
            // keeps each side open after the peer closes; link puts symlinks at the A and B paths.
            socat = Process.Start(new ProcessStartInfo("socat", string.Format("pty,raw,echo=0,ignoreeof,link={0} pty,raw,echo=0,ignoreeof,link={1}", A, B)) { UseShellExecute = false });
            Stopwatch sw = Stopwatch.StartNew();
            // The links appear only once socat has created both ptys, so the constructor polls
            // every 20 ms and gives up after 5 seconds.
            while (!(File.Exists(A) && File.Exists(B)))
            {
                if (sw.ElapsedMilliseconds > 5000) throw new TimeoutException("socat");
                Thread.Sleep(20);
            }
        }

        public void Dispose()
        {
            // socat never exits by itself here, so it is killed; the wait is bounded to 2 seconds
            // before the folder and its links are removed.
            if (!socat.HasExited) socat.Kill();
            socat.WaitForExit(2000);
            Directory.Delete(folder, true);
        }
    }

    /// <summary>
    /// The engine as GPS_Alrinor_GG02_03 drives it, with the antenna stand-in on a pty and the
    /// engine's settings in a folder of its own.
    /// </summary>
    internal sealed class EngineRig : IDisposable
    {
        /// <summary>
        /// Field initializers run before the constructor body, so the pty pair exists when the
        /// receiver opens Line.B.
        /// </summary>
        public readonly PtyPair Line = new PtyPair();
        public readonly ZenoReceiver.Receiver Receiver = new ZenoReceiver.Receiver();
        public readonly string SettingsFolder = Path.Combine(Path.GetTempPath(), "zeno_" + Guid.NewGuid().ToString("N"));
        public GNSSSurveyEngine Engine;

        public EngineRig()
        {
            Receiver.Start(Line.B);
            // SettingsPath is static, so every engine uses the folder of the rig created last.
            GNSSMeasurementEngine.SettingsPath = SettingsFolder;
        }

        public void Start()
        {
            Engine = new GNSSSurveyEngineClass();
            Engine.Startup();
        }

        /// <summary>
        /// The condition is checked before any sleep, so a condition that already holds returns
        /// true at once; otherwise it is polled every 50 ms until timeoutMs has passed.
        /// </summary>
        public static bool WaitFor(Func<bool> condition, int timeoutMs)
        {
            Stopwatch sw = Stopwatch.StartNew();
            while (!condition())
            {
                if (sw.ElapsedMilliseconds > timeoutMs) return false;
                Thread.Sleep(50);
            }
            return true;
        }

        public void Dispose()
        {
            // Errors from Shutdown are swallowed so that the receiver, socat and the folder are
            // still cleaned up.
            try { if (Engine != null) Engine.Shutdown(); } catch (Exception) { }
            Receiver.Stop();
            Line.Dispose();
            try { Directory.Delete(SettingsFolder, true); } catch (Exception) { }
        }
    }
}
