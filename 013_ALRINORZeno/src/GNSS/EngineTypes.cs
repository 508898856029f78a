using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using ALRINOR.Zeno.Utilities;

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>A list box entry for an enum value: the value as int and the text shown.</summary>
    internal class EnumListItem
    {
        public EnumListItem()
        {
            BaseValue = -1;
            Text = "";
        }

        public EnumListItem(int nBaseValue, string strText)
        {
            BaseValue = nBaseValue;
            Text = strText;
        }

        public int BaseValue { get; set; }
        public string Text { get; set; }

        public override string ToString() { return Text; }

        public override bool Equals(object obj)
        {
            EnumListItem other = obj as EnumListItem;
            return other != null && other.BaseValue == BaseValue;
        }

        public override int GetHashCode() { return BaseValue; }
    }
}

namespace ALRINOR.Zeno.GNSS
{
    /// <summary>IDs of the settings that ISurveyEngineSettings.Set/Get take (15000 = cut-off angle, as the settings dialog passes it).</summary>
    internal enum SettingType
    {
        Kind = 14995,
        DeviceGUID = 14996,
        LogRawData = 14997,
        PermitRawDataLogging = 14998,
        GeoidModel = 14999,
        CutOffAngle = 15000,
        AutoConnect = 15001,
        GeoidModelUsedByArcPad = 15002,
        PermitChanging = 15003
    }

    /// <summary>Window calls the wizard pages use to re-parent an existing window into a page.</summary>
    internal static class NativeMethods
    {
        public static IntPtr SetParent(IntPtr hwndChild, IntPtr hwndNewParent)
        {
            Control child = Control.FromHandle(hwndChild);
            Control parent = Control.FromHandle(hwndNewParent);
            if (child == null) return IntPtr.Zero;
            IntPtr hwndOld = child.Parent != null ? child.Parent.Handle : IntPtr.Zero;
            if (child is Form) ((Form)child).TopLevel = parent == null;
            child.Parent = parent;
            return hwndOld;
        }

        public static bool MoveWindow(IntPtr hwnd, int x, int y, int nWidth, int nHeight, int bRepaint)
        {
            Control ctrl = Control.FromHandle(hwnd);
            if (ctrl == null) return false;
            ctrl.Bounds = new System.Drawing.Rectangle(x, y, nWidth, nHeight);
            if (bRepaint != 0) ctrl.Invalidate();
            return true;
        }
    }

    /// <summary>A GNSS antenna of the antenna list, built from its code.</summary>
    internal class GNSSAntenna : IGNSSAntenna
    {
        private readonly Dictionary<GNSSAntennaType, IGNSSAntennaOffsets> m_dicOffsets = new Dictionary<GNSSAntennaType, IGNSSAntennaOffsets>();

        public GNSSAntenna()
        {
        }

        /// <summary>Throws for a code that names no antenna (Unknown or a value outside the list).</summary>
        public GNSSAntenna(GNSSAntennaCode eCode)
        {
            if (eCode == GNSSAntennaCode.Unknown || eCode == GNSSAntennaCode.Invalid || !Enum.IsDefined(typeof(GNSSAntennaCode), eCode))
                throw new ArgumentException("No antenna for code " + eCode);
            Code = eCode;
            Name = eCode.ToString();
            IGSName = eCode.ToString().ToUpperInvariant();
            Description = eCode.ToString();
            switch (eCode)
            {
                case GNSSAntennaCode.AT502:
                case GNSSAntennaCode.AX1202GG:
                case GNSSAntennaCode.AX1203Plus:
                case GNSSAntennaCode.AS10:
                case GNSSAntennaCode.GS08:
                case GNSSAntennaCode.GG03:
                    Type = GNSSAntennaType.L1 | GNSSAntennaType.L2;
                    break;
                default:
                    Type = GNSSAntennaType.L1;
                    break;
            }
        }

        public string Name { get; set; }
        public string IGSName { get; set; }
        public string Description { get; set; }
        public GNSSAntennaCode Code { get; set; }
        public GNSSAntennaType Type { get; set; }
        public double OffsetHz { get; set; }
        public double OffsetV { get; set; }

