// Stand-in for ComponentOne C1Command (outside library, not served by any registry): the docking
// tab control (a tab strip on any side showing one page at a time, with an optional caption bar)
// and its pages, and the command dock panel that holds it. Written from the program's calls and
// designer code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;

namespace C1.Win.C1Command
{
    /// <summary>
    /// Imitates ComponentOne's docking tab control and command dock as WinForms controls. Pages
    /// added as child controls join an ordered list, and at most one page, the selected one with a
    /// visible tab, is shown at a time. Layout divides the client area into the border, a tab strip
    /// on the chosen side, an optional caption bar and the bounds of the selected page. Painting
    /// and mouse hit tests both use the tab rectangles computed in that layout, and every click
    /// goes through SelectedIndex or TabVisible. The command dock resizes from its splitter edge
    /// and shrinks to the tab strip while a top or bottom auto-hiding tab is collapsed. Layouts are
    /// saved and restored as XML keyed by control names.
    /// </summary>
    public enum VisualStyle { Custom, System, Office2007Blue, Office2010Blue, Office2010Black, Windows7, Classic }
    public enum TabSizeModeEnum { Normal, Fit, FitToText, FitWhole, Fixed, Stretch, FillToEnd, FillToRight, FillHorizontally }
    public enum TabStyleEnum { Default, Classic, Office2007, Rounded, Sloping }
    public enum TabTextDirectionEnum { Horizontal, VerticalLeft, VerticalRight }
    public enum DockingStyle { Default, Standard, Sticky, Tabbed, Document, SideDockedMDI }

    public class SelectedIndexChangingEventArgs : CancelEventArgs
    {
        public SelectedIndexChangingEventArgs(int currentIndex, int newIndex) { CurrentIndex = currentIndex; NewIndex = newIndex; }
        public int CurrentIndex { get; }
        public int NewIndex { get; }
    }
    public delegate void SelectedIndexChangingEventHandler(object sender, SelectedIndexChangingEventArgs e);

    /// <summary>The smallest size of the central area of a command dock.</summary>
    public class CentralTabMinimumSize
    {
        public int Width { get; set; }
        public int Height { get; set; }
        public SizeType WidthType { get; set; } = SizeType.Absolute;
        public SizeType HeightType { get; set; } = SizeType.Absolute;
    }

    /// <summary>A docking tab control: a strip of tabs and the page of the selected tab.</summary>
    public class C1DockingTab : Control, ISupportInitialize
    {
        private readonly List<C1DockingTabPage> _pages = new List<C1DockingTabPage>();
        private readonly C1DockingTabPages _pageCollection;
        private int _selected = -1, _hot = -1, _init;
        private readonly List<KeyValuePair<int, Rectangle>> _tabRects = new List<KeyValuePair<int, Rectangle>>();
        private Rectangle _strip, _caption, _closeBox;
        private TabAlignment _alignment = TabAlignment.Top;
        private bool _autoHiding, _expanded, _showTabs = true, _showSingleTab = true, _showCaption;
        private BorderStyle _border = BorderStyle.Fixed3D;

        public C1DockingTab()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            _pageCollection = new C1DockingTabPages(this);
            BackColor = SystemColors.Control;
        }

        #region Pages and selection

