namespace ALRINOR.Zeno.GNSS
{
    /// <summary>
    /// SirfBinary message with ID 143, called 'Static Navigation Control'.
    /// </summary>
    internal class SirfMsg_StaticNavigation : SirfMessage
    {
        private bool m_bEnable;

        /// <summary>
        /// Constructor.
        /// </summary>
        public SirfMsg_StaticNavigation()
            : base((int)MsgType.StaticNavigation)
        {
        }

        /// <summary>
        /// Constructor with the static navigation setting.
        /// </summary>
        public SirfMsg_StaticNavigation(bool bEnable)
            : base((int)MsgType.StaticNavigation)
        {
            m_bEnable = bEnable;
        }

        /// <summary>
        /// FALSE, False navigation enable. When static navigation is disabled, PRUNE mode
        /// operation is also disabled. When disabled, static navigation interprets low speed \nremainder as measured low speed creeping.\n
        /// TRUE, Create a stable navigation solution at 1-mps and lower speeds. To cancel this
        /// function, send a single SPEED mode message at a speed greater than 1 mps. Differences
        /// between *normal* and *static* navigation are: 
        /// 1) with static navigation,
        /// SPEED mode bypasses the internal filter. This is useful when the receiver is
        /// installed onboard a ship where speed is close to zero but wave action is
        /// present. In the past (on SiRFDRIVE
        /// 1 products), typically the receiver
        /// would apply internal filter causing low speed case not to bail out. It also
        /// causes to jump around in position more due to the velocity vector small
        /// errors. SPEED mode message enhances the synthesized position accuracy with
        /// this feature.
        /// 2) Static navigation will give a low speed propagation of position when the
        /// vehicle actually moves at low speed, but status will never be set to indicate
        /// speed is valid. \nShip speed may have a significant error but
        /// positioning will still be usable in this case. Use this feature for small boat
        /// applications with high dynamics around zero speed. In SiRFDRVIE 2 products
        /// default setting is disabled.
        /// </summary>
        public bool Enable { get { return m_bEnable; } set { m_bEnable = value; } }

        /// <summary>
        /// The message size.
        /// </summary>
        public override int Size
        {
            get { return 2; }
        }

        public override void WriteMessageData(byte[] arrMsg, int nIndex)
        {
            arrMsg[nIndex] = ID;
            // The flag is written as one byte: 1 when enabled, 0 when disabled.
            arrMsg[nIndex + 1] = (byte)(m_bEnable ? 1 : 0);
        }
    }
}
