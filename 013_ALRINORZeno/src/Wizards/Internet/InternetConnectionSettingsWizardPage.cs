/*
 * Edits whether a realtime device's internet source connection uses authentication, and with which
 * user id and password. The form itself is never shown: the wizard embeds only pnlPage through
 * WindowHandle and Parent. SetObjects must run first, because it finds the connection and fills
 * the controls. From then on, the check box and text box handlers write each change straight into
 * that connection. Deactivate checks the stored values before the wizard moves forward.
 */
using System;
using System.ComponentModel;
using System.Resources;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.Wizards.Internet
{
  internal class InternetConnectionSettingsWizardPage : Form, IWizardPage
  {
    #region Editting fields

    /// <summary>
    /// Objects passed to SetObjects, kept so the Wizard property can hand them to the wizard it
    /// builds.
    /// </summary>
    private object[] m_arrObjects;

    /// <summary>
    /// Connection edited in place by the handlers; it stays null until SetObjects finds a profile.
    /// </summary>
    private InternetConnection m_InternetConnection = null;

    #endregion

    #region Controls

    private IContainer components = null;
    private PanelEx pnlPage;
    private Label lblTitle;
    private TextBoxEx tbxUserId;
    private Label lblUserId;
    private CheckBox chbUserId;
    private TextBoxEx tbxPassword;
    private Label lblPassword;

    #endregion

    #region Constructors

    public InternetConnectionSettingsWizardPage()
    {
      InitializeComponent();
    }

    #endregion

    #region Windows Form Designer generated code

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      ComponentResourceManager resources = new ComponentResourceManager(typeof(InternetConnectionSettingsWizardPage));
      this.pnlPage = new PanelEx();
      this.tbxPassword = new TextBoxEx();
      this.lblPassword = new Label();
      this.tbxUserId = new TextBoxEx();
      this.lblUserId = new Label();
      this.chbUserId = new CheckBox();
      this.lblTitle = new Label();
      this.pnlPage.SuspendLayout();
      this.SuspendLayout();
      // 
      // pnlPage
      // 
      resources.ApplyResources(this.pnlPage, "pnlPage");
      this.pnlPage.Controls.Add(this.tbxPassword);
      this.pnlPage.Controls.Add(this.lblPassword);
      this.pnlPage.Controls.Add(this.tbxUserId);
      this.pnlPage.Controls.Add(this.lblUserId);
      this.pnlPage.Controls.Add(this.chbUserId);
      this.pnlPage.Controls.Add(this.lblTitle);
      this.pnlPage.Name = "pnlPage";
      // 
      // tbxPassword
      // 
      resources.ApplyResources(this.tbxPassword, "tbxPassword");
      this.tbxPassword.Name = "tbxPassword";
      this.tbxPassword.TextChanged += new EventHandler(this.tbxPassword_TextChanged);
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
      this.tbxUserId.TextChanged += new EventHandler(this.tbxUserId_TextChanged);
      // 
      // lblUserId
      // 
      resources.ApplyResources(this.lblUserId, "lblUserId");
      this.lblUserId.Name = "lblUserId";
      // 
      // chbUserId
      // 
      resources.ApplyResources(this.chbUserId, "chbUserId");
      this.chbUserId.Name = "chbUserId";
      this.chbUserId.CheckStateChanged += new EventHandler(this.chbUserId_CheckStateChanged);
      // 
      // lblTitle
      // 
      resources.ApplyResources(this.lblTitle, "lblTitle");
      this.lblTitle.Name = "lblTitle";
      // 
      // InternetConnectionSettingsWizardPage
      // 
      this.AutoScaleMode = AutoScaleMode.None;
      resources.ApplyResources(this, "$this");
      this.Controls.Add(this.pnlPage);
      this.FormBorderStyle = FormBorderStyle.FixedDialog;
      this.Name = "InternetConnectionSettingsWizardPage";
      this.pnlPage.ResumeLayout(false);
      this.ResumeLayout(false);
    }

    #endregion

    #region Private methods

    /// <summary>
    /// Sets UI reflecting properties.
    /// </summary>
    private void SetUIProperties()
    {
      try
      {
        if (m_InternetConnection != null)
        {
          // Setting Checked fires chbUserId_CheckStateChanged when the state changes, which shows
          // or hides the fields and writes UseAuthentication back.
          chbUserId.Checked = m_InternetConnection.UseAuthentication;

          // When authentication is off, the boxes keep their current text rather than the stored
          // credentials.
          if (m_InternetConnection.UseAuthentication)
          {
            tbxUserId.Text = m_InternetConnection.UserID;
            tbxPassword.Text = m_InternetConnection.Password;
          }
        }
      }
      catch (Exception)
      {
        // do nothing
      }
    }

    #endregion

    #region Event handlers

    private void chbUserId_CheckStateChanged(object sender, EventArgs e)
    {
      if (chbUserId.Checked)
      {
        lblUserId.Visible = true;
        lblPassword.Visible = true;
        tbxUserId.Visible = true;
        tbxPassword.Visible = true;
        m_InternetConnection.UseAuthentication = true;
      }
      else
      {
        // Clearing the boxes fires their TextChanged handlers, so the connection's UserID and
        // Password also become empty strings.
        tbxUserId.Text = "";
        tbxPassword.Text = "";
        lblUserId.Visible = false;
        lblPassword.Visible = false;
        tbxUserId.Visible = false;
        tbxPassword.Visible = false;
        m_InternetConnection.UseAuthentication = false;
      }
    }

    private void tbxUserId_TextChanged(object sender, EventArgs e)
    {
      try
      {
        // Save entered user id to internet connection
        m_InternetConnection.UserID = tbxUserId.Text;
      }
      catch
      {}
    }

    private void tbxPassword_TextChanged(object sender, EventArgs e)
    {
      try
      {
        m_InternetConnection.Password = tbxPassword.Text;
      }
      catch
      {}
    }

    #endregion

    #region IWizardPage members

    /// <summary>
    /// Gets the wizard associated with this page.
    /// </summary>
    /// <value>The wizard.</value>
    public IWizard Wizard
    {
      get
      {
        // Each read builds a new InternetWizard from the stored objects.
        InternetWizard wizard = new InternetWizard();
        wizard.SetObjects(m_arrObjects);
        return wizard;  
      }
    }

    /// <summary>
    /// Gets the window handle.
    /// </summary>
    /// <value>The window handle.</value>
    public IntPtr WindowHandle
    {
      // The panel's handle is given instead of the form's, since the panel is what the wizard
      // hosts.
      get { return (this.pnlPage.Handle); }
    }

    /// <summary>
    /// Assigns the parent.
    /// </summary>
    /// <value>The parent.</value>
    public Control Parent
    {
      set { pnlPage.Parent = value; } 
    }

    /// <summary>
    /// Activates this page.
    /// </summary>
    public void Activate()
    {
    }

    /// <summary>
    /// Indicates whether page has wizard
    /// </summary>
    public bool HasWizard()
    {
      return (true);
    }

    /// <summary>
    /// Sets the objects to be used by this page workflow.
    /// </summary>
    public void SetObjects(object[] arrObject)
    {
      m_arrObjects = arrObject;
      // If several objects are profiles, each one overwrites the connection, so the last profile
      // wins.
      foreach (object oObject in m_arrObjects)
      {
        if (oObject is IRealtimeProfile)
        {
          IRealtimeProfile profile = (IRealtimeProfile)oObject;
          IRealtimeDevice device = profile.Device;
          
          m_InternetConnection = (InternetConnection)(object)device.SourceConnection;
          SetUIProperties();
        }
      }
    }

    /// <summary>
    /// Deactivates this page.
    /// </summary>
    /// <param name="eType">Type of the navigation.</param>
    public bool Deactivate(PageNavigationType eType)
    {
      bool bContinue = true;
      // Only forward navigation is checked; Back or any other type always returns true.
      if (eType == PageNavigationType.Next)
      {
        // Check if user has authentication or not
        if (chbUserId.Checked)
        {
          // The stored values are checked, not the boxes, though the handlers keep the two in
          // step. User id comes first, so with both empty only the user id message shows and the
          // method returns false.
          if (string.IsNullOrEmpty(m_InternetConnection.UserID))
          {
            MessageBox.Show(ALRINOR.Zeno.GNSS.Resource.MsgEnterUserId, ALRINOR.Zeno.GNSS.Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            bContinue = false;
          }
          else if (string.IsNullOrEmpty(m_InternetConnection.Password))
          {
            MessageBox.Show(ALRINOR.Zeno.GNSS.Resource.MsgEnterPassword, ALRINOR.Zeno.GNSS.Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1);
            bContinue = false;
          }
        }
      }

      return (bContinue);
    }

    #endregion
  }
}
