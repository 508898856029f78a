/*
 * Keeps the list of NMEA logging ports, tracks whether it has changed since the last load or save,
 * and persists it as XML in the settings folder. Load replaces the list from the file. It then
 * drops entries with no name, adds two default ports when nothing is left, and remaps a stored
 * COM9 entry to the virtual port. Last it calls AddSerialPorts, which updates the Bluetooth entry
 * from the registry and sorts the list by port number. The manager is also the comparer for that
 * sort. Ports are matched by exact, case-sensitive PortName in most lookups.
 */
namespace ALRINOR.Zeno.GNSS.NMEA
{
    #region Using directives.

    using System;
    using System.Collections.Generic;
    using System.Collections;
    using System.IO;

    using ALRINOR.Zeno.Utilities;
    using ALRINOR.Zeno.Ports;
    using Microsoft.Win32;
    #endregion
    #region NMEAOutputPortManager
    /// <summary>
    /// Used as its own IComparer so that Sort orders ports by the number in their names.
    /// </summary>
    internal class NMEAOutputPortManager : IComparer<INMEALoggingPort>
    {
        #region Constructors
        /// <summary>
        /// Device path that the internal COM9 port is mapped to by GetVirtualComPortMapping.
        /// </summary>
        const string c_strPortCom64 = "$device\\com64";

        public NMEAOutputPortManager()
        {
        }

        /// <summary>
        /// SettingsPath rejects null or empty, so this constructor throws ArgumentNullException for
        /// either; with the parameterless constructor the path must be set before Load or Save.
        /// </summary>
        public NMEAOutputPortManager(string strPath)
        {
            this.SettingsPath = strPath;
        }
        #endregion


        #region Nested types


        #endregion

        #region Private fields

        /// <summary>
        /// Set by Clear, AddPort, ActivatePort, DeactivatePort, the COM9 remap and the name-search
        /// loops of RemovePort and UpdatePort; cleared by Load and Save.
        /// </summary>
        private bool m_bDirty = false;
        /// <summary>
        /// Digits used by Compare to find where the port number starts in a name.
        /// </summary>
        private char[] m_arrNumericalChars = new char[] { '0', '1', '2', '3', '4', '5', '6', '7', '8', '9' };
        private List<INMEALoggingPort> m_lstLoggingPorts = new List<INMEALoggingPort>();



        private string m_strSettingsPath;

        private const string c_strObjectTag = "NMEAOutputPorts";
        private const string c_strFile = "NMEALoggingPorts.xml";
        #endregion

        #region Public members

        public int Count
        {
            get { return this.m_lstLoggingPorts.Count; }
        }

        public List<INMEALoggingPort> LoggingPorts
        {
            get { return this.m_lstLoggingPorts; }
        }
        public INMEALoggingPort this[int pos]
        {
            get
            {
                return this.m_lstLoggingPorts[pos];
            }

        }

        /// <summary>
        /// Returns null when no port has the given name; each entry is cast to NMEAOutputPort while
        /// searching.
        /// </summary>
        public INMEALoggingPort this[string strPortName]
        {
            get
            {
                NMEAOutputPort result = null;
                foreach (NMEAOutputPort port in this.m_lstLoggingPorts)
                {
                    if (port.PortName == strPortName)
                    {
                        result = port;
                        break;
                    }
                }
                return result;
            }
        }

        public string SettingsPath
        {
            get { return m_strSettingsPath; }
            set
            {
                string strPath = value;
                if (String.IsNullOrEmpty(strPath))
                {
                    throw new ArgumentNullException();
                }
                this.m_strSettingsPath = strPath;
            }
        }

        #region NMEAOutputPorts Actuator Members


        public void Clear()
        {
            this.m_bDirty = true;
            m_lstLoggingPorts.Clear();
        }

        public bool IsDirty()
        {
            return this.m_bDirty;
        }

        #endregion

        #region NMEAOutputPorts Members

