/*
 * Shows a fixed-border, topmost window of read-only details about a GNSS device and its rover
 * antenna. The constructor first builds the labels from localized resources, then fills the value
 * labels from the device. Optional details come from casting the device to survey-info and
 * configuration interfaces. Any exception while filling values is swallowed, so labels not yet set
 * keep their resource text, and the previous cursor is restored in every case. The close button
 * only closes the form.
 */
using System;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS.Devices;
using ALRINOR.Zeno;

namespace ALRINOR.Zeno.GNSS
{
    #region AntennaInfoDialog

    internal class AntennaInfoDialog : FormEx
    {
        #region designer created members

        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Label lblValCutOffAngle;

        private System.Windows.Forms.Label lblCutOffAngle;

        private System.Windows.Forms.Label lblValChannelConfig;

        private System.Windows.Forms.Label lblChannelConfig;

        private System.Windows.Forms.Label lblValAntennaType;

        private System.Windows.Forms.Label lblAntennaType;

        private System.Windows.Forms.Label lblSerialNumber;

        private System.Windows.Forms.Label lblValSerialNumber;

        private System.Windows.Forms.Label lblFirmwareVersion;

        private System.Windows.Forms.Label lblValFirmwareVersion;

        private System.Windows.Forms.Button btnClose;

        private System.Windows.Forms.Label lblValAntennaName;

        private System.Windows.Forms.Label lblAntennaName;

        #endregion

        #region Overridden Functions

        /// <summary>
        /// Releases the designer container's components only when called with disposing true, then
        /// lets FormEx finish its own cleanup.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();

            base.Dispose(disposing);
        }

        #endregion

        #region private