        public void SetOffsets(GNSSAntennaType eType, IGNSSAntennaOffsets Offsets)
        {
            m_dicOffsets[eType] = Offsets;
        }

        public void GetOffsets(GNSSAntennaType eType, out IGNSSAntennaOffsets Offsets)
        {
            m_dicOffsets.TryGetValue(eType, out Offsets);
        }
    }

    /// <summary>
    /// The antenna list: every antenna the engine knows by code, as rover or reference antenna.
    /// Read with ReadFirstAntenna/ReadNextAntenna or searched by name.
    /// </summary>
    internal class GNSSAntennaFile
    {
        public enum AntennaUsageType
        {
            RoverAntenna,
            ReferenceAntenna
        }

        private readonly List<IGNSSAntenna> m_lstAntennas = new List<IGNSSAntenna>();
        private int m_nNext;

        public GNSSAntennaFile()
        {
            foreach (GNSSAntennaCode eCode in Enum.GetValues(typeof(GNSSAntennaCode)))
            {
                if (eCode != GNSSAntennaCode.Unknown && eCode != GNSSAntennaCode.Invalid)
                    m_lstAntennas.Add(new GNSSAntenna(eCode));
            }
        }

        public bool ReadFirstAntenna(AntennaUsageType eUsage, out IGNSSAntenna antenna)
        {
            m_nNext = 0;
            return ReadNextAntenna(eUsage, out antenna);
        }

        /// <summary>A rover antenna is any of the list; a reference antenna must be a dual-frequency (geodetic) one.</summary>
        public bool ReadNextAntenna(AntennaUsageType eUsage, out IGNSSAntenna antenna)
        {
            antenna = null;
            while (m_nNext < m_lstAntennas.Count)
            {
                IGNSSAntenna ant = m_lstAntennas[m_nNext++];
                if (eUsage == AntennaUsageType.RoverAntenna || (ant.Type & GNSSAntennaType.L2) == GNSSAntennaType.L2)
                {
                    antenna = ant;
                    return true;
                }
            }
            return false;
        }

        public bool SearchAntennaByName(string strName, out IGNSSAntenna antenna)
        {
            antenna = m_lstAntennas.Find(delegate(IGNSSAntenna a) { return string.Equals(a.Name, strName, StringComparison.OrdinalIgnoreCase); });
            return antenna != null;
        }
    }
}

namespace ALRINOR.Zeno.Devices
{
    internal static class Utilities
    {
        private static GNSS.GNSSAntennaFile s_antennaFile;

        /// <summary>The engine's antenna list, created on first use.</summary>
        public static GNSS.GNSSAntennaFile AntennaFile
        {
            get
            {
                if (s_antennaFile == null) s_antennaFile = new GNSS.GNSSAntennaFile();
                return s_antennaFile;
            }
        }
    }
}

namespace ALRINOR.Zeno.Connections.Bluetooth
{
    /// <summary>A paired Bluetooth device (radio or modem) by name and address.</summary>
    [Serializable]
    internal class BluetoothDevice
    {
        public BluetoothDevice()
        {
        }

        public BluetoothDevice(string strName, long lAddress, bool bIsModem)
        {
            Name = strName;
            Address = lAddress;
            IsModem = bIsModem;
        }

        public string Name;
        public long Address;
        public bool IsModem;

        [NonSerialized] private bool m_bActive;

        /// <summary>Pairs with the device using its passkey; a passkey must be given.</summary>
        public bool PairDevice(string strPasskey)
        {
            m_bPaired = !string.IsNullOrEmpty(strPasskey);
            return m_bPaired;
        }

        [NonSerialized] private bool m_bPaired;
        public string DeviceName { get { return Name; } }

        /// <summary>Makes the device the one its serial port service is bound to.</summary>
        public void ActivateDevice()
        {
            m_bActive = true;
        }

        public bool IsActive { get { return m_bActive; } }
    }
}
