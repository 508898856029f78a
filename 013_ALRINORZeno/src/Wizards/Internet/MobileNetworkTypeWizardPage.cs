/*
 * A wizard page, shown inside a panel, on which the user picks GSM or CDMA for the external mobile
 * phone of a realtime profile. SetObjects must run first, because it takes the profile and the
 * new-profile settings from the shared object array. On Next, Deactivate writes the chosen type
 * onto the phone. The Wizard property then builds the follow-up wizard: a PIN/PUK page when an
 * internal GSM connection needs a PIN, otherwise the internet connection type page.
 */
using System;
using System.Windows.Forms;
using ALRINOR.Zeno.Devices;
using ALRINOR.Zeno.Wizards.NewProfile;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.Wizards.Internet
{
	/// <summary>
	/// Summary description for MobileNetworkTypeWizardPage.
	/// </summary>
	internal class MobileNetworkTypeWizardPage : Controls.FormEx, IWizardPage
	{
        /// <summary>
        /// Object array shared along the wizard; it is passed unchanged to the follow-up wizard.
        /// </summary>
        private object[] m_arrObjects = null;
        private IRealtimeProfile m_rtProfile = null;
        /// <summary>
        /// Default instance used when SetObjects supplies no settings object.
        /// </summary>
        NewProfileWizard.Settings m_settings = new NewProfileWizard.Settings();
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private MainMenu mainMenu1;
        private Controls.PanelEx pnlPage;
        private Label lblTitle;
        private RadioButton rbtCdma;
        private RadioButton rbtGsm;

		public MobileNetworkTypeWizardPage()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
            
			// GSM is preselected, so Deactivate picks GSM unless the user chooses CDMA.
			rbtGsm.Checked = true;
		}

        #region IWizardPage Members

        public IWizard Wizard
        {
            get 
            {
                // Stays null if any step below throws, since the catch swallows the exception;
                // callers then get null.
                Wizard l_wizard = null;

                System.Windows.Forms.Cursor l_cursor = System.Windows.Forms.Cursor.Current;

                try
                {
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;                   

                    IWizardPage[] l_pages = null;
                    
                    // Requires SetObjects to have supplied a profile whose device is an
                    // IMobilePhone; otherwise the access below throws and the result is null.
                    IMobilePhone l_mobile = m_rtProfile.Device as IMobilePhone; 

                    bool l_bPinRequired = false;                  
                                       
                    // A CDMA phone skips the PIN check; for other types only an internal GSM
                    // connection is asked, and any other connection counts as needing no PIN.
                    if (l_mobile.DeviceType != RealtimeDeviceType.CDMAExternal)				                    
                    {
                        InternalGSMConnection l_internalConnection = 
                            m_rtProfile.Device.DeviceConnection as InternalGSMConnection; 
                        if (l_internalConnection != null)
                            l_bPinRequired = l_internalConnection.IsPINRequired();                                         
                    }

                    if (l_bPinRequired)
                    {
                        l_pages = new IWizardPage[1] { new Wizards.NewProfile.PinPukCodesWizardPage() };
                    }
                    else
                    {
                        l_pages = new IWizardPage[1] { new InternetConnectionTypeWizardPage() };
                    }

                    l_wizard = new Wizard("", l_pages, m_arrObjects);
                }
                catch
                {
                }
                finally
                {
                    // Restored in finally so the wait cursor never sticks, even when building the
                    // wizard failed.
                    System.Windows.Forms.Cursor.Current = l_cursor;
                }

                return l_wizard; 
            }
        }	

        #endregion

        #region IPage Members

        public IntPtr WindowHandle
        {
			get
            {
                return pnlPage.Handle;
			}
		}

		public Control Parent
		{
			set
			{				
                pnlPage.Parent = value;
			}
		}

		public void Activate()
		{
		}

		/// <summary>
		/// Reports that this page supplies a follow-up wizard through the Wizard property.
		/// </summary>
		public bool HasWizard()
		{
			return true;
		}

		public void SetObjects(object[] arrObject)
		{
            m_arrObjects = arrObject;
            // If several objects match a type, the last one wins; a null array throws here.
            foreach (object o in m_arrObjects)
            {
                if (o is IRealtimeProfile)
                {
                    m_rtProfile = (IRealtimeProfile)o;
                }
                if (o is NewProfileWizard.Settings)
                {
                    m_settings = (NewProfileWizard.Settings) o;                
                }
			}
		}

        public bool Deactivate(PageNavigationType eType)
		{
            if (eType == PageNavigationType.Next)
            {
                // The phone type is written only for network sources; other connection types leave
                // the device unchanged.
                if (m_settings.SourceConnectionType == RealtimeSourceConnectionType.Network)
                {
                    IMobilePhone l_mobile = m_rtProfile.Device as IMobilePhone;
                    l_mobile.DeviceType = rbtGsm.Checked ? RealtimeDeviceType.GSMExternal
                        : RealtimeDeviceType.CDMAExternal;
                }
            }

			// This page never blocks navigation.
			return true;
		}

		#endregion
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MobileNetworkTypeWizardPage));
            this.mainMenu1 = new System.Windows.Forms.MainMenu();
            this.pnlPage = new ALRINOR.Zeno.Controls.PanelEx();
            this.rbtCdma = new System.Windows.Forms.RadioButton();
            this.rbtGsm = new System.Windows.Forms.RadioButton();
            this.lblTitle = new System.Windows.Forms.Label();
            this.pnlPage.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Controls.Add(this.rbtCdma);
            this.pnlPage.Controls.Add(this.rbtGsm);
            this.pnlPage.Controls.Add(this.lblTitle);
            this.pnlPage.Name = "pnlPage";
            // 
            // rbtCdma
            // 
            resources.ApplyResources(this.rbtCdma, "rbtCdma");
            this.rbtCdma.Name = "rbtCdma";
            // 
            // rbtGsm
            // 
            resources.ApplyResources(this.rbtGsm, "rbtGsm");
            this.rbtGsm.Name = "rbtGsm";
            // 
            // lblTitle
            // 
            resources.ApplyResources(this.lblTitle, "lblTitle");
            this.lblTitle.Name = "lblTitle";
            // 
            // MobileNetworkTypeWizardPage
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Menu = this.mainMenu1;
            this.Name = "MobileNetworkTypeWizardPage";
            this.pnlPage.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

    }
}
