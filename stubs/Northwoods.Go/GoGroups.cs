// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// groups of objects, nodes, iconic nodes, ports and the links between ports. Written from the
// calls of the GUI in part 040 only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Resources;

namespace Northwoods.Go
{
    /// <summary>An object that can sit in a view's selection handle layer as a handle.</summary>
    public interface IGoHandle
    {
        GoObject GoObject { get; }
        int HandleID { get; }
    }

    /// <summary>A node: something that owns ports and, through them, links.</summary>
    public interface IGoNode
    {
        GoObject GoObject { get; }
        GoNodeLinkEnumerator Links { get; }
        GoNodePortEnumerator Ports { get; }
        object UserObject { get; set; }
    }

    /// <summary>A place on a node where links attach.</summary>
    public interface IGoPort
    {
        GoObject GoObject { get; }
        IGoNode Node { get; }
        IEnumerable<IGoLink> Links { get; }
        int LinksCount { get; }
        int UserFlags { get; set; }
        bool CanLinkFrom();
        bool CanLinkTo();
        bool IsValidLink(IGoPort toPort);
    }

    /// <summary>A connection from one port to another.</summary>
    public interface IGoLink
    {
        GoObject GoObject { get; }
        IGoPort FromPort { get; set; }
        IGoPort ToPort { get; set; }
        IGoNode FromNode { get; }
        IGoNode ToNode { get; }
        object UserObject { get; set; }
    }

    /// <summary>An object made of child objects; moving or sizing it moves or sizes them.</summary>
    public class GoGroup : GoObject
    {
        private readonly List<GoObject> _children = new List<GoObject>();
        private int _layingOut;

        public int Count => _children.Count;

        internal IList<GoObject> Children => _children;

        public virtual void Add(GoObject obj)
        {
            if (obj == null || obj._parent == this) return;
            obj.Remove();
            obj._parent = this;
            _children.Add(obj);
            if (_layingOut == 0)
            {
                _layingOut++;
                try
                {
                    LayoutChildren(obj);
                }
                finally
                {
                    _layingOut--;
                }
            }
            RecomputeBounds();
            InvalidateViews();
        }

        public virtual bool Remove(GoObject obj)
        {
            if (obj == null || obj._parent != this) return false;
            obj.InvalidateViews();
            _children.Remove(obj);
            obj._parent = null;
            RecomputeBounds();
            InvalidateViews();
            return true;
        }

        /// <summary>Places the children after one of them changed (Nothing: after the group was resized).</summary>
        internal virtual void LayoutChildren(GoObject childchanged)
        {
        }

        internal void OnChildBoundsChanged(GoObject child, RectangleF old)
        {
            if (_layingOut > 0) return;
            _layingOut++;
            try
            {
                LayoutChildren(child);
            }
            finally
            {
                _layingOut--;
            }
            RecomputeBounds();
        }

        private void RecomputeBounds()
        {
            if (_layingOut > 0 || _children.Count == 0) return;
            RectangleF u = _children[0].Bounds;
            for (int i = 1; i < _children.Count; i++)
                u = RectangleF.Union(u, _children[i].Bounds);
            SetBoundsNotify(u);
        }

        public override RectangleF Bounds
        {
            get { return base.Bounds; }
            set
            {
                RectangleF old = base.Bounds;
                if (old == value) return;
                if (_children.Count == 0)
                {
                    base.Bounds = value;
                    return;
                }
                bool resize = Math.Abs(old.Width - value.Width) > 0.001f || Math.Abs(old.Height - value.Height) > 0.001f;
                float sx = old.Width > 0 ? value.Width / old.Width : 1;
                float sy = old.Height > 0 ? value.Height / old.Height : 1;
                _layingOut++;
                try
                {
                    foreach (GoObject child in _children.ToArray())
                    {
                        RectangleF cb = child.Bounds;
                        if (!resize)
                            child.Bounds = new RectangleF(cb.X + value.X - old.X, cb.Y + value.Y - old.Y, cb.Width, cb.Height);
                        else if (child.AutoRescales)
                            child.Bounds = new RectangleF(value.X + (cb.X - old.X) * sx, value.Y + (cb.Y - old.Y) * sy, cb.Width * sx, cb.Height * sy);
                        else
                            child.Position = new PointF(value.X + (cb.X - old.X) * sx, value.Y + (cb.Y - old.Y) * sy);
                    }
                    if (resize) LayoutChildren(null);
                }
                finally
                {
                    _layingOut--;
                }
                RecomputeBounds();
            }
        }

