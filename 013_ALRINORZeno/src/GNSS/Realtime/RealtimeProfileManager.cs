/*
 * Keeps an ordered in-memory list of real-time profiles read from XML files in a storage folder
 * and tracks which one is current. LoadProfiles keeps only files that parse, contain a
 * Root/ProfileDefinition node and load with a type other than None. It keeps the first profile
 * named SBAS, deletes the files of later ones, and makes the first active profile current. The
 * CurrentProfile setter deactivates the old profile, raises OnCurrentProfileChanged and activates
 * the new one, and loading, reordering, removal and the scan all switch profiles through it.
 * ScanProfiles works on a new thread and tries active profiles in list order until one device
 * connects.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Threading;

namespace ALRINOR.Zeno.GNSS.Realtime
{
    /// <summary>
    /// Holds only the two delegate types behind the manager's events; being abstract with a
    /// protected constructor, it is never instantiated directly.
    /// </summary>
    internal abstract class RealtimeProfileManagerEvents
    {
        protected RealtimeProfileManagerEvents() { }


        //------------------------------------
        //Delegates Section
        //------------------------------------  

        public delegate void OnCurrentProfileChangedEventHandler(IRealtimeProfile Profile);
        public delegate void OnProfileScanProgressEventHandler(IRealtimeProfile Profile, String strMsg);
    }

    internal class RealtimeProfileManager
    {
        //this value is hard coded in the code, should not be changed
        private string c_strSbasProfileName = "SBAS";
        private String m_strStoragePath;
        /// <summary>
        /// List order is the order ScanForActiveProfiles tries devices in and the order
        /// RearrangeProfileList rewrites; LoadProfiles appends in file enumeration order.
        /// </summary>
        private List<IRealtimeProfile> m_lstProfiles = new List<IRealtimeProfile>();

        /// <summary>
        /// Backing field of CurrentProfile, assigned only inside that setter, so reading it
        /// elsewhere never triggers Activate or Deactivate.
        /// </summary>
        private IRealtimeProfile m_RealtimeProfile;


        public RealtimeProfileManager() { }
        public RealtimeProfileManager(String strPath)
            : this()
        {
            this.StoragePath = strPath;
        }

        public int Count
        { get { return m_lstProfiles.Count; } }

        public String StoragePath
        {
            get { return m_strStoragePath; }
            set { m_strStoragePath = value; }
        }

        public IRealtimeProfile this[int pos]
        {
            get { return m_lstProfiles[pos]; }
        }

        public IRealtimeProfile CurrentProfile
        {
            get { return m_RealtimeProfile; }
            // Order matters: the old profile is deactivated and the event fires while
            // m_RealtimeProfile still holds the old one, so handlers reading CurrentProfile see
            // the old profile; only then is the new one stored, flagged Active and activated.
            // Assigning the profile already current takes neither branch, so it is only re-flagged
            // Active with no second Activate; assigning null when nothing is current does nothing.
            set
            {
                IRealtimeProfile prof = value;
                bool bConnectionChanged = false;

                if (prof != null && !prof.Equals(m_RealtimeProfile))
                {
                    if (m_RealtimeProfile != null)
                    {
                        m_RealtimeProfile.Active = false;
                        m_RealtimeProfile.Deactivate();
                    }

                    if (OnCurrentProfileChanged != null)
                    { OnCurrentProfileChanged(prof); }

                    bConnectionChanged = true;
                }
                else if (prof == null && m_RealtimeProfile != null)
                {
                    if (m_RealtimeProfile != null)
                    {
                        m_RealtimeProfile.Active = false;
                        m_RealtimeProfile.Deactivate();
                    }

                    if (OnCurrentProfileChanged != null)
                    { OnCurrentProfileChanged(prof); }

                    bConnectionChanged = true;
                }

                m_RealtimeProfile = prof;

                if (m_RealtimeProfile != null)
                {
                    m_RealtimeProfile.Active = true;
                    if (bConnectionChanged)
                    { m_RealtimeProfile.Activate(); }
                }
            }
        }

        public void Clear()
        { m_lstProfiles.Clear(); }


        /// <summary>
        /// Returns at once; the scan, its progress events and the profile switches all run on the
        /// new thread, so handlers must marshal to a UI thread themselves.
        /// </summary>
        public void ScanProfiles()
        {
            new Thread(new ThreadStart(this.ScanForActiveProfiles)).Start();
        }

        public void LoadProfiles()
        {
            LoadProfiles(null);
        }

        public void LoadProfiles(String strFolder)
        {
            // A null or empty folder falls back to StoragePath; if that is also null or the
            // directory is missing, Directory.GetFiles throws and the exception leaves this
            // method.
            String[] strarFiles = Directory.GetFiles((String.IsNullOrEmpty(strFolder) ? m_strStoragePath : strFolder), "*.xml");
            if (strarFiles == null)
            { return; }

            bool bSbasFileFound = false;

            foreach (String strFilePath in strarFiles)
            {
                try
                {
                    // This first pass parses the file only to look for the Root/ProfileDefinition
                    // node; unreadable XML or a missing node skips the file without touching it.
                    XmlDocument doc = new XmlDocument();
                    doc.Load(strFilePath);

                    if (doc.SelectSingleNode("Root/ProfileDefinition") == null)
                    { continue; }
                }
                catch (Exception)
                {
                    continue;
                }

                IRealtimeProfile prof = new RealtimeProfile();
                prof.FileName = strFilePath;

                try
                {
                    // A profile whose Load throws is skipped and its file stays on disk.
                    prof.Load();
                }
                catch (Exception)
                {
                    continue;
                }

                if (prof.Type != RealtimeProfileType.None)
                {
                    //in case there are more than one SBAS profiles loaded, should delete all of them except one
                    if (!bSbasFileFound)
                    {
                        if (prof.Name == this.c_strSbasProfileName)
                        {
                            bSbasFileFound = true;
                        }
                    }
                    else
                    {
                        // Which SBAS file survives depends on the order Directory.GetFiles
                        // returns, which is not guaranteed to be sorted; a failed delete is
                        // ignored and that profile is still left out of the list.
                        if (prof.Name == this.c_strSbasProfileName)
                        {
                            try
                            {
                                File.Delete(prof.FileName);
                            }
                            catch
                            { }
                            continue;
                        }
                    }
                   
                    // InsertProfile throws for a repeated ID and nothing here catches it, so two
                    // files sharing an ID end the loop and leave the remaining files unread.
                    InsertProfile(m_lstProfiles.Count, prof);

                    // The first active profile becomes current through the setter, which activates
                    // it. Any later active profile only has its Active flag cleared in memory, and
                    // so does every active profile if one was already current before this call.
                    if (m_RealtimeProfile == null && prof.Active)
                    { CurrentProfile = prof; }
                    else if (m_RealtimeProfile != null && prof.Active)
                    { prof.Active = false; }
                }
            }
        }

        /// <summary>
        /// Moves each listed ID, in array order, into the next slot from the front; unknown IDs are
        /// skipped and unlisted profiles keep their relative order behind. Example: [A,B,C,D] with
        /// [C,A] gives [C,A,B,D]. The first profile still flagged Active then becomes current, and
        /// any exception, such as from a null array, is swallowed.
        /// </summary>
        public void RearrangeProfileList(Guid[] arrProfileIds)
        {
            try
            {
                if (m_lstProfiles.Count <= 1 || arrProfileIds.Length <= 1)
                {
                    return;
                }

                int iIndex = -1;
                int iCounter = 0;
                IRealtimeProfile prof;

                foreach (Guid guid in arrProfileIds)
                {
                    prof = this.SearchProfile(guid, out iIndex);
                    if (iIndex >= 0 && prof != null)
                    {
                        m_lstProfiles.RemoveAt(iIndex);
                        m_lstProfiles.Insert(iCounter, prof);
                        iCounter++;
                    }
                }

                foreach (IRealtimeProfile profTemp in m_lstProfiles)
                {
                    if (profTemp.Active)
                    {
                        CurrentProfile = profTemp;
                        break;
                    }
                }
            }
            catch
            { }
        }

        public IRealtimeProfile CreateProfile()
        {
            if (String.IsNullOrEmpty(m_strStoragePath))
            { throw new Exception("Folder not set."); }

            IRealtimeProfile prof = new RealtimeProfile();
            // The path joins StoragePath, a relative segment and the ID in braces format ("B").
            // The profile is not added to the list, so callers still need AddProfile or
            // InsertProfile.
            prof.FileName = m_strStoragePath + @"\" + @".\Profile " + prof.ID.ToString("B") + ".xml";
            return prof;
        }

        public IRealtimeProfile QueryProfile(Guid ID)
        {
            foreach (IRealtimeProfile prof in m_lstProfiles)
            {
                if (prof.ID.CompareTo(ID) == 0)
                { return prof; }
            }
            return null;
        }

        public bool ProfileExists(Guid ID, String strProfileName)
        {
            foreach (IRealtimeProfile prof in m_lstProfiles)
            {
                if (prof.ID.CompareTo(ID) == 0 || prof.Name == strProfileName)
                { return true; }
            }
            return false;
        }

        public void AddProfile(IRealtimeProfile Profile)
        {
            // Only IDs are checked for duplicates; two profiles with the same name are both
            // accepted.
            if (QueryProfile(Profile.ID) != null)
            { throw new Exception("Profile already exists"); }
            m_lstProfiles.Add(Profile);
        }

        public void InsertProfile(int Index, IRealtimeProfile Profile)
        {
            if (QueryProfile(Profile.ID) != null)
            { throw new Exception("Profile already exists"); }
            m_lstProfiles.Insert(Index, Profile);
        }

        /// <summary>
        /// ToIndex counts positions after the profile is removed: moving A to 2 in [A,B,C] gives
        /// [B,C,A]. An unknown ID throws before anything changes; an out-of-range ToIndex throws
        /// from Insert after the removal has happened.
        /// </summary>
        public void MoveProfile(Guid ID, int ToIndex)
        {
            int iIndex;
            IRealtimeProfile prof = SearchProfile(ID, out iIndex);
            if (prof == null)
            { throw new Exception("Profile not found"); }

            m_lstProfiles.RemoveAt(iIndex);
            m_lstProfiles.Insert(ToIndex, prof);
        }

        /// <summary>
        /// Removes the entry and deletes its file. When it was current, it sets CurrentProfile to
        /// null, which deactivates it and raises OnCurrentProfileChanged with null. For an unknown
        /// ID the null profile makes the later steps throw, and the outer catch leaves the list and
        /// the current profile unchanged.
        /// </summary>
        public void RemoveProfile(Guid ID)
        {
            try
            {
                int iIndex;
                IRealtimeProfile prof = SearchProfile(ID, out iIndex);
                if (prof != null)
                {
                    m_lstProfiles.RemoveAt(iIndex);
                }
                try
                {
                    File.Delete(prof.FileName);
                }
                catch { }

                if (CurrentProfile != null)
                {
                    if (CurrentProfile.ID.CompareTo(prof.ID) == 0)
                    { CurrentProfile = null; }
                }
            }
            catch (Exception)
            { }
        }

        //------------------------------------
        //Private Methods Section
        //------------------------------------ 

        private void ScanForActiveProfiles()
        {
            // Each active profile with a device raises OnProfileScanProgress, becomes current
            // (deactivating the previous one) and then tries Connect; the first success ends the
            // scan. If every Connect throws, the last profile tried stays current without a
            // connection.
            try
            {
                //Reset the current profile if any to define an inactive state
                if (CurrentProfile != null)
                {
                    IRealtimeDevice dev = CurrentProfile.Device;
                    if (dev != null)
                    { dev.Disconnect(); }
                }

                if (m_lstProfiles.Count <= 0)
                { return; }

                //Scan the profiles and test any profiles flagged as active to see
                //if one of them can establish a proper communication with its device
                for (int i = 0; i < m_lstProfiles.Count; i++)
                {
                    IRealtimeProfile profile = m_lstProfiles[i];
                    if (profile.Active)
                    {
                        IRealtimeDevice dev = profile.Device;
                        if (dev != null)
                        {
                            if (OnProfileScanProgress != null)
                            { OnProfileScanProgress(profile, profile.Name); }

                            CurrentProfile = profile;

                            try
                            {
                                dev.Connect();
                                break;
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
            }
            catch (Exception)
            { }
        }

        /// <summary>
        /// Linear search by ID where the first match wins; when nothing matches, iIndex stays -1
        /// and the result is null.
        /// </summary>
        private IRealtimeProfile SearchProfile(Guid ID, out int iIndex)
        {
            iIndex = -1;
            for (int i = 0; i < m_lstProfiles.Count; i++)
            {
                if (m_lstProfiles[i].ID.CompareTo(ID) == 0)
                {
                    iIndex = i;
                    return m_lstProfiles[i];
                }
            }
            return null;
        }



        //------------------------------------
        //Events Section
        //------------------------------------ 

        public event RealtimeProfileManagerEvents.OnProfileScanProgressEventHandler OnProfileScanProgress;
        /// <summary>
        /// Both events are raised synchronously on whichever thread changes the profile; during
        /// ScanProfiles that is the worker thread.
        /// </summary>
        public event RealtimeProfileManagerEvents.OnCurrentProfileChangedEventHandler OnCurrentProfileChanged;
    }
}
