using System;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.NMEA;
using Xunit;

namespace ALRINORZeno.Tests
{
    public class ParsingTests
    {
        [Fact]
        public void GgaSentenceGivesPositionAndSolution()
        {
            string body = "GPGGA,123519.00,4807.0380,N,01131.0000,W,4,08,0.9,545.4,M,46.9,M,1.0,0000";
            IGGAMessage gga = (IGGAMessage)NMEAMessage.CreateObject("$" + body + "*" + Checksum(body));
            // 4807.0380 is 48 degrees and 7.038 minutes, and 48 + 7.038 / 60 gives 48.1173.
            Assert.Equal(48.1173, gga.Latitude, 4);
            // 01131.0000 with W is 11 + 31 / 60 = 11.516667, negated for the western hemisphere.
            Assert.Equal(-11.516667, gga.Longitude, 5);
            // The quality field 4 in the sentence is what makes this an RTK fixed solution.
            Assert.Equal(NMEAPosSolutionType.RTKFixedSolution, gga.PositionSolution);
            Assert.Equal(GNSSSolutionType.RealTimePhaseFixed, new GNSSPosition(gga).Type);
        }

        [Fact]
        public void SentenceWithBadChecksumIsNotAMessage()
        {
            string body = "GPGSA,A,3,02,05,12,,,,,,,,,,1.8,0.9,1.5";
            Assert.NotNull(NMEAMessage.CreateObject("$" + body + "*" + Checksum(body)));
            // A checksum that does not match makes CreateObject return null rather than throw.
            Assert.Null(NMEAMessage.CreateObject("$" + body + "*00"));
        }

        [Fact]
        public void BinaryBestPositionIsReadAndCorruptionDetected()
        {
            byte[] body = new byte[72];
            BitConverter.GetBytes(50u).CopyTo(body, 4);
            BitConverter.GetBytes(47.5).CopyTo(body, 8);
            BitConverter.GetBytes(11.25).CopyTo(body, 16);
            BitConverter.GetBytes(600.0).CopyTo(body, 24);
            body[65] = 9;
            // Binary puts the 28-byte header in front and the CRC-32 behind, so the log is 28 + 72
            // + 4 = 104 bytes.
            byte[] msg = ZenoReceiver.Receiver.Binary(0x2A, body);

            NovatelBestPositionMessage pos = new NovatelBestPositionMessage(msg);
            pos.Read();
            Assert.Equal(50u, pos.ulPositionType);
            Assert.Equal(11.25, pos.dLong);
            Assert.Equal(9, pos.byNumSatsUsed);

            // Byte 40 is offset 12 of the body, inside the latitude; flipping it leaves the stored
            // CRC-32 wrong, and Read must throw with "CRC" in the message.
            msg[40] ^= 0xFF;
            NovatelBestPositionMessage corrupt = new NovatelBestPositionMessage(msg);
            Exception ex = Assert.ThrowsAny<Exception>(() => corrupt.Read());
            Assert.Contains("CRC", ex.Message);
        }

        // SiRF message 4 sends azimuth as degrees * 2/3 and elevation as degrees * 2.
        [Fact]
        public void SirfTrackerDataGivesAzimuthAndElevationInDegrees()
        {
            // Byte 4 holds message id 4 and byte 11 a count of one channel; that channel starts at
            // byte 12 with satellite 17, azimuth 180 and elevation 90.
            byte[] frame = new byte[188 + SirfMessage.MSG_MIN_LEN];
            frame[0] = 0xA0; frame[1] = 0xA2; frame[3] = 188;
            frame[4] = 4; frame[11] = 1;
            frame[12] = 17; frame[13] = 180; frame[14] = 90;
            // The checksum covers the 188 payload bytes from offset 4 and is stored high byte
            // first, followed by the end bytes B0 B3.
            short sum = SirfMessage.ComputeChecksum(frame, 4, 188);
            frame[192] = (byte)(sum >> 8); frame[193] = (byte)sum; frame[194] = 0xB0; frame[195] = 0xB3;

            SirfMsg_MeasuredTrackerData msg = new SirfMsg_MeasuredTrackerData();
            msg.Load(frame, 0);
            Assert.Equal(17, msg.SatelliteInfo[0].bySatID);
            // Raw values traced through the scaling: azimuth 180 * 3 / 2 = 270 degrees and
            // elevation 90 / 2 = 45 degrees.
            Assert.Equal(270, msg.SatelliteInfo[0].nAzimuth);
            Assert.Equal(45, msg.SatelliteInfo[0].nElevation);
        }

        private static string Checksum(string body)
        {
            int cs = 0;
            foreach (char c in body) cs ^= c;
            return cs.ToString("X2");
        }
    }
}
