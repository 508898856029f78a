using System;
using System.Collections;
using System.Diagnostics;
using System.Windows.Forms;
using System.Drawing;
using System.Runtime.InteropServices;
using System.ComponentModel;

using ALRINOR.Zeno.GNSS.Controls;
using ALRINOR.Zeno.AppEngine.UI;
using ALRINOR.Zeno.Common.ApplicationSettings;
using ALRINOR.Zeno.Common;
using ALRINOR.Zeno.Common.Helpers;
using ALRINOR.Zeno;
using ALRINOR.Zeno.Common.Helpers.CrossThreadExecutor;
using ALRINOR.Zeno.Components;
using System.Linq;

namespace ALRINOR.Zeno.GNSS
{
    [System.Runtime.InteropServices.ComSourceInterfaces(typeof(ALRINOR.Zeno._ISurveyStatusbarEvents))]
    class GNSSStatusBar : Form, ISurveyStatusbar2, ISurveyStatusbar, ISurveyStatusbarEvents
    {
        #region Window Styles
        const int WS_OVERLAPPED = 0x00000000;
        const int WS_CHILD = 0x40000000;
        const int WS_VISIBLE = 0x10000000;
        const int WS_MAXIMIZEBOX = 0x10000;
        const int WS_CLIPCHILDREN = 0x02000000;
        const int WS_CLIPSIBLINGS = 0x04000000;
        #endregion Window Styles

        #region Window Styles (extended)
        const int WS_EX_NOANIMATION = 0x04000000;
        const int WS_EX_NOACTIVATE = 0x08000000;


        const int WS_EX_LEFT = 0x00000000; //***DEFAULT
        const int WS_EX_COMPOSITED = 0x02000000;
        const int WS_EX_CONTROLPARENT = 0x00010000;
        const int WS_EX_LTRREADING = 0x00000000; //***DEFAULT
        const int WS_EX_CLIENTEDGE = 0x00000200;
        #endregion Window Styles (extended)

        private bool m_bSystemSetToBigFont;

        private int m_nLastMousePosX;
        private int m_nLastMousePosY;

        private int c_nHeight = 36;

        private Size? m_InitialWindowSize;
        private Point? m_InitiallWindowPos;

        private int m_nBorderSizeWidth = SystemInformation.BorderSize.Width;      // Standard window border size width
        private bool m_bAutoRedock = true;
        private int m_nFrameBorderSizeWidth = SystemInformation.BorderSize.Width;
        private int m_nPosAccCtrlWidthCorrection;

        IntPtr m_hwndParent = IntPtr.Zero;
        DockingStyle m_eDockingStyle = DockingStyle.Bottom;

        Timer m_timerRedockWindow;

        Pen m_pnBlack;

        bool m_bIsDockingWindowDesktop = false;
        bool m_bLastMousePosInitialized = false;

        #region Construction / Destruction
        public GNSSStatusBar(IntPtr hwndDockingWindow)
        {
            InitializeComponent();

            m_timerRedockWindow = new Timer();
            m_timerRedockWindow.Interval = 500;
            m_timerRedockWindow.Enabled = false;

            m_timerRedockWindow.Tick += new EventHandler(OnRedockWindowTimer);

            m_hwndParent = hwndDockingWindow;

            m_pnBlack = new Pen(Color.Black, m_nBorderSizeWidth);

            // The order of these controls is relied on by OnResize. Index 0 is laid out first, and
            // indices 1 and 3 (the two accuracy controls) receive the extra width correction, so
            // inserting or reordering controls shifts that correction onto other controls.
            AddControl(new SolutionTypeControl());
            AddControl(new PositionAccuracyControl(PositionAccuracyControl.Type.CurrentPositionAccuracy));
            AddControl(new RawDataLoggingStatusControl());
            AddControl(new PositionAccuracyControl(PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy));
            AddControl(new NumUsedSatellitesStatusControl());
            AddControl(new RealtimeSourceControl());
            AddControl(new ExternalAntennaStatusControl());
            AddControl(new AntennaHeightControl());
            AddControl(new BatteryStatusControl());

            this.TopMost = true;

            m_bSystemSetToBigFont = AppUtilities.IsSystemSetToBigFont;
            if (m_bSystemSetToBigFont)
            {
                // With the big system font the strip is 54 pixels thick instead of 36. The same
                // value is used as the height when docked top or bottom and as the width when
                // docked left or right.
                c_nHeight = 54;
            }

            // The width is set to the strip thickness before any docking happens. This gives
            // OnResize a defined starting size.
            Width = c_nHeight;

            CheckDockingWindow();

            // Hack for removing always present focus frame 
            IntPtr windowHandle = this.Handle;
            // The NOACTIVATE and NOANIMATION extended styles are added here because the
            // constructor has just forced the window handle into existence, and this keeps the
            // strip from showing a focus frame.
            UpdateWindowStyle(windowHandle, 0, WS_EX_NOACTIVATE | WS_EX_NOANIMATION);
        }
        #endregion

