/*
 * Shows a dialog page for editing one real-time correction server (name, address, port, user ID,
 * password, NTRIP flag) plus the mount point kept on a mobile phone's internet connection.
 * SetObjects must run first: it takes the profile's device as the phone, reads the internet
 * connection, and assigns Server, which fills the controls. From then on each text and checkbox
 * handler writes its edit straight into the server or connection object, so there is no separate
 * apply step. The mount point button opens the phone's connection over Bluetooth or the internal
 * modem, downloads the list with an NTRIPClient, closes the connection, and lets the user pick an
 * entry. Deactivate checks the edited values when the user moves on with Next.
 */
using System;
using System.Windows.Forms;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;
using ALRINOR.Zeno.Wizards.Internet;

namespace ALRINOR.Zeno.Connections.Forms
{
	internal class RTKServerPropertiesWizardPage : System.Windows.Forms.Form ,IWizardPage
	{
        /// <summary>
        /// Caption of the mount point selection dialog opened from tpxMountpt_Click.
        /// </summary>
        const string c_strMountpt = "Mountpoint";

        private System.ComponentModel.IContainer components;
        private ALRINOR.Zeno.Controls.PanelEx pnlPage;
        private System.Windows.Forms.Label lblTitle;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxServerName;
        private System.Windows.Forms.Label lblName;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxUserId;
        private System.Windows.Forms.Label lblUserID;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxPort;
        private System.Windows.Forms.Label lblPort;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxAddress;
        private System.Windows.Forms.Label lblAddress;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxPassword;
        private System.Windows.Forms.Label lblPassword;
        private System.Windows.Forms.CheckBox chbNtripServer;
        private ALRINOR.Zeno.Controls.TextBoxEx tbxMountpt;
        private System.Windows.Forms.Label lblMountpt;
        private ALRINOR.Zeno.Controls.TransparentPictureBox tpxMountpt;

		object[] m_arrObjects;
		/// <summary>
		/// Server name captured when Server is assigned; Deactivate compares against it to decide
		/// whether the name needs a uniqueness check.
		/// </summary>
		private string m_strNameBeforeEdit;
		/// <summary>
		/// Device of the profile passed to SetObjects; its SourceConnection, cast to
		/// InternetConnection, holds the server and the mount point.
		/// </summary>
		private MobilePhone m_mobilePhone;
		private RealtimeDataServer m_rtDataServer;
		/// <summary>
		/// Its runtime type picks how CreateInternetConnection and CloseInternetConnection reach
		/// the network.
		/// </summary>
		private IRealtimeDeviceConnection m_rtDeviceConnection;


