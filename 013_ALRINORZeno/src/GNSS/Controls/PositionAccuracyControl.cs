/*
 * Shows a GNSS position accuracy value as centred text on a small panel. The value is either the
 * live accuracy of the positioning solution or the estimated post-processing accuracy from raw
 * data logging, chosen once in the constructor. Setting Device detaches handlers from the old
 * device, subscribes to connect, disconnect and accuracy-change events of the new one and then
 * pulls the current value. Each event handler moves to the UI thread when needed and calls
 * UpdatePositionAccuracy, which stores the value in one of two fields and invalidates the panel.
 * The paint handler formats that value and grows or shrinks a kept font so the text fits the
 * panel.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using ALRINOR.Zeno.GNSS.Devices;

namespace ALRINOR.Zeno.GNSS.Controls
{
  /// <summary>
  /// Control for showing the estimated position accuracy of the GNSS solution.
  /// </summary>
  internal class PositionAccuracyControl : System.Windows.Forms.UserControl, ALRINOR.Zeno.ISurveyStatusbarControl
  {
    #region Definitions

    /// <summary>
    /// Selects which accuracy the control displays; it is fixed at construction and also decides
    /// which incoming updates UpdatePositionAccuracy accepts.
    /// </summary>
    public enum Type
    {
      CurrentPositionAccuracy,
      EstimatedPostProcessingAccuracy
    };

    /// <summary>
    /// General delegate declaration for the update position accuracy processing.
    /// </summary>
    /// <param name="PosAccuracyType">The type of position accuracy to update.</param>
    /// <param name="dPosAccuracy">The position accuracy.</param>
    private delegate void UpdatePositionAccuracyEventHandler(PositionAccuracyControl.Type PosAccuracyType, double dPosAccuracy);

    #endregion Definitions

    #region Members

    private System.ComponentModel.IContainer components = null;

    private System.Windows.Forms.Panel pnlQuality;

    /// <summary>
    /// Created in the Device setter only when the device is a positioning system; every Invoke call
    /// uses it to run UpdatePositionAccuracy on the control's thread.
    /// </summary>
    private UpdatePositionAccuracyEventHandler m_evhUpdatePositionAccuracy = null;

    /// <summary>
    /// The font used to write the quality text.
    /// </summary>
    private System.Drawing.Font m_fntText;

    /// <summary>
    /// The default font used to write the quality text.
    /// </summary>
    private System.Drawing.Font m_fntDefault;

    private PositionAccuracyControl.Type m_ePosAccuracyType;

    /// <summary>
    /// Value shown by a CurrentPositionAccuracy control, in meters; NaN means no text is drawn.
    /// </summary>
    private double m_dPositionAccuracy = Double.NaN;

    /// <summary>
    /// Value shown by an EstimatedPostProcessingAccuracy control, in meters; NaN likewise leaves
    /// the panel blank.
    /// </summary>
    private double m_dEstimatedPositionAccuracy = Double.NaN;

    private GNSSSettings.GeneralSettings m_GeneralSettings;

    /// <summary>
    /// Handler delegates are created once and kept, so the same instances can be removed again in
    /// DetachDeviceEvents and the finalizer.
    /// </summary>
    private ALRINOR.Zeno.GNSS.Devices.GNSSDeviceEvents.OnConnectedEventHandler m_evhOnDeviceConnected = null;

    private ALRINOR.Zeno.GNSS.Devices.GNSSDeviceEvents.OnDisconnectedEventHandler m_evhOnDeviceDisconnected = null;

    private GNSSSettings.GeneralSettings.OnActivateRawDataLoggingEventHandler m_evhOnActivateRawDataLogging;

    private GNSSSettings.GeneralSettings.OnDeactivateRawDataLoggingEventHandler m_evhOnDeactivateRawDataLogging;

    private ALRINOR.Zeno.GNSS.Devices.GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler m_evhPositionAccuracyChanged = null;

    private GNSSRawDataLoggingEvents.OnEstimatedPositionAccuracyChangedEventHandler m_evhEstimatedPositionAccuracyChanged = null;

    /// <summary>
    /// The device fields are all derived from the one object assigned to Device through as-casts,
    /// so any of them may be null when that object lacks the interface.
    /// </summary>
    private ALRINOR.Zeno.GNSS.Devices.IGNSSDevice m_gnssDevice;

    private ALRINOR.Zeno.GNSS.Devices.IGNSSDeviceEvents m_gnssDevEvents = null;

    private ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem m_gnssPosSystem = null;

    private ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystemEvents m_gnssPosSystemEvents = null;

    /// <summary>
    /// The pointer to the current data logger. 
    /// </summary>
    private IGNSSRawDataLogging m_DataLogger;

    #endregion Members

    #region Dispose, InitializeComponent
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
            this.pnlQuality = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // pnlQuality
            // 
            this.pnlQuality.BackColor = System.Drawing.Color.Gainsboro;
            this.pnlQuality.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlQuality.Location = new System.Drawing.Point(0, 0);
            this.pnlQuality.Name = "pnlQuality";
            this.pnlQuality.Size = new System.Drawing.Size(46, 46);
            this.pnlQuality.Paint += new System.Windows.Forms.PaintEventHandler(this.pnlQuality_Paint);
            // 
            // PositionAccuracyControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.BackColor = System.Drawing.Color.Gainsboro;
            this.Controls.Add(this.pnlQuality);
            this.Name = "PositionAccuracyControl";
            this.Size = new System.Drawing.Size(46, 46);
            this.ResumeLayout(false);

    }
    #endregion Dispose, InitializeComponent

    #region Constructor, Destructor

    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="Type">The type of position accuracy to show.</param>
    public PositionAccuracyControl(PositionAccuracyControl.Type Type)
      : base()
    {
      try
      {
        InitializeComponent();

        m_ePosAccuracyType = Type;

        // m_fntText is the font the paint handler resizes and keeps between paints, while
        // m_fntDefault stays at 15 points as the first font the text is measured with.
        m_fntText = new System.Drawing.Font(this.Font.Name, 15, System.Drawing.FontStyle.Bold);

        m_fntDefault = new System.Drawing.Font(this.Font.Name, 15, System.Drawing.FontStyle.Bold);

        // The data logger and general settings must be set before Device, because the Device
        // setter uses them for estimated-accuracy controls.
        m_DataLogger = GNSSMeasurementEngine.DataLogger;

        m_GeneralSettings = GNSSMeasurementEngine.Settings.General;

        // Assigning through the property attaches the device events and fills in the initial
        // value; any exception in this block is swallowed, leaving a partly set up control.
        this.Device = GNSSMeasurementEngine.Device;
      }
      catch (Exception)
      {
      }
    }
    /// <summary>
    /// Builds no panel and no fonts, since InitializeComponent is not called here.
    /// </summary>
    private PositionAccuracyControl()
      : base()
    {
    }

    /// <summary>
    /// Destructor
    /// </summary>
    ~PositionAccuracyControl()
    {
      // Removes the device handlers first, then the subscriptions on the settings and data logger
      // that only estimated-accuracy controls make.
      DetachDeviceEvents();

      if (m_ePosAccuracyType == PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy)
      {
        if (m_evhOnActivateRawDataLogging != null)
        {
          m_GeneralSettings.OnActivateRawDataLogging -= m_evhOnActivateRawDataLogging;
        }
        if (m_evhOnDeactivateRawDataLogging != null)
        {
          m_GeneralSettings.OnDeactivateRawDataLogging -= m_evhOnDeactivateRawDataLogging;
        }
        if (m_evhEstimatedPositionAccuracyChanged != null)
        {
          IGNSSRawDataLoggingEvents RawDataEvents = (IGNSSRawDataLoggingEvents)m_DataLogger;
          RawDataEvents.OnEstimatedPositionAccuracyChanged -= m_evhEstimatedPositionAccuracyChanged;
        }
      }
    }
    #endregion Constructor, Destructor

    #region Methods

    /// <summary>
    /// Increases the font to fit into the specified rectangle.
    /// </summary> 
    /// <param name="graph">The graphic area.</param>
    /// <param name="strText">The text to use for the calculation.</param>
    /// <param name="rcText">The rectangle into which the text should fit.</param>
    /// <param name="fntText">The font to adjust.</param>
    /// <param name="sfText">Receives the measured size of the text.</param>
    private void IncreaseFont(Graphics graph, string strText, Rectangle rcText, ref Font fntText, ref SizeF sfText)
    {
      // Grows the font one point at a time, e.g. 15 to 16 to 17, while the text still fits
      // strictly inside the rectangle, stopping once it no longer fits or the size reaches 20.
      SizeF szeText;

      float nFontSize = fntText.Size;
      string strFontName = fntText.Name;
      FontStyle eFontStyle = fntText.Style;

      Font fnt = fntText;
      Font fntBackup = null;
      do
      {
        fnt = new Font(strFontName, ++nFontSize, eFontStyle);
        szeText = graph.MeasureString(strText, fnt);
        if (szeText.Width < rcText.Width && szeText.Height < rcText.Height)
        {
          // Only the largest fitting font is kept; each smaller fitting font found before it is
          // disposed.
          if (fntBackup != null)
          {
            fntBackup.Dispose();
          }
          fntBackup = fnt;
        }
        else
        {
          break;
        }
      }
      while (nFontSize < 20);

      // The last font built either fit, in which case it is the kept backup, or failed the test
      // and is disposed here.
      if (!Object.Equals(fnt, fntBackup))
      {
        fnt.Dispose();
      }
      // When not even one point larger fits, fntText is left unchanged.
      if (fntBackup != null)
      {
        fntText = fntBackup;
        sfText = szeText;
      }
    }

    /// <summary>
    /// Decreases the font to fit into the specified rectangle.
    /// </summary> 
    /// <param name="graph">The graphic area.</param>
    /// <param name="strText">The text to use for the calculation.</param>
    /// <param name="rcText">The rectangle into which the text should fit.</param>
    /// <param name="fntText">The font to adjust.</param>
    /// <param name="sfText">Receives the measured size of the text.</param>
    private void DecreaseFont(Graphics graph, string strText, Rectangle rcText, ref Font fntText, ref SizeF sfText)
    {
      // Shrinks one point at a time from the current size and takes the first size at which the
      // text fits, e.g. from 15 points it tries 14 and 13 and stops at 12 if that is the first
      // fit.
      SizeF szeText;

      // Run through all fonts down from the current font size to the first font size
      Font fnt = fntText;
      float nFontSize = fntText.Size;
      string strFontName = fntText.Name;
      FontStyle eFontStyle = fntText.Style;
      do
      {
        // Each rejected trial font is disposed before the next is built, while the caller's
        // original font is not disposed here.
        if (!Object.Equals(fnt, fntText))
        {
          fnt.Dispose();
        }
        fnt = new Font(strFontName, --nFontSize, eFontStyle);
        szeText = graph.MeasureString(strText, fnt);
        // The test allows equality here but not in IncreaseFont, so text exactly as wide as the
        // rectangle counts as fitting only when shrinking.
        if (szeText.Width <= rcText.Width && szeText.Height <= rcText.Height)
        {
          fntText = fnt;
          sfText = szeText;
          break;
        }

      }
      while (nFontSize > 1);
    }

    /// <summary>
    /// Adjusts the font to fit into the specified rectangle.
    /// </summary> 
    /// <param name="graph">The graphic area.</param>
    /// <param name="strText">The text to use for the calculation.</param>
    /// <param name="rcText">The rectangle into which the text should fit.</param>
    /// <param name="sfText">Receives the measured size of the text.</param>
    private void AdjustFont(Graphics graph, string strText, Rectangle rcText, ref SizeF sfText)
    {
      // Check if we can write the text into the rectangle by our font characteristics
      sfText = graph.MeasureString(strText, m_fntText);
      // Text strictly smaller in both directions grows the font and text larger in either shrinks
      // it; text touching an edge without exceeding it keeps the current font. Because m_fntText
      // is kept between paints, each adjustment starts from the size chosen last time.
      if (sfText.Width < rcText.Width && sfText.Height < rcText.Height)
      {
        // We increase the font            
        IncreaseFont(graph, strText, rcText, ref m_fntText, ref sfText);
      }
      else if ((sfText.Width > rcText.Width) ||
               (sfText.Height > rcText.Height))
      {
        // We decrease the font
        DecreaseFont(graph, strText, rcText, ref m_fntText, ref sfText);
      }
    }

    /// <summary>
    /// General update function for the position accuracy.
    /// </summary>
    /// <param name="AccuracyType">The type of position accuracy.</param>
    /// <param name="dPosAccuracy">The position accuracy [meters].</param>
    private void UpdatePositionAccuracy(PositionAccuracyControl.Type AccuracyType, double dPosAccuracy)
    {
      // Both accuracy kinds pass through here: AccuracyType says which event produced the value,
      // while m_ePosAccuracyType says which field this control shows.
      try
      {
        // A missing or disconnected device forces NaN, so the panel is drawn blank whatever value
        // was reported.
        if ((m_gnssDevice == null) || (!m_gnssDevice.IsConnected()))
        {
          dPosAccuracy = Double.NaN;
        }

        switch (AccuracyType)
        {
          case PositionAccuracyControl.Type.CurrentPositionAccuracy:
            {
              if (m_ePosAccuracyType == PositionAccuracyControl.Type.CurrentPositionAccuracy)
              {
                m_dPositionAccuracy = dPosAccuracy;
              }
              else
              {
                // An estimated-accuracy control also refreshes on live accuracy changes, reading
                // the logger's current estimate instead of the passed value unless that value is
                // NaN or raw data logging is off.
                if (Double.IsNaN(dPosAccuracy) || (!m_GeneralSettings.LogRawData))
                {
                  m_dEstimatedPositionAccuracy = Double.NaN;
                }
                else
                {
                  m_dEstimatedPositionAccuracy = m_DataLogger.EstimatedPositionAccuracy;
                }
              }
            }
            break;
          case PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy:
            {
              // Estimated updates are ignored by current-accuracy controls and when no positioning
              // system is set, returning before the repaint.
              if ((m_gnssPosSystem != null) && (m_ePosAccuracyType == PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy))
              {
                // Without raw data logging or without any solution, the estimate is cleared to NaN
                // even if the logger reported a value.
                if ((!m_GeneralSettings.LogRawData) || (m_gnssPosSystem.PositionType == GNSSSolutionType.noSolution))
                {
                  m_dEstimatedPositionAccuracy = Double.NaN;
                }
                else
                {
                  m_dEstimatedPositionAccuracy = dPosAccuracy;
                }
                break;
              }
              else
              {
                return;
              }
            }
          default:
            return;
        }

        // Queues a repaint of the panel, where the stored value is drawn.
        pnlQuality.Invalidate();
      }
      catch { }
    }

    /// <summary>
    /// Called if the GNSSDevice has been connected.
    /// </summary>
    private void OnDeviceConnected()
    {
      try
      {
        double dPosAccuracy = Double.NaN;

        // Reads the same values UpdateControl would, since the connect event carries no accuracy.
        if (m_ePosAccuracyType == PositionAccuracyControl.Type.CurrentPositionAccuracy)
        {
          dPosAccuracy = m_gnssPosSystem.StdDevPosition;
        }
        else
        {
          dPosAccuracy = (m_GeneralSettings.LogRawData && m_gnssPosSystem.PositionType != GNSSSolutionType.noSolution ? m_DataLogger.EstimatedPositionAccuracy : Double.NaN);
        }

        // Device events may arrive off the control's thread, so the update is marshalled with
        // Invoke, which blocks until the control's thread has run it.
        if (!this.InvokeRequired)
        {
          UpdatePositionAccuracy(m_ePosAccuracyType, dPosAccuracy);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { m_ePosAccuracyType, dPosAccuracy });
        }
      }
      catch { }
    }

    /// <summary>
    /// Called if the GNSSDevice has been disconnected.
    /// </summary>
    private void OnDeviceDisconnected()
    {
      try
      {
        if (!this.InvokeRequired)
        {
          // Disconnection clears the shown value for either accuracy type.
          UpdatePositionAccuracy(m_ePosAccuracyType, Double.NaN);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { m_ePosAccuracyType, Double.NaN });
        }
      }
      catch { }
    }

    /// <summary>
    /// Called if the position accuracy of the positioning system has changed.
    /// </summary>
    private void OnPositionAccuracyChanged(double dPosAccuracy)
    {
      try
      {
        if (!this.InvokeRequired)
        {
          // Tagged as a live accuracy update; a control of the estimated type uses it only as a
          // trigger to re-read the logger.
          UpdatePositionAccuracy(PositionAccuracyControl.Type.CurrentPositionAccuracy, dPosAccuracy);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { PositionAccuracyControl.Type.CurrentPositionAccuracy, dPosAccuracy });
        }
      }
      catch { }
    }

    /// <summary>
    /// Called if the estimated position accuracy position has changed.
    /// </summary>
    private void OnEstimatedPositionAccuracyChanged(double dPosAccuracy)
    {
      try
      {
        if (!this.InvokeRequired)
        {
          // Passed on as an estimated update, which current-accuracy controls drop in
          // UpdatePositionAccuracy.
          UpdatePositionAccuracy(PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, dPosAccuracy);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, dPosAccuracy });
        }
      }
      catch { }
    }

    /// <summary>
    /// Called if the raw data logging has been activated.
    /// </summary>
    private void OnActivateRawDataLogging()
    {
      try
      {
        if (!this.InvokeRequired)
        {
          // Pulls the logger's current estimate as soon as logging is switched on, rather than
          // waiting for its next change event.
          UpdatePositionAccuracy(PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, m_DataLogger.EstimatedPositionAccuracy);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, m_DataLogger.EstimatedPositionAccuracy });
        }
      }
      catch { }
    }

    /// <summary>
    /// Called if the raw data logging has been deactivated.
    /// </summary>
    private void OnDeactivateRawDataLogging()
    {
      try
      {
        if (!this.InvokeRequired)
        {
          // Passes NaN so the estimate disappears when logging stops.
          UpdatePositionAccuracy(PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, Double.NaN);
        }
        else
        {
          this.Invoke(m_evhUpdatePositionAccuracy, new Object[] { PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy, Double.NaN });
        }
      }
      catch { }
    }
    #endregion Methods

    #region Eventhandling

    /// <summary>
    /// Paints the position accuracy quality.
    /// </summary>
    private void pnlQuality_Paint(object sender, PaintEventArgs e)
    {
      try
      {
        // NaN leaves only the gray background, since the paint returns before drawing any text.
        double dAccuracy = m_ePosAccuracyType == PositionAccuracyControl.Type.CurrentPositionAccuracy ? m_dPositionAccuracy : m_dEstimatedPositionAccuracy;
        if (Double.IsNaN(dAccuracy))
        {
          return;
        }

        string strAccuracy;
        // Values up to 0.1 m are shown in whole centimetres, e.g. 0.034 gives 3 cm and 0.1 gives
        // 10 cm; larger ones in metres with one decimal, e.g. 2.36 gives 2.4 m.
        if (dAccuracy <= 0.1)
        {
          strAccuracy = String.Format("{0,0:0} cm", (100.0 * dAccuracy));
        }
        else
        {
          strAccuracy = String.Format("{0,0:0.0} m", dAccuracy);
        }

        bool bAdjustFont = false;
        SizeF szeAccuracy = new SizeF();
        Font fontToUse = m_fntDefault;
        // Values of 10 m or more always go through AdjustFont; smaller ones do only when the text
        // overflows the panel at the 15-point default font.
        if (dAccuracy >= 10)
        {
          bAdjustFont = true;
        }
        else
        {
          szeAccuracy = e.Graphics.MeasureString(strAccuracy, m_fntDefault);
          if (szeAccuracy.Width > this.pnlQuality.Bounds.Width ||
              szeAccuracy.Height > this.pnlQuality.Bounds.Height)
          {
            bAdjustFont = true;
          }
        }
        if (bAdjustFont)
        {
          this.AdjustFont(e.Graphics, strAccuracy, this.pnlQuality.Bounds, ref szeAccuracy);
          fontToUse = m_fntText;
        }

        // Centres the text in the panel from the measured text size.
        float x = (this.pnlQuality.Bounds.Width - szeAccuracy.Width) / 2.0f;
        float y = (this.pnlQuality.Bounds.Height - szeAccuracy.Height) / 2.0f;
        e.Graphics.DrawString(strAccuracy, fontToUse, new SolidBrush(Color.Black), x, y);
      }
      catch { }
    }
    #endregion Eventhandling

    #region Virtual

    /// <summary>
    /// Pulls the current value from the positioning system or data logger instead of waiting for an
    /// event; with no positioning system it passes NaN, which clears the display.
    /// </summary>
    private void UpdateControl()
    {
      double dPosAccuracy = Double.NaN;
      if (m_gnssPosSystem != null)
      {
        if (m_ePosAccuracyType == PositionAccuracyControl.Type.CurrentPositionAccuracy)
        {
          dPosAccuracy = m_gnssPosSystem.StdDevPosition;
        }
        else
        {
          dPosAccuracy = (m_GeneralSettings.LogRawData && m_gnssPosSystem.PositionType != GNSSSolutionType.noSolution ? m_DataLogger.EstimatedPositionAccuracy : Double.NaN);
        }
      }
      UpdatePositionAccuracy(m_ePosAccuracyType, dPosAccuracy);
    }

    /// <summary>
    /// Attaches events to device.
    /// </summary>
    private void AttachDeviceEvents()
    {
      // Device connect / disconnect events

      m_gnssDevEvents = m_gnssDevice as ALRINOR.Zeno.GNSS.Devices.IGNSSDeviceEvents;

      // The as-cast yields null for a device without connect events, and then no connect or
      // disconnect handlers are added.
      if (m_gnssDevEvents != null)
      {
        if (m_evhOnDeviceConnected == null)
        {
          m_evhOnDeviceConnected = new ALRINOR.Zeno.GNSS.Devices.GNSSDeviceEvents.OnConnectedEventHandler(this.OnDeviceConnected);
        }
        if (m_evhOnDeviceDisconnected == null)
        {
          m_evhOnDeviceDisconnected = new ALRINOR.Zeno.GNSS.Devices.GNSSDeviceEvents.OnDisconnectedEventHandler(this.OnDeviceDisconnected);
        }

        // Adds the handlers on every call; the Device setter detaches before attaching, which
        // keeps one subscription per device.
        m_gnssDevEvents.OnConnected += m_evhOnDeviceConnected;
        m_gnssDevEvents.OnDisconnected += m_evhOnDeviceDisconnected;
      }


      // Positioning events

      m_gnssPosSystemEvents = m_gnssDevice as ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystemEvents;

      if (m_gnssPosSystemEvents != null)
      {
        if (m_evhPositionAccuracyChanged == null)
        {
          m_evhPositionAccuracyChanged = new ALRINOR.Zeno.GNSS.Devices.GNSSPositioningSystemEvents.OnPositionAccuracyChangedEventHandler(this.OnPositionAccuracyChanged);
        }
        m_gnssPosSystemEvents.OnPositionAccuracyChanged += m_evhPositionAccuracyChanged;
      }

    }

    /// <summary>
    /// Detaches events from device.
    /// </summary>
    private void DetachDeviceEvents()
    {
      // Device connect / disconnect events

      if (m_gnssDevEvents != null)
      {
        // Uses the event interfaces stored by the last AttachDeviceEvents, which belong to the
        // device being replaced.
        m_gnssDevEvents.OnConnected -= m_evhOnDeviceConnected;
        m_gnssDevEvents.OnDisconnected -= m_evhOnDeviceDisconnected;
      }



      // Positioning events

      if (m_gnssPosSystemEvents != null)
      {
        m_gnssPosSystemEvents.OnPositionAccuracyChanged -= m_evhPositionAccuracyChanged;
      }
    }

    #endregion Virtual

    #region Properties


    /// <summary>
    /// Get/Set the instance of a specific surveyor device.
    /// </summary>
    public ALRINOR.Zeno.ISurveyDevice Device
    {
      get
      {
        return m_gnssDevice;
      }
      set
      {
        // Detaching first removes the handlers from the old device before AttachDeviceEvents
        // overwrites its stored interfaces.
        DetachDeviceEvents();

        m_gnssDevice = value as ALRINOR.Zeno.GNSS.Devices.IGNSSDevice;

        m_gnssPosSystem = m_gnssDevice as ALRINOR.Zeno.GNSS.Devices.IGNSSPositioningSystem;

        if (m_gnssPosSystem != null)
        {
          if (m_evhUpdatePositionAccuracy == null)
          {
            m_evhUpdatePositionAccuracy = new UpdatePositionAccuracyEventHandler(this.UpdatePositionAccuracy);
          }
          // The raw-data subscriptions are on the settings and the logger, not on the device, so
          // the null checks make them once per control and they stay in place across device
          // changes.
          if (m_ePosAccuracyType == PositionAccuracyControl.Type.EstimatedPostProcessingAccuracy)
          {
            if (m_evhOnActivateRawDataLogging == null)
            {
              m_evhOnActivateRawDataLogging = new GNSSSettings.GeneralSettings.OnActivateRawDataLoggingEventHandler(this.OnActivateRawDataLogging);
              m_GeneralSettings.OnActivateRawDataLogging += m_evhOnActivateRawDataLogging;
            }
            if (m_evhOnDeactivateRawDataLogging == null)
            {
              m_evhOnDeactivateRawDataLogging = new GNSSSettings.GeneralSettings.OnDeactivateRawDataLoggingEventHandler(this.OnDeactivateRawDataLogging);
              m_GeneralSettings.OnDeactivateRawDataLogging += m_evhOnDeactivateRawDataLogging;
            }
            if (m_evhEstimatedPositionAccuracyChanged == null)
            {
              m_evhEstimatedPositionAccuracyChanged = new GNSSRawDataLoggingEvents.OnEstimatedPositionAccuracyChangedEventHandler(this.OnEstimatedPositionAccuracyChanged);
              IGNSSRawDataLoggingEvents RawDataEvents = (IGNSSRawDataLoggingEvents)m_DataLogger;
              RawDataEvents.OnEstimatedPositionAccuracyChanged += m_evhEstimatedPositionAccuracyChanged;
            }
          }
        }

        // Events are attached and the display refreshed for any assigned value, including null,
        // for which UpdateControl yields NaN.
        AttachDeviceEvents();

        UpdateControl();
      }
    }
    #endregion Properties
  }
}
