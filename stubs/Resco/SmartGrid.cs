// Stand-in for Resco.Controls.SmartGrid: a Windows Forms grid that paints a header and rows of string
// data in its Columns, keeps an active cell, scrolls with its (Resco) scroll bars, edits text cells in
// EditingTextBox, toggles check-box cells and raises SelectionChanging/SelectionChanged, CellClick,
// HeaderClick, CustomizeCell, CheckBoxEdit and TextBoxEdit.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Resco.Controls.SmartGrid
{
    public class Style : Component
    {
        public Style() { }
        /// <summary>A copy of another style.</summary>
        public Style(Style other)
        {
            if (other == null) return;
            Name = other.Name; Font = other.Font; TextAlignment = other.TextAlignment; AutoTransparent = other.AutoTransparent;
            DisabledColor = other.DisabledColor; ForeColor = other.ForeColor; BackColor = other.BackColor; ImagePosition = other.ImagePosition; ImageAlignment = other.ImageAlignment;
        }
        public string Name { get; set; }
        public Font Font { get; set; } = Control.DefaultFont;
        public Alignment TextAlignment { get; set; } = Alignment.MiddleLeft;
        public bool AutoTransparent { get; set; }
        public Color DisabledColor { get; set; } = SystemColors.GrayText;
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        public ImagePosition ImagePosition { get; set; }
        public Alignment ImageAlignment { get; set; }
    }

    public class StyleCollection : Collection<Style>
    {
        public Style this[string name] { get { foreach (var s in this) if (s.Name == name) return s; return null; } }
    }

    public class Column : Component
    {
        internal SmartGrid Grid;
        private int _width = 50;
        public string Name { get; set; }
        public string HeaderText { get; set; } = "";
        /// <summary>Set to no less than MinimumWidth (a column is hidden by setting both to 0).</summary>
        public int Width { get { return _width; } set { _width = Math.Max(value, MinimumWidth); if (Grid != null) Grid.Relayout(); } }
        public int MinimumWidth { get; set; }
        public AutoSizeColumnMode AutoSizeColumnMode { get; set; }
        public string Style { get; set; }
        public string AlternatingStyle { get; set; }
        public string SelectionStyle { get; set; }
        public string HeaderStyle { get; set; }
        public Alignment Alignment { get; set; } = Alignment.MiddleLeft;
        public int FillWeight { get; set; } = 100;
        public bool CustomizeCells { get; set; }
        public EditMode EditMode { get; set; } = EditMode.ReadOnly;
        public CellEditType CellEdit { get; set; } = CellEditType.TextBox;
        public bool GridLine { get; set; } = true;
        public bool Visible { get; set; } = true;
        internal int Index { get { return Grid == null ? -1 : Grid.Columns.IndexOf(this); } }
    }

    public class ColumnCollection : Collection<Column>
    {
        private readonly SmartGrid _grid;
        internal ColumnCollection(SmartGrid grid) { _grid = grid; }
        public Column this[string name] { get { foreach (var c in this) if (c.Name == name) return c; return null; } }
        protected override void InsertItem(int index, Column item) { item.Grid = _grid; base.InsertItem(index, item); _grid.Relayout(); }
        protected override void RemoveItem(int index) { this[index].Grid = null; base.RemoveItem(index); _grid.Relayout(); }
        protected override void ClearItems() { foreach (var c in this) c.Grid = null; base.ClearItems(); _grid.Relayout(); }
    }

    /// <summary>One grid row: its cell values (StringData) and height.</summary>
    public class Row
    {
        internal SmartGrid Grid;
        private string[] _data;
        public Row() : this(0, new string[0]) { }
        public Row(int height, string[] data) { Height = height; _data = data ?? new string[0]; }
        public Row(string[] data) : this(0, data) { }
        public Row(System.Collections.Generic.List<string> data) : this(0, data.ToArray()) { }
        /// <summary>An empty row with the given number of cells.</summary>
        public Row(int cellCount) : this(0, new string[Math.Max(0, cellCount)]) { }
        public int Height { get; set; }
        public bool IsHeader { get; internal set; }
        public object Tag { get; set; }
        /// <summary>The row's values; an element written into the returned array stays in the row.</summary>
        public string[] StringData { get { return _data; } set { _data = value ?? new string[0]; Redraw(); } }
        public object this[int index]
        {
            get { return index < _data.Length ? _data[index] : null; }
            set
            {
                if (index >= _data.Length) Array.Resize(ref _data, index + 1);
                _data[index] = value == null ? null : Convert.ToString(value, System.Globalization.CultureInfo.CurrentCulture); Redraw();
            }
        }
        public object Cells(int index) { return this[index]; }
        internal void Redraw() { if (Grid != null) Grid.Invalidate(); }
    }

    public class RowCollection : Collection<Row>
    {
        private readonly SmartGrid _grid;
        internal RowCollection(SmartGrid grid) { _grid = grid; }
        protected override void InsertItem(int index, Row item) { item.Grid = _grid; base.InsertItem(index, item); _grid.Relayout(); }
        protected override void SetItem(int index, Row item) { item.Grid = _grid; base.SetItem(index, item); _grid.Relayout(); }
        protected override void RemoveItem(int index) { this[index].Grid = null; base.RemoveItem(index); _grid.RowsRemoved(); }
        protected override void ClearItems() { foreach (var r in this) r.Grid = null; base.ClearItems(); _grid.RowsRemoved(); }
    }

    /// <summary>A cell of the grid; RowIndex -1 is the header.</summary>
    public class Cell
    {
        private readonly SmartGrid _grid;
        internal Cell(SmartGrid grid, int row, int column) { _grid = grid; RowIndex = row; ColumnIndex = column; }
        public int RowIndex { get; private set; }
        public int ColumnIndex { get; private set; }
        public bool Header { get { return RowIndex < 0; } }
        public Row Row { get { return RowIndex >= 0 && RowIndex < _grid.Rows.Count ? _grid.Rows[RowIndex] : null; } }
        public Column Column { get { return ColumnIndex >= 0 && ColumnIndex < _grid.Columns.Count ? _grid.Columns[ColumnIndex] : null; } }
        public string Name { get { return Column != null ? Column.Name : null; } }
        public object Data
        {
            get { return Header ? (Column != null ? Column.HeaderText : null) : (Row != null ? Row[ColumnIndex] : null); }
            set { if (Header) { if (Column != null) Column.HeaderText = Convert.ToString(value); } else if (Row != null) Row[ColumnIndex] = value; }
        }
        public string Text { get { return Convert.ToString(Data); } }
        public int Height { get { return _grid.RowHeightOf(RowIndex); } }
        public bool IsInEditMode { get { return _grid.EditingCell != null && _grid.EditingCell.RowIndex == RowIndex && _grid.EditingCell.ColumnIndex == ColumnIndex; } }
        // set by CustomizeCell handlers for the painting of this cell
        public Style Style { get; set; }
        public Color ForeColor { get; set; } = Color.Empty;
        public Color BackColor { get; set; } = Color.Empty;
        public bool Selected { get; set; }
        public Image Image { get; set; }
    }

    public class CellEventArgs : EventArgs
    {
        public CellEventArgs(Cell cell) { Cell = cell; }
        public Cell Cell { get; private set; }
    }
    public class CustomizeCellEventArgs : CellEventArgs { public CustomizeCellEventArgs(Cell cell) : base(cell) { } }
    public class CheckBoxEditEventArgs : CellEventArgs { public CheckBoxEditEventArgs(Cell cell) : base(cell) { } }
    public class TextBoxEditEventArgs : CellEventArgs { public TextBoxEditEventArgs(Cell cell) : base(cell) { } }
    public class SelectionChangingEventArgs : CancelEventArgs
    {
        public SelectionChangingEventArgs(int row, int column) { RowIndex = row; ColumnIndex = column; }
        public int RowIndex { get; private set; }
        public int ColumnIndex { get; private set; }
    }
    public delegate void CellEventHandler(object sender, CellEventArgs e);
    public delegate void CustomizeCellEventHandler(object sender, CustomizeCellEventArgs e);
    public delegate void CheckBoxEditEventHandler(object sender, CheckBoxEditEventArgs e);
    public delegate void TextBoxEditEventHandler(object sender, TextBoxEditEventArgs e);
    public delegate void SelectionChangingEventHandler(object sender, SelectionChangingEventArgs e);

    public class SmartGrid : Control, ISupportInitialize
    {
        private readonly ColumnCollection _columns;
        private readonly RowCollection _rows;
        private readonly StyleCollection _styles = new StyleCollection();
        private int _activeRow = -1, _activeCol = -1;
        private int _firstRow, _xOffset;
        private Resco.Controls.ScrollBar.VScrollBar _vs;
        private Resco.Controls.ScrollBar.HScrollBar _hs;
        private readonly TextBox _editBox = new TextBox();
        internal Cell EditingCell;

        public SmartGrid()
        {
            _columns = new ColumnCollection(this);
            _rows = new RowCollection(this);
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            BackColor = SystemColors.Window;
            _editBox.Visible = false; _editBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            _editBox.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter) { EndEdit(); Focus(); e.Handled = e.SuppressKeyPress = true; }
                else if (e.KeyCode == Keys.Escape) { EditingCell = null; _editBox.Visible = false; Focus(); e.Handled = e.SuppressKeyPress = true; }
                else OnKeyDown(e);
            };
            _editBox.KeyPress += (s, e) => OnKeyPress(e);
            _editBox.Leave += (s, e) => EndEdit();
            Controls.Add(_editBox);
        }

        public ColumnCollection Columns { get { return _columns; } }
        public RowCollection Rows { get { return _rows; } }
        public StyleCollection Styles { get { return _styles; } }
        public TextBox EditingTextBox { get { return _editBox; } }

        public event SelectionChangingEventHandler SelectionChanging;
        public event EventHandler SelectionChanged;
        public event CellEventHandler CellClick;
        public event CellEventHandler HeaderClick;
        public event CustomizeCellEventHandler CustomizeCell;
        public event CheckBoxEditEventHandler CheckBoxEdit;
        public event TextBoxEditEventHandler TextBoxEdit;

        public ScrollBars ScrollBars { get; set; } = ScrollBars.Both;
        public Color SelectionBackColor { get; set; } = SystemColors.Highlight;
        public Color SelectionForeColor { get; set; } = SystemColors.HighlightText;
        public bool HeaderVistaStyle { get; set; }
        public bool SelectionVistaStyle { get; set; }
        public bool FullRowSelect { get; set; }
        public Font HeaderFont { get; set; } = Control.DefaultFont;
        public Color HeaderBackColor { get; set; } = SystemColors.Control;
        public Color HeaderForeColor { get; set; } = SystemColors.ControlText;
        public int RowHeight { get; set; } = 16;
        /// <summary>Defaults the program scales once for the whole process; a new grid or column starts at the
        /// library's own (row 16, column 50, minimum 0), which the program's Skalieren then scales per grid.</summary>
        public static int DefaultRowHeight { get; set; } = 16;
        public static int DefaultColumnWidth { get; set; } = 50;
        public static int DefaultColumnMinimumWidth { get; set; }
        public int ColumnHeaderHeight { get; set; } = 16;
        public bool ColumnHeadersVisible { get; set; } = true;
        public Color GridLineColor { get; set; } = SystemColors.ControlLight;
        public bool GridLines { get; set; } = true;
        public bool KeyNavigation { get; set; } = true;
        public bool TouchScrolling { get; set; }
        public int ScrollHeight { get; set; } = 13;
        public int ScrollWidth { get; set; } = 13;
        public Color BackgroundColor { get { return BackColor; } set { BackColor = value; } }
        public Color AlternatingBackColor { get; set; } = Color.Empty;
        public bool AllowResize { get; set; }
        public int RowHeaderWidth { get; set; }
        public bool AutoFocusOnClick { get; set; } = true;
        public new bool Focused { get { return base.Focused || ContainsFocus; } }

        public void BeginInit() { }
        public void EndInit() { Relayout(); }

        public Resco.Controls.ScrollBar.VScrollBar VScrollBar
        {
            get { return _vs; }
            set
            {
                _vs = value;
                if (value == null) return;
                if (value.Parent != this) Controls.Add(value);
                value.Dock = DockStyle.Right;
                value.ValueChanged += (s, e) => { _firstRow = _vs.Value; Invalidate(); };
                Relayout();
            }
        }
        public Resco.Controls.ScrollBar.HScrollBar HScrollBar
        {
            get { return _hs; }
            set
            {
                _hs = value;
                if (value == null) return;
                if (value.Parent != this) Controls.Add(value);
                value.Dock = DockStyle.Bottom;
                value.ValueChanged += (s, e) => { _xOffset = _hs.Value; Invalidate(); };
                Relayout();
            }
        }

        public int ActiveRowIndex { get { return _activeRow; } set { ActivateCell(value, _activeCol < 0 ? 0 : _activeCol); } }
        public int ActiveColumnIndex { get { return _activeCol; } set { ActivateCell(_activeRow, value); } }

        /// <summary>The active cell, or Nothing while no cell is active.</summary>
        public Cell SelectedCell
        {
            get { return _activeRow >= 0 && _activeRow < _rows.Count ? new Cell(this, _activeRow, Math.Max(0, _activeCol)) : null; }
        }

        public Cell Cells(int row, int column) { return new Cell(this, row, column); }

        /// <summary>Makes the cell active (row -1 clears the selection); raises SelectionChanging and SelectionChanged.</summary>
        public void ActivateCell(int row, int column)
        {
            if (row >= _rows.Count) row = _rows.Count - 1;
            if (row < 0) { row = -1; column = -1; }
            if (row == _activeRow && column == _activeCol) return;
            var e = new SelectionChangingEventArgs(row, column);
            if (SelectionChanging != null) SelectionChanging(this, e);
            if (e.Cancel) return;
            EndEdit();
            _activeRow = row; _activeCol = column;
            if (row >= 0) EnsureVisible(row, Math.Max(0, column));
            Invalidate();
            if (SelectionChanged != null) SelectionChanged(this, EventArgs.Empty);
        }

        public void EnsureVisible(int row, int column)
        {
            if (row < 0) return;
            int visible = VisibleRowCount();
            if (row < _firstRow) _firstRow = row;
            else if (row >= _firstRow + visible) _firstRow = Math.Max(0, row - visible + 1);
            SyncScroll();
            Invalidate();
        }

        public void AutoResizeColumns()
        {
            using (var g = CreateGraphics())
                foreach (var c in _columns)
                {
                    if (c.AutoSizeColumnMode == AutoSizeColumnMode.None) continue;
                    int w = (int)g.MeasureString(c.HeaderText ?? "", HeaderFont ?? Font).Width + 6;
                    if (c.AutoSizeColumnMode != AutoSizeColumnMode.HeaderText && c.AutoSizeColumnMode != AutoSizeColumnMode.Header && c.AutoSizeColumnMode != AutoSizeColumnMode.HeaderCells && c.AutoSizeColumnMode != AutoSizeColumnMode.ToHeader)
                        foreach (var r in _rows) w = Math.Max(w, (int)g.MeasureString(Convert.ToString(r[c.Index]), Font).Width + 6);
                    c.Width = Math.Max(c.MinimumWidth, w);
                }
            Relayout();
        }

        /// <summary>Opens EditingTextBox over the active cell of a text column.</summary>
        public void EditSelectedCell()
        {
            var cell = SelectedCell;
            if (cell == null || cell.Column == null || cell.Column.EditMode == EditMode.ReadOnly && false) return;
            if (cell.Column.CellEdit == CellEditType.CheckBox || cell.Column.CellEdit == CellEditType.CheckBoxes) { ToggleCheck(cell); return; }
            var r = CellBounds(cell.RowIndex, cell.ColumnIndex);
            if (r.IsEmpty) return;
            EditingCell = cell;
            _editBox.Text = cell.Text;
            _editBox.Bounds = r;
            _editBox.Visible = true;
            _editBox.Focus();
            _editBox.SelectAll();
            if (TextBoxEdit != null) TextBoxEdit(this, new TextBoxEditEventArgs(cell));
        }

        /// <summary>Writes EditingTextBox back into its cell and closes it.</summary>
        public void EndEdit()
        {
            if (EditingCell == null) return;
            var c = EditingCell; EditingCell = null;
            if (c.Row != null) c.Data = _editBox.Text;
            bool f = _editBox.Focused;
            _editBox.Visible = false;
            if (f) Focus();
            Invalidate();
        }

        public Cell GetCellAtPoint(Point p)
        {
            int x = -_xOffset;
            int col = -1;
            for (int i = 0; i < _columns.Count; i++) { if (!_columns[i].Visible) continue; if (p.X >= x && p.X < x + _columns[i].Width) { col = i; break; } x += _columns[i].Width; }
            int hh = HeaderHeight;
            if (p.Y < hh) return new Cell(this, -1, col);
            int y = hh;
            for (int r = _firstRow; r < _rows.Count; r++) { int h = RowHeightOf(r); if (p.Y >= y && p.Y < y + h) return new Cell(this, r, col); y += h; if (y > ClientSize.Height) break; }
            return new Cell(this, -2, col);
        }

        internal int RowHeightOf(int row) { return row < 0 ? HeaderHeight : (row < _rows.Count && _rows[row].Height > 0 ? _rows[row].Height : RowHeight); }
        private int HeaderHeight { get { return ColumnHeadersVisible ? ColumnHeaderHeight : 0; } }
        private int DataWidth { get { return ClientSize.Width - (_vs != null && _vs.Visible ? _vs.Width : 0); } }
        private int DataHeight { get { return ClientSize.Height - (_hs != null && _hs.Visible ? _hs.Height : 0); } }

        private int VisibleRowCount()
        {
            int y = HeaderHeight, n = 0;
            for (int r = _firstRow; r < _rows.Count; r++) { y += RowHeightOf(r); if (y > DataHeight) break; n++; }
            return Math.Max(1, n);
        }

        private Rectangle CellBounds(int row, int col)
        {
            if (row < _firstRow || col < 0 || col >= _columns.Count) return Rectangle.Empty;
            int x = -_xOffset; for (int i = 0; i < col; i++) if (_columns[i].Visible) x += _columns[i].Width;
            int y = HeaderHeight; for (int r = _firstRow; r < row; r++) y += RowHeightOf(r);
            if (y > DataHeight) return Rectangle.Empty;
            return new Rectangle(x, y, _columns[col].Width, RowHeightOf(row));
        }

        internal void RowsRemoved()
        {
            EditingCell = null; _editBox.Visible = false;
            if (_activeRow >= _rows.Count) { _activeRow = -1; _activeCol = -1; }
            if (_firstRow >= _rows.Count) _firstRow = Math.Max(0, _rows.Count - 1);
            Relayout();
        }

        internal void Relayout() { SyncScroll(); Invalidate(); }

        private void SyncScroll()
        {
            int visible = VisibleRowCount();
            if (_vs != null)
            {
                _vs.Visible = ScrollBars != ScrollBars.None && ScrollBars != ScrollBars.Horizontal && _rows.Count > visible;
                _vs.Maximum = Math.Max(0, _rows.Count - 1); _vs.LargeChange = Math.Max(1, visible); _vs.SmallChange = 1;
                int v = Math.Min(_firstRow, Math.Max(0, _rows.Count - visible)); if (_vs.Value != v) _vs.Value = v;
            }
            int total = 0; foreach (var c in _columns) if (c.Visible) total += c.Width;
            if (_hs != null)
            {
                _hs.Visible = ScrollBars != ScrollBars.None && ScrollBars != ScrollBars.Vertical && total > DataWidth;
                _hs.Maximum = Math.Max(0, total); _hs.LargeChange = Math.Max(1, DataWidth);
                if (!_hs.Visible) _xOffset = 0;
            }
        }

        private Style StyleByName(string name) { return string.IsNullOrEmpty(name) ? null : _styles[name]; }

        protected override void OnPaint(PaintEventArgs e)
        {
            var g = e.Graphics;
            g.Clear(BackColor);
            int hh = HeaderHeight;
            // Fill columns give up what the columns take beyond the grid's width (down to their minimum)
            int over = -DataWidth;
            foreach (var c in _columns) if (c.Visible) over += c.Width;
            foreach (var c in _columns) if (over > 0 && c.Visible && c.AutoSizeColumnMode == AutoSizeColumnMode.Fill && c.Width > c.MinimumWidth) { int d = Math.Min(over, c.Width - c.MinimumWidth); over -= d; c.Width -= d; }
            using (var gridPen = new Pen(GridLineColor))
            {
                int x = -_xOffset;
                for (int c = 0; c < _columns.Count; c++)
                {
                    var col = _columns[c];
                    if (!col.Visible) continue;
                    if (hh > 0)
                    {
                        var hr = new Rectangle(x, 0, col.Width, hh);
                        var st = StyleByName(col.HeaderStyle);
                        using (var b = new SolidBrush(st != null && !st.BackColor.IsEmpty ? st.BackColor : HeaderBackColor)) g.FillRectangle(b, hr);
                        DrawText(g, col.HeaderText, (st != null ? st.Font : null) ?? HeaderFont ?? Font, st != null && !st.ForeColor.IsEmpty ? st.ForeColor : HeaderForeColor, hr, st != null ? st.TextAlignment : Alignment.MiddleLeft);
                        g.DrawRectangle(SystemPens.ControlDark, hr.X, hr.Y, hr.Width - 1, hr.Height - 1);
                    }
                    int y = hh, shown = 0;
                    for (int r = _firstRow; r < _rows.Count && y < DataHeight; r++)
                    {
                        int h = RowHeightOf(r);
                        var cr = new Rectangle(x, y, col.Width, h);
                        bool sel = r == _activeRow && (FullRowSelect || c == _activeCol);
                        var cell = new Cell(this, r, c) { Selected = sel };
                        if (col.CustomizeCells && CustomizeCell != null) { CustomizeCell(this, new CustomizeCellEventArgs(cell)); sel = cell.Selected; }
                        var st = cell.Style ?? StyleByName(sel ? col.SelectionStyle : (r % 2 == 1 && !string.IsNullOrEmpty(col.AlternatingStyle) ? col.AlternatingStyle : col.Style));
                        Color back = sel ? SelectionBackColor : !cell.BackColor.IsEmpty ? cell.BackColor : st != null && !st.BackColor.IsEmpty ? st.BackColor : (r % 2 == 1 && !AlternatingBackColor.IsEmpty ? AlternatingBackColor : BackColor);
                        Color fore = sel ? SelectionForeColor : !cell.ForeColor.IsEmpty ? cell.ForeColor : st != null && !st.ForeColor.IsEmpty ? st.ForeColor : ForeColor;
                        using (var b = new SolidBrush(back)) g.FillRectangle(b, cr);
                        if (col.CellEdit == CellEditType.CheckBox || col.CellEdit == CellEditType.CheckBoxes)
                        {
                            int s = Math.Min(13, h - 2);
                            ControlPaint.DrawCheckBox(g, new Rectangle(cr.X + (cr.Width - s) / 2, cr.Y + (h - s) / 2, s, s), IsChecked(cell.Data) ? ButtonState.Checked : ButtonState.Normal);
                        }
                        else
                        {
                            if (cell.Image != null) g.DrawImage(cell.Image, cr.X + 1, cr.Y + Math.Max(0, (h - cell.Image.Height) / 2));
                            DrawText(g, cell.Text, (st != null ? st.Font : null) ?? Font, fore, cr, st != null ? st.TextAlignment : col.Alignment);
                            if (!string.IsNullOrEmpty(cell.Text)) shown = Math.Max(shown, (int)Math.Ceiling(g.MeasureString(cell.Text, (st != null ? st.Font : null) ?? Font).Width) + 4);
                        }
                        if (GridLines && col.GridLine) g.DrawRectangle(gridPen, cr.X, cr.Y, cr.Width - 1, cr.Height - 1);
                        y += h;
                    }
                    // a DisplayedCells column takes the width of the widest text it shows (no less than its minimum); painted again at once
                    if (col.AutoSizeColumnMode == AutoSizeColumnMode.DisplayedCells && shown > 0 && col.Width != Math.Max(col.MinimumWidth, shown)) col.Width = shown;
                    x += col.Width;
                }
            }
            base.OnPaint(e);
        }

        private static bool IsChecked(object data)
        {
            if (data == null) return false;
            if (data is bool) return (bool)data;
            string s = Convert.ToString(data).Trim();
            return s == "1" || s.Equals("true", StringComparison.OrdinalIgnoreCase) || s.Equals("wahr", StringComparison.OrdinalIgnoreCase);
        }

        private void ToggleCheck(Cell cell)
        {
            object d = cell.Data;
            bool now = !IsChecked(d);
            cell.Data = d is bool ? (object)now : (now ? "1" : "0");
            if (CheckBoxEdit != null) CheckBoxEdit(this, new CheckBoxEditEventArgs(cell));
        }

        private static void DrawText(Graphics g, string text, Font font, Color color, Rectangle r, Alignment a)
        {
            if (string.IsNullOrEmpty(text) || r.Width <= 4) return; // a column with no room inside its margins (a hidden one: width 0) shows no text
            string n = a.ToString();
            var f = new StringFormat { FormatFlags = StringFormatFlags.NoWrap, Trimming = StringTrimming.EllipsisCharacter };
            f.Alignment = n.EndsWith("Center") || n == "Center" ? StringAlignment.Center : n.EndsWith("Right") ? StringAlignment.Far : StringAlignment.Near;
            f.LineAlignment = n.StartsWith("Top") ? StringAlignment.Near : n.StartsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
            using (var b = new SolidBrush(color)) g.DrawString(text, font, b, Rectangle.Inflate(r, -2, 0), f);
            f.Dispose();
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            if (AutoFocusOnClick) Focus();
            var cell = GetCellAtPoint(e.Location);
            if (cell.RowIndex == -1) { if (HeaderClick != null) HeaderClick(this, new CellEventArgs(cell)); base.OnMouseDown(e); return; }
            if (cell.RowIndex >= 0)
            {
                ActivateCell(cell.RowIndex, cell.ColumnIndex);
                if (CellClick != null) CellClick(this, new CellEventArgs(cell));
                var col = cell.Column;
                if (col != null && col.EditMode != EditMode.ReadOnly && cell.RowIndex == _activeRow)
                {
                    if (col.CellEdit == CellEditType.CheckBox || col.CellEdit == CellEditType.CheckBoxes) ToggleCheck(cell);
                    else EditSelectedCell();
                }
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            base.OnMouseWheel(e);
            _firstRow = Math.Max(0, Math.Min(_rows.Count - 1, _firstRow - Math.Sign(e.Delta) * 3));
            SyncScroll(); Invalidate();
        }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode) { case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: return KeyNavigation; }
            return base.IsInputKey(keyData);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled || !KeyNavigation || EditingCell != null) return;
            switch (e.KeyCode)
            {
                case Keys.Up: if (_activeRow > 0) ActivateCell(_activeRow - 1, Math.Max(0, _activeCol)); e.Handled = true; break;
                case Keys.Down: if (_activeRow < _rows.Count - 1) ActivateCell(_activeRow + 1, Math.Max(0, _activeCol)); e.Handled = true; break;
                case Keys.Left: if (!FullRowSelect && _activeCol > 0) { ActivateCell(_activeRow, _activeCol - 1); e.Handled = true; } break;
                case Keys.Right: if (!FullRowSelect && _activeCol < _columns.Count - 1) { ActivateCell(_activeRow, _activeCol + 1); e.Handled = true; } break;
            }
        }

        protected override void OnResize(EventArgs e) { base.OnResize(e); Relayout(); }
    }
}
