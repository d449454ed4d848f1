// Stand-in for ComponentOne C1Command (outside library, not served by any registry): the
// navigation bar (panels chosen by a stack of buttons), the command holder, the tool bar that
// lines up the controls of its command links, and the commands. Written from the program's calls
// and designer code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1Command
{
    public class C1Command : Component
    {
        public string Name { get; set; }
        public string Text { get; set; }
        public string ShortcutText { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public Image Image { get; set; }
        public bool Virgin { get; set; } = true;
        public event EventHandler Click;
        public void PerformClick() => Click?.Invoke(this, EventArgs.Empty);
    }

    /// <summary>A command that shows a control in a tool bar.</summary>
    public class C1CommandControl : C1Command
    {
        public Control Control { get; set; }
    }

    public class C1CommandLink : Component
    {
        public C1Command Command { get; set; }
        public int SortOrder { get; set; }
        public string Text { get; set; }
    }

    public class C1CommandLinks : List<C1CommandLink>
    {
        private readonly C1ToolBar _owner;
        internal C1CommandLinks(C1ToolBar owner) { _owner = owner; }
        public new void Add(C1CommandLink link) { base.Add(link); _owner.PerformLayout(); }
        public new void AddRange(IEnumerable<C1CommandLink> links) { base.AddRange(links); _owner.PerformLayout(); }
    }

    public class C1Commands : List<C1Command> { }

    /// <summary>Holds the commands of a form.</summary>
    public class C1CommandHolder : Component, ISupportInitialize
    {
        public C1Commands Commands { get; } = new C1Commands();
        public object Owner { get; set; }
        public void BeginInit() { }
        public void EndInit() { }
    }

    /// <summary>A tool bar that lines up the controls of its command links, left to right.</summary>
    public class C1ToolBar : Control
    {
        public C1ToolBar() { CommandLinks = new C1CommandLinks(this); }
        public C1CommandHolder CommandHolder { get; set; }
        public C1CommandLinks CommandLinks { get; }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            // Only links whose command is a C1CommandControl get a place here. Links to plain
            // commands take no space and draw nothing, whereas the real C1ToolBar shows them as
            // buttons.
            var ordered = CommandLinks.OrderBy(l => l.SortOrder).Select(l => (l.Command as C1CommandControl)?.Control).Where(c => c != null).ToList();
            foreach (Control c in Controls) if (!ordered.Contains(c)) ordered.Add(c);
            int x = 3;
            foreach (var c in ordered)
            {
                if (!c.Visible) continue;
                c.Location = new Point(x, Math.Max(0, (ClientSize.Height - c.Height) / 2));
                x += c.Width + 4;
            }
        }
    }

    public class NavBarHeaderStyle
    {
        public Color Background { get; set; } = SystemColors.ControlLight;
        public Font Font { get; set; }
        public int Height { get; set; } = 24;
        public Color ImageTransparentColor { get; set; } = Color.Empty;
    }
    public class NavBarPartStyle { public NavBarHeaderStyle Header { get; } = new NavBarHeaderStyle(); }
    public class NavBarSeparatorStyle
    {
        public Color LightColor { get; set; } = SystemColors.ControlLightLight;
        public Color NormalColor { get; set; } = SystemColors.ControlDark;
    }
    public class NavBarStyle
    {
        public NavBarPartStyle Panel { get; } = new NavBarPartStyle();
        public NavBarPartStyle Section { get; } = new NavBarPartStyle();
        public NavBarSeparatorStyle Separator { get; } = new NavBarSeparatorStyle();
    }

    /// <summary>The button of a navigation bar panel.</summary>
    public class C1NavBarButton
    {
        internal C1NavBar Bar;
        private string _text;
        internal C1NavBarButton(C1NavBarPanel panel) { Panel = panel; }
        public C1NavBarPanel Panel { get; }
        public string Text { get => _text; set { _text = value; Bar?.PerformLayout(); Bar?.Invalidate(); } }
        public string PanelHeader { get; set; }
        public Image Image { get; set; }
        public Image SmallImage { get; set; }
        public Color ImageTransparentColor { get; set; }
        public bool Visible { get; set; } = true;
        public bool Enabled { get; set; } = true;
        public object Tag { get; set; }
    }

    public class C1NavBarPanel : Panel
    {
        public C1NavBarPanel() { Button = new C1NavBarButton(this); }
        public C1NavBarButton Button { get; }
        public int ID { get; set; }
        internal C1NavBar Bar => Button.Bar;

        /// <summary>Only the selected panel of a navigation bar shows.</summary>
        protected override void SetVisibleCore(bool value)
        {
            if (Bar != null && value && Bar.SelectedPanel != this) value = false;
            base.SetVisibleCore(value);
        }
    }

    /// <summary>A navigation bar: a header, the selected panel and a stack of buttons that choose
    /// the panel.</summary>
    public class C1NavBar : Control, ISupportInitialize
    {
        private readonly List<C1NavBarPanel> _panels = new List<C1NavBarPanel>();
        private C1NavBarPanel _selected;
        private readonly List<KeyValuePair<C1NavBarButton, Rectangle>> _buttonRects = new List<KeyValuePair<C1NavBarButton, Rectangle>>();
        private Rectangle _header;
        private bool _collapsed;

        public C1NavBar()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.UserPaint, true);
        }

        public NavBarStyle Style { get; } = new NavBarStyle();
        public bool Collapsed { get => _collapsed; set { _collapsed = value; PerformLayout(); Invalidate(); } }
        public bool ShowVerticalTextOnCollapse { get; set; }
        public int StackButtonCount { get; set; } = -1;
        public Size ImageScalingSize { get; set; } = new Size(16, 16);
        public VisualStyle VisualStyle { get; set; } = VisualStyle.Custom;
        public VisualStyle VisualStyleBase { get; set; } = VisualStyle.System;
        /// <summary>Whether the bar offers its options menu (the stand-in draws none).</summary>
        public bool ShowOptionsMenu { get; set; } = true;
        /// <summary>The panels; adding or removing one adds or removes the panel control.</summary>
        public IList<C1NavBarPanel> Panels => new PanelList(this);
        public IList<C1NavBarButton> Buttons => _panels.Select(p => p.Button).ToList().AsReadOnly();

        public C1NavBarPanel SelectedPanel
        {
            get => _selected;
            set
            {
                if (value == _selected || (value != null && !_panels.Contains(value))) return;
                _selected = value;
                foreach (var p in _panels) p.Visible = p == _selected;
                PerformLayout();
                Invalidate();
                OnSelectedPanelChanged(EventArgs.Empty);
            }
        }
        public C1NavBarButton SelectedButton
        {
            get => _selected?.Button;
            set => SelectedPanel = value?.Panel;
        }
        public int SelectedIndex
        {
            get => _selected == null ? -1 : _panels.IndexOf(_selected);
            set => SelectedPanel = value >= 0 && value < _panels.Count ? _panels[value] : null;
        }

        /// <summary>The bar's panels as a list whose changes go through the bar's controls.</summary>
        private sealed class PanelList : IList<C1NavBarPanel>
        {
            private readonly C1NavBar _bar;
            public PanelList(C1NavBar bar) { _bar = bar; }
            public C1NavBarPanel this[int index] { get => _bar._panels[index]; set => throw new NotSupportedException(); }
            public int Count => _bar._panels.Count;
            public bool IsReadOnly => false;
            public void Add(C1NavBarPanel item) => _bar.Controls.Add(item);
            public void Clear() { foreach (var p in _bar._panels.ToList()) _bar.Controls.Remove(p); }
            public bool Contains(C1NavBarPanel item) => _bar._panels.Contains(item);
            public void CopyTo(C1NavBarPanel[] array, int arrayIndex) => _bar._panels.CopyTo(array, arrayIndex);
            public IEnumerator<C1NavBarPanel> GetEnumerator() => _bar._panels.ToList().GetEnumerator();
            IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
            public int IndexOf(C1NavBarPanel item) => _bar._panels.IndexOf(item);
            public void Insert(int index, C1NavBarPanel item) => throw new NotSupportedException();
            public bool Remove(C1NavBarPanel item)
            {
                if (!_bar._panels.Contains(item)) return false;
                _bar.Controls.Remove(item);
                return true;
            }
            public void RemoveAt(int index) => Remove(_bar._panels[index]);
        }

        public event EventHandler SelectedPanelChanged;
        protected virtual void OnSelectedPanelChanged(EventArgs e) => SelectedPanelChanged?.Invoke(this, e);

        public void BeginInit() { }
        public void EndInit() { PerformLayout(); }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            if (e.Control is C1NavBarPanel p && !_panels.Contains(p))
            {
                _panels.Add(p);
                p.Button.Bar = this;
                p.Visible = false;
                if (_selected == null) SelectedPanel = p; else PerformLayout();
            }
        }

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            if (e.Control is C1NavBarPanel p && _panels.Remove(p))
            {
                if (_selected == p) SelectedPanel = _panels.FirstOrDefault();
                PerformLayout();
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            var area = ClientRectangle;
            int hh = Math.Max(1, Style.Panel.Header.Height);
            _header = new Rectangle(area.X, area.Y, area.Width, hh);
            _buttonRects.Clear();
            var visible = _panels.Where(p => p.Button.Visible).ToList();
            int bh = Math.Max(Font.Height + 12, 28);
            int y = area.Bottom;
            for (int i = visible.Count - 1; i >= 0; i--)
            {
                y -= bh;
                _buttonRects.Insert(0, new KeyValuePair<C1NavBarButton, Rectangle>(visible[i].Button, new Rectangle(area.X, y, area.Width, bh)));
            }
            if (_selected != null)
                _selected.Bounds = Rectangle.FromLTRB(area.X, _header.Bottom, area.Right, Math.Max(_header.Bottom, y));
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            var g = e.Graphics;
            using (var b = new SolidBrush(Style.Panel.Header.Background)) g.FillRectangle(b, _header);
            if (_selected != null && _header.Height > 4)
                TextRenderer.DrawText(g, _selected.Button.PanelHeader ?? _selected.Button.Text, Style.Panel.Header.Font ?? Font, Rectangle.Inflate(_header, -4, 0), ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            foreach (var kv in _buttonRects)
            {
                var r = kv.Value;
                bool sel = _selected != null && kv.Key == _selected.Button;
                g.FillRectangle(sel ? SystemBrushes.ControlLight : SystemBrushes.Control, r);
                using (var pen = new Pen(Style.Separator.NormalColor)) g.DrawLine(pen, r.Left, r.Top, r.Right, r.Top);
                var tr = Rectangle.Inflate(r, -6, 0);
                var img = kv.Key.Image ?? kv.Key.SmallImage;
                if (img != null)
                {
                    g.DrawImage(img, new Rectangle(tr.X, r.Y + (r.Height - ImageScalingSize.Height) / 2, ImageScalingSize.Width, ImageScalingSize.Height));
                    tr.X += ImageScalingSize.Width + 4; tr.Width -= ImageScalingSize.Width + 4;
                }
                using (var f = new Font(Font, sel ? FontStyle.Bold : FontStyle.Regular))
                    TextRenderer.DrawText(g, kv.Key.Text, f, tr, ForeColor, TextFormatFlags.VerticalCenter | TextFormatFlags.EndEllipsis);
            }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            foreach (var kv in _buttonRects)
                if (kv.Value.Contains(e.Location) && kv.Key.Enabled) { SelectedButton = kv.Key; return; }
        }
    }
}
