// Stand-in for ComponentOne C1SplitContainer (outside library, not served by any registry): a
// container that lays out its splitter panels one after another (each docked to a side, sized by
// SizeRatio or its Width/Height, the last one taking the rest), with captioned, collapsible panel
// headers and draggable splitters. Written from the program's calls and designer code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Framework
{
    public enum AutoSizeElement { None, Width, Height, Both }

    /// <summary>Base of the container; the designers set AutoSizeElement through it.</summary>
    public class XView : Control
    {
        public AutoSizeElement AutoSizeElement { get; set; } = AutoSizeElement.None;
    }
}

namespace C1.Win.C1SplitContainer
{
    public enum PanelDockStyle { Top, Bottom, Left, Right, Fill }

    public class C1SplitContainer : C1.Framework.XView, ISupportInitialize
    {
        private readonly C1SplitterPanelCollection _panels;
        private int _splitterWidth = 4, _headerHeight = 21, _initCount;
        private readonly List<Rectangle> _splitters = new List<Rectangle>();
        private readonly Dictionary<C1SplitterPanel, Rectangle> _headers = new Dictionary<C1SplitterPanel, Rectangle>();
        private int _dragSplitter = -1, _dragStart;
        internal bool Arranging;

        public C1SplitContainer()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
            _panels = new C1SplitterPanelCollection(this);
            BackColor = SystemColors.Control;
        }

        public C1SplitterPanelCollection Panels => _panels;
        public int SplitterWidth { get => _splitterWidth; set { _splitterWidth = Math.Max(0, value); PerformLayout(); } }
        /// <summary>Height of panel headers; -1 keeps the default.</summary>
        public int HeaderHeight { get => _headerHeight; set { _headerHeight = value < 0 ? 21 : value; PerformLayout(); } }
        /// <summary>
        /// CollapsingCueColor and UseParentVisualStyle are only stored and never read in this stub,
        /// so setting them changes nothing on screen, unlike in C1SplitContainer.
        /// </summary>
        public Color CollapsingCueColor { get; set; } = Color.FromArgb(133, 133, 150);
        public Color HeaderButtonBackColor { get; set; } = Color.Transparent;
        public bool UseParentVisualStyle { get; set; } = true;

        public void BeginInit() { _initCount++; }
        public void EndInit() { if (_initCount > 0) _initCount--; if (_initCount == 0) PerformLayout(); }

