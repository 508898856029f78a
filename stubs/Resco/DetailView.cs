// Stand-in for Resco.Controls.DetailView: a Windows Forms control that lays out its Items in rows
// (label area + text area), splits them into pages at ItemPageBreak items (each ends its page and names its tab; a hidden break hides its page), paints them
// and edits the selected text, numeric or combo item in place; items raise Clicked/Changed/GotFocus/LostFocus.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace Resco.Controls.DetailView
{
    public class ItemEventArgs : EventArgs
    {
        public ItemEventArgs() { }
        public ItemEventArgs(Item item) { this.item = item; }
        public Item item { get; set; }
    }
    public delegate void ItemEventHandler(object sender, ItemEventArgs e);

    public class PageChangeEventArgs : EventArgs
    {
        public PageChangeEventArgs(int oldPageIndex, int newPageIndex) { OldPageIndex = oldPageIndex; NewPageIndex = newPageIndex; }
        public int OldPageIndex { get; private set; }
        public int NewPageIndex { get; private set; }
        public bool Cancel { get; set; }
    }
    public delegate void PageChangeEventHandler(object sender, PageChangeEventArgs e);

    /// <summary>Which area an item's ErrorColor paints.</summary>
    public enum ErrorBackground { None, Item }

    /// <summary>One row entry of a DetailView: a label and a text/value area.</summary>
    public class Item : Component, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        public static bool ItemRuntimeAutoScale { get; set; }
        public static int ItemSpacing { get; set; }
        public static int ItemRoundedCornerSize { get; set; }

        private string _text = "";
        private object _value;
        private bool _enabled = true;
        private bool _visible = true;
        private string _label = "";

        public Item() { }
        public Item(string label) : this() { _label = label ?? ""; }

        public string Name { get; set; }
        public object Tag { get; set; }
        public DetailView Parent { get; internal set; }
        public int Index { get { return Parent == null ? -1 : Parent.Items.IndexOf(this); } }

        public virtual string Label { get { return _label; } set { _label = value ?? ""; Redraw(); } }
        public virtual string Text
        {
            get { return _text; }
            set { value = value ?? ""; if (_text == value) return; _text = value; _value = value; Redraw(); }
        }
        public virtual object Value
        {
            get { return _value ?? _text; }
            set { _value = value; _text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture); Redraw(); }
        }
        public virtual bool Enabled { get { return _enabled; } set { _enabled = value; Redraw(); } }
        public virtual bool Visible { get { return _visible; } set { if (_visible == value) return; _visible = value; Relayout(); } }

        private int _height = 16, _labelWidth = 80, _labelHeight = -1, _itemWidth = 0;   // LabelHeight -1: as high as the label font
        private bool _newLine = true;
        public int Height { get { return _height; } set { _height = value; Relayout(); } }
        public int LabelWidth { get { return _labelWidth; } set { _labelWidth = value; Relayout(); } }
        public int LabelHeight { get { return _labelHeight; } set { _labelHeight = value; Relayout(); } }
        public int ItemWidth { get { return _itemWidth; } set { _itemWidth = value; Relayout(); } }
        public bool NewLine { get { return _newLine; } set { _newLine = value; Relayout(); } }
        public VerticalAlignment LineAlign { get; set; }
        public HorizontalAlignment LabelAlignment { get; set; } = HorizontalAlignment.Right; // the library's default: the designers set Left where they want it
        public HorizontalAlignment TextAlign { get; set; }
        public ItemBorder ItemBorder { get; set; }
        public RescoItemStyle Style { get; set; }
        public RoundedCornerStyles RoundedCorner { get; set; }
        public Color ErrorColor { get; set; }
        public ErrorBackground ErrorBackground { get; set; }
        public bool AutoHeight { get; set; }
        public bool LabelAutoHeight { get; set; }

        // An item has its own default font (Tahoma 8 pt), not its view's: the program scales the view's Font and each item's fonts apart.
        private static readonly Font DefaultItemFont = new Font("Tahoma", 8f, FontStyle.Regular);
        private Font _labelFont, _textFont;
        public Font LabelFont { get { return _labelFont ?? DefaultItemFont; } set { _labelFont = value; Redraw(); } }
        public Font TextFont { get { return _textFont ?? DefaultItemFont; } set { _textFont = value; Redraw(); } }
        public Color LabelBackColor { get; set; } = Color.Transparent;
        public Color LabelForeColor { get; set; } = SystemColors.ControlText;
        public Color TextBackColor { get; set; } = Color.Transparent;
        public Color TextForeColor { get; set; } = SystemColors.ControlText;

        public event ItemEventHandler Clicked;
        public event ItemEventHandler LabelClicked;
        public event ItemEventHandler Changed;
        public new event ItemEventHandler GotFocus;
        public new event ItemEventHandler LostFocus;

        public virtual void OnClicked(object sender, ItemEventArgs e) { if (Clicked != null) Clicked(sender, e); }
        public virtual void OnLabelClicked(object sender, ItemEventArgs e) { if (LabelClicked != null) LabelClicked(sender, e); }
        public virtual void OnChanged(object sender, ItemEventArgs e)
        {
            if (Changed != null) Changed(sender, e);
            if (Parent != null) Parent.RaiseItemChanged(this);
        }
        public virtual void OnGotFocus(object sender, ItemEventArgs e) { if (GotFocus != null) GotFocus(sender, e); }
        public virtual void OnLostFocus(object sender, ItemEventArgs e) { if (LostFocus != null) LostFocus(sender, e); }

        public void SetFocus(bool scrollIntoView) { SetFocus(); }

        /// <summary>Selects the item in its DetailView (switching to its page) and focuses the view.</summary>
        public void SetFocus()
        {
            if (Parent == null) return;
            Parent.ShowItem(this);
            Parent.SelectedItem = this;
            if (!Parent.ContainsFocus) Parent.Focus();
            Parent.FocusEditor();
        }

        internal void Redraw() { if (Parent != null) Parent.Invalidate(); }
        /// <summary>A value set by code while the item is edited in place shows in the editor at once.</summary>
        protected void SyncIfEditing() { if (Parent != null && Parent.SelectedItem == this && !Parent.Committing) Parent.SyncEditor(); }
        internal void Relayout() { if (Parent != null) Parent.PerformItemLayout(); }

        /// <summary>True for items that can take the selection.</summary>
        internal virtual bool Selectable { get { return Enabled && ItemBorder != ItemBorder.None; } }
        internal virtual bool IsPageBreak { get { return false; } }
        /// <summary>The in-place editor, or null where the item is not edited in place.</summary>
        internal virtual Control GetEditor(DetailView view) { return null; }
        internal virtual void EditorToItem(Control editor) { }
        internal virtual void ItemToEditor(Control editor) { }
        internal virtual string DisplayText { get { return Text; } }

        protected static StringAlignment ToAlign(HorizontalAlignment a)
        {
            return a == HorizontalAlignment.Center ? StringAlignment.Center : a == HorizontalAlignment.Right ? StringAlignment.Far : StringAlignment.Near;
        }
        protected StringAlignment LineAlignment
        {
            get
            {
                switch (LineAlign)
                {
                    case VerticalAlignment.Top: case VerticalAlignment.Near: return StringAlignment.Near;
                    case VerticalAlignment.Bottom: return StringAlignment.Far;
                    default: return StringAlignment.Center;
                }
            }
        }
        protected Color CurrentForeColor(Color color)
        {
            return (Enabled && (Parent == null || Parent.Enabled)) ? color : (Parent != null ? Parent.DisabledForeColor : SystemColors.GrayText);
        }

        protected virtual void DrawItemLabelArea(Graphics gr, Rectangle labelBounds)
        {
            if (labelBounds.Width <= 0 || labelBounds.Height <= 0 || Label.Length == 0 && LabelBackColor.A == 0) return;
            if (LabelBackColor.A != 0) using (var b = new SolidBrush(LabelBackColor)) gr.FillRectangle(b, labelBounds);
            using (var b = new SolidBrush(CurrentForeColor(LabelForeColor)))
            using (var f = new StringFormat { Alignment = ToAlign(LabelAlignment), LineAlignment = LineAlignment, FormatFlags = StringFormatFlags.NoWrap, HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.None })
                gr.DrawString(Label, LabelFont, b, labelBounds, f);
        }

        protected virtual void DrawItemTextArea(Graphics gr, ref Rectangle textBounds)
        {
            if (textBounds.Width <= 0 || textBounds.Height <= 0) return;
            if (TextBackColor.A != 0) using (var b = new SolidBrush(TextBackColor)) gr.FillRectangle(b, textBounds);
            string t = DisplayText;
            if (!string.IsNullOrEmpty(t))
                using (var b = new SolidBrush(CurrentForeColor(TextForeColor)))
                using (var f = new StringFormat { Alignment = ToAlign(TextAlign), LineAlignment = LineAlignment, FormatFlags = textBounds.Height >= 2 * TextFont.Height ? 0 : StringFormatFlags.NoWrap, Trimming = StringTrimming.EllipsisCharacter })
                    gr.DrawString(t, TextFont, b, textBounds, f); // a text area of two lines or more wraps its text
            if (ItemBorder != ItemBorder.None && ItemBorder != ItemBorder.Empty)
                using (var p = new Pen(Enabled ? SystemColors.ControlDark : SystemColors.ControlLight))
                {
                    if (ItemBorder == ItemBorder.Bottom || ItemBorder == ItemBorder.BottomLine || ItemBorder == ItemBorder.FullLine)
                        gr.DrawLine(p, textBounds.Left, textBounds.Bottom - 1, textBounds.Right - 1, textBounds.Bottom - 1);
                    else
                        gr.DrawRectangle(p, textBounds.X, textBounds.Y, textBounds.Width - 1, textBounds.Height - 1);
                }
        }

        internal void Paint(Graphics g, Rectangle labelBounds, Rectangle textBounds, bool selected)
        {
            DrawItemLabelArea(g, labelBounds);
            if (selected && Selectable)
                using (var b = new SolidBrush(Color.FromArgb(60, SystemColors.Highlight))) g.FillRectangle(b, textBounds);
            DrawItemTextArea(g, ref textBounds);
        }
    }

    /// <summary>Ends a page; its Text (or Label), in its TextFont, is that page's tab caption.</summary>
    public class ItemPageBreak : Item
    {
        public ItemPageBreak() { ItemBorder = ItemBorder.None; }
        internal override bool IsPageBreak { get { return true; } }
        internal override bool Selectable { get { return false; } }
        internal string Caption { get { return string.IsNullOrEmpty(Text) ? Label : Text; } }
    }

    /// <summary>Item with a clickable text (link or button look).</summary>
    public class ItemLink : ItemTextBox
    {
        internal override Control GetEditor(DetailView view) { return null; }
        public static int LinkWidth { get; set; }
        /// <summary>Drawn as a button instead of a link.</summary>
        public bool ButtonLike { get; set; }
        internal override bool Selectable { get { return Enabled; } }
        public ItemLink() { TextForeColor = Color.Blue; }
        protected override void DrawItemTextArea(Graphics gr, ref Rectangle textBounds)
        {
            if (ButtonLike && textBounds.Width > 0 && textBounds.Height > 0)
                ControlPaint.DrawButton(gr, textBounds, Enabled ? ButtonState.Normal : ButtonState.Inactive);
            if (!string.IsNullOrEmpty(DisplayText))
                using (var b = new SolidBrush(CurrentForeColor(TextForeColor)))
                using (var f = new StringFormat { Alignment = ButtonLike ? StringAlignment.Center : ToAlign(TextAlign), LineAlignment = LineAlignment, FormatFlags = StringFormatFlags.NoWrap, HotkeyPrefix = System.Drawing.Text.HotkeyPrefix.Show })
                using (var font = ButtonLike ? null : new Font(TextFont, TextFont.Style | FontStyle.Underline))
                    gr.DrawString(DisplayText, font ?? TextFont, b, textBounds, f);
        }
    }

    public class ItemTextBox : Item
    {
        /// <summary>While edited in place, the text typed so far.</summary>
        public override string Text
        {
            get { return (Parent != null ? Parent.LiveEditorText(this) : null) ?? base.Text; }
            set { base.Text = value; SyncIfEditing(); }
        }
        public override object Value { get { return Text; } set { Text = value == null ? "" : Convert.ToString(value, CultureInfo.CurrentCulture); } }
        public bool ReadOnly { get; set; }
        public bool WordWrap { get; set; }
        public bool MultiLine { get; set; }
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }
        public int MaxLength { get; set; }
        internal override Control GetEditor(DetailView view) { return ReadOnly ? null : view.TextEditor; }
        internal override void ItemToEditor(Control editor)
        {
            var tb = (TextBox)editor; tb.Text = Text; tb.TextAlign = TextAlign; tb.Font = TextFont;
            tb.SelectionStart = Math.Min(SelectionStart, tb.TextLength); tb.SelectionLength = Math.Max(0, Math.Min(SelectionLength, tb.TextLength - tb.SelectionStart));
        }
        internal override void EditorToItem(Control editor)
        {
            var tb = (TextBox)editor;
            SelectionStart = tb.SelectionStart; SelectionLength = tb.SelectionLength;
            if (tb.Text != Text) { Text = tb.Text; OnChanged(this, new ItemEventArgs(this)); }
        }
    }

    /// <summary>Numeric entry: Value is a decimal (or nothing while empty), shown with DisplayFormat.</summary>
    public class ItemNumeric : Item
    {
        private decimal? _number;
        public bool ReadOnly { get; set; }
        public int SelectionStart { get; set; }
        public int SelectionLength { get; set; }
        public int DecimalPlaces { get; set; }
        public string DisplayFormat { get; set; } = "";
        public decimal Increment { get; set; } = 1;
        public decimal Maximum { get; set; } = 100;
        public decimal Minimum { get; set; } = 0;
        public string NoneText { get; set; } = "";
        public bool AllowNoneValue { get; set; }
        public bool ShowArrows { get; set; }
        /// <summary>When set, a value outside Minimum..Maximum typed in is moved to the nearest limit.</summary>
        public bool AutoCorrectValue { get; set; }
        /// <summary>The number shown (0 while empty).</summary>
        public decimal NumericValue { get { return _number ?? 0m; } set { Value = value; } }
        public bool AutoUpdateValue { get; set; } = true;
        public Resco.Controls.NumericUpDown.UpDownAlignment UpDownAlign { get; set; }
        public int UpDownWidth { get; set; }

        public override object Value
        {
            get
            {
                string live = Parent != null ? Parent.LiveEditorText(this) : null;
                decimal d;
                if (live != null && live.Trim().Length == 0) return null;
                if (live != null && decimal.TryParse(live.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out d)) return d;
                return _number;
            }
            set
            {
                decimal d;
                if (value == null || value is DBNull || (value is string && !decimal.TryParse((string)value, NumberStyles.Float, CultureInfo.CurrentCulture, out d))) _number = null;
                else
                {
                    try { _number = Convert.ToDecimal(value, CultureInfo.CurrentCulture); }
                    catch (OverflowException) { _number = null; }
                }
                Redraw();
                SyncIfEditing();
            }
        }
        public override string Text
        {
            get { return (Parent != null ? Parent.LiveEditorText(this) : null) ?? Format(_number); }
            set { Value = string.IsNullOrEmpty(value) ? null : value; }
        }
        internal string Format(decimal? n)
        {
            if (n == null) return NoneText ?? "";
            if (!string.IsNullOrEmpty(DisplayFormat))
                try { return string.Format(CultureInfo.CurrentCulture, DisplayFormat, n.Value); } catch (FormatException) { }
            return n.Value.ToString("F" + Math.Max(0, DecimalPlaces), CultureInfo.CurrentCulture);
        }
        internal override Control GetEditor(DetailView view) { return ReadOnly ? null : view.TextEditor; }
        internal override void ItemToEditor(Control editor)
        {
            var tb = (TextBox)editor; tb.Text = _number == null ? "" : Format(_number); tb.TextAlign = TextAlign; tb.Font = TextFont;
            tb.SelectionStart = Math.Min(SelectionStart, tb.TextLength); tb.SelectionLength = Math.Max(0, Math.Min(SelectionLength, tb.TextLength - tb.SelectionStart));
        }
        internal override void EditorToItem(Control editor)
        {
            var tb = (TextBox)editor;
            SelectionStart = tb.SelectionStart; SelectionLength = tb.SelectionLength;
            string shown = _number == null ? "" : Format(_number);
            if (tb.Text == shown) return;
            decimal d;
            decimal? n = null;
            if (decimal.TryParse(tb.Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out d)) n = d;
            else if (tb.Text.Trim().Length > 0) { tb.Text = shown; return; }
            if (n != null && AutoCorrectValue && Maximum > Minimum) n = Math.Max(Minimum, Math.Min(Maximum, n.Value));
            if (n != _number) { _number = n; Redraw(); OnChanged(this, new ItemEventArgs(this)); }
        }
    }

    public class ItemCheckBox : Item
    {
        private bool _checked;
        public bool Checked
        {
            get { return _checked; }
            set { if (_checked == value) return; _checked = value; Redraw(); OnChanged(this, new ItemEventArgs(this)); }
        }
        public bool ThreeState { get; set; }
        public bool FitToHeight { get; set; }
        public bool QuickChange { get; set; }
        public override object Value { get { return _checked; } set { Checked = Convert.ToBoolean(value); } }
        internal override bool Selectable { get { return Enabled; } }
        internal override string DisplayText { get { return Text; } }
        protected override void DrawItemTextArea(Graphics gr, ref Rectangle textBounds)
        {
            int s = Math.Min(13, Math.Max(8, textBounds.Height - 2));
            var box = new Rectangle(textBounds.X + 1, textBounds.Y + (textBounds.Height - s) / 2, s, s);
            ControlPaint.DrawCheckBox(gr, box, (_checked ? ButtonState.Checked : ButtonState.Normal) | (Enabled ? 0 : ButtonState.Inactive));
            var rest = new Rectangle(box.Right + 3, textBounds.Y, Math.Max(0, textBounds.Right - box.Right - 3), textBounds.Height);
            if (!string.IsNullOrEmpty(Text))
                using (var b = new SolidBrush(CurrentForeColor(TextForeColor)))
                using (var f = new StringFormat { LineAlignment = StringAlignment.Center, FormatFlags = StringFormatFlags.NoWrap })
                    gr.DrawString(Text, TextFont, b, rest, f);
        }
    }

    /// <summary>Combo item; its choices are Items (or StringData), the choice is SelectedIndex/SelectedItem.</summary>
    public class ItemComboBox : Item
    {
        private int _selectedIndex = -1;
        private readonly ArrayList _items = new ArrayList();
        public ItemComboBox() { }

        /// <summary>The choices (a copy; Add and Clear change them).</summary>
        public object[] Items { get { return _items.ToArray(); } }
        public string[] StringData
        {
            get { var a = new string[_items.Count]; for (int i = 0; i < a.Length; i++) a[i] = Convert.ToString(_items[i]); return a; }
            set { _items.Clear(); if (value != null) _items.AddRange(value); TakePendingIndex(); Redraw(); }
        }
        public string DataSourceName { get; set; }
        public RescoComboBoxStyle DropDownStyle { get; set; } = RescoComboBoxStyle.DropDownList;

        public int SelectedIndex
        {
            get { return _selectedIndex < _items.Count ? _selectedIndex : -1; }
            set
            {
                if (value < -1) throw new ArgumentOutOfRangeException("value");
                if (value == _selectedIndex) return;
                _selectedIndex = value;
                // an index beyond the choices waits for them (designers set it before StringData)
                if (value >= _items.Count) return;
                base.Text = value < 0 ? "" : Convert.ToString(_items[value]);
                if (Parent != null && Parent.SelectedItem == this && Parent.ComboEditor.SelectedIndex != value) Parent.SyncEditor();
                Redraw();
                OnChanged(this, new ItemEventArgs(this));
            }
        }
        public object SelectedItem
        {
            get { int i = SelectedIndex; return i < 0 ? null : _items[i]; }
            set { SelectedIndex = value == null ? -1 : _items.IndexOf(value); }
        }
        public override string Text
        {
            get { int i = SelectedIndex; return i >= 0 ? Convert.ToString(_items[i]) : base.Text; }
            set
            {
                int i = _items.IndexOf(value);
                if (i < 0) for (int k = 0; k < _items.Count; k++) if (Convert.ToString(_items[k]) == value) { i = k; break; }
                if (i >= 0) SelectedIndex = i;
                else if (DropDownStyle == RescoComboBoxStyle.DropDown) { _selectedIndex = -1; base.Text = value; OnChanged(this, new ItemEventArgs(this)); }
            }
        }
        public override object Value { get { return SelectedItem; } set { SelectedItem = value; } }
        private void TakePendingIndex()
        {
            if (_selectedIndex >= 0 && _selectedIndex < _items.Count) base.Text = Convert.ToString(_items[_selectedIndex]);
        }
        public void Add(object item) { _items.Add(item); TakePendingIndex(); if (Parent != null && Parent.SelectedItem == this) Parent.SyncEditor(); }
        public void Clear() { _items.Clear(); _selectedIndex = -1; base.Text = ""; Redraw(); }

        private bool _droppedDown;
        public bool DroppedDown
        {
            get { return _droppedDown && Parent != null && Parent.ComboEditor.Visible && Parent.ComboEditor.DroppedDown; }
            set
            {
                _droppedDown = value;
                if (Parent == null) return;
                if (value && Parent.SelectedItem != this) SetFocus();
                if (Parent.SelectedItem == this && Parent.ComboEditor.Visible) Parent.ComboEditor.DroppedDown = value;
            }
        }
        internal override bool Selectable { get { return Enabled; } }
        internal override Control GetEditor(DetailView view) { return DropDownStyle == RescoComboBoxStyle.ReadOnly ? null : view.ComboEditor; }
        internal override void ItemToEditor(Control editor)
        {
            var cb = (DVComboBox)editor;
            cb.Syncing = true;
            cb.DropDownStyle = DropDownStyle == RescoComboBoxStyle.DropDown ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
            cb.Font = TextFont;
            cb.Items.Clear();
            foreach (var o in _items) cb.Items.Add(o);
            cb.SelectedIndex = SelectedIndex;
            if (SelectedIndex < 0 && cb.DropDownStyle == ComboBoxStyle.DropDown) cb.Text = Text;
            cb.Syncing = false;
        }
        internal override void EditorToItem(Control editor)
        {
            var cb = (DVComboBox)editor;
            if (cb.SelectedIndex != SelectedIndex && cb.SelectedIndex >= 0) SelectedIndex = cb.SelectedIndex;
            else if (cb.DropDownStyle == ComboBoxStyle.DropDown && cb.SelectedIndex < 0 && cb.Text != Text) Text = cb.Text;
        }
        protected override void DrawItemTextArea(Graphics gr, ref Rectangle textBounds)
        {
            base.DrawItemTextArea(gr, ref textBounds);
            if (Enabled && textBounds.Width > 14)
            {
                int s = Math.Min(12, textBounds.Height - 2);
                var r = new Rectangle(textBounds.Right - s - 2, textBounds.Y + (textBounds.Height - s) / 2, s, s);
                ControlPaint.DrawComboButton(gr, r, ButtonState.Flat);
            }
        }
    }

    /// <summary>In-place text editor of a DetailView.</summary>
    public class DVTextBox : TextBox
    {
        public DVTextBox() { BorderStyle = BorderStyle.FixedSingle; Visible = false; }
    }

    /// <summary>In-place combo editor of a DetailView.</summary>
    public class DVComboBox : ComboBox
    {
        internal bool Syncing;
        public DVComboBox() { Visible = false; }
        /// <summary>When True, Enter opens the list; when False, Enter moves on.</summary>
        public bool EnableEnterKeyDropDown { get; set; } = true;
    }

    /// <summary>A page of a DetailView: the items after the previous ItemPageBreak up to its own.</summary>
    public class Page
    {
        private readonly DetailView _view;
        internal Page(DetailView view, ItemPageBreak pagingItem, int firstIndex, int count, int index)
        {
            _view = view; PagingItem = pagingItem; FirstIndex = firstIndex; Count = count; PageIndex = index;
        }
        public ItemPageBreak PagingItem { get; private set; }
        public int FirstIndex { get; private set; }
        public int Count { get; private set; }
        internal int PageIndex { get; private set; }
        public Item this[int index] { get { return _view.Items[FirstIndex + index]; } }
        public string Text { get { return PagingItem.Caption; } set { PagingItem.Text = value; } }
        public bool IsCurrent { get { return _view.CurrentPageIndex == PageIndex; } }
        public void Show() { _view.CurrentPageIndex = PageIndex; }
    }

    public class PageCollection : ReadOnlyCollection<Page>
    {
        internal PageCollection(IList<Page> pages) : base(pages) { }
    }

    public class ItemCollection : Collection<Item>
    {
        private readonly DetailView _view;
        internal ItemCollection(DetailView view) { _view = view; }
        public Item this[string name] { get { foreach (var i in this) if (i.Name == name) return i; return null; } }
        public void AddRange(Item[] items) { foreach (var i in items) Add(i); }
        protected override void InsertItem(int index, Item item) { base.InsertItem(index, item); item.Parent = _view; _view.PerformItemLayout(); }
        protected override void SetItem(int index, Item item) { this[index].Parent = null; base.SetItem(index, item); item.Parent = _view; _view.PerformItemLayout(); }
        protected override void RemoveItem(int index)
        {
            var it = this[index];
            if (_view.SelectedItem == it) _view.SelectedItem = null;
            it.Parent = null; base.RemoveItem(index); _view.PerformItemLayout();
        }
        protected override void ClearItems()
        {
            _view.SelectedItem = null;
            foreach (var i in this) i.Parent = null;
            base.ClearItems(); _view.PerformItemLayout();
        }
    }

    public class DetailView : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private readonly ItemCollection _items;
        private List<Page> _pages = new List<Page>();
        private readonly Dictionary<Item, Rectangle> _bounds = new Dictionary<Item, Rectangle>();
        private int _currentPage;
        private Item _selected;
        private int _scroll;
        private int _contentHeight;
        private int _redrawSuspended;
        private readonly VScrollBar _vbar = new VScrollBar();
        private bool _vbarShown, _probing;
        internal readonly DVTextBox TextEditor = new DVTextBox();
        internal readonly DVComboBox ComboEditor = new DVComboBox();
        private Control _editor;

        public DetailView()
        {
            _items = new ItemCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            _vbar.Visible = false;
            _vbar.Scroll += (s, e) => { _scroll = _vbar.Value; PerformItemLayout(); };
            Controls.Add(_vbar);
            Controls.Add(TextEditor);
            Controls.Add(ComboEditor);
            foreach (Control c in new Control[] { TextEditor, ComboEditor })
            {
                c.KeyDown += Editor_KeyDown;
                c.KeyUp += (s, e) => OnKeyUp(e);
                c.KeyPress += (s, e) => { OnKeyPress(e); };
                c.Leave += (s, e) => CommitEditor();
                c.MouseDown += (s, e) => OnClick(EventArgs.Empty);
            }
            TextEditor.TextChanged += (s, e) => { if (_selected != null && _editor == TextEditor && !_syncing) { /* committed on leave/Enter */ } };
            ComboEditor.SelectedIndexChanged += (s, e) => { if (!ComboEditor.Syncing && _selected != null && _editor == ComboEditor) CommitEditor(); };
        }

        public ItemCollection Items { get { return _items; } }
        public PageCollection Pages { get { return new PageCollection(_pages); } }
        public Page CurrentPage { get { return _currentPage < _pages.Count ? _pages[_currentPage] : null; } set { if (value != null) CurrentPageIndex = value.PageIndex; } }

        public event PageChangeEventHandler PageChanging;
        public event EventHandler PageChanged;
        public event ItemEventHandler ItemGotFocus;
        public event ItemEventHandler ItemLostFocus;
        public event ItemEventHandler ItemClick;
        public event ItemEventHandler ItemChanged;

        public Resco.Controls.DetailView.GradientColor GradientBackColor { get; set; }
        public bool UseGradient { get; set; }
        public int ScrollbarWidth { get; set; } = 13;
        public bool EnableDesignTimeCustomItems { get; set; }
        public Color DisabledForeColor { get; set; } = SystemColors.GrayText;
        public int SeparatorWidth { get; set; }
        public RescoPageStyle PagingStyle { get; set; } = RescoPageStyle.Tabs;
        public int PagerHeight { get; set; } = 20;
        public bool PagesNoPrefix { get; set; } = true;
        public int LabelWidth { get; set; } = 80;
        /// <summary>The page tabs lie along the bottom unless set otherwise.</summary>
        public RescoPagesLocation PagesLocation { get; set; } = RescoPagesLocation.Bottom;
        public bool UseClickVisualize { get; set; }
        public RescoBorderStyle BorderStyle { get; set; }
        public bool TouchScrolling { get; set; }
        public AutoValidate AutoValidate { get; set; }
        public int PageCount { get { return Math.Max(1, _pages.Count); } }
        public new bool Focused { get { return base.Focused || ContainsFocus; } }

        internal void RaiseItemChanged(Item item) { if (ItemChanged != null) ItemChanged(this, new ItemEventArgs(item)); }

        public int CurrentPageIndex
        {
            get { return _currentPage; }
            set
            {
                if (value < 0 || value >= Math.Max(1, _pages.Count) || value == _currentPage || _pages.Count > 0 && !_pages[value].PagingItem.Visible) return;
                var e = new PageChangeEventArgs(_currentPage, value);
                OnPageChanging(e);
                if (e.Cancel) return;
                SelectedItem = null;
                _currentPage = value; _scroll = 0;
                PerformItemLayout();
                OnPageChanged(EventArgs.Empty);
            }
        }

        protected virtual void OnPageChanging(PageChangeEventArgs e) { if (PageChanging != null) PageChanging(this, e); }
        protected virtual void OnPageChanged(EventArgs e) { if (PageChanged != null) PageChanged(this, e); }

        public Item SelectedItem
        {
            get { return _selected; }
            set
            {
                if (value == _selected) return;
                var old = _selected;
                if (old != null)
                {
                    CommitEditor();
                    HideEditor();
                    _selected = null;
                    old.OnLostFocus(old, new ItemEventArgs(old));
                    if (ItemLostFocus != null) ItemLostFocus(this, new ItemEventArgs(old));
                }
                if (value != null) ShowItem(value);
                _selected = value;
                if (value != null)
                {
                    EnsureVisible(value);
                    ShowEditor();
                    value.OnGotFocus(value, new ItemEventArgs(value));
                    if (ItemGotFocus != null) ItemGotFocus(this, new ItemEventArgs(value));
                }
                Invalidate();
            }
        }

        public void SuspendRedraw() { _redrawSuspended++; }
        public void ResumeRedraw() { if (_redrawSuspended > 0) _redrawSuspended--; if (_redrawSuspended == 0) PerformItemLayout(); }
        public void UpdateControl() { SyncEditor(); PerformItemLayout(); }

        public Rectangle GetItemBounds(Item item)
        {
            Rectangle r;
            if (_bounds.TryGetValue(item, out r) || _redrawSuspended > 0) return r;
            // an item of another page: where that page shows it (that page laid out for the moment, then the current one again)
            int i = _items.IndexOf(item), p = _pages.FindIndex(pg => i >= pg.FirstIndex && i < pg.FirstIndex + pg.Count);
            if (p < 0 || p == _currentPage) return r;
            int cur = _currentPage, scroll = _scroll; var sel = _selected;
            _currentPage = p; _scroll = 0; _selected = null; PerformItemLayout();
            _bounds.TryGetValue(item, out r);
            _currentPage = cur; _scroll = scroll; _selected = sel; PerformItemLayout();
            return r;
        }

        public ItemEventArgs GetItemAtPoint(Point p)
        {
            foreach (var kv in _bounds) if (kv.Value.Contains(p)) return new ItemEventArgs(kv.Key);
            return new ItemEventArgs(null);
        }

        public Control GetControl(Type type)
        {
            if (type.IsInstanceOfType(ComboEditor)) return ComboEditor;
            if (type.IsInstanceOfType(TextEditor)) return TextEditor;
            return null;
        }

        /// <summary>Switches to the page holding the item.</summary>
        internal void ShowItem(Item item)
        {
            int idx = _items.IndexOf(item);
            for (int p = 0; p < _pages.Count; p++)
                if (idx >= _pages[p].FirstIndex && idx < _pages[p].FirstIndex + _pages[p].Count && p != _currentPage) { CurrentPageIndex = p; break; }
        }

        private bool _syncing;
        internal void SyncEditor()
        {
            if (_editor != null && _selected != null) { _syncing = true; _selected.ItemToEditor(_editor); _syncing = false; }
        }
        internal void FocusEditor() { if (_editor != null && _editor.Visible) _editor.Focus(); }

        private void ShowEditor()
        {
            var ed = _selected.GetEditor(this);
            if (ed == null || !_selected.Enabled) return;
            Rectangle r;
            if (!_textBounds.TryGetValue(_selected, out r)) return;
            _editor = ed;
            SyncEditor();
            PlaceEditor(ed, r);
            ed.Visible = true;
            ed.BringToFront();
            if (ContainsFocus) ed.Focus();
        }
        /// <summary>An editor of one line (its height set by its font) sits in the middle of the text area, over the item's text.</summary>
        private static void PlaceEditor(Control ed, Rectangle r)
        {
            ed.Bounds = r;
            if (ed.Height < r.Height) ed.Top = r.Y + (r.Height - ed.Height) / 2;
        }
        private void HideEditor()
        {
            if (_editor == null) return;
            var ed = _editor; _editor = null;
            bool hadFocus = ed.ContainsFocus;
            if (ed == ComboEditor) ComboEditor.DroppedDown = false;
            ed.Visible = false;
            if (hadFocus) Focus();
        }
        internal bool Committing;
        private void CommitEditor()
        {
            if (_editor == null || _selected == null || _syncing || Committing) return;
            Committing = true;
            try { _selected.EditorToItem(_editor); } finally { Committing = false; }
        }

        /// <summary>The text in the in-place text editor while <paramref name="item"/> is edited, else null.</summary>
        internal string LiveEditorText(Item item)
        {
            return _editor == TextEditor && _selected == item && !_syncing && !Committing ? TextEditor.Text : null;
        }

        private void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Enter && sender == ComboEditor && ComboEditor.DroppedDown) return;
            if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Up || e.KeyCode == Keys.Down && !(sender == ComboEditor && e.Alt)) CommitEditor();
            OnKeyDown(e);
            if (e.Handled) e.SuppressKeyPress = true;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            switch (e.KeyCode)
            {
                case Keys.Up: e.Handled = MoveSelection(-1); break;
                case Keys.Down: e.Handled = MoveSelection(1); break;
                case Keys.Enter:
                    if (_selected is ItemLink) { _selected.OnClicked(_selected, new ItemEventArgs(_selected)); e.Handled = true; }
                    else if (_selected is ItemCheckBox) { ((ItemCheckBox)_selected).Checked = !((ItemCheckBox)_selected).Checked; e.Handled = true; }
                    else if (_selected != null) { CommitEditor(); e.Handled = MoveSelection(1); }
                    break;
                case Keys.Left:
                case Keys.Right:
                    if (_editor == null && _pages.Count > 1 && _selected == null) { CurrentPageIndex = _currentPage + (e.KeyCode == Keys.Left ? -1 : 1); e.Handled = true; }
                    break;
            }
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode) { case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Enter: return true; }
            return base.IsInputKey(keyData);
        }

        /// <summary>Moves the selection to the next/previous selectable item of the current page.</summary>
        private bool MoveSelection(int dir)
        {
            var list = PageItems();
            int i = _selected == null ? (dir > 0 ? -1 : list.Count) : list.IndexOf(_selected);
            for (i += dir; i >= 0 && i < list.Count; i += dir)
                if (list[i].Visible && list[i].Selectable) { list[i].SetFocus(); return true; }
            return false;
        }

        private List<Item> PageItems()
        {
            var res = new List<Item>();
            if (_pages.Count == 0) { foreach (var i in _items) if (!i.IsPageBreak) res.Add(i); return res; }
            var p = _pages[Math.Min(_currentPage, _pages.Count - 1)];
            for (int k = p.FirstIndex; k < p.FirstIndex + p.Count; k++) if (!_items[k].IsPageBreak) res.Add(_items[k]);
            return res;
        }

        private readonly Dictionary<Item, Rectangle> _labelBounds = new Dictionary<Item, Rectangle>();
        private readonly Dictionary<Item, Rectangle> _textBounds = new Dictionary<Item, Rectangle>();
        private readonly List<Rectangle> _tabs = new List<Rectangle>();

        /// <summary>A page whose break is hidden has no tab and cannot be shown.</summary>
        private int TabHeight { get { return _pages.FindAll(p => p.PagingItem.Visible).Count > 1 && PagingStyle != RescoPageStyle.None ? Math.Max(16, PagerHeight) : 0; } }
        /// <summary>The band the items show in: below the page tabs, or above them when they are at the bottom.</summary>
        private int ItemsTop { get { return PagesLocation == RescoPagesLocation.Bottom ? 0 : TabHeight; } }
        private int ItemsBottom { get { return ClientSize.Height - (PagesLocation == RescoPagesLocation.Bottom ? TabHeight : 0); } }

        /// <summary>An item of height 0 with neither label nor text (a picture drawn where it says) takes no room.</summary>
        private static bool Empty(Item it) { return it.Height == 0 && it.Label.Length == 0 && it.Text.Length == 0; }

        internal void PerformItemLayout()
        {
            // pages
            _pages = new List<Page>();
            int start = 0;
            for (int i = 0; i < _items.Count; i++)
                if (_items[i].IsPageBreak) { _pages.Add(new Page(this, (ItemPageBreak)_items[i], start, i + 1 - start, _pages.Count)); start = i + 1; }
            if (_pages.Count > 0 && start < _items.Count) _pages.Add(new Page(this, new ItemPageBreak(), start, _items.Count - start, _pages.Count));
            if (_currentPage >= _pages.Count) _currentPage = 0;
            if (_redrawSuspended > 0) return;

            _bounds.Clear(); _labelBounds.Clear(); _textBounds.Clear();
            int top = ItemsTop;
            if (ScrollbarWidth > 0) _vbar.Width = ScrollbarWidth;
            int width = ClientSize.Width - (_vbarShown ? _vbar.Width : 0);
            // rows: an item on a new line starts one, the others stay beside it (what passes the right edge is cut off);
            // the items of no fixed width (ItemWidth 0) share what the row's fixed widths leave
            var rows = new List<List<Item>>();
            foreach (var it in PageItems())
            {
                if (!it.Visible) continue;
                if (rows.Count == 0 || it.NewLine) rows.Add(new List<Item>());
                rows[rows.Count - 1].Add(it);
            }
            var share = new Dictionary<Item, int>();
            foreach (var row in rows)
            {
                var auto = row.FindAll(i => i.ItemWidth <= 0 && !Empty(i));
                int rest = width;
                foreach (var i in row) if (i.ItemWidth > 0) rest -= i.ItemWidth;
                rest = Math.Max(0, rest);
                for (int k = 0; k < auto.Count; k++) share[auto[k]] = k < auto.Count - 1 ? rest / auto.Count : rest - (auto.Count - 1) * (rest / auto.Count);
            }
            int x = 0, y = top - _scroll, rowH = 0;
            foreach (var row in rows)
            foreach (var it in row)
            {
                if (it == row[0]) { y += rowH; x = 0; rowH = 0; }
                // an item of height 0 with a label and no text has no text row: its label is the item, across it
                bool labelOnly = it.Height == 0 && it.Label.Length > 0 && it.Text.Length == 0;
                // the label above the text: LabelTop, or the Label style given a LabelHeight (0: no label row, the text across the item)
                bool labelTop = it.Style == RescoItemStyle.LabelTop || it.Style == RescoItemStyle.Label && it.LabelHeight >= 0;
                int lh = it.Label.Length > 0 ? (it.LabelHeight >= 0 ? it.LabelHeight : it.LabelFont.Height) : 0;
                int h = it.Height > 0 ? it.Height : labelOnly && it.LabelHeight > 0 ? it.LabelHeight
                    : Empty(it) ? 0
                    : Math.Max(it.TextFont.Height, it.Label.Length > 0 && (labelOnly || !labelTop) ? it.LabelFont.Height : 0) + 4;
                if (labelTop && !labelOnly) h += lh;
                int w = it.ItemWidth > 0 ? it.ItemWidth : share.ContainsKey(it) ? share[it] : 0;
                var r = new Rectangle(x, y, Math.Max(0, Math.Min(w, width - x)), h);
                _bounds[it] = r;
                Rectangle lb, tb;
                int lw = it.LabelWidth < 0 ? LabelWidth : it.LabelWidth; // -1: the view's label width
                if (labelOnly || it.Style == RescoItemStyle.Header && it.Label.Length > 0 && it.Text.Length == 0) { lb = r; tb = Rectangle.Empty; }
                else if (it.Style == RescoItemStyle.Header && it.Label.Length == 0) { lb = Rectangle.Empty; tb = r; }
                else if (labelTop)
                {
                    lb = new Rectangle(r.X, r.Y, r.Width, lh); tb = new Rectangle(r.X, r.Y + lh, r.Width, r.Height - lh);
                }
                else if (it.Style == RescoItemStyle.LabelRightOfControl)
                {
                    tb = new Rectangle(r.X, r.Y, Math.Max(0, r.Width - lw), r.Height); lb = new Rectangle(tb.Right, r.Y, Math.Min(lw, r.Width), r.Height);
                }
                else
                {
                    lb = new Rectangle(r.X, r.Y, Math.Min(lw, r.Width), r.Height); tb = new Rectangle(lb.Right, r.Y, Math.Max(0, r.Width - lb.Width), r.Height);
                }
                _labelBounds[it] = lb; _textBounds[it] = Rectangle.Inflate(tb, -1, -1);
                x += w; rowH = Math.Max(rowH, h);
            }
            _contentHeight = y + rowH + _scroll - top;
            int avail = ClientSize.Height - TabHeight;
            bool need = _contentHeight > avail && avail > 0 && ScrollbarWidth != 0;
            if (need != _vbarShown) { _vbarShown = need; _vbar.Visible = need; if (!need) _scroll = 0; PerformItemLayout(); return; }
            if (need && _vbarShown && !_probing)
            {
                // the bar stays only while the content needs it at full width (beside the bar its rows may wrap)
                _probing = true; _vbarShown = false; PerformItemLayout(); _probing = false;
                if (!_vbarShown) { _vbar.Visible = false; _scroll = 0; PerformItemLayout(); }
                return;
            }
            if (need) { _vbar.Maximum = _contentHeight; _vbar.LargeChange = Math.Max(1, avail); _vbar.Value = Math.Min(_scroll, Math.Max(0, _contentHeight - avail)); _vbar.Bounds = new Rectangle(ClientSize.Width - _vbar.Width, ItemsTop, _vbar.Width, avail); }
            if (_editor != null && _selected != null)
            {
                Rectangle r;
                if (_textBounds.TryGetValue(_selected, out r) && r.Bottom > ItemsTop && r.Top < ItemsBottom) PlaceEditor(_editor, r); else HideEditor();
            }
            Invalidate();
        }

        private void EnsureVisible(Item item)
        {
            Rectangle r;
            if (!_bounds.TryGetValue(item, out r)) return;
            int top = ItemsTop, bottom = ItemsBottom;
            if (r.Top < top) { _scroll = Math.Max(0, _scroll + r.Top - top); PerformItemLayout(); }
            else if (r.Bottom > bottom) { _scroll += r.Bottom - bottom; PerformItemLayout(); }
        }

        protected override void OnLayout(LayoutEventArgs levent) { base.OnLayout(levent); PerformItemLayout(); }
        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); PerformItemLayout(); }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            if (!_vbarShown) return;
            _scroll = Math.Max(0, Math.Min(_contentHeight - (ClientSize.Height - TabHeight), _scroll - e.Delta / 4));
            PerformItemLayout();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            if (UseGradient && GradientBackColor != null && GradientBackColor.CanDraw) GradientBackColor.Draw(g, ClientRectangle);
            if (BackgroundImage != null) g.DrawImage(BackgroundImage, 0, 0);
            foreach (var it in PageItems())
            {
                Rectangle lb, tb;
                if (!it.Visible || !_labelBounds.TryGetValue(it, out lb)) continue;
                _textBounds.TryGetValue(it, out tb);
                if (_bounds[it].Bottom < ItemsTop || _bounds[it].Top > ItemsBottom) continue;
                it.Paint(g, lb, tb, it == _selected);
            }
            // page tabs
            _tabs.Clear();
            int th = TabHeight;
            if (th > 0)
            {
                int ty = PagesLocation == RescoPagesLocation.Bottom ? ClientSize.Height - th : 0;
                g.FillRectangle(SystemBrushes.Control, 0, ty, ClientSize.Width, th);
                int tx = 0;
                for (int p = 0; p < _pages.Count; p++)
                {
                    if (!_pages[p].PagingItem.Visible) { _tabs.Add(Rectangle.Empty); continue; }
                    string cap = _pages[p].Text ?? "";
                    Font tf = _pages[p].PagingItem.TextFont;
                    int tw = Math.Max(24, TextRenderer.MeasureText(cap, tf).Width + 8);
                    var r = new Rectangle(tx, ty, tw, th);
                    _tabs.Add(r);
                    if (p == _currentPage) g.FillRectangle(SystemBrushes.Window, r);
                    g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                    TextRenderer.DrawText(g, cap, tf, r, _pages[p].PagingItem.Enabled ? SystemColors.ControlText : DisabledForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                    tx += tw;
                }
            }
            base.OnPaint(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (!ContainsFocus) Focus();
            for (int p = 0; p < _tabs.Count; p++)
                if (_tabs[p].Contains(e.Location)) { CurrentPageIndex = p; return; }
            var it = GetItemAtPoint(e.Location).item;
            if (it == null || !it.Enabled) return;
            Rectangle lb;
            bool inLabel = _labelBounds.TryGetValue(it, out lb) && lb.Contains(e.Location) && lb != _bounds[it];
            if (it.Selectable || it is ItemLink || it is ItemCheckBox) SelectedItem = it;
            if (inLabel) it.OnLabelClicked(it, new ItemEventArgs(it));
            else
            {
                if (it is ItemCheckBox) ((ItemCheckBox)it).Checked = !((ItemCheckBox)it).Checked;
                else if (it is ItemComboBox && _editor == ComboEditor) ComboEditor.DroppedDown = true;
                it.OnClicked(it, new ItemEventArgs(it));
            }
            if (ItemClick != null) ItemClick(this, new ItemEventArgs(it));
            FocusEditor();
        }

        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }
        protected override void OnKeyUp(KeyEventArgs e) { base.OnKeyUp(e); }
        protected override void OnKeyPress(KeyPressEventArgs e) { base.OnKeyPress(e); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); PerformItemLayout(); }
    }
}
