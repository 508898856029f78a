using System;
using ALRINOR.Zeno;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Ports;
using Xunit;

namespace ALRINORZeno.Tests
{
    public class RealtimeTests
    {
        private static readonly byte[] Rtcm3Frame = { 0xD3, 0x00, 0x04, 0x3E, 0xD0, 0x00, 0x03, 0x8A, 0x0E, 0x1C };

        private static IRealtimeProfile NtripProfile(int port, string password)
        {
            IRealtimeProfile profile = GNSSMeasurementEngine.ProfileManager.CreateProfile();
            profile.Name = "NTRIP";
            InternetConnectionActive inet = new InternetConnectionActive();
            inet.Server.Address = "127.0.0.1";
            inet.Server.PortNumber = port;
            inet.Server.UserID = "zeno";
            inet.Server.Password = password;
            inet.MountpointID = "ZENO";
            profile.Device = new MobilePhone { SourceConnection = inet };
            return profile;
        }

        // Job: realtime corrections connect and disconnect (as GG02_03 does it).
        [Fact]
        public void CorrectionsConnectReachTheReceiverAndDisconnect()
        {
            // Port 0 is passed to the constructor, and after Start the profile is given
            // caster.Port.
            NtripCaster.Caster caster = new NtripCaster.Caster("127.0.0.1", 0) { User = "zeno", Password = "secret" };
            caster.MountPoints.Add("ZENO");
            caster.Start();
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                rig.Engine.Device.Port = new ComPort(rig.Line.A);
                rig.Engine.Device.Connect();
                GNSSMeasurementEngine.ProfileManager.CurrentProfile = NtripProfile(caster.Port, "secret");
                IGNSSRealtimeCorrections rtk = rig.Engine;

                rtk.Connect();
                Assert.True(rtk.IsConnected());
                Assert.Equal("RTCMV3", rig.Receiver.InterfaceMode);

                IGNSSPositioningSystem pos = (IGNSSPositioningSystem)rig.Engine.Device;
                Assert.True(EngineRig.WaitFor(() =>
                {
                    caster.SendCorrections("ZENO", Rtcm3Frame);
                    return pos.PositionType == GNSSSolutionType.RealTimePhaseFixed;
                }, 8000));
                // At least one whole 10-byte frame must have been counted for RtkFixed to be true.
                Assert.True(rig.Receiver.CorrectionBytes >= Rtcm3Frame.Length);

                rtk.Disconnect();
                Assert.False(rtk.IsConnected());
                Assert.Equal("NONE", rig.Receiver.InterfaceMode);
            }
            caster.Stop();
        }

        [Fact]
        public void RefusedLoginLeavesTheCorrectionsDisconnected()
        {
            NtripCaster.Caster caster = new NtripCaster.Caster("127.0.0.1", 0) { User = "zeno", Password = "secret" };
            caster.MountPoints.Add("ZENO");
            caster.Start();
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                // The profile carries a password that differs from the caster's "secret".
                GNSSMeasurementEngine.ProfileManager.CurrentProfile = NtripProfile(caster.Port, "wrong");
                IGNSSRealtimeCorrections rtk = rig.Engine;

                Assert.ThrowsAny<Exception>(() => rtk.Connect());
                Assert.False(rtk.IsConnected());
            }
            caster.Stop();
        }
    }
}
