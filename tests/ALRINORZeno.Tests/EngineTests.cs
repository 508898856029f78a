using System;
using System.IO;
using System.Text;
using ALRINOR.Zeno;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno.GNSS.NMEA;
using ALRINOR.Zeno.Ports;
using Xunit;

namespace ALRINORZeno.Tests
{
    public class EngineTests
    {
        // Job: start-up, antenna search, NMEA messages and logging, shut-down (as GG02_03 does it).
        [Fact]
        public void StartupFindsTheAntennaAndDeliversNmeaPositions()
        {
            using (EngineRig rig = new EngineRig())
            using (PtyPair com9 = new PtyPair())
            {
                rig.Start();
                // The NMEA output port writes to the A end of a second pty at 9600 baud, and the
                // test reads the B end further down.
                GNSSMeasurementEngine.NMEAOutputPortManager.AddPort(new NMEAOutputPort(new ComPortConnection(com9.A) { BaudRate = 9600 }));
                rig.Engine.Device.Port = new ComPort(rig.Line.A);

                Assert.True(rig.Engine.SearchAntenna());
                Assert.True(rig.Engine.Device.IsConnected());
                Assert.Equal("GG03", rig.Engine.Device.Name);

                ((INMEAMessagingSystem)rig.Engine.Device).StartLogging();
                string gga = null;
                using (FileStream nmea = new FileStream(com9.B, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 1))
                using (StreamReader reader = new StreamReader(nmea, Encoding.ASCII))
                {
                    // Lines other than GGA are skipped, and ReadLine blocks on the pty until the
                    // engine forwards more text.
                    while (gga == null)
                    {
                        string line = reader.ReadLine();
                        if (line != null && line.StartsWith("$GPGGA")) gga = line;
                    }
                }
                IGGAMessage msg = (IGGAMessage)NMEAMessage.CreateObject(gga);
                Assert.Equal(rig.Receiver.Latitude, msg.Latitude, 6);

                IGNSSPositioningSystem pos = (IGNSSPositioningSystem)rig.Engine.Device;
                Assert.True(EngineRig.WaitFor(() => pos.Position != null, 5000));
                Assert.Equal(rig.Receiver.Longitude, pos.Position.Longitude, 6);
                Assert.Equal(GNSSSolutionType.Navigated, pos.PositionType);

                rig.Engine.Shutdown();
                Assert.False(rig.Engine.Device.IsConnected());
                // Clearing Engine keeps EngineRig.Dispose from calling Shutdown a second time.
                rig.Engine = null;
            }
        }

        [Fact]
        public void ConnectFailsWhenTheAntennaIsNotOneOfTheDriver()
        {
            using (EngineRig rig = new EngineRig())
            {
                rig.Receiver.AntennaCode = 0x06; // AT501: no driver of the engine takes it
                rig.Start();
                rig.Engine.Device.Port = new ComPort(rig.Line.A);

                // Connect is called directly here, not SearchAntenna, so the failure comes from
                // the antenna code the board reports.
                Assert.ThrowsAny<Exception>(() => rig.Engine.Device.Connect());
                Assert.False(rig.Engine.Device.IsConnected());
                // After the failed connect the device name stays empty rather than holding a
                // partly detected antenna.
                Assert.Equal("", rig.Engine.Device.Name);
            }
        }

        // Job: a changed setting goes to the receiver and is saved with the settings.
        [Fact]
        public void ChangedCutOffAngleIsSentAndSaved()
        {
            using (EngineRig rig = new EngineRig())
            {
                rig.Start();
                rig.Engine.Device.Port = new ComPort(rig.Line.A);
                rig.Engine.Device.Connect();

                ((ISurveyEngineSettings)rig.Engine).Set(15000, 12.5);

                Assert.Equal(12.5, rig.Receiver.CutOffAngle);
                // A fresh GNSSSettings object that reads the same folder shows the value was
                // written to disk.
                GNSSSettings reloaded = new GNSSSettings(rig.SettingsFolder);
                reloaded.Load();
                Assert.Equal(12.5, reloaded.General.CutOffAngle);
                // Assert.Throws needs exactly System.Exception, not a subclass, when a non-numeric
                // value is set for the same setting id.
                Assert.Throws<Exception>(() => ((ISurveyEngineSettings)rig.Engine).Set(15000, "steep"));
            }
        }
    }
}
