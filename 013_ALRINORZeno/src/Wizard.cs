using System;

namespace ALRINOR.Zeno
{
    /// <summary>
    /// Holds an ordered set of pages and forwards the shared object array to every page.
    /// </summary>
    internal class Wizard : IWizard
    {
        /// <summary>
        /// Title of the wizard
        /// </summary>
        private string m_strTitle;

        /// <summary>
        /// Array of wizard pages forming this wizard.
        /// </summary>
        private IWizardPage[] m_WizardPages;

        /// <summary>
        /// Additional objects for the wizards.
        /// </summary>
        private object[] m_arrObject;

        /// <summary>
        /// Constructor
        /// </summary>
        protected Wizard() {}

        /// <summary>
        /// Constructor for initializing the title and wizard page array
        /// </summary>
        /// <param name="strTitle">Title of the wizard.</param>
        /// <param name="pages">Array containing the wizard pages</param>
        public Wizard(string strTitle, IWizardPage[] pages)
        {
            m_strTitle = strTitle;
            m_WizardPages = pages;
        }

                /// <summary>
        /// Constructor for initializing the title and wizard page array
        /// </summary>
        /// <param name="strTitle">Title of the wizard.</param>
        /// <param name="pages">Array containing the wizard pages</param>
        /// <param name="objs">Array of additional objects for the wizard</param>
        public Wizard(string strTitle, IWizardPage[] pages, object[] objs)
        {
            m_strTitle = strTitle;
            m_WizardPages = pages;
            // Objects are pushed to the pages immediately, so each page receives them at
            // construction time.
            SetObjects(objs);
        }

        #region IWizard interface

        /// <summary>
        /// Return the number of the wizard pages.
        /// </summary>
        public int Count 
        {
            get
            {
                // A wizard built without pages reports zero rather than failing.
                if (m_WizardPages != null)
                {
                    return m_WizardPages.Length;
                }
                return 0;
            }
        }
        #endregion

        #region Property accessors and mutators

        /// <summary>
        /// Title of the wizard.
        /// </summary>
        public string Title
        {
            get { return m_strTitle; }
            set { m_strTitle = value; }
        }

        /// <summary>
        /// Array of wizard pages forming this wizard.
        /// </summary>
        public IWizardPage[] Pages
        {
            get { return m_WizardPages; }
            set 
            { 
                m_WizardPages = value;
                // Re-sends the stored objects so newly assigned pages receive the same data as the
                // old ones; skipped when no objects were ever set.
                if (m_arrObject != null)
                    SetObjects(m_arrObject);
            }
        }
        #endregion

        #region Methods

        /// <summary>
        /// Function to transfer the additional objects to the active wizard page and subpage
        /// </summary>
        /// <param name="arrObject">Array containing the additional objects.</param>
        public virtual void SetObjects(object[] arrObject)
        {
            // Kept so a later change of Pages can hand the same objects to the new pages.
            m_arrObject = arrObject;

            if (m_WizardPages != null)
            {
                foreach (IWizardPage page in m_WizardPages)
                {
                    // Every page gets the same array instance, so changes made by one page are
                    // visible to the others.
                    page.SetObjects(arrObject);
                }
            }
        }
        #endregion
    }
}
