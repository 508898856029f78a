/*
 * Holds a realtime correction profile as a Settings object with ID, flags, name, description and
 * realtime device, saved to and loaded from an XML file through an XML formatter. Most public
 * properties forward to that Settings object, and Type derives the profile kind from the device's
 * source connection. Activate and Deactivate run modem switching on worker threads, turning the
 * internal GSM modem on only while the GNSS device is connected and off unless another
 * internal-modem profile still uses it. Clone copies the descriptive fields into a new profile
 * with its own ID.
 */
using System;

using System.Xml.Serialization;

using ALRINOR.Zeno.Utilities;
using ALRINOR.Zeno.GNSS.Realtime;


namespace ALRINOR.Zeno.GNSS.Realtime
{
  /// <summary>
  /// Represents a network based realtime profile used for realtime communicationby mountpoint.
  /// Formerly known as Internet profile.
  /// </summary>
  [Serializable]
  [XmlType(TypeName = "RealtimeProfile", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
  class RealtimeProfile : IRealtimeProfile, ICloneable
  {
    #region Definitions

    /// <summary>
    /// Serialized unit of the profile: everything Load reads and Save writes lives here, and each
    /// new instance gets a fresh random ID.
    /// </summary>
    [Serializable]
    [XmlType(TypeName = "Settings")]
    public class Settings
    {
      [XmlElement(ElementName = "ID")]
      private Guid m_ID = Guid.NewGuid();

      public Guid ID
      {
        get
        {
          return m_ID;
        }
        set
        {
          m_ID = value;
        }
      }

      [XmlElement(ElementName = "Active")]
      private bool m_bActive;

      /// <summary>
      /// Active or inactive profile
      /// </summary>
      public bool Active
      {
        get
        {
          return m_bActive;
        }
        set
        {
          m_bActive = value;
        }
      }

      [XmlElement(ElementName = "Locked")]
      private bool m_bLocked;

      /// <summary>
      /// Locked profile
      /// </summary>
      public bool Locked
      {
        get
        {
          return m_bLocked;
        }
        set
        {
          m_bLocked = value;
        }
      }

      [XmlElement(ElementName = "Name")]
      private String m_strName;

      /// <summary>
      /// Name of the profile
      /// </summary>
      public String Name
      {
        get
        {
          return m_strName;
        }
        set
        {
          m_strName = value;
        }
      }

      [XmlElement(ElementName = "Description")]
      private String m_strDescription;

      /// <summary>
      /// Description of the profile
      /// </summary>
      public String Description
      {
        get
        {
          return m_strDescription;
        }
        set
        {
          m_strDescription = value;
        }
      }

      [XmlElement(ElementName = "Device")]
      private IRealtimeDevice m_Device;

      /// <summary>
      /// The realtime device, created for this profile
      /// </summary>
      public IRealtimeDevice Device
      {
        get
        {
          return m_Device;
        }
        set
        {
          m_Device = value;
        }
      }

    }

    [XmlIgnore]
    private const string c_strXmlRootNode = "Root";

    [XmlIgnore]
    private const string c_strXmlSettingsNode = "ProfileDefinition";

    #endregion Definitions

    #region Members

    /// <summary>
    /// Replaced as a whole by Load, so a reference taken to the old Settings object does not see
    /// loaded values.
    /// </summary>
    [XmlElement(ElementName = "Settings")]
    private Settings m_Settings = new Settings();

    #region Logger
    [XmlIgnore]
    private static log4net.ILog log
        = log4net.LogManager.GetLogger("ALRINOR.Zeno.GNSS.Realtime.RealtimeProfile");
    #endregion

    #endregion Members

    #region Constructor, Destructor
    /// <summary>
    /// Default constructor
    /// </summary>
    public RealtimeProfile()
      : base()
    {
    }
    #endregion Constructor, Destructor

    #region Methods
    /// <summary>
    /// Runs on the thread started by Activate; the modem is switched on only for an internal GSM
    /// connection and only while the measurement engine's GNSS device is connected. Failures are
    /// logged, not rethrown, since nothing waits on this thread.
    /// </summary>
    void SwitchONDeviceConnection()
    {
      try
      {
        if (Device != null)
        {
          if ((Device.DeviceConnection) is InternalGSMConnection)
          {
            if (((ISurveyDevice)GNSSMeasurementEngine.Device).IsConnected())
              ((InternalGSMConnection)Device.DeviceConnection).SwitchONModem();
          }
        }
      }
      catch (Exception ex)
      {
        log.Error("SwitchDeviceConnection: Target: " + ex.StackTrace +
              " Message: " + ex.Message);
      }
    }

    void SwitchOFFDeviceConnection()
    {
      try
      {
        if (Device != null)
        {
          // The realtime device is disconnected for every connection type; only the modem step
          // below is limited to the internal GSM connection.
          Device.Disconnect();
          
          if ((Device.DeviceConnection) is InternalGSMConnection)
          {
            // When this profile is itself the current one, the ID comparison lets the modem be
            // switched off.
            IRealtimeProfile rtCurrentProfile = GNSSMeasurementEngine.ProfileManager.CurrentProfile;

            // The modem stays on when the current profile is another profile that also uses the
            // internal modem and the GNSS device is connected, so switching profiles does not cut the link.
            if (rtCurrentProfile == null || rtCurrentProfile.ID == ID ||
                !((rtCurrentProfile.Device.DeviceConnection) is InternalGSMConnection) ||
                !((ISurveyDevice)GNSSMeasurementEngine.Device).IsConnected())
              ((InternalGSMConnection)Device.DeviceConnection).SwitchOFFModem();
          }
        }
      }
      catch (Exception ex)
      {
        log.Error("SwitchOFFDeviceConnection: Target: " + ex.StackTrace +
              " Message: " + ex.Message);
      }
    }
    #endregion Methods

    #region Implementation
    #region IRealtimeProfile Members

    /// <summary>
    /// Read-only here; the value comes from Settings, so it changes only when Load replaces
    /// Settings.
    /// </summary>
    public Guid ID
    {
      get
      {
        return m_Settings.ID;
      }
    }

    public bool Active
    {
      get
      {
        return m_Settings.Active;
      }
      set
      {
        m_Settings.Active = value;
      }
    }

    public bool Locked
    {
      get
      {
        return m_Settings.Locked;
      }
      set
      {
        m_Settings.Locked = value;
      }
    }

    public string Name
    {
      get
      {
        return m_Settings.Name;
      }
      set
      {
        m_Settings.Name = value;
      }
    }

    /// <summary>
    /// Not part of Settings, so the file name is never written into the XML and must be set before
    /// Load or Save.
    /// </summary>
    [XmlIgnore]
    private string m_strFile;
    /// <summary>
    /// Filename for loading and saving the profile data. 
    /// </summary>
    public string FileName
    {
      get
      {
        return m_strFile;
      }
      set
      {
        m_strFile = value;
      }
    }

    public string Description
    {
      get
      {
        return m_Settings.Description;
      }
      set
      {
        m_Settings.Description = value;
      }
    }

    public RealtimeProfileType Type
    {
      get
      {
        // Maps the source connection type to a profile type, e.g. INTERNET gives NETWORK and
        // INTERNALGPS gives SBAS; no device, no source connection or any other connection type
        // gives UNKNOWN.
        RealtimeProfileType eType = RealtimeProfileType.UNKNOWN;
        IRealtimeDevice RtDevice = m_Settings.Device;
        if (RtDevice != null)
        {
          IRealtimeSourceConnection SC = RtDevice.SourceConnection;
          if (SC != null)
          {
            switch (SC.Type)
            {
              case RealtimeSourceConnectionType.INTERNET:
                eType = RealtimeProfileType.NETWORK;
                break;
              case RealtimeSourceConnectionType.EXTERNAL:
                eType = RealtimeProfileType.SINGLEBASE;
                break;
              case RealtimeSourceConnectionType.INTERNALGPS:
                eType = RealtimeProfileType.SBAS;
                break;
              case RealtimeSourceConnectionType.DIALUP:
                eType = RealtimeProfileType.DIALUP;
                break;
            }
          }
        }
        return eType;
      }
    }

    public IRealtimeDevice Device
    {
      get
      {
        return m_Settings.Device;
      }
      set
      {
        m_Settings.Device = value;
      }
    }

    public void Load()
    {
      // FileMode.Open requires the file to exist, and exceptions from opening or reading are not
      // caught here.
      using (System.IO.FileStream FStream = System.IO.File.Open(m_strFile, System.IO.FileMode.Open, System.IO.FileAccess.Read))
      {
        using (ALRINOR.Zeno.Utilities.XmlFormatter xmlFormatter = new ALRINOR.Zeno.Utilities.XmlFormatter(ALRINOR.Zeno.Utilities.XmlFormatter.CreateReader(FStream)))
        {
          // Settings and the concrete device, connection and settings classes are handed to
          // Deserialize together with the node name.
          Type[] types = { typeof(Settings), typeof(BeaconRadio), typeof(CGRRadio), typeof(Radio), typeof(SBASDevice),
                           typeof(MobilePhone), typeof(ALRINOR.Zeno.Devices.ATCommands), typeof(ALRINOR.Zeno.Ports.ComPortConnection),
                           typeof(BluetoothConnection), typeof(InternalGSMConnection), typeof(SBASConnection), typeof(RadioConnection),
                           typeof(DialUpConnection), typeof(InternetConnectionAPN), typeof(InternetConnectionDialUp),
                           typeof(InternetConnectionActive), typeof(ALRINOR.Zeno.Connections.Ras.RasPDPContext), 
                           typeof(DialUpStation), typeof(RealtimeDataServer), typeof(RealtimeCorrectionSettings)};
          Settings settings = (Settings)xmlFormatter.Deserialize(c_strXmlSettingsNode, types);
          // A null result keeps the current settings rather than clearing them.
          if (settings != null)
          {
            m_Settings = settings;
          }
        }
      }
    }

    public void Save()
    {
      // FileMode.Create truncates an existing file, so the written XML replaces the old content
      // entirely.
      using (System.IO.FileStream FStream = System.IO.File.Open(m_strFile, System.IO.FileMode.Create, System.IO.FileAccess.Write))
      {
        using (ALRINOR.Zeno.Utilities.XmlFormatter xmlFormatter = new ALRINOR.Zeno.Utilities.XmlFormatter(ALRINOR.Zeno.Utilities.XmlFormatter.CreateWriter(FStream)))
        {
          System.Xml.XmlWriter writer = xmlFormatter.Writer;

          // Settings are written under a ProfileDefinition element wrapped in a Root element; Load
          // reads that same ProfileDefinition node name.
          writer.WriteStartElement(c_strXmlRootNode);

          xmlFormatter.Serialize(c_strXmlSettingsNode, m_Settings);

          writer.WriteEndElement();

          writer.Flush();
        }
      }
    }

    public void Activate()
    {
      // The caller does not wait, so the modem may still be switching on when Activate returns.
      new System.Threading.Thread(SwitchONDeviceConnection).Start();
    }

    public void Deactivate()
    {
      System.Threading.Thread thSwitchOff = new System.Threading.Thread(SwitchOFFDeviceConnection);
      thSwitchOff.Start();
      // Waits at most 5000 ms; if switching off takes longer, Deactivate returns while the thread
      // keeps running.
      thSwitchOff.Join(5000);
    }

    #endregion IRealtimeProfile Members

    #region ICloneable Members
    public object Clone()
    {
      // The new profile gets its own random ID from its Settings, and Active is not copied, so it
      // stays false.
      IRealtimeProfile NewObject = new RealtimeProfile();

      // A failure in any setter stops the copying, and the partly filled profile is still
      // returned.
      try
      {
        NewObject.Description = Description;
        // The device is assigned by reference, so both profiles share one realtime device object.
        NewObject.Device = Device;
        // The clone gets no file name and must be given one before Load or Save.
        NewObject.FileName = "";
        NewObject.Locked = Locked;
        NewObject.Name = Name;
      }
      catch { }

      return NewObject;
    }

    #endregion ICloneable Members

    #endregion Implementation
  }
}
