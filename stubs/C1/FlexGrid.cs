// Stand-in for ComponentOne's C1FlexGrid control, written for this project: a custom-drawn WinForms
// Control with rows, columns, cell data, styles, an outline tree, owner drawing, selection and editing.
// Only the members the project's files call are here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using GridRow = C1.Win.C1FlexGrid.Row;

namespace C1.Win.C1FlexGrid
{
    public class C1FlexGrid : Control, ISupportInitialize
    {
        private readonly VScrollBar _vsb = new VScrollBar { Visible = false };
        private readonly HScrollBar _hsb = new HScrollBar { Visible = false };
        private CellRange _sel = new CellRange(-1, -1, -1, -1);
        private bool _redraw = true, _layoutDirty = true, _dragging;
        private int _mouseRow = -1, _mouseCol = -1;
        private Control _editor;
        private int _editRow, _editCol;
        private string _columnInfo;

        // Layout: displayed fixed and scrollable rows/columns, with positions of the scrollable ones.
        private readonly List<int> _fixedRows = new List<int>(), _scrollRows = new List<int>();
        private readonly List<int> _fixedCols = new List<int>(), _scrollCols = new List<int>();
        private int[] _rowTop = new int[1], _colLeft = new int[1];
        private int _fixedHeight, _fixedWidth, _extendCol = -1, _extendBy;
        private Rectangle _area;

        public C1FlexGrid()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint |
                     ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
            Rows = new RowCollection(this);
            Cols = new ColumnCollection(this);
            Styles = new CellStyleCollection();
            Tree = new GridTree(this);
            Rows.Count = 50;
            Cols.Count = 10;
            _vsb.ValueChanged += (s, e) => { FinishEditing(true); Invalidate(); };
            _hsb.ValueChanged += (s, e) => { FinishEditing(true); Invalidate(); };
            Controls.Add(_vsb);
            Controls.Add(_hsb);
        }

        #region Properties
        public RowCollection Rows { get; }
        public ColumnCollection Cols { get; }
        public CellStyleCollection Styles { get; }
        public GridTree Tree { get; }
        public bool AllowEditing { get; set; } = true;
        /// <summary>
        /// AllowMerging is only stored here, and painting never merges cells, while the real grid
        /// merges adjacent cells with equal content according to this setting.
        /// </summary>
        public AllowMergingEnum AllowMerging { get; set; }
        /// <summary>
        /// AllowDragging is only stored here, while the real grid lets the user drag columns or
        /// rows according to it.
        /// </summary>
        public AllowDraggingEnum AllowDragging { get; set; }
        /// <summary>Ctrl+C copies the selection as tab-separated text.</summary>
        public bool AutoClipboard { get; set; }
        private Util.BaseControls.BorderStyleEnum _borderStyle = Util.BaseControls.BorderStyleEnum.FixedSingle;
        public Util.BaseControls.BorderStyleEnum BorderStyle { get => _borderStyle; set { _borderStyle = value; LayoutChanged(); } }
        public DrawModeEnum DrawMode { get; set; }
        public EditFlags EditOptions { get; set; }
        private bool _extendLastCol;
        public bool ExtendLastCol { get => _extendLastCol; set { _extendLastCol = value; LayoutChanged(); } }
        public KeyActionEnum KeyActionEnter { get; set; } = KeyActionEnum.MoveDown;
        public SelectionModeEnum SelectionMode { get; set; }
        /// <summary>
        /// ShowCellLabels is only stored here, while the real grid shows a tooltip with the full
        /// text of a cell too narrow for it.
        /// </summary>
        public bool ShowCellLabels { get; set; }
        /// <summary>
        /// VisualStyle is only stored here, and painting always uses system colours and the grid's
        /// styles, unlike the real grid, whose look follows this setting.
        /// </summary>
        public VisualStyle VisualStyle { get; set; }
        /// <summary>Named styles in "Name{Prop:Value;}" form.</summary>
        public string StyleInfo { set { Styles.ParseString(value); Invalidate(); } }

        /// <summary>"count,fixed,...,Columns:index{Width:n;Visible:False;Caption:"y";}" (tab separated); a caption is the text of fixed row 0.</summary>
        public string ColumnInfo
        {
            get => _columnInfo;
            set
            {
                _columnInfo = value;
                int at = value.IndexOf("Columns:", StringComparison.Ordinal);
                string[] head = (at >= 0 ? value.Substring(0, at) : value).Split(',');
                Cols.Count = int.Parse(head[0], CultureInfo.InvariantCulture);
                if (head.Length > 1 && head[1].Length > 0) Cols.Fixed = int.Parse(head[1], CultureInfo.InvariantCulture);
                if (at < 0) return;
                foreach (Match m in Regex.Matches(value.Substring(at + 8), @"(\d+)\{([^}]*)\}"))
                {
                    int c = int.Parse(m.Groups[1].Value, CultureInfo.InvariantCulture);
                    if (c >= Cols.Count) continue;
                    foreach (string prop in m.Groups[2].Value.Split(';'))
                    {
                        int colon = prop.IndexOf(':');
                        if (colon <= 0) continue;
                        string v = prop.Substring(colon + 1).Trim().Trim('"');
                        switch (prop.Substring(0, colon).Trim())
                        {
                            case "Width": Cols[c].Width = int.Parse(v, CultureInfo.InvariantCulture); break;
                            case "Visible": Cols[c].Visible = bool.Parse(v); break;
                            case "Caption": if (Rows.Count > 0 && Rows.Fixed > 0) SetData(0, c, v); break;
                        }
                    }
                }
            }
        }