        #region ISurveyStatusbar2 Implentation
        #region public method - OnDeviceChanged
        /// <summary>
        /// Sets the survey device to all controls, which implement the ISurveyStatusbarControl
        /// </summary>
        /// <param name="dev">Instance of the survey device</param>
        public void OnDeviceChanged(ISurveyDevice dev)
        {
            foreach (Control ctrl in Controls)
            {
                if (ctrl is ISurveyStatusbarControl)
                {
                    // The device is assigned only when it differs, so controls do not react to the
                    // same device being set again.
                    if (dev != ((ISurveyStatusbarControl)ctrl).Device)
                    {
                        ((ISurveyStatusbarControl)ctrl).Device = dev;
                    }
                }
            }
        }
        #endregion

        #region public property - AutoRedock

        public bool AutoRedock
        {
            get { return m_bAutoRedock; }
            set { 
                m_bAutoRedock = value;
                // Disabling always stops the timer. Enabling starts it only while the strip is
                // visible, because Show starts it later otherwise.
                if(!m_bAutoRedock || IsVisible())
                {
                    m_timerRedockWindow.Enabled = m_bAutoRedock;
                }
            }
        }
        #endregion
        #endregion

        #region private methods
        #region public property - NumberOfControls
        public int NumberOfControls { get { return Controls.Count; } }
        #endregion

        public void AddControl(Control ctrl)
        {
            Controls.Add(ctrl);
        }

        public void RemoveControl(int nIndex)
        {
            Controls.RemoveAt(nIndex);
        }

