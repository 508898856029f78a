/*
 * Shows a modal, topmost dialog that embeds an IProcessStatusWizardPage, starts its process and
 * closes when the process reports success. Run places the page's window in pnlPage, starts a
 * one-second timer and shows the dialog; the first tick then resets and starts the process once
 * and unhooks itself. The completion event is passed through Invoke to OnProcessCompleted on the
 * UI thread: success closes with OK, and failure enables Try Again, which restarts the process.
 * Cancel stops the process, and closing detaches the page's status events.
 */
using System;

using System.Reflection;
using System.Windows.Forms;
using System.Drawing;
using System.Threading;
using log4net;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;


namespace ALRINOR.Zeno.Forms
{
    /// <summary>
    /// Class to display wizard progress
    /// </summary>
    internal class ProcessStatusWizardDialog : FormEx
    {
        private static readonly ILog log = LogManager.GetLogger(MethodInfo.GetCurrentMethod().DeclaringType);
        #region Member Variables
        /// <summary>
        /// Indicates whether to start process or not
        /// </summary>
        private bool m_bStartProcess;
        /// <summary>
        /// Null when the parameterless constructor is used, in which case the timer tick starts
        /// nothing.
        /// </summary>
        private IProcessStatusWizardPage m_processStatusWizPage;
        private System.ComponentModel.IContainer components;
        private Panel pnlPage;
        private Button btnTryAgain;
        private Button btnCancel;
        /// <summary>
        /// Ticks every 1000 ms while enabled; the tick handler turns it off after starting the
        /// process.
        /// </summary>
        private System.Windows.Forms.Timer m_timer = new System.Windows.Forms.Timer();
        private Pen m_BlackPen = new Pen(Color.Black);
        #endregion

        #region Constructor
        public ProcessStatusWizardDialog()
        {
            InitializeComponent();

            m_timer.Interval = 1000;
            m_timer.Tick += new EventHandler(m_timer_Tick);
        }

        public ProcessStatusWizardDialog(IProcessStatusWizardPage processStatusWizPage)
            : this()
        {
            // The page must also implement IProcessStatusEvents, or this cast throws.
            m_processStatusWizPage = processStatusWizPage;
            ((IProcessStatusEvents)m_processStatusWizPage).OnProcessCompleted += new ProcessStatusEvents.OnProcessCompletedEventHandler(m_processStatusWizPage_OnProcessCompleted);
        }

        #endregion

        #region Methods

        public DialogResult Run()
        {
            // The page window is attached before ShowDialog, and the process is started by the
            // timer rather than here, so it begins only once the modal loop is running.
            AppUtilities.SetParent(m_processStatusWizPage.WindowHandle, pnlPage.Handle, m_processStatusWizPage, pnlPage);
            m_timer.Enabled = true;
            m_bStartProcess = true;
            return ShowDialog();
        }

        
        #endregion

        #region Event Fired
        private delegate void DlgOnProcessCompleted(bool bSuccess);

        private void OnProcessCompleted(bool bSuccess)
        {
            Cursor cursor = Cursor.Current;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                if (bSuccess)
                {
                    DialogResult = DialogResult.OK;
                    Close();
                }
                else
                {
                    // On failure the dialog stays open and Try Again is the way to rerun the
                    // process.
                    btnTryAgain.Enabled = true;
                }
            }
            catch (Exception ex)
            {
                // If closing fails, Cancel is enabled so the user can still leave.
                btnCancel.Enabled = true;
                AppUtilities.LogError(log, ex);
            }
            finally
            {
                Cursor.Current = cursor;
            }
        }

        private void m_timer_Tick(object sender, EventArgs e)
        {
            try
            {
                if (m_bStartProcess && m_processStatusWizPage != null)
                {
                    m_timer.Enabled = false;
                    // The handler is also unhooked, so the process cannot be started a second time
                    // even if the timer is enabled again.
                    m_timer.Tick -= new EventHandler(m_timer_Tick);
                    m_processStatusWizPage.ResetStatus();
                    m_processStatusWizPage.StartProcess();
                    m_bStartProcess = false;
                }
            }
            catch
            {
                // Any failure stops the timer; m_bStartProcess may stay true, but no further tick
                // arrives.
                m_timer.Enabled = false;
            }
        }

        private void m_processStatusWizPage_OnProcessCompleted(bool Success)
        {
            DlgOnProcessCompleted dlgOnProcessCompleted = new DlgOnProcessCompleted(OnProcessCompleted);
            // Invoke blocks the raising thread until OnProcessCompleted has run on the UI thread.
            this.Invoke(dlgOnProcessCompleted, new object[] { Success });
        }

        private void btnTryAgain_Click(object sender, EventArgs e)
        {
            btnTryAgain.Enabled = false;
            btnCancel.Enabled = true;
            m_processStatusWizPage.ResetStatus();
            m_processStatusWizPage.StartProcess();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            Cursor cursor = Cursor.Current;
            try
            {
                Cursor.Current = Cursors.WaitCursor;
                m_processStatusWizPage.DetachStatusEvents();
                m_processStatusWizPage.StopProcess();
            }
            catch (System.Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
            finally
            {
                // Done in finally, so the dialog closes with Cancel even if stopping the process
                // throws.
                Cursor.Current = cursor;

                DialogResult = DialogResult.Cancel;
                Close();
            }
        }
        
        private void ProcessStatusWizardDialog_Paint(object sender, PaintEventArgs e)
        {
            try
            {
                // Highlighted splitter
                e.Graphics.DrawLine(m_BlackPen, pnlPage.Left + 10, pnlPage.Bottom + 5,
                    pnlPage.Right - 10, pnlPage.Bottom + 5);
            }
            catch ( Exception ex )
            {
                AppUtilities.LogError( log,ex);
            }
        }

        private void ProcessStatusWizardDialog_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                // Closing also follows Cancel and a successful run, so on Cancel
                // DetachStatusEvents is called twice.
                if (m_processStatusWizPage != null)
                {
                    m_processStatusWizPage.DetachStatusEvents();
                }
            }
            catch ( Exception ex )
            {
                AppUtilities.LogError( log,ex);
            }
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ProcessStatusWizardDialog));
            this.pnlPage = new Panel();
            this.btnTryAgain = new Button();
            this.btnCancel = new Button();
            this.SuspendLayout();
            // 
            // pnlPage
            // 
            resources.ApplyResources(this.pnlPage, "pnlPage");
            this.pnlPage.Name = "pnlPage";
            // 
            // btnTryAgain
            // 
            resources.ApplyResources(this.btnTryAgain, "btnTryAgain");
            this.btnTryAgain.Name = "btnTryAgain";
            this.btnTryAgain.Click += new EventHandler(this.btnTryAgain_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // ProcessStatusWizardDialog
            // 
            this.AutoScaleMode = AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.btnTryAgain);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.pnlPage);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.Name = "ProcessStatusWizardDialog";
            this.TopMost = true;
            this.Paint += new PaintEventHandler(this.ProcessStatusWizardDialog_Paint);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.ProcessStatusWizardDialog_Closing);
            this.ResumeLayout(false);
        }
        #endregion
    }
}