        /// <summary>False stops painting until it is set back to True.</summary>
        public bool Redraw { get => _redraw; set { _redraw = value; if (value) Invalidate(); } }

        public object this[int row, int col] { get => GetData(row, col); set => SetData(row, col, value); }

        /// <summary>The cursor row; -1 when nothing is selected.</summary>
        public int Row
        {
            get => _sel.r1;
            set
            {
                int c = value >= 0 && _sel.c1 < 0 ? Math.Min(Cols.Fixed, Cols.Count - 1) : _sel.c1;
                SetSelection(value, c, value, c);
            }
        }
        public int Col { get => _sel.c1; set => SetSelection(_sel.r1, value, _sel.r1, value); }

        public CellRange Selection => SelectionMode == SelectionModeEnum.Row && _sel.r1 >= 0
            ? new CellRange(_sel.r1, Cols.Fixed, _sel.r2, Cols.Count - 1) : _sel;

        /// <summary>Row and column under the mouse at its last move or press; -1 outside the cells.</summary>
        public int MouseRow => _mouseRow;
        public int MouseCol => _mouseCol;

        /// <summary>The editing control while a cell is being edited, otherwise null.</summary>
        public Control Editor => _editor;
        #endregion

        #region Events
        public event EventHandler<RangeEventArgs> AfterSelChange;
        public event EventHandler<BeforeMouseDownEventArgs> BeforeMouseDown;
        public event EventHandler<OwnerDrawCellEventArgs> OwnerDrawCell;
        public event EventHandler<RowColEventArgs> BeforeEdit;
        /// <summary>Raised after any write of a cell's data.</summary>
        public event EventHandler<RowColEventArgs> CellChanged;

        protected virtual void OnOwnerDrawCell(OwnerDrawCellEventArgs e) => OwnerDrawCell?.Invoke(this, e);
        #endregion

        #region Data
        public object GetData(int row, int col)
        {
            CheckCell(row, col);
            var data = Rows[row].Data;
            return col < data.Count ? data[col] : null;
        }

        internal void SetData(int row, int col, object value)
        {
            CheckCell(row, col);
            var data = Rows[row].Data;
            while (data.Count <= col) data.Add(null);
            // The value is stored as given, and SetData is internal here, while the real grid's
            // public SetData converts the value to the column's DataType by default; this stub
            // converts only when an edit is committed in FinishEditing.
            data[col] = value;
            Invalidate();
            CellChanged?.Invoke(this, new RowColEventArgs(row, col));
        }

        /// <summary>The cell's text as shown: the DataMap entry for mapped columns.</summary>
        public string GetDataDisplay(int row, int col)
        {
            object v = GetData(row, col);
            IDictionary map = Cols[col].DataMap;
            if (map != null && v != null && row >= Rows.Fixed && map.Contains(v)) v = map[v];
            else if (v is IFormattable f && !string.IsNullOrEmpty(Cols[col].Format)) return f.ToString(Cols[col].Format, CultureInfo.CurrentCulture);
            return Convert.ToString(v, CultureInfo.CurrentCulture) ?? "";
        }

        public CellStyle GetCellStyleDisplay(int row, int col) => ResolveStyle(row, col, false);

        public CellRange GetCellRange(int row1, int col1, int row2, int col2) => new CellRange(row1, col1, row2, col2);

        /// <summary>Cells are not merged by this stand-in, so the range is the cell itself.</summary>
        public CellRange GetMergedRange(int row, int col) => new CellRange(row, col, row, col);

        public void SetCellImage(int row, int col, Image image)
        {
            CheckCell(row, col);
            GridRow r = Rows[row];
            if (image == null) r.Images?.Remove(col);
            else (r.Images ?? (r.Images = new Dictionary<int, Image>()))[col] = image;
            Invalidate();
        }

        private void CheckCell(int row, int col)
        {
            if (row < 0 || row >= Rows.Count) throw new ArgumentOutOfRangeException(nameof(row));
            if (col < 0 || col >= Cols.Count) throw new ArgumentOutOfRangeException(nameof(col));
        }
        #endregion

        #region Selection
        public void Select(int row, int col) => Select(row, col, true);

        public void Select(int row, int col, bool show)
        {
            SetSelection(row, col, row, col);
            if (show) ShowCell(row, col);
        }