        /// <summary>
        /// Joins names with ", " and then strips the trailing separator, so ports COM1 and COM9
        /// give "COM1, COM9"; an empty list gives "".
        /// </summary>
        public string GetPorts()
        {
            string result = "";
            foreach (NMEAOutputPort port in this.m_lstLoggingPorts)
            {
                result = result + port.PortName + ", ";
            }
            if (!String.IsNullOrEmpty(result))
            {
                result = result.Remove(result.LastIndexOf(","), 2);
            }
            return result;
        }


        public INMEALoggingPort QueryPort(string Name)
        {
            NMEAOutputPort port = null;
            foreach (NMEAOutputPort lPort in this.m_lstLoggingPorts)
            {
                if (lPort.PortName == Name)
                {
                    port = lPort;
                    break;
                }
            }
            return port;
        }

        /// <summary>
        /// A port whose name is already in the list is ignored and the dirty flag is left as it
        /// was.
        /// </summary>
        public void AddPort(INMEALoggingPort Port)
        {
            foreach (NMEAOutputPort lPort in this.m_lstLoggingPorts)
            {
                if (lPort.PortName == Port.PortName)
                {
                    return;
                }
            }
            m_lstLoggingPorts.Add(Port);
            this.m_bDirty = true;
        }

        public void RemovePort(string Name)
        {
            int index = -1;
            for (int i = 0; i < this.m_lstLoggingPorts.Count; i++)
            {
                // This runs on each pass, so any non-empty list is marked dirty, whether or not
                // the name is found.
                this.m_bDirty = true;
                if (this.m_lstLoggingPorts[i].PortName == Name)
                {
                    index = i;
                    break;
                }

            }

            if (index >= 0)
            {
                RemovePort(index);
            }
        }

        /// <summary>
        /// An out-of-range index does nothing, and this overload never sets the dirty flag.
        /// </summary>
        public void RemovePort(int Index)
        {
            if (Index >= 0 && this.m_lstLoggingPorts.Count > Index)
            {
                this.m_lstLoggingPorts.RemoveAt(Index);
            }
            return;
        }

        /// <summary>
        /// Only replaces an existing entry with the same name; a new name is not added.
        /// </summary>
        public void UpdatePort(INMEALoggingPort NewPort)
        {
            int index = -1;
            for (int i = 0; i < this.m_lstLoggingPorts.Count; i++)
            {
                this.m_bDirty = true;
                if (this.m_lstLoggingPorts[i].PortName == NewPort.PortName)
                {
                    index = i;
                    break;
                }

            }
            if (index >= 0)
            {
                this.m_lstLoggingPorts[index] = NewPort;
            }
        }


