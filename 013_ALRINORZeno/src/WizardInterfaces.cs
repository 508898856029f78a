using System;
using System.Windows.Forms;

namespace ALRINOR.Zeno
{
    // The wizard contracts the Zeno wizards and their pages are built on.

    /// <summary>A wizard: its title and its pages in order.</summary>
    interface IWizard
    {
        int Count { get; }
        string Title { get; set; }
        IWizardPage[] Pages { get; set; }
        void SetObjects(object[] arrObject);
    }

    /// <summary>How a page is left.</summary>
    enum PageNavigationType
    {
        Back,
        Next,
        Finish,
        Cancel
    }

    /// <summary>Whether a page edits a new or an existing entry.</summary>
    enum PageOpenMode
    {
        New,
        Edit
    }

    /// <summary>One page of a wizard; a host window shows its window in the page area.</summary>
    interface IWizardPage
    {
        IWizard Wizard { get; }
        IntPtr WindowHandle { get; }
        Control Parent { set; }
        bool HasWizard();
        void SetObjects(object[] arrObject);
        void Activate();
        bool Deactivate(PageNavigationType eType);
    }

    /// <summary>A page that runs a process (connecting, configuring) and reports its end.</summary>
    interface IProcessStatusWizardPage : IWizardPage
    {
        void StartProcess();
        void StopProcess();
        void ResetStatus();
        void DetachStatusEvents();
    }
}