        public void Select(int row1, int col1, int row2, int col2, bool show)
        {
            SetSelection(row1, col1, row2, col2);
            if (show) ShowCell(row1, col1);
        }

        public bool IsCellSelected(int row, int col)
        {
            if (_sel.r1 < 0) return false;
            return SelectionMode == SelectionModeEnum.Row ? row >= _sel.TopRow && row <= _sel.BottomRow : _sel.Contains(row, col);
        }

        private void SetSelection(int r1, int c1, int r2, int c2)
        {
            if (SelectionMode != SelectionModeEnum.CellRange) { r2 = r1; c2 = c1; }
            var next = new CellRange(r1, c1, r2, c2);
            if (next.r1 == _sel.r1 && next.c1 == _sel.c1 && next.r2 == _sel.r2 && next.c2 == _sel.c2) return;
            FinishEditing(true);
            CellRange old = Selection;
            _sel = next;
            Invalidate();
            AfterSelChange?.Invoke(this, new RangeEventArgs(old, Selection));
        }
        #endregion

        #region Layout
        internal void LayoutChanged() { _layoutDirty = true; Invalidate(); }

        /// <summary>After a change of rows or columns; <paramref name="countSet"/> when Rows.Count was set.</summary>
        internal void RowsChanged(bool countSet = false)
        {
            if (Rows == null || Cols == null) return;
            if (_sel.r1 >= 0 && (Math.Max(_sel.r1, _sel.r2) >= Rows.Count || Math.Max(_sel.c1, _sel.c2) >= Cols.Count))
                SetSelection(-1, -1, -1, -1);
            // Like the real grid, a grid given data rows without a cursor starts on its first data row.
            if (countSet && _sel.r1 < 0 && Rows.Count > Rows.Fixed && Cols.Count > Cols.Fixed)
                SetSelection(Rows.Fixed, Cols.Fixed, Rows.Fixed, Cols.Fixed);
            LayoutChanged();
        }

        private int RowHeight(int r) { int h = Rows[r].Height; return h >= 0 ? h : Rows.DefaultSize; }
        private int ColWidth(int c) { int w = Cols[c].Width; return (w >= 0 ? w : Cols.DefaultSize) + (c == _extendCol ? _extendBy : 0); }

        private void EnsureLayout()
        {
            if (!_layoutDirty) return;
            _layoutDirty = false;
            _fixedRows.Clear(); _scrollRows.Clear(); _fixedCols.Clear(); _scrollCols.Clear();
            _extendCol = -1; _extendBy = 0;
            for (int r = 0; r < Rows.Fixed; r++) if (Rows[r].Visible) _fixedRows.Add(r);
            int hideBelow = -1; // level of a collapsed node whose children are being skipped
            for (int r = Rows.Fixed; r < Rows.Count; r++)
            {
                Node node = Rows[r].Node;
                if (hideBelow >= 0)
                {
                    if (node != null && node.Level <= hideBelow) hideBelow = -1;
                    else continue;
                }
                if (!Rows[r].Visible) continue;
                _scrollRows.Add(r);
                if (node != null && !node.Expanded) hideBelow = node.Level;
            }
            for (int c = 0; c < Cols.Count; c++) if (Cols[c].Visible) (c < Cols.NoScroll ? _fixedCols : _scrollCols).Add(c);

            _fixedHeight = 0; foreach (int r in _fixedRows) _fixedHeight += RowHeight(r);
            _rowTop = new int[_scrollRows.Count + 1];
            for (int i = 0; i < _scrollRows.Count; i++) _rowTop[i + 1] = _rowTop[i] + RowHeight(_scrollRows[i]);
            _fixedWidth = 0; foreach (int c in _fixedCols) _fixedWidth += ColWidth(c);
            _colLeft = new int[_scrollCols.Count + 1];
            for (int i = 0; i < _scrollCols.Count; i++) _colLeft[i + 1] = _colLeft[i] + ColWidth(_scrollCols[i]);

            Rectangle client = ClientRectangle;
            if (BorderStyle == Util.BaseControls.BorderStyleEnum.FixedSingle) client.Inflate(-1, -1);
            int totalH = _fixedHeight + _rowTop[_scrollRows.Count], totalW = _fixedWidth + _colLeft[_scrollCols.Count];
            bool needV = false, needH = false;
            for (int pass = 0; pass < 2; pass++)
            {
                needV = totalH > client.Height - (needH ? _hsb.Height : 0);
                needH = totalW > client.Width - (needV ? _vsb.Width : 0);
            }
            _area = new Rectangle(client.X, client.Y, Math.Max(0, client.Width - (needV ? _vsb.Width : 0)),
                                  Math.Max(0, client.Height - (needH ? _hsb.Height : 0)));
            if (ExtendLastCol && !needH && totalW < _area.Width)
            {
                int last = _scrollCols.Count > 0 ? _scrollCols[_scrollCols.Count - 1] : _fixedCols.Count > 0 ? _fixedCols[_fixedCols.Count - 1] : -1;
                if (last >= 0)
                {
                    _extendCol = last; _extendBy = _area.Width - totalW;
                    if (last < Cols.NoScroll) _fixedWidth += _extendBy; else _colLeft[_scrollCols.Count] += _extendBy;
                }
            }
            SetupBar(_vsb, needV, _rowTop[_scrollRows.Count], _area.Height - _fixedHeight,
                     new Rectangle(_area.Right, client.Y, _vsb.Width, _area.Height));
            SetupBar(_hsb, needH, _colLeft[_scrollCols.Count], _area.Width - _fixedWidth,
                     new Rectangle(client.X, _area.Bottom, _area.Width, _hsb.Height));
        }

