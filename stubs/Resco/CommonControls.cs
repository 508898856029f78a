// Stand-in for Resco.Controls.CommonControls: ToolbarControl/ToolbarItem (a row or column of image/text
// items with a selected item, ItemEntered on click/Enter), TabControl/TabPage (tabs drawn as toolbar
// items over the pages), TouchPanel, TouchRadioButton, TouchTextBox and TransparentLabel as plain
// Windows Forms controls.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.CommonControls
{
    public class ToolbarItem : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        internal ToolbarControl Owner;
        private bool _visible = true, _enabled = true;
        private string _text = "";
        public string Name { get; set; }
        public string Text { get { return _text; } set { _text = value ?? ""; Redraw(); } }
        public object Tag { get; set; }
        public Size CustomSize { get; set; } = new Size(32, 32);
        public ToolbarItemSizeType ItemSizeType { get; set; } = ToolbarItemSizeType.Fixed;
        public ToolbarItemBehaviorType ToolbarItemBehavior { get; set; } = ToolbarItemBehaviorType.Pushable;
        public Color FocusedColor { get; set; } = Color.Empty;
        public Font Font { get; set; } = Control.DefaultFont;
        public Font FocusedFont { get; set; }
        public bool Enabled { get { return _enabled; } set { _enabled = value; Redraw(); } }
        public bool Visible { get { return _visible; } set { _visible = value; if (Owner != null) Owner.ItemVisibilityChanged(this); Redraw(); } }
        public bool AutoTransparent { get; set; }
        public Color BackColor { get; set; } = Color.Empty;
        public Image ImageDefault { get; set; }
        public Image ImageDefaultVGA { get; set; }
        public bool StretchImage { get; set; }
        public Alignment ImageAlignment { get; set; } = Alignment.MiddleCenter;
        public Alignment TextAlignment { get; set; } = Alignment.MiddleCenter;
        public bool Selected { get { return Owner != null && Owner.SelectedIndex >= 0 && Owner.SelectedIndex < Owner.Items.Count && Owner.Items[Owner.SelectedIndex] == this; } }
        private void Redraw() { if (Owner != null) Owner.Invalidate(); }
        internal Size ItemSize(ToolbarControl t)
        {
            if (ItemSizeType == ToolbarItemSizeType.Custom && CustomSize.Width > 0) return new Size(CustomSize.Width, CustomSize.Height > 0 ? CustomSize.Height : t.ClientSize.Height);
            int side = t.DockType == ToolbarDockType.Right ? t.ClientSize.Width : t.ClientSize.Height;
            return new Size(Math.Max(CustomSize.Width, side), Math.Max(CustomSize.Height, side));
        }
    }

    public class ToolbarItemCollection : Collection<ToolbarItem>
    {
        private readonly ToolbarControl _owner;
        internal ToolbarItemCollection(ToolbarControl owner) { _owner = owner; }
        protected override void InsertItem(int index, ToolbarItem item) { item.Owner = _owner; base.InsertItem(index, item); _owner.Invalidate(); }
        protected override void RemoveItem(int index) { this[index].Owner = null; base.RemoveItem(index); _owner.Invalidate(); }
        protected override void ClearItems() { foreach (var i in this) i.Owner = null; base.ClearItems(); _owner.Invalidate(); }
    }

    public class ToolbarControl : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private readonly ToolbarItemCollection _items;
        private int _selected = -1;
        public ToolbarControl()
        {
            _items = new ToolbarItemCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
        }
        public ToolbarItemCollection Items { get { return _items; } }
        public event EventHandler ItemEntered;
        public event EventHandler SelectedIndexChanged;
        public ToolbarDockType DockType { get; set; } = ToolbarDockType.Bottom;
        public byte ArrowsTransparency { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public bool EnableTouchScrolling { get; set; }
        public Alignment ItemsAlignment { get; set; }
        public bool SelectBeforeScrolling { get; set; }
        public bool StretchBackgroundImage { get; set; }
        public new bool Focused { get { return base.Focused; } }

        public int SelectedIndex
        {
            get { return _selected; }
            set
            {
                if (value < -1 || value >= _items.Count) value = -1;
                if (value == _selected) return;
                _selected = value; Invalidate();
                if (SelectedIndexChanged != null) SelectedIndexChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>Selects item <paramref name="index"/> and raises ItemEntered for it, as a tap on it does.</summary>
        public void ItemEnter(int index)
        {
            if (index < 0 || index >= _items.Count || !_items[index].Enabled || !_items[index].Visible) return;
            SelectedIndex = index;
            OnItemEntered(EventArgs.Empty);
        }
        protected virtual void OnItemEntered(EventArgs e) { if (ItemEntered != null) ItemEntered(this, e); }

        internal void ItemVisibilityChanged(ToolbarItem item) { }

        private Rectangle[] Layout_()
        {
            var res = new Rectangle[_items.Count];
            int pos = 0;
            for (int i = 0; i < _items.Count; i++)
            {
                if (!_items[i].Visible) { res[i] = Rectangle.Empty; continue; }
                var s = _items[i].ItemSize(this);
                res[i] = DockType == ToolbarDockType.Right ? new Rectangle(0, pos, ClientSize.Width, s.Height) : new Rectangle(pos, 0, s.Width, ClientSize.Height);
                pos += DockType == ToolbarDockType.Right ? s.Height : s.Width;
            }
            return res;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            if (BackgroundImage != null) g.DrawImage(BackgroundImage, ClientRectangle);
            var rects = Layout_();
            for (int i = 0; i < _items.Count; i++)
            {
                var it = _items[i]; var r = rects[i];
                if (r.IsEmpty) continue;
                bool sel = i == _selected;
                Color back = sel && !it.FocusedColor.IsEmpty && (Focused || it.ToolbarItemBehavior == ToolbarItemBehaviorType.Checkable) ? it.FocusedColor : it.BackColor;
                if (!back.IsEmpty && back.A != 0) using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
                var img = it.ImageDefault ?? it.ImageDefaultVGA;
                if (img != null)
                {
                    var ir = it.StretchImage ? r : new Rectangle(r.X + (r.Width - img.Width) / 2, r.Y + (r.Height - img.Height) / 2, img.Width, img.Height);
                    if (it.Enabled) g.DrawImage(img, ir); else System.Windows.Forms.ControlPaint.DrawImageDisabled(g, img, ir.X, ir.Y, BackColor);
                }
                if (it.Text.Length > 0)
                {
                    var f = (sel && it.FocusedFont != null ? it.FocusedFont : it.Font) ?? Font;
                    TextRenderer.DrawText(g, it.Text, f, r, it.Enabled ? ForeColor : SystemColors.GrayText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                }
            }
            if (BorderStyle != BorderStyle.None) g.DrawRectangle(SystemPens.ControlDark, 0, 0, ClientSize.Width - 1, ClientSize.Height - 1);
            base.OnPaint(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            var rects = Layout_();
            for (int i = 0; i < rects.Length; i++)
                if (rects[i].Contains(e.Location)) { ItemEnter(i); return; }
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode) { case Keys.Left: case Keys.Right: case Keys.Up: case Keys.Down: case Keys.Enter: return true; }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            bool vertical = DockType == ToolbarDockType.Right;
            int dir = 0;
            if (e.KeyCode == (vertical ? Keys.Up : Keys.Left)) dir = -1;
            else if (e.KeyCode == (vertical ? Keys.Down : Keys.Right)) dir = 1;
            else if (e.KeyCode == Keys.Enter && _selected >= 0) { ItemEnter(_selected); e.Handled = true; return; }
            if (dir == 0) return;
            for (int i = _selected + dir; i >= 0 && i < _items.Count; i += dir)
                if (_items[i].Visible && _items[i].Enabled) { SelectedIndex = i; e.Handled = true; break; }
        }
        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
    }

    public class TabPage : Panel
    {
        public TabPage() { TabItem = new ToolbarItem(); }
        public ToolbarItem TabItem { get; private set; }
    }

    public class TabPageCollection : Collection<TabPage>
    {
        private readonly TabControl _owner;
        internal TabPageCollection(TabControl owner) { _owner = owner; }
        protected override void InsertItem(int index, TabPage item) { base.InsertItem(index, item); _owner.PageAdded(index, item); }
        protected override void RemoveItem(int index) { var p = this[index]; base.RemoveItem(index); _owner.PageRemoved(p); }
    }

    /// <summary>Tabs as a toolbar on top; the selected page fills the rest.</summary>
    public class TabControl : Control, ISupportInitialize
    {
        private readonly TabPageCollection _pages;
        private readonly ToolbarControl _bar = new ToolbarControl();
        private int _selected = -1;
        public TabControl()
        {
            _pages = new TabPageCollection(this);
            _bar.Dock = DockStyle.Top; _bar.Height = 28;
            _bar.ItemEntered += (s, e) => SelectedIndex = _bar.SelectedIndex;
            Controls.Add(_bar);
        }
        public TabPageCollection TabPages { get { return _pages; } }
        public event EventHandler SelectedIndexChanged;
        public Size ToolbarSize { get { return _bar.Size; } set { _bar.Height = value.Height; } }
        public void BeginInit() { }
        public void EndInit() { if (_selected < 0 && _pages.Count > 0) SelectedIndex = 0; }

        public int SelectedIndex
        {
            get { return _selected; }
            set
            {
                if (value < -1 || value >= _pages.Count) return;
                if (value == _selected) { _bar.SelectedIndex = value; return; }
                _selected = value; _bar.SelectedIndex = value;
                for (int i = 0; i < _pages.Count; i++) _pages[i].Visible = i == value;
                if (SelectedIndexChanged != null) SelectedIndexChanged(this, EventArgs.Empty);
            }
        }
        internal void PageAdded(int index, TabPage page)
        {
            _bar.Items.Insert(index, page.TabItem);
            page.Dock = DockStyle.Fill; page.Visible = index == _selected;
            Controls.Add(page); page.BringToFront();
            if (_selected < 0) SelectedIndex = 0;
        }
        internal void PageRemoved(TabPage page) { _bar.Items.Remove(page.TabItem); Controls.Remove(page); if (_selected >= _pages.Count) SelectedIndex = _pages.Count - 1; }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); _bar.Font = Font; }
        protected override void OnBackColorChanged(EventArgs e) { base.OnBackColorChanged(e); _bar.BackColor = BackColor; }
    }

    public class TouchPanel : Panel
    {
        public TouchPanel() { AutoScroll = true; }
    }

    public class TouchRadioButton : RadioButton
    {
        public Size CheckBoxSize { get; set; } = new Size(13, 13);
        public CheckState CheckState { get { return Checked ? CheckState.Checked : CheckState.Unchecked; } set { Checked = value != CheckState.Unchecked; } }
        public new HorizontalAlignment TextAlignment { get; set; }
    }

    public class TouchTextBox : TextBox
    {
        public Font DefaultTextFont { get { return Font; } set { Font = value; } }
    }

    public class TransparentLabel : Label, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public TransparentLabel() { BackColor = Color.Transparent; }
        public Alignment TextAlignment
        {
            get { return _align; }
            set
            {
                _align = value;
                string n = value.ToString();
                TextAlign = n.EndsWith("Right") ? ContentAlignment.MiddleRight : n.EndsWith("Center") ? ContentAlignment.MiddleCenter : ContentAlignment.MiddleLeft;
            }
        }
        private Alignment _align = Alignment.MiddleLeft;
    }
}
