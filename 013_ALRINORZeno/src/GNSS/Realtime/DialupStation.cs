/*
 * Holds the settings for one dial-up station: name, user ID and password, protocol, phone number,
 * data rate and connection type, each kept in a private field tagged with an XML element name.
 * Each property setter also stamps the modification date with the current local time, so the date
 * tracks the last change made through the properties. Identity rests only on the Guid assigned at
 * construction: Equals and GetHashCode ignore every other field. Clone copies the fields as they
 * are, so a clone keeps the same ID and compares equal to its source.
 */
using System;
using System.Xml.Serialization;
using ALRINOR.Zeno.Devices;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    [Serializable]
    [XmlType(TypeName = "DialUpStation", Namespace = "ALRINOR.Devices.GNSS.Realtime")]
    class DialUpStation : ICloneable
    {
        /// <summary>
        /// A fresh Guid is created for each new instance, and no setter exists, so after
        /// construction the ID changes only by copying, as Clone does.
        /// </summary>
        [XmlElement(ElementName = "ID")]
        private Guid m_ID = Guid.NewGuid();

        [XmlElement(ElementName = "Name")]
        private string m_strName;

        [XmlElement(ElementName = "UserID")]
        private string m_strUserId;

        [XmlElement(ElementName = "Password")]
        private string m_strPassword;

        [XmlElement(ElementName = "Protocol")]
        private DialUpProtocol m_eDialUpProtocol;

        [XmlElement(ElementName = "SendUserId")]
        private bool m_bSendUserId;

        [XmlElement(ElementName = "PhoneNumber")]
        private string m_strPhoneNumber;

        [XmlElement(ElementName = "DataRate")]
        private int m_nNetDataRate;

        [XmlElement(ElementName = "ConnectionType")]
        private RealtimeSourceConnectionType m_eRtSourceConnectionType;

        /// <summary>
        /// Starts as the construction time; every property setter refreshes it afterwards.
        /// </summary>
        [XmlElement(ElementName = "ModificationDate")]
        private DateTime m_dtModificationDate = DateTime.Now;

        //***************************************************
        //
        // Constructor for for dialup station
        //
        //***************************************************
        public DialUpStation()
        {
            // The constructor sets a default rate of 9600. The string fields stay null, the flag
            // stays false and the enum fields keep their zero value until a setter runs.
            m_nNetDataRate = 9600;
        }

        public Guid ID
        {
            get
            {
                return m_ID;
            }
        }
        //****************************************************
        //
        // The accessor and mutator for the dialup station's
        // name property
        //
        //****************************************************
        public string Name
        {
            get
            {
                return m_strName;
            }
            set
            {
                m_strName = value;
                // The timestamp is refreshed even when the new value equals the old one. Assigning
                // the same name again still moves ModificationDate forward.
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor and mutator for the dialup station's
        // send user ID property
        //
        //****************************************************
        public bool SendUserID
        {
            get
            {
                return m_bSendUserId;
            }
            set
            {
                m_bSendUserId = value;
                m_dtModificationDate = DateTime.Now;
            }
        }


        //****************************************************
        //
        // The accessor and mutator for the dialup station's
        // user ID property
        //
        //****************************************************
        public string UserID
        {
            get
            {
                return m_strUserId;
            }
            set
            {
                m_strUserId = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor and mutator of the dialup station's
        // password property
        //
        //****************************************************
        public string Password
        {
            get
            {
                return m_strPassword;
            }
            set
            {
                m_strPassword = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor and mutator for the dialup station's
        // phone number property
        //
        //****************************************************
        public string PhoneNumber
        {
            get
            {
                return m_strPhoneNumber;
            }
            set
            {
                m_strPhoneNumber = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor and mutator for the dialup station's
        // protocol property
        //
        //****************************************************
        public DialUpProtocol Protocol
        {
            get
            {
                return m_eDialUpProtocol;
            }
            set
            {
                m_eDialUpProtocol = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        /**
          * RealtimeSourceConnectionType property accessor and mutator.
          * */
        public RealtimeSourceConnectionType ConnectionType
        {
            get
            {
                return m_eRtSourceConnectionType;
            }
            set
            {
                m_eRtSourceConnectionType = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor and mutator for the net data rate of
        // dialup connection
        //
        //****************************************************
        public int DataRate
        {
            get
            {
                return m_nNetDataRate;
            }
            set
            {
                m_nNetDataRate = value;
                m_dtModificationDate = DateTime.Now;
            }
        }

        //****************************************************
        //
        // The accessor for the modification date property
        //
        //****************************************************
        public DateTime ModificationDate
        {
            get
            {
                return m_dtModificationDate;
            }
        }

        //****************************************************
        //
        // The ToString method to return the name of the 
        // dialup station
        //
        //****************************************************
        public override string ToString()
        {
            // Name is null until it is set, so a freshly constructed station returns null here.
            return this.Name;
        }

        //****************************************************
        //
        // This function performs the comparision between objects
        // returns true if both are equal
        //
        //****************************************************
        public override bool Equals(object obj)
        {
            // Null and objects of any other type both return false, before the ID comparison runs.
            if (obj == null)
            {
                return false;
            }
            DialUpStation objStation = obj as DialUpStation;
            if (objStation == null)
            {
                return false;
            }

            // CompareTo returns 0 only for identical Guids, so this is plain ID equality. Two
            // stations with different names but the same ID are equal, and two stations with
            // identical settings but different IDs are not.
            return (ID.CompareTo(objStation.ID) == 0);
        }

        public override int GetHashCode()
        {
            // The hash comes from the same Guid that Equals compares, so equal stations give equal
            // hashes. Because the ID has no setter, the hash stays stable while a station sits in
            // a hash-based collection.
            return m_ID.GetHashCode();
        }

        //***************************************************
        //
        // Function to clone the dialup station object
        // 
        //***************************************************
        public object Clone()
        {
            // MemberwiseClone copies every field as it stands, including m_ID and
            // m_dtModificationDate. The clone therefore equals its source and reports the same
            // modification date until one of its setters runs. A setter on the clone replaces only
            // the clone's own field and leaves the source unchanged.
            return this.MemberwiseClone();
        }

    }
}
