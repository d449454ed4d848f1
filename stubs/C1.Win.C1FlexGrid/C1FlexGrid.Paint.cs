// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): layout,
// scrolling, hit testing, cell drawing, merging, auto-sizing, images and printing of the grid.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public partial class C1FlexGrid
    {
        private bool _layoutDirty = true;
        private int[] _rowTop = new int[0], _rowH = new int[0], _colLeft = new int[0], _colW = new int[0];
        private int _topH, _leftW, _totalH, _totalW;
        private const int CheckSize = 13, ButtonSize = 9;

        #region Layout

        internal void LayoutChanged()
        {
            _layoutDirty = true;
            if (_updating == 0 && IsHandleCreated) { EnsureLayout(); Invalidate(); }
        }

        private void EnsureLayout()
        {
            if (!_layoutDirty && _rowTop.Length == _rows.Count && _colLeft.Length == _cols.Count) return;
            _layoutDirty = false;
            UpdateTreeVisibility();
            int nr = _rows.Count, nc = _cols.Count;
            _rowTop = new int[nr]; _rowH = new int[nr]; _colLeft = new int[nc]; _colW = new int[nc];
            int y = 0, topRows = Math.Min(nr, _rows.Fixed + Math.Max(0, _rows.Frozen));
            for (int i = 0; i < nr; i++)
            {
                var r = _rows.List[i];
                _rowTop[i] = y;
                _rowH[i] = r.IsVisible ? r.HeightDisplay : 0;
                y += _rowH[i];
                if (i == topRows - 1) _topH = y;
            }
            if (topRows == 0) _topH = 0;
            _totalH = y;
            int x = 0, leftCols = Math.Min(nc, _cols.Fixed + Math.Max(0, _cols.Frozen));
            for (int j = 0; j < nc; j++)
            {
                var c = _cols.List[j];
                _colLeft[j] = x;
                _colW[j] = c.IsVisible ? c.WidthDisplay : 0;
                x += _colW[j];
                if (j == leftCols - 1) _leftW = x;
            }
            if (leftCols == 0) _leftW = 0;
            if (ExtendLastCol)
            {
                int last = -1;
                for (int j = nc - 1; j >= 0; j--) if (_colW[j] > 0) { last = j; break; }
                int avail = ClientSize.Width - (last >= 0 ? _colLeft[last] : 0);
                if (last >= 0 && avail > _colW[last]) { x += avail - _colW[last]; _colW[last] = avail; }
            }
            _totalW = x;
            var min = new Size(_totalW, _totalH);
            if (AutoScrollMinSize != min) AutoScrollMinSize = min;
        }

        private void UpdateTreeVisibility()
        {
            var collapsedLevels = new Stack<KeyValuePair<int, bool>>();
            int hiddenDepth = 0;
            for (int i = _rows.Fixed; i < _rows.Count; i++)
            {
                var r = _rows.List[i];
                if (r._isNode)
                {
                    while (collapsedLevels.Count > 0 && collapsedLevels.Peek().Key >= r._level)
                        if (collapsedLevels.Pop().Value) hiddenDepth--;
                    r.HiddenByTree = hiddenDepth > 0;
                    collapsedLevels.Push(new KeyValuePair<int, bool>(r._level, r._collapsed));
                    if (r._collapsed) hiddenDepth++;
                }
                else r.HiddenByTree = hiddenDepth > 0;
            }
        }

        internal int RowTop(int row) { EnsureLayout(); return row >= 0 && row < _rowTop.Length ? _rowTop[row] : 0; }
        internal int ColLeft(int col) { EnsureLayout(); return col >= 0 && col < _colLeft.Length ? _colLeft[col] : 0; }

        private int TopRowsCount => Math.Min(_rows.Count, _rows.Fixed + Math.Max(0, _rows.Frozen));
        private int LeftColsCount => Math.Min(_cols.Count, _cols.Fixed + Math.Max(0, _cols.Frozen));
        private int ScrollX => -AutoScrollPosition.X;
        private int ScrollY => -AutoScrollPosition.Y;

        private int DisplayY(int row, int sy) => row < TopRowsCount ? _rowTop[row] : _rowTop[row] - sy;
        private int DisplayX(int col, int sx) => col < LeftColsCount ? _colLeft[col] : _colLeft[col] - sx;

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (ExtendLastCol) _layoutDirty = true;
            if (_updating == 0) EnsureLayout();
            PositionEditor();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);
            _layoutDirty = true;
            EnsureLayout();
        }

        protected override void OnFontChanged(EventArgs e)
        {
            base.OnFontChanged(e);
            LayoutChanged();
        }

        #endregion

        #region Scrolling

        /// <summary>The scroll offset as a point that is 0 at the top-left and negative when scrolled.</summary>
        public Point ScrollPosition
        {
            get => AutoScrollPosition;
            set => ScrollTo(-value.X, -value.Y);
        }

        private void ScrollTo(int x, int y)
        {
            EnsureLayout();
            var old = VisibleRange();
            var cur = new Point(ScrollX, ScrollY);
            if (cur.X == x && cur.Y == y) return;
            var e = new RangeEventArgs(old, old);
            OnBeforeScroll(e);
            if (e.Cancel) return;
            AutoScrollPosition = new Point(Math.Max(0, x), Math.Max(0, y));
            AfterScrolled(old);
        }

        private void AfterScrolled(CellRange old)
        {
            PositionEditor();
            base.Invalidate();
            OnAfterScroll(new RangeEventArgs(old, VisibleRange()));
        }

        protected override void OnScroll(ScrollEventArgs se)
        {
            var old = VisibleRange();
            base.OnScroll(se);
            AfterScrolled(old);
        }

        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (_editRow >= 0 && _editor is ComboBox) return;
            var old = VisibleRange();
            base.OnMouseWheel(e);
            AfterScrolled(old);
        }

        private CellRange VisibleRange() => new CellRange(this, TopRow, LeftCol, BottomRow, RightCol);

        /// <summary>The first scrollable row in view.</summary>
        public int TopRow
        {
            get
            {
                EnsureLayout();
                int sy = ScrollY;
                for (int i = TopRowsCount; i < _rows.Count; i++)
                    if (_rowH[i] > 0 && _rowTop[i] + _rowH[i] > sy + _topH) return i;
                return Math.Min(TopRowsCount, _rows.Count - 1);
            }
            set
            {
                EnsureLayout();
                if (value < TopRowsCount || value >= _rows.Count) return;
                ScrollTo(ScrollX, _rowTop[value] - _topH);
            }
        }
        public int BottomRow
        {
            get
            {
                EnsureLayout();
                int sy = ScrollY, last = TopRow;
                for (int i = TopRow; i < _rows.Count; i++)
                {
                    if (_rowH[i] == 0) continue;
                    if (_rowTop[i] - sy >= ClientSize.Height) break;
                    last = i;
                }
                return last;
            }
        }
        /// <summary>The first scrollable column in view.</summary>
        public int LeftCol
        {
            get
            {
                EnsureLayout();
                int sx = ScrollX;
                for (int j = LeftColsCount; j < _cols.Count; j++)
                    if (_colW[j] > 0 && _colLeft[j] + _colW[j] > sx + _leftW) return j;
                return Math.Min(LeftColsCount, _cols.Count - 1);
            }
            set
            {
                EnsureLayout();
                if (value < LeftColsCount || value >= _cols.Count) return;
                ScrollTo(_colLeft[value] - _leftW, ScrollY);
            }
        }
        public int RightCol
        {
            get
            {
                EnsureLayout();
                int sx = ScrollX, last = LeftCol;
                for (int j = LeftCol; j < _cols.Count; j++)
                {
                    if (_colW[j] == 0) continue;
                    if (_colLeft[j] - sx >= ClientSize.Width) break;
                    last = j;
                }
                return last;
            }
        }

        /// <summary>Scrolls so that the cell is in view.</summary>
        public void ShowCell(int row, int col)
        {
            EnsureLayout();
            int sx = ScrollX, sy = ScrollY;
            if (row >= TopRowsCount && row < _rows.Count)
            {
                int viewH = ClientSize.Height - _topH;
                int top = _rowTop[row] - _topH, bottom = top + _rowH[row];
                if (top < sy) sy = top;
                else if (bottom > sy + viewH) sy = Math.Min(top, bottom - viewH);
            }
            if (col >= LeftColsCount && col < _cols.Count)
            {
                int viewW = ClientSize.Width - _leftW;
                int left = _colLeft[col] - _leftW, right = left + _colW[col];
                if (left < sx) sx = left;
                else if (right > sx + viewW) sx = Math.Min(left, right - viewW);
            }
            ScrollTo(sx, sy);
        }

        #endregion

        #region Geometry and hit testing

        /// <summary>The cell's rectangle in client coordinates (scrolled into view first when show is True).</summary>
        public Rectangle GetCellRect(int row, int col) => GetCellRect(row, col, false);
        public Rectangle GetCellRect(int row, int col, bool show)
        {
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return Rectangle.Empty;
            if (show) ShowCell(row, col);
            EnsureLayout();
            return new Rectangle(DisplayX(col, ScrollX), DisplayY(row, ScrollY), _colW[col], _rowH[row]);
        }

        public HitTestInfo HitTest() => HitTest(PointToClient(MousePosition));
        public HitTestInfo HitTest(Point pt) => HitTest(pt.X, pt.Y);

        /// <summary>The row, column and kind of area at a client point.</summary>
        public HitTestInfo HitTest(int x, int y)
        {
            EnsureLayout();
            var pt = new Point(x, y);
            int row = RowAt(y), col = ColAt(x);
            if (row < 0 || col < 0) return new HitTestInfo(row, col, HitTestTypeEnum.None, pt);
            var rect = new Rectangle(DisplayX(col, ScrollX), DisplayY(row, ScrollY), _colW[col], _rowH[row]);
            bool fixedRow = row < _rows.Fixed, fixedCol = col < _cols.Fixed;
            if (fixedRow)
            {
                if (x >= rect.Right - 3) return new HitTestInfo(row, col, HitTestTypeEnum.ColumnResize, pt);
                if (x <= rect.Left + 2 && col > 0) return new HitTestInfo(row, PrevVisibleCol(col), HitTestTypeEnum.ColumnResize, pt);
                if (LayoutContent(row, col, rect).Check.Contains(pt)) return new HitTestInfo(row, col, HitTestTypeEnum.Checkbox, pt);
                return new HitTestInfo(row, col, fixedCol ? HitTestTypeEnum.TopLeft : HitTestTypeEnum.ColumnHeader, pt);
            }
            if (fixedCol)
            {
                if (y >= rect.Bottom - 2) return new HitTestInfo(row, col, HitTestTypeEnum.RowResize, pt);
                return new HitTestInfo(row, col, HitTestTypeEnum.RowHeader, pt);
            }
            var parts = LayoutContent(row, col, rect);
            if (parts.Button.Contains(pt)) return new HitTestInfo(row, col, HitTestTypeEnum.OutlineTree, pt);
            if (parts.Check.Contains(pt)) return new HitTestInfo(row, col, HitTestTypeEnum.Checkbox, pt);
            if (parts.EditButton.Contains(pt)) return new HitTestInfo(row, col, HitTestTypeEnum.EditButton, pt);
            return new HitTestInfo(row, col, HitTestTypeEnum.Cell, pt);
        }

        private int PrevVisibleCol(int col)
        {
            for (int j = col - 1; j >= 0; j--) if (_colW[j] > 0) return j;
            return col;
        }

        private int RowAt(int y)
        {
            int sy = ScrollY, top = TopRowsCount;
            if (y < 0) return -1;
            if (y < _topH) { for (int i = 0; i < top; i++) if (_rowH[i] > 0 && y >= _rowTop[i] && y < _rowTop[i] + _rowH[i]) return i; return -1; }
            int cy = y + sy;
            for (int i = top; i < _rows.Count; i++) if (_rowH[i] > 0 && cy >= _rowTop[i] && cy < _rowTop[i] + _rowH[i]) return i;
            return -1;
        }

        private int ColAt(int x)
        {
            int sx = ScrollX, left = LeftColsCount;
            if (x < 0) return -1;
            if (x < _leftW) { for (int j = 0; j < left; j++) if (_colW[j] > 0 && x >= _colLeft[j] && x < _colLeft[j] + _colW[j]) return j; return -1; }
            int cx = x + sx;
            for (int j = left; j < _cols.Count; j++) if (_colW[j] > 0 && cx >= _colLeft[j] && cx < _colLeft[j] + _colW[j]) return j;
            return -1;
        }

        private struct CellParts { public Rectangle Button, Check, Image, Text, EditButton; }

        private CellParts LayoutContent(int row, int col, Rectangle rect)
        {
            var p = new CellParts();
            var inner = Rectangle.Inflate(rect, -2, 0);
            var r = _rows.List[row];
            if (col == TreeColumnIndex && row >= _rows.Fixed && _tree.Style != TreeStyleFlags.None)
            {
                int level = r._isNode ? r._level : (ParentNodeLevel(row) + 1);
                int indent = Math.Max(0, level) * _tree.Indent;
                if (r._isNode && (_tree.Style & TreeStyleFlags.Symbols) != 0 && HasChildRows(row))
                    p.Button = new Rectangle(inner.X + indent + 2, rect.Y + (rect.Height - ButtonSize) / 2, ButtonSize, ButtonSize);
                int shift = indent + ButtonSize + 6;
                inner.X += shift; inner.Width -= shift;
            }
            if (row == _row && col == _col && row >= _rows.Fixed && ShowButtons && (GetComboList(row, col) ?? "").Contains("..."))
            {
                p.EditButton = new Rectangle(rect.Right - 18, rect.Y + 1, 17, rect.Height - 2);
                inner.Width -= 18;
            }
            var ck = GetCellCheck(row, col);
            if (ck != CheckEnum.None)
            {
                bool textToo = GetDataType(row, col) != typeof(bool);
                var ia = textToo || HasExplicitImageAlign(row, col) ? GetImageAlign(row, col) : ImageAlignEnum.CenterCenter;
                int cx = textToo ? inner.X : AlignX(ia, inner, CheckSize);
                p.Check = new Rectangle(cx, rect.Y + (rect.Height - CheckSize) / 2, CheckSize, CheckSize);
                if (textToo) { inner.X += CheckSize + 3; inner.Width -= CheckSize + 3; }
            }
            var img = CellImage(row, col);
            if (img != null)
            {
                var ia = GetImageAlign(row, col);
                int w = Math.Min(img.Width, Math.Max(0, inner.Width)), h = Math.Min(img.Height, rect.Height);
                int ix = AlignX(ia, inner, w);
                p.Image = new Rectangle(ix, rect.Y + (rect.Height - h) / 2, w, h);
                if (ia.ToString().StartsWith("Left")) { inner.X += w + 2; inner.Width -= w + 2; }
                else if (ia.ToString().StartsWith("Right")) inner.Width -= w + 2;
            }
            p.Text = inner;
            return p;
        }

        private static int AlignX(ImageAlignEnum ia, Rectangle r, int w)
        {
            string s = ia.ToString();
            if (s.StartsWith("Center") || ia == ImageAlignEnum.Stretch) return r.X + (r.Width - w) / 2;
            if (s.StartsWith("Right")) return r.Right - w;
            return r.X;
        }

        private bool HasExplicitImageAlign(int row, int col)
        {
            var r = _rows.List[row]; var c = _cols.List[col];
            var cs = GetCellStyle(row, col);
            return (cs != null && cs.TryGet("ImageAlign", _styles.Normal, out _)) || (r.StyleOrNull != null && r.StyleOrNull.TryGet("ImageAlign", _styles.Normal, out _))
                || (c.StyleOrNull != null && c.StyleOrNull.TryGet("ImageAlign", _styles.Normal, out _)) || r._imageAlign.HasValue || c._imageAlign.HasValue;
        }

        private ImageAlignEnum GetImageAlign(int row, int col)
        {
            var cs = GetCellStyle(row, col);
            if (cs != null && cs.TryGet("ImageAlign", _styles.Normal, out var v)) return (ImageAlignEnum)v;
            var c = _cols.List[col];
            var r = _rows.List[row];
            if (r.StyleOrNull != null && r.StyleOrNull.TryGet("ImageAlign", _styles.Normal, out var v1)) return (ImageAlignEnum)v1;
            if (c.StyleOrNull != null && c.StyleOrNull.TryGet("ImageAlign", _styles.Normal, out var v2)) return (ImageAlignEnum)v2;
            bool fixedRow = row < _rows.Fixed, fixedCol = col < _cols.Fixed;
            return (fixedRow ? (r._imageAlign ?? c._imageAlignFixed ?? c._imageAlign)
                  : fixedCol ? (r._imageAlignFixed ?? r._imageAlign ?? c._imageAlign)
                  : (r._imageAlign ?? c._imageAlign)) ?? ImageAlignEnum.LeftCenter;
        }

        private Image CellImage(int row, int col)
        {
            var img = GetCellImage(row, col);
            if (img != null) return img;
            var v = GetData(row, col);
            if (v is Image vi) return vi;
            var map = row >= _rows.Fixed ? (_rows.List[row].ImageMap ?? _cols.List[col].ImageMap) : null;
            if (map != null && v != null && map.Contains(v)) return map[v] as Image;
            return null;
        }

        private int ParentNodeLevel(int row)
        {
            for (int i = row - 1; i >= _rows.Fixed; i--) if (_rows.List[i]._isNode) return _rows.List[i]._level;
            return -1;
        }

        private bool HasChildRows(int row)
        {
            int next = row + 1;
            if (next >= _rows.Count) return false;
            var n = _rows.List[next];
            return !n._isNode || n._level > _rows.List[row]._level;
        }

        /// <summary>The merged range a cell belongs to (the cell alone when it is not merged).</summary>
        public CellRange GetMergedRange(int row, int col) => GetMergedRange(row, col, true);
        /// <summary>
        /// In this stub the clip argument is ignored, so the range is never cut back to the visible
        /// area. The library clips it there when clip is true.
        /// </summary>
        public CellRange GetMergedRange(int row, int col, bool clip)
        {
            var single = new CellRange(this, row, col, row, col);
            if (row < 0 || col < 0 || row >= _rows.Count || col >= _cols.Count) return single;
            var found = _merged.Find(row, col);
            if (found.HasValue && AllowMerging == AllowMergingEnum.Custom)
            {
                var f = found.Value; f._grid = this; return f;
            }
            bool fixedCell = row < _rows.Fixed || col < _cols.Fixed;
            var mode = fixedCell && AllowMergingFixed != AllowMergingEnum.None ? AllowMergingFixed : AllowMerging;
            // In this stub, Spill and Nodes merging give the cell alone, so long text never
            // spreads into empty neighbouring cells. In the library, Spill lets an entry run into
            // empty adjacent cells and Nodes lets node rows merge with the empty cells beside
            // them.
            if (mode == AllowMergingEnum.None || mode == AllowMergingEnum.Custom || mode == AllowMergingEnum.Spill || mode == AllowMergingEnum.Nodes) return single;
            if (mode == AllowMergingEnum.FixedOnly && !fixedCell) return single;
            string text = MergeText(row, col);
            if (string.IsNullOrEmpty(text)) return single;
            int r1 = row, r2 = row, c1 = col, c2 = col;
            bool rowGroupTop = row < TopRowsCount;
            bool colGroupLeft = col < LeftColsCount;
            if (_cols.List[col].AllowMerging)
            {
                while (r1 - 1 >= 0 && (r1 - 1 < TopRowsCount) == rowGroupTop && (r1 - 1 < _rows.Fixed) == (row < _rows.Fixed) && MergeText(r1 - 1, col) == text) r1--;
                while (r2 + 1 < _rows.Count && (r2 + 1 < TopRowsCount) == rowGroupTop && (r2 + 1 < _rows.Fixed) == (row < _rows.Fixed) && MergeText(r2 + 1, col) == text) r2++;
            }
            if (r1 == r2 && _rows.List[row].AllowMerging)
            {
                while (c1 - 1 >= 0 && (c1 - 1 < LeftColsCount) == colGroupLeft && (c1 - 1 < _cols.Fixed) == (col < _cols.Fixed) && MergeText(row, c1 - 1) == text) c1--;
                while (c2 + 1 < _cols.Count && (c2 + 1 < LeftColsCount) == colGroupLeft && (c2 + 1 < _cols.Fixed) == (col < _cols.Fixed) && MergeText(row, c2 + 1) == text) c2++;
            }
            return new CellRange(this, r1, c1, r2, c2);
        }

        private string MergeText(int row, int col) => GetDataDisplay(row, col);

        #endregion

        #region Painting

        protected override void OnPaint(PaintEventArgs e)
        {
            EnsureLayout();
            Render(e.Graphics, ScrollX, ScrollY, ClientRectangle, false);
            if (_dragMode == DragKind.Row && _dropRow >= 0)
            {
                int y = _dropRow < _rows.Count ? DisplayY(_dropRow, ScrollY) : DisplayY(_rows.Count - 1, ScrollY) + _rowH[_rows.Count - 1];
                using (var pen = new Pen(SystemColors.Highlight, 2)) e.Graphics.DrawLine(pen, 0, y, ClientSize.Width, y);
            }
            if (_dragMode == DragKind.ResizeCol || _dragMode == DragKind.ResizeRow)
                using (var pen = new Pen(SystemColors.ControlDark) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dot })
                {
                    if (_dragMode == DragKind.ResizeCol) e.Graphics.DrawLine(pen, _dragPos, 0, _dragPos, ClientSize.Height);
                    else e.Graphics.DrawLine(pen, 0, _dragPos, ClientSize.Width, _dragPos);
                }
            switch (BorderStyle)
            {
                case Util.BaseControls.BorderStyleEnum.FixedSingle:
                    ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid); break;
                case Util.BaseControls.BorderStyleEnum.Fixed3D:
                case Util.BaseControls.BorderStyleEnum.Light3D:
                    ControlPaint.DrawBorder3D(e.Graphics, ClientRectangle, BorderStyle == Util.BaseControls.BorderStyleEnum.Light3D ? Border3DStyle.SunkenOuter : Border3DStyle.Sunken); break;
            }
            base.OnPaint(e);
        }

        /// <summary>Draws the grid scrolled by (sx, sy) into area.</summary>
        private void Render(Graphics g, int sx, int sy, Rectangle area, bool whole)
        {
            using (var b = new SolidBrush(_styles.EmptyArea.BackColor)) g.FillRectangle(b, area);
            int topRows = TopRowsCount, leftCols = LeftColsCount;
            var quads = new[]
            {
                new { R0 = topRows, R1 = _rows.Count, C0 = leftCols, C1 = _cols.Count, Clip = Rectangle.FromLTRB(_leftW, _topH, area.Right, area.Bottom) },
                new { R0 = 0, R1 = topRows, C0 = leftCols, C1 = _cols.Count, Clip = Rectangle.FromLTRB(_leftW, 0, area.Right, _topH) },
                new { R0 = topRows, R1 = _rows.Count, C0 = 0, C1 = leftCols, Clip = Rectangle.FromLTRB(0, _topH, _leftW, area.Bottom) },
                new { R0 = 0, R1 = topRows, C0 = 0, C1 = leftCols, Clip = Rectangle.FromLTRB(0, 0, _leftW, _topH) },
            };
            var state = g.Save();
            foreach (var q in quads)
            {
                if (q.Clip.Width <= 0 || q.Clip.Height <= 0) continue;
                g.SetClip(q.Clip);
                var drawn = new HashSet<long>();
                for (int r = q.R0; r < q.R1; r++)
                {
                    if (_rowH[r] == 0) continue;
                    int y = DisplayY(r, sy);
                    if (y >= q.Clip.Bottom) break;
                    if (y + _rowH[r] <= q.Clip.Top) continue;
                    for (int c = q.C0; c < q.C1; c++)
                    {
                        if (_colW[c] == 0) continue;
                        int x = DisplayX(c, sx);
                        if (x >= q.Clip.Right) break;
                        if (x + _colW[c] <= q.Clip.Left) continue;
                        var m = GetMergedRange(r, c);
                        var rect = new Rectangle(x, y, _colW[c], _rowH[r]);
                        int dr = r, dc = c;
                        if (!m.IsSingleCell)
                        {
                            long key = ((long)m.TopRow << 32) | (uint)m.LeftCol;
                            if (!drawn.Add(key)) continue;
                            dr = m.TopRow; dc = m.LeftCol;
                            int top = DisplayY(m.TopRow, sy), left = DisplayX(m.LeftCol, sx);
                            int bottom = DisplayY(m.BottomRow, sy) + _rowH[m.BottomRow], right = DisplayX(m.RightCol, sx) + _colW[m.RightCol];
                            rect = Rectangle.FromLTRB(left, top, right, bottom);
                        }
                        DrawCellFull(g, dr, dc, rect);
                    }
                }
            }
            g.Restore(state);
        }

        private void DrawCellFull(Graphics g, int row, int col, Rectangle rect)
        {
            var style = DisplayStyle(row, col);
            string text = CellText(row, col);
            var img = CellImage(row, col);
            if (DrawMode == DrawModeEnum.OwnerDraw && OwnerDrawCell != null)
            {
                var e = new OwnerDrawCellEventArgs(this, g, row, col, rect, style, text, img);
                var st = g.Save();
                OnOwnerDrawCell(e);
                g.Restore(st);
                if (e.Handled) return;
                PaintCell(g, row, col, rect, e.Style ?? style, e.Text, e.Image, DrawCellFlags.All & ~e.Drawn);
                return;
            }
            PaintCell(g, row, col, rect, style, text, img, DrawCellFlags.All);
        }

        private string CellText(int row, int col)
        {
            var r = _rows.List[row];
            if (r.IsNewRowTemplate)
            {
                int first = _cols.Fixed;
                while (first < _cols.Count && !_cols.List[first].IsVisible) first++;
                return col == first ? (NewRowWatermark ?? "") : "";
            }
            if (row < _rows.Fixed && col >= _cols.Fixed && row == _rows.Fixed - 1)
            {
                var s = _cols.List[col].Sort;
                string t = GetDataDisplay(row, col);
                // The sort state is shown by adding a triangle character to the header text. That
                // changed text is what owner drawing receives and what auto-sizing measures. The
                // library draws a separate sort glyph and leaves the text as it is.
                if ((s & SortFlags.Ascending) != 0) return t + " \u25B2";
                if ((s & SortFlags.Descending) != 0) return t + " \u25BC";
                return t;
            }
            return GetDataDisplay(row, col);
        }

        /// <summary>The style a cell is drawn with: the built-in style of its kind, then the column,
        /// row and cell styles, then the selection colours.</summary>
        private CellStyle DisplayStyle(int row, int col)
        {
            var d = new CellStyle(null, null, null);
            var r = _rows.List[row];
            var c = _cols.List[col];
            bool fixedCell = row < _rows.Fixed || col < _cols.Fixed;
            CellStyle kind = fixedCell ? _styles.Fixed
                : r.IsNewRowTemplate ? _styles.NewRow
                : (row < TopRowsCount || col < LeftColsCount) ? _styles.Frozen
                : ((row - _rows.Fixed) % 2 == 1 ? _styles.Alternate : _styles.Normal);
            d.MergeChain(kind, null);
            if (!d.HasOwn("Font")) d.SetOwn("Font", Font);
            if (!d.HasOwn("BackColor")) d.SetOwn("BackColor", BackColor);
            if (!d.HasOwn("ForeColor")) d.SetOwn("ForeColor", ForeColor);
            bool fixedRow = row < _rows.Fixed, fixedCol = col < _cols.Fixed;
            d.SetOwn("TextAlign", (fixedRow ? (r._textAlign ?? c._textAlignFixed ?? c._textAlign)
                                  : fixedCol ? (r._textAlignFixed ?? r._textAlign ?? c._textAlign)
                                  : (r._textAlign ?? c._textAlign)) ?? TextAlignEnum.GeneralCenter);
            d.SetOwn("ImageAlign", (fixedRow ? (r._imageAlign ?? c._imageAlignFixed ?? c._imageAlign)
                                  : fixedCol ? (r._imageAlignFixed ?? r._imageAlign ?? c._imageAlign)
                                  : (r._imageAlign ?? c._imageAlign)) ?? ImageAlignEnum.LeftCenter);
            if (!fixedCell || row >= _rows.Fixed)
            {
                if (c.StyleOrNull != null && !fixedCell) d.MergeChain(c.StyleOrNull, _styles.Normal);
                if (r.StyleOrNull != null) d.MergeChain(r.StyleOrNull, _styles.Normal);
            }
            var cs = GetCellStyle(row, col);
            if (cs != null) d.MergeChain(cs, _styles.Normal);
            if (IsCellSelected(row, col) && !(row == _row && col == _col && !IsRowMode && Selection.IsSingleCell))
            {
                d.SetOwn("BackColor", _styles.Highlight.BackColor);
                d.SetOwn("ForeColor", _styles.Highlight.ForeColor);
            }
            else if (row == _row && col == _col && !fixedCell) d.MergeChain(_styles.Focus, _styles.Normal);
            return d;
        }

        /// <summary>Draws the given parts of a cell.</summary>
        internal void PaintCell(Graphics g, int row, int col, Rectangle rect, CellStyle style, string text, Image image, DrawCellFlags flags)
        {
            bool fixedCell = row < _rows.Fixed || col < _cols.Fixed;
            if ((flags & DrawCellFlags.Background) != 0)
            {
                using (var b = new SolidBrush(style.BackColor)) g.FillRectangle(b, rect);
                if (style.BackgroundImage != null) g.DrawImage(style.BackgroundImage, rect);
            }
            if ((flags & DrawCellFlags.Border) != 0)
            {
                // In this stub, gridlines are always one pixel wide and take one of two fixed
                // colours, depending on whether the cell is fixed. The library takes border
                // colour, width and kind from the Border settings of the cell style.
                using (var pen = new Pen(fixedCell ? SystemColors.ControlDark : Color.FromArgb(218, 220, 221)))
                {
                    g.DrawLine(pen, rect.Right - 1, rect.Top, rect.Right - 1, rect.Bottom - 1);
                    g.DrawLine(pen, rect.Left, rect.Bottom - 1, rect.Right - 1, rect.Bottom - 1);
                }
            }
            if ((flags & DrawCellFlags.Content) == 0) return;
            var parts = LayoutContent(row, col, rect);
            var rw = _rows.List[row];
            if (!parts.Button.IsEmpty)
            {
                g.FillRectangle(SystemBrushes.Window, parts.Button);
                g.DrawRectangle(SystemPens.ControlDark, parts.Button);
                int my = parts.Button.Y + ButtonSize / 2, mx = parts.Button.X + ButtonSize / 2;
                g.DrawLine(SystemPens.ControlText, parts.Button.X + 2, my, parts.Button.Right - 2, my);
                if (rw._collapsed) g.DrawLine(SystemPens.ControlText, mx, parts.Button.Y + 2, mx, parts.Button.Bottom - 2);
            }
            if (!parts.Check.IsEmpty)
            {
                var ck = GetCellCheck(row, col);
                var bs = ck == CheckEnum.Checked || ck == CheckEnum.TSChecked ? ButtonState.Checked
                       : ck == CheckEnum.Grayed || ck == CheckEnum.TSGrayed ? ButtonState.Checked | ButtonState.Inactive : ButtonState.Normal;
                if (!CanEditCell(row, col)) bs |= ButtonState.Flat;
                ControlPaint.DrawCheckBox(g, parts.Check, bs);
            }
            if (image != null && !parts.Image.IsEmpty) g.DrawImage(image, parts.Image);
            else if (image != null && parts.Image.IsEmpty)
            {
                var ir = new Rectangle(parts.Text.X, rect.Y + (rect.Height - Math.Min(image.Height, rect.Height)) / 2, Math.Min(image.Width, parts.Text.Width), Math.Min(image.Height, rect.Height));
                g.DrawImage(image, ir);
            }
            if (!string.IsNullOrEmpty(text) && parts.Text.Width > 0)
            {
                var align = style.TextAlign;
                object v = null;
                if (align.ToString().StartsWith("General")) v = GetData(row, col);
                using (var sf = MakeFormat(align, v, style.WordWrap))
                using (var b = new SolidBrush(rw.IsNewRowTemplate ? SystemColors.GrayText : style.ForeColor))
                {
                    var font = rw.IsNewRowTemplate ? new Font(style.Font, FontStyle.Italic) : style.Font;
                    g.DrawString(text, font, b, parts.Text, sf);
                    if (rw.IsNewRowTemplate) font.Dispose();
                }
            }
            if (!parts.EditButton.IsEmpty)
            {
                ControlPaint.DrawButton(g, parts.EditButton, ButtonState.Normal);
                TextRenderer.DrawText(g, "...", Font, parts.EditButton, SystemColors.ControlText, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            }
            if (ShowErrors && rw.BoundItem is IDataErrorInfo dei && col >= _cols.Fixed)
            {
                string err = null;
                try { err = dei[_cols.List[col].Name ?? ""]; } catch (Exception) { }
                if (!string.IsNullOrEmpty(err))
                    using (var b = new SolidBrush(Color.Red))
                        g.FillPolygon(b, new[] { new Point(rect.Right - 7, rect.Top), new Point(rect.Right - 1, rect.Top), new Point(rect.Right - 1, rect.Top + 6) });
            }
            if (row == _row && col == _col && !fixedCell && Focused && _editRow < 0 && !IsRowMode)
                ControlPaint.DrawFocusRectangle(g, Rectangle.Inflate(rect, -1, -1));
        }

        private static StringFormat MakeFormat(TextAlignEnum align, object value, bool wrap)
        {
            var sf = new StringFormat();
            if (!wrap) sf.FormatFlags |= StringFormatFlags.NoWrap;
            sf.Trimming = StringTrimming.EllipsisCharacter;
            string s = align.ToString();
            if (s.StartsWith("Left")) sf.Alignment = StringAlignment.Near;
            else if (s.StartsWith("Center")) sf.Alignment = StringAlignment.Center;
            else if (s.StartsWith("Right")) sf.Alignment = StringAlignment.Far;
            else sf.Alignment = IsNumber(value) ? StringAlignment.Far : StringAlignment.Near;
            sf.LineAlignment = s.EndsWith("Top") ? StringAlignment.Near : s.EndsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
            return sf;
        }

        private static bool IsNumber(object v) =>
            v is double || v is float || v is decimal || v is int || v is long || v is short || v is byte || v is uint || v is ulong || v is ushort || v is sbyte;

        #endregion

        #region Auto-sizing

        public void AutoSizeCol(int col) => AutoSizeCol(col, 0);
        public void AutoSizeCol(int col, int extraSpace) => AutoSizeCols(col, col, extraSpace);
        public void AutoSizeCols() => AutoSizeCols(0, _cols.Count - 1, 0);
        public void AutoSizeCols(int col1, int col2, int extraSpace) => AutoSizeCols(0, col1, _rows.Count - 1, col2, extraSpace, AutoSizeFlags.None);

        /// <summary>Sets each column in col1..col2 as wide as the widest text of rows row1..row2.</summary>
        public void AutoSizeCols(int row1, int col1, int row2, int col2, int extraSpace, AutoSizeFlags flags)
        {
            // In this stub the flags argument is ignored. Hidden scrollable rows and cells merged
            // across columns are always left out of the measurement. In the library, AutoSizeFlags
            // values such as IgnoreHidden and IgnoreMerged decide this.
            EnsureLayout();
            col1 = Math.Max(0, col1); col2 = Math.Min(_cols.Count - 1, col2);
            row1 = Math.Max(0, row1); row2 = Math.Min(_rows.Count - 1, row2);
            using (var g = CreateGraphics())
            {
                for (int c = col1; c <= col2; c++)
                {
                    var be = new RowColEventArgs(-1, c);
                    BeforeAutosizeColumn?.Invoke(this, be);
                    if (be.Cancel) continue;
                    int w = 0;
                    for (int r = row1; r <= row2; r++)
                    {
                        if (_rowH[r] == 0 && r >= _rows.Fixed) continue;
                        var m = GetMergedRange(r, c);
                        if (m.LeftCol != m.RightCol) continue;
                        w = Math.Max(w, MeasureCell(g, r, c, 0).Width);
                    }
                    int min = Math.Max(_cols.MinSize, 8);
                    w = Math.Max(min, w + extraSpace);
                    if (_cols.MaxSize > 0) w = Math.Min(w, _cols.MaxSize);
                    _cols.List[c].Width = w;
                }
            }
            LayoutChanged();
        }

        public void AutoSizeRow(int row) => AutoSizeRows(row, 0, row, _cols.Count - 1, 0, AutoSizeFlags.None);
        public void AutoSizeRows() => AutoSizeRows(0, 0, _rows.Count - 1, _cols.Count - 1, 0, AutoSizeFlags.None);

        /// <summary>Sets each row in row1..row2 as tall as its tallest (wrapped) text in col1..col2.</summary>
        public void AutoSizeRows(int row1, int col1, int row2, int col2, int extraSpace, AutoSizeFlags flags)
        {
            // Here too the flags argument is ignored, so an option such as SameSize has no effect.
            // In the library, the AutoSizeFlags passed in change how rows are sized.
            EnsureLayout();
            col1 = Math.Max(0, col1); col2 = Math.Min(_cols.Count - 1, col2);
            row1 = Math.Max(0, row1); row2 = Math.Min(_rows.Count - 1, row2);
            using (var g = CreateGraphics())
            {
                for (int r = row1; r <= row2; r++)
                {
                    var be = new RowColEventArgs(r, -1);
                    BeforeAutosizeRow?.Invoke(this, be);
                    if (be.Cancel) continue;
                    int h = 0;
                    for (int c = col1; c <= col2; c++)
                    {
                        if (_colW[c] == 0) continue;
                        h = Math.Max(h, MeasureCell(g, r, c, _colW[c]).Height);
                    }
                    h = Math.Max(Math.Max(_rows.MinSize, _rows.DefaultSize), h + extraSpace);
                    if (_rows.MaxSize > 0) h = Math.Min(h, _rows.MaxSize);
                    _rows.List[r].Height = h;
                }
            }
            LayoutChanged();
        }

        private Size MeasureCell(Graphics g, int row, int col, int width)
        {
            var style = DisplayStyle(row, col);
            string text = CellText(row, col);
            int extra = 6;
            if (GetCellCheck(row, col) != CheckEnum.None) extra += CheckSize + 3;
            var img = CellImage(row, col);
            if (img != null) extra += img.Width + 2;
            if (col == TreeColumnIndex && row >= _rows.Fixed)
            {
                var r = _rows.List[row];
                int level = r._isNode ? r._level : ParentNodeLevel(row) + 1;
                extra += Math.Max(0, level) * _tree.Indent + ButtonSize + 6;
            }
            if (string.IsNullOrEmpty(text)) return new Size(extra, Math.Max(img?.Height ?? 0, 0) + 4);
            SizeF sz = width > 0 && style.WordWrap
                ? g.MeasureString(text, style.Font, Math.Max(1, width - extra))
                : g.MeasureString(text, style.Font);
            return new Size((int)Math.Ceiling(sz.Width) + extra, (int)Math.Ceiling(sz.Height) + 4);
        }

        #endregion

        #region Images, clipboard text and printing

        /// <summary>An image of the whole grid (every row and column).</summary>
        public Image CreateImage()
        {
            EnsureLayout();
            var bmp = new Bitmap(Math.Max(1, _totalW), Math.Max(1, _totalH));
            using (var g = Graphics.FromImage(bmp)) Render(g, 0, 0, new Rectangle(0, 0, bmp.Width, bmp.Height), true);
            return bmp;
        }
        public Image CreateImage(CellRange rng) => CreateImage(rng.TopRow, rng.LeftCol, rng.BottomRow, rng.RightCol);
        public Image CreateImage(int r1, int c1, int r2, int c2)
        {
            EnsureLayout();
            using (var all = CreateImage())
            {
                int x = _colLeft[c1], y = _rowTop[r1];
                int w = _colLeft[c2] + _colW[c2] - x, h = _rowTop[r2] + _rowH[r2] - y;
                var bmp = new Bitmap(Math.Max(1, w), Math.Max(1, h));
                using (var g = Graphics.FromImage(bmp)) g.DrawImage(all, new Rectangle(0, 0, w, h), new Rectangle(x, y, w, h), GraphicsUnit.Pixel);
                return bmp;
            }
        }

        /// <summary>The selection as tab-separated text, with the headers the ClipboardCopyMode asks
        /// for; setting it pastes such text at the top-left of the selection.</summary>
        public string Clip
        {
            get
            {
                var m = ClipboardCopyMode;
                bool colHeads = m == ClipboardCopyModeEnum.DataAndColumnHeaders || m == ClipboardCopyModeEnum.DataAndAllHeaders || m == ClipboardCopyModeEnum.AllCellsWithHeaders;
                bool rowHeads = m == ClipboardCopyModeEnum.DataAndRowHeaders || m == ClipboardCopyModeEnum.DataAndAllHeaders || m == ClipboardCopyModeEnum.AllCellsWithHeaders;
                var rng = m == ClipboardCopyModeEnum.AllCellsWithHeaders
                    ? new CellRange(this, _rows.Fixed, _cols.Fixed, _rows.Count - 1, _cols.Count - 1) : Selection;
                if (rng.r1 < 0 || rng.c1 < 0) return null;
                return ClipOf(rng, colHeads, rowHeads);
            }
            set
            {
                var rng = Selection;
                if (value == null || rng.r1 < 0 || rng.c1 < 0) return;
                var lines = value.Replace("\r\n", "\n").Replace('\r', '\n').TrimEnd('\n').Split('\n');
                for (int i = 0; i < lines.Length && rng.r1 + i < _rows.Count; i++)
                {
                    var cells = lines[i].Split('\t');
                    for (int j = 0; j < cells.Length && rng.c1 + j < _cols.Count; j++)
                    {
                        int r = rng.r1 + i, c = rng.c1 + j;
                        if (!_cols.List[c].IsVisible) continue;
                        SetData(r, c, ParseText(r, c, cells[j]));
                    }
                }
            }
        }

        internal string ClipOf(CellRange rng, bool colHeads, bool rowHeads)
        {
            var sb = new System.Text.StringBuilder();
            var rows = new List<int>();
            if (colHeads) for (int r = 0; r < _rows.Fixed; r++) rows.Add(r);
            for (int r = rng.TopRow; r <= rng.BottomRow; r++)
                if (r >= 0 && r < _rows.Count && _rows.List[r].IsVisible && !_rows.List[r].IsNewRowTemplate) rows.Add(r);
            var cols = new List<int>();
            if (rowHeads) for (int c = 0; c < _cols.Fixed; c++) cols.Add(c);
            for (int c = rng.LeftCol; c <= rng.RightCol; c++) if (c >= 0 && c < _cols.Count && _cols.List[c].IsVisible) cols.Add(c);
            foreach (int r in rows)
            {
                sb.Append(string.Join("\t", cols.Select(c =>
                {
                    var ck = GetCellCheck(r, c);
                    if (r >= _rows.Fixed && GetDataType(r, c) == typeof(bool)) return (ck == CheckEnum.Checked).ToString();
                    return GetDataDisplay(r, c);
                })));
                sb.Append("\r\n");
            }
            return sb.ToString();
        }

        public void PrintGrid(string docName) => PrintGrid(docName, PrintGridFlags.FitToPageWidth, "", "");
        public void PrintGrid(string docName, PrintGridFlags flags) => PrintGrid(docName, flags, "", "");

        /// <summary>Prints an image of the grid, across as many pages as it needs; header and footer
        /// may hold left, centre and right parts separated by tabs.</summary>
        public bool PrintGrid(string docName, PrintGridFlags flags, string header, string footer)
        {
            // This stub prints a single bitmap of the whole grid and cuts it into page-high
            // strips. A row can be split across a page break, and without FitToPage or
            // FitToPageWidth, columns wider than the margin width are dropped. The library lays
            // pages out by rows and columns and prints extra pages for columns that do not fit.
            var img = CreateImage();
            var doc = new PrintDocument { DocumentName = docName };
            int offset = 0;
            doc.BeginPrint += (s, e) => offset = 0;
            doc.PrintPage += (s, e) =>
            {
                var mb = e.MarginBounds;
                // In this stub, header and footer text is drawn as given. Nothing is substituted
                // for the {0} and {1} placeholders, which the library fills with the page number
                // and the page count.
                DrawHeaderFooter(e.Graphics, header, new Rectangle(mb.Left, e.PageBounds.Top, mb.Width, mb.Top - e.PageBounds.Top), StringAlignment.Center);
                DrawHeaderFooter(e.Graphics, footer, new Rectangle(mb.Left, mb.Bottom, mb.Width, e.PageBounds.Bottom - mb.Bottom), StringAlignment.Center);
                float scale = 1f;
                if ((flags & PrintGridFlags.FitToPage) != 0) scale = Math.Min(1f, Math.Min((float)mb.Width / img.Width, (float)mb.Height / img.Height));
                else if ((flags & PrintGridFlags.FitToPageWidth) != 0) scale = Math.Min(1f, (float)mb.Width / img.Width);
                int srcH = (int)(mb.Height / scale);
                int h = Math.Min(srcH, img.Height - offset);
                e.Graphics.DrawImage(img, new RectangleF(mb.Left, mb.Top, Math.Min(img.Width * scale, mb.Width), h * scale),
                                     new RectangleF(0, offset, Math.Min(img.Width, mb.Width / scale), h), GraphicsUnit.Pixel);
                offset += h;
                e.HasMorePages = (flags & PrintGridFlags.FitToPage) == 0 && offset < img.Height;
            };
            if ((flags & PrintGridFlags.ShowPageSetupDialog) != 0)
                using (var d = new PageSetupDialog { Document = doc }) if (d.ShowDialog(this) != DialogResult.OK) return false;
            if ((flags & PrintGridFlags.ShowPrintDialog) != 0)
                using (var d = new PrintDialog { Document = doc }) if (d.ShowDialog(this) != DialogResult.OK) return false;
            if ((flags & PrintGridFlags.ShowPreviewDialog) != 0)
                using (var d = new PrintPreviewDialog { Document = doc }) d.ShowDialog(this);
            else doc.Print();
            return true;
        }

        private void DrawHeaderFooter(Graphics g, string text, Rectangle area, StringAlignment _)
        {
            if (string.IsNullOrEmpty(text) || area.Height <= 0) return;
            var parts = text.Split('\t');
            var aligns = parts.Length == 1 ? new[] { StringAlignment.Center } : new[] { StringAlignment.Near, StringAlignment.Center, StringAlignment.Far };
            for (int i = 0; i < parts.Length && i < 3; i++)
                using (var sf = new StringFormat { Alignment = aligns[i], LineAlignment = StringAlignment.Center })
                    g.DrawString(parts[i], Font, Brushes.Black, area, sf);
        }

        #endregion
    }

    [Flags]
    public enum AutoSizeFlags { None = 0, IgnoreHidden = 1, SameSize = 2, IgnoreMerged = 4 }
}
