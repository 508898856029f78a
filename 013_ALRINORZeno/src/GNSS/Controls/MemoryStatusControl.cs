#region

using System;
using System.Windows.Forms;
using ALRINOR.Zeno.SurveyDevices.Config;
using ALRINOR.Zeno.GNSS.Controller;

#endregion

namespace ALRINOR.Zeno.GNSS.Controls
{
    /// <summary>
    /// Control that displays the current free storage space of the device.
    /// </summary>
    partial class MemoryStatusControl : UserControl
    {
        // Timer for memory status polling
        private Timer m_timer = new Timer();

        /// <summary>
        /// Default constructor.
        /// </summary>
        public MemoryStatusControl()
        {
          
            InitializeComponent();

            m_bmpMemState0 = Resource.MemoryState0;
            m_bmpMemState1 = Resource.MemoryState1;
            m_bmpMemState2 = Resource.MemoryState2;
            m_bmpMemState3 = Resource.MemoryState3;

            
            // Shown until the first tick, five seconds after construction.
            pbxMemoryStatus.Image = m_bmpMemState0;

          
            m_timer.Interval = 5000;
            m_timer.Tick += new EventHandler(m_timer_Tick);
            // The Windows Forms timer ticks on the UI thread, so the handler can set Image
            // directly.
            m_timer.Enabled = true;
        }

       
        #region Eventhandler methods

        // Update memory status
        void m_timer_Tick(Object sender, EventArgs e)
        {
            // Any exception is swallowed, and the last picture stays shown.
            try
            {
                
                Int64 iFreeBytesAvailable, iTotalNumberOfBytes, iTotalNumberOfFreeBytes;

              
                // On a false return, the picture stays unchanged until the next tick.
                if (NativeMethods.GetDiskFreeSpaceEx("", out iFreeBytesAvailable, out iTotalNumberOfBytes, out iTotalNumberOfFreeBytes))
                {
                    // Floating-point division never throws. A zero total gives NaN, which fails
                    // every comparison below and keeps the previous picture. Example: 3 of 10 GB
                    // free gives 0.3, which selects m_bmpMemState2.
                    double fTempFree = (double)iFreeBytesAvailable / (double)iTotalNumberOfBytes;

                   
                    // Each range includes its lower bound, and less free space selects a
                    // higher-numbered picture.
                    if (fTempFree < 0.25)
                    {
                        pbxMemoryStatus.Image = m_bmpMemState3;
                    }
                    else if (fTempFree >= 0.25 && fTempFree < 0.5)
                    {
                        pbxMemoryStatus.Image = m_bmpMemState2;
                    }
                    else if (fTempFree >= 0.5 && fTempFree < 0.75)
                    {
                        pbxMemoryStatus.Image = m_bmpMemState1;
                    }
                    else if (fTempFree >= 0.75)
                    {
                        pbxMemoryStatus.Image = m_bmpMemState0;
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        #endregion

        #region private members

        /// <summary>PictureBox that displays the current memory status.</summary>
       private System.Windows.Forms.PictureBox pbxMemoryStatus;

        /// <summary>Picture that displays at least 75% free memory.</summary>
        private System.Drawing.Bitmap m_bmpMemState0;

        /// <summary>Picture that displays free memory from 50% to under 75%.</summary>
        private System.Drawing.Bitmap m_bmpMemState1;

        /// <summary>Picture that displays free memory from 25% to under 50%.</summary>
        private System.Drawing.Bitmap m_bmpMemState2;

        /// <summary>Picture that displays free memory under 25%.</summary>
        private System.Drawing.Bitmap m_bmpMemState3;

        #endregion        
    }
}
