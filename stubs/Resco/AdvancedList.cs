// Stand-in for Resco.Controls.AdvancedList (and the template classes of AdvancedTree): a Windows Forms
// list that draws each data Row with the cells of its RowTemplate (the selected row with its selected
// template), selects rows by tap or Up/Down (RowSelect), raises ButtonClick for button cells and
// CustomizeCell for cells that ask for it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.AdvancedList
{
    public enum SortOrder { Ascending, Descending, None }

    public class CellSource
    {
        public int ColumnIndex { get; set; } = -1;
        public object ConstantData { get; set; }
    }

    public class Cell : Component
    {
        public string Name { get; set; }
        public string DesignName { get; set; }
        public Point Location { get; set; }
        public Size Size { get; set; } = new Size(-1, 16);
        public Rectangle Bounds { get { return new Rectangle(Location, Size); } set { Location = value.Location; Size = value.Size; } }
        public Alignment Alignment { get; set; } = Alignment.MiddleLeft;
        public CellSource CellSource { get; } = new CellSource();
        public bool Visible { get; set; } = true;
        public BorderType Border { get; set; } = (BorderType)(-1);
        public AnchorStyles Anchor { get; set; }
        public bool CustomizeCell { get; set; }
        public bool Selectable { get; set; } = true;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        internal object GetData(Row row)
        {
            if (CellSource.ColumnIndex >= 0 && row != null) return row[CellSource.ColumnIndex];
            return CellSource.ConstantData;
        }
    }

    public class TextCell : Cell
    {
        public Font TextFont { get; set; } = Control.DefaultFont;
        public Color SelectedBackColor { get; set; } = Color.Empty;
        public Color SelectedForeColor { get; set; } = Color.Empty;
        public bool AutoHeight { get; set; }
    }

    public class ImageCell : Cell
    {
        public ImageList ImageList { get; set; }
        public int ImageIndex { get; set; } = -1;
        public bool AutoTransparent { get; set; }
    }

    public class ButtonCell : TextCell
    {
        public ImageList ImageList { get; set; }
        public int ImageIndex { get; set; } = -1;
        public Point ImagePosition { get; set; }
        public Alignment ImageAlignment { get; set; }
        public Alignment TextAlignment { get; set; }
        public bool AutoTransparent { get; set; }
        public Color TransparentColor { get; set; }
    }

    public class CellCollection : Collection<Cell>
    {
        public Cell this[string name] { get { foreach (var c in this) if (c.Name == name) return c; return null; } }
    }

    public class BaseTemplate : Component
    {
        public CellCollection CellTemplates { get; } = new CellCollection();
        public Cell this[int index] { get { return CellTemplates[index]; } }
        public string Name { get; set; }
        public int Height { get; set; } = 16;
        public Color BackColor { get; set; } = Color.Empty;
        public Color ForeColor { get; set; } = Color.Empty;
        public GradientColor GradientBackColor { get; set; }

        /// <summary>Scales height and cell geometry by the factors.</summary>
        public void Scale(double factorX, double factorY)
        {
            Height = (int)Math.Round(Height * factorY);
            foreach (var c in CellTemplates)
                c.Bounds = new Rectangle((int)Math.Round(c.Location.X * factorX), (int)Math.Round(c.Location.Y * factorY),
                    c.Size.Width < 0 ? c.Size.Width : (int)Math.Round(c.Size.Width * factorX), c.Size.Height < 0 ? c.Size.Height : (int)Math.Round(c.Size.Height * factorY));
        }
    }

    public class RowTemplate : BaseTemplate { }

    public class Row
    {
        internal AdvancedList List;
        private readonly List<object> _data = new List<object>();
        public Row() { }
        public Row(int templateIndex, int selectedTemplateIndex, IEnumerable data)
        {
            TemplateIndex = templateIndex; SelectedTemplateIndex = selectedTemplateIndex;
            if (data != null) foreach (var o in data) _data.Add(o);
        }
        public Row(int templateIndex, int selectedTemplateIndex, int alternateTemplateIndex, int id, IEnumerable data) : this(templateIndex, selectedTemplateIndex, data) { }
        public int TemplateIndex { get; set; }
        public int SelectedTemplateIndex { get; set; }
        public object Tag { get; set; }
        public int Index { get { return List == null ? -1 : List.DataRows.IndexOf(this); } }
        public object this[int index]
        {
            get { return index >= 0 && index < _data.Count ? _data[index] : null; }
            set { while (_data.Count <= index) _data.Add(null); _data[index] = value; if (List != null) List.Invalidate(); }
        }
        public int FieldCount { get { return _data.Count; } }
        /// <summary>True while the row is the list's selected row; setting it selects the row.</summary>
        public bool Selected
        {
            get { return List != null && List.SelectedRow == this; }
            set { if (List == null) return; if (value) List.SelectedRow = this; else if (List.SelectedRow == this) List.SelectedRow = null; }
        }
        /// <summary>Removes the row from its list.</summary>
        public void Delete() { if (List != null) List.DataRows.Remove(this); }
    }

    public class RowCollection : Collection<Row>
    {
        private readonly AdvancedList _list;
        internal RowCollection(AdvancedList list) { _list = list; }
        protected override void InsertItem(int index, Row item) { item.List = _list; base.InsertItem(index, item); _list.Changed(); }
        protected override void RemoveItem(int index) { var r = this[index]; base.RemoveItem(index); r.List = null; _list.RowRemoved(r); }
        protected override void ClearItems() { foreach (var r in this) r.List = null; base.ClearItems(); _list.RowRemoved(null); }
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(Row row, Cell cell, int rowIndex, int cellIndex) { DataRow = row; Cell = cell; RowIndex = rowIndex; CellIndex = cellIndex; }
        public Row DataRow { get; private set; }
        public Cell Cell { get; private set; }
        public int RowIndex { get; private set; }
        public int CellIndex { get; private set; }
    }
    public class RowEventArgs : EventArgs
    {
        public RowEventArgs(Row row) { DataRow = row; }
        public Row DataRow { get; private set; }
        public int RowIndex { get { return DataRow == null ? -1 : DataRow.Index; } }
    }
    public class CustomizeCellEventArgs : EventArgs
    {
        public CustomizeCellEventArgs(Row row, Cell cell, object data) { DataRow = row; Cell = cell; Data = data; }
        public Row DataRow { get; private set; }
        public Cell Cell { get; private set; }
        public object Data { get; set; }
    }
    public delegate void CellEventHandler(object sender, CellEventArgs e);
    public delegate void RowEventHandler(object sender, RowEventArgs e);
    public delegate void CustomizeCellEventHandler(object sender, CustomizeCellEventArgs e);

    public class AdvancedList : Control, ISupportInitialize
    {
        public void BeginInit() { }
        public void EndInit() { }

        private readonly RowCollection _rows;
        private Row _selected;
        private int _top;
        private int _redraw;
        private Resco.Controls.ScrollBar.VScrollBar _bar;

        public AdvancedList()
        {
            _rows = new RowCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
        }

        public RowCollection DataRows { get { return _rows; } }
        public List<RowTemplate> Templates { get; } = new List<RowTemplate>();
        public List<ImageList> ImageLists { get; } = new List<ImageList>();
        public int SelectedTemplateIndex { get; set; } = -1;
        public int ScrollbarWidth { get; set; } = 13;
        public bool GridLines { get; set; }
        public Color GridColor { get; set; } = Color.Gray;
        public bool TouchScrolling { get; set; }
        public BorderStyle BorderStyle { get; set; }
        public bool AutoSelectRow { get; set; } = true;
        public GradientColor GradientBackColor { get; set; }
        public bool FocusOnClick { get; set; } = true;
        public bool DelayLoad { get; set; }
        public bool KeyNavigation { get; set; } = true;
        public Color TooltipForeColor { get; set; }
        /// <summary>Template of the active (selected) row where the row names none.</summary>
        public int ActiveTemplateIndex { get { return SelectedTemplateIndex; } set { SelectedTemplateIndex = value; Invalidate(); } }
        /// <summary>Template of every second row; -1 for none.</summary>
        public int AlternateTemplateIndex { get; set; } = -1;
        /// <summary>Index of the active row, -1 for none; setting it selects that row.</summary>
        public int ActiveRowIndex
        {
            get { return _selected == null ? -1 : _selected.Index; }
            set { SelectedRow = value >= 0 && value < _rows.Count ? _rows[value] : null; }
        }
        public new bool Focused { get { return base.Focused || ContainsFocus; } }

        public event RowEventHandler RowSelect;
        public event EventHandler ActiveRowChanged;
        public event CellEventHandler ButtonClick;
        public event CustomizeCellEventHandler CustomizeCell;

        public Resco.Controls.ScrollBar.VScrollBar ScrollBar
        {
            get { return _bar; }
            set
            {
                _bar = value;
                if (value == null) return;
                if (value.Parent != this) Controls.Add(value);
                value.Dock = DockStyle.Right;
                value.ValueChanged += (s, e) => { _top = _bar.Value; Invalidate(); };
                Changed();
            }
        }

        public Row SelectedRow
        {
            get { return _selected; }
            set
            {
                if (value == _selected) return;
                _selected = value;
                if (value != null) EnsureVisible(value.Index);
                Invalidate();
                if (RowSelect != null) RowSelect(this, new RowEventArgs(value));
                if (ActiveRowChanged != null) ActiveRowChanged(this, EventArgs.Empty);
            }
        }

        public void InsertRow(Row row, int index) { _rows.Insert(Math.Max(0, Math.Min(index, _rows.Count)), row); }
        public void SuspendRedraw() { _redraw++; }
        public void ResumeRedraw() { if (_redraw > 0) _redraw--; if (_redraw == 0) Changed(); }

        private RowTemplate TemplateOf(Row r)
        {
            int t = r == _selected ? (r.SelectedTemplateIndex >= 0 ? r.SelectedTemplateIndex : SelectedTemplateIndex)
                : (AlternateTemplateIndex >= 0 && r.Index % 2 == 1 ? AlternateTemplateIndex : r.TemplateIndex);
            if (t < 0 || t >= Templates.Count) t = Math.Max(0, Math.Min(r.TemplateIndex, Templates.Count - 1));
            return Templates.Count == 0 ? null : Templates[t];
        }
        private int HeightOf(Row r) { var t = TemplateOf(r); return t != null && t.Height > 0 ? t.Height : 16; }

        public void EnsureVisible(int index)
        {
            if (index < 0 || index >= _rows.Count) return;
            int y = 0; for (int i = 0; i < index; i++) y += HeightOf(_rows[i]);
            int h = HeightOf(_rows[index]);
            if (y < _top) _top = y; else if (y + h > _top + ClientSize.Height) _top = y + h - ClientSize.Height;
            SyncBar(); Invalidate();
        }

        internal void Changed() { if (_redraw == 0) { SyncBar(); Invalidate(); } }
        internal void RowRemoved(Row r) { if (r == null || r == _selected) _selected = null; Changed(); }

        private int TotalHeight() { int h = 0; foreach (var r in _rows) h += HeightOf(r); return h; }
        private void SyncBar()
        {
            int total = TotalHeight();
            _top = Math.Max(0, Math.Min(_top, total - ClientSize.Height));
            if (_bar == null) return;
            _bar.Visible = total > ClientSize.Height;
            _bar.Maximum = Math.Max(0, total); _bar.LargeChange = Math.Max(1, ClientSize.Height); _bar.SmallChange = 16;
            if (_bar.Value != Math.Min(_top, _bar.Maximum)) _bar.Value = Math.Min(_top, _bar.Maximum);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (_redraw > 0) return;
            var g = e.Graphics;
            if (GradientBackColor != null && GradientBackColor.CanDraw) GradientBackColor.Draw(g, ClientRectangle);
            int width = ClientSize.Width - (_bar != null && _bar.Visible ? _bar.Width : 0);
            int y = -_top;
            foreach (var r in _rows)
            {
                var t = TemplateOf(r);
                int h = HeightOf(r);
                if (y + h >= 0 && y < ClientSize.Height && t != null)
                {
                    var rr = new Rectangle(0, y, width, h);
                    if (t.GradientBackColor != null && t.GradientBackColor.CanDraw) t.GradientBackColor.Draw(g, rr);
                    else if (!t.BackColor.IsEmpty) using (var b = new SolidBrush(t.BackColor)) g.FillRectangle(b, rr);
                    if (r == _selected && (t.GradientBackColor == null || !t.GradientBackColor.CanDraw) && t.BackColor.IsEmpty) g.FillRectangle(SystemBrushes.Highlight, rr);
                    foreach (var c in t.CellTemplates) PaintCell(g, r, t, c, rr);
                    if (GridLines) using (var p = new Pen(GridColor)) g.DrawLine(p, 0, rr.Bottom - 1, width, rr.Bottom - 1);
                }
                y += h;
            }
            base.OnPaint(e);
        }

        private Rectangle CellRect(Cell c, Rectangle row)
        {
            int w = c.Size.Width < 0 ? row.Width - c.Location.X : c.Size.Width;
            int h = c.Size.Height < 0 ? row.Height - c.Location.Y : c.Size.Height;
            return new Rectangle(row.X + c.Location.X, row.Y + c.Location.Y, w, h);
        }

        private void PaintCell(Graphics g, Row r, RowTemplate t, Cell c, Rectangle row)
        {
            // A cell with no source set shows the row's field at the cell's place in its template (ctrlMenü).
            object data = c.CellSource.ColumnIndex < 0 && c.CellSource.ConstantData == null ? r[t.CellTemplates.IndexOf(c)] : c.GetData(r);
            if (c.CustomizeCell && CustomizeCell != null) { var a = new CustomizeCellEventArgs(r, c, data); CustomizeCell(this, a); data = a.Data; }
            if (!c.Visible) return;
            var cr = CellRect(c, row);
            if (!c.BackColor.IsEmpty) using (var cb = new SolidBrush(c.BackColor)) g.FillRectangle(cb, cr);
            bool sel = r == _selected;
            var ic = c as ImageCell;
            if (ic != null)
            {
                int idx = ic.ImageIndex; int d;
                if (data != null && int.TryParse(Convert.ToString(data), out d)) idx = d;
                if (ic.ImageList != null && idx >= 0 && idx < ic.ImageList.Images.Count) g.DrawImage(ic.ImageList.Images[idx], cr.Location);
                return;
            }
            var bc = c as ButtonCell;
            if (bc != null)
            {
                ButtonRenderer.DrawButton(g, cr, System.Windows.Forms.VisualStyles.PushButtonState.Normal);
                if (bc.ImageList != null && bc.ImageIndex >= 0 && bc.ImageIndex < bc.ImageList.Images.Count) g.DrawImage(bc.ImageList.Images[bc.ImageIndex], cr.X + bc.ImagePosition.X, cr.Y + bc.ImagePosition.Y);
            }
            var tc = c as TextCell;
            if (tc == null) return;
            if (sel && !tc.SelectedBackColor.IsEmpty) using (var b = new SolidBrush(tc.SelectedBackColor)) g.FillRectangle(b, cr);
            Color fore = sel && !tc.SelectedForeColor.IsEmpty ? tc.SelectedForeColor : !tc.ForeColor.IsEmpty ? tc.ForeColor : !t.ForeColor.IsEmpty ? t.ForeColor : (sel ? SystemColors.HighlightText : ForeColor);
            string n = tc.Alignment.ToString();
            var flags = TextFormatFlags.SingleLine | TextFormatFlags.EndEllipsis | TextFormatFlags.NoPrefix
                | (n.EndsWith("Right") ? TextFormatFlags.Right : n.EndsWith("Center") ? TextFormatFlags.HorizontalCenter : TextFormatFlags.Left)
                | (n.StartsWith("Top") ? TextFormatFlags.Top : n.StartsWith("Bottom") ? TextFormatFlags.Bottom : TextFormatFlags.VerticalCenter);
            TextRenderer.DrawText(g, Convert.ToString(data), tc.TextFont ?? Font, cr, fore, flags);
            if (tc.Border == BorderType.Underline) using (var p = new Pen(fore)) g.DrawLine(p, cr.Left, cr.Bottom - 1, cr.Right - 1, cr.Bottom - 1);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (FocusOnClick) Focus();
            int y = -_top;
            int width = ClientSize.Width - (_bar != null && _bar.Visible ? _bar.Width : 0);
            for (int i = 0; i < _rows.Count; i++)
            {
                int h = HeightOf(_rows[i]);
                if (e.Y >= y && e.Y < y + h)
                {
                    var r = _rows[i];
                    if (AutoSelectRow) SelectedRow = r;
                    var t = TemplateOf(r);
                    if (t != null)
                        for (int k = 0; k < t.CellTemplates.Count; k++)
                            if (t.CellTemplates[k] is ButtonCell && t.CellTemplates[k].Visible && CellRect(t.CellTemplates[k], new Rectangle(0, y, width, h)).Contains(e.Location))
                                if (ButtonClick != null) ButtonClick(this, new CellEventArgs(r, t.CellTemplates[k], i, k));
                    return;
                }
                y += h;
            }
        }

        protected override void OnMouseWheel(MouseEventArgs e) { base.OnMouseWheel(e); _top -= e.Delta / 4; SyncBar(); Invalidate(); }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode) { case Keys.Up: case Keys.Down: return true; }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || _rows.Count == 0 || !KeyNavigation) return;
            int i = _selected == null ? -1 : _selected.Index;
            if (e.KeyCode == Keys.Down && i < _rows.Count - 1) { SelectedRow = _rows[i + 1]; e.Handled = true; }
            else if (e.KeyCode == Keys.Up && i > 0) { SelectedRow = _rows[i - 1]; e.Handled = true; }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); Changed(); }
    }
}

namespace Resco.Controls.AdvancedTree
{
    public enum FillDirection { ToBottom, Vertical }

    public class TextCell : Resco.Controls.AdvancedList.TextCell { }

    public class NodeTemplate : System.ComponentModel.Component
    {
        public Resco.Controls.AdvancedList.CellCollection CellTemplates { get; } = new Resco.Controls.AdvancedList.CellCollection();
        public GradientColor GradientBackColor { get; set; }
        public string Name { get; set; }
        public int Height { get; set; } = 16;
    }
}
