// Stand-in for Janus.Windows.UI.Tab.UITab and UITabPage: a Windows Forms tab control and its pages.
using System.Windows.Forms;

namespace Janus.Windows.UI.Tab
{
    public class UITab : TabControl
    {
        public new UITabPage SelectedTab
        {
            get { return base.SelectedTab as UITabPage; }
            set { base.SelectedTab = value; }
        }

        public Janus.Windows.UI.VisualStyle VisualStyle { get; set; }
    }

    public class UITabPage : TabPage
    {
        public UITabPage() { UseVisualStyleBackColor = true; }
        public UITabPage(string text) : base(text) { UseVisualStyleBackColor = true; }
    }
}