        public override bool ContainsPoint(PointF p)
        {
            foreach (GoObject child in _children)
                if (child.Visible && child.ContainsPoint(p)) return true;
            return false;
        }

        public override GoObject Pick(PointF p, bool selectableOnly)
        {
            if (!Visible || !Bounds.Contains(p) && !ContainsPoint(p)) return null;
            bool hit = false;
            for (int i = _children.Count - 1; i >= 0; i--)
            {
                GoObject child = _children[i];
                if (!child.Visible) continue;
                GoObject r = child.Pick(p, selectableOnly);
                if (r != null) return r;
                if (selectableOnly && !hit && child.Pick(p, false) != null) hit = true;
            }
            if (hit && CanSelect()) return this;
            return null;
        }

        public override void Paint(Graphics g, GoView view)
        {
            foreach (GoObject child in _children.ToArray())
                if (child.Visible) child.Paint(g, view);
        }
    }

    /// <summary>A group that owns ports and so can be linked.</summary>
    public class GoNode : GoGroup, IGoNode
    {
        private string _text;

        public GoObject GoObject => this;

        /// <summary>Any object the program wants to keep with the node.</summary>
        public object UserObject { get; set; }

        /// <summary>The node's text (an iconic node's label).</summary>
        public virtual string Text
        {
            get { return _text; }
            set { _text = value; }
        }

        public GoNodePortEnumerator Ports => new GoNodePortEnumerator(this);

        public GoNodeLinkEnumerator Links => new GoNodeLinkEnumerator(Ports.SelectMany(p => p.Links).Distinct().ToList());

        /// <summary>Links that end at this node.</summary>
        internal IEnumerable<IGoLink> DestinationLinks => Ports.SelectMany(p => p.Links).Where(l => l.ToNode == this).Distinct();

        /// <summary>Links that start at this node.</summary>
        internal IEnumerable<IGoLink> SourceLinks => Ports.SelectMany(p => p.Links).Where(l => l.FromNode == this).Distinct();
    }

    /// <summary>The ports of a node, its nested ones included.</summary>
    public sealed class GoNodePortEnumerator : IEnumerable<IGoPort>
    {
        private readonly List<IGoPort> _ports = new List<IGoPort>();

        internal GoNodePortEnumerator(GoGroup node)
        {
            Collect(node);
        }

        private void Collect(GoGroup g)
        {
            foreach (GoObject child in g.Children)
            {
                IGoPort p = child as IGoPort;
                if (p != null) _ports.Add(p);
                GoGroup sub = child as GoGroup;
                if (sub != null && !(sub is IGoNode)) Collect(sub);
            }
        }

        public int Count => _ports.Count;