        private void SetupBar(ScrollBar bar, bool need, int total, int view, Rectangle bounds)
        {
            view = Math.Max(1, view);
            if (need)
            {
                bar.Bounds = bounds;
                bar.Minimum = 0;
                bar.LargeChange = view;
                bar.SmallChange = Math.Max(1, Rows.DefaultSize);
                bar.Maximum = Math.Max(0, total - 1);
                SetBar(bar, bar.Value);
            }
            else if (bar.Value != 0) bar.Value = 0;
            bar.Visible = need;
        }

        private static void SetBar(ScrollBar bar, int value)
        {
            int max = Math.Max(0, bar.Maximum - bar.LargeChange + 1);
            value = Math.Max(0, Math.Min(max, value));
            if (bar.Value != value) bar.Value = value;
        }

        private int ScrollY => _vsb.Visible ? _vsb.Value : 0;
        private int ScrollX => _hsb.Visible ? _hsb.Value : 0;

        /// <summary>Top and height of a displayed row, or false when the row is not displayed.</summary>
        private bool RowSpan(int r, out int y, out int h)
        {
            y = _area.Top; h = 0;
            if (r < Rows.Fixed)
            {
                foreach (int f in _fixedRows) { if (f == r) { h = RowHeight(r); return true; } y += RowHeight(f); }
                return false;
            }
            int i = _scrollRows.BinarySearch(r);
            if (i < 0) return false;
            y = _area.Top + _fixedHeight + _rowTop[i] - ScrollY; h = _rowTop[i + 1] - _rowTop[i];
            return true;
        }

        private bool ColSpan(int c, out int x, out int w)
        {
            x = _area.Left; w = 0;
            if (c < Cols.NoScroll)
            {
                foreach (int f in _fixedCols) { if (f == c) { w = ColWidth(c); return true; } x += ColWidth(f); }
                return false;
            }
            int i = _scrollCols.BinarySearch(c);
            if (i < 0) return false;
            x = _area.Left + _fixedWidth + _colLeft[i] - ScrollX; w = _colLeft[i + 1] - _colLeft[i];
            return true;
        }

        private Rectangle CellRect(int r, int c) =>
            RowSpan(r, out int y, out int h) && ColSpan(c, out int x, out int w) ? new Rectangle(x, y, w, h) : Rectangle.Empty;

        private void HitTest(int x, int y, out int row, out int col)
        {
            EnsureLayout();
            row = col = -1;
            if (!_area.Contains(x, y)) return;
            row = Find(y - _area.Top, _fixedRows, RowHeight, _fixedHeight, _scrollRows, _rowTop, ScrollY);
            col = Find(x - _area.Left, _fixedCols, ColWidth, _fixedWidth, _scrollCols, _colLeft, ScrollX);
            if (row < 0 || col < 0) row = col = -1;
        }

        private static int Find(int pos, List<int> fixedItems, Func<int, int> size, int fixedSize, List<int> items, int[] starts, int scroll)
        {
            if (pos < fixedSize)
            {
                foreach (int f in fixedItems) { pos -= size(f); if (pos < 0) return f; }
                return fixedItems.Count > 0 ? fixedItems[fixedItems.Count - 1] : -1;
            }
            pos = pos - fixedSize + scroll;
            int i = Array.BinarySearch(starts, pos);
            if (i < 0) i = ~i - 1;
            return i >= 0 && i < items.Count ? items[i] : -1;
        }

        /// <summary>Scrolls so that the cell is in view.</summary>
        public void ShowCell(int row, int col)
        {
            EnsureLayout();
            int i = row >= Rows.Fixed ? _scrollRows.BinarySearch(row) : -1;
            if (i >= 0 && _vsb.Visible)
            {
                int view = _area.Height - _fixedHeight;
                if (_rowTop[i] < _vsb.Value) SetBar(_vsb, _rowTop[i]);
                else if (_rowTop[i + 1] > _vsb.Value + view) SetBar(_vsb, _rowTop[i + 1] - view);
            }
            int j = col >= Cols.NoScroll ? _scrollCols.BinarySearch(col) : -1;
            if (j >= 0 && _hsb.Visible)
            {
                int view = _area.Width - _fixedWidth;
                if (_colLeft[j] < _hsb.Value) SetBar(_hsb, _colLeft[j]);
                else if (_colLeft[j + 1] > _hsb.Value + view) SetBar(_hsb, _colLeft[j + 1] - view);
            }
        }