		/// <summary>
		/// All controls sit on pnlPage, the panel a host dialog embeds through WindowHandle and
		/// Parent; every edit handler is wired here.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RTKServerPropertiesWizardPage));
			this.pnlPage = new ALRINOR.Zeno.Controls.PanelEx();
			this.tpxMountpt = new ALRINOR.Zeno.Controls.TransparentPictureBox();
			this.tbxMountpt = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblMountpt = new System.Windows.Forms.Label();
			this.chbNtripServer = new System.Windows.Forms.CheckBox();
			this.tbxPassword = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblPassword = new System.Windows.Forms.Label();
			this.tbxUserId = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblUserID = new System.Windows.Forms.Label();
			this.tbxPort = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblPort = new System.Windows.Forms.Label();
			this.tbxAddress = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblAddress = new System.Windows.Forms.Label();
			this.tbxServerName = new ALRINOR.Zeno.Controls.TextBoxEx();
			this.lblName = new System.Windows.Forms.Label();
			this.lblTitle = new System.Windows.Forms.Label();
			this.pnlPage.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlPage
			// 
			resources.ApplyResources(this.pnlPage, "pnlPage");
			this.pnlPage.Controls.Add(this.tpxMountpt);
			this.pnlPage.Controls.Add(this.tbxMountpt);
			this.pnlPage.Controls.Add(this.lblMountpt);
			this.pnlPage.Controls.Add(this.chbNtripServer);
			this.pnlPage.Controls.Add(this.tbxPassword);
			this.pnlPage.Controls.Add(this.lblPassword);
			this.pnlPage.Controls.Add(this.tbxUserId);
			this.pnlPage.Controls.Add(this.lblUserID);
			this.pnlPage.Controls.Add(this.tbxPort);
			this.pnlPage.Controls.Add(this.lblPort);
			this.pnlPage.Controls.Add(this.tbxAddress);
			this.pnlPage.Controls.Add(this.lblAddress);
			this.pnlPage.Controls.Add(this.tbxServerName);
			this.pnlPage.Controls.Add(this.lblName);
			this.pnlPage.Controls.Add(this.lblTitle);
			this.pnlPage.Name = "pnlPage";
			// 
			// tpxMountpt
			// 
			resources.ApplyResources(this.tpxMountpt, "tpxMountpt");
			this.tpxMountpt.Name = "tpxMountpt";
			this.tpxMountpt.Click += new System.EventHandler(this.tpxMountpt_Click);
			// 
			// tbxMountpt
			// 
			resources.ApplyResources(this.tbxMountpt, "tbxMountpt");
			this.tbxMountpt.Name = "tbxMountpt";
			this.tbxMountpt.TextChanged += new System.EventHandler(this.tbxMountpt_TextChanged);
			// 
			// lblMountpt
			// 
			resources.ApplyResources(this.lblMountpt, "lblMountpt");
			this.lblMountpt.Name = "lblMountpt";
			// 
			// chbNtripServer
			// 
			resources.ApplyResources(this.chbNtripServer, "chbNtripServer");
			this.chbNtripServer.Name = "chbNtripServer";
			this.chbNtripServer.CheckStateChanged += new System.EventHandler(this.chbNtripServer_CheckStateChanged);
			// 
			// tbxPassword
			// 
			resources.ApplyResources(this.tbxPassword, "tbxPassword");
			this.tbxPassword.Name = "tbxPassword";
			this.tbxPassword.TextChanged += new System.EventHandler(this.tbxPassword_TextChanged);
			// 
			// lblPassword
			// 
			resources.ApplyResources(this.lblPassword, "lblPassword");
			this.lblPassword.Name = "lblPassword";
			// 
			// tbxUserId
			// 
			resources.ApplyResources(this.tbxUserId, "tbxUserId");
			this.tbxUserId.Name = "tbxUserId";
			this.tbxUserId.TextChanged += new System.EventHandler(this.tbxUserId_TextChanged);
			// 
			// lblUserID
			// 
			resources.ApplyResources(this.lblUserID, "lblUserID");
			this.lblUserID.Name = "lblUserID";
			// 
			// tbxPort
			// 
			resources.ApplyResources(this.tbxPort, "tbxPort");
			this.tbxPort.Name = "tbxPort";
			this.tbxPort.TextChanged += new System.EventHandler(this.tbxPort_TextChanged);
			// 
			// lblPort
			// 
			resources.ApplyResources(this.lblPort, "lblPort");
			this.lblPort.Name = "lblPort";
			// 
			// tbxAddress
			// 
			resources.ApplyResources(this.tbxAddress, "tbxAddress");
			this.tbxAddress.Name = "tbxAddress";
			this.tbxAddress.TextChanged += new System.EventHandler(this.tbxAddress_TextChanged);
			// 
			// lblAddress
			// 
			resources.ApplyResources(this.lblAddress, "lblAddress");
			this.lblAddress.Name = "lblAddress";
			// 
			// tbxServerName
			// 
			resources.ApplyResources(this.tbxServerName, "tbxServerName");
			this.tbxServerName.Name = "tbxServerName";
			this.tbxServerName.TextChanged += new System.EventHandler(this.tbxServerName_TextChanged);
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// lblTitle
			// 
			resources.ApplyResources(this.lblTitle, "lblTitle");
			this.lblTitle.Name = "lblTitle";
			// 
			// RTKServerPropertiesWizardPage
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			resources.ApplyResources(this, "$this");
			this.Controls.Add(this.pnlPage);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "RTKServerPropertiesWizardPage";
			this.pnlPage.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#region Dispose()
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#endregion

