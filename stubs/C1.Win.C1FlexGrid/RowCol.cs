// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): rows,
// columns, their collections, tree nodes, cell ranges and hit-test results, as the program uses them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>What rows and columns have in common.</summary>
    public abstract class RowCol
    {
        internal C1FlexGrid _grid;
        internal int _index = -1;
        private bool _visible = true;
        private CellStyle _style;

        public C1FlexGrid Grid => _grid;
        public int Index => _index;
        public object UserData { get; set; }
        public bool AllowEditing { get; set; } = true;
        public bool AllowMerging { get; set; }
        public bool AllowResizing { get; set; } = true;
        public bool AllowDragging { get; set; } = true;
        public bool Visible { get => _visible; set { if (_visible != value) { _visible = value; _grid?.LayoutChanged(); } } }
        /// <summary>Visible and not hidden by a collapsed tree node or a filter.</summary>
        public abstract bool IsVisible { get; }
        public abstract bool Selected { get; set; }

        internal CellStyle StyleOrNull => _style;
        /// <summary>The style of the whole row or column. Reading it gives a style of its own
        /// (made on first use) so that its settings can be changed in place.</summary>
        public CellStyle Style
        {
            // Reading Style creates and keeps a new unnamed style on first use, as StyleNew does,
            // whereas in C1FlexGrid Style gives null for a row or column with no custom style and
            // only StyleNew creates one.
            get { return _style ?? (_style = _grid?.Styles.CreateUnnamed()); }
            set { _style = value; _grid?.Invalidate(); }
        }
        public CellStyle StyleNew => Style;
        public CellStyle StyleDisplay => _style ?? _grid?.Styles.Normal;

        public Type DataType { get => DataTypeCore; set => DataTypeCore = value; }
        internal abstract Type DataTypeCore { get; set; }

        internal TextAlignEnum? _textAlign, _textAlignFixed;
        internal ImageAlignEnum? _imageAlign, _imageAlignFixed;
        public TextAlignEnum TextAlign { get => _textAlign ?? TextAlignEnum.GeneralCenter; set { _textAlign = value; _grid?.Invalidate(); } }
        public TextAlignEnum TextAlignFixed { get => _textAlignFixed ?? TextAlignEnum.GeneralCenter; set { _textAlignFixed = value; _grid?.Invalidate(); } }
        public ImageAlignEnum ImageAlign { get => _imageAlign ?? ImageAlignEnum.LeftCenter; set { _imageAlign = value; _grid?.Invalidate(); } }
        public ImageAlignEnum ImageAlignFixed { get => _imageAlignFixed ?? ImageAlignEnum.LeftCenter; set { _imageAlignFixed = value; _grid?.Invalidate(); } }
        public string Format { get; set; }
        public string EditMask { get; set; }
        /// <summary>Choices for the cell editor, separated by "|"; a leading "|" lets the user type
        /// other values too; "..." gives a button that raises CellButtonClick.</summary>
        public string ComboList { get; set; }
        /// <summary>Maps cell values to the text shown for them (and back when editing).</summary>
        public IDictionary DataMap { get; set; }
        public IDictionary ImageMap { get; set; }
        public bool ImageAndText { get; set; } = true;
        private Control _editor;
        /// <summary>The control that edits the cells of this row or column; the grid hides it
        /// until a cell is edited.</summary>
        public Control Editor { get => _editor; set { _editor = value; _grid?.AdoptEditor(value); } }

        public void Invalidate() => _grid?.Invalidate();
        public void Clear() { UserData = null; _style = null; }
    }

    public class Row : RowCol
    {
        internal readonly Dictionary<Column, object> Data = new Dictionary<Column, object>();
        internal Dictionary<Column, CheckEnum> Checks;
        internal Dictionary<Column, Image> Images;
        internal Dictionary<Column, CellStyle> CellStyles;
        internal Dictionary<Column, object> CellUserData;
        internal object BoundItem;            // the bound data item
        internal bool IsNewRowTemplate;
        internal bool HiddenByTree;
        internal bool HiddenByFilter;
        internal bool _isNode;
        internal int _level;
        internal bool _collapsed;
        private Node _node;
        private bool _selected;
        private int _height = -1;
        private Type _dataType;

        internal Row(C1FlexGrid grid) { _grid = grid; }

        public override bool IsVisible => Visible && !HiddenByTree && !HiddenByFilter;
        public override bool Selected
        {
            get => _selected;
            set { if (_selected != value) { _selected = value; _grid?.Invalidate(); } }
        }
        internal override Type DataTypeCore { get => _dataType; set => _dataType = value; }

        /// <summary>The data item the row shows when the grid is bound; Nothing otherwise.</summary>
        public object DataSource => BoundItem;
        public int DataIndex => _grid == null ? -1 : _grid.DataIndexOf(this);

        /// <summary>Height in pixels; -1 means the collection's DefaultSize.</summary>
        public int Height { get => _height; set { _height = value; _grid?.LayoutChanged(); } }
        public int HeightDisplay
        {
            get => _height >= 0 ? _height : (_grid?.Rows.DefaultSize ?? 19);
            set => Height = value;
        }
        public int Top => _grid?.RowTop(_index) ?? 0;
        public int Bottom => Top + HeightDisplay;

        /// <summary>The text in the row header (the first fixed column); a grid with no fixed column keeps it
        /// aside, out of the row's data.</summary>
        public string Caption
        {
            get => _grid != null && _grid.Cols.Fixed > 0 ? _grid.GetData(_index, 0)?.ToString() : _caption;
            set { if (_grid != null && _grid.Cols.Fixed > 0) _grid.SetData(_index, 0, value); else _caption = value; }
        }
        private string _caption;

        public object this[int col]
        {
            get => _grid.GetData(_index, col);
            set => _grid.SetData(_index, col, value);
        }
        public object this[string colName]
        {
            get => _grid.GetData(_index, _grid.Cols.IndexOf(colName));
            set => _grid.SetData(_index, _grid.Cols.IndexOf(colName), value);
        }

        public bool IsNode
        {
            get => _isNode;
            set { if (_isNode != value) { _isNode = value; _grid?.LayoutChanged(); } }
        }
        /// <summary>The tree node of the row, or Nothing when the row is not a node.</summary>
        public Node Node => _isNode ? (_node ?? (_node = new Node(this))) : null;
    }

    public class Column : RowCol
    {
        internal PropertyDescriptor Bound;
        internal bool AutoGenerated;
        private string _name;
        private string _caption;
        private int _width = -1;
        private Type _dataType;
        private bool _selected;
        private object _filter;

        internal Column(C1FlexGrid grid) { _grid = grid; }

        public string Name { get => _name; set { _name = value; _grid?.ColumnNameChanged(this); } }
        /// <summary>The text in the column header (the first fixed row).</summary>
        public string Caption
        {
            get => _caption ?? _name ?? "";
            set { _caption = value; _grid?.Invalidate(); }
        }
        internal bool HasCaption => _caption != null;
        public string DataField { get => Name; set => Name = value; }

        /// <summary>Width in pixels; -1 means the collection's DefaultSize.</summary>
        public int Width { get => _width; set { _width = value; _grid?.LayoutChanged(); } }
        public int WidthDisplay
        {
            get => _width >= 0 ? _width : (_grid?.Cols.DefaultSize ?? 75);
            set => Width = value;
        }
        public int Left => _grid?.ColLeft(_index) ?? 0;
        public int Right => Left + WidthDisplay;

        public override bool IsVisible => Visible;
        public override bool Selected
        {
            get => _selected;
            set { if (_selected != value) { _selected = value; _grid?.Invalidate(); } }
        }

        internal override Type DataTypeCore
        {
            get => _dataType ?? (Bound != null ? (Nullable.GetUnderlyingType(Bound.PropertyType) ?? Bound.PropertyType) : null);
            set { _dataType = value; _grid?.Invalidate(); }
        }
        /// <summary>The value of this column's cell in the given row.</summary>
        public object this[int row]
        {
            get => _grid.GetData(row, _index);
            set => _grid.SetData(row, _index, value);
        }
        public bool AllowSorting { get; set; } = true;
        public AllowFiltering AllowFiltering { get; set; } = AllowFiltering.Default;
        public SortFlags Sort { get; set; }

        /// <summary>A filter (ConditionFilter or ValueFilter) the rows must pass in this column;
        /// setting it applies it.</summary>
        public object Filter
        {
            get => _filter;
            set { _filter = value; _grid?.ApplyFilters(); }
        }

        public override string ToString() => Name ?? Caption;
    }

    public class RowCollection : IEnumerable
    {
        internal readonly List<Row> List = new List<Row>();
        private readonly C1FlexGrid _grid;
        private int _fixed = 1;
        private int _defaultSize = 19;

        internal RowCollection(C1FlexGrid grid) { _grid = grid; }

        public int Count
        {
            get => List.Count;
            set
            {
                // A bound grid takes its rows from the data source.
                if (_grid.DataSource != null) return;
                if (value < 0) value = 0;
                if (value == List.Count) return;
                if (value > List.Count) InsertRange(List.Count, value - List.Count);
                else RemoveRange(value, List.Count - value);
            }
        }
        public int Fixed
        {
            get => _fixed;
            set
            {
                int old = _fixed;
                _fixed = Math.Max(0, value);
                if (_grid.DataSource != null)
                {
                    for (int i = old; i < _fixed; i++) List.Insert(i, new Row(_grid));
                    for (int i = old - 1; i >= _fixed; i--) List.RemoveAt(i);
                    Reindex();
                }
                else if (List.Count < _fixed) Count = _fixed;
                _grid.LayoutChanged();
            }
        }
        public int Frozen { get; set; }
        public int DefaultSize { get => _defaultSize; set { _defaultSize = value; _grid.LayoutChanged(); } }
        public int MinSize { get; set; }
        public int MaxSize { get; set; }

        public Row this[int index] => List[index];

        /// <summary>Rows whose Selected flag is set (ListBox selection mode).</summary>
        public IList<Row> Selected => List.Where(r => r.Selected).ToList();

        public Row Add() => Insert(List.Count);
        /// <summary>Adds count rows at the end and returns the last one.</summary>
        public Row Add(int count) { InsertRange(List.Count, count); return List.Count > 0 ? List[List.Count - 1] : null; }
        public Row Insert(int index)
        {
            InsertRange(index, 1);
            return List[index];
        }
        /// <summary>Inserts rows; rows added at the end go above the new-row line (AllowAddNew).</summary>
        public void InsertRange(int index, int count)
        {
            if (count <= 0) return;
            if (index >= List.Count && List.Count > 0 && List[List.Count - 1].IsNewRowTemplate) index = List.Count - 1;
            for (int i = 0; i < count; i++) List.Insert(index + i, new Row(_grid));
            _grid.RowsInserted(index, count);
        }
        public void Remove(int index) => RemoveRange(index, 1);
        public void Remove(Row row) { if (row != null && row._index >= 0) Remove(row._index); }
        /// <summary>Removes rows; the new-row line (AllowAddNew) stays at the end.</summary>
        public void RemoveRange(int index, int count)
        {
            if (count <= 0) return;
            if (index + count >= List.Count && List.Count > 0 && List[List.Count - 1].IsNewRowTemplate)
            {
                if (index >= List.Count - 1) { index = Math.Max(0, List.Count - 1 - count); }
                count = Math.Min(count, List.Count - 1 - index);
                if (count <= 0) return;
            }
            List.RemoveRange(index, count);
            _grid.RowsRemoved(index, count);
        }
        public void Move(int from, int to)
        {
            if (from == to) return;
            var r = List[from];
            List.RemoveAt(from);
            List.Insert(to, r);
            _grid.RowMoved(from, to);
        }
        public void MoveRange(int from, int count, int to)
        {
            if (from == to || count <= 0) return;
            var moving = List.GetRange(from, count);
            List.RemoveRange(from, count);
            List.InsertRange(to, moving);
            _grid.RowMoved(from, to);
        }
        public bool Contains(Row row) => List.Contains(row);
        public int IndexOf(Row row) => List.IndexOf(row);
        public void Clear() => Count = 0;

        /// <summary>Inserts a tree node row at the given level.</summary>
        public Node InsertNode(int index, int level)
        {
            var r = Insert(index);
            r._isNode = true;
            r._level = level;
            _grid.LayoutChanged();
            return r.Node;
        }
        public Node AddNode(int level) => InsertNode(List.Count, level);

        internal void Reindex() { for (int i = 0; i < List.Count; i++) List[i]._index = i; }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class ColumnCollection : IEnumerable
    {
        internal readonly List<Column> List = new List<Column>();
        private readonly C1FlexGrid _grid;
        private int _fixed = 1;
        private int _defaultSize = 75;

        internal ColumnCollection(C1FlexGrid grid) { _grid = grid; }

        public int Count
        {
            get => List.Count;
            set
            {
                if (value < 0) value = 0;
                if (value == List.Count) return;
                if (value > List.Count) InsertRange(List.Count, value - List.Count);
                else RemoveRange(value, List.Count - value);
            }
        }
        public int Fixed
        {
            get => _fixed;
            set
            {
                _fixed = Math.Max(0, value);
                if (List.Count < _fixed) Count = _fixed;
                _grid.LayoutChanged();
            }
        }
        public int Frozen { get; set; }
        public int DefaultSize { get => _defaultSize; set { _defaultSize = value; _grid.LayoutChanged(); } }
        public int MinSize { get; set; }
        public int MaxSize { get; set; }

        public Column this[int index] => List[index];
        /// <summary>The column of that name; a name no column has throws ArgumentException.</summary>
        public Column this[string name]
        {
            get
            {
                int i = IndexOf(name);
                if (i < 0) throw new ArgumentException("No column named '" + name + "'.", nameof(name));
                return List[i];
            }
        }

        public Column Add() => Insert(List.Count);
        /// <summary>Adds count columns at the end and returns the last one.</summary>
        public Column Add(int count) { InsertRange(List.Count, count); return List.Count > 0 ? List[List.Count - 1] : null; }
        public Column Insert(int index)
        {
            InsertRange(index, 1);
            return List[index];
        }
        public void InsertRange(int index, int count)
        {
            if (count <= 0) return;
            for (int i = 0; i < count; i++) List.Insert(index + i, new Column(_grid));
            _grid.ColsInserted(index, count);
        }
        public void Remove(int index) => RemoveRange(index, 1);
        public void Remove(string name) { int i = IndexOf(name); if (i >= 0) Remove(i); }
        public void Remove(Column col) { if (col != null && col._index >= 0) Remove(col._index); }
        public void RemoveRange(int index, int count)
        {
            if (count <= 0) return;
            var gone = List.GetRange(index, count);
            List.RemoveRange(index, count);
            _grid.ColsRemoved(index, count, gone);
        }
        public void Move(int from, int to)
        {
            if (from == to) return;
            var c = List[from];
            List.RemoveAt(from);
            List.Insert(to, c);
            _grid.ColMoved(from, to);
        }
        public bool Contains(string name) => IndexOf(name) >= 0;
        public bool Contains(Column col) => List.Contains(col);
        public int IndexOf(string name)
        {
            if (name == null) return -1;
            for (int i = 0; i < List.Count; i++)
                if (string.Equals(List[i].Name, name, StringComparison.OrdinalIgnoreCase)) return i;
            return -1;
        }
        public int IndexOf(Column col) => List.IndexOf(col);
        public void Clear() => Count = 0;

        internal void Reindex() { for (int i = 0; i < List.Count; i++) List[i]._index = i; }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    /// <summary>A row shown as a node of an outline tree. Its children are the node rows below it
    /// with a higher level, up to the next node of its own level or above.</summary>
    public class Node
    {
        internal Node(Row row) { Row = row; }

        public Row Row { get; }
        private C1FlexGrid Grid => Row.Grid;

        public int Level
        {
            get => Row._level;
            set { Row._level = value; Grid?.LayoutChanged(); }
        }
        public bool Collapsed
        {
            get => Row._collapsed;
            set
            {
                if (Row._collapsed == value) return;
                var g = Grid;
                var e = new RowColEventArgs(Row.Index, -1);
                g?.OnBeforeCollapse(e);
                if (e.Cancel) return;
                Row._collapsed = value;
                g?.LayoutChanged();
                g?.OnAfterCollapse(new RowColEventArgs(Row.Index, -1));
            }
        }
        public bool Expanded { get => !Collapsed; set => Collapsed = !value; }

        /// <summary>The value in the tree column of the node's row.</summary>
        public object Data
        {
            get => Grid.GetData(Row.Index, Grid.TreeColumnIndex);
            set => Grid.SetData(Row.Index, Grid.TreeColumnIndex, value);
        }
        public object Key { get; set; }
        public Image Image
        {
            get => Grid.GetCellImage(Row.Index, Grid.TreeColumnIndex);
            set => Grid.SetCellImage(Row.Index, Grid.TreeColumnIndex, value);
        }

        public Node Parent
        {
            get
            {
                var rows = Grid.Rows;
                for (int i = Row.Index - 1; i >= rows.Fixed; i--)
                {
                    var r = rows[i];
                    if (r._isNode && r._level < Level) return r.Node;
                }
                return null;
            }
        }

        /// <summary>The direct child nodes, in row order.</summary>
        public Node[] Nodes
        {
            get
            {
                var result = new List<Node>();
                var rows = Grid.Rows;
                int childLevel = int.MaxValue;
                for (int i = Row.Index + 1; i < rows.Count; i++)
                {
                    var r = rows[i];
                    if (!r._isNode) continue;
                    if (r._level <= Level) break;
                    if (r._level < childLevel) childLevel = r._level;
                    if (r._level == childLevel) result.Add(r.Node);
                }
                return result.ToArray();
            }
        }
        public int Children => Nodes.Length;
        public Node FirstChild => GetNode(NodeTypeEnum.FirstChild);

        public Node GetNode(NodeTypeEnum which)
        {
            switch (which)
            {
                case NodeTypeEnum.Root:
                    var n = this;
                    while (n.Parent != null) n = n.Parent;
                    return n;
                case NodeTypeEnum.Parent: return Parent;
                case NodeTypeEnum.FirstChild: { var k = Nodes; return k.Length > 0 ? k[0] : null; }
                case NodeTypeEnum.LastChild: { var k = Nodes; return k.Length > 0 ? k[k.Length - 1] : null; }
            }
            var sibs = Siblings();
            int me = Array.IndexOf(sibs, this);
            switch (which)
            {
                case NodeTypeEnum.FirstSibling: return sibs[0];
                case NodeTypeEnum.LastSibling: return sibs[sibs.Length - 1];
                case NodeTypeEnum.NextSibling: return me + 1 < sibs.Length ? sibs[me + 1] : null;
                case NodeTypeEnum.PreviousSibling: return me > 0 ? sibs[me - 1] : null;
            }
            return null;
        }

        private Node[] Siblings()
        {
            var p = Parent;
            if (p != null) return p.Nodes;
            var rows = Grid.Rows;
            var result = new List<Node>();
            for (int i = rows.Fixed; i < rows.Count; i++)
            {
                var r = rows[i];
                if (r._isNode && r._level == Level) { if (ParentOf(r) == null) result.Add(r.Node); }
            }
            return result.ToArray();
        }
        private static Node ParentOf(Row r) => r.Node.Parent;

        /// <summary>Expands every ancestor and scrolls the row into view.</summary>
        public void EnsureVisible()
        {
            for (var p = Parent; p != null; p = p.Parent) p.Expanded = true;
            Grid.ShowCell(Row.Index, Math.Max(Grid.Cols.Fixed, Grid.TreeColumnIndex));
        }

        /// <summary>Adds a child node as the last row under this one.</summary>
        public Node AddNode(object data)
        {
            int at = Row.Index + 1;
            var rows = Grid.Rows;
            while (at < rows.Count && !(rows[at]._isNode && rows[at]._level <= Level)) at++;
            var n = rows.InsertNode(at, Level + 1);
            n.Data = data;
            return n;
        }

        public void Select() => Grid.Select(Row.Index, Grid.Col < 0 ? Grid.Cols.Fixed : Grid.Col);
    }

    /// <summary>The grid's outline tree settings.</summary>
    public class GridTree
    {
        private readonly C1FlexGrid _grid;
        private int _column = -1;
        private TreeStyleFlags _style = TreeStyleFlags.Complete;
        internal GridTree(C1FlexGrid grid) { _grid = grid; }
        /// <summary>The column that shows the tree lines and buttons; -1 shows none.</summary>
        public int Column { get => _column; set { _column = value; _grid.Invalidate(); } }
        public TreeStyleFlags Style { get => _style; set { _style = value; _grid.Invalidate(); } }
        public int Indent { get; set; } = 16;
        public Color LineColor { get; set; } = SystemColors.ControlDark;
        /// <summary>Expands nodes up to the given level and collapses the deeper ones.</summary>
        public void Show(int level)
        {
            _grid.BeginUpdate();
            try
            {
                foreach (Row r in _grid.Rows)
                    if (r._isNode) r._collapsed = r._level >= level;
            }
            finally { _grid.EndUpdate(); }
            _grid.LayoutChanged();
        }
    }

    /// <summary>A rectangle of cells: rows r1 to r2 and columns c1 to c2.</summary>
    public struct CellRange
    {
        internal C1FlexGrid _grid;
        public int r1, c1, r2, c2;

        internal CellRange(C1FlexGrid grid, int r1, int c1, int r2, int c2)
        { _grid = grid; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; }

        public int TopRow => Math.Min(r1, r2);
        public int BottomRow => Math.Max(r1, r2);
        public int LeftCol => Math.Min(c1, c2);
        public int RightCol => Math.Max(c1, c2);
        public bool IsValid => r1 >= 0 && r2 >= 0 && c1 >= 0 && c2 >= 0 && _grid != null
                               && BottomRow < _grid.Rows.Count && RightCol < _grid.Cols.Count;
        public bool IsSingleCell => r1 == r2 && c1 == c2;

        public bool Contains(int row, int col) => ContainsRow(row) && ContainsCol(col);
        public bool ContainsRow(int row) => row >= TopRow && row <= BottomRow;
        public bool ContainsCol(int col) => col >= LeftCol && col <= RightCol;

        public void Normalize()
        {
            int t = TopRow, b = BottomRow, l = LeftCol, r = RightCol;
            r1 = t; r2 = b; c1 = l; c2 = r;
        }

        /// <summary>The style of the range's cells; setting it sets every cell of the range.</summary>
        public CellStyle Style
        {
            get => IsValid ? _grid.GetCellStyle(TopRow, LeftCol) : null;
            set
            {
                if (!IsValid) return;
                for (int r = TopRow; r <= BottomRow; r++)
                    for (int c = LeftCol; c <= RightCol; c++) _grid.SetCellStyle(r, c, value);
            }
        }
        public CellStyle StyleNew
        {
            get
            {
                var s = _grid.Styles.CreateUnnamed();
                Style = s;
                return s;
            }
        }

        /// <summary>The value of the top-left cell; setting it sets every cell of the range.</summary>
        public object Data
        {
            get => IsValid ? _grid.GetData(TopRow, LeftCol) : null;
            set
            {
                if (!IsValid) return;
                for (int r = TopRow; r <= BottomRow; r++)
                    for (int c = LeftCol; c <= RightCol; c++) _grid.SetData(r, c, value);
            }
        }
        public string DataDisplay => IsValid ? _grid.GetDataDisplay(TopRow, LeftCol) : "";
        public string Clip => IsValid ? _grid.ClipOf(this, false, false) : "";
        public Image Image
        {
            get => IsValid ? _grid.GetCellImage(TopRow, LeftCol) : null;
            set { if (IsValid) for (int r = TopRow; r <= BottomRow; r++) for (int c = LeftCol; c <= RightCol; c++) _grid.SetCellImage(r, c, value); }
        }
        public object UserData
        {
            get => IsValid ? _grid.GetUserData(TopRow, LeftCol) : null;
            set { if (IsValid) for (int r = TopRow; r <= BottomRow; r++) for (int c = LeftCol; c <= RightCol; c++) _grid.SetUserData(r, c, value); }
        }

        public override bool Equals(object obj) =>
            obj is CellRange o && o.TopRow == TopRow && o.BottomRow == BottomRow && o.LeftCol == LeftCol && o.RightCol == RightCol;
        public override int GetHashCode() => (TopRow * 397) ^ (LeftCol * 17) ^ BottomRow ^ (RightCol << 8);
        public static bool operator ==(CellRange a, CellRange b) => a.Equals(b);
        public static bool operator !=(CellRange a, CellRange b) => !a.Equals(b);
        public override string ToString() => $"({r1},{c1})-({r2},{c2})";
    }

    /// <summary>What lies under a point of the grid.</summary>
    public struct HitTestInfo
    {
        internal HitTestInfo(int row, int col, HitTestTypeEnum type, Point pt)
        { Row = row; Column = col; Type = type; Point = pt; }
        public int Row { get; }
        public int Column { get; }
        public HitTestTypeEnum Type { get; }
        public Point Point { get; }
        public int X => Point.X;
        public int Y => Point.Y;
    }

    /// <summary>Collection of custom merged ranges (AllowMerging = Custom).</summary>
    public class MergedRangeCollection : IEnumerable
    {
        private readonly List<CellRange> _list = new List<CellRange>();
        private readonly C1FlexGrid _grid;
        internal MergedRangeCollection(C1FlexGrid grid) { _grid = grid; }
        public int Count => _list.Count;
        public CellRange this[int i] => _list[i];
        public void Add(CellRange rng) { rng.Normalize(); _list.Add(rng); _grid.Invalidate(); }
        public void Add(int r1, int c1, int r2, int c2) => Add(new CellRange(_grid, r1, c1, r2, c2));
        public void Remove(CellRange rng) { _list.Remove(rng); _grid.Invalidate(); }
        public void RemoveAt(int i) { _list.RemoveAt(i); _grid.Invalidate(); }
        public void Clear() { _list.Clear(); _grid.Invalidate(); }
        public bool Contains(int row, int col) => _list.Any(r => r.Contains(row, col));
        internal CellRange? Find(int row, int col)
        {
            foreach (var r in _list) if (r.Contains(row, col)) return r;
            return null;
        }
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }
}