        public void AutoSizeCols() => AutoSizeCols(0);

        /// <summary>Sizes each visible column to its widest text plus <paramref name="extraSpace"/> pixels.
        /// Only the longest texts of a column are measured, which keeps large outlines fast.</summary>
        public void AutoSizeCols(int extraSpace)
        {
            const int Candidates = 20;
            using (Graphics g = CreateGraphics())
            {
                for (int c = 0; c < Cols.Count; c++)
                {
                    if (!Cols[c].Visible) continue;
                    var longest = new List<KeyValuePair<int, int>>(); // (score, row)
                    for (int r = 0; r < Rows.Count; r++)
                    {
                        if (!Rows[r].Visible) continue;
                        int score = GetDataDisplay(r, c).Length * 8 + ContentIndent(r, c);
                        if (longest.Count < Candidates) longest.Add(new KeyValuePair<int, int>(score, r));
                        else
                        {
                            int min = 0;
                            for (int k = 1; k < longest.Count; k++) if (longest[k].Key < longest[min].Key) min = k;
                            if (score > longest[min].Key) longest[min] = new KeyValuePair<int, int>(score, r);
                        }
                    }
                    int width = 0;
                    foreach (var kv in longest)
                    {
                        int r = kv.Value;
                        CellStyle style = ResolveStyle(r, c, false);
                        float textWidth = g.MeasureString(GetDataDisplay(r, c), style.Font ?? Font).Width;
                        Image img = null;
                        Rows[r].Images?.TryGetValue(c, out img);
                        width = Math.Max(width, (int)Math.Ceiling(textWidth) + ContentIndent(r, c) + (img?.Width + 2 ?? 0) + 6);
                    }
                    Cols[c].Width = width + extraSpace;
                }
            }
        }
        #endregion

        #region Tree
        private int TreeLevel(int r)
        {
            for (int i = r; i >= Rows.Fixed; i--)
                if (Rows[i].Node != null) return Rows[i].Node.Level + (i == r ? 0 : 1);
            return 0;
        }

        private bool NodeHasChildren(int r) =>
            r + 1 < Rows.Count && (Rows[r + 1].Node == null || Rows[r + 1].Node.Level > Rows[r].Node.Level);

        /// <summary>Space left of the text: the tree indent and glyph in the tree column.</summary>
        private int ContentIndent(int r, int c) =>
            c == Tree.Column && r >= Rows.Fixed ? (TreeLevel(r) + 1) * Tree.Indent : 0;

        private bool OnGlyph(int r, int c, int x)
        {
            if (c != Tree.Column || r < Rows.Fixed || Rows[r].Node == null || !ColSpan(c, out int left, out _)) return false;
            int glyph = left + Rows[r].Node.Level * Tree.Indent;
            return x >= glyph && x < glyph + Tree.Indent;
        }
        #endregion

        #region Painting
        internal CellStyle ResolveStyle(int r, int c, bool withSelection)
        {
            var s = new CellStyle();
            s.MergeFrom(Styles.Normal);
            bool isFixed = r < Rows.Fixed || c < Cols.Fixed;
            if (isFixed) s.MergeFrom(Styles[CellStyleEnum.Fixed]);
            s.DataMap = Cols[c].DataMap;
            s.MergeFrom(Rows[r].Style);
            if (withSelection && !isFixed && IsCellSelected(r, c))
            {
                CellStyle focus = Styles[CellStyleEnum.Focus];
                s.MergeFrom(r == _sel.r1 && c == _sel.c1 && !focus.BackColor.IsEmpty ? focus : Styles[CellStyleEnum.Highlight]);
            }
            return s;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            if (!_redraw) return;
            EnsureLayout();
            Graphics g = e.Graphics;
            Color empty = Styles[CellStyleEnum.EmptyArea].BackColor;
            g.Clear(empty.IsEmpty ? SystemColors.AppWorkspace : empty);
            int scrollTop = _area.Top + _fixedHeight, scrollLeft = _area.Left + _fixedWidth;
            // Scrollable cells first, then the fixed bands drawn over them.
            PaintBlock(g, _scrollRows, _scrollCols, Rectangle.FromLTRB(scrollLeft, scrollTop, _area.Right, _area.Bottom));
            PaintBlock(g, _fixedRows, _scrollCols, Rectangle.FromLTRB(scrollLeft, _area.Top, _area.Right, scrollTop));
            PaintBlock(g, _scrollRows, _fixedCols, Rectangle.FromLTRB(_area.Left, scrollTop, scrollLeft, _area.Bottom));
            PaintBlock(g, _fixedRows, _fixedCols, Rectangle.FromLTRB(_area.Left, _area.Top, scrollLeft, scrollTop));
            g.ResetClip();
            if (BorderStyle == Util.BaseControls.BorderStyleEnum.FixedSingle)
                g.DrawRectangle(SystemPens.ControlDark, 0, 0, Width - 1, Height - 1);
        }

