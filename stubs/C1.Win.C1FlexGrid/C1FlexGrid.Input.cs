// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): mouse and
// keyboard handling and in-cell editing (a TextBox, a ComboBox for ComboList/DataMap cells, or the
// column's own Editor control), with the events the program handles.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid
    {
        private enum DragKind { None, Select, ResizeCol, ResizeRow, Row, RowPending }

        private int _editRow = -1, _editCol = -1;
        private Control _editor;
        private TextBox _tb;
        private ComboBox _cb;
        private List<object> _comboKeys;
        private DragKind _dragMode;
        private int _dragIndex = -1, _dragPos, _dropRow = -1, _anchorRow = -1;
        private Point _downPt;
        private HitTestInfo _downHit;
        private int _mouseRow = -1, _mouseCol = -1;
        private ToolTip _labelTip;

        private void InitInput()
        {
            _tb = new TextBox { BorderStyle = System.Windows.Forms.BorderStyle.None, Visible = false, Multiline = false };
            _cb = new ComboBox { Visible = false, IntegralHeight = false };
            foreach (Control c in new Control[] { _tb, _cb })
            {
                c.PreviewKeyDown += Editor_PreviewKeyDown;
                c.KeyDown += Editor_KeyDown;
                c.KeyUp += Editor_KeyUp;
                c.KeyPress += Editor_KeyPress;
                c.Leave += Editor_Leave;
                Controls.Add(c);
            }
        }

        #region Editing

        /// <summary>The control editing the current cell, or Nothing when no cell is being edited.</summary>
        public Control Editor => _editRow >= 0 ? _editor : null;

        /// <summary>Makes a custom editor a hidden child of the grid until it edits a cell.</summary>
        internal void AdoptEditor(Control editor)
        {
            if (editor == null || editor == _editor && _editRow >= 0) return;
            editor.Visible = false;
            if (editor.Parent != this) editor.Parent = this;
        }

        internal bool CanEditCell(int row, int col)
        {
            if (row < _rows.Fixed || col < _cols.Fixed || row >= _rows.Count || col >= _cols.Count) return false;
            var r = _rows.List[row];
            var c = _cols.List[col];
            if (!AllowEditing || !c.AllowEditing || !r.AllowEditing) return false;
            if (r.BoundItem != null && c.Bound != null && c.Bound.IsReadOnly) return false;
            return true;
        }

        public bool StartEditing() => StartEditing(_row, _col);
        public bool StartEditing(int row, int col) => StartEditing(row, col, '\0');

        /// <summary>Opens the cell's editor, raising BeforeEdit (which may cancel) and StartEdit; a check box cell
        /// is toggled instead.</summary>
        public bool StartEditing(int row, int col, char key)
        {
            if (row < _rows.Fixed || col < _cols.Fixed || row >= _rows.Count || col >= _cols.Count) return false;
            if (_editRow >= 0 && !FinishEditing()) return false;
            if (row != _row || col != _col) Select(row, col);
            if (!CanEditCell(row, col)) return false;
            if (_rows.List[row].IsNewRowTemplate)
            {
                if (!AddNewRowAt(row)) return false;
                if (row >= _rows.Count || _rows.List[row].IsNewRowTemplate) return false;
            }
            if (GetCellCheck(row, col) != CheckEnum.None && GetCellEditor(row, col) == null) { ToggleCheck(row, col); return false; }
            var be = new RowColEventArgs(row, col);
            OnBeforeEdit(be);
            if (be.Cancel) return false;

            object value = GetData(row, col);
            var custom = GetCellEditor(row, col);
            var map = GetDataMap(row, col);
            string combo = GetComboList(row, col);
            string comboItems = combo?.Replace("...", "").Trim('|');
            if (custom != null)
            {
                _editor = custom;
                if (custom.Parent != this) custom.Parent = this;
                var vp = custom.GetType().GetProperty("Value", BindingFlags.Public | BindingFlags.Instance);
                try
                {
                    if (vp != null && vp.CanWrite && vp.GetIndexParameters().Length == 0) vp.SetValue(custom, value);
                    else custom.Text = FormatValue(row, col, value);
                }
                catch (Exception) { custom.Text = FormatValue(row, col, value); }
                custom.KeyDown -= Editor_KeyDown; custom.KeyDown += Editor_KeyDown;
            }
            else if (map != null || !string.IsNullOrEmpty(comboItems))
            {
                _cb.Items.Clear();
                _comboKeys = null;
                if (map != null)
                {
                    _comboKeys = new List<object>();
                    foreach (DictionaryEntry de in map) { _comboKeys.Add(de.Key); _cb.Items.Add(Convert.ToString(de.Value, CultureInfo.CurrentCulture)); }
                    _cb.DropDownStyle = ComboBoxStyle.DropDownList;
                }
                else
                {
                    foreach (var item in comboItems.Split('|')) _cb.Items.Add(item);
                    _cb.DropDownStyle = combo.StartsWith("|") ? ComboBoxStyle.DropDown : ComboBoxStyle.DropDownList;
                }
                string text = FormatValue(row, col, value);
                int idx = _cb.Items.IndexOf(text);
                if (_cb.DropDownStyle == ComboBoxStyle.DropDownList) _cb.SelectedIndex = idx;
                else _cb.Text = text;
                _cb.Font = DisplayStyle(row, col).Font;
                _editor = _cb;
            }
            else
            {
                _tb.Text = value is IFormattable && !(value is Enum) && GetFormat(row, col) == null
                    ? Convert.ToString(value, CultureInfo.CurrentCulture)
                    : FormatValue(row, col, value);
                _tb.Font = DisplayStyle(row, col).Font;
                _tb.ReadOnly = false;
                _editor = _tb;
            }
            _editRow = row; _editCol = col;
            PositionEditor();
            var se = new RowColEventArgs(row, col);
            OnStartEdit(se);
            if (se.Cancel) { HideEditor(); return false; }
            _editor.Visible = true;
            _editor.BringToFront();
            _editor.Focus();
            if (_editor == _tb)
            {
                if (key != '\0' && !char.IsControl(key)) { _tb.Text = key.ToString(); _tb.SelectionStart = 1; }
                else _tb.SelectAll();
            }
            else if (_editor == _cb && key != '\0' && !char.IsControl(key) && _cb.DropDownStyle == ComboBoxStyle.DropDown)
            {
                _cb.Text = key.ToString(); _cb.SelectionStart = 1;
            }
            Invalidate();
            return true;
        }

        private void PositionEditor()
        {
            if (_editRow < 0 || _editor == null) return;
            EnsureLayout();
            var rect = new Rectangle(DisplayX(_editCol, ScrollX), DisplayY(_editRow, ScrollY), _colW[_editCol], _rowH[_editRow]);
            var m = GetMergedRange(_editRow, _editCol);
            if (!m.IsSingleCell)
                rect = Rectangle.FromLTRB(rect.X, rect.Y, DisplayX(m.RightCol, ScrollX) + _colW[m.RightCol], DisplayY(m.BottomRow, ScrollY) + _rowH[m.BottomRow]);
            if (_editor == _tb)
            {
                var parts = LayoutContent(_editRow, _editCol, rect);
                int h = _tb.PreferredHeight;
                _tb.Bounds = new Rectangle(parts.Text.X, rect.Y + Math.Max(0, (rect.Height - h) / 2), Math.Max(10, rect.Right - parts.Text.X - 2), Math.Min(h, rect.Height));
            }
            else _editor.Bounds = new Rectangle(rect.X, rect.Y, rect.Width - 1, _editor == _cb ? _editor.Height : rect.Height - 1);
        }

        private void HideEditor()
        {
            var ed = _editor;
            _editRow = _editCol = -1;
            if (ed != null)
            {
                bool hadFocus = ed.ContainsFocus;
                ed.Visible = false;
                if (ed != _tb && ed != _cb) ed.KeyDown -= Editor_KeyDown;
                if (hadFocus && CanFocus) Focus();
            }
            Invalidate();
        }

        public bool FinishEditing() => FinishEditing(false);

        /// <summary>Closes the editor. Unless cancel is True, ValidateEdit is raised (and may keep the
        /// editor open), the value is stored and AfterEdit is raised.</summary>
        public bool FinishEditing(bool cancel)
        {
            if (_editRow < 0) return true;
            int r = _editRow, c = _editCol;
            if (cancel) { HideEditor(); return true; }
            var ve = new ValidateEditEventArgs(r, c, CheckEnum.None);
            OnValidateEdit(ve);
            if (ve.Cancel) { _editor?.Focus(); return false; }
            object newValue = ReadEditor(r, c);
            HideEditor();
            if (r < _rows.Count && c < _cols.Count)
            {
                var t = GetDataType(r, c);
                if (t != null && newValue is string s && !TryConvert(s, t, out _, out var err))
                    RaiseGridError(r, c, err);
                else SetData(r, c, newValue);
                OnAfterEdit(new RowColEventArgs(r, c));
            }
            return true;
        }

        private object ReadEditor(int row, int col)
        {
            if (_editor == _cb)
            {
                if (_comboKeys != null) return _cb.SelectedIndex >= 0 ? _comboKeys[_cb.SelectedIndex] : GetData(row, col);
                return _cb.Text;
            }
            if (_editor == _tb) return ParseText(row, col, _tb.Text);
            var vp = _editor.GetType().GetProperty("Value", BindingFlags.Public | BindingFlags.Instance);
            if (vp != null && vp.CanRead && vp.GetIndexParameters().Length == 0) return vp.GetValue(_editor);
            return _editor.Text;
        }

        /// <summary>Turns typed or pasted text into a cell value: through the DataMap when there is
        /// one, else the text as it is (SetData converts it to the cell's data type).</summary>
        internal object ParseText(int row, int col, string text)
        {
            var map = GetDataMap(row, col);
            if (map != null)
                foreach (DictionaryEntry de in map)
                    if (string.Equals(Convert.ToString(de.Value, CultureInfo.CurrentCulture), text, StringComparison.CurrentCultureIgnoreCase)) return de.Key;
            var t = GetDataType(row, col);
            if (text != null && text.Length == 0 && t != null && t != typeof(string)) return null;
            return text;
        }

        private void Editor_PreviewKeyDown(object sender, PreviewKeyDownEventArgs e)
        {
            switch (e.KeyCode)
            {
                case Keys.Tab: case Keys.Enter: case Keys.Escape: case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right:
                    e.IsInputKey = true; break;
            }
        }

        private void Editor_KeyDown(object sender, KeyEventArgs e)
        {
            if (_editRow < 0) return;
            var ke = new KeyEditEventArgs(_editRow, _editCol, e.KeyData);
            KeyDownEdit?.Invoke(this, ke);
            if (ke.Handled || ke.SuppressKeyPress) { e.Handled = ke.Handled; e.SuppressKeyPress = ke.SuppressKeyPress; return; }
            int r = _editRow, c = _editCol;
            bool isText = sender == _tb;
            switch (e.KeyCode)
            {
                case Keys.Escape:
                    FinishEditing(true); e.Handled = e.SuppressKeyPress = true; break;
                case Keys.Enter:
                    if (FinishEditing()) MoveAfterKey(KeyActionEnter == KeyActionEnum.None ? KeyActionEnum.None : KeyActionEnter, false);
                    e.Handled = e.SuppressKeyPress = true; break;
                case Keys.Tab:
                    if (FinishEditing()) MoveAfterKey(KeyActionTab == KeyActionEnum.None ? KeyActionEnum.MoveAcross : KeyActionTab, e.Shift);
                    e.Handled = e.SuppressKeyPress = true; break;
                case Keys.Up:
                case Keys.Down:
                    if (sender == _cb && (_cb.DroppedDown || e.Alt)) return;
                    if (sender != _tb && sender != _cb) return;
                    if (FinishEditing()) MoveCursor(e.KeyCode == Keys.Up ? -1 : 1, 0, false);
                    e.Handled = true; break;
                case Keys.Left:
                case Keys.Right:
                    if (!isText || (EditOptions & EditFlags.ExitOnLeftRightKeys) == 0) return;
                    bool atEdge = e.KeyCode == Keys.Left ? _tb.SelectionStart == 0 && _tb.SelectionLength == 0
                                                         : _tb.SelectionStart >= _tb.TextLength;
                    if (atEdge && FinishEditing()) { MoveCursor(0, e.KeyCode == Keys.Left ? -1 : 1, false); e.Handled = true; }
                    break;
            }
        }

        private void Editor_KeyUp(object sender, KeyEventArgs e)
        {
            if (_editRow < 0) return;
            var ke = new KeyEditEventArgs(_editRow, _editCol, e.KeyData);
            KeyUpEdit?.Invoke(this, ke);
            if (ke.Handled) e.Handled = true;
        }

        private void Editor_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (_editRow < 0) return;
            var ke = new KeyPressEditEventArgs(_editRow, _editCol, e.KeyChar);
            KeyPressEdit?.Invoke(this, ke);
            if (ke.Handled) e.Handled = true;
            if (e.KeyChar == '\r' || e.KeyChar == '\t' || e.KeyChar == (char)27) e.Handled = true;
        }

        private void Editor_Leave(object sender, EventArgs e)
        {
            if (_editRow < 0 || sender != _editor) return;
            BeginInvoke(new Action(() =>
            {
                if (_editRow >= 0 && !ContainsFocus) FinishEditing();
            }));
        }

        #endregion

        #region Checking cells

        /// <summary>Toggles a check box cell, a header one too (and, with MultiCheck, the same column of the other
        /// selected rows), raising BeforeEdit, CellChecked and AfterEdit for each.</summary>
        private void ToggleCheck(int row, int col)
        {
            if (row < _rows.Fixed) // a header check (e.g. "compare on this column") toggles as it is, raising CellChecked
            {
                var was = GetCellCheck(row, col);
                SetCellCheck(row, col, was == CheckEnum.Checked ? CheckEnum.Unchecked : CheckEnum.Checked);
                CellChecked?.Invoke(this, new RowColEventArgs(row, col));
                return;
            }
            if (!CanEditCell(row, col) || _rows.List[row].IsNewRowTemplate) return;
            var cur = GetCellCheck(row, col);
            bool turnOn = !(cur == CheckEnum.Checked || cur == CheckEnum.TSChecked);
            var rows = new List<int> { row };
            if ((EditOptions & EditFlags.MultiCheck) != 0)
            {
                var sel = Selection;
                IEnumerable<int> others = SelectionMode == SelectionModeEnum.ListBox
                    ? _rows.List.Where(x => x.Selected).Select(x => x.Index)
                    : (sel.ContainsRow(row) && sel.r1 >= 0 ? Enumerable.Range(sel.TopRow, sel.BottomRow - sel.TopRow + 1) : Enumerable.Empty<int>());
                if (others.Contains(row)) rows = others.Where(i => i >= _rows.Fixed && _rows.List[i].IsVisible).ToList();
            }
            foreach (int r in rows)
            {
                if (!CanEditCell(r, col) || GetCellCheck(r, col) == CheckEnum.None) continue;
                var be = new RowColEventArgs(r, col);
                OnBeforeEdit(be);
                if (be.Cancel) continue;
                var now = GetCellCheck(r, col);
                bool ts = now == CheckEnum.TSChecked || now == CheckEnum.TSUnchecked || now == CheckEnum.TSGrayed;
                var target = turnOn ? (ts ? CheckEnum.TSChecked : CheckEnum.Checked) : (ts ? CheckEnum.TSUnchecked : CheckEnum.Unchecked);
                var ve = new ValidateEditEventArgs(r, col, target);
                OnValidateEdit(ve);
                if (ve.Cancel) continue;
                SetCellCheck(r, col, target);
                CellChecked?.Invoke(this, new RowColEventArgs(r, col));
                OnAfterEdit(new RowColEventArgs(r, col));
            }
        }

        private void CycleComboValue(int row, int col)
        {
            var map = GetDataMap(row, col);
            var list = map != null ? map.Keys.Cast<object>().ToList()
                                   : (GetComboList(row, col) ?? "").Replace("...", "").Trim('|').Split('|').Where(s => s.Length > 0).Cast<object>().ToList();
            if (list.Count == 0) return;
            var be = new RowColEventArgs(row, col);
            OnBeforeEdit(be);
            if (be.Cancel) return;
            var cur = GetData(row, col);
            int i = list.FindIndex(x => Equals(x, cur) || Equals(Convert.ToString(x), Convert.ToString(cur)));
            var next = list[(i + 1) % list.Count];
            var ve = new ValidateEditEventArgs(row, col, CheckEnum.None);
            OnValidateEdit(ve);
            if (ve.Cancel) return;
            SetData(row, col, next);
            OnAfterEdit(new RowColEventArgs(row, col));
        }

        #endregion

        #region Keyboard

        protected override bool IsInputKey(Keys keyData)
        {
            switch (keyData & Keys.KeyCode)
            {
                case Keys.Up: case Keys.Down: case Keys.Left: case Keys.Right: case Keys.Home: case Keys.End:
                case Keys.PageUp: case Keys.PageDown: case Keys.Enter:
                    return true;
                case Keys.Tab:
                    return KeyActionTab != KeyActionEnum.None;
            }
            return base.IsInputKey(keyData);
        }

        /// <summary>A typed character is the grid's (it starts an edit), not a mnemonic of the form's
        /// buttons or tool strips.</summary>
        protected override bool IsInputChar(char charCode)
        {
            return !char.IsControl(charCode) || base.IsInputChar(charCode);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            bool shift = e.Shift && SelectionMode != SelectionModeEnum.Cell && SelectionMode != SelectionModeEnum.Row;
            int page = Math.Max(1, BottomRow - TopRow);
            switch (e.KeyCode)
            {
                case Keys.Up: MoveCursor(-1, 0, shift); break;
                case Keys.Down: MoveCursor(1, 0, shift); break;
                case Keys.Left: MoveCursor(0, -1, shift); break;
                case Keys.Right: MoveCursor(0, 1, shift); break;
                case Keys.PageUp: MoveCursor(-page, 0, shift); break;
                case Keys.PageDown: MoveCursor(page, 0, shift); break;
                case Keys.Home: if (e.Control) MoveTo(_rows.Fixed, _cols.Fixed, shift); else MoveTo(_row, _cols.Fixed, shift); break;
                case Keys.End: if (e.Control) MoveTo(_rows.Count - 1, _cols.Count - 1, shift); else MoveTo(_row, _cols.Count - 1, shift); break;
                case Keys.Tab: MoveAfterKey(KeyActionTab, e.Shift); break;
                case Keys.Enter: MoveAfterKey(KeyActionEnter, false); break;
                case Keys.F2: StartEditing(); break;
                case Keys.Delete:
                    if (AllowDelete) DeleteSelectedRows();
                    else return;
                    break;
                // In this stub, Shift+Insert is not handled and Shift+Delete goes to the Delete
                // case above. The real C1FlexGrid with AutoClipboard also pastes on Shift+Insert
                // and cuts on Shift+Delete.
                case Keys.C:
                case Keys.Insert:
                    if (!e.Control || !AutoClipboard) return;
                    var clip = Clip;
                    if (!string.IsNullOrEmpty(clip)) Clipboard.SetText(clip);
                    break;
                case Keys.X:
                    if (!e.Control || !AutoClipboard) return;
                    var cut = Clip;
                    if (!string.IsNullOrEmpty(cut)) Clipboard.SetText(cut);
                    ClearSelectedCells();
                    break;
                case Keys.V:
                    if (!e.Control || !AutoClipboard) return;
                    if (Clipboard.ContainsText()) PasteText(Clipboard.GetText());
                    break;
                default:
                    return;
            }
            e.Handled = true;
        }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            base.OnKeyPress(e);
            if (e.Handled || _editRow >= 0 || _row < _rows.Fixed || _col < _cols.Fixed) return;
            if (e.KeyChar == ' ' && GetCellCheck(_row, _col) != CheckEnum.None) { ToggleCheck(_row, _col); e.Handled = true; return; }
            if (char.IsControl(e.KeyChar)) return;
            if (StartEditing(_row, _col, e.KeyChar)) e.Handled = true;
        }

        private void PasteText(string text)
        {
            var rng = Selection;
            if (rng.r1 < 0) return;
            var lines = text.Replace("\r\n", "\n").Replace('\r', '\n').TrimEnd('\n').Split('\n');
            for (int i = 0; i < lines.Length && rng.r1 + i < _rows.Count; i++)
            {
                var cells = lines[i].Split('\t');
                for (int j = 0; j < cells.Length && rng.c1 + j < _cols.Count; j++)
                {
                    int r = rng.r1 + i, c = rng.c1 + j;
                    if (!CanEditCell(r, c) || _rows.List[r].IsNewRowTemplate) continue;
                    var be = new RowColEventArgs(r, c);
                    OnBeforeEdit(be);
                    if (be.Cancel) continue;
                    if (SetData(r, c, ParseText(r, c, cells[j]))) OnAfterEdit(new RowColEventArgs(r, c));
                }
            }
        }

        private void ClearSelectedCells()
        {
            var rng = Selection;
            if (rng.r1 < 0) return;
            for (int r = rng.TopRow; r <= rng.BottomRow; r++)
                for (int c = rng.LeftCol; c <= rng.RightCol; c++)
                {
                    if (!CanEditCell(r, c)) continue;
                    var be = new RowColEventArgs(r, c);
                    OnBeforeEdit(be);
                    if (be.Cancel) continue;
                    if (SetData(r, c, null)) OnAfterEdit(new RowColEventArgs(r, c));
                }
        }

        private void DeleteSelectedRows()
        {
            List<int> rows;
            if (SelectionMode == SelectionModeEnum.ListBox) rows = _rows.List.Where(r => r.Selected).Select(r => r.Index).ToList();
            else
            {
                var s = Selection;
                if (s.r1 < _rows.Fixed) return;
                if (!IsRowMode && !(s.LeftCol <= _cols.Fixed && s.RightCol >= _cols.Count - 1)) return;
                rows = Enumerable.Range(s.TopRow, s.BottomRow - s.TopRow + 1).ToList();
            }
            var items = rows.Select(i => _rows.List[i]).ToList();
            foreach (var r in items) if (r.Index >= 0) DeleteRow(r.Index);
        }

        private void MoveAfterKey(KeyActionEnum action, bool back)
        {
            switch (action)
            {
                case KeyActionEnum.MoveDown: MoveCursor(back ? -1 : 1, 0, false); break;
                case KeyActionEnum.MoveAcross:
                    int c = _col + (back ? -1 : 1), r = _row;
                    while (c >= _cols.Fixed && c < _cols.Count && !_cols.List[c].IsVisible) c += back ? -1 : 1;
                    if (c >= _cols.Count) { c = _cols.Fixed; r = NextVisibleRow(_row, 1); }
                    else if (c < _cols.Fixed) { c = _cols.Count - 1; r = NextVisibleRow(_row, -1); }
                    MoveTo(r, c, false);
                    break;
                default:
                    if (action == KeyActionEnum.None && KeyActionTab == KeyActionEnum.None) Parent?.SelectNextControl(this, !back, true, true, true);
                    break;
            }
        }

        private int NextVisibleRow(int from, int step)
        {
            int r = from;
            for (int k = 0; k < Math.Abs(step); k++)
            {
                int n = r + Math.Sign(step);
                while (n >= _rows.Fixed && n < _rows.Count && !_rows.List[n].IsVisible) n += Math.Sign(step);
                if (n < _rows.Fixed || n >= _rows.Count) break;
                r = n;
            }
            return r;
        }

        private void MoveCursor(int dRow, int dCol, bool extend)
        {
            int baseRow = extend ? _rowSel : _row, baseCol = extend ? _colSel : _col;
            int r = dRow != 0 ? NextVisibleRow(Math.Max(baseRow, _rows.Fixed - 1), dRow) : baseRow;
            int c = baseCol;
            if (dCol != 0)
            {
                int n = c + dCol;
                while (n >= _cols.Fixed && n < _cols.Count && !_cols.List[n].IsVisible) n += Math.Sign(dCol);
                if (n >= _cols.Fixed && n < _cols.Count) c = n;
            }
            MoveTo(r, c, extend);
        }

        private void MoveTo(int r, int c, bool extend)
        {
            r = Math.Max(Math.Min(r, _rows.Count - 1), Math.Min(_rows.Fixed, _rows.Count - 1));
            c = Math.Max(Math.Min(c, _cols.Count - 1), Math.Min(_cols.Fixed, _cols.Count - 1));
            if (extend) { Select(_row, _col, r, c, false); ShowCell(r, c); }
            else
            {
                if (SelectionMode == SelectionModeEnum.ListBox)
                {
                    foreach (var x in _rows.List) x.Selected = false;
                    if (r >= _rows.Fixed) _rows.List[r].Selected = true;
                }
                Select(r, c);
            }
        }

        #endregion

        #region Mouse

        /// <summary>The row under the mouse, or -1.</summary>
        public int MouseRow => _mouseRow;
        /// <summary>The column under the mouse, or -1.</summary>
        public int MouseCol => _mouseCol;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            var bm = new BeforeMouseDownEventArgs(e);
            BeforeMouseDown?.Invoke(this, bm);
            if (bm.Cancel) return;
            if (CanFocus && !ContainsFocus) Focus();
            var hit = HitTest(e.X, e.Y);
            _downPt = e.Location;
            _downHit = hit;
            if (e.Button == MouseButtons.Left)
            {
                if (_editRow >= 0 && !(hit.Row == _editRow && hit.Column == _editCol) && !FinishEditing()) { base.OnMouseDown(e); return; }
                switch (hit.Type)
                {
                    case HitTestTypeEnum.ColumnResize:
                        if ((AllowResizing == AllowResizingEnum.Columns || AllowResizing == AllowResizingEnum.Both) && _cols.List[hit.Column].AllowResizing)
                        {
                            var be = new RowColEventArgs(-1, hit.Column);
                            BeforeResizeColumn?.Invoke(this, be);
                            if (!be.Cancel) { _dragMode = DragKind.ResizeCol; _dragIndex = hit.Column; _dragPos = e.X; Capture = true; }
                        }
                        break;
                    case HitTestTypeEnum.RowResize:
                        if ((AllowResizing == AllowResizingEnum.Rows || AllowResizing == AllowResizingEnum.Both) && _rows.List[hit.Row].AllowResizing)
                        {
                            var be = new RowColEventArgs(hit.Row, -1);
                            BeforeResizeRow?.Invoke(this, be);
                            if (!be.Cancel) { _dragMode = DragKind.ResizeRow; _dragIndex = hit.Row; _dragPos = e.Y; Capture = true; }
                        }
                        break;
                    case HitTestTypeEnum.OutlineTree:
                        var node = _rows.List[hit.Row].Node;
                        if (node != null) node.Collapsed = !node.Collapsed;
                        break;
                    case HitTestTypeEnum.Checkbox:
                        ClickCell(hit.Row, hit.Column, false, false);
                        ToggleCheck(hit.Row, hit.Column);
                        break;
                    case HitTestTypeEnum.EditButton:
                        CellButtonClick?.Invoke(this, new RowColEventArgs(hit.Row, hit.Column));
                        break;
                    case HitTestTypeEnum.ColumnHeader:
                        if (!(AllowSorting != AllowSortingEnum.None && _cols.List[hit.Column].AllowSorting && hit.Row == _rows.Fixed - 1) && _rows.Count > _rows.Fixed)
                        {
                            if (SelectionMode == SelectionModeEnum.Default || SelectionMode == SelectionModeEnum.CellRange || SelectionMode == SelectionModeEnum.Column || SelectionMode == SelectionModeEnum.ColumnRange)
                                Select(_rows.Fixed, hit.Column, _rows.Count - 1, hit.Column, false);
                        }
                        break;
                    case HitTestTypeEnum.RowHeader:
                        if (hit.Row >= _rows.Fixed)
                        {
                            ClickCell(hit.Row, Math.Min(_cols.Fixed, _cols.Count - 1), ModifierKeys.HasFlag(Keys.Control), ModifierKeys.HasFlag(Keys.Shift));
                            if (SelectionMode != SelectionModeEnum.ListBox && _cols.Count > _cols.Fixed)
                                Select(hit.Row, _cols.Fixed, hit.Row, _cols.Count - 1, false);
                            if (AllowDragging == AllowDraggingEnum.Rows || AllowDragging == AllowDraggingEnum.Both)
                            { _dragMode = DragKind.RowPending; _dragIndex = hit.Row; Capture = true; }
                        }
                        break;
                    case HitTestTypeEnum.Cell:
                        ClickCell(hit.Row, hit.Column, ModifierKeys.HasFlag(Keys.Control), ModifierKeys.HasFlag(Keys.Shift));
                        if (SelectionMode != SelectionModeEnum.ListBox && SelectionMode != SelectionModeEnum.Cell && SelectionMode != SelectionModeEnum.Row)
                        { _dragMode = DragKind.Select; Capture = true; }
                        break;
                }
            }
            else if (e.Button == MouseButtons.Right && _editRow >= 0) FinishEditing();
            base.OnMouseDown(e);
        }

        private void ClickCell(int row, int col, bool ctrl, bool shift)
        {
            if (row < _rows.Fixed || col < 0) return;
            if (SelectionMode == SelectionModeEnum.ListBox)
            {
                if (ctrl) _rows.List[row].Selected = !_rows.List[row].Selected;
                else if (shift && _anchorRow >= _rows.Fixed && _anchorRow < _rows.Count)
                {
                    foreach (var x in _rows.List) x.Selected = false;
                    for (int i = Math.Min(_anchorRow, row); i <= Math.Max(_anchorRow, row); i++) _rows.List[i].Selected = true;
                }
                else
                {
                    foreach (var x in _rows.List) x.Selected = false;
                    _rows.List[row].Selected = true;
                }
                if (!shift) _anchorRow = row;
                if (row == _row && col == _col) { OnSelChange(EventArgs.Empty); Invalidate(); }
                Select(row, col, false);
                return;
            }
            if (shift && SelectionMode != SelectionModeEnum.Cell && SelectionMode != SelectionModeEnum.Row) Select(_row, _col, row, col, false);
            else Select(row, col, false);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            EnsureLayout();
            switch (_dragMode)
            {
                case DragKind.ResizeCol:
                case DragKind.ResizeRow:
                    _dragPos = _dragMode == DragKind.ResizeCol ? e.X : e.Y;
                    base.Invalidate();
                    return;
                case DragKind.Select:
                    if (e.Button == MouseButtons.Left)
                    {
                        var h = HitTest(e.X, e.Y);
                        if (h.Row >= _rows.Fixed && h.Column >= _cols.Fixed && (h.Row != _rowSel || h.Column != _colSel))
                            Select(_row, _col, h.Row, h.Column, false);
                    }
                    return;
                case DragKind.RowPending:
                    if (Math.Abs(e.Y - _downPt.Y) > SystemInformation.DragSize.Height) _dragMode = DragKind.Row;
                    return;
                case DragKind.Row:
                    int r = RowAt(e.Y);
                    _dropRow = r < 0 ? (e.Y < _topH ? _rows.Fixed : _rows.Count) : r;
                    base.Invalidate();
                    return;
            }
            var hit = HitTest(e.X, e.Y);
            Cursor = hit.Type == HitTestTypeEnum.ColumnResize && AllowResizing != AllowResizingEnum.None && AllowResizing != AllowResizingEnum.Rows ? Cursors.VSplit
                   : hit.Type == HitTestTypeEnum.RowResize && (AllowResizing == AllowResizingEnum.Rows || AllowResizing == AllowResizingEnum.Both) ? Cursors.HSplit
                   : Cursors.Default;
            SetMouseCell(hit.Row, hit.Column);
        }

        private void SetMouseCell(int row, int col)
        {
            if (row == _mouseRow && col == _mouseCol) return;
            if (_mouseRow >= 0 && _mouseCol >= 0) MouseLeaveCell?.Invoke(this, new RowColEventArgs(_mouseRow, _mouseCol));
            _mouseRow = row; _mouseCol = col;
            _labelTip?.Hide(this);
            if (row >= 0 && col >= 0)
            {
                MouseEnterCell?.Invoke(this, new RowColEventArgs(row, col));
                if (ShowCellLabels) ShowLabel(row, col);
            }
        }

        private void ShowLabel(int row, int col)
        {
            string text = GetDataDisplay(row, col);
            if (string.IsNullOrEmpty(text)) return;
            using (var g = CreateGraphics())
            {
                var need = MeasureCell(g, row, col, 0);
                if (need.Width <= _colW[col]) return;
            }
            if (_labelTip == null) _labelTip = new ToolTip();
            var rect = GetCellRect(row, col, false);
            _labelTip.Show(text, this, rect.X, rect.Bottom, 5000);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            SetMouseCell(-1, -1);
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            var mode = _dragMode;
            _dragMode = DragKind.None;
            Capture = false;
            switch (mode)
            {
                case DragKind.ResizeCol:
                    _cols.List[_dragIndex].Width = Math.Max(Math.Max(_cols.MinSize, 4), _colW[_dragIndex] + (e.X - _downPt.X));
                    OnAfterResizeColumn(new RowColEventArgs(-1, _dragIndex));
                    break;
                case DragKind.ResizeRow:
                    _rows.List[_dragIndex].Height = Math.Max(Math.Max(_rows.MinSize, 4), _rowH[_dragIndex] + (e.Y - _downPt.Y));
                    OnAfterResizeRow(new RowColEventArgs(_dragIndex, -1));
                    break;
                case DragKind.Row:
                    int target = _dropRow;
                    _dropRow = -1;
                    base.Invalidate();
                    if (target >= _rows.Fixed && target != _dragIndex && target != _dragIndex + 1) DragRowTo(_dragIndex, target > _dragIndex ? target - 1 : target);
                    break;
                default:
                    if (e.Button == MouseButtons.Left && _downHit.Type == HitTestTypeEnum.ColumnHeader && mode == DragKind.None)
                    {
                        var hit = HitTest(e.X, e.Y);
                        if (hit.Column == _downHit.Column && hit.Type == HitTestTypeEnum.ColumnHeader && hit.Row == _rows.Fixed - 1
                            && AllowSorting != AllowSortingEnum.None && _cols.List[hit.Column].AllowSorting)
                        {
                            var cur = _cols.List[hit.Column].Sort;
                            Sort((cur & SortFlags.Ascending) != 0 ? SortFlags.Descending : SortFlags.Ascending, hit.Column);
                        }
                    }
                    break;
            }
            base.OnMouseUp(e);
        }

        /// <summary>Moves a dragged row to a new position, raising BeforeDragRow (which may cancel)
        /// and AfterDragRow. A bound row moves its item within the list.</summary>
        private void DragRowTo(int row, int position)
        {
            position = Math.Max(_rows.Fixed, Math.Min(position, _rows.Count - 1));
            if (_rows.List[position].IsNewRowTemplate) position--;
            var e = new DragRowColEventArgs(row, position);
            BeforeDragRow?.Invoke(this, e);
            if (e.Cancel) return;
            position = e.Position;
            var r = _rows.List[row];
            if (r.BoundItem != null && _list != null && !_list.IsFixedSize && !_list.IsReadOnly)
            {
                int from = _list.IndexOf(r.BoundItem), to = position - _rows.Fixed;
                if (from >= 0 && to >= 0 && to < _list.Count)
                {
                    _list.RemoveAt(from);
                    _list.Insert(to, r.BoundItem);
                    if (_bindingList == null) RebuildRows();
                }
            }
            else _rows.Move(row, position);
            Select(position, _col, false);
            AfterDragRow?.Invoke(this, new DragRowColEventArgs(row, position));
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            var hit = HitTest(_downPt.X, _downPt.Y);
            if (hit.Type == HitTestTypeEnum.ColumnResize && AllowResizing != AllowResizingEnum.None) { AutoSizeCol(hit.Column); return; }
            if (hit.Type != HitTestTypeEnum.Cell || hit.Row < _rows.Fixed) return;
            if (_rows.List[hit.Row].IsNewRowTemplate) { StartEditing(hit.Row, FirstEditableCol(hit.Row)); return; }
            if (GetCellCheck(hit.Row, hit.Column) != CheckEnum.None) return;
            if ((EditOptions & EditFlags.CycleOnDoubleClick) != 0 && GetCellEditor(hit.Row, hit.Column) == null
                && (GetDataMap(hit.Row, hit.Column) != null || !string.IsNullOrEmpty((GetComboList(hit.Row, hit.Column) ?? "").Replace("...", "").Trim('|')))
                && CanEditCell(hit.Row, hit.Column) && !(GetComboList(hit.Row, hit.Column) ?? "").StartsWith("|"))
            {
                CycleComboValue(hit.Row, hit.Column);
                return;
            }
            StartEditing(hit.Row, hit.Column);
        }

        private int FirstEditableCol(int row)
        {
            for (int c = _cols.Fixed; c < _cols.Count; c++) if (_cols.List[c].IsVisible && CanEditCell(row, c)) return c;
            return _cols.Fixed;
        }

        protected override void OnGotFocus(EventArgs e) { base.OnGotFocus(e); Invalidate(); }
        protected override void OnLostFocus(EventArgs e) { base.OnLostFocus(e); Invalidate(); }

        #endregion
    }
}
