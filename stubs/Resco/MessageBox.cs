// Stand-in for Resco.Controls.MessageBox: MessageBoxEx shows a modal window with the text and one
// button per MenuItem and returns the value of the button pressed (Enter takes the focused button,
// Escape the cancel item); OverlayForm is a borderless form laid over the active window.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.MessageBox
{
    public class MenuItem
    {
        public MenuItem(string text, object value) { Text = text; Value = value; }
        public string Text { get; set; }
        public object Value { get; set; }
    }

    public class MessageBoxSettings
    {
        public Color Background { get; set; } = Color.White;
        public Color Foreground { get; set; } = Color.Black;
        public Color SelectedBackground { get; set; } = SystemColors.Highlight;
        public Color SelectedForeground { get; set; } = SystemColors.HighlightText;
        public Color TitleBackground { get; set; } = Color.Gainsboro;
        public Color TitleForeground { get; set; } = Color.Black;
        public Resco.Drawing.GradientColor SelectedBackgroundGradient { get; set; }
        public Resco.Drawing.GradientColor TitleBackgroundGradient { get; set; }
        public bool AutoDefaultButton { get; set; }
        public bool AutoDefaultResult { get; set; }
        public bool MultilineSpace { get; set; }
        public int WidthWeight { get; set; } = 90;
        public Font TextFont { get; set; } = new Font("Tahoma", 9f, FontStyle.Regular);
        public Font TitleFont { get; set; } = new Font("Tahoma", 9f, FontStyle.Bold);
        public bool TopMost { get; set; }
    }

    public static class MessageBoxEx
    {
        public static readonly MessageBoxSettings Settings = new MessageBoxSettings();
        public static readonly Dictionary<DialogResult, string> DefaultButtonLabels = new Dictionary<DialogResult, string>();

        /// <summary>Shows the text with one button per item; returns the Value of the item chosen.</summary>
        public static T Show<T>(MessageBoxIcon icon, bool menuStyle, string text, int defaultIndex, int cancelIndex, MenuItem[] items)
        {
            if (items == null || items.Length == 0) throw new ArgumentException("items");
            int chosen = ShowDialog(text, defaultIndex, cancelIndex, items);
            return (T)Convert.ChangeType(items[chosen].Value, typeof(T));
        }

        /// <summary>Returns the index of the pressed button (the cancel index on Escape or close).</summary>
        internal static int ShowDialog(string text, int defaultIndex, int cancelIndex, MenuItem[] items)
        {
            int result = cancelIndex >= 0 && cancelIndex < items.Length ? cancelIndex : Math.Max(0, Math.Min(defaultIndex, items.Length - 1));
            using (var f = new Form())
            {
                var s = Settings;
                var owner = Form.ActiveForm;
                f.Text = "";
                f.FormBorderStyle = FormBorderStyle.FixedDialog;
                f.ControlBox = false; f.ShowInTaskbar = false; f.KeyPreview = true;
                f.TopMost = s.TopMost;
                f.BackColor = s.Background; f.ForeColor = s.Foreground;
                f.StartPosition = owner != null ? FormStartPosition.CenterParent : FormStartPosition.CenterScreen;
                int screenW = (owner != null ? owner.ClientSize.Width : Screen.PrimaryScreen.WorkingArea.Width);
                int w = Math.Max(160, Math.Min(Screen.PrimaryScreen.WorkingArea.Width, screenW * Math.Max(10, Math.Min(100, s.WidthWeight)) / 100));
                var label = new Label { Text = text ?? "", Font = s.TextFont, AutoSize = false, Left = 6, Top = 6, Width = w - 12, Name = "Text" };
                using (var g = f.CreateGraphics())
                    label.Height = (int)Math.Ceiling(g.MeasureString(label.Text, label.Font, label.Width).Height) + 4;
                f.Controls.Add(label);
                int y = label.Bottom + 6;
                var buttons = new List<Button>();
                for (int i = 0; i < items.Length; i++)
                {
                    int idx = i;
                    var b = new Button { Text = items[i].Text, Left = 6, Top = y, Width = w - 12, Height = Math.Max(24, s.TextFont.Height + 10), Font = s.TextFont, Name = "Button" + i, UseVisualStyleBackColor = false };
                    b.Click += (o, e) => { result = idx; f.DialogResult = DialogResult.OK; f.Close(); };
                    b.GotFocus += (o, e) => { b.BackColor = s.SelectedBackground; b.ForeColor = s.SelectedForeground; };
                    b.LostFocus += (o, e) => { b.BackColor = SystemColors.Control; b.ForeColor = s.Foreground; };
                    f.Controls.Add(b); buttons.Add(b);
                    y = b.Bottom + 4;
                }
                f.ClientSize = new Size(w, y + 4);
                f.KeyDown += (o, e) =>
                {
                    if (e.KeyCode == Keys.Escape) { f.DialogResult = DialogResult.Cancel; f.Close(); e.Handled = true; }
                };
                int def = Math.Max(0, Math.Min(defaultIndex, items.Length - 1));
                f.Shown += (o, e) => buttons[def].Focus();
                f.ActiveControl = buttons[def];
                if (owner != null && !owner.IsDisposed && owner.Visible) f.ShowDialog(owner); else f.ShowDialog();
            }
            return result;
        }
    }

    /// <summary>Borderless window laid over the active form; the callers add their control and show it.</summary>
    public class OverlayForm : Form
    {
        public OverlayForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
        }

        public new void Show()
        {
            var owner = Form.ActiveForm;
            if (owner != null && owner != this)
            {
                Bounds = owner.RectangleToScreen(owner.ClientRectangle);
                Owner = owner;
            }
            else Bounds = Screen.PrimaryScreen.WorkingArea;
            base.Show();
            Activate();
        }
    }
}
