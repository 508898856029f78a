// Stand-in for Janus.Windows.Ribbon (OfficeFormAdorner, RibbonStatusBar, LabelCommand): the form
// adorner keeps its style settings, the status bar is a Windows Forms status strip and a label command
// one of its labels.
using System.ComponentModel;
using System.Windows.Forms;

namespace Janus.Windows.Ribbon
{
    public class OfficeFormAdorner : Component, ISupportInitialize
    {
        public OfficeFormAdorner() { }
        public OfficeFormAdorner(IContainer container) { container.Add(this); }

        public bool EnableGlassEffect { get; set; }
        public Form Form { get; set; }
        public OfficeColorScheme OfficeColorScheme { get; set; }
        public VisualStyle VisualStyle { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class RibbonStatusBar : StatusStrip, ISupportInitialize
    {
        public OfficeColorScheme OfficeColorScheme { get; set; }
        public VisualStyle VisualStyle { get; set; }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public class LabelCommand : ToolStripStatusLabel
    {
        public LabelCommand() { }
        public LabelCommand(string text) : base(text) { }
    }
}