        public void Load()
        {
            this.m_lstLoggingPorts.Clear();

            // The file lives directly in SettingsPath; with a null path the concatenation yields a
            // relative path.
            string strXMLFile = this.m_strSettingsPath + "\\." + "\\" + c_strFile;
            if (File.Exists(strXMLFile))
            {
                using (FileStream fsIn = File.Open(strXMLFile, FileMode.Open, FileAccess.Read))
                {
                    using (XmlFormatter xf = new XmlFormatter(XmlFormatter.CreateReader(fsIn)))
                    {
                        // Check the section we will load exists.
                        Type[] types = new Type[] { typeof(List<INMEALoggingPort>), typeof(NMEAOutputPort), typeof(ComPortConnection) };
                        // The type list gives the formatter the concrete types stored under the
                        // interface list.
                        List<INMEALoggingPort> lstPorts = (List<INMEALoggingPort>)xf.Deserialize(NMEAOutputPortManager.c_strObjectTag, types);
                        // A null result keeps the list empty, which leads to the default ports
                        // below.
                        if (lstPorts != null)
                        {
                            this.m_lstLoggingPorts = lstPorts;
                        }
                    }
                }
            }
            // Reset before the fix-ups so that the COM9 remap below can mark the loaded list as
            // changed.
            this.m_bDirty = false;

            if (this.m_lstLoggingPorts.Count > 0)
            {
                // Unnamed entries are gathered first and removed afterwards, because removing
                // while indexing forward would skip the entry after each removal.
                List<INMEALoggingPort> lstInvalidPorts = new List<INMEALoggingPort>();
                for (int i = 0; i < this.m_lstLoggingPorts.Count; i++)
                {
                    if (String.IsNullOrEmpty(this.m_lstLoggingPorts[i].PortName))
                    {
                        lstInvalidPorts.Add(this.m_lstLoggingPorts[i]);
                    }
                }
                foreach (NMEAOutputPort invalidPort in lstInvalidPorts)
                {
                    this.m_lstLoggingPorts.Remove(invalidPort);
                }
            }
            if (this.m_lstLoggingPorts.Count <= 0)
            {
                // In case there is no configuration in this file we add the default ports.
                AddDefaultPorts();
            }
            else
            {
                // Only the first entry named COM9, matched ignoring case, is remapped to the
                // virtual device path and relabelled as the internal port.
                foreach (NMEAOutputPort port in this.m_lstLoggingPorts)
                {
                    string portname = port.PortName;
                    if (String.Compare(portname, "COM9", true) == 0)
                    {
                        string strFromPort;
                        string strToPort;
                        GetVirtualComPortMapping(out strFromPort, out strToPort);
                        ISerialPort connection = port.Settings;
                        connection.PortName = strFromPort;
                        port.Settings = connection;
                        port.DisplayName = Resource.PortCom9Internal;
                        this.m_bDirty = true;
                        break;
                    }
                }
            }
            // Runs on every Load, including after defaults were added.
            AddSerialPorts();
        }

        public void Save()
        {

            // FileMode.Create overwrites any existing file with the whole list, wrapped in a Root
            // element.
            string strXMLFile = this.m_strSettingsPath + "\\." + "\\" + c_strFile;
            using (FileStream fsOut = File.Open(strXMLFile, FileMode.Create, FileAccess.Write))
            {
                using (XmlFormatter xf = new XmlFormatter(XmlFormatter.CreateWriter(fsOut)))
                {
                    System.Xml.XmlWriter writer = xf.Writer;

                    // Save Configuration Ports
                    writer.WriteStartElement("Root");
                    xf.Serialize(c_strObjectTag, this.m_lstLoggingPorts);
                    writer.WriteEndElement();

                    // Push contents to file.
                    writer.Flush();
                }
            }
            this.m_bDirty = false;
        }
        #endregion
        /// <summary>
        /// Must be called AFTER Load() method has been
        /// called as it adds currently connected ports
        /// that are not in the list of ports saved in
        /// the cache.
        /// </summary>
        public void AddSerialPorts()
        {
            // Any failure in the Bluetooth update or the sort is swallowed, so the list may stay
            // unsorted.
            try
            {
                #region Bluetooth port
                AddBluetoothPort();
                #endregion
                this.m_lstLoggingPorts.Sort(this);
            }
            catch (Exception)
            {
            }
        }

        public static void GetVirtualComPortMapping(out string strFromPort, out string strToPort)
        {
            strFromPort = c_strPortCom64;
            strToPort = "COM9";
        }


        /// <summary>
        /// Adds the internal virtual port and an inactive COM1 port, then saves them at once; a
        /// failed save is swallowed and the two ports stay in memory only.
        /// </summary>
        private void AddDefaultPorts()
        {
            try
            {
                string strFromPort;
                string strToPort;
                GetVirtualComPortMapping(out strFromPort, out strToPort);
                NMEAOutputPort defaultPort = new NMEAOutputPort(new ComPortConnection(strFromPort));
                defaultPort.DisplayName = Resource.PortCom9Internal;
                this.m_lstLoggingPorts.Add(defaultPort);

                NMEAOutputPort defaultPort2 = new NMEAOutputPort(new ComPortConnection("COM1"));
                defaultPort2.Active = false;
                defaultPort2.DisplayName = Resource.PortCom1Lemo;
                this.m_lstLoggingPorts.Add(defaultPort2);

                Save();

            }
            catch
            {
                // Ignore any exception
            }
        }


