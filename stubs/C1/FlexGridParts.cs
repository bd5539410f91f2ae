// Stand-in for ComponentOne's C1FlexGrid, written for this project: rows, columns, nodes, styles,
// ranges, event arguments and enums that the project's files use. Only called members are here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text.RegularExpressions;

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle }
}

namespace C1.Win.C1FlexGrid
{
    public enum AllowMergingEnum { None, Spill, Nodes }
    public enum AllowDraggingEnum { None }
    public enum DrawModeEnum { Normal, OwnerDraw }
    [Flags] public enum EditFlags { None = 0 }
    public enum KeyActionEnum { None, MoveDown }
    /// <summary>CellRange: blocks of cells; Cell: one cell; Row: whole rows.</summary>
    public enum SelectionModeEnum { CellRange, Cell, Row }
    [Flags]
    public enum TreeStyleFlags { None = 0, Lines = 1, Symbols = 2, Leaf = 4, ButtonBar = 8, Simple = 3, SimpleLeaf = 7, Complete = 11 }
    public enum CellStyleEnum
    {
        Normal, Alternate, Fixed, Highlight, Focus, Editor, Search, Frozen, EmptyArea,
        SelectedColumnHeader, SelectedRowHeader, GrandTotal, Subtotal0, Subtotal1, Subtotal2, Subtotal3, Subtotal4, Subtotal5
    }
    public enum ImageAlignEnum { Hide, TileStretch }
    public enum VisualStyle { Custom }
    [Flags] public enum DrawCellFlags { Background = 1, Border = 2, Content = 4, All = 7 }

