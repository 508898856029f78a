/*
 * Asks for a mountpoint and writes it into the internet connection of a realtime profile's device.
 * SetObjects finds that connection among the objects the wizard passes in, text box edits keep
 * m_strMountPt current, and Deactivate on Next checks the value and copies it to the connection.
 * The form is only a container, since the wizard hosts pnlPage through Parent and WindowHandle.
 * SetObjects must run before moving Next, or no connection receives the value.
 */
using System;
using System.Windows.Forms;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Controls;

namespace ALRINOR.Zeno.Wizards.Internet
{
    internal class EnterMountpointWizardPage : System.Windows.Forms.Form, IWizardPage
    {
        private string m_strMountPt;
        private object[] m_arrObjects;
        /// <summary>
        /// Set by SetObjects from the last IRealtimeProfile found, and stays null if none is
        /// passed.
        /// </summary>
        private InternetConnection m_internetConnection = null;

        private System.ComponentModel.IContainer components;
        private ALRINOR.Zeno.Controls.PanelEx pnlPage;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxMountPt;
        private System.Windows.Forms.Label lblMountPt;
        private System.Windows.Forms.Label lblTitle;

        public EnterMountpointWizardPage()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
        }

        public string Mountpoint 
        {
            get { return m_strMountPt; }
            // Setting this does not update tbxMountPt, and the next text edit overwrites it.
            set { m_strMountPt = value; }
        }
        private void tbxMountPt_TextChanged(object sender, System.EventArgs e)
        {
            this.m_strMountPt = this.tbxMountPt.Text;
        }

        public IWizard Wizard
        {
            get { return null; }
        }

        public IntPtr WindowHandle
        {
            // The wizard hosts the panel rather than the form, so it gets the panel's handle.
            get { return this.pnlPage.Handle; }
        }

        public System.Windows.Forms.Control Parent
        {
            set { this.pnlPage.Parent = value; }
        }

        public bool HasWizard()
        {
            return false;
        }

        public void SetObjects(object[] arrObject)
        {
            // Set objects can be called at any time
            this.m_arrObjects = arrObject;

            // Each profile overwrites the connection, so with several profiles the last one wins;
            // the cast throws if the device's source connection is not an InternetConnection.
            foreach (object obj in this.m_arrObjects)
            {
                if (obj is IRealtimeProfile)
                {
                    IRealtimeProfile profile = (IRealtimeProfile)obj;

                    IRealtimeDevice rtkDevice = profile.Device;

                    this.m_internetConnection = 
                        (InternetConnection)(rtkDevice.SourceConnection);                
                }
            }
        }

        public void Activate()
        { }

        public bool Deactivate(PageNavigationType eType)
        {
            // Only forward navigation is checked, and every other navigation type leaves the page
            // unconditionally.
            if (eType == PageNavigationType.Next)
            {
                if (string.IsNullOrEmpty(this.m_strMountPt))
                {
                    MessageBox.Show(ALRINOR.Zeno.GNSS.Resource.MsgEnterMountpoint,
												  ALRINOR.Zeno.GNSS.Resource.MsgCaptionValueRequired,
                                                  MessageBoxButtons.OK,
                                                  MessageBoxIcon.Exclamation,
                                                  MessageBoxDefaultButton.Button1);

                    // Returning false keeps the wizard on this page until a mountpoint is entered.
                    return false;
                }

                // Add the mountpoint to connection method
                try
                {
                    // Any exception here, including one from a null connection, is swallowed, so
                    // the page still returns true.
                    this.m_internetConnection.MountpointID = this.m_strMountPt;
                }
                catch (Exception)
                {
                }
            }

            return true;
        }
        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (this.components != null)
                {
                    this.components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EnterMountpointWizardPage));
            this.pnlPage = new ALRINOR.Zeno.Controls.PanelEx();
            this.tbxMountPt = new ALRINOR.Zeno.Controls.TextBoxEx();
            this.lblMountPt = new System.Windows.Forms.Label();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.tbxMountPt);
            this.pnlPage.Controls.Add(this.lblMountPt);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            // 
            // tbxMountPt
            // 
            resources.ApplyResources(this.tbxMountPt, "tbxMountPt");
            this.tbxMountPt.Name = "tbxMountPt";
            this.tbxMountPt.TextChanged += new System.EventHandler(this.tbxMountPt_TextChanged);
            // 
            // lblMountPt
            // 
            resources.ApplyResources(this.lblMountPt, "lblMountPt");
            this.lblMountPt.Name = "lblMountPt";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // EnterMountpointWizardPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "EnterMountpointWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
