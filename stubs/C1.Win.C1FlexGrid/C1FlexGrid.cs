// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): a WinForms
// grid control that shows rows and columns of cells, unbound or bound to a list (BindingSource,
// IBindingList, IList), with fixed header rows/columns, styles, check boxes, images, an outline
// tree, sorting, row dragging, in-cell editing and the events the program handles. Written from
// the program's calls; this file holds the data, structure, binding and selection parts.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid : ScrollableControl, ISupportInitialize
    {
        private readonly RowCollection _rows;
        private readonly ColumnCollection _cols;
        private readonly CellStyleCollection _styles;
        private readonly GridTree _tree;
        private readonly MergedRangeCollection _merged;
        private int _row = -1, _col = -1, _rowSel = -1, _colSel = -1;
        private int _updating;
        private bool _allowAddNew;

        public C1FlexGrid()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw
                     | ControlStyles.UserPaint | ControlStyles.Selectable, true);
            _rows = new RowCollection(this);
            _cols = new ColumnCollection(this);
            _styles = new CellStyleCollection(this);
            _tree = new GridTree(this);
            _merged = new MergedRangeCollection(this);
            BackColor = SystemColors.Window;
            AutoScroll = true;
            _updating++;
            _cols.Count = 10;
            _rows.Count = 50;
            _updating--;
            _row = _rows.Fixed; _col = _cols.Fixed; _rowSel = _row; _colSel = _col;
            InitInput();
        }

        #region Structure

        public RowCollection Rows => _rows;
        public ColumnCollection Cols => _cols;
        public CellStyleCollection Styles => _styles;
        public GridTree Tree => _tree;
        public MergedRangeCollection MergedRanges => _merged;
        internal int TreeColumnIndex => _tree.Column >= 0 ? _tree.Column : -1;

        internal void RowsInserted(int index, int count)
        {
            _rows.Reindex();
            if (_row >= index && _row >= _rows.Fixed) { _row += count; _rowSel += count; }
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowAdded, index, -1, index + count - 1, -1));
        }

        internal void RowsRemoved(int index, int count)
        {
            _rows.Reindex();
            if (_editRow >= index) FinishEditing(true);
            ClampCursor();
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowRemoved, index, -1, index + count - 1, -1));
        }

        internal void RowMoved(int from, int to)
        {
            _rows.Reindex();
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowMoved, from, -1, to, -1));
        }

        internal void ColsInserted(int index, int count)
        {
            _cols.Reindex();
            if (_col >= index && _col >= _cols.Fixed) { _col += count; _colSel += count; }
            BindColumns();
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.ColAdded, -1, index, -1, index + count - 1));
        }

        internal void ColsRemoved(int index, int count, List<Column> gone)
        {
            _cols.Reindex();
            foreach (Row r in _rows.List)
                foreach (var c in gone)
                {
                    r.Data.Remove(c); r.Checks?.Remove(c); r.Images?.Remove(c); r.CellStyles?.Remove(c); r.CellUserData?.Remove(c);
                }
            if (_editCol >= index) FinishEditing(true);
            ClampCursor();
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.ColRemoved, -1, index, -1, index + count - 1));
        }

        internal void ColMoved(int from, int to)
        {
            _cols.Reindex();
            LayoutChanged();
            OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.ColMoved, -1, from, -1, to));
        }

        internal void ColumnNameChanged(Column c)
        {
            if (_list != null) BindColumns();
            Invalidate();
        }

        private void ClampCursor()
        {
            if (_row >= _rows.Count) _row = _rows.Count - 1;
            if (_rowSel >= _rows.Count) _rowSel = _rows.Count - 1;
            if (_rows.Count <= _rows.Fixed) _row = _rowSel = -1; // no scrollable row left: no cursor, never one in a header row
            if (_col >= _cols.Count) _col = _cols.Count - 1;
            if (_colSel >= _cols.Count) _colSel = _cols.Count - 1;
            if (_row < _rows.Fixed && _rows.Count > _rows.Fixed && _row >= 0) _row = _rowSel = _rows.Fixed;
        }

        #endregion

        #region Updating

        private bool _rebuildPending;

        public void BeginUpdate() { _updating++; }
        public void EndUpdate()
        {
            if (_updating > 0) _updating--;
            if (_updating == 0)
            {
                if (_rebuildPending)
                {
                    _rebuildPending = false;
                    RebuildRows();
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.GridChanged, -1, -1, -1, -1));
                }
                LayoutChanged();
            }
        }
        private bool _initializing;
        void ISupportInitialize.BeginInit() { _initializing = true; BeginUpdate(); }
        void ISupportInitialize.EndInit() { _initializing = false; EndUpdate(); }
        /// <summary>False while updates are suspended (BeginUpdate).</summary>
        public bool Redraw
        {
            get => _updating == 0;
            set { if (value) { _updating = 0; LayoutChanged(); } else _updating = Math.Max(1, _updating); }
        }
        internal bool Updating => _updating > 0;

        protected override void OnPaintBackground(PaintEventArgs e) { }

        public new void Invalidate()
        {
            if (_updating == 0) base.Invalidate();
        }

        /// <summary>Repaints one cell.</summary>
        public void Invalidate(int row, int col)
        {
            if (_updating == 0) base.Invalidate(GetCellRect(row, col, false));
        }

        #endregion

        #region Cell data

        public object this[int row, int col]
        {
            get => GetData(row, col);
            set => SetData(row, col, value);
        }
        public object this[int row, string colName]
        {
            get => GetData(row, ColIndex(colName));
            set => SetData(row, ColIndex(colName), value);
        }

        private int ColIndex(string name)
        {
            int i = _cols.IndexOf(name);
            if (i < 0) throw new ArgumentException("No column named '" + name + "'.", nameof(name));
            return i;
        }

        /// <summary>The value of a cell: the bound item's property for bound columns, the column
        /// caption for the header row, the value GetUnboundValue gives for an unbound column of a bound row, the value stored otherwise.</summary>
        public object GetData(int row, int col)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return null;
            var r = _rows.List[row];
            var c = _cols.List[col];
            if (row == 0 && _rows.Fixed > 0 && !r.Data.ContainsKey(c)) return c.Caption;
            if (r.BoundItem != null && c.Bound != null)
            {
                try { return c.Bound.GetValue(r.BoundItem); }
                catch (Exception) { return null; }
            }
            r.Data.TryGetValue(c, out var v);
            if (r.BoundItem != null && row >= _rows.Fixed && col >= _cols.Fixed && GetUnboundValue != null)
            {
                var e = new UnboundValueEventArgs(row, col, null); // as the real grid: the handler gives the value or the cell is empty
                GetUnboundValue(this, e);
                v = e.Value;
            }
            return v;
        }

        /// <summary>Sets the value of a cell, converting it to the column's data type. Returns False
        /// when the value could not be stored (the GridError event then tells why).</summary>
        public bool SetData(int row, int col, object value) => SetData(row, col, value, true);

        public bool SetData(int row, int col, object value, bool coerce)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return false;
            var r = _rows.List[row];
            var c = _cols.List[col];
            if (row == 0 && _rows.Fixed > 0)
            {
                c.Caption = value?.ToString();
                if (value == null || value is string) r.Data.Remove(c);
                else r.Data[c] = value; // a typed header (e.g. a date) keeps its value and the row's Format
                Invalidate();
                return true;
            }
            if (coerce && row >= _rows.Fixed && col >= _cols.Fixed)
            {
                var t = GetDataType(row, col);
                if (t != null && value != null && !t.IsInstanceOfType(value))
                {
                    if (!TryConvert(value, t, out var conv, out var err))
                    {
                        if (r.BoundItem != null) { RaiseGridError(row, col, err); return false; }
                    }
                    else value = conv;
                }
            }
            if (r.BoundItem != null && c.Bound != null)
            {
                try
                {
                    var pt = c.Bound.PropertyType;
                    if (value != null && !pt.IsInstanceOfType(value) && TryConvert(value, Nullable.GetUnderlyingType(pt) ?? pt, out var v2, out _))
                        value = v2;
                    c.Bound.SetValue(r.BoundItem, value);
                }
                catch (Exception ex)
                {
                    RaiseGridError(row, col, ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex);
                    return false;
                }
            }
            else
            {
                r.Data[c] = value;
                if (r.BoundItem != null && row >= _rows.Fixed && col >= _cols.Fixed)
                    SetUnboundValue?.Invoke(this, new UnboundValueEventArgs(row, col, value));
            }
            Invalidate();
            OnCellChanged(new RowColEventArgs(row, col));
            return true;
        }

        private void RaiseGridError(int row, int col, Exception ex)
        {
            var e = new GridErrorEventArgs(row, col, ex);
            if (GridError != null) GridError(this, e);
            else MessageBox.Show(this, ex.Message, Name, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        internal static bool TryConvert(object value, Type t, out object result, out Exception error)
        {
            result = null; error = null;
            t = Nullable.GetUnderlyingType(t) ?? t;
            if (value == null || value is DBNull) return true;
            if (t.IsInstanceOfType(value)) { result = value; return true; }
            try
            {
                if (value is string s)
                {
                    if (s.Length == 0) return !t.IsValueType || t == typeof(string) ? true : throw new FormatException("A value is required.");
                    if (t == typeof(string)) { result = s; return true; }
                    var conv = TypeDescriptor.GetConverter(t);
                    result = conv.ConvertFromString(null, CultureInfo.CurrentCulture, s.Trim());
                    return true;
                }
                if (t.IsEnum) { result = Enum.ToObject(t, value); return true; }
                if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(t))
                {
                    result = Convert.ChangeType(value, t, CultureInfo.CurrentCulture);
                    return true;
                }
                var c2 = TypeDescriptor.GetConverter(t);
                if (c2.CanConvertFrom(value.GetType())) { result = c2.ConvertFrom(value); return true; }
                if (t == typeof(string)) { result = value.ToString(); return true; }
                throw new InvalidCastException("Cannot convert '" + value + "' to " + t.Name + ".");
            }
            catch (Exception ex)
            {
                error = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                if (error is ArgumentException || error is InvalidCastException || error is OverflowException || error is NotSupportedException)
                    error = new FormatException("'" + value + "' is not a valid " + t.Name + ".", error);
                return false;
            }
        }

        /// <summary>The data type of a cell: from the cell, row or column style, else the column.</summary>
        internal Type GetDataType(int row, int col)
        {
            if (row < 0 || col < 0) return null;
            var r = _rows.List[row];
            var c = _cols.List[col];
            if (r.CellStyles != null && r.CellStyles.TryGetValue(c, out var cs) && cs != null && cs.TryGet("DataType", _styles.Normal, out var t1)) return t1 as Type;
            if (r.StyleOrNull != null && r.StyleOrNull.TryGet("DataType", _styles.Normal, out var t2)) return t2 as Type;
            if (r.DataType != null) return r.DataType;
            if (c.StyleOrNull != null && c.StyleOrNull.TryGet("DataType", _styles.Normal, out var t3)) return t3 as Type;
            return c.DataType;
        }

        /// <summary>The text a cell shows: mapped through the column's DataMap, formatted with its Format.</summary>
        public string GetDataDisplay(int row, int col)
        {
            var v = GetData(row, col);
            return FormatValue(row, col, v);
        }

        internal string FormatValue(int row, int col, object v)
        {
            if (v == null || v is DBNull || v is Image) return "";
            if (row < _rows.Fixed || col < 0)
            {
                var rf = row >= 0 && row < _rows.Count ? _rows.List[row].Format : null;
                if (!string.IsNullOrEmpty(rf) && v is IFormattable hf)
                {
                    try { return hf.ToString(rf, CultureInfo.CurrentCulture); } catch (FormatException) { }
                }
                return Convert.ToString(v, CultureInfo.CurrentCulture);
            }
            var c = _cols.List[col];
            var map = GetDataMap(row, col);
            if (map != null && map.Contains(v)) return Convert.ToString(map[v], CultureInfo.CurrentCulture);
            if (v is bool && GetDataType(row, col) == typeof(bool)) return "";
            var fmt = GetFormat(row, col);
            if (!string.IsNullOrEmpty(fmt) && v is IFormattable f)
            {
                try { return f.ToString(fmt, CultureInfo.CurrentCulture); } catch (FormatException) { }
            }
            return Convert.ToString(v, CultureInfo.CurrentCulture);
        }

        internal IDictionary GetDataMap(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.TryGet("DataMap", _styles.Normal, out var m)) return m as IDictionary;
            return _rows.List[row].DataMap ?? _cols.List[col].DataMap;
        }

        internal string GetFormat(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.TryGet("Format", _styles.Normal, out var f)) return f as string;
            var r = _rows.List[row];
            if (r.Format != null) return r.Format;
            if (r.StyleOrNull != null && r.StyleOrNull.TryGet("Format", _styles.Normal, out var f2)) return f2 as string;
            var c = _cols.List[col];
            if (c.Format != null) return c.Format;
            if (c.StyleOrNull != null && c.StyleOrNull.TryGet("Format", _styles.Normal, out var f3)) return f3 as string;
            return null;
        }

        internal string GetComboList(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.TryGet("ComboList", _styles.Normal, out var f)) return f as string;
            var r = _rows.List[row];
            if (r.ComboList != null && row >= _rows.Fixed) return r.ComboList;
            if (r.StyleOrNull != null && r.StyleOrNull.TryGet("ComboList", _styles.Normal, out var f2)) return f2 as string;
            var c = _cols.List[col];
            if (c.ComboList != null) return c.ComboList;
            if (c.StyleOrNull != null && c.StyleOrNull.TryGet("ComboList", _styles.Normal, out var f3)) return f3 as string;
            return null;
        }

        internal Control GetCellEditor(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.TryGet("Editor", _styles.Normal, out var e1) && e1 is Control c1) return c1;
            var r = _rows.List[row];
            if (r.Editor != null) return r.Editor;
            if (r.StyleOrNull != null && r.StyleOrNull.TryGet("Editor", _styles.Normal, out var e2) && e2 is Control c2) return c2;
            var c = _cols.List[col];
            if (c.Editor != null) return c.Editor;
            if (c.StyleOrNull != null && c.StyleOrNull.TryGet("Editor", _styles.Normal, out var e3) && e3 is Control c3) return c3;
            return null;
        }

        public CellStyle GetCellStyle(int row, int col)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return null;
            var r = _rows.List[row];
            return r.CellStyles != null && r.CellStyles.TryGetValue(_cols.List[col], out var s) ? s : null;
        }

        public void SetCellStyle(int row, int col, CellStyle style)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return;
            var r = _rows.List[row];
            if (style == null) r.CellStyles?.Remove(_cols.List[col]);
            else (r.CellStyles ?? (r.CellStyles = new Dictionary<Column, CellStyle>()))[_cols.List[col]] = style;
            Invalidate();
        }
        public void SetCellStyle(int row, int col, string styleName) => SetCellStyle(row, col, _styles[styleName]);

        public Image GetCellImage(int row, int col)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return null;
            var r = _rows.List[row];
            return r.Images != null && r.Images.TryGetValue(_cols.List[col], out var i) ? i : null;
        }

        public void SetCellImage(int row, int col, Image image)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return;
            var r = _rows.List[row];
            if (image == null) r.Images?.Remove(_cols.List[col]);
            else (r.Images ?? (r.Images = new Dictionary<Column, Image>()))[_cols.List[col]] = image;
            Invalidate();
        }

        public object GetUserData(int row, int col)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return null;
            var r = _rows.List[row];
            return r.CellUserData != null && r.CellUserData.TryGetValue(_cols.List[col], out var u) ? u : null;
        }

        public void SetUserData(int row, int col, object data)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return;
            var r = _rows.List[row];
            (r.CellUserData ?? (r.CellUserData = new Dictionary<Column, object>()))[_cols.List[col]] = data;
        }

        /// <summary>The check box state of a cell: for Boolean cells their value, else the state
        /// set with SetCellCheck (None where there is no check box).</summary>
        public CheckEnum GetCellCheck(int row, int col)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return CheckEnum.None;
            var r = _rows.List[row];
            if (r.Checks != null && r.Checks.TryGetValue(_cols.List[col], out var ck)) return ck;
            if (row >= _rows.Fixed && GetDataType(row, col) == typeof(bool) && !r.IsNewRowTemplate)
            {
                var v = GetData(row, col);
                return v is bool b && b ? CheckEnum.Checked : CheckEnum.Unchecked;
            }
            return CheckEnum.None;
        }

        public void SetCellCheck(int row, int col, CheckEnum check)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return;
            var r = _rows.List[row];
            if (row >= _rows.Fixed && GetDataType(row, col) == typeof(bool) && (r.Checks == null || !r.Checks.ContainsKey(_cols.List[col])))
            {
                if (check == CheckEnum.Checked || check == CheckEnum.TSChecked) { SetData(row, col, true); return; }
                if (check == CheckEnum.Unchecked || check == CheckEnum.TSUnchecked) { SetData(row, col, false); return; }
            }
            if (check == CheckEnum.None) r.Checks?.Remove(_cols.List[col]);
            else (r.Checks ?? (r.Checks = new Dictionary<Column, CheckEnum>()))[_cols.List[col]] = check;
            Invalidate();
        }

        public void Clear() => Clear(ClearFlags.All);
        public void Clear(ClearFlags flags)
        {
            foreach (Row r in _rows.List)
            {
                if ((flags & ClearFlags.Content) != 0) { r.Data.Clear(); r.Checks = null; r.Images = null; }
                if ((flags & ClearFlags.Style) != 0) r.CellStyles = null;
                if ((flags & ClearFlags.UserData) != 0) r.CellUserData = null;
            }
            Invalidate();
        }

        #endregion

        #region Binding

        private object _dataSource;
        private IList _list;
        private IBindingList _bindingList;
        private PropertyDescriptorCollection _props;

        public bool AutoGenerateColumns { get; set; } = true;
        public string DataMember { get; set; }

        /// <summary>The list the grid shows, one row per item; Nothing makes the grid unbound.</summary>
        public object DataSource
        {
            get => _dataSource;
            set
            {
                if (_bindingList != null) _bindingList.ListChanged -= List_ListChanged;
                FinishEditing(true);
                _dataSource = value;
                _bindingList = null;
                _list = null;
                _props = null;
                if (value != null)
                {
                    object listObj = ListBindingHelper.GetList(value, DataMember);
                    _list = listObj as IList;
                    if (_list == null && listObj is IEnumerable en) _list = en.Cast<object>().ToList();
                    _bindingList = listObj as IBindingList;
                    _props = ItemProperties(value, listObj);
                    if (_bindingList != null) _bindingList.ListChanged += List_ListChanged;
                    if (AutoGenerateColumns) GenerateColumns();
                }
                BindColumns();
                RebuildRows();
                OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.GridChanged, -1, -1, -1, -1));
            }
        }

        /// <summary>The properties of the items of a data source (ITypedList first, else those of the
        /// item type found from the list's type, its items or a Type given as the source).</summary>
        private static PropertyDescriptorCollection ItemProperties(object source, object list)
        {
            foreach (var o in new[] { source, list })
                if (o is ITypedList tl)
                {
                    try { var pc = tl.GetItemProperties(null); if (pc != null && pc.Count > 0) return pc; }
                    catch (NotImplementedException) { }
                    catch (NotSupportedException) { }
                }
            var t = ItemType(source, list);
            return t == null ? new PropertyDescriptorCollection(new PropertyDescriptor[0]) : TypeDescriptor.GetProperties(t);
        }

        private static Type ItemType(object source, object list)
        {
            if (source is Type st) return st;
            if (source is BindingSource bs)
            {
                if (bs.DataSource is Type bt) return bt;
                if (bs.DataSource != null && !ReferenceEquals(bs.DataSource, source)) return ItemType(bs.DataSource, bs.List);
            }
            foreach (var o in new[] { list, source })
            {
                if (o == null) continue;
                foreach (var it in o.GetType().GetInterfaces().Concat(new[] { o.GetType() }))
                    if (it.IsGenericType && (it.GetGenericTypeDefinition() == typeof(IList<>) || it.GetGenericTypeDefinition() == typeof(IEnumerable<>)))
                        return it.GetGenericArguments()[0];
                var idx = o.GetType().GetProperties().FirstOrDefault(pi => pi.Name == "Item" && pi.GetIndexParameters().Length == 1
                                                                        && pi.GetIndexParameters()[0].ParameterType == typeof(int) && pi.PropertyType != typeof(object));
                if (idx != null) return idx.PropertyType;
                if (o is IList l && l.Count > 0 && l[0] != null) return l[0].GetType();
            }
            return null;
        }

        private void GenerateColumns()
        {
            if (_props == null) return;
            // Generated and unnamed (never set up) columns that match no property make way; named
            // columns of the designer stay, bound by name or unbound.
            foreach (var c in _cols.List.Where(x => x.Index >= _cols.Fixed && (x.AutoGenerated || string.IsNullOrEmpty(x.Name))).ToList())
                if (_props.Find(c.Name ?? "", true) == null) _cols.Remove(c);
            foreach (PropertyDescriptor p in _props)
            {
                if (!p.IsBrowsable) continue;
                if (_cols.IndexOf(p.Name) >= 0) continue;
                var c = _cols.Add();
                c.AutoGenerated = true;
                c.Name = p.Name;
                if (p.DisplayName != p.Name) c.Caption = p.DisplayName;
            }
        }

        internal void BindColumns()
        {
            foreach (var c in _cols.List)
                c.Bound = _props != null && !string.IsNullOrEmpty(c.Name) && c.Index >= _cols.Fixed ? _props.Find(c.Name, true) : null;
        }

        internal int DataIndexOf(Row r) => _list == null || r.BoundItem == null ? -1 : _list.IndexOf(r.BoundItem);

        private void RebuildRows()
        {
            if (_dataSource != null && !(ListBindingHelper.GetList(_dataSource, DataMember) is IList)
                && ListBindingHelper.GetList(_dataSource, DataMember) is IEnumerable en)
                _list = en.Cast<object>().ToList();
            int oldRow = _row, oldCol = _col;
            object oldItem = _row >= 0 && _row < _rows.Count ? _rows.List[_row].BoundItem : null;
            var keep = new Dictionary<object, Row>(ReferenceComparer.Instance);
            foreach (var r in _rows.List.Skip(_rows.Fixed))
                if (r.BoundItem != null && !keep.ContainsKey(r.BoundItem)) keep[r.BoundItem] = r;
            var fixedRows = _rows.List.Take(_rows.Fixed).ToList();
            _rows.List.Clear();
            _rows.List.AddRange(fixedRows);
            if (_list != null)
            {
                foreach (var item in _list)
                {
                    if (item == null || !keep.TryGetValue(item, out var r)) r = new Row(this) { BoundItem = item };
                    else keep.Remove(item);
                    _rows.List.Add(r);
                }
            }
            else if (_dataSource == null && keep.Count > 0)
            {
                // unbinding leaves the header rows only
            }
            if (_allowAddNew && CanAddNew()) _rows.List.Add(new Row(this) { IsNewRowTemplate = true });
            _rows.Reindex();
            _row = oldRow; _col = oldCol;
            if (_rowSel >= _rows.Count || _rowSel < 0) _rowSel = _row;
            ClampCursor();
            if (_row < 0 && _rows.Count > _rows.Fixed) { _row = _rowSel = _rows.Fixed; }
            if (_row >= 0 && _row < _rows.Fixed && _rows.Count > _rows.Fixed) { _row = _rowSel = _rows.Fixed; }
            if (_row >= _rows.Count) _row = _rowSel = _rows.Count - 1;
            if (_col < _cols.Fixed && _cols.Count > _cols.Fixed) _col = _colSel = _cols.Fixed;
            ApplyFiltersCore();
            LayoutChanged();
            object nowItem = _row >= 0 && _row < _rows.Count ? _rows.List[_row].BoundItem : null;
            if (!_initializing && (_row != oldRow || !ReferenceEquals(nowItem, oldItem))) OnSelChange(EventArgs.Empty); // the cursor is on another row or item
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && _bindingList != null) _bindingList.ListChanged -= List_ListChanged;
            base.Dispose(disposing);
        }

        private bool CanAddNew()
        {
            if (_dataSource == null) return true;
            if (_bindingList != null) return _bindingList.AllowNew;
            return _list != null && !_list.IsReadOnly && !_list.IsFixedSize;
        }

        private void List_ListChanged(object sender, ListChangedEventArgs e)
        {
            if (IsDisposed) return;
            if (InvokeRequired && IsHandleCreated) { BeginInvoke(new ListChangedEventHandler(List_ListChanged), sender, e); return; }
            int fixedRows = _rows.Fixed;
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemChanged:
                    int col = e.PropertyDescriptor != null ? _cols.IndexOf(e.PropertyDescriptor.Name) : -1;
                    Invalidate();
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.Notify, e.NewIndex + fixedRows, col, e.NewIndex + fixedRows, col));
                    OnCellChanged(new RowColEventArgs(e.NewIndex + fixedRows, col));
                    return;
                case ListChangedType.PropertyDescriptorAdded:
                case ListChangedType.PropertyDescriptorDeleted:
                case ListChangedType.PropertyDescriptorChanged:
                    _props = ItemProperties(_dataSource, ListBindingHelper.GetList(_dataSource, DataMember));
                    if (AutoGenerateColumns) GenerateColumns();
                    BindColumns();
                    RebuildRows();
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.LayoutChanged, -1, -1, -1, -1));
                    return;
            }
            if (_editRow >= 0) FinishEditing(true);
            if (_updating > 0) { _rebuildPending = true; return; }
            RebuildRows();
            int r = e.NewIndex + fixedRows;
            switch (e.ListChangedType)
            {
                case ListChangedType.ItemAdded:
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.AddedItem, r, -1, r, -1));
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowAdded, r, -1, r, -1));
                    break;
                case ListChangedType.ItemDeleted:
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.DeletedItem, r, -1, r, -1));
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowRemoved, r, -1, r, -1));
                    break;
                case ListChangedType.ItemMoved:
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.ReIndex, e.OldIndex + fixedRows, -1, r, -1));
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.RowMoved, e.OldIndex + fixedRows, -1, r, -1));
                    break;
                default:
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.Cleared, -1, -1, -1, -1));
                    OnGridChanged(this, new GridChangedEventArgs(GridChangedTypeEnum.GridChanged, -1, -1, -1, -1));
                    OnCellChanged(new RowColEventArgs(-1, -1));
                    break;
            }
        }

        private sealed class ReferenceComparer : IEqualityComparer<object>
        {
            internal static readonly ReferenceComparer Instance = new ReferenceComparer();
            public new bool Equals(object x, object y) => ReferenceEquals(x, y);
            public int GetHashCode(object o) => System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(o);
        }

        /// <summary>Shows a new-row line at the bottom where typing adds a row (or a bound item).</summary>
        public bool AllowAddNew
        {
            get => _allowAddNew;
            set
            {
                if (_allowAddNew == value) return;
                _allowAddNew = value;
                if (value) { if (CanAddNew()) { _rows.List.Add(new Row(this) { IsNewRowTemplate = true }); _rows.Reindex(); } }
                else
                {
                    _rows.List.RemoveAll(r => r.IsNewRowTemplate);
                    _rows.Reindex();
                    ClampCursor();
                }
                LayoutChanged();
            }
        }
        public bool AllowDelete { get; set; }
        public string NewRowWatermark { get; set; }

        /// <summary>Turns the new-row line into a real row (adding an item to the bound list).</summary>
        internal bool AddNewRowAt(int row)
        {
            if (row < 0 || row >= _rows.Count || !_rows.List[row].IsNewRowTemplate) return true;
            var e = new RowColEventArgs(row, -1);
            BeforeAddRow?.Invoke(this, e);
            if (e.Cancel) return false;
            if (_dataSource != null)
            {
                try
                {
                    if (_dataSource is BindingSource bs) bs.AddNew();
                    else if (_bindingList != null) _bindingList.AddNew();
                    else
                    {
                        var t = ItemType(_dataSource, _list);
                        _list.Add(Activator.CreateInstance(t));
                        RebuildRows();
                    }
                    if (_list is ICancelAddNew can) can.EndNew(_list.Count - 1);
                }
                catch (Exception ex)
                {
                    RaiseGridError(row, -1, ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex);
                    return false;
                }
            }
            else
            {
                _rows.List[row].IsNewRowTemplate = false;
                _rows.List.Add(new Row(this) { IsNewRowTemplate = true });
                _rows.Reindex();
                LayoutChanged();
            }
            AfterAddRow?.Invoke(this, new RowColEventArgs(row, -1));
            return true;
        }

        /// <summary>Deletes a data row (removing its item from the bound list), raising
        /// BeforeDeleteRow (which may cancel) and AfterDeleteRow.</summary>
        internal bool DeleteRow(int row)
        {
            if (row < _rows.Fixed || row >= _rows.Count || _rows.List[row].IsNewRowTemplate) return false;
            var e = new RowColEventArgs(row, -1);
            BeforeDeleteRow?.Invoke(this, e);
            if (e.Cancel) return false;
            var r = _rows.List[row];
            if (r.BoundItem != null && _list != null)
            {
                try
                {
                    if (_bindingList != null && !_bindingList.AllowRemove) return false;
                    _list.Remove(r.BoundItem);
                    if (_bindingList == null) RebuildRows();
                }
                catch (Exception ex) { RaiseGridError(row, -1, ex); return false; }
            }
            else _rows.Remove(row);
            AfterDeleteRow?.Invoke(this, new RowColEventArgs(row, -1));
            return true;
        }

        #endregion

        #region Filtering

        /// <summary>Lets the user filter; column filters set by code apply either way.</summary>
        public bool AllowFiltering { get; set; }

        /// <summary>Hides the data rows that a column filter rejects.</summary>
        public void ApplyFilters()
        {
            ApplyFiltersCore();
            LayoutChanged();
            AfterFilter?.Invoke(this, EventArgs.Empty);
        }

        private void ApplyFiltersCore()
        {
            var filtered = _cols.List.Where(c => c.Filter != null && c.AllowFiltering != global::C1.Win.C1FlexGrid.AllowFiltering.None).ToList();
            for (int i = _rows.Fixed; i < _rows.Count; i++)
            {
                var r = _rows.List[i];
                bool ok = true;
                if (!r.IsNewRowTemplate)
                    foreach (var c in filtered)
                        if (!PassesFilter(c.Filter, GetData(i, c.Index), GetDataDisplay(i, c.Index))) { ok = false; break; }
                r.HiddenByFilter = !ok;
            }
        }

        private static bool PassesFilter(object filter, object value, string display)
        {
            if (filter is ConditionFilter cf) return cf.Apply(value is string || value == null ? (object)display : value);
            var m = filter.GetType().GetMethod("Apply", new[] { typeof(object) });
            return m == null || (bool)m.Invoke(filter, new[] { value });
        }

        public void ClearFilter()
        {
            foreach (var c in _cols.List) c.Filter = null;
            ApplyFilters();
        }

        #endregion

        #region Selection

        public SelectionModeEnum SelectionMode { get; set; } = SelectionModeEnum.Default;

        /// <summary>The cursor row (-1 when none); setting it moves the cursor and the selection.</summary>
        public int Row
        {
            get => _row;
            set => Select(value, _col < 0 && value >= 0 ? Math.Min(_cols.Fixed, _cols.Count - 1) : _col);
        }
        public int Col
        {
            get => _col;
            set => Select(_row < 0 && value >= 0 ? Math.Min(_rows.Fixed, _rows.Count - 1) : _row, value);
        }
        public int RowSel
        {
            get => _rowSel;
            set => Select(_row, _col, value, _colSel, false);
        }
        public int ColSel
        {
            get => _colSel;
            set => Select(_row, _col, _rowSel, value, false);
        }

        /// <summary>The selected range, top-left to bottom-right; whole rows in the row selection modes.</summary>
        public CellRange Selection
        {
            get
            {
                var rng = new CellRange(this, _row, _col, _rowSel, _colSel);
                rng.Normalize();
                if (IsRowMode && rng.r1 >= 0) { rng.c1 = _cols.Fixed; rng.c2 = _cols.Count - 1; }
                return rng;
            }
        }
        private bool IsRowMode => SelectionMode == SelectionModeEnum.Row || SelectionMode == SelectionModeEnum.RowRange || SelectionMode == SelectionModeEnum.ListBox;

        public CellRange GetCellRange(int row, int col) => new CellRange(this, row, col, row, col);
        public CellRange GetCellRange(int r1, int c1, int r2, int c2) => new CellRange(this, r1, c1, r2, c2);

        public void Select(int row, int col) => Select(row, col, row, col, true);
        public void Select(int row, int col, bool show) => Select(row, col, row, col, show);
        public void Select(int r1, int c1, int r2, int c2) => Select(r1, c1, r2, c2, true);
        public void Select(CellRange rng) => Select(rng.r1, rng.c1, rng.r2, rng.c2, true);
        public void Select(CellRange rng, bool show) => Select(rng.r1, rng.c1, rng.r2, rng.c2, show);

        public void Select(int r1, int c1, int r2, int c2, bool show)
        {
            if (r1 >= _rows.Count) r1 = _rows.Count - 1;
            if (r2 >= _rows.Count) r2 = _rows.Count - 1;
            if (c1 >= _cols.Count) c1 = _cols.Count - 1;
            if (c2 >= _cols.Count) c2 = _cols.Count - 1;
            if (r1 == _row && c1 == _col && r2 == _rowSel && c2 == _colSel) { if (show && r1 >= 0) ShowCell(r1, c1); return; }
            if (_editRow >= 0 && !FinishEditing()) return;
            var oldRange = Selection;
            var newRange = new CellRange(this, r1, c1, r2, c2);
            newRange.Normalize();
            var be = new RangeEventArgs(oldRange, newRange);
            OnBeforeSelChange(be);
            if (be.Cancel) return;
            bool cursorMoved = r1 != _row || c1 != _col;
            if (cursorMoved)
            {
                var rc = new RangeEventArgs(new CellRange(this, _row, _col, _row, _col), new CellRange(this, r1, c1, r1, c1));
                BeforeRowColChange?.Invoke(this, rc);
                if (rc.Cancel) return;
            }
            int oldRow = _row, oldCol = _col;
            _row = r1; _col = c1; _rowSel = r2; _colSel = c2;
            Invalidate();
            if (show && r1 >= 0 && c1 >= 0) ShowCell(r1, c1);
            if (cursorMoved)
            {
                AfterRowColChange?.Invoke(this, new RangeEventArgs(new CellRange(this, oldRow, oldCol, oldRow, oldCol), new CellRange(this, r1, c1, r1, c1)));
                RowColChange?.Invoke(this, EventArgs.Empty);
            }
            OnSelChange(EventArgs.Empty);
            OnAfterSelChange(new RangeEventArgs(oldRange, Selection));
        }

        /// <summary>True when the cell lies in the selection (or in a selected row in ListBox mode).</summary>
        internal bool IsCellSelected(int row, int col)
        {
            if (row < _rows.Fixed || col < _cols.Fixed) return false;
            if (SelectionMode == SelectionModeEnum.ListBox) return _rows.List[row].Selected;
            if (_row < 0 || _col < 0) return false;
            var s = Selection;
            return s.Contains(row, col) || _cols.List[col].Selected;
        }

        #endregion

        #region Sorting

        public AllowSortingEnum AllowSorting { get; set; } = AllowSortingEnum.SingleColumn;

        public void Sort(SortFlags order, int col) => Sort(order, col, col);

        /// <summary>Sorts the data rows by the given columns, raising BeforeSort (a handler may sort
        /// the bound list itself and set Handled) and AfterSort.</summary>
        public void Sort(SortFlags order, int col1, int col2)
        {
            if (col1 < 0 || col1 >= _cols.Count) return;
            var e = new SortColEventArgs(col1, order);
            OnBeforeSort(e);
            if (e.Cancel) return;
            order = e.Order;
            if (!e.Handled) SortRows(order, col1, Math.Max(col1, Math.Min(col2, _cols.Count - 1)));
            foreach (var c in _cols.List) c.Sort = SortFlags.None;
            _cols.List[col1].Sort = order;
            Invalidate();
            OnAfterSort(new SortColEventArgs(col1, order));
        }

        /// <summary>Sorts with a comparer of rows.</summary>
        public void Sort(IComparer comparer)
        {
            FinishEditing();
            var data = _rows.List.Skip(_rows.Fixed).Where(r => !r.IsNewRowTemplate).ToList();
            var tmpl = _rows.List.Where(r => r.IsNewRowTemplate).ToList();
            var sorted = data.OrderBy(r => r, Comparer<Row>.Create((a, b) => comparer.Compare(a, b))).ToList();
            _rows.List.RemoveRange(_rows.Fixed, _rows.Count - _rows.Fixed);
            _rows.List.AddRange(sorted);
            _rows.List.AddRange(tmpl);
            _rows.Reindex();
            LayoutChanged();
        }

        private void SortRows(SortFlags order, int c1, int c2)
        {
            FinishEditing();
            bool desc = (order & SortFlags.Descending) != 0;
            var col = _cols.List[c1];
            if (_bindingList != null && _bindingList.SupportsSorting && col.Bound != null && c1 == c2)
            {
                _bindingList.ApplySort(col.Bound, desc ? ListSortDirection.Descending : ListSortDirection.Ascending);
                return;
            }
            var keys = new Dictionary<Row, object[]>();
            for (int i = _rows.Fixed; i < _rows.Count; i++)
            {
                var k = new object[c2 - c1 + 1];
                for (int c = c1; c <= c2; c++) k[c - c1] = GetData(i, c);
                keys[_rows.List[i]] = k;
            }
            var data = _rows.List.Skip(_rows.Fixed).Where(r => !r.IsNewRowTemplate).ToList();
            var tmpl = _rows.List.Where(r => r.IsNewRowTemplate).ToList();
            var ordered = data.Select((r, i) => new { r, i }).ToList();
            ordered.Sort((a, b) =>
            {
                var ka = keys[a.r]; var kb = keys[b.r];
                for (int j = 0; j < ka.Length; j++)
                {
                    int cmp = CompareValues(ka[j], kb[j], (order & SortFlags.IgnoreCase) != 0);
                    if (cmp != 0) return desc ? -cmp : cmp;
                }
                return a.i.CompareTo(b.i);
            });
            _rows.List.RemoveRange(_rows.Fixed, _rows.Count - _rows.Fixed);
            _rows.List.AddRange(ordered.Select(x => x.r));
            _rows.List.AddRange(tmpl);
            _rows.Reindex();
            LayoutChanged();
        }

        internal static int CompareValues(object a, object b, bool ignoreCase)
        {
            if (a == null || a is DBNull) return b == null || b is DBNull ? 0 : -1;
            if (b == null || b is DBNull) return 1;
            if (a is string sa && b is string sb)
                return string.Compare(sa, sb, ignoreCase ? StringComparison.CurrentCultureIgnoreCase : StringComparison.CurrentCulture);
            if (a.GetType() == b.GetType() && a is IComparable ca) return ca.CompareTo(b);
            if (a is IConvertible && b is IConvertible && !(a is string) && !(b is string))
            {
                try { return Convert.ToDouble(a, CultureInfo.InvariantCulture).CompareTo(Convert.ToDouble(b, CultureInfo.InvariantCulture)); }
                catch (Exception) { }
            }
            return string.Compare(a.ToString(), b.ToString(), StringComparison.CurrentCulture);
        }

        #endregion

        #region Column info and style info strings

        /// <summary>The columns as the designers write them: "count,fixed,...,Columns:i{Key:Value;...}\t...".
        /// Keys read: Name, Caption, Width, Visible, AllowEditing, AllowSorting, AllowResizing,
        /// AllowDragging, AllowMerging, DataType, Format, ComboList, EditMask, TextAlign,
        /// TextAlignFixed, ImageAlign and Style:"..." (style settings).</summary>
        public string ColumnInfo
        {
            // This stub's getter writes only Name, Caption, Width, Visible, AllowEditing and an
            // unbound column's DataType for each column, though the setter reads more keys.
            // Reading ColumnInfo back therefore loses settings such as AllowSorting, Format,
            // TextAlign and the column styles, whereas C1FlexGrid's own ColumnInfo also writes its
            // other non-default column settings.
            get
            {
                var sb = new StringBuilder();
                sb.Append(_cols.Count).Append(',').Append(_cols.Fixed).Append(",0,0,0,95,Columns:");
                foreach (var c in _cols.List)
                {
                    sb.Append(c.Index).Append('{');
                    if (c.Name != null) sb.Append("Name:\"").Append(c.Name).Append("\";");
                    if (c.HasCaption) sb.Append("Caption:\"").Append(c.Caption).Append("\";");
                    if (c.Width >= 0) sb.Append("Width:").Append(c.Width).Append(';');
                    if (!c.Visible) sb.Append("Visible:False;");
                    if (!c.AllowEditing) sb.Append("AllowEditing:False;");
                    if (c.DataType != null && c.Bound == null) sb.Append("DataType:").Append(c.DataType.FullName).Append(';');
                    sb.Append("}\t");
                }
                return sb.ToString();
            }
            set
            {
                if (string.IsNullOrEmpty(value)) return;
                int colonsAt = value.IndexOf("Columns:", StringComparison.Ordinal);
                string head = colonsAt >= 0 ? value.Substring(0, colonsAt) : value;
                var nums = head.Split(',').Select(s => int.TryParse(s.Trim(), out var n) ? n : -1).ToArray();
                if (nums.Length > 0 && nums[0] >= 0) _cols.Count = nums[0];
                if (nums.Length > 1 && nums[1] >= 0) _cols.Fixed = nums[1];
                if (colonsAt < 0) return;
                string body = value.Substring(colonsAt + "Columns:".Length);
                int i = 0;
                while (i < body.Length)
                {
                    int open = body.IndexOf('{', i);
                    if (open < 0) break;
                    int close = CellStyleCollection.FindClose(body, open);
                    if (int.TryParse(body.Substring(i, open - i).Trim('\t', '\r', '\n', ' '), out int idx) && idx >= 0 && idx < _cols.Count)
                        ApplyColumnSettings(_cols.List[idx], body.Substring(open + 1, close - open - 1));
                    i = close + 1;
                }
                BindColumns();
                LayoutChanged();
            }
        }

        private void ApplyColumnSettings(Column c, string settings)
        {
            foreach (var kv in CellStyle.SplitPairs(settings))
            {
                string v = kv.Value;
                try
                {
                    switch (kv.Key)
                    {
                        case "Name": c.Name = v; break;
                        case "Caption": c.Caption = v; break;
                        case "Width": c.Width = int.Parse(v, CultureInfo.InvariantCulture); break;
                        case "Visible": c.Visible = bool.Parse(v); break;
                        case "AllowEditing": c.AllowEditing = bool.Parse(v); break;
                        case "AllowSorting": c.AllowSorting = bool.Parse(v); break;
                        case "AllowResizing": c.AllowResizing = bool.Parse(v); break;
                        case "AllowDragging": c.AllowDragging = bool.Parse(v); break;
                        case "AllowMerging": c.AllowMerging = bool.Parse(v); break;
                        case "AllowFiltering": c.AllowFiltering = (global::C1.Win.C1FlexGrid.AllowFiltering)Enum.Parse(typeof(global::C1.Win.C1FlexGrid.AllowFiltering), v, true); break;
                        case "EditMask": c.EditMask = v; break;
                        case "TextAlignFixed": c.TextAlignFixed = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), v, true); break;
                        case "Style":
                        case "StyleFixed":
                            foreach (var s in CellStyle.SplitPairs(v)) ApplyColumnStyleSetting(c, s.Key, s.Value, kv.Key == "StyleFixed");
                            break;
                        default: ApplyColumnStyleSetting(c, kv.Key, v, false); break;
                    }
                }
                catch (Exception) { }
            }
        }

        private void ApplyColumnStyleSetting(Column c, string key, string v, bool fixedPart)
        {
            switch (key)
            {
                case "DataType": if (!fixedPart) c.DataType = CellStyle.ParseType(v); return;
                case "Format": if (!fixedPart) c.Format = v; return;
                case "ComboList": if (!fixedPart) c.ComboList = v; return;
                case "TextAlign":
                    var ta = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), v, true);
                    if (fixedPart) c.TextAlignFixed = ta; else c.TextAlign = ta;
                    return;
                case "ImageAlign": if (!fixedPart) c.ImageAlign = (ImageAlignEnum)Enum.Parse(typeof(ImageAlignEnum), v, true); return;
            }
            if (!fixedPart) c.Style.ApplySetting(key, v);
        }

        /// <summary>Named styles as the designers write them: "Name{Key:Value;...}" separated by tabs.</summary>
        public string StyleInfo
        {
            // This stub's getter writes each named style with empty braces, so it keeps the style
            // names but none of their settings. C1FlexGrid's StyleInfo writes each style's
            // settings inside the braces, so setting its own output back restores the styles.
            get
            {
                var sb = new StringBuilder();
                foreach (CellStyle s in _styles) sb.Append(s.Name).Append("{}\t");
                return sb.ToString();
            }
            set { _styles.Parse(value); Invalidate(); }
        }

        #endregion

        #region Misc settings

        public bool AllowEditing { get; set; } = true;
        public AllowDraggingEnum AllowDragging { get; set; } = AllowDraggingEnum.Columns;
        public AllowResizingEnum AllowResizing { get; set; } = AllowResizingEnum.Columns;
        public AllowFreezingEnum AllowFreezing { get; set; } = AllowFreezingEnum.None;
        public AllowMergingEnum AllowMerging { get; set; } = AllowMergingEnum.None;
        public AllowMergingEnum AllowMergingFixed { get; set; } = AllowMergingEnum.None;
        public bool AutoClipboard { get; set; }
        public bool AutoResize { get; set; }
        public bool AutoSearch { get; set; }
        public ClipboardCopyModeEnum ClipboardCopyMode { get; set; } = ClipboardCopyModeEnum.Default;
        public DragModeEnum DragMode { get; set; } = DragModeEnum.Automatic;
        private DropModeEnum _dropMode = DropModeEnum.None;
        /// <summary>Manual lets the grid take drag-and-drop (its DragOver/DragDrop events).</summary>
        public DropModeEnum DropMode
        {
            get => _dropMode;
            set { _dropMode = value; AllowDrop = value == DropModeEnum.Manual; }
        }
        public DrawModeEnum DrawMode { get; set; } = DrawModeEnum.Normal;
        public EditFlags EditOptions { get; set; } = EditFlags.Default;
        public bool ExtendLastCol { get; set; }
        public KeyActionEnum KeyActionEnter { get; set; } = KeyActionEnum.MoveDown;
        public KeyActionEnum KeyActionTab { get; set; } = KeyActionEnum.None;
        public bool ShowCellLabels { get; set; }
        public bool ShowErrors { get; set; }
        public bool ShowButtons { get; set; } = true;
        public VisualStyle VisualStyle { get; set; } = VisualStyle.Custom;
        private Util.BaseControls.BorderStyleEnum _border = Util.BaseControls.BorderStyleEnum.Fixed3D;
        public Util.BaseControls.BorderStyleEnum BorderStyle
        {
            get => _border;
            set { _border = value; Invalidate(); }
        }

        #endregion

        #region Events

        public event RowColEventHandler BeforeEdit;
        public event RowColEventHandler StartEdit;
        public event RowColEventHandler AfterEdit;
        public event ValidateEditEventHandler ValidateEdit;
        public event RowColEventHandler CellChanged;
        public event RowColEventHandler CellChecked;
        public event RowColEventHandler CellButtonClick;
        public event RowColEventHandler BeforeAddRow;
        public event RowColEventHandler AfterAddRow;
        public event RowColEventHandler BeforeDeleteRow;
        public event RowColEventHandler AfterDeleteRow;
        public event RowColEventHandler BeforeCollapse;
        public event RowColEventHandler AfterCollapse;
        public event RowColEventHandler BeforeResizeColumn;
        public event RowColEventHandler AfterResizeColumn;
        public event RowColEventHandler BeforeResizeRow;
        public event RowColEventHandler AfterResizeRow;
        public event RowColEventHandler BeforeAutosizeRow;
        public event RowColEventHandler BeforeAutosizeColumn;
        public event RowColEventHandler MouseEnterCell;
        public event RowColEventHandler MouseLeaveCell;
        public event RangeEventHandler BeforeSelChange;
        public event RangeEventHandler AfterSelChange;
        public event RangeEventHandler BeforeRowColChange;
        public event RangeEventHandler AfterRowColChange;
        public event RangeEventHandler BeforeScroll;
        public event RangeEventHandler AfterScroll;
        public event EventHandler SelChange;
        public event EventHandler RowColChange;
        public event EventHandler AfterFilter;
        public event SortColEventHandler BeforeSort;
        public event SortColEventHandler AfterSort;
        public event DragRowColEventHandler BeforeDragRow;
        public event DragRowColEventHandler AfterDragRow;
        public event DragRowColEventHandler BeforeDragColumn;
        public event DragRowColEventHandler AfterDragColumn;
        public event UnboundValueEventHandler GetUnboundValue;
        public event UnboundValueEventHandler SetUnboundValue;
        public event GridChangedEventHandler GridChanged;
        public event GridErrorEventHandler GridError;
        public event OwnerDrawCellEventHandler OwnerDrawCell;
        public event KeyEditEventHandler KeyDownEdit;
        public event KeyEditEventHandler KeyUpEdit;
        public event KeyPressEditEventHandler KeyPressEdit;
        public event BeforeMouseDownEventHandler BeforeMouseDown;

        protected virtual void OnBeforeSelChange(RangeEventArgs e) => BeforeSelChange?.Invoke(this, e);
        protected virtual void OnAfterSelChange(RangeEventArgs e) => AfterSelChange?.Invoke(this, e);
        protected virtual void OnSelChange(EventArgs e) => SelChange?.Invoke(this, e);
        protected virtual void OnGridChanged(object sender, GridChangedEventArgs e) { if (_updating == 0 || e.GridChangedType != GridChangedTypeEnum.CellChanged) GridChanged?.Invoke(this, e); }
        protected virtual void OnCellChanged(RowColEventArgs e)
        {
            CellChanged?.Invoke(this, e);
            if (e.Row >= 0) GridChanged?.Invoke(this, new GridChangedEventArgs(GridChangedTypeEnum.CellChanged, e.Row, e.Col, e.Row, e.Col));
        }
        protected virtual void OnBeforeSort(SortColEventArgs e) => BeforeSort?.Invoke(this, e);
        protected virtual void OnAfterSort(SortColEventArgs e) => AfterSort?.Invoke(this, e);
        protected virtual void OnBeforeEdit(RowColEventArgs e) => BeforeEdit?.Invoke(this, e);
        protected virtual void OnStartEdit(RowColEventArgs e) => StartEdit?.Invoke(this, e);
        protected virtual void OnAfterEdit(RowColEventArgs e) => AfterEdit?.Invoke(this, e);
        protected virtual void OnValidateEdit(ValidateEditEventArgs e) => ValidateEdit?.Invoke(this, e);
        protected virtual void OnAfterResizeColumn(RowColEventArgs e) => AfterResizeColumn?.Invoke(this, e);
        protected virtual void OnAfterResizeRow(RowColEventArgs e) => AfterResizeRow?.Invoke(this, e);
        protected virtual void OnOwnerDrawCell(OwnerDrawCellEventArgs e) => OwnerDrawCell?.Invoke(this, e);
        protected virtual void OnAfterScroll(RangeEventArgs e) => AfterScroll?.Invoke(this, e);
        protected virtual void OnBeforeScroll(RangeEventArgs e) => BeforeScroll?.Invoke(this, e);
        internal void OnBeforeCollapse(RowColEventArgs e) => BeforeCollapse?.Invoke(this, e);
        internal void OnAfterCollapse(RowColEventArgs e) => AfterCollapse?.Invoke(this, e);

        #endregion
    }

    [Flags]
    public enum ClearFlags { Content = 1, Style = 2, UserData = 4, All = 7 }
}