        /// <summary>
        /// Each control's text, position and size come from the form's resource file keyed by the
        /// control name, with "$this" keying the form itself; layout is suspended during setup and
        /// resumed without forcing a layout pass.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AntennaInfoDialog));
            this.lblValCutOffAngle = new System.Windows.Forms.Label();
            this.lblCutOffAngle = new System.Windows.Forms.Label();
            this.lblValChannelConfig = new System.Windows.Forms.Label();
            this.lblChannelConfig = new System.Windows.Forms.Label();
            this.lblValAntennaType = new System.Windows.Forms.Label();
            this.lblAntennaType = new System.Windows.Forms.Label();
            this.lblSerialNumber = new System.Windows.Forms.Label();
            this.lblValSerialNumber = new System.Windows.Forms.Label();
            this.lblFirmwareVersion = new System.Windows.Forms.Label();
            this.lblValFirmwareVersion = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.lblValAntennaName = new System.Windows.Forms.Label();
            this.lblAntennaName = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lblValCutOffAngle
            // 
            resources.ApplyResources(this.lblValCutOffAngle, "lblValCutOffAngle");
            this.lblValCutOffAngle.Name = "lblValCutOffAngle";
            // 
            // lblCutOffAngle
            // 
            resources.ApplyResources(this.lblCutOffAngle, "lblCutOffAngle");
            this.lblCutOffAngle.Name = "lblCutOffAngle";
            // 
            // lblValChannelConfig
            // 
            resources.ApplyResources(this.lblValChannelConfig, "lblValChannelConfig");
            this.lblValChannelConfig.Name = "lblValChannelConfig";
            // 
            // lblChannelConfig
            // 
            resources.ApplyResources(this.lblChannelConfig, "lblChannelConfig");
            this.lblChannelConfig.Name = "lblChannelConfig";
            // 
            // lblValAntennaType
            // 
            resources.ApplyResources(this.lblValAntennaType, "lblValAntennaType");
            this.lblValAntennaType.Name = "lblValAntennaType";
            // 
            // lblAntennaType
            // 
            resources.ApplyResources(this.lblAntennaType, "lblAntennaType");
            this.lblAntennaType.Name = "lblAntennaType";
            // 
            // lblSerialNumber
            // 
            resources.ApplyResources(this.lblSerialNumber, "lblSerialNumber");
            this.lblSerialNumber.Name = "lblSerialNumber";
            // 
            // lblValSerialNumber
            // 
            resources.ApplyResources(this.lblValSerialNumber, "lblValSerialNumber");
            this.lblValSerialNumber.Name = "lblValSerialNumber";
            // 
            // lblFirmwareVersion
            // 
            resources.ApplyResources(this.lblFirmwareVersion, "lblFirmwareVersion");
            this.lblFirmwareVersion.Name = "lblFirmwareVersion";
            // 
            // lblValFirmwareVersion
            // 
            resources.ApplyResources(this.lblValFirmwareVersion, "lblValFirmwareVersion");
            this.lblValFirmwareVersion.Name = "lblValFirmwareVersion";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lblValAntennaName
            // 
            resources.ApplyResources(this.lblValAntennaName, "lblValAntennaName");
            this.lblValAntennaName.Name = "lblValAntennaName";
            // 
            // lblAntennaName
            // 
            resources.ApplyResources(this.lblAntennaName, "lblAntennaName");
            this.lblAntennaName.Name = "lblAntennaName";
            // 
            // AntennaInfoDialog
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.lblValAntennaName);
            this.Controls.Add(this.lblAntennaName);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.lblValFirmwareVersion);
            this.Controls.Add(this.lblFirmwareVersion);
            this.Controls.Add(this.lblValSerialNumber);
            this.Controls.Add(this.lblSerialNumber);
            this.Controls.Add(this.lblValCutOffAngle);
            this.Controls.Add(this.lblCutOffAngle);
            this.Controls.Add(this.lblValChannelConfig);
            this.Controls.Add(this.lblChannelConfig);
            this.Controls.Add(this.lblValAntennaType);
            this.Controls.Add(this.lblAntennaType);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AntennaInfoDialog";
            this.TopMost = true;
            this.ResumeLayout(false);
        }

        #endregion

        #region public

        public AntennaInfoDialog(IGNSSDevice dev)
        {
            this.InitializeComponent();

            double doubleVal;
            // Saved so the finally block can put it back even after a swallowed failure.
            Cursor cur = Cursor.Current;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                //set device info
                lblValAntennaName.Text = dev.Name;
                // Serial number and firmware are set only for devices that also implement
                // ISurveyDeviceInfo; otherwise those labels keep their resource text.
                ISurveyDeviceInfo deviceInfo = dev as ISurveyDeviceInfo;
                if (deviceInfo != null)
                {
                    lblValSerialNumber.Text = deviceInfo.SerialNumber;
                    lblValFirmwareVersion.Text = deviceInfo.FirmwareVersion;
                }
                //set antenna info
                IGNSSAntenna ant = dev.RoverAntenna;
                // The SiRF star antenna code hides the channel configuration and cut-off angle rows
                // instead of filling them.
                if (ant.Code == GNSSAntennaCode.SirfStarIV)
                {
                    lblChannelConfig.Hide();
                    lblCutOffAngle.Hide();
                    lblValChannelConfig.Hide();
                    lblValCutOffAngle.Hide();
                }
                else
                {
                    IGNSSDeviceConfiguration config = dev as IGNSSDeviceConfiguration;
                    //fill channel config/cutoff angle
                    if (config != null)
                    {
                        GNSSChannelConfig cfg = config.ChannelConfiguration;
                        // When the device reports no known channel configuration, the text falls
                        // back to one built from the supported satellite systems.
                        if (cfg != GNSSChannelConfig.Unknown)
                            lblValChannelConfig.Text = AppUtilities.GetChannelConfigDisplayText(config.ChannelConfiguration);
                        else
                            lblValChannelConfig.Text = AppUtilities.GetAntennaTypeDisplayText(dev.SupportedSatelliteSystems);

                        // Cleared first so that a NaN angle shows an empty value; an angle of 10
                        // shows as "10°".
                        lblValCutOffAngle.Text = "";
                        if (double.IsNaN(doubleVal = config.CutOffAngle) == false)
                            lblValCutOffAngle.Text = doubleVal.ToString() + "°";
                    }
                }
                GNSSAntennaType type = ant.Type;
                // Flag test: L1 with L2 shows "L1 + L2", L1 alone shows "L1"; a type without L1
                // leaves the label unchanged even if L2 is set.
                if ((type & GNSSAntennaType.L1) == GNSSAntennaType.L1)
                {
                    lblValAntennaType.Text = "L1";
                    if ((type & GNSSAntennaType.L2) == GNSSAntennaType.L2)
                        lblValAntennaType.Text += " + L2";
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                Cursor.Current = cur;
            }
        }

        #endregion

        #region event-handler

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        #endregion
    }

    #endregion
}
