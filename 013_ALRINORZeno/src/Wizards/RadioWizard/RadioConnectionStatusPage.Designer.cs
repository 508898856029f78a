using System;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;
namespace ALRINOR.Zeno.Wizards.RadioWizard
{
    internal class RadioConnectionStatusPage : System.Windows.Forms.Form, IProcessStatusWizardPage, IWizardPage, IProcessStatusEvents
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;

        private ALRINOR.Zeno.Controls.PanelEx pnlPage;
        private System.Windows.Forms.Label lblTitle;
        private System.Windows.Forms.Label lblGnssPosition;
        private System.Windows.Forms.PictureBox pbxGnssPosition;
        private System.Windows.Forms.Label lblRtkCorrection;
        private System.Windows.Forms.PictureBox pbxRtkCorrection;
        private System.Windows.Forms.Label lblDeviceConnection;
        private System.Windows.Forms.PictureBox pbxDeviceConnection;
        private ALRINOR.Zeno.Controls.CircularProgressBar circularProgressBar;

        private static log4net.ILog m_log = log4net.LogManager.GetLogger("ALRINOR.Zeno.Connections.Forms.RadioConnectionStatusPage");

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RadioConnectionStatusPage));
            this.pnlPage = new ALRINOR.Zeno.Controls.PanelEx();
            this.circularProgressBar = new ALRINOR.Zeno.Controls.CircularProgressBar();
            this.lblDeviceConnection = new System.Windows.Forms.Label();
            this.pbxDeviceConnection = new System.Windows.Forms.PictureBox();
            this.lblRtkCorrection = new System.Windows.Forms.Label();
            this.pbxRtkCorrection = new System.Windows.Forms.PictureBox();
            this.lblGnssPosition = new System.Windows.Forms.Label();
            this.pbxGnssPosition = new System.Windows.Forms.PictureBox();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.circularProgressBar);
            this.pnlPage.Controls.Add(this.lblDeviceConnection);
            this.pnlPage.Controls.Add(this.pbxDeviceConnection);
            this.pnlPage.Controls.Add(this.lblRtkCorrection);
            this.pnlPage.Controls.Add(this.pbxRtkCorrection);
            this.pnlPage.Controls.Add(this.lblGnssPosition);
            this.pnlPage.Controls.Add(this.pbxGnssPosition);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            // 
            // circularProgressBar
            // 
            this.circularProgressBar.AnimationImages = new System.Drawing.Bitmap[] {
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages1"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages2"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages3"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages4"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages5"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages6"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgressBar.AnimationImages7")))};
            this.circularProgressBar.AnimationSpeed = 200;
            resources.ApplyResources(this.circularProgressBar, "circularProgressBar");
            this.circularProgressBar.Name = "circularProgressBar";
            // 
            // lblDeviceConnection
            // 
            resources.ApplyResources(this.lblDeviceConnection, "lblDeviceConnection");
            this.lblDeviceConnection.Name = "lblDeviceConnection";
            // 
            // pbxDeviceConnection
            // 
            resources.ApplyResources(this.pbxDeviceConnection, "pbxDeviceConnection");
            this.pbxDeviceConnection.Name = "pbxDeviceConnection";
            this.pbxDeviceConnection.Resize += new System.EventHandler(this.pbxDeviceConnection_Resize);
            this.pbxDeviceConnection.Paint += new System.Windows.Forms.PaintEventHandler(this.pbxDeviceConnection_Paint);
            // 
            // lblRtkCorrection
            // 
            resources.ApplyResources(this.lblRtkCorrection, "lblRtkCorrection");
            this.lblRtkCorrection.Name = "lblRtkCorrection";
            // 
            // pbxRtkCorrection
            // 
            resources.ApplyResources(this.pbxRtkCorrection, "pbxRtkCorrection");
            this.pbxRtkCorrection.Name = "pbxRtkCorrection";
            this.pbxRtkCorrection.Paint += new System.Windows.Forms.PaintEventHandler(this.pbxRtkCorrection_Paint);
            // 
            // lblGnssPosition
            // 
            resources.ApplyResources(this.lblGnssPosition, "lblGnssPosition");
            this.lblGnssPosition.Name = "lblGnssPosition";
            // 
            // pbxGnssPosition
            // 
            resources.ApplyResources(this.pbxGnssPosition, "pbxGnssPosition");
            this.pbxGnssPosition.Name = "pbxGnssPosition";
            this.pbxGnssPosition.Paint += new System.Windows.Forms.PaintEventHandler(this.pbxGnssPosition_Paint);
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // RadioConnectionStatusPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "RadioConnectionStatusPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        #region IProcessStatusWizardPage Members

        /// <summary>
        ///  This event should be raised when the overall wizard page process is completed.
        /// Implements the ProcessStatusEvents.OnProcessCompleted event.
        /// </summary>
        public event ProcessStatusEvents.OnProcessCompletedEventHandler OnProcessCompleted;


        private bool m_bProcessSuccess, m_bOverallSuccess;
        private bool m_bConnectionSuccess = true, m_bPositionSuccess = true, m_bCorrectionSuccess = true, m_bDrawSuccess = true;
        private bool m_bDisconnectDevice;
        private ALRINOR.Zeno.GNSS.Realtime.Radio m_radio;
        private ALRINOR.Zeno.GNSS.Realtime.IRealtimeDevice m_rtDevice;
        private ALRINOR.Zeno.GNSS.Realtime.IRealtimeProfile m_rtProfile;
        private ALRINOR.Zeno.GNSS.Realtime.RadioConnection m_radioConnection;
        private ALRINOR.Zeno.GNSS.Realtime.Radio.OnConnectedToDeviceEventHandler m_evhOnConnectedToDevice;
        private ALRINOR.Zeno.GNSS.Realtime.RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler m_evhOnCorrectionReceived;
        private bool m_bReceivingCorrections = false;
        private ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem m_gnssPosSystem;
        private int c_nTimerInterval = 30000;
        private System.Threading.Timer m_timer;
        private object[] m_arrObjects = null;
        private delegate void DlgUpdateRTKDeviceConnectionStatus(bool Success);
        private delegate void DlgUpdateRTKCorrectionsReceivedStatus(bool ReceivingCorrections);
        private delegate void DlgUpdateGNSSMessageReceivedStatus();
        
        public RadioConnectionStatusPage()
        {
            InitializeComponent();
            try
            {
                System.Drawing.Color processSuccessColorKey = Resource.ProcessSuccess.GetPixel(0, 0);
                this.m_imgAttributes.SetColorKey(processSuccessColorKey, processSuccessColorKey);
            }
            catch
            { }

            this.m_rectImgDestination.Width = this.pbxDeviceConnection.Width;
            this.m_rectImgDestination.Height = this.pbxDeviceConnection.Height;
            this.circularProgressBar.Size = this.pbxDeviceConnection.Size;
            this.circularProgressBar.Location = this.pbxDeviceConnection.Location;
            this.circularProgressBar.Start();
            System.Threading.TimerCallback timerDelegate = new System.Threading.TimerCallback(TimerTick);
            this.m_timer = new System.Threading.Timer(timerDelegate, null, Timeout.Infinite, Timeout.Infinite);
            this.m_evhOnCorrectionReceived = new ALRINOR.Zeno.GNSS.Realtime.RealtimeDeviceEvents.OnCorrectionDataReceivedEventHandler(Device_OnCorrectionDataReceived);
            this.m_evhOnConnectedToDevice = new ALRINOR.Zeno.GNSS.Realtime.Radio.OnConnectedToDeviceEventHandler(m_radio_OnConnectedToDevice);
            this.m_gnssPosSystem = ALRINOR.Zeno.GNSS.GNSSMeasurementEngine.Device as ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem;
            this.m_bProcessSuccess = true;
            this.m_bOverallSuccess = true;
        }

        DateTime m_dtStartTime = DateTime.Now;


        void TimerTick(object objState)
        {
            try
            {
                this.m_timer.Change(Timeout.Infinite, Timeout.Infinite);
                
                if (!this.InvokeRequired)
                {
                    UpdateRTKCorrectionsStatusIndicator(this.m_bReceivingCorrections);
                }
                else
                {
                    DlgUpdateRTKCorrectionsReceivedStatus dlg = new DlgUpdateRTKCorrectionsReceivedStatus(UpdateRTKCorrectionsStatusIndicator);
                    this.Invoke(dlg, new object[] { this.m_bReceivingCorrections });
                }

                // unregister event because we don't need it anymore
                this.m_rtProfile.Device.OnCorrectionDataReceived -= this.m_evhOnCorrectionReceived;

                if (this.OnProcessCompleted != null)
                {
                    this.OnProcessCompleted(this.m_bOverallSuccess);
                }
            }
            catch (Exception exc)
            {
                AppUtilities.LogError(m_log, exc);
            }
        }

        #region Status Indicator Update Methods

        System.Drawing.Rectangle m_rectImgDestination = new System.Drawing.Rectangle();
        System.Drawing.Imaging.ImageAttributes m_imgAttributes = new System.Drawing.Imaging.ImageAttributes();


        /// <summary>
        /// Draws the intended result as final image of the process control
        /// </summary>
        /// <param name="e">Picture Box Paint Event Handler</param>
        private void DrawPictureBoxImage(PaintEventArgs e)
        {
            try
            {
                Graphics graphics = e.Graphics;
                System.Drawing.Bitmap imgSource;

                // what image to use
                imgSource = (this.m_bDrawSuccess) ? Resource.ProcessSuccess : Resource.ProcessFailed;

                // draw image to be displayed
                graphics.DrawImage(imgSource, this.m_rectImgDestination, 0, 0, imgSource.Width,
                        imgSource.Height, GraphicsUnit.Pixel, this.m_imgAttributes);
            }
            catch (Exception)
            { }
        }

        private void UpdateRTKDeviceConnectionStatusIndicator(bool bSuccess)
        {
            try
            {
                m_bProcessSuccess = bSuccess;
                if (!m_bProcessSuccess)
                    m_bOverallSuccess = false;
                else
                    lblDeviceConnection.Text = Resource.StatusTextRadioConnected;

                m_bConnectionSuccess = m_bProcessSuccess;
                pbxDeviceConnection.Visible = true;
                pbxDeviceConnection.Refresh();

                // Change location of circular progress bar
                circularProgressBar.Location = this.pbxGnssPosition.Location;
            }
            catch (Exception exc)
            {
                AppUtilities.LogError(m_log, exc);
            }
        }

        private void UpdateGNSSPositionIndicator()
        {
            try
            {
                try
                {
                    m_bProcessSuccess = !double.IsNaN(m_gnssPosSystem.Position.Latitude);
                }
                catch
                {
                    m_bProcessSuccess = false;
                }

                if (!m_bProcessSuccess)
                    m_bOverallSuccess = false;
                else
                    lblGnssPosition.Text = Resource.StatusTextPositionAcquired;

                m_bPositionSuccess = m_bProcessSuccess;
                pbxGnssPosition.Visible = true;
                pbxGnssPosition.Refresh();

                // Change location of circular progress bar
                circularProgressBar.Location = this.pbxRtkCorrection.Location;
            }
            catch (Exception exc)
            {
                AppUtilities.LogError(m_log, exc);
            }
        }

        private void UpdateRTKCorrectionsStatusIndicator(bool bSuccess)
        {
            try
            {
                m_bProcessSuccess = bSuccess;

                if (!m_bProcessSuccess)
                    m_bOverallSuccess = false;
                else
                    lblRtkCorrection.Text =  Resource.StatusTextReceivingRTKCorrections;

                m_bCorrectionSuccess = m_bProcessSuccess;
                pbxRtkCorrection.Visible = true;
                pbxRtkCorrection.Refresh();

                circularProgressBar.Visible = false;
            }
            catch (Exception exc)
            {
                AppUtilities.LogError(m_log, exc);
            }
        }

        /// <summary>
        /// Resets the status indicators
        /// </summary>
        private void ResetStatusIcons()
        {
            try
            {
                circularProgressBar.Visible = true;
                circularProgressBar.Location = pbxDeviceConnection.Location;

                pbxDeviceConnection.Visible = false;
                pbxGnssPosition.Visible = false;
                pbxRtkCorrection.Visible = false;
            }
            catch
            { }
        }

        private void UpdateStatusIndicator(bool bSuccess)
        {
            if (!this.InvokeRequired)
            {
                UpdateRTKDeviceConnectionStatusIndicator(bSuccess);
                UpdateGNSSPositionIndicator();
                UpdateRTKCorrectionsStatusIndicator(bSuccess);
            }
            else
            {
                DlgUpdateRTKDeviceConnectionStatus dlg1 = new DlgUpdateRTKDeviceConnectionStatus(UpdateRTKDeviceConnectionStatusIndicator);
                this.Invoke(dlg1, new object[] { bSuccess });
                this.Invoke(new DlgUpdateGNSSMessageReceivedStatus(UpdateGNSSPositionIndicator));
                DlgUpdateRTKCorrectionsReceivedStatus dlg2 = new DlgUpdateRTKCorrectionsReceivedStatus(UpdateRTKCorrectionsStatusIndicator);
                this.Invoke(dlg2, new object[] { bSuccess });
            }
        }

        #endregion

        #region Process Handling

        private void ConnectToRTKSource()
        {
            try
            {       
                try
                {
                    // disconnect first device
                    if (this.m_bDisconnectDevice)
                    {
                        this.m_rtDevice.Disconnect();
                    }

                    this.m_radio.OnConnectedToDevice += m_evhOnConnectedToDevice;
                    this.m_rtDevice.OnCorrectionDataReceived += m_evhOnCorrectionReceived;
                    this.m_timer.Change(c_nTimerInterval, Timeout.Infinite);

                    m_bOverallSuccess = true; // reset process success flags
                    m_bProcessSuccess = true;
                    this.m_rtDevice.Connect();          // use the new device
                }
                catch (Exception)
                {
                    m_bOverallSuccess = false;
                    this.m_timer.Change(Timeout.Infinite, Timeout.Infinite);

                    UpdateStatusIndicator(false);

                    if (this.OnProcessCompleted != null)
                    {
                        this.OnProcessCompleted(false);
                    }
                }
            }
            finally
            {
                m_bDisconnectDevice = true;
            }
        }
        #endregion

        #region Device Events

        private void Device_OnCorrectionDataReceived(byte[] Data, int DataLength)
        {
            try
            {
                m_bReceivingCorrections = (DataLength > 0);
                if (m_bReceivingCorrections)
                {
                    this.m_rtProfile.Device.OnCorrectionDataReceived -= this.m_evhOnCorrectionReceived;
                    this.m_timer.Change(Timeout.Infinite, Timeout.Infinite);
                    if (!this.InvokeRequired)
                    {
                        UpdateRTKCorrectionsStatusIndicator(m_bReceivingCorrections);
                    }
                    else
                    {
                        DlgUpdateRTKCorrectionsReceivedStatus dlg = new DlgUpdateRTKCorrectionsReceivedStatus(UpdateRTKCorrectionsStatusIndicator);
                        this.Invoke(dlg, new object[] { m_bReceivingCorrections });
                    }
                }
            }
            catch
            { }
            finally
            {
                if (m_bReceivingCorrections && this.OnProcessCompleted != null)
                {
                    this.OnProcessCompleted(this.m_bOverallSuccess);
                }
            }
        }

        private void m_radio_OnConnectedToDevice(bool Success)
        {
            if (!this.InvokeRequired)
            {
                UpdateRTKDeviceConnectionStatusIndicator(Success);
                System.Threading.Thread.Sleep(500);
                UpdateGNSSPositionIndicator();
            }
            else
            {
                DlgUpdateRTKDeviceConnectionStatus dlg1 = new DlgUpdateRTKDeviceConnectionStatus(UpdateRTKDeviceConnectionStatusIndicator);
                this.Invoke(dlg1, new object[] { Success });

                System.Threading.Thread.Sleep(500);

                this.Invoke(new DlgUpdateGNSSMessageReceivedStatus(UpdateGNSSPositionIndicator));
            }

            if (!Success)
            {
                // unregister event because we don't need it anymore
                this.m_rtProfile.Device.OnCorrectionDataReceived -= this.m_evhOnCorrectionReceived;
                this.m_timer.Change(Timeout.Infinite, Timeout.Infinite);
                if (!this.InvokeRequired)
                {
                    UpdateRTKCorrectionsStatusIndicator(false);
                }
                else
                {
                    DlgUpdateRTKCorrectionsReceivedStatus dlg2 = new DlgUpdateRTKCorrectionsReceivedStatus(UpdateRTKCorrectionsStatusIndicator);
                    this.Invoke(dlg2, new object[] { false });
                }

                if (this.OnProcessCompleted != null)
                {
                    this.OnProcessCompleted(false);
                }
            }
        }
        #endregion

        private void pbxDeviceConnection_Paint(object sender, PaintEventArgs e)
        {
            m_bDrawSuccess = m_bConnectionSuccess;
            DrawPictureBoxImage(e);
        }

        private void pbxGnssPosition_Paint(object sender, PaintEventArgs e)
        {
            m_bDrawSuccess = m_bPositionSuccess;
            DrawPictureBoxImage(e);
        }

        private void pbxRtkCorrection_Paint(object sender, PaintEventArgs e)
        {
            m_bDrawSuccess = m_bCorrectionSuccess;
            DrawPictureBoxImage(e);
        }

        private void pbxDeviceConnection_Resize(object sender, EventArgs e)
        {
            m_rectImgDestination.Width = this.pbxDeviceConnection.Width;
            m_rectImgDestination.Height = this.pbxDeviceConnection.Height;
            this.circularProgressBar.Size = this.pbxDeviceConnection.Size;
        }

        #endregion

        #region IWizardPage Members

        public ALRINOR.Zeno.IWizard Wizard
        {
            get
            {
                return null;
            }    
        }

        public IntPtr WindowHandle
        {
            get
            {
                return this.pnlPage.Handle;
            }
        }

        public Control Parent
        {
            set
            {
                this.pnlPage.Parent = value;
            }
        }

        public bool HasWizard()
        {
            return false;
        }

        public void SetObjects(object[] arrObject)
        {
            this.m_arrObjects = arrObject;

            try
            {
                foreach (object obj in this.m_arrObjects)
                {
                    if (obj is ALRINOR.Zeno.GNSS.Realtime.IRealtimeProfile)
                    {
                        this.m_rtProfile = (ALRINOR.Zeno.GNSS.Realtime.IRealtimeProfile)obj;
                        this.m_rtDevice = this.m_rtProfile.Device;
                        this.m_radio = (ALRINOR.Zeno.GNSS.Realtime.Radio)this.m_rtDevice;
                        this.m_radioConnection = (ALRINOR.Zeno.GNSS.Realtime.RadioConnection)this.m_rtProfile.Device.SourceConnection;
                        break;
                    }
                }
            }
            catch (Exception)
            { }
        }

        public void Activate()
        {
            this.m_bDisconnectDevice = false;
            this.StartProcess();
        }

        public bool Deactivate(ALRINOR.Zeno.PageNavigationType eType)
        {
            try
            {
                if (eType == PageNavigationType.Next)
                {
                    try
                    {
                        this.m_rtProfile.Save();
                    }
                    catch (Exception exc)
                    {
                        AppUtilities.LogError(m_log, exc);
                    }

                    ALRINOR.Zeno.GNSS.Realtime.RealtimeProfileManager mgr = ALRINOR.Zeno.GNSS.GNSSMeasurementEngine.ProfileManager;

                    if (mgr.QueryProfile(this.m_rtProfile.ID) == null)
                    {
                        mgr.InsertProfile(0, m_rtProfile);
                    }

                    mgr.CurrentProfile = m_rtProfile;   
                }
                else
                {
                    this.m_rtDevice.Disconnect();
                }
            }
            catch (Exception e)
            {
                AppUtilities.LogError(m_log, e);
            }
            finally
            {
                this.DetachStatusEvents();
            }
            return true;
        }
        #endregion

        #region IProcessStatusWizardPage Members
        public void StartProcess()
        {
            lblDeviceConnection.Text = Resource.StatusTextConnectingRadio;
            lblGnssPosition.Text = Resource.StatusTextAcquiringPosition;
            lblRtkCorrection.Text = Resource.StatusTextWaitingForRTKCorrections;

            System.Threading.Thread t = new System.Threading.Thread(ConnectToRTKSource);
            t.Start();
        }

        public void StopProcess()
        {
            try
            {
                if (m_rtDevice != null)
                    m_rtDevice.Disconnect();
            }
            catch
            { }
        }

        public void ResetStatus()
        {
            this.DetachStatusEvents();
            this.ResetStatusIcons();
        }

        public void DetachStatusEvents()
        {
            try
            {
                if (this.m_radio != null)
                    this.m_radio.OnConnectedToDevice -= m_evhOnConnectedToDevice;

                if (this.m_rtDevice != null)
                    this.m_rtDevice.OnCorrectionDataReceived -= m_evhOnCorrectionReceived;
            }
            catch (Exception exc)
            {
                AppUtilities.LogError(m_log, exc);
            }
        }
        #endregion
    }
}
