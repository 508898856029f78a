/*
 * A modal form that searches for external antennas over Bluetooth or a cable (COM port) through
 * AntennaManager and connects to the one the user picks. A search runs SearchAntenna on a worker
 * thread. The manager's status and antenna-found events reach handlers that copy the latest value
 * into a field and run the UI update through Invoke. m_bSearching and m_eConnType, set when a
 * search starts, decide whether the search button starts or stops and which tab's controls each
 * update touches. The OK button stops any search, calls SetupConnection for the selected item and
 * closes the form only on success.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Threading;
using System.Windows.Forms;

using ALRINOR.Zeno;
using ALRINOR.Zeno.Connections.Bluetooth;
using ALRINOR.Zeno.Controls;

namespace ALRINOR.Zeno.GNSS
{
    internal class SelectAntennaDialog : FormEx
    {
        private static log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.SelectAntennaDialog");
        /// <summary>
        /// Latest status text, written by the status handler or UpdateOnSearchCompleted and shown
        /// on the active tab's label.
        /// </summary>
        private string m_strMsg;
        private bool m_bSuccess;
        private bool m_bSearching;
        /// <summary>
        /// Connection type of the running or last search; fixed when a search starts and read by
        /// the UI updates to pick the Bluetooth or cable controls.
        /// </summary>
        private AntennaManager.AntennaConnectionType m_eConnType;

        private Thread m_thrdWorker;
        /// <summary>
        /// Only the port of the most recent cable find is kept; AddListViewItem reads it straight
        /// after the handler sets it.
        /// </summary>
        private string m_strPortName;
        private object m_objBluetoothDevice;
        private AntennaManager m_antennaManager;
        /// <summary>
        /// Parallel to lvCableAntennas: entry i is the bare antenna name for list item i, whose
        /// text also carries the port. It is recreated for each cable search so it matches the
        /// cleared list view.
        /// </summary>
        private List<string> m_lstCableAntennaNames;


        private delegate void UpdateMessageCallback();
        /// <summary>
        /// Cached for Control.Invoke, which runs the delegate synchronously on the UI thread while
        /// the worker waits.
        /// </summary>
        private SelectAntennaDialog.UpdateMessageCallback m_dlgUpdateMessage;
        private delegate void AddListViewItemCallback();
        private SelectAntennaDialog.AddListViewItemCallback m_dlgAddListViewItem;
        private delegate void UpdateSearchStatusCallback();
        private SelectAntennaDialog.UpdateSearchStatusCallback m_dlgUpdateStatus;

        /// <summary>
        /// Kept in fields so the same instance can be removed before it is added, leaving one
        /// subscription per found event across repeated searches.
        /// </summary>
        private AntennaManager.OnCableAntennaFoundEventHandler m_dlgCableAntennaFound;
        private AntennaManager.OnBluetoothAntennaFoundEventHandler m_dlgBTAntenntaFound;

        /// <summary>
        /// InitializeComponent has to run before the tab texts and SetUIValues touch the controls.
        /// </summary>
        public SelectAntennaDialog(AntennaManager antennaManager)
        {
            this.InitializeComponent();

            //change tab name and header on the fly base on the runtime culture
            //specified
            this.tbpCable.Text = Properties.Resource.Cable;
            this.tbpBluetooth.Text = "Bluetooth";

            m_dlgUpdateStatus = new UpdateSearchStatusCallback(UpdateOnSearchCompleted);
            m_dlgUpdateMessage = new UpdateMessageCallback(UpdateMessage);
            m_dlgAddListViewItem = new AddListViewItemCallback(AddListViewItem);
            m_dlgBTAntenntaFound = new AntennaManager.OnBluetoothAntennaFoundEventHandler(m_antennaManager_OnBluetoothAntennaFound);
            m_dlgCableAntennaFound = new AntennaManager.OnCableAntennaFoundEventHandler(m_antennaManager_OnCableAntennaFound);

            m_antennaManager = antennaManager;
            SetUIValues();
        }

        /// <summary>
        /// Runs on m_thrdWorker. SearchExternalAntenna blocks for the whole search, and found and
        /// status events arrive meanwhile through the handlers subscribed here. The finally block
        /// always clears m_bSearching and, unless the thread was aborted, posts the completion
        /// update to the UI thread.
        /// </summary>
        private void SearchAntenna()
        {
            bool bNotified = true;
            try
            {
                ((IStatusIndicatorProcessEvents)m_antennaManager).OnStatusMessage += new StatusIndicatorProcessEvents.OnStatusMessageEventHandler(AntennaManager_OnStatusMessage);

                if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                {
                    m_antennaManager.OnBluetoothAntennaFound -= m_dlgBTAntenntaFound;
                    m_antennaManager.OnBluetoothAntennaFound += m_dlgBTAntenntaFound;
                }
                else
                {
                    // A fresh list per cable search keeps its indexes in step with
                    // lvCableAntennas, which ToggleSearchStatus clears before starting this
                    // thread.
                    m_lstCableAntennaNames = new List<string>();

                    m_antennaManager.OnCableAntennaFound -= m_dlgCableAntennaFound;
                    m_antennaManager.OnCableAntennaFound += m_dlgCableAntennaFound;
                }

                m_bSuccess = m_antennaManager.SearchExternalAntenna(m_eConnType);
            }
            catch (ThreadAbortException)
            {
                bNotified = false;
            }
            catch (Exception)
            {
                m_bSuccess = false;
            }
            finally
            {
                m_bSearching = false;
                try
                {
                    if (bNotified)
                    {
                        if (!InvokeRequired)
                        {
                            UpdateOnSearchCompleted();
                        }
                        else
                        {
                            Invoke(m_dlgUpdateStatus);
                        }
                    }
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Starts a Bluetooth search before the form is shown, so results arrive while the modal
        /// loop runs. It returns the dialog result, or OK if an exception is thrown.
        /// </summary>
        public DialogResult Show()
        {
            DialogResult result = DialogResult.OK;

            try
            {
                //search bluetooth, by default
                m_eConnType = AntennaManager.AntennaConnectionType.Bluetooth;
                ToggleSearchStatus();

                result = this.ShowDialog();
            }
            catch (Exception)
            {
            }

            return result;
        }

        /// <summary>
        /// Builds one item from the fields a found handler has just set, so it must finish before
        /// the next event overwrites them; the synchronous Invoke ensures that. The text is the
        /// Bluetooth device name, or the port, " - " and the newest cable name, e.g. COM4 with GG02
        /// gives "COM4 - GG02". Names containing "GG02" or "GG 02" get image 0 and all others get
        /// image 1. A failed cast or null device throws before any item is added.
        /// </summary>
        private void AddListViewItem()
        {
            try
            {
                ListViewItem item = new ListViewItem();

                string sName = "";

                if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                {
                    BluetoothDevice device = m_objBluetoothDevice as BluetoothDevice;
                    sName = device.DeviceName;
                    lvBTAntennas.Items.Add(item);
                }
                else if (m_eConnType == AntennaManager.AntennaConnectionType.ComPort)
                {
                    sName = m_strPortName + " - " + m_lstCableAntennaNames[m_lstCableAntennaNames.Count - 1];
                    lvCableAntennas.Items.Add(item);
                }

                item.Text = sName;
                item.ImageIndex = (sName.IndexOf("GG02") >= 0 || sName.IndexOf("GG 02") >= 0) ? 0 : 1;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns the UI to idle: both spinners are hidden and Search is re-enabled with its
        /// normal text. A found or not-found message, chosen by m_bSuccess, goes to the active
        /// tab's label. The OK button is left to the list selection handlers.
        /// </summary>
        private void UpdateOnSearchCompleted()
        {
            try
            {
                cicularProgBarBT.Visible = false;
                circularProgBarCable.Visible = false;
                btnSearch.Enabled = true;

                m_strMsg = m_bSuccess ? Properties.Resource.MsgSelectAntenna : Properties.Resource.MsgNoAntennaFound;

                btnSearch.Text = Properties.Resource.BTN_SEARCH;

                if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                {
                    lblMsgBT.Text = m_strMsg;
                }
                else
                {
                    lblMsgCable.Text = m_strMsg;
                }
            }
            catch (Exception)
            {
            }
        }

        private void UpdateMessage()
        {
            try
            {
                if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                {
                    lblMsgBT.Text = m_strMsg;
                }
                else
                {
                    lblMsgCable.Text = m_strMsg;
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The order of images sets the indexes used by AddListViewItem and AddAntennas: 0 is the
        /// GG02 picture and 1 is GG03. Both lists share this one ImageList.
        /// </summary>
        private void SetUIValues()
        {
            try
            {
                ImageList imgList = new ImageList();
                imgList.ImageSize = new Size(64, 64);
                imgList.Images.Add(Properties.Resource.GG02AntennaImageColor);
                imgList.Images.Add(Properties.Resource.GG03AntennaImageColor);

                lvBTAntennas.LargeImageList = imgList;
                lvCableAntennas.LargeImageList = imgList;

                lblMsgBT.Text = "";
                lblMsgCable.Text = "";
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Starts or stops depending on m_bSearching. Starting clears the active tab's list, shows
        /// its spinner, disables OK and launches SearchAntenna on a new thread. Stopping counts the
        /// search as a success if the list already has items. It then aborts the worker for
        /// Bluetooth or calls the manager's Stop for cable, and resets the UI at once.
        /// </summary>
        private void ToggleSearchStatus()
        {
            try
            {
                if (!m_bSearching)
                {
                    btnSearch.Text = Properties.Resource.BTN_STOP;

                    if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                    {
                        lblMsgBT.Text = Properties.Resource.MsgSearchingContd;
                        cicularProgBarBT.Visible = true;
                        cicularProgBarBT.Start();
                        lvBTAntennas.Items.Clear();
                    }
                    else if (m_eConnType == AntennaManager.AntennaConnectionType.ComPort)
                    {
                        lblMsgCable.Text = Properties.Resource.MsgSearchingContd;
                        circularProgBarCable.Visible = true;
                        circularProgBarCable.Start();
                        lvCableAntennas.Items.Clear();
                    }

                    btnOk.Enabled = false;

                    m_thrdWorker = new Thread(new ThreadStart(this.SearchAntenna));
                    m_thrdWorker.Start();
                    m_bSearching = true;
                }
                else
                {
                    m_bSearching = false;

                    if (m_eConnType == AntennaManager.AntennaConnectionType.Bluetooth)
                    {
                        m_bSuccess = lvBTAntennas.Items.Count > 0;
                        if (m_thrdWorker != null)
                        {
                            m_thrdWorker.Abort();
                        }
                    }
                    else
                    {
                        m_bSuccess = lvCableAntennas.Items.Count > 0;
                        m_antennaManager.Stop();
                    }

                    UpdateOnSearchCompleted();
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Adds one item per name to the list for the given type. Only "GG02" without a space
        /// selects image 0 here, so a name with "GG 02" gets image 1, unlike in AddListViewItem.
        /// </summary>
        private void AddAntennas(List<string> lstBtAntennas, AntennaManager.AntennaConnectionType eConnectionType)
        {
            ListViewItem lvI;
            foreach (string btAntenna in lstBtAntennas)
            {
                lvI = new ListViewItem();
                lvI.Text = btAntenna;
                lvI.ImageIndex = btAntenna.IndexOf("GG02") >= 0 ? 0 : 1;

                if (eConnectionType == AntennaManager.AntennaConnectionType.Bluetooth)
                {
                    lvBTAntennas.Items.Add(lvI);
                }
                else if (eConnectionType == AntennaManager.AntennaConnectionType.ComPort)
                {
                    lvCableAntennas.Items.Add(lvI);
                }
            }
        }

        #region UI Events
        private void btnClose_Click(object sender, EventArgs e)
        {
            try
            {
                this.DialogResult = DialogResult.Cancel;
                this.Close();
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// Any running search is stopped first so the lists no longer change. The selected tab
        /// decides which list supplies the antenna. With no selection on that tab, no connection is
        /// attempted and the failure message is shown with an empty name. On success the form
        /// closes with OK; on failure it stays open for another try.
        /// </summary>
        private void btnOK_Click(object sender, EventArgs e)
        {
            Cursor cur = Cursor.Current;
            bool bSuccess = false;
            string sAntennaName = "";

            try
            {
                Cursor.Current = Cursors.WaitCursor;

                if (m_bSearching)
                {
                    ToggleSearchStatus();
                }

                string sSelTabPage = tbcAntennas.TabPages[tbcAntennas.SelectedIndex].Name;

                if ((sSelTabPage == tbpBluetooth.Name) && lvBTAntennas.SelectedIndices.Count > 0)
                {
                    int iSelAntenna = lvBTAntennas.SelectedIndices[0];
                    sAntennaName = lvBTAntennas.Items[iSelAntenna].Text;
                    bSuccess = m_antennaManager.SetupConnection(sAntennaName, AntennaManager.AntennaConnectionType.Bluetooth);
                }
                else if ((sSelTabPage == tbpCable.Name) && lvCableAntennas.SelectedIndices.Count > 0)
                {
                    int iSelPort = lvCableAntennas.SelectedIndices[0];
                    //when search with serial port, there will be port name added to the list view, so should use
                    //the list store those antenna names
                    sAntennaName = m_lstCableAntennaNames[iSelPort];
                    bSuccess = m_antennaManager.SetupConnection(sAntennaName, AntennaManager.AntennaConnectionType.ComPort);
                }
            }
            catch (Exception ex)
            {
                bSuccess = false;
                AppUtilities.LogError(log, ex);
            }
            finally
            {
                // The saved cursor is restored before either message box appears.
                Cursor.Current = cur;
                try
                {
                    if (bSuccess)
                    {
                        string sConfirmMsg = string.Format(Properties.Resource.MsgConnectedToAntennaN, sAntennaName);
                        MessageBox.Show(sConfirmMsg, Properties.Resource.MsgActivationDone, MessageBoxButtons.OK,
                                                           MessageBoxIcon.Information, MessageBoxDefaultButton.Button1);

                        this.DialogResult = DialogResult.OK;
                        this.Close();
                    }
                    else
                    {
                        string sErrorMsg = string.Format(Properties.Resource.MsgFailedToConnectToAntennaN, sAntennaName);
                        MessageBox.Show(sErrorMsg, Properties.Resource.MsgActivationFailed, MessageBoxButtons.OK,
                                                           MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
                    }
                }
                catch (Exception ex)
                {
                    AppUtilities.LogError(log, ex);
                }
            }
        }
        #endregion

        #region AntennaManager Events
        /// <summary>
        /// May be raised on the worker thread; the text is stored first, then shown through Invoke
        /// on the UI thread.
        /// </summary>
        private void AntennaManager_OnStatusMessage(string Message)
        {
            try
            {
                m_strMsg = Message;
                if (!InvokeRequired)
                {
                    UpdateMessage();
                }
                else
                {
                    Invoke(m_dlgUpdateMessage);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// The name is appended before the list item is built, so the new item's index matches the
        /// name's index in m_lstCableAntennaNames, which btnOK_Click relies on.
        /// </summary>
        private void m_antennaManager_OnCableAntennaFound(string PortName, string AntennaName)
        {
            try
            {
                m_strPortName = PortName;
                m_lstCableAntennaNames.Add(AntennaName);

                if (!InvokeRequired)
                {
                    AddListViewItem();
                }
                else
                {
                    Invoke(m_dlgAddListViewItem);
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        private void m_antennaManager_OnBluetoothAntennaFound(object Device)
        {
            try
            {
                m_objBluetoothDevice = Device;
                if (!InvokeRequired)
                {
                    AddListViewItem();
                }
                else
                {
                    Invoke(m_dlgAddListViewItem);
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }
        #endregion

        #region UI Events
        /// <summary>
        /// The type is read from the tab only when idle: index 0 is Bluetooth and any other index
        /// is cable. A stop click therefore keeps the type of the running search.
        /// </summary>
        private void btnSearch_Click(object sender, EventArgs e)
        {
            if (!m_bSearching)
            {
                m_eConnType = (tbcAntennas.SelectedIndex == 0) ? AntennaManager.AntennaConnectionType.Bluetooth : AntennaManager.AntennaConnectionType.ComPort;
            }
            ToggleSearchStatus();
        }

        /// <summary>
        /// Clearing a selection in the hidden list raises that list's SelectedIndexChanged with
        /// nothing selected, which disables OK until an item on the visible tab is chosen.
        /// </summary>
        private void tbcAntennas_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                string sSelTabPage = tbcAntennas.TabPages[tbcAntennas.SelectedIndex].Name;

                if (sSelTabPage == tbpBluetooth.Name)
                {
                    foreach (ListViewItem lvi in lvCableAntennas.Items)
                    {
                        lvi.Selected = false;
                    }
                }
                else if (sSelTabPage == tbpCable.Name)
                {
                    foreach (ListViewItem lvi in lvBTAntennas.Items)
                    {
                        lvi.Selected = false;
                    }
                }
            }
            catch (Exception ex)
            {
                AppUtilities.LogError(log, ex);
            }
        }

        /// <summary>
        /// OK is enabled only while this list has a selected item; the Bluetooth list below follows
        /// the same rule.
        /// </summary>
        private void lvCableAntennas_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                btnOk.Enabled = ((ListViewEx)sender).SelectedIndices.Count > 0;
            }
            catch
            {
            }
        }

        private void lvBTAntennas_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                btnOk.Enabled = ((ListViewEx)sender).SelectedIndices.Count > 0;
            }
            catch
            {
            }
        }
        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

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
        private Button btnClose;
        private Button btnOk;
        private TabControl tbcAntennas;
        private TabPage tbpBluetooth;
        private TabPage tbpCable;
        private ListViewEx lvBTAntennas;
        private ListViewEx lvCableAntennas;
        private CircularProgressBar cicularProgBarBT;
        private Label lblMsgBT;
        private Label lblMsgCable;
        private CircularProgressBar circularProgBarCable;
        private Button btnSearch;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(SelectAntennaDialog));
            this.btnClose = new System.Windows.Forms.Button();
            this.btnOk = new System.Windows.Forms.Button();
            this.tbcAntennas = new System.Windows.Forms.TabControl();
            this.tbpBluetooth = new System.Windows.Forms.TabPage();
            this.lblMsgBT = new System.Windows.Forms.Label();
            this.cicularProgBarBT = new ALRINOR.Zeno.Controls.CircularProgressBar();
            this.lvBTAntennas = new ALRINOR.Zeno.Controls.ListViewEx();
            this.tbpCable = new System.Windows.Forms.TabPage();
            this.lblMsgCable = new System.Windows.Forms.Label();
            this.circularProgBarCable = new ALRINOR.Zeno.Controls.CircularProgressBar();
            this.lvCableAntennas = new ALRINOR.Zeno.Controls.ListViewEx();
            this.btnSearch = new System.Windows.Forms.Button();
            this.tbcAntennas.SuspendLayout();
            this.tbpBluetooth.SuspendLayout();
            this.tbpCable.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnOk
            // 
            resources.ApplyResources(this.btnOk, "btnOk");
            this.btnOk.Name = "btnOk";
            this.btnOk.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // tbcAntennas
            // 
            resources.ApplyResources(this.tbcAntennas, "tbcAntennas");
            this.tbcAntennas.Controls.Add(this.tbpBluetooth);
            this.tbcAntennas.Controls.Add(this.tbpCable);
            this.tbcAntennas.Name = "tbcAntennas";
            this.tbcAntennas.SelectedIndex = 0;
            this.tbcAntennas.Tag = "";
            this.tbcAntennas.SelectedIndexChanged += new System.EventHandler(this.tbcAntennas_SelectedIndexChanged);
            // 
            // tbpBluetooth
            // 
            this.tbpBluetooth.Controls.Add(this.lblMsgBT);
            this.tbpBluetooth.Controls.Add(this.cicularProgBarBT);
            this.tbpBluetooth.Controls.Add(this.lvBTAntennas);
            resources.ApplyResources(this.tbpBluetooth, "tbpBluetooth");
            this.tbpBluetooth.Name = "tbpBluetooth";
            // 
            // lblMsgBT
            // 
            resources.ApplyResources(this.lblMsgBT, "lblMsgBT");
            this.lblMsgBT.Name = "lblMsgBT";
            // 
            // cicularProgBarBT
            // 
            resources.ApplyResources(this.cicularProgBarBT, "cicularProgBarBT");
            this.cicularProgBarBT.AnimationImages = new System.Drawing.Bitmap[] {
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages1"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages2"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages3"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages4"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages5"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages6"))),
        ((System.Drawing.Bitmap)(resources.GetObject("cicularProgBarBT.AnimationImages7")))};
            this.cicularProgBarBT.AnimationSpeed = 100;
            this.cicularProgBarBT.Name = "cicularProgBarBT";
            // 
            // lvBTAntennas
            // 
            resources.ApplyResources(this.lvBTAntennas, "lvBTAntennas");
            this.lvBTAntennas.Name = "lvBTAntennas";
            this.lvBTAntennas.SelectedIndexChanged += new System.EventHandler(this.lvBTAntennas_SelectedIndexChanged);
            // 
            // tbpCable
            // 
            this.tbpCable.Controls.Add(this.lblMsgCable);
            this.tbpCable.Controls.Add(this.circularProgBarCable);
            this.tbpCable.Controls.Add(this.lvCableAntennas);
            resources.ApplyResources(this.tbpCable, "tbpCable");
            this.tbpCable.Name = "tbpCable";
            // 
            // lblMsgCable
            // 
            resources.ApplyResources(this.lblMsgCable, "lblMsgCable");
            this.lblMsgCable.Name = "lblMsgCable";
            // 
            // circularProgBarCable
            // 
            resources.ApplyResources(this.circularProgBarCable, "circularProgBarCable");
            this.circularProgBarCable.AnimationImages = new System.Drawing.Bitmap[] {
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages1"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages2"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages3"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages4"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages5"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages6"))),
        ((System.Drawing.Bitmap)(resources.GetObject("circularProgBarCable.AnimationImages7")))};
            this.circularProgBarCable.AnimationSpeed = 100;
            this.circularProgBarCable.Name = "circularProgBarCable";
            // 
            // lvCableAntennas
            // 
            resources.ApplyResources(this.lvCableAntennas, "lvCableAntennas");
            this.lvCableAntennas.Name = "lvCableAntennas";
            this.lvCableAntennas.SelectedIndexChanged += new System.EventHandler(this.lvCableAntennas_SelectedIndexChanged);
            // 
            // btnSearch
            // 
            resources.ApplyResources(this.btnSearch, "btnSearch");
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // SelectAntennaDialog
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.tbcAntennas);
            this.Controls.Add(this.btnOk);
            this.Controls.Add(this.btnClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SelectAntennaDialog";
            this.TopMost = true;
            this.tbcAntennas.ResumeLayout(false);
            this.tbpBluetooth.ResumeLayout(false);
            this.tbpCable.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
