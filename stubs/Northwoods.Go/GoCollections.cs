// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// collections of diagram objects, the document with its layers, and a view's selection.
// Written from the calls of the GUI in part 040 only.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Northwoods.Go
{
    /// <summary>A collection of diagram objects, each held once.</summary>
    public interface IGoCollection : IEnumerable<GoObject>
    {
        int Count { get; }
        bool IsEmpty { get; }
        void Add(GoObject obj);
        bool Remove(GoObject obj);
        bool Contains(GoObject obj);
        void Clear();
        void AddRange(IEnumerable<GoObject> objs);
    }

    /// <summary>A plain list of diagram objects, each held once, in the order added.</summary>
    public class GoCollection : IGoCollection
    {
        private readonly List<GoObject> _items = new List<GoObject>();

        public int Count => _items.Count;

        public bool IsEmpty => _items.Count == 0;

        public virtual void Add(GoObject obj)
        {
            if (obj != null && !_items.Contains(obj)) _items.Add(obj);
        }

        public virtual bool Remove(GoObject obj)
        {
            return _items.Remove(obj);
        }

        public bool Contains(GoObject obj)
        {
            return obj != null && _items.Contains(obj);
        }

        public virtual void Clear()
        {
            _items.Clear();
        }

        public void AddRange(IEnumerable<GoObject> objs)
        {
            if (objs == null) return;
            foreach (GoObject o in objs.ToArray())
                Add(o);
        }

        internal GoObject[] CopyArray()
        {
            return _items.ToArray();
        }

        public IEnumerator<GoObject> GetEnumerator()
        {
            return ((IEnumerable<GoObject>)_items.ToArray()).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>One drawing layer of a document: top-level objects in paint order.</summary>
    public class GoLayer : IGoCollection
    {
        private readonly List<GoObject> _items = new List<GoObject>();

        internal GoLayer(GoDocument doc)
        {
            Document = doc;
        }

        public GoDocument Document { get; }

        public int Count => _items.Count;

        public bool IsEmpty => _items.Count == 0;

        internal IList<GoObject> Items => _items;

        public void Add(GoObject obj)
        {
            if (obj == null || obj._layer == this) return;
            obj.Remove();
            obj._layer = this;
            _items.Add(obj);
            Document.OnAdded(obj);
        }

        public bool Remove(GoObject obj)
        {
            if (obj == null || obj._layer != this) return false;
            obj.InvalidateViews();
            _items.Remove(obj);
            obj._layer = null;
            Document.OnRemoved(obj);
            return true;
        }

        public bool Contains(GoObject obj)
        {
            return obj != null && obj._layer == this;
        }

        public void Clear()
        {
            foreach (GoObject o in _items.ToArray())
                Remove(o);
        }

        public void AddRange(IEnumerable<GoObject> objs)
        {
            if (objs == null) return;
            foreach (GoObject o in objs.ToArray())
                Add(o);
        }

        internal GoObject[] CopyArray()
        {
            return _items.ToArray();
        }

        /// <summary>Moves the object to the top (end) or bottom (start) of this layer's paint order.</summary>
        internal void Restack(GoObject obj, bool toTop)
        {
            if (!_items.Remove(obj)) return;
            if (toTop) _items.Add(obj);
            else _items.Insert(0, obj);
            obj.InvalidateViews();
        }

        public IEnumerator<GoObject> GetEnumerator()
        {
            return ((IEnumerable<GoObject>)_items.ToArray()).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>The layers of a document, bottom first.</summary>
    public class GoLayerCollection : IEnumerable<GoLayer>
    {
        private readonly List<GoLayer> _layers = new List<GoLayer>();

        internal GoLayerCollection(GoDocument doc)
        {
            _layers.Add(new GoLayer(doc));
        }

        /// <summary>The layer objects go to unless said otherwise.</summary>
        public GoLayer Default => _layers[0];

        public IEnumerator<GoLayer> GetEnumerator()
        {
            return _layers.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>The model shown by one or more views: layers of top-level objects.</summary>
    public class GoDocument : IGoCollection
    {
        private readonly List<WeakReference> _views = new List<WeakReference>();
        private bool _suspendsUpdates;
        private int _transactionLevel;

        public GoDocument()
        {
            Layers = new GoLayerCollection(this);
        }

        public GoLayerCollection Layers { get; }

        internal GoLayer DefaultLayer => Layers.Default;

        /// <summary>Where links go; the default layer, so objects paint in the order they were added.</summary>
        public GoLayer LinksLayer => Layers.Default;

        /// <summary>While True, changes neither repaint the views nor raise Changed.</summary>
        public bool SuspendsUpdates
        {
            get { return _suspendsUpdates; }
            set
            {
                if (_suspendsUpdates == value) return;
                _suspendsUpdates = value;
                if (!value) InvalidateViews();
            }
        }

        /// <summary>The area the document covers; views scroll within it.</summary>
        public RectangleF Bounds { get; set; }

        public RectangleF ComputeBounds()
        {
            bool any = false;
            RectangleF u = RectangleF.Empty;
            foreach (GoObject o in this)
            {
                if (!o.Visible) continue;
                u = any ? RectangleF.Union(u, o.Bounds) : o.Bounds;
                any = true;
            }
            return u;
        }

        public int Count => Layers.Sum(l => l.Count);

        public bool IsEmpty => Count == 0;

        /// <summary>Adds a top-level object to the default layer, on top of the others.</summary>
        public void Add(GoObject obj)
        {
            if (obj == null) return;
            DefaultLayer.Add(obj);
        }

        public bool Remove(GoObject obj)
        {
            if (obj == null) return false;
            if (obj.Parent != null) return obj.Parent.Remove(obj);
            GoLayer l = obj._layer;
            return l != null && l.Document == this && l.Remove(obj);
        }

        public bool Contains(GoObject obj)
        {
            return obj != null && obj.Document == this;
        }

        public void Clear()
        {
            foreach (GoLayer l in Layers)
                l.Clear();
        }

        public void AddRange(IEnumerable<GoObject> objs)
        {
            if (objs == null) return;
            foreach (GoObject o in objs.ToArray())
                Add(o);
        }

        /// <summary>Starts a group of changes; views repaint once it is finished.</summary>
        public bool StartTransaction()
        {
            _transactionLevel++;
            return true;
        }

        /// <summary>Ends the group of changes started by StartTransaction.</summary>
        public bool FinishTransaction(string presentationName)
        {
            if (_transactionLevel > 0) _transactionLevel--;
            if (_transactionLevel == 0) InvalidateViews();
            return true;
        }

        internal void OnAdded(GoObject obj)
        {
            (obj as GoLink)?.RegisterWithPorts(true);
            obj.InvalidateViews();
        }

        internal void OnRemoved(GoObject obj)
        {
            (obj as GoLink)?.RegisterWithPorts(false);
            // Removing a node removes the links at its ports.
            GoNode node = obj as GoNode;
            if (node != null)
            {
                foreach (IGoLink l in node.Links)
                {
                    GoObject lo = l.GoObject;
                    if (lo != null && lo.Document == this) Remove(lo);
                }
            }
            foreach (GoView v in Views)
                foreach (GoObject sel in v.Selection.CopyArray())
                    if (sel == obj || sel.TopLevelObject == obj) v.Selection.Remove(sel);
            InvalidateViews();
        }

        internal void AddView(GoView v)
        {
            _views.RemoveAll(w => !w.IsAlive);
            if (!Views.Contains(v)) _views.Add(new WeakReference(v));
        }

        internal void RemoveView(GoView v)
        {
            _views.RemoveAll(w => !w.IsAlive || w.Target == v);
        }

        internal IEnumerable<GoView> Views => _views.Select(w => w.Target as GoView).Where(v => v != null).ToArray();

        internal void InvalidateViews()
        {
            if (_suspendsUpdates) return;
            foreach (GoView v in Views)
                v.InvalidateDoc();
        }

        public IEnumerator<GoObject> GetEnumerator()
        {
            return Layers.SelectMany(l => l.CopyArray()).ToList().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>The selected objects of a view; adding or removing one shows or hides its handles and raises the view's selection events.</summary>
    public class GoSelection : GoCollection
    {
        private readonly List<GoObject> _handles = new List<GoObject>();

        internal GoSelection(GoView view)
        {
            View = view;
        }

        public GoView View { get; }

        /// <summary>The first selected object.</summary>
        internal GoObject Primary => Count == 0 ? null : CopyArray()[0];

        public override void Add(GoObject obj)
        {
            if (obj == null || Contains(obj)) return;
            base.Add(obj);
            (obj.SelectionObject ?? obj).AddSelectionHandles(this, obj);
            obj.InvalidateViews();
            View?.RaiseObjectGotSelection(obj);
        }

        public override bool Remove(GoObject obj)
        {
            if (!base.Remove(obj)) return false;
            RemoveHandles(obj);
            obj.InvalidateViews();
            View?.RaiseObjectLostSelection(obj);
            return true;
        }

        public override void Clear()
        {
            foreach (GoObject o in CopyArray())
                Remove(o);
        }

        /// <summary>Makes <paramref name="obj"/> the only selected object.</summary>
        internal void Select(GoObject obj)
        {
            foreach (GoObject o in CopyArray())
                if (o != obj) Remove(o);
            Add(obj);
        }

        /// <summary>Adds or removes <paramref name="obj"/>.</summary>
        internal void Toggle(GoObject obj)
        {
            if (Contains(obj)) Remove(obj);
            else Add(obj);
        }

        /// <summary>Puts a handle for <paramref name="handled"/> at <paramref name="center"/>; the id says what dragging it does.</summary>
        internal GoHandle CreateResizeHandle(GoObject handled, GoObject selectedObj, PointF center, int handleid)
        {
            if (View == null) return null;
            float side = 6 / Math.Max(0.01f, View.DocScale);
            var h = new GoHandle
            {
                HandleID = handleid,
                HandledObject = handled,
                SelectedObject = selectedObj,
            };
            h.Bounds = new RectangleF(center.X - side / 2, center.Y - side / 2, side, side);
            _handles.Add(h);
            View.AddViewObject(h);
            return h;
        }

        internal void RemoveHandles(GoObject selectedObj)
        {
            foreach (GoHandle h in _handles.OfType<GoHandle>().Where(x => x.SelectedObject == selectedObj).ToArray())
            {
                _handles.Remove(h);
                View?.RemoveViewObject(h);
            }
        }

        internal void RefreshHandles(GoObject selectedObj)
        {
            RemoveHandles(selectedObj);
            (selectedObj.SelectionObject ?? selectedObj).AddSelectionHandles(this, selectedObj);
        }
    }
}
