using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ALRINOR.Zeno.Controls;

namespace ALRINOR.Zeno.Forms
{
    /// <summary>
    /// Shows the pages of a wizard one after the other in its page area, with Back, Next (Finish on
    /// the last page) and Cancel. A page leaves only when its Deactivate agrees; after the last page
    /// of a wizard the page's own follow-up wizard (HasWizard/Wizard) continues.
    /// </summary>
    internal class WizardDialog : FormEx
    {
        private readonly Panel m_pnlPageArea = new Panel();
        private readonly Button m_btnBack = new Button();
        private readonly Button m_btnNext = new Button();
        private readonly Button m_btnCancel = new Button();
        private readonly Stack<KeyValuePair<IWizard, int>> m_history = new Stack<KeyValuePair<IWizard, int>>();
        private IWizard m_wizard;
        private int m_nPage;

        public WizardDialog(IWizard wizard)
        {
            m_wizard = wizard;
            Text = wizard.Title;
            ClientSize = new Size(320, 300);
            StartPosition = FormStartPosition.CenterParent;
            m_pnlPageArea.SetBounds(0, 0, 320, 260);
            m_btnBack.SetBounds(8, 266, 96, 28);
            m_btnNext.SetBounds(112, 266, 96, 28);
            m_btnCancel.SetBounds(216, 266, 96, 28);
            m_btnBack.Text = "< Back";
            m_btnCancel.Text = "Cancel";
            m_btnBack.Click += delegate { Back(); };
            m_btnNext.Click += delegate { Next(); };
            m_btnCancel.Click += delegate { DialogResult = DialogResult.Cancel; };
            Controls.AddRange(new Control[] { m_pnlPageArea, m_btnBack, m_btnNext, m_btnCancel });
        }

        public IWizardPage CurrentPage { get { return m_wizard.Pages[m_nPage]; } }

        public DialogResult Run()
        {
            ShowPage();
            return ShowDialog(Owner);
        }

        private bool IsLastPage
        {
            get { return m_nPage == m_wizard.Count - 1 && !CurrentPage.HasWizard(); }
        }

        private void ShowPage()
        {
            m_pnlPageArea.Controls.Clear();
            // The page's form gets its window here, on this thread, as Windows makes a parent's window before its
            // child's (Mono does not): the radio status page Invokes on its form from a thread of its own.
            IntPtr hwndForm = ((Control)CurrentPage).Handle;
            CurrentPage.Parent = m_pnlPageArea;
            CurrentPage.Activate();
            m_btnBack.Enabled = m_history.Count > 0 || m_nPage > 0;
            m_btnNext.Text = IsLastPage ? "Finish" : "Next >";
        }

        public void Next()
        {
            IWizardPage page = CurrentPage;
            if (!page.Deactivate(PageNavigationType.Next)) return;
            if (m_nPage < m_wizard.Count - 1)
            {
                m_nPage++;
            }
            else if (page.HasWizard() && page.Wizard != null && page.Wizard.Count > 0)
            {
                m_history.Push(new KeyValuePair<IWizard, int>(m_wizard, m_nPage));
                m_wizard = page.Wizard;
                m_nPage = 0;
            }
            else
            {
                DialogResult = DialogResult.OK;
                return;
            }
            ShowPage();
        }

        public void Back()
        {
            if (!CurrentPage.Deactivate(PageNavigationType.Back)) return;
            if (m_nPage > 0) m_nPage--;
            else if (m_history.Count > 0)
            {
                KeyValuePair<IWizard, int> prev = m_history.Pop();
                m_wizard = prev.Key;
                m_nPage = prev.Value;
            }
            ShowPage();
        }
    }

    /// <summary>Shows one page to edit properties: OK takes the page's values when its Deactivate agrees.</summary>
    internal class EditPropertiesWizardDialog : FormEx
    {
        private readonly IWizardPage m_page;
        private readonly Panel m_pnlPageArea = new Panel();

        public EditPropertiesWizardDialog(IWizardPage page)
        {
            m_page = page;
            ClientSize = new Size(320, 300);
            StartPosition = FormStartPosition.CenterParent;
            m_pnlPageArea.SetBounds(0, 0, 320, 260);
            Button btnOk = new Button();
            Button btnCancel = new Button();
            btnOk.SetBounds(112, 266, 96, 28);
            btnCancel.SetBounds(216, 266, 96, 28);
            btnOk.Text = "OK";
            btnCancel.Text = "Cancel";
            btnOk.Click += delegate { Accept(); };
            btnCancel.Click += delegate { DialogResult = DialogResult.Cancel; };
            Controls.AddRange(new Control[] { m_pnlPageArea, btnOk, btnCancel });
        }

        public DialogResult Run()
        {
            m_page.Parent = m_pnlPageArea;
            m_page.Activate();
            return ShowDialog(Owner);
        }

        public void Accept()
        {
            if (m_page.Deactivate(PageNavigationType.Next)) DialogResult = DialogResult.OK;
        }
    }
}
