// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// the base diagram object. Written from the calls of the GUI in part 040 only. Every object has bounds in
// document coordinates, may sit in a group (GoGroup) or directly in a document layer (GoLayer) or
// a view's layer of selection handles, paints itself, can be picked at a point, and tells its
// observers and its views when it changes.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace Northwoods.Go
{
    public class GoObject
    {
        #region Spots and change hints

        // A spot names a point of an object's bounds. The handle ids of resize handles are the spots
        // of the corners and edge middles they sit on.
        public const int NoSpot = 0;
        public const int Middle = 1;
        public const int TopLeft = 2;
        public const int TopRight = 4;
        public const int BottomRight = 8;
        public const int BottomLeft = 16;
        public const int MiddleTop = 32;
        public const int MiddleRight = 64;
        public const int MiddleBottom = 128;
        public const int MiddleLeft = 256;

        /// <summary>Sub-hint: the bounds changed (old and new rectangles).</summary>
        internal const int ChangedBounds = 1001;

        /// <summary>Sub-hint: the port at the from end of a link changed (old and new ports); the same hint as GoLink.ChangedFromPort.</summary>
        public const int ChangedEndPoint = 1302;

        /// <summary>Sub-hint: the port at the to end of a link changed (old and new ports); the same hint as GoLink.ChangedToPort.</summary>
        public const int ChangedRemoveEndPoint = 1303;

        /// <summary>An empty rectangle for the rectangle arguments of Changed when no rectangle changed.</summary>
        public static readonly RectangleF NullRect = RectangleF.Empty;

        #endregion

        #region State

        private RectangleF _bounds = new RectangleF(0, 0, 10, 10);
        private List<GoObject> _observers;
        internal GoGroup _parent;
        internal GoLayer _layer;
        internal GoView _view; // set for objects held in a view's layer, e.g. selection handles

        public GoObject()
        {
            Visible = true;
            Selectable = true;
            Movable = true;
            Resizable = true;
            Reshapable = true;
            ResizesRealtime = true;
            AutoRescales = true;
        }

        #endregion

        #region Flags

        private bool _visible;
        public virtual bool Visible
        {
            get { return _visible; }
            set
            {
                if (_visible == value) return;
                _visible = value;
                InvalidateViews();
            }
        }

        public virtual bool Selectable { get; set; }
        public virtual bool Movable { get; set; }
        public virtual bool Resizable { get; set; }
        public virtual bool Reshapable { get; set; }
        public virtual bool ResizesRealtime { get; set; }
        public virtual bool AutoRescales { get; set; }

        /// <summary>Read-only objects are not moved, resized or edited by the tools.</summary>
        public virtual bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>Free flags for the program's own use.</summary>
        public virtual int UserFlags { get; set; }

        public virtual bool CanSelect()
        {
            return Selectable && Visible;
        }

        internal virtual bool CanMove()
        {
            return Movable && !IsReadOnly;
        }

        internal virtual bool CanResize()
        {
            return Resizable && !IsReadOnly;
        }

        internal virtual bool CanEdit()
        {
            return !IsReadOnly;
        }

        #endregion

        #region Geometry

        public virtual RectangleF Bounds
        {
            get { return _bounds; }
            set
            {
                if (value.Width < 0) value.Width = 0;
                if (value.Height < 0) value.Height = 0;
                SetBoundsNotify(value);
            }
        }

        /// <summary>Stores new bounds and tells the container, the views and the observers.</summary>
        internal void SetBoundsNotify(RectangleF value)
        {
            RectangleF old = _bounds;
            if (old == value) return;
            _bounds = value;
            OnBoundsChanged(old);
            Changed(ChangedBounds, 0, null, old, 0, null, value);
        }

        /// <summary>Sets the bounds without notifying anyone; for groups laying out and strokes recomputing.</summary>
        internal void SetBoundsQuietly(RectangleF value)
        {
            _bounds = value;
        }

        /// <summary>Called after the bounds changed, before observers hear of it.</summary>
        protected virtual void OnBoundsChanged(RectangleF old)
        {
            if (_parent != null) _parent.OnChildBoundsChanged(this, old);
            foreach (GoView v in ViewsShowing())
                v.OnObjectBoundsChanged(this);
        }

        /// <summary>The top-left corner.</summary>
        public virtual PointF Position
        {
            get { return Bounds.Location; }
            set { Bounds = new RectangleF(value, Bounds.Size); }
        }

        /// <summary>The point the program places objects by; the top-left corner unless a subclass says otherwise.</summary>
        public virtual PointF Location
        {
            get { return Position; }
            set { Position = value; }
        }

        public virtual SizeF Size
        {
            get { return Bounds.Size; }
            set { Bounds = new RectangleF(Bounds.Location, value); }
        }

        public float Width
        {
            get { return Bounds.Width; }
            set { Size = new SizeF(value, Height); }
        }

        public float Height
        {
            get { return Bounds.Height; }
            set { Size = new SizeF(Width, value); }
        }

        public float Left => Bounds.Left;
        public float Top => Bounds.Top;
        public float Right => Bounds.Right;
        public float Bottom => Bounds.Bottom;

        public PointF Center
        {
            get { return GetSpotLocation(Middle); }
            set { SetSpotLocation(Middle, value); }
        }

        /// <summary>The document point of a spot of the bounds.</summary>
        internal virtual PointF GetSpotLocation(int spot)
        {
            return SpotOf(Bounds, spot);
        }

        /// <summary>Moves the object so that its spot lies on the given point.</summary>
        public virtual void SetSpotLocation(int spot, PointF pt)
        {
            PointF now = GetSpotLocation(spot);
            PointF pos = Position;
            Position = new PointF(pos.X + pt.X - now.X, pos.Y + pt.Y - now.Y);
        }

        /// <summary>Moves the object so that its spot lies on the other object's spot.</summary>
        public virtual void SetSpotLocation(int spot, GoObject obj, int otherSpot)
        {
            SetSpotLocation(spot, obj.GetSpotLocation(otherSpot));
        }

        internal static PointF SpotOf(RectangleF r, int spot)
        {
            switch (spot)
            {
                case TopLeft: return new PointF(r.Left, r.Top);
                case TopRight: return new PointF(r.Right, r.Top);
                case BottomRight: return new PointF(r.Right, r.Bottom);
                case BottomLeft: return new PointF(r.Left, r.Bottom);
                case MiddleTop: return new PointF(r.Left + r.Width / 2, r.Top);
                case MiddleRight: return new PointF(r.Right, r.Top + r.Height / 2);
                case MiddleBottom: return new PointF(r.Left + r.Width / 2, r.Bottom);
                case MiddleLeft: return new PointF(r.Left, r.Top + r.Height / 2);
                default: return new PointF(r.Left + r.Width / 2, r.Top + r.Height / 2);
            }
        }

        /// <summary>The rectangle a resize handle dragged to newPoint gives, kept between min and max sizes.</summary>
        internal static RectangleF ComputeResize(RectangleF orig, PointF newPoint, int handle, SizeF min, SizeF max)
        {
            float left = orig.Left, top = orig.Top, right = orig.Right, bottom = orig.Bottom;
            bool moveLeft = handle == TopLeft || handle == BottomLeft || handle == MiddleLeft;
            bool moveRight = handle == TopRight || handle == BottomRight || handle == MiddleRight;
            bool moveTop = handle == TopLeft || handle == TopRight || handle == MiddleTop;
            bool moveBottom = handle == BottomLeft || handle == BottomRight || handle == MiddleBottom;
            float maxW = max.Width > 0 ? max.Width : float.MaxValue;
            float maxH = max.Height > 0 ? max.Height : float.MaxValue;
            if (moveLeft) left = Math.Max(right - maxW, Math.Min(newPoint.X, right - min.Width));
            if (moveRight) right = Math.Min(left + maxW, Math.Max(newPoint.X, left + min.Width));
            if (moveTop) top = Math.Max(bottom - maxH, Math.Min(newPoint.Y, bottom - min.Height));
            if (moveBottom) bottom = Math.Min(top + maxH, Math.Max(newPoint.Y, top + min.Height));
            return RectangleF.FromLTRB(left, top, right, bottom);
        }

        #endregion

        #region Containment

        public GoGroup Parent => _parent;

        public virtual GoDocument Document
        {
            get
            {
                if (_parent != null) return _parent.Document;
                return _layer?.Document;
            }
        }

        /// <summary>The layer holding this object's top-level object.</summary>
        internal GoLayer Layer => _parent != null ? _parent.Layer : _layer;

        /// <summary>The view holding this object when it is a view object (e.g. a selection handle).</summary>
        internal GoView View => _parent != null ? _parent.View : _view;

        public bool IsInDocument => Document != null;

                public GoObject TopLevelObject
        {
            get
            {
                GoObject o = this;
                while (o._parent != null) o = o._parent;
                return o;
            }
        }

        internal bool IsTopLevel => _parent == null;

        /// <summary>The part that shows the selection and carries the resize handles; the object itself unless a subclass says otherwise.</summary>
        public virtual GoObject SelectionObject => this;

        /// <summary>The nearest node holding this object, this object included.</summary>
        public IGoNode ParentNode
        {
            get
            {
                for (GoObject o = this; o != null; o = o._parent)
                {
                    IGoNode n = o as IGoNode;
                    if (n != null) return n;
                }
                return null;
            }
        }

        internal bool IsChildOf(GoObject container)
        {
            for (GoObject o = _parent; o != null; o = o._parent)
                if (o == container) return true;
            return false;
        }

        /// <summary>Removes this object from its group, document layer or view.</summary>
        internal void Remove()
        {
            if (_parent != null) _parent.Remove(this);
            else if (_layer != null) _layer.Remove(this);
            else if (_view != null) _view.RemoveViewObject(this);
        }

        internal IEnumerable<GoView> ViewsShowing()
        {
            GoObject top = TopLevelObject;
            if (top._view != null)
            {
                yield return top._view;
                yield break;
            }
            GoDocument doc = top._layer?.Document;
            if (doc == null) yield break;
            foreach (GoView v in doc.Views)
                yield return v;
        }

        /// <summary>Repaints every view showing this object.</summary>
        public virtual void InvalidateViews()
        {
            GoObject top = TopLevelObject;
            GoDocument doc = top._layer?.Document;
            if (doc != null && doc.SuspendsUpdates) return;
            foreach (GoView v in ViewsShowing())
                v.InvalidateDoc();
        }

        #endregion

        #region Painting and picking

        public virtual void Paint(Graphics g, GoView view)
        {
        }

        /// <summary>True when the document point falls on this object.</summary>
        public virtual bool ContainsPoint(PointF p)
        {
            RectangleF r = Bounds;
            return p.X >= r.Left && p.X <= r.Right && p.Y >= r.Top && p.Y <= r.Bottom;
        }

        /// <summary>
        /// The object at the point: this object, or for groups the deepest child there (only
        /// selectable ones when asked; an unselectable child stands for its selectable container).
        /// </summary>
        public virtual GoObject Pick(PointF p, bool selectableOnly)
        {
            if (!Visible || !ContainsPoint(p)) return null;
            if (selectableOnly && !CanSelect()) return null;
            return this;
        }

        #endregion

        #region Input

        internal virtual bool OnSingleClick(GoInputEventArgs evt, GoView view)
        {
            return false;
        }

        public virtual bool OnDoubleClick(GoInputEventArgs evt, GoView view)
        {
            return false;
        }

        public virtual bool OnMouseOver(GoInputEventArgs evt, GoView view)
        {
            return false;
        }

        /// <summary>The context menu to show for a context click on this object, or Nothing.</summary>
        public virtual GoContextMenu GetContextMenu(GoView view)
        {
            return null;
        }

        /// <summary>Resizes for a drag of the resize handle <paramref name="whichHandle"/> to <paramref name="newPoint"/>.</summary>
        public virtual void DoResize(GoView view, RectangleF origRect, PointF newPoint, int whichHandle, GoInputState evttype, SizeF min, SizeF max)
        {
            if (evttype == GoInputState.Cancel)
            {
                Bounds = origRect;
                return;
            }
            if (ResizesRealtime || evttype == GoInputState.Finish)
                Bounds = ComputeResize(origRect, newPoint, whichHandle, min, max);
        }

        /// <summary>Adds the handles a selected object shows: resize handles when it can be resized.</summary>
        public virtual void AddSelectionHandles(GoSelection sel, GoObject selectedObj)
        {
            if (sel.View == null) return;
            sel.RemoveHandles(selectedObj);
            if (!CanResize() || !selectedObj.CanResize() || !sel.View.AllowResize) return;
            int[] spots = { TopLeft, MiddleTop, TopRight, MiddleRight, BottomRight, MiddleBottom, BottomLeft, MiddleLeft };
            foreach (int spot in spots)
                sel.CreateResizeHandle(this, selectedObj, GetSpotLocation(spot), spot);
        }

        #endregion

        #region Observers and changes

        public void AddObserver(GoObject obj)
        {
            if (obj == null) return;
            if (_observers == null) _observers = new List<GoObject>();
            if (!_observers.Contains(obj)) _observers.Add(obj);
        }

        public void RemoveObserver(GoObject obj)
        {
            _observers?.Remove(obj);
        }

        /// <summary>Called on each observer of <paramref name="observed"/> after it changed.</summary>
        protected virtual void OnObservedChanged(GoObject observed, int subhint, int oldI, object oldVal, RectangleF oldRect, int newI, object newVal, RectangleF newRect)
        {
        }

        /// <summary>Reports a change of this object to its observers, its document and its views.</summary>
        public virtual void Changed(int subhint, int oldI, object oldVal, RectangleF oldRect, int newI, object newVal, RectangleF newRect)
        {
            if (_observers != null)
            {
                foreach (GoObject o in _observers.ToArray())
                    o.OnObservedChanged(this, subhint, oldI, oldVal, oldRect, newI, newVal, newRect);
            }
            InvalidateViews();
        }

        /// <summary>Puts back the old (undo) or new (redo) value of a change.</summary>
        public virtual void ChangeValue(GoChangedEventArgs e, bool undo)
        {
            if (e.SubHint == ChangedBounds)
                Bounds = e.GetRect(undo);
        }

        #endregion
    }
}
