using System;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 133 (MID), called 'Set DGPS Source'.
    /// </summary>
    internal class SirfMsg_DGPSSource : SirfMessage
    {
        /// <summary>
        /// Definition of DGPS source used.
        /// </summary>
        public enum Source : int
        {
            None = 0,
            SBAS = 1,
            RTCMData = 2,
            BeaconReceiver = 3,
            UserApplication = 4
        }

        private Source m_eDGPSSource;
        private uint m_ulBeaconFrequency;
        private byte m_byBeaconBitrate;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_DGPSSource() : base((int) SirfMessage.MsgType.DGPSSource) { }

        /// <summary>
        /// Constructor with the DGPS settings.
        /// </summary>
        /// <param name="eDGPSSource">The used DGPS source</param>
        /// <param name="ulBeaconFrequency">For BeaconReceiver, center frequency of the beacon in Hz <20kHz..533kHz>, generally 283500, 300000 </param>
        /// <param name="byBeaconBitrate">For BeaconReceiver, the bit rate for beacon <0, 25, 50, 100, 110, 150, 200, 250, 300, 400, 600, 1200 bps></param>
        public SirfMsg_DGPSSource(Source eDGPSSource, uint ulBeaconFrequency, byte byBeaconBitrate)
            : base((int)SirfMessage.MsgType.DGPSSource)
        {
            SetParameters(eDGPSSource, ulBeaconFrequency, byBeaconBitrate);
        }

        /// <summary>
        /// The DGPS source used.
        /// </summary>
        public Source DGPSSource { get { return m_eDGPSSource; } set { m_eDGPSSource = value; } }

        /// <summary>
        /// Center frequency of the beacon in Hz (BeaconReceiver only).
        /// </summary>
        public uint BeaconFrequency { get { return m_ulBeaconFrequency; } set { m_ulBeaconFrequency = value; } }

        /// <summary>
        /// Bitrate of the beacon in bps (BeaconReceiver only).
        /// </summary>
        public byte BeaconBitrate { get { return m_byBeaconBitrate; } set { m_byBeaconBitrate = value; } }

        /// <summary>
        /// Sets the parameters regarding the DGPS settings.
        /// </summary>
        /// <param name="eDGPSSource">The used DGPS source</param>
        /// <param name="ulBeaconFrequency">For BeaconReceiver, center frequency of the beacon in Hz <20kHz..533kHz>, generally 283500, 300000 </param>
        /// <param name="byBeaconBitrate">For BeaconReceiver, the bit rate for beacon <0, 25, 50, 100, 110, 150, 200, 250, 300, 400, 600, 1200 bps></param>
        public void SetParameters(Source eDGPSSource, uint ulBeaconFrequency, byte byBeaconBitrate)
        {
            m_eDGPSSource = eDGPSSource;
            m_ulBeaconFrequency = ulBeaconFrequency;
            m_byBeaconBitrate = byBeaconBitrate;
        }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 7; }
        }

        /// <summary>
        /// Data layout: source at byte 1, beacon frequency at bytes 2 to 5, bitrate at byte 6.
        /// </summary>
        public override unsafe void ReadMessageData(byte[] arrMsg, int nIndex)
        {
            try
            {
                m_eDGPSSource = (Source)arrMsg[nIndex + 1];
                fixed (byte* dstPtr = &arrMsg[nIndex + 2])
                    m_ulBeaconFrequency = ((uint)dstPtr[0] << 24) | ((uint)dstPtr[1] << 16) | ((uint)dstPtr[2] << 8) | dstPtr[3];
                m_byBeaconBitrate = arrMsg[nIndex + 6];
            }
            catch (Exception e)
            {
                throw new Exception("Invalid message: " + e.Message);
            }
        }
        public override unsafe void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            arrMsg[nIndex + 1] = (byte)m_eDGPSSource;
            //frequency
            fixed (uint* srcPtr = &m_ulBeaconFrequency)
            {
                // The frequency is written in big-endian order, the same order in which
                // ReadMessageData reads it back.
                for (int i = 0; i < 4; i++)
                {
                    arrMsg[nIndex + 2 + i] = (byte)(*srcPtr >> (24 - 8 * i));
                }
            }
            arrMsg[nIndex + 6] = m_byBeaconBitrate;
        }
    }
}