    /// <summary>A block of cells; r1/c1 is the anchor, r2/c2 the extent.</summary>
    public struct CellRange
    {
        public int r1, c1, r2, c2;
        internal CellRange(int row1, int col1, int row2, int col2) { r1 = row1; c1 = col1; r2 = row2; c2 = col2; }
        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);
        internal bool Contains(int r, int c) => r >= TopRow && r <= BottomRow && c >= LeftCol && c <= RightCol;
    }

    public class RangeEventArgs : EventArgs
    {
        internal RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
        public bool Cancel { get; set; }
    }

    public class RowColEventArgs : EventArgs
    {
        internal RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }

    public class BeforeMouseDownEventArgs : EventArgs
    {
        internal BeforeMouseDownEventArgs(System.Windows.Forms.MouseButtons button) { Button = button; }
        public System.Windows.Forms.MouseButtons Button { get; }
        public bool Cancel { get; set; }
    }

    public class OwnerDrawCellEventArgs : EventArgs
    {
        private readonly C1FlexGrid _grid;
        private readonly CellStyle _style;
        private readonly int _col;
        internal OwnerDrawCellEventArgs(C1FlexGrid grid, Graphics g, int row, int col, Rectangle bounds, CellStyle style)
        {
            _grid = grid; Graphics = g; Row = row; _col = col; Bounds = bounds; _style = style;
        }
        public Graphics Graphics { get; }
        public int Row { get; }
        public Rectangle Bounds { get; }
        /// <summary>True once the cell has been drawn here, so the grid does not draw it again.</summary>
        public bool Handled { get; set; }
        public void DrawCell(DrawCellFlags flags)
        {
            _grid.PaintCell(Graphics, Row, _col, Bounds, _style, flags);
            Handled = true;
        }
    }

    /// <summary>Cell appearance. Unset colours are Color.Empty and an unset font is null.</summary>
    public class CellStyle
    {
        internal CellStyle() { }
        internal Color BackColor, ForeColor;
        internal Font Font;
        public Image BackgroundImage { get; set; }
        public ImageAlignEnum BackgroundImageLayout { get; set; } = ImageAlignEnum.Hide;
        public IDictionary DataMap { get; set; }
        internal StringAlignment? Align;

        /// <summary>Copies every property that is set on <paramref name="s"/> onto this style.</summary>
        internal void MergeFrom(CellStyle s)
        {
            if (s == null) return;
            if (!s.BackColor.IsEmpty) BackColor = s.BackColor;
            if (!s.ForeColor.IsEmpty) ForeColor = s.ForeColor;
            if (s.Font != null) Font = s.Font;
            if (s.BackgroundImage != null) { BackgroundImage = s.BackgroundImage; BackgroundImageLayout = s.BackgroundImageLayout; }
            if (s.DataMap != null) DataMap = s.DataMap;
            if (s.Align.HasValue) Align = s.Align;
        }

        /// <summary>
        /// Only BackColor, ForeColor, Font, TextAlign and BackgroundImageLayout are read in this
        /// stub. Any other element of a style definition is skipped without notice, such as Border,
        /// Margins or WordWrap. C1FlexGrid applies those elements from its style strings.
        /// </summary>
        internal void SetProperty(string prop, string value)
        {
            switch (prop.Trim().ToLowerInvariant())
            {
                case "backcolor": BackColor = ParseColor(value); break;
                case "forecolor": ForeColor = ParseColor(value); break;
                case "font": Font = ParseFont(value) ?? Font; break;
                // Only the horizontal part of a C1FlexGrid TextAlign value is kept, taken from its
                // prefix. For example, "CenterCenter" and "CenterTop" both give Center, and
                // "RightBottom" gives Far. "GeneralCenter" matches no prefix and leaves Align
                // null. The vertical alignment is lost, whereas C1FlexGrid keeps the full
                // TextAlignEnum value.
                case "textalign":
                    string v = value.Trim();
                    Align = v.StartsWith("Center") ? StringAlignment.Center : v.StartsWith("Right") ? StringAlignment.Far
                          : v.StartsWith("Left") ? StringAlignment.Near : (StringAlignment?)null;
                    break;
                case "backgroundimagelayout":
                    if (Enum.TryParse(value.Trim(), out ImageAlignEnum layout)) BackgroundImageLayout = layout;
                    break;
            }
        }

        private static Color ParseColor(string value)
        {
            string[] parts = value.Split(',');
            if (parts.Length >= 3)
            {
                int[] n = Array.ConvertAll(parts, p => int.Parse(p.Trim(), CultureInfo.InvariantCulture));
                return n.Length == 4 ? Color.FromArgb(n[0], n[1], n[2], n[3]) : Color.FromArgb(n[0], n[1], n[2]);
            }
            Color c = Color.FromName(value.Trim());
            return c.IsKnownColor ? c : Color.Empty;
        }

        // "Microsoft Sans Serif, 8.25pt, style=Bold"
        private static Font ParseFont(string value)
        {
            string[] parts = value.Split(',');
            if (parts.Length < 2) return null;
            if (!float.TryParse(parts[1].Trim().Replace("pt", ""), NumberStyles.Float, CultureInfo.InvariantCulture, out float size) || size <= 0)
                return null;
            FontStyle style = FontStyle.Regular;
            for (int i = 2; i < parts.Length; i++)
            {
                string p = parts[i].Trim();
                if (p.StartsWith("style=")) p = p.Substring(6);
                if (Enum.TryParse(p, true, out FontStyle fs)) style |= fs;
            }
            return new Font(parts[0].Trim(), size, style);
        }
    }

    /// <summary>The grid's named styles; the CellStyleEnum names always exist.</summary>
    public class CellStyleCollection
    {
        private readonly Dictionary<string, CellStyle> _styles = new Dictionary<string, CellStyle>(StringComparer.OrdinalIgnoreCase);
        private static readonly Regex StyleDef = new Regex(@"([^{}\t]+)\{([^}]*)\}");

        internal CellStyleCollection()
        {
            foreach (string name in Enum.GetNames(typeof(CellStyleEnum))) _styles[name] = new CellStyle();
            Normal.BackColor = SystemColors.Window; Normal.ForeColor = SystemColors.WindowText;
            this[CellStyleEnum.Fixed].BackColor = SystemColors.Control; this[CellStyleEnum.Fixed].ForeColor = SystemColors.ControlText;
            this[CellStyleEnum.Highlight].BackColor = SystemColors.Highlight; this[CellStyleEnum.Highlight].ForeColor = SystemColors.HighlightText;
            this[CellStyleEnum.EmptyArea].BackColor = SystemColors.AppWorkspace;
        }

        internal CellStyle Normal => _styles["Normal"];

        /// <summary>The named style, or null when there is none of that name.</summary>
        public CellStyle this[string name] => _styles.TryGetValue(name, out CellStyle s) ? s : null;
        public CellStyle this[CellStyleEnum style] => _styles[style.ToString()];

        /// <summary>Reads "Name{Prop:Value;...}" definitions (tab separated) into the styles.</summary>
        public void ParseString(string styles)
        {
            if (styles == null) return;
            foreach (Match m in StyleDef.Matches(styles))
            {
                string name = m.Groups[1].Value.Trim();
                if (name.Length == 0) continue;
                if (!_styles.TryGetValue(name, out CellStyle style)) _styles[name] = style = new CellStyle();
                foreach (string prop in m.Groups[2].Value.Split(';'))
                {
                    int colon = prop.IndexOf(':');
                    if (colon > 0) style.SetProperty(prop.Substring(0, colon), prop.Substring(colon + 1));
                }
            }
        }
    }

    public class Node
    {
        internal Node(Row row, int level) { Row = row; Level = level; }
        public Row Row { get; }
        public int Level { get; }
        private bool _expanded = true;
        public bool Expanded
        {
            get => _expanded;
            set { if (_expanded != value) { _expanded = value; Row.Grid.LayoutChanged(); } }
        }
        /// <summary>Expands every parent node and scrolls the row into view.</summary>
        public void EnsureVisible()
        {
            var rows = Row.Grid.Rows;
            int level = Level;
            for (int i = Row.Index - 1; i >= 0 && level > 0; i--)
            {
                Node n = rows[i].Node;
                if (n != null && n.Level < level) { n.Expanded = true; level = n.Level; }
            }
            Row.Grid.ShowCell(Row.Index, Math.Max(Row.Grid.Tree.Column, 0));
        }
    }

    public class Row
    {
        internal readonly C1FlexGrid Grid;
        internal int Index;
        internal List<object> Data = new List<object>();
        internal Dictionary<int, Image> Images;
        internal Row(C1FlexGrid grid) { Grid = grid; }

        public object this[int col]
        {
            get => Grid.GetData(Index, col);
            set => Grid.SetData(Index, col, value);
        }
        private bool _visible = true;
        public bool Visible { get => _visible; set { _visible = value; Grid.LayoutChanged(); } }
        private int _height = -1;
        /// <summary>Row height in pixels; -1 uses Rows.DefaultSize.</summary>
        public int Height { get => _height; set { _height = value; Grid.LayoutChanged(); } }
        private CellStyle _style;
        public CellStyle Style { get => _style; set { _style = value; Grid.Invalidate(); } }
        public bool AllowEditing { get; set; } = true;
        public object UserData { get; set; }
        public Node Node { get; internal set; }
        public bool IsNode => Node != null;
    }

    public class Column
    {
        private readonly C1FlexGrid _grid;
        internal Column(C1FlexGrid grid) { _grid = grid; }
        private bool _visible = true;
        public bool Visible { get => _visible; set { _visible = value; _grid.LayoutChanged(); } }
        private int _width = -1;
        /// <summary>Column width in pixels; -1 uses the default width.</summary>
        public int Width { get => _width; set { _width = value; _grid.LayoutChanged(); } }
        public Type DataType { get; set; }
        public bool AllowEditing { get; set; } = true;
        public IDictionary DataMap { get; set; }
        /// <summary>Format string for the display of IFormattable values.</summary>
        public string Format { get; set; }
        /// <summary>"a|b|c": the choices of the cell editor's drop-down list.</summary>
        public string ComboList { get; set; }
        public object UserData { get; set; }
    }

    public class RowCollection
    {
        private readonly C1FlexGrid _grid;
        private readonly List<Row> _rows = new List<Row>();
        internal RowCollection(C1FlexGrid grid) { _grid = grid; }

        public Row this[int index] => _rows[index];
        public int Count
        {
            get => _rows.Count;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                if (value < _rows.Count) _rows.RemoveRange(value, _rows.Count - value);
                while (_rows.Count < value) _rows.Add(new Row(_grid) { Index = _rows.Count });
                if (_fixed > value) _fixed = value;
                _grid.RowsChanged(true);
            }
        }
        private int _fixed = 1;
        public int Fixed
        {
            get => _fixed;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                _fixed = value;
                if (value > _rows.Count) Count = value;
                _grid.LayoutChanged();
            }
        }
        private int _defaultSize = 17;
        public int DefaultSize { get => _defaultSize; set { _defaultSize = value; _grid.LayoutChanged(); } }

        public Row Add() => Insert(_rows.Count, -1);
        public Node AddNode(int level) => Insert(_rows.Count, level).Node;
        public Node InsertNode(int index, int level) => Insert(index, level).Node;

        private Row Insert(int index, int level)
        {
            if (index < 0 || index > _rows.Count) throw new ArgumentOutOfRangeException(nameof(index));
            var row = new Row(_grid);
            if (level >= 0) row.Node = new Node(row, level);
            _rows.Insert(index, row);
            for (int i = index; i < _rows.Count; i++) _rows[i].Index = i;
            _grid.RowsChanged();
            return row;
        }
    }

    public class ColumnCollection
    {
        private readonly C1FlexGrid _grid;
        private readonly List<Column> _cols = new List<Column>();
        internal ColumnCollection(C1FlexGrid grid) { _grid = grid; }

        public Column this[int index] => _cols[index];
        public int Count
        {
            get => _cols.Count;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                if (value < _cols.Count)
                {
                    _cols.RemoveRange(value, _cols.Count - value);
                    for (int r = 0; r < _grid.Rows.Count; r++)
                    {
                        var data = _grid.Rows[r].Data;
                        if (data.Count > value) data.RemoveRange(value, data.Count - value);
                    }
                }
                while (_cols.Count < value) _cols.Add(new Column(_grid));
                if (_fixed > value) _fixed = value;
                _grid.RowsChanged();
            }
        }
        private int _fixed = 1;
        public int Fixed
        {
            get => _fixed;
            set
            {
                if (value < 0) throw new ArgumentOutOfRangeException(nameof(value));
                if (value > _cols.Count) Count = value;
                _fixed = value; _grid.LayoutChanged();
            }
        }
        private int _frozen;
        /// <summary>Columns after the fixed ones that stay in place when the grid scrolls sideways.</summary>
        public int Frozen { get => _frozen; set { _frozen = Math.Max(0, value); _grid.LayoutChanged(); } }
        internal int NoScroll => Math.Min(_cols.Count, _fixed + _frozen);
        internal int DefaultSize = 75;
    }

    /// <summary>Outline settings: which column shows the tree, and collapsing by level.</summary>
    public class GridTree
    {
        private readonly C1FlexGrid _grid;
        internal GridTree(C1FlexGrid grid) { _grid = grid; }
        private int _column = -1;
        public int Column { get => _column; set { _column = value; _grid.LayoutChanged(); } }
        public int Indent { get; set; } = 16;
        public Color LineColor { get; set; } = Color.Gray;
        public TreeStyleFlags Style { get; set; } = TreeStyleFlags.Complete;

        /// <summary>Expands nodes above <paramref name="level"/> and collapses the others.</summary>
        public void Show(int level)
        {
            for (int i = 0; i < _grid.Rows.Count; i++)
            {
                Node n = _grid.Rows[i].Node;
                if (n != null) n.Expanded = n.Level < level;
            }
        }
    }
}