		#region Realtime Server Handling
		public RealtimeDataServer Server
		{
			get { return m_rtDataServer; }
			// A null value throws at .Name. m_strNameBeforeEdit is stored before the text boxes
			// are filled, and each Text assignment fires its TextChanged handler, which writes the
			// same value back into m_rtDataServer.
			set
			{
				m_rtDataServer = value;
			    m_strNameBeforeEdit = m_rtDataServer.Name;
				tbxServerName.Text = m_strNameBeforeEdit;
                tbxAddress.Text = m_rtDataServer.Address;
				tbxPort.Text = m_rtDataServer.PortNumber.ToString();
				tbxUserId.Text = m_rtDataServer.UserID;
				tbxPassword.Text = m_rtDataServer.Password;
				chbNtripServer.Checked = m_rtDataServer.UseNTRIP;
				// Sets control visibility from the checkbox just set and writes UseNTRIP back to
				// the server.
				SetMountpointUIProperties();
			}
		}

        /// <summary>
        /// Sets only the text box; its TextChanged handler then copies the value onto the internet
        /// connection.
        /// </summary>
        public string MountpointID
        {
            get { return tbxMountpt.Text; }
            set { tbxMountpt.Text = value; }
        }

		/// <summary>
		/// The checkbox is the source of truth: its state is copied into UseNTRIP, and the mount
		/// point box, button and label are shown or hidden together.
		/// </summary>
		private void SetMountpointUIProperties()
		{
			bool bUseNTRIP = chbNtripServer.Checked;
			m_rtDataServer.UseNTRIP = bUseNTRIP;
			if(bUseNTRIP == true)
			{
				tbxMountpt.Visible = true;
				tpxMountpt.Visible = true;
				lblMountpt.Visible = true;
			}
			else
			{
				tbxMountpt.Visible = false;
				tpxMountpt.Visible = false;
				lblMountpt.Visible = false;
			}
		}

		/// <summary>
		/// Chooses the activation path by the runtime type of the device connection; any other type
		/// does nothing. Exceptions are swallowed, so a failed activation shows up only as a failed
		/// mount point download.
		/// </summary>
		private void CreateInternetConnection()
		{
			try
			{
                if (m_rtDeviceConnection is BluetoothConnection)
                {
                	InternetConnection internetConnection= (InternetConnection)m_mobilePhone.SourceConnection;
	                internetConnection.DeviceType = m_mobilePhone.DeviceType;
                    BluetoothConnection deviceConnection = (BluetoothConnection)m_rtDeviceConnection;
                    internetConnection.ActivateConnectionViaBluetooth(deviceConnection);
                }
                else if (m_rtDeviceConnection is InternalGSMConnection)
                {
                	InternetConnection internetConnection = (InternetConnection)m_mobilePhone.SourceConnection;
                	InternalGSMConnection deviceConnection = (InternalGSMConnection)m_rtDeviceConnection;
                    internetConnection.ActivateConnectionViaInternalModem(deviceConnection);
                }
            }
			catch(Exception )
			{}
		}

		/// <summary>
		/// Disconnects only for the same two connection types that CreateInternetConnection
		/// activates.
		/// </summary>
		private void CloseInternetConnection()
		{
			try
			{
				if(m_rtDeviceConnection is BluetoothConnection ||
                    m_rtDeviceConnection is InternalGSMConnection)
				{
					InternetConnection internetConnection= (InternetConnection)m_mobilePhone.SourceConnection;
					internetConnection.Disconnect();
				}
			}
			catch(Exception )
			{}
		}

		#endregion

		#region Server Characteristics Handling
		/// <summary>
		/// Each edit is written straight into the server object; the empty catch keeps an
		/// exception, such as one from a null server before SetObjects runs, from leaving the
		/// handler.
		/// </summary>
		private void tbxServerName_TextChanged(object sender, System.EventArgs e)
		{
			try
			{ m_rtDataServer.Name = tbxServerName.Text; }
			catch{}
		}

