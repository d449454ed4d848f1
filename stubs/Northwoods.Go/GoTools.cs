// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// the tools a view hands its mouse and key input to. Written from the calls of the GUI in part 040 only.
// GoToolManager, the idle tool, selects on clicks and starts the others once the mouse drags:
// GoToolLinkingNew from a port, GoToolDragging on a selected object, a rubber band on empty
// space, GoToolResizing on a resize handle and GoToolRelinking on a link's end handle.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace Northwoods.Go
{
    /// <summary>What a view needs of a tool.</summary>
    public interface IGoTool
    {
        GoView View { get; }
        void Start();
        void Stop();
        void DoMouseDown();
        void DoMouseMove();
        void DoMouseUp();
        void DoKeyDown();
        void DoCancelMouse();
    }

    /// <summary>Base of the tools: by default a mouse release or a cancel ends the tool.</summary>
    public class GoTool : IGoTool
    {
        public GoTool(GoView view)
        {
            View = view ?? throw new ArgumentNullException(nameof(view));
        }

        public GoView View { get; }

        public GoSelection Selection => View.Selection;

        public GoInputEventArgs LastInput => View.LastInput;

        internal GoInputEventArgs FirstInput => View.FirstInput;

        /// <summary>The object the tool works on, if any.</summary>
        public GoObject CurrentObject { get; set; }

        /// <summary>How the tool's work ended; a tool's Stop can read it.</summary>
        public string TransactionResult { get; set; }

        /// <summary>Called when the tool becomes the view's tool.</summary>
        public virtual void Start()
        {
        }

        /// <summary>Called when the tool stops being the view's tool.</summary>
        public virtual void Stop()
        {
        }

        /// <summary>Ends this tool: the view goes back to its default tool.</summary>
        public void StopTool()
        {
            if (View.Tool == this) View.Tool = null;
        }

        public virtual void DoMouseDown()
        {
        }

        public virtual void DoMouseMove()
        {
        }

        public virtual void DoMouseUp()
        {
            StopTool();
        }

        public virtual void DoKeyDown()
        {
            if (LastInput.Key == Keys.Escape) DoCancelMouse();
        }

        public virtual void DoCancelMouse()
        {
            StopTool();
        }

        /// <summary>Draws what the tool shows while it works (document coordinates).</summary>
        internal virtual void PaintFeedback(Graphics g)
        {
        }

        /// <summary>True once the mouse has moved a few pixels from where it was pressed.</summary>
        internal bool PastDragThreshold()
        {
            Size drag = SystemInformation.DragSize;
            Point a = FirstInput.ViewPoint, b = LastInput.ViewPoint;
            return Math.Abs(a.X - b.X) > drag.Width / 2 || Math.Abs(a.Y - b.Y) > drag.Height / 2;
        }
    }

    /// <summary>The idle tool: clicks select, drags start the other tools, keys delete, select all or move.</summary>
    public class GoToolManager : GoTool
    {
        private GoObject _downObj;
        private bool _wasSelected;
        private GoPort _downPort;
        private bool _selectionChanged;
        private bool _pressed;

        public GoToolManager(GoView view) : base(view)
        {
        }

        public override void DoMouseDown()
        {
            PointF p = LastInput.DocPoint;
            _pressed = true;
            _selectionChanged = false;

            GoHandle h = View.PickObject(false, true, p, true) as GoHandle;
            if (h != null && h.HandledObject != null && h.HandledObject.Document == View.Document)
            {
                GoLink link = h.HandledObject as GoLink;
                if (link != null && (h.HandleID == GoLink.RelinkFromHandle || h.HandleID == GoLink.RelinkToHandle))
                {
                    if (View.AllowLink)
                    {
                        Reset();
                        View.Tool = new GoToolRelinking(View, link, h.HandleID == GoLink.RelinkFromHandle);
                        return;
                    }
                }
                else if (h.HandleID != GoObject.NoSpot && View.AllowResize && h.HandledObject.CanResize())
                {
                    Reset();
                    var t = new GoToolResizing(View) { CurrentObject = h.HandledObject, ResizeHandle = h };
                    View.Tool = t;
                    t.DoMouseDown();
                    return;
                }
            }

            _downObj = View.PickObject(true, false, p, true);
            _wasSelected = _downObj != null && Selection.Contains(_downObj);
            float tolerance = 2 / View.DocScale;
            _downPort = View.AllowLink ? View.PickNearestPort(p, tolerance, port => port.CanLinkFrom() && !port.IsReadOnly) : null;
            if (_downObj != null && !LastInput.Control && !LastInput.Shift && !_wasSelected)
            {
                Selection.Select(_downObj);
                _selectionChanged = true;
            }
        }

        public override void DoMouseMove()
        {
            if (LastInput.Buttons == MouseButtons.None)
            {
                DoMouseOver();
                return;
            }
            if (!_pressed || (LastInput.Buttons & MouseButtons.Left) == 0 || !PastDragThreshold()) return;

            GoTool next = null;
            if (_downPort != null)
                next = new GoToolLinkingNew(View, _downPort);
            else if (_downObj != null && Selection.Contains(_downObj) && View.AllowMove && _downObj.CanMove())
                next = new GoToolDragging(View);
            else if (_downObj == null)
                next = new GoToolRubberBanding(View);
            if (next == null) return;
            bool finished = _selectionChanged;
            Reset();
            if (finished) View.RaiseSelectionFinished();
            View.Tool = next;
            next.DoMouseMove();
        }

        public override void DoMouseUp()
        {
            if (!_pressed) return;
            GoObject obj = _downObj;
            bool changed = _selectionChanged;
            if (obj != null)
            {
                if (LastInput.Control)
                {
                    Selection.Toggle(obj);
                    changed = true;
                }
                else if (LastInput.Shift && !Selection.Contains(obj))
                {
                    Selection.Add(obj);
                    changed = true;
                }
            }
            else if (!LastInput.Control && !LastInput.Shift && Selection.Count > 0)
            {
                Selection.Clear();
                changed = true;
            }
            bool wasSelected = _wasSelected;
            Reset();
            if (changed) View.RaiseSelectionFinished();
            if (obj != null)
            {
                View.RaiseObjectSingleClicked(obj);
                View.MaybeEditTextAt(LastInput.DocPoint, wasSelected);
            }
        }

        public override void DoKeyDown()
        {
            Keys key = LastInput.Key;
            if (key == Keys.Delete && View.AllowDelete)
            {
                View.DeleteSelection();
            }
            else if (key == Keys.A && LastInput.Control)
            {
                View.SelectAll();
            }
            else if (key == Keys.Left || key == Keys.Right || key == Keys.Up || key == Keys.Down)
            {
                float d = LastInput.Control ? View.ArrowMoveLarge : View.ArrowMoveSmall;
                float dx = key == Keys.Left ? -d : key == Keys.Right ? d : 0;
                float dy = key == Keys.Up ? -d : key == Keys.Down ? d : 0;
                View.MoveSelectionBy(dx, dy);
            }
        }

        public override void DoCancelMouse()
        {
            Reset();
        }

        private void DoMouseOver()
        {
            GoObject obj = View.PickObject(true, false, LastInput.DocPoint, false);
            for (GoObject o = obj; o != null; o = o.Parent)
                if (o.OnMouseOver(LastInput, View)) break;
        }

        private void Reset()
        {
            _pressed = false;
            _downObj = null;
            _downPort = null;
            _wasSelected = false;
            _selectionChanged = false;
        }
    }

    /// <summary>Moves the selected objects with the mouse; links follow their ports.</summary>
    public class GoToolDragging : GoTool
    {
        private List<GoObject> _moving;
        private PointF _last;

        public GoToolDragging(GoView view) : base(view)
        {
        }

        public override void Start()
        {
            GoObject[] sel = Selection.CopyArray();
            _moving = sel.Where(o => o.Document == View.Document && o.CanMove()
                                     && !sel.Any(other => other != o && o.IsChildOf(other))
                                     && !(o is IGoLink && (((IGoLink)o).FromPort != null || ((IGoLink)o).ToPort != null)))
                         .ToList();
            _last = FirstInput.DocPoint;
        }

        public override void DoMouseMove()
        {
            PointF p = LastInput.DocPoint;
            float dx = p.X - _last.X, dy = p.Y - _last.Y;
            if (dx == 0 && dy == 0) return;
            foreach (GoObject o in _moving)
                o.Position = new PointF(o.Position.X + dx, o.Position.Y + dy);
            _last = p;
        }

        public override void DoMouseUp()
        {
            DoMouseMove();
            StopTool();
        }
    }

    /// <summary>Drags a resize handle of the current object.</summary>
    public class GoToolResizing : GoTool
    {
        private RectangleF _orig;
        private RectangleF _outline;

        public GoToolResizing(GoView view) : base(view)
        {
        }

        public IGoHandle ResizeHandle { get; set; }

        public SizeF MinimumSize { get; set; } = new SizeF(1, 1);

        public SizeF MaximumSize { get; set; } = new SizeF(100000, 100000);

        public override void Start()
        {
            if (CurrentObject != null) _orig = _outline = CurrentObject.Bounds;
        }

        public override void DoMouseMove()
        {
            if (CurrentObject == null || ResizeHandle == null) return;
            _outline = GoObject.ComputeResize(_orig, LastInput.DocPoint, ResizeHandle.HandleID, MinimumSize, MaximumSize);
            CurrentObject.DoResize(View, _orig, LastInput.DocPoint, ResizeHandle.HandleID, GoInputState.Continue, MinimumSize, MaximumSize);
            View.Invalidate();
        }

        public override void DoMouseUp()
        {
            if (CurrentObject != null && ResizeHandle != null)
                CurrentObject.DoResize(View, _orig, LastInput.DocPoint, ResizeHandle.HandleID, GoInputState.Finish, MinimumSize, MaximumSize);
            StopTool();
        }

        public override void DoCancelMouse()
        {
            if (CurrentObject != null && ResizeHandle != null)
                CurrentObject.DoResize(View, _orig, LastInput.DocPoint, ResizeHandle.HandleID, GoInputState.Cancel, MinimumSize, MaximumSize);
            StopTool();
        }

        internal override void PaintFeedback(Graphics g)
        {
            if (CurrentObject == null || CurrentObject.ResizesRealtime) return;
            using (var pen = new Pen(Color.Gray, 1 / View.DocScale) { DashStyle = DashStyle.Dash })
                g.DrawRectangle(pen, _outline.X, _outline.Y, _outline.Width, _outline.Height);
        }
    }

    /// <summary>Scrolls the view with the mouse.</summary>
    public class GoToolPanning : GoTool
    {
        private Point _last;
        private Cursor _oldCursor;

        public GoToolPanning(GoView view) : base(view)
        {
        }

        /// <summary>When True the view keeps scrolling toward the pointer's offset from Origin; otherwise it follows the drag.</summary>
        public bool AutoPan { get; set; } = true;

        /// <summary>The view point the pan starts from.</summary>
        public Point Origin { get; set; }

        public override void Start()
        {
            _last = Origin;
            _oldCursor = View.Cursor;
            View.Cursor = Cursors.Hand;
        }

        public override void Stop()
        {
            View.Cursor = _oldCursor ?? Cursors.Default;
        }

        public override void DoMouseMove()
        {
            Point p = LastInput.ViewPoint;
            float scale = View.DocScale;
            PointF pos = View.DocPosition;
            if (AutoPan)
            {
                View.DocPosition = new PointF(pos.X + (p.X - Origin.X) / (8 * scale), pos.Y + (p.Y - Origin.Y) / (8 * scale));
            }
            else
            {
                View.DocPosition = new PointF(pos.X - (p.X - _last.X) / scale, pos.Y - (p.Y - _last.Y) / scale);
                _last = p;
            }
        }
    }

    /// <summary>Selects the objects inside a dragged rectangle.</summary>
    internal class GoToolRubberBanding : GoTool
    {
        private RectangleF _rect;

        public GoToolRubberBanding(GoView view) : base(view)
        {
        }

        private RectangleF Current()
        {
            PointF a = FirstInput.DocPoint, b = LastInput.DocPoint;
            return RectangleF.FromLTRB(Math.Min(a.X, b.X), Math.Min(a.Y, b.Y), Math.Max(a.X, b.X), Math.Max(a.Y, b.Y));
        }

        public override void DoMouseMove()
        {
            _rect = Current();
            View.Invalidate();
        }

        public override void DoMouseUp()
        {
            _rect = Current();
            if (!LastInput.Control && !LastInput.Shift) Selection.Clear();
            StopTool();
            View.SelectInRectangle(_rect);
        }

        internal override void PaintFeedback(Graphics g)
        {
            using (var pen = new Pen(Color.Gray, 1 / View.DocScale) { DashStyle = DashStyle.Dot })
                g.DrawRectangle(pen, _rect.X, _rect.Y, _rect.Width, _rect.Height);
        }
    }

    /// <summary>The port at the moving end of a link being drawn; Target is the real port it has snapped to.</summary>
    internal class GoTemporaryPort : GoPort
    {
        public IGoPort Target { get; set; }
    }

    /// <summary>Base of the tools that draw a link end to a port: the moving end snaps to the nearest valid port within PortGravity.</summary>
    public class GoToolLinking : GoTool
    {
        private GoTemporaryPort _endPort;

        public GoToolLinking(GoView view) : base(view)
        {
        }

        /// <summary>The port at the fixed end.</summary>
        public IGoPort OriginalStartPort { get; protected set; }

        /// <summary>For relinking, the port the moving end was on.</summary>
        internal IGoPort OriginalEndPort { get; set; }

        /// <summary>The port at the moving end; its Target is the port it snapped to, if any.</summary>
        public IGoPort EndPort => _endPort;

        /// <summary>Validity of links to ports, as found during this gesture.</summary>
        public Dictionary<IGoPort, bool> ValidPortsCache { get; } = new Dictionary<IGoPort, bool>();

        /// <summary>True when the fixed end is the link's from end.</summary>
        internal bool Forwards { get; set; } = true;

        internal GoTemporaryPort MakeEndPort(PointF at)
        {
            _endPort = new GoTemporaryPort { Size = new SizeF(1, 1) };
            _endPort.Center = at;
            return _endPort;
        }

        /// <summary>Whether a link may join <paramref name="from"/> to <paramref name="to"/>.</summary>
        public virtual bool IsValidLink(IGoPort from, IGoPort to)
        {
            if (from == null || to == null || from == to) return false;
            if (from.Node != null && from.Node == to.Node)
            {
                GoPort f = from as GoPort, t = to as GoPort;
                if (f == null || t == null || !f.IsValidSelfNode || !t.IsValidSelfNode) return false;
            }
            return from.CanLinkFrom() && to.CanLinkTo() && from.IsValidLink(to);
        }

        private bool CachedValid(IGoPort port)
        {
            bool ok;
            if (ValidPortsCache.TryGetValue(port, out ok)) return ok;
            ok = Forwards ? IsValidLink(OriginalStartPort, port) : IsValidLink(port, OriginalStartPort);
            ValidPortsCache[port] = ok;
            return ok;
        }

        /// <summary>Moves the loose end to the pointer, snapping it to the nearest port in range when that port is valid.</summary>
        public override void DoMouseMove()
        {
            if (_endPort == null) return;
            PointF p = LastInput.DocPoint;
            float range = View.PortGravity / View.DocScale;
            GoPort nearest = View.PickNearestPort(p, range, port => port != _endPort && port != OriginalStartPort as GoPort);
            GoPort target = nearest != null && CachedValid(nearest) ? nearest : null;
            _endPort.Target = target;
            _endPort.Center = target != null ? target.Center : p;
            OnEndPortMoved();
            View.Invalidate();
        }

        internal virtual void OnEndPortMoved()
        {
        }
    }

    /// <summary>Draws a new link from a port; on release over a valid port the link is added and LinkCreated raised.</summary>
    public class GoToolLinkingNew : GoToolLinking
    {
        private GoLink _feedback;

        public GoToolLinkingNew(GoView view) : base(view)
        {
        }

        internal GoToolLinkingNew(GoView view, IGoPort start) : base(view)
        {
            OriginalStartPort = start;
        }

        public override void Start()
        {
            if (OriginalStartPort == null) return;
            GoTemporaryPort end = MakeEndPort(FirstInput.DocPoint);
            _feedback = new GoLink { Pen = new Pen(Color.Gray, 1) { DashStyle = DashStyle.Dash } };
            _feedback.FromPort = OriginalStartPort;
            _feedback.ToPort = end;
            View.AddViewObject(_feedback);
        }

        internal override void OnEndPortMoved()
        {
            _feedback?.CalculateStroke();
        }

        public override void DoMouseUp()
        {
            GoTemporaryPort end = EndPort as GoTemporaryPort;
            IGoPort target = end?.Target;
            if (target != null && OriginalStartPort != null)
            {
                var link = new GoLink();
                link.FromPort = OriginalStartPort;
                link.ToPort = target;
                View.Document.Add(link);
                TransactionResult = "New Link";
                View.RaiseLinkCreated(link);
            }
            StopTool();
        }

        public override void Stop()
        {
            if (_feedback != null) View.RemoveViewObject(_feedback);
            _feedback = null;
        }
    }

    /// <summary>Drags one end of an existing link to another port; released elsewhere, the end goes back.</summary>
    public class GoToolRelinking : GoToolLinking
    {
        private readonly GoLink _link;
        private readonly bool _movingFrom;

        public GoToolRelinking(GoView view) : base(view)
        {
        }

        internal GoToolRelinking(GoView view, GoLink link, bool movingFromEnd) : base(view)
        {
            _link = link;
            _movingFrom = movingFromEnd;
            CurrentObject = link;
            OriginalStartPort = movingFromEnd ? link.ToPort : link.FromPort;
            OriginalEndPort = movingFromEnd ? link.FromPort : link.ToPort;
            Forwards = !movingFromEnd;
        }

        public override void Start()
        {
            if (_link == null) return;
            PointF at = _link.PointsCount > 0 ? _link.GetPoint(_movingFrom ? 0 : _link.PointsCount - 1) : FirstInput.DocPoint;
            GoTemporaryPort end = MakeEndPort(at);
            SetMovingEnd(end);
        }

        private void SetMovingEnd(IGoPort port)
        {
            if (_movingFrom) _link.FromPort = port;
            else _link.ToPort = port;
        }

        private IGoPort MovingEnd => _movingFrom ? _link.FromPort : _link.ToPort;

        public override void DoMouseUp()
        {
            if (_link != null)
            {
                GoTemporaryPort end = EndPort as GoTemporaryPort;
                IGoPort target = end?.Target;
                SetMovingEnd(target ?? OriginalEndPort);
                TransactionResult = target != null ? "Relink" : null;
            }
            StopTool();
        }

        public override void Stop()
        {
            if (_link != null && MovingEnd == EndPort) SetMovingEnd(OriginalEndPort);
        }
    }
}