        private void PaintBlock(Graphics g, List<int> rows, List<int> cols, Rectangle clip)
        {
            if (clip.Width <= 0 || clip.Height <= 0 || rows.Count == 0 || cols.Count == 0) return;
            g.SetClip(clip);
            int first = 0;
            if (rows == _scrollRows)
            {
                first = Array.BinarySearch(_rowTop, ScrollY);
                if (first < 0) first = ~first - 1;
                first = Math.Max(0, first);
            }
            for (int i = first; i < rows.Count; i++)
            {
                int r = rows[i];
                RowSpan(r, out int y, out int h);
                if (y >= clip.Bottom) break;
                foreach (int c in cols)
                {
                    ColSpan(c, out int x, out int w);
                    if (x >= clip.Right) break;
                    if (x + w <= clip.Left || w <= 0 || h <= 0) continue;
                    var bounds = new Rectangle(x, y, w, h);
                    CellStyle style = ResolveStyle(r, c, true);
                    if (DrawMode == DrawModeEnum.OwnerDraw)
                    {
                        var args = new OwnerDrawCellEventArgs(this, g, r, c, bounds, style);
                        OnOwnerDrawCell(args);
                        if (args.Handled) continue;
                    }
                    PaintCell(g, r, c, bounds, style, DrawCellFlags.All);
                }
            }
        }

        internal void PaintCell(Graphics g, int r, int c, Rectangle rect, CellStyle style, DrawCellFlags flags)
        {
            bool isFixed = r < Rows.Fixed || c < Cols.Fixed;
            if ((flags & DrawCellFlags.Background) != 0)
            {
                using (var b = new SolidBrush(style.BackColor)) g.FillRectangle(b, rect);
                // Only the TileStretch layout draws a background image here, while the real grid
                // draws it for the other layouts as well.
                if (style.BackgroundImage != null && style.BackgroundImageLayout == ImageAlignEnum.TileStretch)
                    g.DrawImage(style.BackgroundImage, rect);
            }
            if ((flags & DrawCellFlags.Content) != 0)
            {
                Rectangle content = Rectangle.FromLTRB(rect.Left + 2 + ContentIndent(r, c), rect.Top, rect.Right - 2, rect.Bottom);
                if (c == Tree.Column && Rows[r].Node != null && r >= Rows.Fixed && NodeHasChildren(r) &&
                    (Tree.Style & TreeStyleFlags.Symbols) != 0)
                    PaintGlyph(g, rect.Left + Rows[r].Node.Level * Tree.Indent, rect, Rows[r].Node.Expanded);
                Image img = null;
                Rows[r].Images?.TryGetValue(c, out img);
                if (img != null)
                {
                    g.DrawImage(img, content.Left, rect.Top + (rect.Height - img.Height) / 2, img.Width, img.Height);
                    content = Rectangle.FromLTRB(content.Left + img.Width + 2, content.Top, content.Right, content.Bottom);
                }
                object data = GetData(r, c);
                string text = GetDataDisplay(r, c);
                if (text.Length > 0 && content.Width > 0)
                {
                    StringAlignment align = style.Align ?? (isFixed ? StringAlignment.Near :
                        data is double || data is float || data is decimal || data is int || data is long || data is short
                            ? StringAlignment.Far : StringAlignment.Near);
                    using (var sf = new StringFormat(StringFormatFlags.NoWrap) { Alignment = align, LineAlignment = StringAlignment.Center, Trimming = StringTrimming.EllipsisCharacter })
                    using (var b = new SolidBrush(style.ForeColor))
                        g.DrawString(text, style.Font ?? Font, b, content, sf);
                }
            }
            if ((flags & DrawCellFlags.Border) != 0)
            {
                // Grid lines use fixed system pens and ignore any border setting of the cell's
                // style, which is where the real grid takes its lines from.
                Pen pen = isFixed ? SystemPens.ControlDark : SystemPens.ControlLight;
                g.DrawLine(pen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);
                g.DrawLine(pen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);
            }
        }

        private void PaintGlyph(Graphics g, int left, Rectangle rect, bool expanded)
        {
            const int size = 8;
            int x = left + (Tree.Indent - size) / 2, y = rect.Top + (rect.Height - size) / 2;
            using (var pen = new Pen(Tree.LineColor))
            {
                g.FillRectangle(SystemBrushes.Window, x, y, size, size);
                g.DrawRectangle(pen, x, y, size, size);
                g.DrawLine(SystemPens.WindowText, x + 2, y + size / 2, x + size - 2, y + size / 2);
                if (!expanded) g.DrawLine(SystemPens.WindowText, x + size / 2, y + 2, x + size / 2, y + size - 2);
            }
        }
        #endregion