        public IEnumerator<IGoPort> GetEnumerator()
        {
            return _ports.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>The links of a node, each once.</summary>
    public sealed class GoNodeLinkEnumerator : IEnumerable<IGoLink>
    {
        private readonly List<IGoLink> _links;

        internal GoNodeLinkEnumerator(List<IGoLink> links)
        {
            _links = links;
        }

        public int Count => _links.Count;

        public IEnumerator<IGoLink> GetEnumerator()
        {
            return _links.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>A node shown as an icon with a text label below it and one port over the icon.</summary>
    public class GoIconicNode : GoNode
    {
        private GoObject _icon;
        private GoText _label;
        private GoPort _port;
        private bool _draggableLabel;

        /// <summary>True while Initialize builds the node's parts.</summary>
        protected bool Initializing { get; private set; }

        public GoObject Icon
        {
            get { return _icon; }
            set
            {
                if (_icon == value) return;
                RectangleF? at = _icon?.Bounds;
                if (_icon != null) Remove(_icon);
                _icon = value;
                if (value != null)
                {
                    if (at.HasValue) value.Bounds = at.Value;
                    value.Selectable = false;
                    Add(value);
                }
            }
        }

        public GoText Label
        {
            get { return _label; }
            set
            {
                if (_label == value) return;
                if (_label != null) Remove(_label);
                _label = value;
                if (value != null)
                {
                    value.Selectable = _draggableLabel;
                    if (_icon != null) value.SetSpotLocation(MiddleTop, _icon, MiddleBottom);
                    Add(value);
                }
            }
        }

        public GoPort Port
        {
            get { return _port; }
            set
            {
                if (_port == value) return;
                if (_port != null) Remove(_port);
                _port = value;
                if (value != null)
                {
                    if (_icon != null) value.Bounds = _icon.Bounds;
                    Add(value);
                }
            }
        }

        /// <summary>The icon.</summary>
        public override GoObject SelectionObject => _icon ?? this;

        /// <summary>When True the label can be selected and moved on its own; otherwise it follows the icon.</summary>
        public bool DraggableLabel
        {
            get { return _draggableLabel; }
            set
            {
                _draggableLabel = value;
                if (_label != null) _label.Selectable = value;
            }
        }

        public override string Text
        {
            get { return _label == null ? null : _label.Text; }
            set
            {
                if (_label != null) _label.Text = value;
            }
        }

        /// <summary>The centre of the icon.</summary>
        public override PointF Location
        {
            get { return _icon == null ? Position : _icon.Center; }
            set
            {
                if (_icon == null)
                {
                    Position = value;
                    return;
                }
                PointF c = _icon.Center;
                RectangleF b = Bounds;
                Bounds = new RectangleF(b.X + value.X - c.X, b.Y + value.Y - c.Y, b.Width, b.Height);
            }
        }

        /// <summary>Builds the icon from the named image, the label (when <paramref name="name"/> is not Nothing) and the port.</summary>
        public virtual void Initialize(ResourceManager res, string iconname, string name)
        {
            Initializing = true;
            try
            {
                var img = new GoImage { ResourceManager = res, Selectable = false };
                img.Name = iconname;
                if (img.Image == null) img.Size = new SizeF(40, 40);
                Icon = img;
                if (name != null) Label = new GoText { Text = name, Alignment = MiddleTop };
                Port = CreatePort();
            }
            finally
            {
                Initializing = false;
            }
        }

        /// <summary>The port Initialize puts over the icon; Nothing for none.</summary>
        protected virtual GoPort CreatePort()
        {
            return new GoPort();
        }

        internal override void LayoutChildren(GoObject childchanged)
        {
            if (childchanged != null && childchanged == _icon)
            {
                if (_label != null && !_draggableLabel) _label.SetSpotLocation(MiddleTop, _icon, MiddleBottom);
                if (_port != null) _port.Bounds = _icon.Bounds;
            }
        }
    }

    /// <summary>How a port is drawn.</summary>
    public enum GoPortStyle
    {
        /// <summary>Draws the PortObject in the port's bounds.</summary>
        Object,
        Ellipse,
    }

    /// <summary>A place links attach to; the links of a node come through its ports.</summary>
    public class GoPort : GoShape, IGoPort
    {
        private readonly List<IGoLink> _links = new List<IGoLink>();
        private GoObject _portObject;

        public GoPort()
        {
            Selectable = false;
            Movable = false;
            Resizable = false;
            Pen = null;
            Style = GoPortStyle.Object;
            SetBoundsQuietly(new RectangleF(0, 0, 6, 6));
        }

        public GoPortStyle Style { get; set; }

        /// <summary>What a port of style Object draws.</summary>
        public GoObject PortObject
        {
            get { return _portObject; }
            set
            {
                _portObject = value;
                InvalidateViews();
            }
        }

        /// <summary>The spot of the port links leave from (NoSpot: the side facing the other end).</summary>
        public int FromSpot { get; set; } = NoSpot;

        /// <summary>The spot of the port links arrive at (NoSpot: the side facing the other end).</summary>
        public int ToSpot { get; set; } = NoSpot;

        /// <summary>Whether links may join this port to another port of the same node.</summary>
        public bool IsValidSelfNode { get; set; }

        public GoObject GoObject => this;

        public IGoNode Node => ParentNode;

        public IEnumerable<IGoLink> Links => _links.ToArray();

        public int LinksCount => _links.Count;

        internal void AddLink(IGoLink link)
        {
            if (!_links.Contains(link)) _links.Add(link);
        }

        internal void RemoveLink(IGoLink link)
        {
            _links.Remove(link);
        }

        public virtual bool CanLinkFrom()
        {
            return Visible;
        }

        public virtual bool CanLinkTo()
        {
            return Visible;
        }

        /// <summary>Whether a new link may go from this port to <paramref name="toPort"/>.</summary>
        public virtual bool IsValidLink(IGoPort toPort)
        {
            return true;
        }

        /// <summary>Where a link attaches for the given spot, facing <paramref name="other"/> when the spot is NoSpot.</summary>
        internal PointF GetLinkPoint(int spot, PointF other)
        {
            if (spot != NoSpot) return GetSpotLocation(spot);
            RectangleF r = Bounds;
            PointF c = Center;
            float dx = other.X - c.X, dy = other.Y - c.Y;
            if ((dx == 0 && dy == 0) || r.Width <= 0 || r.Height <= 0) return c;
            float tx = dx == 0 ? float.MaxValue : (r.Width / 2) / Math.Abs(dx);
            float ty = dy == 0 ? float.MaxValue : (r.Height / 2) / Math.Abs(dy);
            float t = Math.Min(Math.Min(tx, ty), 1);
            return new PointF(c.X + dx * t, c.Y + dy * t);
        }

        protected override void OnBoundsChanged(RectangleF old)
        {
            base.OnBoundsChanged(old);
            foreach (IGoLink l in _links.ToArray())
                (l as GoLink)?.CalculateStroke();
        }

        public override void Paint(Graphics g, GoView view)
        {
            if (Style == GoPortStyle.Object)
            {
                if (_portObject != null)
                {
                    _portObject.SetBoundsQuietly(Bounds);
                    _portObject.Paint(g, view);
                }
                return;
            }
            RectangleF r = Bounds;
            Brush fill = MakeFill();
            if (fill != null) g.FillEllipse(fill, r);
            if (Pen != null) g.DrawEllipse(Pen, r.X, r.Y, r.Width, r.Height);
        }
    }

    /// <summary>How a link's points follow its ports.</summary>
    public enum GoLinkAdjustingStyle
    {
        /// <summary>Only the end points move; points put in by the user stay.</summary>
        End,
        /// <summary>The whole route is worked out again.</summary>
        Calculate,
    }

    /// <summary>A line from one port to another, redrawn when either port moves.</summary>
    public class GoLink : GoStroke, IGoLink
    {
        /// <summary>Sub-hint: FromPort changed (old and new ports).</summary>
        public const int ChangedFromPort = 1302;

        /// <summary>Sub-hint: ToPort changed (old and new ports).</summary>
        public const int ChangedToPort = 1303;

        internal const int RelinkFromHandle = 1024;
        internal const int RelinkToHandle = 1025;

        private IGoPort _from;
        private IGoPort _to;
        private bool _orthogonal;
        private bool _userPoints;

        public GoLink()
        {
            Movable = false;
        }

        public GoObject GoObject => this;

        /// <summary>Any object the program wants to keep with the link.</summary>
        public object UserObject { get; set; }

        public IGoPort FromPort
        {
            get { return _from; }
            set { SetPort(ref _from, value, ChangedFromPort); }
        }

        public IGoPort ToPort
        {
            get { return _to; }
            set { SetPort(ref _to, value, ChangedToPort); }
        }

        private void SetPort(ref IGoPort field, IGoPort value, int hint)
        {
            IGoPort old = field;
            if (old == value) return;
            bool registered = IsInDocument;
            if (registered) (old as GoPort)?.RemoveLink(this);
            field = value;
            if (registered) (value as GoPort)?.AddLink(this);
            CalculateStroke();
            Changed(hint, 0, old, NullRect, 0, value, NullRect);
        }

        internal void RegisterWithPorts(bool add)
        {
            foreach (GoPort p in new[] { _from as GoPort, _to as GoPort })
            {
                if (p == null) continue;
                if (add) p.AddLink(this);
                else p.RemoveLink(this);
            }
            if (add) CalculateStroke();
        }

        public IGoNode FromNode => _from?.Node;

        public IGoNode ToNode => _to?.Node;

        /// <summary>The node at the other end of <paramref name="link"/> from <paramref name="node"/>.</summary>
        public static IGoNode GetOtherNode(IGoLink link, IGoNode node)
        {
            if (link == null) return null;
            if (link.FromNode == node) return link.ToNode;
            if (link.ToNode == node) return link.FromNode;
            return null;
        }

        /// <summary>Whether the route runs in horizontal and vertical segments only.</summary>
        public bool Orthogonal
        {
            get { return _orthogonal; }
            set
            {
                _orthogonal = value;
                _userPoints = false;
                CalculateStroke();
            }
        }

        public GoLinkAdjustingStyle AdjustingStyle { get; set; } = GoLinkAdjustingStyle.End;

        public override GoStrokeStyle Style
        {
            get { return base.Style; }
            set
            {
                base.Style = value;
                CalculateStroke();
            }
        }

        internal override void OnPointsEdited()
        {
            _userPoints = true;
        }

        /// <summary>Works out the points from the ports' positions.</summary>
        internal virtual void CalculateStroke()
        {
            GoPort from = _from as GoPort, to = _to as GoPort;
            if (from == null || to == null) return;
            PointF p0 = from.GetLinkPoint(from.FromSpot, to.Center);
            PointF pn = to.GetLinkPoint(to.ToSpot, from.Center);
            List<PointF> pts = PointList;
            if (_userPoints && AdjustingStyle != GoLinkAdjustingStyle.Calculate && pts.Count > 2)
            {
                var kept = new List<PointF>(pts);
                kept[0] = p0;
                kept[kept.Count - 1] = pn;
                SetPoints(kept);
                return;
            }
            _userPoints = false;
            var route = new List<PointF> { p0 };
            if (_orthogonal && p0.X != pn.X && p0.Y != pn.Y)
            {
                bool vertical = from.FromSpot == MiddleTop || from.FromSpot == MiddleBottom;
                if (vertical)
                {
                    float my = (p0.Y + pn.Y) / 2;
                    route.Add(new PointF(p0.X, my));
                    route.Add(new PointF(pn.X, my));
                }
                else
                {
                    float mx = (p0.X + pn.X) / 2;
                    route.Add(new PointF(mx, p0.Y));
                    route.Add(new PointF(mx, pn.Y));
                }
            }
            route.Add(pn);
            SetPoints(route);
        }

        public override void AddSelectionHandles(GoSelection sel, GoObject selectedObj)
        {
            if (sel.View == null) return;
            sel.RemoveHandles(selectedObj);
            if (PointsCount < 2) return;
            if (!sel.View.AllowLink || IsReadOnly) return;
            sel.CreateResizeHandle(this, selectedObj, GetPoint(0), RelinkFromHandle);
            sel.CreateResizeHandle(this, selectedObj, GetPoint(PointsCount - 1), RelinkToHandle);
        }
    }
}