		private void tbxAddress_TextChanged(object sender, System.EventArgs e)
		{
			try
			{ m_rtDataServer.Address = tbxAddress.Text; }
			catch{}
		}

		private void tbxPort_TextChanged(object sender, System.EventArgs e)
		{
			try
			{
				// Convert.ToInt32 throws on empty, non-numeric or out-of-range text, so the server
				// keeps the last port that parsed. For example, "2101" sets 2101, and "21a" leaves
				// 2101 in place for Deactivate to check.
				int iPort = Convert.ToInt32(tbxPort.Text);
				m_rtDataServer.PortNumber = iPort;
			}
			catch(Exception )
			{}
		}

		private void tbxUserId_TextChanged(object sender, System.EventArgs e)
		{
			try
			{ m_rtDataServer.UserID = tbxUserId.Text; }
			catch{}
		}

		private void tbxPassword_TextChanged(object sender, System.EventArgs e)
		{
			try
			{ m_rtDataServer.Password = tbxPassword.Text; }
			catch{}
		}

		private void chbNtripServer_CheckStateChanged(object sender, System.EventArgs e)
		{
			try
			{ SetMountpointUIProperties(); }
			catch{}
		}

		/// <summary>
		/// The mount point is stored on the phone's internet connection, not on the server object.
		/// </summary>
		private void tbxMountpt_TextChanged(object sender, System.EventArgs e)
		{
            try
            {
                InternetConnection internetConnection = (InternetConnection)m_mobilePhone.SourceConnection;
                internetConnection.MountpointID = tbxMountpt.Text;
            }
			catch{}
		}

		private void tpxMountpt_Click(object sender, System.EventArgs e)
		{
			try
			{
				SelectMountpointWizardPage selectMountpointPage = new SelectMountpointWizardPage();
				string[] mountpoints = new string[0];
				Cursor cursor = Cursor.Current;
				// The inner try/finally restores the cursor and closes the connection whether or
				// not the download succeeds.
				try
				{
					Cursor.Current = Cursors.WaitCursor;
					NTRIPClient client = new NTRIPClient(
                        m_rtDataServer.Address,
                        m_rtDataServer.PortNumber,
                        m_rtDataServer.UserID,
                        m_rtDataServer.Password);
					// The connection is opened only after the client is built from the current
					// server fields and before GetMountpoints runs.
					CreateInternetConnection();
					mountpoints = client.GetMountpoints();
				}
				catch{}
				finally
				{
					CloseInternetConnection();
					Cursor.Current = cursor;
				}
			
				// An empty array means either the server returned no mount points or the download
				// threw, because mountpoints keeps its initial empty array.
				if(mountpoints.Length <= 0)
				{
					string msg = string.Format(Resource.MsgMountptDownloadFailed, "\n");
					MessageBox.Show(msg, Resource.MsgCaptionDownloadFailed, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return;
				}
				else
				{
					selectMountpointPage.Mountpoints = mountpoints;
                    ALRINOR.Zeno.Forms.EditPropertiesWizardDialog dlg = new ALRINOR.Zeno.Forms.EditPropertiesWizardDialog(selectMountpointPage);
					dlg.Text = RTKServerPropertiesWizardPage.c_strMountpt;
					if(dlg.Run() == DialogResult.OK)
					{
                        InternetConnection internetConnection = (InternetConnection)m_mobilePhone.SourceConnection;
                        // The selection goes onto the connection first; setting the text box then
                        // fires tbxMountpt_TextChanged, which writes the same value again.
                        internetConnection.MountpointID = selectMountpointPage.MountpointID;
						tbxMountpt.Text = internetConnection.MountpointID;
					}
				}
			}
			catch(Exception )
			{}
        }
		#endregion
		#region Constructor

		public RTKServerPropertiesWizardPage()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			try
			{
				// A failure to load the image is ignored, so the page still opens.
				tpxMountpt.Image = Resource.Properties;
			}
			catch{}
		}
		#endregion 
		#region IWizardPage Members
		/// <summary>
		/// The wizard property we need to set on IWizardPage
		/// Of course, if we have page-specific members, we don't
		/// need to pass the page a wizard.
		/// </summary>
		public IWizard Wizard
		{
			// Returns null, and HasWizard returns false, because the page runs inside a plain
			// dialog and not a wizard.
			get { return null; }
		}

