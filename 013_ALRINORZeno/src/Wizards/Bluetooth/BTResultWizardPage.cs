/*
 * Shows the result of a Bluetooth connection attempt as a wizard page and, when a radio realtime
 * profile is among its objects, offers a follow-on wizard. The host passes shared objects through
 * SetObjects, which sets the radio flag that HasWizard and the Wizard getter both read. Setting
 * ConnectionSuccess picks the title text and shows the two message labels only on failure. The
 * page content lives in pnlPage, whose handle and parent the host uses to embed it.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Windows.Forms;

using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;

using ALRINOR.Zeno.Wizards.RTKCorrection;

#endregion Using Directives

namespace ALRINOR.Zeno.Wizards.Bluetooth
{
    // Wizard page showing the result
    // of a Bluetooth connection attempt.
    internal class BTResultWizardPage : Form, IWizardPage
    {
        #region Constructor / Destructor

        // Constructor.
        public BTResultWizardPage()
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

        #endregion Constructor / Destructor

        #region Public Properties

        public bool ConnectionSuccess
        {
            get { return m_bSuccess; }
            set
            {
                m_bSuccess = value;

                // True shows the success title and hides both message labels; false shows the
                // failure title and both labels.
                if (m_bSuccess)
                {
                    lblTitle.Text = GNSS.Resource.BTConnectionSuccess;
                    lblMsg1.Visible = false;
                    lblMsg2.Visible = false;
                }
                else
                {
                    lblTitle.Text = GNSS.Resource.BTConnectionFailed;
                    lblMsg1.Visible = true;
                    lblMsg2.Visible = true;
                }
            }
        }

        public IWizard Wizard
        {
            get
            {
                // Stays null unless SetObjects saw a radio profile, so SetObjects must run first.
                IWizard wizard = null;

                if (m_bRadioProfile)
                {
                    // The follow-on wizard gets the same object array, so its page sees the same
                    // profile.
                    wizard = new Wizard(string.Empty, new IWizardPage[] { new RTKDataFormatRadioWizardPage() }, m_arrObjects);
                }

                return wizard;
            }
        }

        #endregion Public Properties

        #region IWizardPage Members

        public IntPtr WindowHandle
        {
            get { return pnlPage.Handle; }
        }

        public Control Parent
        {
            // Only the panel moves into the host control; the form itself is not shown.
            set { pnlPage.Parent = value; }
        }

        public bool HasWizard()
        {
            return m_bRadioProfile;
        }

        public void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject;

            // The flag is only ever set here, never cleared, so a later call without a radio
            // profile keeps an earlier true.
            foreach (object obj in m_arrObjects)
            {
                if (obj is IRealtimeProfile)
                {
                    IRealtimeProfile realtimeProfile = (IRealtimeProfile)obj;

                    if (realtimeProfile.Type == RealtimeProfileType.Radio)
                    {
                        m_bRadioProfile = true;
                    }
                }
            }
        }

        public void Activate() { }

        /// <summary>
        /// Leaving is allowed for every navigation type.
        /// </summary>
        public bool Deactivate(PageNavigationType eType) { return true; }

        #endregion IWizardPage Members

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(BTResultWizardPage));
            this.pnlPage = new PanelEx();
            this.lblMsg2 = new Label();
            this.lblMsg1 = new Label();
            this.lblTitle = new Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.lblMsg2);
            this.pnlPage.Controls.Add(this.lblMsg1);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            // 
            // lblMsg2
            // 
            resources.ApplyResources(this.lblMsg2, "lblMsg2");
            this.lblMsg2.Name = "lblMsg2";
            // 
            // lblMsg1
            // 
            resources.ApplyResources(this.lblMsg1, "lblMsg1");
            this.lblMsg1.Name = "lblMsg1";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // BTResultWizardPage
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "BTResultWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion Windows Form Designer generated code

        #region Private Members

        bool m_bSuccess;
        Boolean m_bRadioProfile;
        object[] m_arrObjects;

        private IContainer components;
        private PanelEx pnlPage;
        private Label lblTitle;
        private Label lblMsg1;
        private Label lblMsg2;

        #endregion Private Members
    }
}