        #region Mouse and keyboard
        protected override void OnMouseDown(MouseEventArgs e)
        {
            HitTest(e.X, e.Y, out _mouseRow, out _mouseCol);
            var args = new BeforeMouseDownEventArgs(e.Button);
            BeforeMouseDown?.Invoke(this, args);
            if (!args.Cancel && e.Button == MouseButtons.Left)
            {
                if (!Focused) Focus();
                int r = _mouseRow, c = _mouseCol;
                if (r >= Rows.Fixed && c >= 0)
                {
                    if (OnGlyph(r, c, e.X) && NodeHasChildren(r)) Rows[r].Node.Expanded = !Rows[r].Node.Expanded;
                    else if (c >= Cols.Fixed)
                    {
                        if ((ModifierKeys & Keys.Shift) != 0 && _sel.r1 >= 0) SetSelection(_sel.r1, _sel.c1, r, c);
                        else SetSelection(r, c, r, c);
                        _dragging = SelectionMode == SelectionModeEnum.CellRange;
                    }
                }
            }
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            HitTest(e.X, e.Y, out _mouseRow, out _mouseCol);
            if (_dragging && e.Button == MouseButtons.Left && _mouseRow >= Rows.Fixed && _mouseCol >= Cols.Fixed)
                SetSelection(_sel.r1, _sel.c1, _mouseRow, _mouseCol);
            base.OnMouseMove(e);
        }

        protected override void OnMouseUp(MouseEventArgs e) { _dragging = false; base.OnMouseUp(e); }

        protected override void OnMouseDoubleClick(MouseEventArgs e)
        {
            base.OnMouseDoubleClick(e);
            if (e.Button == MouseButtons.Left && _mouseRow >= 0 && _mouseCol >= 0) StartEditing(_mouseRow, _mouseCol, null);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (_vsb.Visible) SetBar(_vsb, _vsb.Value - e.Delta / 120 * 3 * Math.Max(1, Rows.DefaultSize));
            base.OnMouseWheel(e);
        }