        private void AddBluetoothPort()
        {
            try
            {
                // bluetooth  add loggingport
                int removeat = -1;
                // Remembers the first existing Bluetooth entry so it can be dropped when it is no
                // longer current.
                for (int i = 0; i < this.m_lstLoggingPorts.Count; i++)
                {
                    if (this.m_lstLoggingPorts[i].IsBluetoothPort)
                    {
                        removeat = i;
                        break;
                    }
                }
                // Starts true, so a missing registry key, a missing value or a value that does not
                // parse removes the old Bluetooth entry; it becomes false only when the registered
                // port is already listed.
                bool bFound = true;
                using (RegistryKey reg = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("\\Software\\Adeneo\\BthManager"))
                {
                    if (reg != null)
                    {

                        object val;
                        val = reg.GetValue("localPortCom");
                        reg.Close();
                        if (val != null)
                        {
                            int i = -1;
                            try
                            {
                                // A value that does not parse leaves i at -1, so no port is added.
                                i = int.Parse(val.ToString());
                            }
                            catch
                            {
                            }

                            if (i >= 0)
                            {
                                string portname;
                                // Ports 10 and above use the device-path form of the name; for
                                // example a value of 5 gives COM5.
                                if (i > 9)
                                {
                                    portname = @"\$device\COM" + i.ToString();
                                }
                                else
                                {
                                    portname = "COM" + i.ToString();
                                }

                                // Check that port is not already there
                                NMEAOutputPort querycomport = (NMEAOutputPort)QueryPort(portname);
                                // AddPort appends at the end, so the index found earlier still
                                // points at the old Bluetooth entry when it is removed below.
                                if (querycomport == null)
                                {
                                    querycomport = new NMEAOutputPort(new ComPortConnection(portname));

                                    querycomport.Active = false;
                                    querycomport.IsBluetoothPort = true;
                                    querycomport.DisplayName = string.Format("COM{0} ({1})", i.ToString(), Resource.Bluetooth);
                                    AddPort(querycomport);
                                    try
                                    {
                                        Save();
                                    }
                                    catch
                                    {
                                    }
                                }
                                else
                                {
                                    bFound = false;
                                }

                            }

                        }

                    }
                }
                if (bFound && removeat >= 0)
                {
                    RemovePort(removeat);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// The dirty flag is set only when the port actually changes from inactive to active;
        /// unknown names do nothing.
        /// </summary>
        public void ActivatePort(string strPortName)
        {
            try
            {
                INMEALoggingPort port = QueryPort(strPortName);
                if (port != null)
                {
                    if (port.Active == false)
                    {
                        port.Active = true;
                        m_bDirty = true;
                    }
                }
            }
            catch
            {
            }
        }

        public void DeactivatePort(string strPortName)
        {
            INMEALoggingPort port = QueryPort(strPortName);
            if (port != null)
            {
                if (port.Active)
                {
                    port.Active = false;
                    m_bDirty = true;
                }
            }
        }

        /// <summary>
        /// Compares the numbers that start at the first digit of each name, so COM3 sorts before
        /// COM12. A name with no digit, or with text after the digits, throws inside the try, and
        /// the result is then -1.
        /// </summary>
        public int Compare(INMEALoggingPort x, INMEALoggingPort y)
        {
            int retvalue = -1;
            try
            {
                int numX = Convert.ToInt16(x.PortName.Substring(x.PortName.IndexOfAny(m_arrNumericalChars)));
                int numY = Convert.ToInt16(y.PortName.Substring(y.PortName.IndexOfAny(m_arrNumericalChars)));
                if (numX == numY)
                {
                    retvalue = 0;
                }
                else if (numX > numY)
                {
                    retvalue = 1;
                }
            }
            catch { }

            return retvalue;
        }
        #endregion
    }
    #endregion

}