        internal bool HasHeader(C1SplitterPanel p) => !string.IsNullOrEmpty(p.Text) || p.Collapsible;

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            if (_initCount > 0) return;
            Arrange();
        }

        private void Arrange()
        {
            _splitters.Clear();
            _headers.Clear();
            var area = DisplayRectangle;
            var visible = new List<C1SplitterPanel>();
            foreach (C1SplitterPanel p in _panels) if (p.Visible || !IsHandleCreated) visible.Add(p);
            Arranging = true;
            try
            {
                for (int i = 0; i < visible.Count; i++)
                {
                    var p = visible[i];
                    bool last = i == visible.Count - 1;
                    Rectangle slot;
                    if (last) slot = area;
                    else
                    {
                        bool horiz = Horizontal(p);
                        int total = (horiz ? area.Width : area.Height) - _splitterWidth;
                        int head = HasHeader(p) ? _headerHeight : 0;
                        int size;
                        if (p.Collapsed) size = horiz ? head : head;
                        else if (p.SizeRatio > 0 && p.KeepRelativeSize && !p.SizeRequested) size = (int)Math.Round(total * p.SizeRatio / 100.0);
                        else size = horiz ? p.RequestedWidth : p.RequestedHeight;
                        if (p.SizeRequested && p.SizeRatio > 0 && total > 0 && IsHandleCreated) { p.SizeRatioCore = 100.0 * size / total; p.SizeRequested = false; }
                        // A designed size with no ratio is kept relative to the container as designed.
                        if (p.SizeRequested && p.SizeRatio <= 0 && p.KeepRelativeSize && total > 0 && !IsHandleCreated) { p.SizeRatioCore = 100.0 * size / total; p.SizeRequested = false; }
                        int min = horiz ? p.MinWidth : p.MinHeight;
                        if (!p.Collapsed) size = Math.Max(size, min);
                        size = Math.Max(0, Math.Min(size, total));
                        Rectangle split;
                        switch (p.Dock)
                        {
                            case PanelDockStyle.Left:
                                slot = new Rectangle(area.X, area.Y, size, area.Height);
                                split = new Rectangle(area.X + size, area.Y, _splitterWidth, area.Height);
                                area = Rectangle.FromLTRB(split.Right, area.Y, area.Right, area.Bottom); break;
                            case PanelDockStyle.Right:
                            case PanelDockStyle.Fill:
                                slot = new Rectangle(area.Right - size, area.Y, size, area.Height);
                                split = new Rectangle(slot.X - _splitterWidth, area.Y, _splitterWidth, area.Height);
                                area = Rectangle.FromLTRB(area.X, area.Y, split.X, area.Bottom); break;
                            case PanelDockStyle.Bottom:
                                slot = new Rectangle(area.X, area.Bottom - size, area.Width, size);
                                split = new Rectangle(area.X, slot.Y - _splitterWidth, area.Width, _splitterWidth);
                                area = Rectangle.FromLTRB(area.X, area.Y, area.Right, split.Y); break;
                            default:
                                slot = new Rectangle(area.X, area.Y, area.Width, size);
                                split = new Rectangle(area.X, area.Y + size, area.Width, _splitterWidth);
                                area = Rectangle.FromLTRB(area.X, split.Bottom, area.Right, area.Bottom); break;
                        }
                        _splitters.Add(split);
                        p.SplitterIndex = _splitters.Count - 1;
                    }
                    int h = HasHeader(p) ? Math.Min(_headerHeight, slot.Height) : 0;
                    if (h > 0) _headers[p] = new Rectangle(slot.X, slot.Y, slot.Width, h);
                    var content = Rectangle.FromLTRB(slot.X, slot.Y + h, slot.Right, Math.Max(slot.Y + h, slot.Bottom));
                    p.Bounds = content;
                    p.ContentHidden = p.Collapsed;
                    if (last) { area = Rectangle.Empty; }
                }
            }
            finally { Arranging = false; }
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            foreach (var kv in _headers)
            {
                var p = kv.Key; var r = kv.Value;
                using (var b = new SolidBrush(p.HeaderBackColor.IsEmpty ? SystemColors.ControlLight : p.HeaderBackColor)) g.FillRectangle(b, r);
                g.DrawLine(SystemPens.ControlDark, r.Left, r.Bottom - 1, r.Right, r.Bottom - 1);
                var textRect = Rectangle.FromLTRB(r.X + 4, r.Y, r.Right - (p.Collapsible ? r.Height : 0), r.Bottom);
                TextRenderer.DrawText(g, p.Text, Font, textRect, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis | TextFormatFlags.Left);
                if (p.Collapsible)
                {
                    var br = CollapseButton(r);
                    using (var b = new SolidBrush(HeaderButtonBackColor)) g.FillRectangle(b, br);
                    TextRenderer.DrawText(g, p.Collapsed ? "+" : "\u2212", Font, br, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
                }
            }
            foreach (var s in _splitters) using (var b = new SolidBrush(BackColor)) g.FillRectangle(b, s);
        }

        private static Rectangle CollapseButton(Rectangle header) => new Rectangle(header.Right - header.Height, header.Y, header.Height, header.Height);

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            foreach (var kv in _headers)
                if (kv.Key.Collapsible && CollapseButton(kv.Value).Contains(e.Location)) { kv.Key.Collapsed = !kv.Key.Collapsed; return; }
            for (int i = 0; i < _splitters.Count; i++)
            {
                var p = PanelOfSplitter(i);
                if (_splitters[i].Contains(e.Location) && p != null && p.Resizable && !p.Collapsed)
                { _dragSplitter = i; _dragStart = Horizontal(p) ? e.X : e.Y; Capture = true; return; }
            }
        }

        private C1SplitterPanel PanelOfSplitter(int i)
        {
            foreach (C1SplitterPanel p in _panels) if (p.SplitterIndex == i && p.Visible) return p;
            return null;
        }
        // A Fill panel ahead of the last one (which fills the rest) stands at its right, as the designers place it.
        private static bool Horizontal(C1SplitterPanel p) => p.Dock == PanelDockStyle.Left || p.Dock == PanelDockStyle.Right || p.Dock == PanelDockStyle.Fill;

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_dragSplitter >= 0)
            {
                var p = PanelOfSplitter(_dragSplitter);
                if (p != null && (p.ResizeWhileDragging || e.Button == MouseButtons.None)) ApplyDrag(p, e);
                return;
            }
            Cursor = Cursors.Default;
            for (int i = 0; i < _splitters.Count; i++)
                if (_splitters[i].Contains(e.Location)) { var p = PanelOfSplitter(i); if (p != null) Cursor = Horizontal(p) ? Cursors.VSplit : Cursors.HSplit; }
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_dragSplitter < 0) return;
            var p = PanelOfSplitter(_dragSplitter);
            if (p != null) ApplyDrag(p, e);
            _dragSplitter = -1;
            Capture = false;
        }

        private void ApplyDrag(C1SplitterPanel p, MouseEventArgs e)
        {
            int pos = Horizontal(p) ? e.X : e.Y;
            int delta = pos - _dragStart;
            if (p.Dock == PanelDockStyle.Right || p.Dock == PanelDockStyle.Fill || p.Dock == PanelDockStyle.Bottom) delta = -delta;
            if (delta == 0) return;
            _dragStart = pos;
            int cur = (Horizontal(p) ? p.Width : p.Height) + delta;
            int total = (Horizontal(p) ? DisplayRectangle.Width : DisplayRectangle.Height) - _splitterWidth;
            if (Horizontal(p)) p.RequestedWidth = Math.Max(p.MinWidth, cur); else p.RequestedHeight = Math.Max(p.MinHeight, cur);
            if (p.SizeRatio > 0 && total > 0) p.SizeRatioCore = 100.0 * (Horizontal(p) ? p.RequestedWidth : p.RequestedHeight) / total;
            PerformLayout();
        }

        /// <summary>Hands the container's binding context on to its panels: Mono passes it down only to
        /// children that have none cached yet, so a panel could keep its bound controls unbound.</summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            foreach (C1SplitterPanel p in _panels) p.BindingContext = BindingContext;
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (e.Control is C1SplitterPanel p) _panels.Forget(p);
        }
    }

    public class C1SplitterPanelCollection : IEnumerable
    {
        private readonly List<C1SplitterPanel> _list = new List<C1SplitterPanel>();
        private readonly C1SplitContainer _owner;
        internal C1SplitterPanelCollection(C1SplitContainer owner) { _owner = owner; }
        public int Count => _list.Count;
        public C1SplitterPanel this[int index] => _list[index];
        public void Add(C1SplitterPanel panel)
        {
            if (_list.Contains(panel)) return;
            _list.Add(panel);
            panel.Owner = _owner;
            _owner.Controls.Add(panel);
            _owner.PerformLayout();
        }
        public void Insert(int index, C1SplitterPanel panel)
        {
            _list.Insert(index, panel);
            panel.Owner = _owner;
            _owner.Controls.Add(panel);
            _owner.PerformLayout();
        }
        public void Remove(C1SplitterPanel panel)
        {
            if (!_list.Remove(panel)) return;
            _owner.Controls.Remove(panel);
            panel.Owner = null;
            _owner.PerformLayout();
        }
        public void RemoveAt(int index) => Remove(_list[index]);
        public bool Contains(C1SplitterPanel panel) => _list.Contains(panel);
        public int IndexOf(C1SplitterPanel panel) => _list.IndexOf(panel);
        public void Clear() { foreach (var p in _list.ToArray()) Remove(p); }
        internal void Forget(C1SplitterPanel p) { if (_list.Remove(p)) p.Owner = null; }
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>One panel of a C1SplitContainer; its caption (Text) shows in a header above it.</summary>
    public class C1SplitterPanel : Panel
    {
        internal C1SplitContainer Owner;
        internal int SplitterIndex = -1;
        internal int RequestedWidth = 100, RequestedHeight = 100;
        internal bool SizeRequested;
        private PanelDockStyle _dock = PanelDockStyle.Top;
        private double _sizeRatio;
        private bool _collapsed, _collapsible, _keepRelative = true, _contentHidden;
        private int _minWidth, _minHeight;

        private void Relayout() { if (Owner != null) Owner.PerformLayout(); }

        public new PanelDockStyle Dock { get => _dock; set { _dock = value; Relayout(); } }
        /// <summary>Share (in percent) of the space left for this panel and those after it.</summary>
        public double SizeRatio { get => _sizeRatio; set { _sizeRatio = value; SizeRequested = false; Relayout(); } }
        internal double SizeRatioCore { set => _sizeRatio = value; }
        public bool KeepRelativeSize { get => _keepRelative; set { _keepRelative = value; Relayout(); } }
        public bool Collapsible { get => _collapsible; set { _collapsible = value; Relayout(); } }
        public bool Collapsed { get => _collapsed; set { if (_collapsed != value) { _collapsed = value; Relayout(); } } }
        public bool Resizable { get; set; } = true;
        public bool ResizeWhileDragging { get; set; }
        public int MinWidth { get => _minWidth; set { _minWidth = value; Relayout(); } }
        public int MinHeight { get => _minHeight; set { _minHeight = value; Relayout(); } }
        public Color HeaderBackColor { get; set; } = Color.Empty;

        public override string Text { get => base.Text; set { base.Text = value; Relayout(); Owner?.Invalidate(); } }

        internal bool ContentHidden
        {
            get => _contentHidden;
            set
            {
                if (_contentHidden == value) return;
                _contentHidden = value;
                foreach (Control c in Controls) c.Visible = !value;
            }
        }

        private int HeaderSize => Owner != null && Owner.HasHeader(this) ? Owner.HeaderHeight : 0;

        /// <summary>Width of the panel; for a panel docked left or right, the width it asks for (the designer sets
        /// both sizes of every panel, so only the one along its dock side is a request).</summary>
        public new int Width
        {
            get => base.Width;
            set { RequestedWidth = value; SizeRequested |= _dock == PanelDockStyle.Left || _dock == PanelDockStyle.Right || _dock == PanelDockStyle.Fill; if (Owner == null) base.Width = value; Relayout(); }
        }
        /// <summary>Height of the panel with its header; for a panel docked top or bottom, the height it asks for.</summary>
        public new int Height
        {
            get => base.Height + HeaderSize;
            set { RequestedHeight = value; SizeRequested |= _dock == PanelDockStyle.Top || _dock == PanelDockStyle.Bottom; if (Owner == null) base.Height = value; Relayout(); }
        }
    }
}