        #region private method - CheckDockingWindow
        /// <summary>
        /// Checks if connected DockingWindow is desktop
        /// </summary>
        private void CheckDockingWindow()
        {
            try
            {
                log.Debug(String.Format("CheckDockingWindow"));
                
                // This records whether the docking window is the desktop window itself.
                m_bIsDockingWindowDesktop = (m_hwndParent == NativeMethods.GetDesktopWindow());
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in CheckDockingWindow: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region private method - DockWindow
        /// <summary>
        /// Connects statusbar to docking window
        /// </summary>
        /// <param name="bDock"> if true, statusbar docks to border of connected docking window; 
        /// if false, statusbar undocks from border of connected docking window</param>
        private void DockWindow(bool bDock)
        {
            // connected docking window is not set up or DockingStyle is set to None,
            // docking is not accomplished
            if (m_hwndParent == IntPtr.Zero || DockingStyle == DockingStyle.None)
                return;

            RECT rect = new RECT();

            // Primary desktop bounds
            System.Drawing.Rectangle primaryScreenBounds = System.Windows.Forms.Screen.PrimaryScreen.Bounds;

            // obtain window rectangle of connected docking window
            NativeMethods.GetWindowRect(m_hwndParent, ref rect);
            log.DebugFormat("DockWindow rectangle (Parent): X: {0} Y: {1} W: {2} H: {3}",
                rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top);
            log.DebugFormat("DockWindow rectangle (Statusbar): X: {0} Y: {1} W: {2} H: {3}",
                Location.X, Location.Y, Size.Width, Size.Height);

            // ensure that movement of statusbar is positive if bDock is true, 
            // is negative if bDock is false
            int nSign = (bDock ? 1 : -1);

            bool bUpdateWindow = false;
            // In Fill mode the strip only takes the parent's size. The parent is never moved or
            // resized.
            if (m_eDockingStyle == DockingStyle.Fill)
            {
                Width = rect.Right - rect.Left;
                Height = rect.Bottom - rect.Top;
            }
            else if(DockingStyle == DockingStyle.Top || DockingStyle == DockingStyle.Bottom)
            {
                // docking style is set to top or bottom, changes sizes and/or positions of 
                // statusbar and connected window
                if (Height != c_nHeight)
                    Height = c_nHeight;

                if (Width != rect.Right - rect.Left)
                    Width = rect.Right - rect.Left;

                // docking style is set to top and (undocking or parent. top 
                // position is not equal to statusbar bottom)
                if (m_eDockingStyle == DockingStyle.Top && (!bDock || rect.Top != Bottom))
                {
                    // parent window position is not changed and is not equal to position
                    // of statusbar bottom, parent top position is set to equal
                    // statusbar bottom
                    if (!bDock && rect.Top != Bottom)
                        rect.Top = Bottom;

                    // position of parent top under or above statusbar
                    int nTop = rect.Top + nSign * Height;

                    // to ensure that statusbar will be fully visible, screen is checked
                    if (bDock && nTop - Height < primaryScreenBounds.Top)
                        nTop = primaryScreenBounds.Top + Height;

                    // if new position of parent top is not equal to earlier, new coordinates 
                    // of parent window rectangle are set
                    if (nTop != rect.Top)
                    {
                        rect.Top = nTop;
                        bUpdateWindow = true;
                    }

                    // statusbar is redocked
                    if (bDock)
                        Top = nTop - Height;
                }
                // docking style is set to bottom and (undocking or parent. bottom 
                // position is not equal to statusbar top)
                else if (m_eDockingStyle == DockingStyle.Bottom && (!bDock || rect.Bottom != Top))
                {

                    // parent window position is not changed and is not equal to position
                    // of statusbar top, parent bottom position is set to equal
                    // statusbar top
                    if (!bDock && rect.Bottom != Top)
                        rect.Bottom = Top;

                    // position of parent bottom under or above statusbar
                    int nBottom = rect.Bottom - nSign * Height;

                    // to ensure that statusbar will be fully visible, screen is checked
                    if (bDock && nBottom + Height > primaryScreenBounds.Bottom)
                        nBottom = primaryScreenBounds.Bottom - Height;

                    // if new position of parent bottom is not equal to earlier, new coordinates 
                    // of parent window rectangle are set
                    if (nBottom != rect.Bottom)
                    {
                        rect.Bottom = nBottom;
                        bUpdateWindow = true;
                    }

                    // statusbar is redocked
                    if (bDock)
                        Top = nBottom;
                }
            }
            // docking style is set to left or right, changes sizes and/or positions of 
            // statusbar and connected window
            else if (m_eDockingStyle == DockingStyle.Left || m_eDockingStyle == DockingStyle.Right)
            {
                if (Width != c_nHeight)
                    Width = c_nHeight;

                if (Height != rect.Bottom - rect.Top)
                    Height = rect.Bottom - rect.Top;

                // docking style is set to left and (undocking or parent. left
                // position is not equal to statusbar right)
                if (m_eDockingStyle == DockingStyle.Left && (!bDock || rect.Left != Right))
                {
                    // parent window position is not changed and is not equal to position
                    // of statusbar right, parent left position is set to equal
                    // statusbar right
                    if (!bDock && rect.Left != Right)
                        rect.Left = Right;

                    // position of parent left under or above statusbar
                    int nLeft = rect.Left + nSign * Width;

                    // to ensure that statusbar will be fully visible, screen is checked
                    if (bDock && nLeft - Width < primaryScreenBounds.Left)
                        nLeft = primaryScreenBounds.Left + Width;

                    // if new position of parent left is not equal to earlier, new coordinates 
                    // of parent window rectangle are set
                    if (nLeft != rect.Left)
                    {
                        rect.Left = nLeft;
                        bUpdateWindow = true;
                    }

                    // statusbar is redocked
                    if (bDock)
                        Left = nLeft - Width;
                }
                // docking style is set to right and (undocking or parent. right 
                // position is not equal to statusbar left)
                else if (m_eDockingStyle == DockingStyle.Right && (!bDock || rect.Right != Left))
                {
                    // parent window position is not changed and is not equal to position
                    // of statusbar left, parent right position is set to equal
                    // statusbar left
                    if (!bDock && rect.Right != Left)
                        rect.Right = Left;

                    // position of parent right under or above statusbar
                    int nRight = rect.Right - nSign * Width;

                    // to ensure that statusbar will be fully visible, screen is checked
                    if (bDock && nRight + Width > primaryScreenBounds.Right)
                        nRight = primaryScreenBounds.Right - Width;

                    // if new position of parent right is not equal to earlier, new coordinates 
                    // of parent window rectangle are set
                    if (nRight != rect.Right)
                    {
                        rect.Right = nRight;
                        bUpdateWindow = true;
                    }

                    // statusbar is redocked
                    if (bDock)
                        Left = nRight;
                }
            }

            // window rectangle of connected docking window is updated
            if (bUpdateWindow)
            {
                // The parent is moved only if one of its edges actually changed, which avoids a
                // redundant move and repaint on every redock.
                NativeMethods.MoveWindow(m_hwndParent, rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top, 1);
                log.DebugFormat("DockWindow window moved: X: {0} Y: {1} W: {2} H: {3}",
                    rect.Left, rect.Top, rect.Right - rect.Left, rect.Bottom - rect.Top);
            }

            log.DebugFormat("DockWindow rectangle (Statusbar): X: {0} Y: {1} W: {2} H: {3}",
                Location.X, Location.Y, Size.Width, Size.Height);
        }
        
        /// <summary>
        /// Accomplish docking of statusbar with NewDockStyle docking style
        /// </summary>
        /// <param name="NewDockStyle">New docking style</param>
        private void DockWindow(DockingStyle NewDockStyle)
        {
            // The setter also calls SetParentWindow before docking proceeds.
            DockingStyle = NewDockStyle;
            DockWindow(true);
        }

        /// <summary>
        /// The method remove the window style RemoveStyle from hwnd and add window style
        /// AddStyle into hwnd
        /// </summary>
        /// <param name="hwnd"> Handle of window</param>
        /// <param name="RemoveStyle"> Window style, which will be removed</param>
        /// <param name="AddStyle"> Window style, which will be added</param>
        private void UpdateWindowStyle(IntPtr hwnd, int RemoveStyle, int AddStyle)
        {
            int nStyle = NativeMethods.GetWindowLong(hwnd, NativeMethods.GWL_EXSTYLE);
            nStyle &= ~RemoveStyle;     //Remove
            nStyle |= AddStyle; //Add
            NativeMethods.SetWindowLong(hwnd, NativeMethods.GWL_EXSTYLE, nStyle);
            NativeMethods.SetWindowPos(hwnd, NativeMethods.HWND.TOP, 0, 0, 0, 0, NativeMethods.SWP.NOSIZE | NativeMethods.SWP.NOMOVE | NativeMethods.SWP.NOZORDER | NativeMethods.SWP.NOACTIVATE | NativeMethods.SWP.FRAMECHANGED);
        }
        #endregion

        #region event handler - OnMouseUp
        /// <summary>
        /// Perform statusbar docking
        /// </summary>
        private void OnMouseUp(object sender, MouseEventArgs e)
        {
            #region Not draggable when undocked or filling

            // When undocked or filling, the strip is not draggable, so the mouse handlers ignore
            // input.
            if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill)
            {
                return;
            }
            #endregion

            try
            {
                // get parent window rectangle
                RECT rect = new RECT();
                NativeMethods.GetWindowRect(m_hwndParent, ref rect);

                int nMinIndex = 0;

                // mouse position in screen coordinates
                Point screenMousePos = PointToScreen(new Point(e.X, e.Y));

                // distances of mouse position to the left/right/top/bottom border of parent window
                int[] distances = new int[4];
                // The nearest parent edge to the release point decides the new docking side. Ties
                // go to the lower index, in the order left, right, top, bottom.
                distances[0] = Math.Abs(rect.Left - screenMousePos.X);
                distances[1] = Math.Abs(rect.Right - screenMousePos.X);
                distances[2] = Math.Abs(rect.Top - screenMousePos.Y);
                distances[3] = Math.Abs(rect.Bottom - screenMousePos.Y);

                // minimal distance is computed
                int nMin = distances[0];
                for (int i = 1; i < distances.Length; ++i)
                {
                    if (distances[i] < nMin)
                    {
                        nMinIndex = i;
                        nMin = distances[i];
                    }
                }

                // statusbar is docked with docking style, which is in minimal dist
                DockingStyle style = DockingStyle;
                switch (nMinIndex)
                {
                    case 0:
                        style = DockingStyle.Left;
                        break;
                    case 1:
                        style = DockingStyle.Right;
                        break;
                    case 2:
                        style = DockingStyle.Top;
                        break;
                    case 3:
                        style = DockingStyle.Bottom;
                        break;
                }
                DockWindow(style);
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in GNSSStatusBar_MouseUp: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
            finally
            {
                //Release the mouse input.
                ((Control)sender).Capture = false;
            }
        }
        #endregion

        #region event handler - OnMouseDown
        /// <summary>
        /// Last mouse position used in docking
        /// </summary>
        private void OnMouseDown(object sender, MouseEventArgs e)
        {
            #region Not draggable when undocked or filling
            if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill)
            {
                return;
            }
            #endregion
            // A new drag begins, and the next move only records the grab offset.
            m_bLastMousePosInitialized = false;

            //Capture the mouse input.
            try
            {
                ((Control)sender).Capture = true;
            }
            catch { }
        }
        #endregion

        #region event handler - OnMouseMove
        /// <summary>
        /// Last mouse position adjusted, 
        /// when the statusbar is being moved
        /// </summary>
        private void OnMouseMove(object sender, MouseEventArgs e)
        {
            #region Not draggable when undocked or filling
            if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill)
            {
                return;
            }
            #endregion
            try
            {
                if (e.Button == MouseButtons.Left)
                {
                    if (m_bLastMousePosInitialized)
                    {
                        // The coordinates are relative to the form, which moves along with the
                        // mouse. The difference from the grab point is therefore the distance to
                        // move the form.
                        Top += e.Y - m_nLastMousePosY;
                        Left += e.X - m_nLastMousePosX;
                    }
                    else
                    {
                        m_nLastMousePosY = e.Y;
                        m_nLastMousePosX = e.X;
                        m_bLastMousePosInitialized = true;
                    }
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in GNSSStatusBar_MouseMove: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region event handler - OnStatusBarClosing
        /// <summary>
        /// Handle event, which is called by user by pressing Close button of statusbar
        /// </summary>
        /// <param name="e">Argument of event, which indicate whether to cancel or not</param>
        private void OnStatusBarClosing(object sender, CancelEventArgs e)
        {
            try
            {
                Hide();
                if (OnStatusbarClosed != null)
                {
                    OnStatusbarClosed();
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in GNSSStatusBar_Closing: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
            // Closing is always cancelled. The form stays alive and is only hidden, and hiding
            // first gives the space back to the parent.
            e.Cancel = true;
        }
        #endregion

        #region event handler - OnRedockWindowTimer
        /// <summary>
        /// Manage docking
        /// </summary>
        private void OnRedockWindowTimer(object sender, EventArgs e)
        {
            try
            {
                if ((m_bAutoRedock == false) || (m_hwndParent == IntPtr.Zero))
                    return;

                RECT rect = new RECT();
                NativeMethods.GetWindowRect(m_hwndParent, ref rect);

                IntPtr hwnd;
                // This probes one pixel inside the parent's top-left corner to find out whether
                // the parent, or one of its children, is the window on top there.
                hwnd = NativeMethods.WindowFromPoint(rect.Left + 1, rect.Top + 1);

                if (hwnd != IntPtr.Zero && hwnd != m_hwndParent)
                {

                    // The window under the desktop point is not the connected statusbar,
                    // check if the parent of this window is the connected statusbar
                    hwnd = (NativeMethods.IsChild(m_hwndParent, hwnd) == 0 ? IntPtr.Zero : m_hwndParent);
                }
                

                // Visible Statusbar should be hidden if 
                // there is no parent or another parent window
                if (IsVisible())
                {
                    if (hwnd != m_hwndParent)
                    {
                        // After hiding or showing, the handler returns, so any position check
                        // waits for the next tick, 500 ms later.
                        base.Hide();
                        return;
                    }
                }
                // Hidden statusbar should be shown if parent window is active
                else
                {
                    if (hwnd == m_hwndParent)
                    {
                        base.Show();
                        return;
                    }
                }

                if (IsVisible())
                {
                    bool bRedockWindow = false;

                    // The rectangle is read again because showing or hiding may have changed the
                    // parent.
                    NativeMethods.GetWindowRect(m_hwndParent, ref rect);
                    switch (m_eDockingStyle)
                    {
                        case DockingStyle.Top:
                            bRedockWindow = (rect.Top != Bottom);
                            break;
                        case DockingStyle.Left:
                            bRedockWindow = (rect.Left != Right);
                            break;
                        case DockingStyle.Bottom:
                            bRedockWindow = (rect.Bottom != Top);
                            break;
                        case DockingStyle.Right:
                            bRedockWindow = (rect.Right != Left);
                            break;
                        default:
                            // Fill and None never trigger a redock.
                            return;
                    }

                    // A redock happens only when the parent's edge no longer touches the strip,
                    // for example after the parent was moved or resized.
                    if (bRedockWindow)
                    {
                        DockWindow(true);
                        log.Debug(String.Format("Statusbar redocked"));
                    }
                }
            }
            catch
            {
            }
        }
        #endregion
        #region protected overridden method - OnPaint
        protected override void OnPaint(PaintEventArgs e)
        {
            try
            {
                base.OnPaint(e);
                
                if (DockingStyle != DockingStyle.None && DockingStyle != DockingStyle.Fill)
                {
                    //Draw a border around window
                    int nDashIndex = SystemInformation.BorderSize.Width;
                    // The rectangle is reduced by the border width so that the whole pen stroke
                    // falls inside the client area.
                    e.Graphics.DrawRectangle(m_pnBlack,
                        new Rectangle(0, 0, Bounds.Width - nDashIndex, Bounds.Height - nDashIndex));
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in OnPaint: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region protected overridden method - OnResize
        protected override void OnResize(EventArgs e)
        {
            try
            {
                base.OnResize(e);

                int nSizeX = Controls.Count;

                if (nSizeX == 0)
                    return;

                if (nSizeX >= 2)
                {
                    // The correction added to controls 1 and 3 on the previous resize is
                    // subtracted first, so they are scaled from their plain width. Without this
                    // step the correction would build up on every resize.
                    Controls[1].Width -= m_nPosAccCtrlWidthCorrection;
                }
                if (nSizeX >= 4)
                {
                    Controls[3].Width -= m_nPosAccCtrlWidthCorrection;
                }

                // In the vertical branch this sum is overwritten by each control rather than added
                // to.
                int nControlsSumWidth = 0;

                double dnRatio;
                int height;
                foreach (Control control in Controls)
                {
                    dnRatio = 1.0;
                    if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill
                        || DockingStyle == DockingStyle.Top || DockingStyle == DockingStyle.Bottom)
                    {
                        // Compute new height of control
                        height = ClientRectangle.Height - 2 * m_nBorderSizeWidth;

                        // ratio of new height and current height
                        dnRatio = height / (double)control.Height;

                        // new control height
                        control.Height = height;

                        // new control width computed from current ratio
                        control.Width = (int)(dnRatio * control.Width + 0.5);

                        nControlsSumWidth += control.Width;
                    }
                    else
                    {
                        // Set height
                        int nSideLength = Width - 2 * m_nBorderSizeWidth;
                        // When docked left or right, every control becomes a square whose side is
                        // the strip width minus both borders.
                        control.Width = nSideLength;
                        control.Height = nSideLength;
                        nControlsSumWidth = control.Height;

                    }
                }

                double nWidthFreeSpace = 0;    // the space without controls
                // With the big font the free space stays 0, so the controls are packed edge to
                // edge.
                if (!m_bSystemSetToBigFont)    // workaround for temporarily solution.
                {
                    if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill
                        || DockingStyle == DockingStyle.Top || DockingStyle == DockingStyle.Bottom)
                    {
                        // This spreads the leftover width over the nSizeX-1 gaps, after reserving
                        // the frame borders and 10 pixels. For example, a width of 480, borders of
                        // 1 and controls summing to 400 across 9 controls give (480-2-400-10)/8 =
                        // 8.5. The gap is never allowed below 5.
                        nWidthFreeSpace = (Width - 2 * m_nFrameBorderSizeWidth - nControlsSumWidth - 10) / (double)(nSizeX - 1);
                        if (nWidthFreeSpace < 5)
                            nWidthFreeSpace = 5;
                    }
                }

                // The correction is the gap truncated to whole pixels. It is removed again at the
                // start of the next resize.
                m_nPosAccCtrlWidthCorrection = (int)nWidthFreeSpace;

                Controls[0].Location = new Point(m_nFrameBorderSizeWidth, m_nBorderSizeWidth);

                double nLocationX = m_nFrameBorderSizeWidth + Controls[0].Width + nWidthFreeSpace;
                double nLocationY = m_nBorderSizeWidth + Controls[0].Height + nWidthFreeSpace;

                for (int i = 1; i < nSizeX; ++i)
                {
                    if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill
                        || DockingStyle == DockingStyle.Top || DockingStyle == DockingStyle.Bottom)
                    {
                        double nDisplacementX;
                        switch (i)
                        {
                            case 1:
                            case 3:
                                // Controls 1 and 3 start half a gap early and are widened by one
                                // gap. They therefore reach into the free space on both sides.
                                // With a gap of 8.5, the control starts 4.25 pixels sooner and
                                // grows by 8.
                                nDisplacementX = nWidthFreeSpace * 0.5;
                                break;
                            default:
                                nDisplacementX = 0;
                                break;                        
                        }
                        Controls[i].Location = new Point((int)(nLocationX - nDisplacementX), m_nBorderSizeWidth);

                        nLocationX += Controls[i].Width + nWidthFreeSpace;

                        if (i == 1 || i == 3)
                        {     
                            Controls[i].Width += m_nPosAccCtrlWidthCorrection;
                        }
                    }
                    else
                    {
                        // In the vertical layout the controls are stacked downward, separated by
                        // the same gap value, which is 0 unless it was computed above.
                        Controls[i].Location = new Point(m_nBorderSizeWidth, (int)nLocationY);
                        nLocationY += Controls[i].Height + nWidthFreeSpace;
                    }
                }
                log.DebugFormat("OnResize Statusbar: X: {0} Y: {1} W: {2} H: {3}",
                    Location.X, Location.Y, Size.Width, Size.Height);
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in OnResize: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #endregion

        #region ISurveyStatusbar implementation
        #region Caption public string property
        public string Caption
        {
            get { return Text; }
            set { Text = value; }
        }
        #endregion

        #region WindowHandle public IntPtr property
        public IntPtr WindowHandle
        {
            get { return Handle; }
        }
        #endregion

        #region public DockingStyle property - DockingStyle
        public DockingStyle DockingStyle
        {
            get
            {
                return m_eDockingStyle;
            }
            set
            {
                m_eDockingStyle = value;
                // This cast relies on DockingStyle values matching the Windows Forms DockStyle
                // values.
                Dock = (System.Windows.Forms.DockStyle)value;
                // Reapplying the parent lets a change to or from None or Fill switch between child
                // and top-level window styles.
                SetParentWindow(m_hwndParent);
            }
        }
        #endregion

        #region public void Show
        public void Show()
        {
            try
            {
                log.Debug(string.Format("Show Statusbar"));
                if (Visible == false)
                {
                    // The parent is shrunk before the strip appears, so the two do not overlap.
                    DockWindow(true);

                    base.Show();

                    // Focus is returned to the parent, so the strip does not keep it after being
                    // shown.
                    NativeMethods.SetFocus(m_hwndParent);

                    // A size or position saved by SetPosition while hidden is applied once, after
                    // showing, and then cleared.
                    if (m_InitialWindowSize != null)
                    {
                        Size = m_InitialWindowSize.Value;
                        m_InitialWindowSize = null;
                    }

                    if (m_InitiallWindowPos != null)
                    {
                        Location = m_InitiallWindowPos.Value;
                        m_InitiallWindowPos = null;
                    }
                }
                else
                {
                    Refresh();
                }

                // The timer is started whether the strip was already visible or not.
                m_timerRedockWindow.Enabled = true;
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in Show: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region public void Hide
        public void Hide()
        {
            try
            {
                log.Debug(string.Format("Hide Statusbar"));
                if (Visible == true)
                {
                    // Undocking must happen while the strip still has its current bounds, because
                    // the parent's edge is restored from them.
                    DockWindow(false);
                    base.Hide();
                }
                m_timerRedockWindow.Enabled = false;
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in Hide: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region public bool IsVisible
        public bool IsVisible()
        {
            return Visible;
        }
        #endregion

        #region public void SetParentWindow
        public void SetParentWindow(IntPtr hwndParent)
        {
            try
            {
                log.Debug(string.Format("SetParentWindow"));

                // In None or Fill mode the strip is either a standalone window or a child embedded
                // in the given window.
                if (DockingStyle == DockingStyle.None || DockingStyle == DockingStyle.Fill)
                {
                    if (hwndParent == IntPtr.Zero)
                    {
                        // No parent window set
                        // Reset standard window style
                        if (DockingStyle == DockingStyle.None)
                        {
                            // Without a parent, None mode makes the strip a normal bordered window
                            // with only a close box.
                            ControlBox = true;
                            MaximizeBox = false;
                            MinimizeBox = false;
                            FormBorderStyle = FormBorderStyle.FixedSingle;
                        }
                   }
                    else
                    {
                        // Set style to child window
                        IntPtr windowHandle = this.Handle;
                        
                        // The styles are replaced outright, not merged. FRAMECHANGED makes the new
                        // frame take effect before SetParent.
                        int nStyle = WS_OVERLAPPED | WS_CHILD | WS_CLIPCHILDREN | WS_CLIPSIBLINGS;
                        NativeMethods.SetWindowLong(windowHandle, NativeMethods.GWL_STYLE, nStyle);
                        nStyle = WS_EX_CONTROLPARENT;
                        NativeMethods.SetWindowLong(windowHandle, NativeMethods.GWL_EXSTYLE, nStyle);
                        NativeMethods.SetWindowPos(windowHandle, NativeMethods.HWND.TOP, 0, 0, 0, 0, NativeMethods.SWP.NOSIZE | NativeMethods.SWP.NOMOVE | NativeMethods.SWP.NOZORDER | NativeMethods.SWP.NOACTIVATE | NativeMethods.SWP.FRAMECHANGED);
                        
                        // set specified window as parent
                        NativeMethods.SetParent(windowHandle, hwndParent);
                    }

                    m_hwndParent = hwndParent;
                }
                else if (hwndParent != IntPtr.Zero)
                {
                    // visible statusbar is undocked from the old docking window and docked to the new one
                    bool bRedock = Visible && m_hwndParent != hwndParent;
                    if (bRedock)
                    {
                        Hide();
                    }

                    m_hwndParent = hwndParent;
                    CheckDockingWindow();

                    if (bRedock)
                    {
                        Show();
                    }
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in SetParentWindow: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion

        #region public void SetPosition
        public void SetPosition(int x, int y, int cx, int cy)
        {
            if (IsVisible())
            {
                // While visible, the new bounds apply immediately and any pending saved bounds are
                // discarded.
                Size = new Size(cx, cy);
                Location = new Point(x, y);

                m_InitialWindowSize = null;
                m_InitiallWindowPos = null;
            }
            else
            {
                // While hidden, the bounds are kept and applied by the next Show.
                m_InitialWindowSize = new Size(cx, cy);
                m_InitiallWindowPos = new Point(x, y);
            }

            log.DebugFormat("SetPosition X: {0} Y: {1} W: {2} H: {3}",
                Location.X, Location.Y, Size.Width, Size.Height);
        }
        #endregion

        #region public void GetPosition
        public void GetPosition(out int x, out int y, out int cx, out int cy)
        {
            x = Location.X;
            y = Location.Y;
            cx = Size.Width;
            cy = Size.Height;
        }
        #endregion

        #region public void Refresh
        public new void Refresh()
        {
            try
            {
                // Repainting is skipped while hidden.
                if (Visible == true)
                {
                    base.Refresh();
                }
            }
            catch (Exception ex)
            {
                log.DebugFormat("Exception in Refresh: Msg: {0} Stack: {1}", ex.Message, ex.StackTrace);
            }
        }
        #endregion
        #endregion

        #region Implementation of ISurveyStatusbarEvents interface
        #region public event - OnStatusbarClosed
        public event SurveyStatusbarEvents.OnStatusbarClosedEventHandler OnStatusbarClosed;

        #endregion
        #endregion

        #region Resource cleaning
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GNSSStatusBar));
            this.SuspendLayout();
            // 
            // GNSSStatusBar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.Gainsboro;
            resources.ApplyResources(this, "$this");
            this.ControlBox = false;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "GNSSStatusBar";
            this.MouseUp += new MouseEventHandler(OnMouseUp);
            this.MouseDown += new MouseEventHandler(OnMouseDown);
            this.Closing += new CancelEventHandler(OnStatusBarClosing);
            this.MouseMove += new MouseEventHandler(OnMouseMove);
            this.ResumeLayout(false);


        }
        #endregion

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        #endregion

        private static log4net.ILog log = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.GNSSStatusBar");
    }
}