        protected override void OnResize(EventArgs e) { _layoutDirty = true; base.OnResize(e); }

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right:
                case Keys.PageUp: case Keys.PageDown: case Keys.Home: case Keys.End: return true;
            }
            return base.IsInputKey(keyData);
        }

        /// <summary>Typed characters go to the cell, not to the form's menu and toolbar mnemonics.</summary>
        protected override bool IsInputChar(char charCode) => !char.IsControl(charCode) || base.IsInputChar(charCode);

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            EnsureLayout();
            int page = Math.Max(1, (_area.Height - _fixedHeight) / Math.Max(1, Rows.DefaultSize));
            switch (e.KeyCode)
            {
                // Only copying is done here, while with AutoClipboard the real grid also handles
                // the cut, paste and delete keys.
                case Keys.C when e.Control && AutoClipboard: CopySelection(); break;
                case Keys.F2: StartEditing(_sel.r1, _sel.c1, null); break;
                // Other KeyActionEnter settings leave Enter unhandled here, while the real grid
                // moves across or does nothing according to them.
                case Keys.Enter when KeyActionEnter == KeyActionEnum.MoveDown: MoveCursor(1, 0, false); break;
                case Keys.Up: MoveCursor(-1, 0, e.Shift); break;
                case Keys.Down: MoveCursor(1, 0, e.Shift); break;
                case Keys.PageUp: MoveCursor(-page, 0, e.Shift); break;
                case Keys.PageDown: MoveCursor(page, 0, e.Shift); break;
                case Keys.Left: MoveCursor(0, -1, e.Shift); break;
                case Keys.Right: MoveCursor(0, 1, e.Shift); break;
                // Home and End are accepted as input keys but move nothing here, while the real
                // grid moves the cursor to the first or last column with them.
                default: return;
            }
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (!e.Handled && !char.IsControl(e.KeyChar) && CanEdit(_sel.r1, _sel.c1))
            {
                StartEditing(_sel.r1, _sel.c1, e.KeyChar.ToString());
                e.Handled = true;
            }
        }

        /// <summary>Moves the cursor (or the selection's far corner with Shift) over displayed cells.</summary>
        private void MoveCursor(int dRow, int dCol, bool extend)
        {
            var cols = _fixedCols.FindAll(x => x >= Cols.Fixed);
            cols.AddRange(_scrollCols);
            if (_scrollRows.Count == 0 || cols.Count == 0) return;
            extend &= SelectionMode == SelectionModeEnum.CellRange && _sel.r1 >= 0;
            int fromR = extend ? _sel.r2 : _sel.r1, fromC = extend ? _sel.c2 : _sel.c1;
            int i = _scrollRows.BinarySearch(fromR), j = cols.BinarySearch(fromC);
            i = i < 0 ? 0 : Math.Max(0, Math.Min(_scrollRows.Count - 1, i + dRow));
            j = j < 0 ? 0 : Math.Max(0, Math.Min(cols.Count - 1, j + dCol));
            int r = _scrollRows[i], c = cols[j];
            if (extend) SetSelection(_sel.r1, _sel.c1, r, c); else SetSelection(r, c, r, c);
            ShowCell(r, c);
        }

        private void CopySelection()
        {
            CellRange sel = Selection;
            if (sel.r1 < 0) return;
            var sb = new StringBuilder();
            for (int r = sel.TopRow; r <= sel.BottomRow; r++)
            {
                if (!Rows[r].Visible) continue;
                var cells = new List<string>();
                for (int c = sel.LeftCol; c <= sel.RightCol; c++) if (Cols[c].Visible) cells.Add(GetDataDisplay(r, c));
                sb.Append(string.Join("\t", cells)).Append("\r\n");
            }
            if (sb.Length > 0) Clipboard.SetText(sb.ToString());
        }
        #endregion

        #region Editing
        private bool CanEdit(int r, int c) =>
            AllowEditing && r >= Rows.Fixed && c >= Cols.Fixed && r < Rows.Count && c < Cols.Count &&
            Rows[r].AllowEditing && Cols[c].AllowEditing;

        private sealed class MapItem
        {
            public object Key, Text;
            public override string ToString() => Convert.ToString(Text, CultureInfo.CurrentCulture);
        }

        /// <summary>Opens a text box (a drop-down list for DataMap and ComboList columns) over the cell.</summary>
        private void StartEditing(int r, int c, string initial)
        {
            if (!CanEdit(r, c)) return;
            FinishEditing(true);
            var before = new RowColEventArgs(r, c);
            BeforeEdit?.Invoke(this, before);
            if (before.Cancel) return;
            ShowCell(r, c);
            Rectangle rect = CellRect(r, c);
            if (rect.IsEmpty) return;
            IDictionary map = Cols[c].DataMap;
            string list = Cols[c].ComboList;
            Control editor;
            if (map != null || !string.IsNullOrEmpty(list))
            {
                // The editor is always a drop-down-only list here, while in the real grid a
                // ComboList starting with '|' gives an editable combo box.
                var cb = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
                var items = new List<MapItem>();
                if (map != null) for (IDictionaryEnumerator en = map.GetEnumerator(); en.MoveNext();) items.Add(new MapItem { Key = en.Key, Text = en.Value });
                else foreach (string item in list.Split('|')) if (item.Length > 0) items.Add(new MapItem { Key = item, Text = item });
                foreach (MapItem item in items)
                {
                    int k = cb.Items.Add(item);
                    if (Equals(item.Key, GetData(r, c)) || (map == null && Equals(item.Key, Convert.ToString(GetData(r, c), CultureInfo.CurrentCulture)))) cb.SelectedIndex = k;
                }
                editor = cb;
            }
            else
            {
                var tb = new TextBox { Text = initial ?? Convert.ToString(GetData(r, c), CultureInfo.CurrentCulture) };
                tb.SelectionStart = tb.Text.Length;
                editor = tb;
            }
            editor.Font = ResolveStyle(r, c, false).Font ?? Font;
            editor.Bounds = rect;
            editor.KeyDown += OnEditorKeyDown;
            editor.Leave += (s, e) => FinishEditing(true);
            _editRow = r; _editCol = c; _editor = editor;
            Controls.Add(editor);
            editor.Focus();
        }

        private void OnEditorKeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode != Keys.Enter && e.KeyCode != Keys.Escape) return;
            e.Handled = e.SuppressKeyPress = true;
            FinishEditing(e.KeyCode == Keys.Enter);
            Focus();
        }

        /// <summary>Closes the editor; on commit writes the value, converted to the column's DataType.</summary>
        private void FinishEditing(bool commit)
        {
            Control ed = _editor;
            if (ed == null) return;
            _editor = null;
            if (commit && _editRow < Rows.Count && _editCol < Cols.Count)
            {
                object value = ed is ComboBox cb ? (cb.SelectedItem as MapItem)?.Key ?? GetData(_editRow, _editCol) : ed.Text;
                Type type = Cols[_editCol].DataType;
                if (value is string s && type != null && type != typeof(string))
                {
                    try { value = s.Length == 0 ? null : Convert.ChangeType(s, type, CultureInfo.CurrentCulture); }
                    catch (Exception ex) when (ex is FormatException || ex is InvalidCastException || ex is OverflowException) { commit = false; }
                }
                if (commit) SetData(_editRow, _editCol, value);
            }
            if (ed.Focused) Focus();
            Controls.Remove(ed);
            if (IsHandleCreated) BeginInvoke((Action)ed.Dispose); else ed.Dispose();
            Invalidate();
        }
        #endregion

        public void BeginInit() => SuspendLayout();
        public virtual void EndInit() { ResumeLayout(false); LayoutChanged(); }
    }
}