		//Need to return the handle of the page because we are handling the page in a Windows Dialog
		//and not applying the wizardpage template.
		
		public IntPtr WindowHandle
		{
			// Returns the panel's handle, not the form's, since only pnlPage is embedded in the
			// host.
			get { return pnlPage.Handle; }
		}

		public Control Parent
		{
			set { pnlPage.Parent = value; }
		}

		public bool HasWizard()
		{
			return false;
		}

		public void SetObjects(object[] arrObject)
		{
			m_arrObjects = arrObject;
			// Each IRealtimeProfile in the array is loaded in turn, so with several profiles the
			// last one wins. Its device must be a MobilePhone, otherwise the uncaught cast throws.
			foreach(object obj in m_arrObjects)
			{
				if(obj is IRealtimeProfile)
				{
					IRealtimeDevice remoteDevice = ((IRealtimeProfile)obj).Device;
					m_mobilePhone = (MobilePhone)remoteDevice;
					m_rtDeviceConnection= remoteDevice.DeviceConnection;
					// The page shows and edits the server and mount point of the profile's internet connection.
					InternetConnection internetConnection = (InternetConnection)m_mobilePhone.SourceConnection;
					Server = internetConnection.Server;
					MountpointID = internetConnection.MountpointID;
				}
			}
		}

		//Called after the page has been instantiated into the wizard dialog.
		//Could be used to set-up events that need to be shared between pages.
		public void Activate()
		{
		}

		/// <summary>
		/// The bool return value represents whether the page finished validating 
		/// and is ready to move ahead.
		/// </summary>
		/// <param name="eType"></param>
		/// <returns></returns>
		public bool Deactivate(PageNavigationType eType)
		{
			// Only Next triggers validation; every other navigation type returns true at once.
			if(eType == PageNavigationType.Next)
			{
				if(string.IsNullOrEmpty(m_rtDataServer.Name))
				{
					MessageBox.Show(Resource.MsgEnterServerName, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return false;
				}
				
				// Uniqueness is checked only when the name was changed, including a server that
				// started without a name.
				if(m_strNameBeforeEdit != m_rtDataServer.Name)
				{
					RealtimeDataServerManager rtDataServerManager = GNSSMeasurementEngine.RealtimeDataServerManager;
					if(rtDataServerManager.IsServerNameUnique(m_rtDataServer.Name) == false)
					{
						MessageBox.Show(Resource.MsgServerExists, Resource.MsgCaptionInvalidEntry, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
						return false;
					}
				}

				if(string.IsNullOrEmpty(m_rtDataServer.Address))
				{
					MessageBox.Show(Resource.MsgEnterServerAddress, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return false;
				}
				// Rejects zero and negative ports, including the 0 a server may hold if no port
				// ever parsed.
				if(m_rtDataServer.PortNumber <= 0)
				{
					MessageBox.Show(Resource.MsgEnterPortNumber, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return false;
				}
				
				// A password is required only when a user ID is set; leaving both empty passes.
				if(string.IsNullOrEmpty(m_rtDataServer.UserID) == false && string.IsNullOrEmpty(m_rtDataServer.Password))
				{
					MessageBox.Show(Resource.MsgEnterPassword, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return false;
				}

                InternetConnection internetConnection = (InternetConnection)m_mobilePhone.SourceConnection;
                // Reads the mount point from the connection, not the text box, and requires it
                // only while NTRIP is checked.
                if (chbNtripServer.Checked == true && string.IsNullOrEmpty(internetConnection.MountpointID) == true)
				{
					MessageBox.Show(Resource.MsgEnterMountpoint, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
					return false;
				}
			}
			return true;
		} 
		#endregion
    }
}