        public C1DockingTabPages TabPages => _pageCollection;
        internal List<C1DockingTabPage> PageList => _pages;

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is C1DockingTabPage p && !_pages.Contains(p))
            {
                _pages.Add(p);
                p.Owner = this;
                p.Visible = false;
                if (_selected < 0 && p.TabVisible) SelectedIndex = _pages.Count - 1;
                else PerformLayout();
            }
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (e.Control is C1DockingTabPage p)
            {
                int i = _pages.IndexOf(p);
                if (i < 0) return;
                _pages.RemoveAt(i);
                p.Owner = null;
                if (i == _selected) { _selected = -1; SelectFirstVisible(Math.Max(0, i - 1)); }
                else if (i < _selected) _selected--;
                PerformLayout();
                Invalidate();
            }
        }

        internal void MovePage(C1DockingTabPage p, int index)
        {
            var sel = SelectedTab;
            _pages.Remove(p);
            _pages.Insert(Math.Max(0, Math.Min(index, _pages.Count)), p);
            _selected = sel == null ? -1 : _pages.IndexOf(sel);
            PerformLayout(); Invalidate();
        }

        private void SelectFirstVisible(int from)
        {
            for (int k = 0; k < _pages.Count; k++)
            {
                int i = (from + k) % _pages.Count;
                if (_pages[i].TabVisible) { SelectedIndex = i; return; }
            }
            SelectedIndex = -1;
        }

        internal void PageTabVisibleChanged(C1DockingTabPage p)
        {
            if (!p.TabVisible && SelectedTab == p) SelectFirstVisible(_pages.IndexOf(p) + 1);
            else if (p.TabVisible && _selected < 0) SelectedIndex = _pages.IndexOf(p);
            PerformLayout(); Invalidate();
        }

        /// <summary>The index of the shown page; setting it raises SelectedIndexChanging (which may
        /// cancel), SelectedIndexChanged and SelectedTabChanged.</summary>
        public int SelectedIndex
        {
            get => _selected;
            set
            {
                if (value < -1 || value >= _pages.Count || value == _selected) return;
                var ce = new SelectedIndexChangingEventArgs(_selected, value);
                if (_selected >= 0) SelectedIndexChanging?.Invoke(this, ce); // nothing is left when no page was shown
                if (ce.Cancel) return;
                var old = SelectedTab;
                _selected = value;
                var now = SelectedTab;
                PerformLayout();
                if (now != null) { now.Visible = true; now.BringToFront(); }
                if (old != null && old != now) old.Visible = false;
                Invalidate();
                SelectedIndexChanged?.Invoke(this, EventArgs.Empty);
                SelectedTabChanged?.Invoke(this, EventArgs.Empty);
            }
        }

        public C1DockingTabPage SelectedTab
        {
            get => _selected >= 0 && _selected < _pages.Count ? _pages[_selected] : null;
            set { int i = _pages.IndexOf(value); if (i >= 0) SelectedIndex = i; }
        }

        public event SelectedIndexChangingEventHandler SelectedIndexChanging;
        public event EventHandler SelectedIndexChanged;
        public event EventHandler SelectedTabChanged;
        public event EventHandler AutoHidingChanged;

        #endregion

        #region Settings

        public TabAlignment Alignment { get => _alignment; set { _alignment = value; PerformLayout(); Invalidate(); } }
        public bool AutoHiding
        {
            get => _autoHiding;
            set { if (_autoHiding == value) return; _autoHiding = value; _expanded = false; (Parent as C1CommandDock)?.FitAutoHiding(this); PerformLayout(); AutoHidingChanged?.Invoke(this, EventArgs.Empty); }
        }

        /// <summary>An auto-hiding tab shows only its tab strip until a tab is clicked (a click on the
        /// shown tab hides it again); its command dock shrinks to this size.</summary>
        internal bool Collapsed => _autoHiding && !_expanded;
        internal int CollapsedExtent => StripThickness + (_border != BorderStyle.None ? 2 : 0);
        public BorderStyle BorderStyle { get => _border; set { _border = value; PerformLayout(); Invalidate(); } }
        public bool CanAutoHide { get; set; }
        public bool CanCloseTabs { get; set; }
        public bool CanMoveTabs { get; set; }
        public Keys DockPreventModifierKey { get; set; } = Keys.Control;
        public bool Floating { get; set; }
        public bool HotTrack { get; set; }
        public ImageList ImageList { get; set; }
        public Size ItemSize { get; set; } = Size.Empty;
        /// <summary>
        /// MultiLine is only stored here: this stub always lays tabs out in one row, shrinking them
        /// to fit, whereas the library can wrap tabs into more than one row when it is set.
        /// </summary>
        public bool MultiLine { get; set; }
        public bool SelectedTabBold { get; set; }
        public bool ShowCaption { get => _showCaption; set { _showCaption = value; PerformLayout(); Invalidate(); } }
        public bool ShowSingleTab { get => _showSingleTab; set { _showSingleTab = value; PerformLayout(); Invalidate(); } }
        /// <summary>
        /// ShowTabList is only stored here and draws nothing, whereas the library shows a button
        /// listing the tabs when it is set.
        /// </summary>
        public bool ShowTabList { get; set; }
        public bool ShowTabs { get => _showTabs; set { _showTabs = value; PerformLayout(); Invalidate(); } }
        public bool ShowOptionsMenu { get; set; }
        public TabSizeModeEnum TabSizeMode { get; set; } = TabSizeModeEnum.Normal;
        /// <summary>
        /// TabStyle, like VisualStyle below, is only stored here: every tab is painted as a plain
        /// filled rectangle, whereas the library changes the shape and look of the tabs with these
        /// settings.
        /// </summary>
        public TabStyleEnum TabStyle { get; set; } = TabStyleEnum.Default;
        public StringAlignment TabTextAlignment { get; set; } = StringAlignment.Center;
        public int TabsSpacing { get; set; }
        public TabTextDirectionEnum TextDirection { get; set; } = TabTextDirectionEnum.Horizontal;
        public VisualStyle VisualStyle { get; set; } = VisualStyle.Custom;
        public VisualStyle VisualStyleBase { get; set; } = VisualStyle.System;

        public void BeginInit() { _init++; }
        public void EndInit() { if (_init > 0) _init--; if (_init == 0) { PerformLayout(); Invalidate(); } }

        #endregion

        #region Layout and painting

        private int StripThickness
        {
            get
            {
                int visible = _pages.Count(p => p.TabVisible);
                if (!_showTabs || visible == 0 || (visible == 1 && !_showSingleTab)) return 0;
                return ItemSize.Height > 0 ? ItemSize.Height : Font.Height + 8;
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            var area = ClientRectangle;
            if (_border != BorderStyle.None) area.Inflate(-1, -1);
            int t = StripThickness;
            switch (_alignment)
            {
                case TabAlignment.Bottom: _strip = new Rectangle(area.X, area.Bottom - t, area.Width, t); area.Height -= t; break;
                case TabAlignment.Left: _strip = new Rectangle(area.X, area.Y, t, area.Height); area.X += t; area.Width -= t; break;
                case TabAlignment.Right: _strip = new Rectangle(area.Right - t, area.Y, t, area.Height); area.Width -= t; break;
                default: _strip = new Rectangle(area.X, area.Y, area.Width, t); area.Y += t; area.Height -= t; break;
            }
            var sel = SelectedTab;
            _caption = Rectangle.Empty;
            if (_showCaption && sel != null && sel.CaptionVisible && !Collapsed)
            {
                _caption = new Rectangle(area.X, area.Y, area.Width, Font.Height + 6);
                area.Y += _caption.Height; area.Height -= _caption.Height;
            }
            foreach (var p in _pages) if (p != sel) p.Visible = false;
            if (sel != null)
            {
                sel.SetPageBounds(new Rectangle(area.X, area.Y, Math.Max(0, area.Width), Math.Max(0, area.Height)));
                if (!sel.Visible) sel.Visible = true;
            }
            LayoutTabs();
        }

        private void LayoutTabs()
        {
            _tabRects.Clear();
            _closeBox = Rectangle.Empty;
            if (_strip.Width <= 0 || _strip.Height <= 0) return;
            bool vertical = _alignment == TabAlignment.Left || _alignment == TabAlignment.Right;
            int length = vertical ? _strip.Height : _strip.Width;
            var visible = Enumerable.Range(0, _pages.Count).Where(i => _pages[i].TabVisible).ToList();
            if (visible.Count == 0) return;
            using (var g = CreateGraphics())
            {
                var widths = visible.Select(i => TabWidth(g, i)).ToList();
                bool fill = TabSizeMode == TabSizeModeEnum.Stretch || TabSizeMode == TabSizeModeEnum.FillToEnd || TabSizeMode == TabSizeModeEnum.FillToRight
                            || TabSizeMode == TabSizeModeEnum.FillHorizontally || TabSizeMode == TabSizeModeEnum.FitWhole;
                int sum = widths.Sum() + TabsSpacing * (visible.Count - 1);
                if (fill || sum > length)
                {
                    int each = Math.Max(20, (length - TabsSpacing * (visible.Count - 1)) / visible.Count);
                    if (fill) for (int k = 0; k < widths.Count; k++) widths[k] = each;
                    else { double f = (double)(length - TabsSpacing * (visible.Count - 1)) / widths.Sum(); for (int k = 0; k < widths.Count; k++) widths[k] = Math.Max(20, (int)(widths[k] * f)); }
                }
                int pos = 0;
                for (int k = 0; k < visible.Count; k++)
                {
                    var r = vertical ? new Rectangle(_strip.X, _strip.Y + pos, _strip.Width, widths[k])
                                     : new Rectangle(_strip.X + pos, _strip.Y, widths[k], _strip.Height);
                    _tabRects.Add(new KeyValuePair<int, Rectangle>(visible[k], r));
                    if (CanCloseTabs && visible[k] == _selected)
                        _closeBox = vertical ? new Rectangle(r.X + (r.Width - 12) / 2, r.Bottom - 14, 12, 12) : new Rectangle(r.Right - 14, r.Y + (r.Height - 12) / 2, 12, 12);
                    pos += widths[k] + TabsSpacing;
                }
            }
        }

        private int TabWidth(Graphics g, int i)
        {
            var p = _pages[i];
            if (TabSizeMode == TabSizeModeEnum.Fixed && ItemSize.Width > 0) return ItemSize.Width;
            using (var f = TabFont(i))
            {
                int w = TextRenderer.MeasureText(g, p.Text ?? "", f).Width + 12;
                if (TabImage(p) != null) w += 18;
                if (CanCloseTabs) w += 14;
                return w;
            }
        }

        private Font TabFont(int i) => new Font(Font, SelectedTabBold && i == _selected ? FontStyle.Bold : FontStyle.Regular);

        private Image TabImage(C1DockingTabPage p)
        {
            if (p.Image != null) return p.Image;
            if (ImageList != null && p.ImageIndex >= 0 && p.ImageIndex < ImageList.Images.Count) return ImageList.Images[p.ImageIndex];
            return null;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            if (_border == BorderStyle.FixedSingle) ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
            else if (_border == BorderStyle.Fixed3D) ControlPaint.DrawBorder3D(g, ClientRectangle, Border3DStyle.SunkenOuter);
            bool vertical = _alignment == TabAlignment.Left || _alignment == TabAlignment.Right;
            foreach (var kv in _tabRects)
            {
                var p = _pages[kv.Key];
                var r = kv.Value;
                bool sel = kv.Key == _selected;
                var back = sel ? (p.TabBackColorSelected.IsEmpty ? SystemColors.Window : p.TabBackColorSelected)
                               : (p.TabBackColor.IsEmpty ? SystemColors.Control : p.TabBackColor);
                if (HotTrack && kv.Key == _hot && !sel) back = ControlPaint.Light(back);
                using (var b = new SolidBrush(back)) g.FillRectangle(b, r);
                g.DrawRectangle(SystemPens.ControlDark, r.X, r.Y, r.Width - 1, r.Height - 1);
                var textRect = Rectangle.Inflate(r, -4, 0);
                var img = TabImage(p);
                if (img != null)
                {
                    g.DrawImage(img, new Rectangle(textRect.X, r.Y + (r.Height - 16) / 2, 16, 16));
                    textRect.X += 18; textRect.Width -= 18;
                }
                if (CanCloseTabs && sel) textRect.Width -= 14;
                var flags = TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.SingleLine
                            | (TabTextAlignment == StringAlignment.Near ? TextFormatFlags.Left : TabTextAlignment == StringAlignment.Far ? TextFormatFlags.Right : TextFormatFlags.HorizontalCenter);
                if (vertical && TextDirection == TabTextDirectionEnum.Horizontal) flags |= TextFormatFlags.WordBreak;
                using (var f = TabFont(kv.Key)) TextRenderer.DrawText(g, p.Text, f, textRect, ForeColor, flags);
            }
            if (!_closeBox.IsEmpty)
            {
                g.DrawLine(SystemPens.ControlText, _closeBox.Left + 3, _closeBox.Top + 3, _closeBox.Right - 3, _closeBox.Bottom - 3);
                g.DrawLine(SystemPens.ControlText, _closeBox.Right - 3, _closeBox.Top + 3, _closeBox.Left + 3, _closeBox.Bottom - 3);
            }
            if (!_caption.IsEmpty)
            {
                g.FillRectangle(SystemBrushes.ActiveCaption, _caption);
                var sel = SelectedTab;
                TextRenderer.DrawText(g, string.IsNullOrEmpty(sel.CaptionText) ? sel.Text : sel.CaptionText, Font,
                                      Rectangle.Inflate(_caption, -4, 0), SystemColors.ActiveCaptionText, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left) return;
            if (!_closeBox.IsEmpty && _closeBox.Contains(e.Location) && SelectedTab != null) { SelectedTab.TabVisible = false; return; }
            foreach (var kv in _tabRects)
                if (kv.Value.Contains(e.Location))
                {
                    if (_autoHiding && (Collapsed || kv.Key == _selected)) { _expanded = !_expanded; (Parent as C1CommandDock)?.FitAutoHiding(this); PerformLayout(); Invalidate(); }
                    SelectedIndex = kv.Key; return;
                }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (!HotTrack) return;
            int hot = -1;
            foreach (var kv in _tabRects) if (kv.Value.Contains(e.Location)) hot = kv.Key;
            if (hot != _hot) { _hot = hot; Invalidate(_strip); }
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            base.OnMouseLeave(e);
            if (_hot >= 0) { _hot = -1; Invalidate(_strip); }
        }

        protected override void OnFontChanged(EventArgs e) { base.OnFontChanged(e); PerformLayout(); Invalidate(); }

        #endregion

        #region Saving and restoring layouts

        /// <summary>Writes, as XML, the page order, the selected page and the size of every docking
        /// tab on the form.</summary>
        public static void SaveLayout(Form form, Stream stream)
        {
            var doc = new XmlDocument();
            var root = doc.CreateElement("DockingTabLayout");
            doc.AppendChild(root);
            foreach (var tab in FindTabs(form))
            {
                var el = doc.CreateElement("DockingTab");
                el.SetAttribute("Name", tab.Name);
                el.SetAttribute("SelectedIndex", tab.SelectedIndex.ToString());
                el.SetAttribute("Width", tab.Width.ToString());
                el.SetAttribute("Height", tab.Height.ToString());
                el.SetAttribute("AutoHiding", tab.AutoHiding.ToString());
                if (tab.Parent != null && !(tab.Parent is Form))
                {
                    el.SetAttribute("ParentWidth", tab.Parent.Width.ToString());
                    el.SetAttribute("ParentHeight", tab.Parent.Height.ToString());
                }
                foreach (var p in tab._pages)
                {
                    var pe = doc.CreateElement("Page");
                    pe.SetAttribute("Name", p.Name);
                    pe.SetAttribute("TabVisible", p.TabVisible.ToString());
                    el.AppendChild(pe);
                }
                root.AppendChild(el);
            }
            using (var w = XmlWriter.Create(new NonClosingStream(stream), new XmlWriterSettings { Indent = true })) doc.WriteTo(w);
        }

        /// <summary>Applies a layout written by SaveLayout to the docking tabs of the form.</summary>
        public static void RestoreLayout(Form form, Stream stream)
        {
            var doc = new XmlDocument();
            doc.Load(stream);
            var tabs = FindTabs(form).ToDictionary(t => t.Name ?? "", t => t);
            foreach (XmlElement el in doc.DocumentElement.GetElementsByTagName("DockingTab"))
            {
                if (!tabs.TryGetValue(el.GetAttribute("Name"), out var tab)) continue;
                int order = 0;
                foreach (XmlElement pe in el.GetElementsByTagName("Page"))
                {
                    var p = tab._pages.FirstOrDefault(x => x.Name == pe.GetAttribute("Name"));
                    if (p == null) continue;
                    tab.MovePage(p, order++);
                    if (bool.TryParse(pe.GetAttribute("TabVisible"), out bool tv)) p.TabVisible = tv;
                }
                if (int.TryParse(el.GetAttribute("SelectedIndex"), out int si)) tab.SelectedIndex = si;
                if (bool.TryParse(el.GetAttribute("AutoHiding"), out bool ah)) tab.AutoHiding = ah;
                if (tab.Parent != null && !(tab.Parent is Form))
                {
                    if (int.TryParse(el.GetAttribute("ParentWidth"), out int pw) && (tab.Parent.Dock == DockStyle.Left || tab.Parent.Dock == DockStyle.Right)) tab.Parent.Width = pw;
                    if (int.TryParse(el.GetAttribute("ParentHeight"), out int ph) && (tab.Parent.Dock == DockStyle.Top || tab.Parent.Dock == DockStyle.Bottom)) tab.Parent.Height = ph;
                }
            }
        }

        private static IEnumerable<C1DockingTab> FindTabs(Control c)
        {
            foreach (Control child in c.Controls)
            {
                if (child is C1DockingTab t) yield return t;
                foreach (var x in FindTabs(child)) yield return x;
            }
        }

        private sealed class NonClosingStream : Stream
        {
            private readonly Stream _s;
            public NonClosingStream(Stream s) { _s = s; }
            public override bool CanRead => _s.CanRead;
            public override bool CanSeek => _s.CanSeek;
            public override bool CanWrite => _s.CanWrite;
            public override long Length => _s.Length;
            public override long Position { get => _s.Position; set => _s.Position = value; }
            public override void Flush() => _s.Flush();
            public override int Read(byte[] buffer, int offset, int count) => _s.Read(buffer, offset, count);
            public override long Seek(long offset, SeekOrigin origin) => _s.Seek(offset, origin);
            public override void SetLength(long value) => _s.SetLength(value);
            public override void Write(byte[] buffer, int offset, int count) => _s.Write(buffer, offset, count);
            protected override void Dispose(bool disposing) { Flush(); }
        }

        #endregion
    }

    public class C1DockingTabPages : IEnumerable
    {
        private readonly C1DockingTab _owner;
        internal C1DockingTabPages(C1DockingTab owner) { _owner = owner; }
        public int Count => _owner.PageList.Count;
        public C1DockingTabPage this[int index] => _owner.PageList[index];
        public C1DockingTabPage this[string name] => _owner.PageList.FirstOrDefault(p => p.Name == name);
        public void Add(C1DockingTabPage page) { if (!Contains(page)) _owner.Controls.Add(page); }
        public void AddRange(C1DockingTabPage[] pages) { foreach (var p in pages) Add(p); }
        public void Insert(int index, C1DockingTabPage page)
        {
            if (!Contains(page)) _owner.Controls.Add(page);
            _owner.MovePage(page, index);
        }
        public void Remove(C1DockingTabPage page) { if (Contains(page)) _owner.Controls.Remove(page); }
        public void RemoveAt(int index) => Remove(this[index]);
        public void Clear() { foreach (var p in _owner.PageList.ToArray()) _owner.Controls.Remove(p); }
        public bool Contains(C1DockingTabPage page) => _owner.PageList.Contains(page);
        public int IndexOf(C1DockingTabPage page) => _owner.PageList.IndexOf(page);
        public IEnumerator GetEnumerator() => _owner.PageList.ToList().GetEnumerator();
    }

    /// <summary>A page of a C1DockingTab; Text is the tab's text.</summary>
    public class C1DockingTabPage : Panel
    {
        internal C1DockingTab Owner;
        private bool _tabVisible = true, _placing;
        private string _caption;
        private Image _image;
        private int _imageIndex = -1;
        private Color _tabBack = Color.Empty, _tabBackSelected = Color.Empty;

        private void Changed() { if (Owner != null) { Owner.PerformLayout(); Owner.Invalidate(); } }

        public override string Text { get => base.Text; set { base.Text = value; Changed(); } }
        public string CaptionText { get => _caption; set { _caption = value; Changed(); } }
        public bool CaptionVisible { get; set; } = true;
        public Image Image { get => _image; set { _image = value; Changed(); } }
        public int ImageIndex { get => _imageIndex; set { _imageIndex = value; Changed(); } }
        public Color TabBackColor { get => _tabBack; set { _tabBack = value; Changed(); } }
        public Color TabBackColorSelected { get => _tabBackSelected; set { _tabBackSelected = value; Changed(); } }
        /// <summary>False hides the page's tab (and the page).</summary>
        public bool TabVisible
        {
            get => _tabVisible;
            set { if (_tabVisible == value) return; _tabVisible = value; Owner?.PageTabVisibleChanged(this); }
        }
        public C1DockingTab DockingTab => Owner;

        /// <summary>Only the selected page of a docking tab shows.</summary>
        protected override void SetVisibleCore(bool value)
        {
            if (Owner != null && value && Owner.SelectedTab != this) value = false;
            base.SetVisibleCore(value);
        }

        internal void SetPageBounds(Rectangle r)
        {
            _placing = true;
            try { Bounds = r; } finally { _placing = false; }
        }

        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (Owner != null && !_placing && Owner.SelectedTab == this) return;
            base.SetBoundsCore(x, y, width, height, specified);
        }
    }

    /// <summary>A panel docked to a side of a form that holds docking tabs.</summary>
    public class C1CommandDock : Panel, ISupportInitialize
    {
        public bool AllowFloat { get; set; } = true;
        public bool AutoDockBottom { get; set; } = true;
        public bool AutoDockLeft { get; set; } = true;
        public bool AutoDockRight { get; set; } = true;
        public bool AutoDockTop { get; set; } = true;
        public CentralTabMinimumSize CentralTabMinimumSize { get; set; } = new CentralTabMinimumSize();
        public DockingStyle DockingStyle { get; set; } = DockingStyle.Default;
        public int Id { get; set; }
        public void BeginInit() { }
        public void EndInit() { }

        private int _fullExtent; // the dock's size while its auto-hiding tab is collapsed to its strip

        /// <summary>An auto-hiding tab collapsed to its strip shrinks the dock to it; shown again, the dock regains its size.</summary>
        internal void FitAutoHiding(C1DockingTab tab)
        {
            if (Dock != DockStyle.Top && Dock != DockStyle.Bottom) return;
            if (tab.Collapsed) { if (_fullExtent == 0) _fullExtent = Height; Height = tab.CollapsedExtent + Padding.Vertical; }
            else if (_fullExtent > 0) { Height = _fullExtent; _fullExtent = 0; }
            Parent?.PerformLayout();
        }

        // The inner edge of a dock on a side of the form is its splitter: dragging it resizes the dock.
        private const int SplitterWidth = 4;
        private int _dragFrom = -1, _dragExtent;
        private bool Vertical => Dock == DockStyle.Top || Dock == DockStyle.Bottom;

        protected override void OnDockChanged(EventArgs e)
        {
            base.OnDockChanged(e);
            int w = SplitterWidth;
            Padding = new Padding(Dock == DockStyle.Right ? w : 0, Dock == DockStyle.Bottom ? w : 0, Dock == DockStyle.Left ? w : 0, Dock == DockStyle.Top ? w : 0);
        }

        private bool OnSplitter(Point p) =>
            (Dock == DockStyle.Bottom && p.Y < SplitterWidth) || (Dock == DockStyle.Top && p.Y >= Height - SplitterWidth) ||
            (Dock == DockStyle.Right && p.X < SplitterWidth) || (Dock == DockStyle.Left && p.X >= Width - SplitterWidth);

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (e.Button != MouseButtons.Left || !OnSplitter(e.Location)) return;
            _dragFrom = Vertical ? MousePosition.Y : MousePosition.X;
            _dragExtent = Vertical ? Height : Width;
            Capture = true;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragFrom < 0) { Cursor = OnSplitter(e.Location) ? (Vertical ? Cursors.HSplit : Cursors.VSplit) : Cursors.Default; return; }
            int moved = (Vertical ? MousePosition.Y : MousePosition.X) - _dragFrom;
            if (Dock == DockStyle.Bottom || Dock == DockStyle.Right) moved = -moved;
            int room = Parent == null ? int.MaxValue : (Vertical ? Parent.ClientSize.Height : Parent.ClientSize.Width) - 40;
            int extent = Math.Max(SplitterWidth + 20, Math.Min(room, _dragExtent + moved));
            if (Vertical) Height = extent; else Width = extent;
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            _dragFrom = -1;
            Capture = false;
        }

        /// <summary>A single docking tab fills the dock.</summary>
        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            var tabs = Controls.OfType<C1DockingTab>().ToList();
            if (tabs.Count == 1 && tabs[0].Dock == DockStyle.None) tabs[0].Bounds = DisplayRectangle;
        }
    }
}
