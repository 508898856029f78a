/*
 * Wizard page on a Form that shows and edits the radio channel of the device held by a realtime
 * profile passed in through SetObjects. When the channel box loses focus, its parsed value is
 * written to the radio and the read-only frequency box is refreshed from the radio. On Next,
 * Deactivate rejects text that does not parse and writes the channel once more. The page always
 * reports a follow-on wizard with the radio data format page, which receives the same objects.
 * SetObjects must run before the channel box can lose focus, since the handler reads the profile
 * it stores.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Devices;
using ALRINOR.Zeno.Wizards.RTKCorrection;

namespace ALRINOR.Zeno.Wizards.RadioWizard
{
    internal class RadioChannelSelectionWizardPage : Form, IWizardPage
    {
        private IContainer components;
        private PanelEx pnlPage;
        private Label lblTitle;
        private Label lblRadioType;
        private Label lblChannel;
        private TextBoxEx tbxChannel;
        private Label lblFreq;
        private TextBoxEx tbxFrequency;
        private TextBoxEx tbxDevice;

        /// <summary>
        /// Objects given to SetObjects, passed unchanged to the follow-on wizard built in Wizard.
        /// </summary>
        private object[] m_arrObjects;
        /// <summary>
        /// First realtime profile found among those objects; the focus handler and Deactivate use
        /// its device.
        /// </summary>
        private IRealtimeProfile m_rtProfile;

        public RadioChannelSelectionWizardPage()
        {
            InitializeComponent();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(RadioChannelSelectionWizardPage));
            this.pnlPage = new PanelEx();
            this.tbxFrequency = new TextBoxEx();
            this.tbxDevice = new TextBoxEx();
            this.lblFreq = new Label();
            this.tbxChannel = new TextBoxEx();
            this.lblChannel = new Label();
            this.lblRadioType = new Label();
            this.lblTitle = new Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            this.pnlPage.Controls.Add(this.tbxFrequency);
            this.pnlPage.Controls.Add(this.tbxDevice);
            this.pnlPage.Controls.Add(this.lblFreq);
            this.pnlPage.Controls.Add(this.tbxChannel);
            this.pnlPage.Controls.Add(this.lblChannel);
            this.pnlPage.Controls.Add(this.lblRadioType);
            this.pnlPage.Controls.Add(this.lblTitle);
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Name = "pnlPage";
            // 
            // tbxFrequency
            // 
            resources.ApplyResources(this.tbxFrequency, "tbxFrequency");
            this.tbxFrequency.Name = "tbxFrequency";
            this.tbxFrequency.ReadOnly = true;
            // 
            // tbxDevice
            // 
            resources.ApplyResources(this.tbxDevice, "tbxDevice");
            this.tbxDevice.Name = "tbxDevice";
            this.tbxDevice.ReadOnly = true;
            // 
            // lblFreq
            // 
            resources.ApplyResources(this.lblFreq, "lblFreq");
            this.lblFreq.Name = "lblFreq";
            // 
            // tbxChannel
            // 
            resources.ApplyResources(this.tbxChannel, "tbxChannel");
            this.tbxChannel.Name = "tbxChannel";
            this.tbxChannel.LostFocus += new EventHandler(this.tbxChannel_LostFocus);
            // 
            // lblChannel
            // 
            resources.ApplyResources(this.lblChannel, "lblChannel");
            this.lblChannel.Name = "lblChannel";
            // 
            // lblRadioType
            // 
            resources.ApplyResources(this.lblRadioType, "lblRadioType");
            this.lblRadioType.Name = "lblRadioType";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // RadioChannelSelectionWizardPage
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "RadioChannelSelectionWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// Returns null instead of throwing when the text is not a whole number: "12" gives 12,
        /// while "12.5" or empty text gives null.
        /// </summary>
        private int? GetChannel()
        {
            int? nChannel = null;
            try
            {
                nChannel = int.Parse(tbxChannel.Text);
            }
            catch { } //invalid channel will be handled in DeActivate()
            return nChannel;
        }

        private void tbxChannel_LostFocus(object sender, EventArgs e)
        {
            int? nChannel = GetChannel();
            // Nothing happens when the device is not a radio or the text does not parse; a bad
            // entry is reported only on Next.
            IRadio radio = m_rtProfile.Device as IRadio;
            if (radio != null && nChannel.HasValue)
            {
                Cursor cOld = Cursor.Current;
                try
                {
                    // The wait cursor covers the channel write, and the finally block restores the
                    // previous cursor even when the write fails.
                    Cursor.Current = Cursors.WaitCursor;
                    radio.RadioChannel = nChannel.Value;
                }
                catch (Exception)
                {
                    MessageBox.Show(Resource.MsgChannelNotSet, Resource.MsgCaptionInvalidEntry, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    // Returning here skips the frequency refresh, so the box keeps its earlier
                    // value after a failed write.
                    return;
                }
                finally
                {
                    Cursor.Current = cOld;
                }

              double dFreqency = radio.Frequency;
              // NaN is shown as the unknown-type text; any other value gets a unit suffix, for
              // example 433.5 becomes "433.5 MHz".
              tbxFrequency.Text = double.IsNaN(dFreqency) ? Resource.TypeUnknown : dFreqency.ToString() + " MHz";
            }
        }

        #region IWizardPage Members

        /// <summary>
        /// Gets next wizard
        /// </summary>
        public IWizard Wizard
        {
            get
            {
                string sName = "";
                IWizardPage[] pages = new IWizardPage[]{   
                    new RTKDataFormatRadioWizardPage()
                    };

                // Each read builds a new one-page wizard around the radio data format page and
                // shares m_arrObjects with it.
                return new Wizard(sName, pages, m_arrObjects);
            }
        }

        /// <summary>
        /// Gets a window handle
        /// </summary>
        public IntPtr WindowHandle
        {
            get
            {
                // Returns the panel's handle rather than the form's, because the panel is the
                // control placed into the host.
                return pnlPage.Handle;
            }
        }

        /// <summary>
        /// Set the parent control
        /// </summary>
        public Control Parent
        {
            set
            {
                // Only the panel is moved into the host control; the form's own window is not.
                pnlPage.Parent = value;
            }
        }

        /// <summary>
        /// Checks whether the wizard has next page
        /// </summary>
        /// <returns></returns>
        public bool HasWizard()
        {
            // Always true, so the host always asks for the follow-on Wizard.
            return true;
        }

        /// <summary>
        /// Sets the object to be used by the wizard
        /// </summary>
        /// <param name="arrObject"></param>
        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;
            IRadio radio;
            double dFrequency; 
            // Only the first realtime profile counts; if its device is not a radio, the loop ends
            // and the boxes stay unchanged, but the profile is still kept.
            foreach (object o in m_arrObjects)
            {
                if (o is IRealtimeProfile)
                {
                    m_rtProfile = (IRealtimeProfile)o;
                    radio = m_rtProfile.Device as IRadio;
                    if (radio == null)
                        break;

                    dFrequency = radio.Frequency;
                    tbxChannel.Text = radio.RadioChannel.ToString();
                    tbxFrequency.Text = double.IsNaN(dFrequency) ? Resource.TypeUnknown : dFrequency.ToString() + " MHz";
                    return;
                }
            }
        }

        /// <summary>
        /// Called before the wizard page is activated
        /// </summary>
        public void Activate()
        {
        }

        /// <summary>
        /// Called before the wizard page is deactivated
        /// </summary>
        /// <param name="eType">Determines if this is a Next or Previous navigation type</param>
        /// <returns>True to accept the page, false to reject</returns>
        public bool Deactivate(PageNavigationType eType)
        {
            // Previous navigation is accepted without any check.
            if (eType == PageNavigationType.Next)
            {
                try
                {
                    //check if channel is valid
                    int? nChannel = GetChannel();
                    if (!nChannel.HasValue)
                    {
                        MessageBox.Show(Resource.MsgValidChannel, Resource.MsgCaptionInvalidEntry, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                        // Returning false keeps the user on this page until the channel parses.
                        return false;
                    }
                    ((IRadio)m_rtProfile.Device).RadioChannel = nChannel.Value;
                }
                catch (Exception){}
            }
            return true;
        }
        #endregion
    }
}
