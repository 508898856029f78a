using System;
using System.Drawing;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;
using ALRINOR.Zeno.GNSS;
using ALRINOR.Zeno.GNSS.Realtime;

namespace ALRINOR.Zeno.Wizards
{
    /// <summary>
    /// What the wizard pages written here share, as the pages of the first commit do it by hand: the
    /// page content sits on pnlPage (title on top, rows of labelled fields below), the host window
    /// shows that panel; the objects of the wizard are kept and the profile among them is found.
    /// </summary>
    internal abstract class WizardPageBase : FormEx, IWizardPage
    {
        protected readonly PanelEx pnlPage = new PanelEx();
        protected readonly Label lblTitle = new Label();
        protected object[] m_arrObjects = new object[0];
        private int m_nNextTop = 32;

        protected WizardPageBase(string strTitle)
        {
            pnlPage.SetBounds(0, 0, 320, 260);
            lblTitle.SetBounds(8, 4, 304, 24);
            lblTitle.Font = new Font(lblTitle.Font, FontStyle.Bold);
            lblTitle.Text = strTitle;
            pnlPage.Controls.Add(lblTitle);
            Controls.Add(pnlPage);
        }

        /// <summary>Adds a labelled field below the previous one.</summary>
        protected T AddRow<T>(string strLabel, T ctrl) where T : Control
        {
            Label lbl = new Label();
            lbl.Text = strLabel;
            lbl.SetBounds(8, m_nNextTop + 3, 110, 20);
            ctrl.SetBounds(120, m_nNextTop, 190, 22);
            pnlPage.Controls.Add(lbl);
            pnlPage.Controls.Add(ctrl);
            m_nNextTop += 28;
            return ctrl;
        }

        protected T AddWide<T>(T ctrl, int nHeight) where T : Control
        {
            ctrl.SetBounds(8, m_nNextTop, 304, nHeight);
            pnlPage.Controls.Add(ctrl);
            m_nNextTop += nHeight + 6;
            return ctrl;
        }

        protected T Find<T>() where T : class
        {
            foreach (object o in m_arrObjects)
                if (o is T) return (T)o;
            return null;
        }

        protected IRealtimeProfile Profile { get { return Find<IRealtimeProfile>(); } }

        /// <summary>Last page of a profile wizard: the profile is saved and becomes the first (current) one.</summary>
        protected void CompleteProfile()
        {
            IRealtimeProfile profile = Profile;
            profile.Save();
            RealtimeProfileManager mgr = GNSSMeasurementEngine.ProfileManager;
            if (mgr.QueryProfile(profile.ID) == null) mgr.InsertProfile(0, profile);
            mgr.CurrentProfile = profile;
        }

        protected static bool Require(string strValue, string strMessage)
        {
            if (!string.IsNullOrEmpty(strValue)) return true;
            MessageBox.Show(strMessage, Resource.MsgCaptionValueRequired, MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1);
            return false;
        }

        public virtual IWizard Wizard { get { return null; } }
        public IntPtr WindowHandle { get { return pnlPage.Handle; } }
        public new Control Parent { set { pnlPage.Parent = value; } }
        public virtual bool HasWizard() { return Wizard != null; }

        public virtual void SetObjects(object[] arrObject)
        {
            m_arrObjects = arrObject ?? new object[0];
        }

        public virtual void Activate() { }
        public abstract bool Deactivate(PageNavigationType eType);
    }
}
