// Stand-in for the Northwoods GoDiagram WinForms layout library (outside code that no registry
// serves): automatic placement of a document's nodes. Written from the calls of the GUI in part 040 only.
// Three layouts work on a network of the top-level nodes of a collection and the links among
// them: a tree layout (children in rows below, or beside, their parent), a layered digraph layout
// (longest-path layers, barycentre ordering) and a force-directed layout (springs and charges).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace Northwoods.Go.Layout
{
    /// <summary>Base of the layouts: PerformLayout moves the nodes of the network (or of the whole document).</summary>
    public abstract class GoLayout
    {
        public GoDocument Document { get; set; }

        public abstract void PerformLayout();
    }

    /// <summary>The nodes and links a layout works on.</summary>
    internal sealed class LayoutGraph
    {
        public readonly List<GoObject> Nodes = new List<GoObject>();
        public readonly List<KeyValuePair<GoObject, GoObject>> Edges = new List<KeyValuePair<GoObject, GoObject>>();

        /// <summary>Takes the node objects of the collection and every link joining two of them.</summary>
        public void Add(IEnumerable<GoObject> coll, bool topLevelOnly)
        {
            if (coll == null) return;
            var links = new List<IGoLink>();
            foreach (GoObject o in coll)
            {
                if (o is IGoLink)
                {
                    links.Add((IGoLink)o);
                    continue;
                }
                if (!(o is IGoNode)) continue;
                if (topLevelOnly && !o.IsTopLevel) continue;
                if (!Nodes.Contains(o)) Nodes.Add(o);
            }
            foreach (GoObject n in Nodes)
                links.AddRange(((IGoNode)n).Links);
            var set = new HashSet<GoObject>(Nodes);
            var seen = new HashSet<IGoLink>();
            foreach (IGoLink l in links.Distinct())
            {
                GoObject a = l.FromNode?.GoObject?.TopLevelObject, b = l.ToNode?.GoObject?.TopLevelObject;
                if (a == null || b == null || a == b || !set.Contains(a) || !set.Contains(b)) continue;
                if (!seen.Add(l)) continue;
                Edges.Add(new KeyValuePair<GoObject, GoObject>(a, b));
            }
        }

        public Dictionary<GoObject, List<GoObject>> Successors()
        {
            Dictionary<GoObject, List<GoObject>> map = Nodes.ToDictionary(n => n, n => new List<GoObject>());
            foreach (KeyValuePair<GoObject, GoObject> e in Edges)
                if (!map[e.Key].Contains(e.Value)) map[e.Key].Add(e.Value);
            return map;
        }

        public PointF TopLeft()
        {
            if (Nodes.Count == 0) return PointF.Empty;
            return new PointF(Nodes.Min(n => n.Left), Nodes.Min(n => n.Top));
        }
    }

    #region Tree layout

    public enum GoLayoutTreePath
    {
        /// <summary>Links go from parent to child.</summary>
        Destination,
    }

    public enum GoLayoutTreeArrangement
    {
        /// <summary>Separate trees are placed one below the other.</summary>
        Vertical,
    }

    public enum GoLayoutTreeCompaction
    {
        None,
    }

    public enum GoLayoutTreeAlignment
    {
        /// <summary>A parent is centred over the span of its subtrees.</summary>
        CenterSubtrees,
    }

    public enum GoLayoutTreeSorting
    {
        /// <summary>Children in descending order of their text.</summary>
        Descending,
    }

    /// <summary>The settings a tree layout applies to the nodes of a tree.</summary>
    public class GoLayoutTreeNode
    {
        public float Angle { get; set; }
        public GoLayoutTreeAlignment Alignment { get; set; }
        public GoLayoutTreeSorting Sorting { get; set; }
        public GoLayoutTreeCompaction Compaction { get; set; }
        public float NodeIndent { get; set; }
        internal float NodeSpacing { get; set; } = 20;
        internal float LayerSpacing { get; set; } = 50;

        public void CopyInheritedPropertiesFrom(GoLayoutTreeNode other)
        {
            if (other == null) return;
            Angle = other.Angle;
            Alignment = other.Alignment;
            Sorting = other.Sorting;
            Compaction = other.Compaction;
            NodeIndent = other.NodeIndent;
            NodeSpacing = other.NodeSpacing;
            LayerSpacing = other.LayerSpacing;
        }
    }

    public class GoLayoutTreeNetwork
    {
        internal readonly LayoutGraph Graph = new LayoutGraph();

        public void AddNodesAndLinksFromCollection(IGoCollection coll, bool onlyTopLevel)
        {
            Graph.Add(coll, onlyTopLevel);
        }
    }

    /// <summary>Places each tree's nodes in layers growing away from the root at Angle (0 right, 90 down, 180 left, 270 up).</summary>
    public class GoLayoutTree : GoLayout
    {
        public GoLayoutTreeNetwork Network { get; set; }

        public GoLayoutTreeNode RootDefaults { get; } = new GoLayoutTreeNode();

        /// <summary>Kept for nodes on alternate layers; this layout applies RootDefaults to every layer.</summary>
        public GoLayoutTreeNode AlternateDefaults { get; } = new GoLayoutTreeNode();

        /// <summary>Whether the layout sets link spots on ports; this layout leaves ports as they are.</summary>
        public bool SetsPortSpot { get; set; } = true;

        public bool SetsChildPortSpot { get; set; } = true;

        public GoLayoutTreePath Path { get; set; }
        public GoLayoutTreeArrangement Arrangement { get; set; }

        /// <summary>Top-left corner of the first tree; when left empty the nodes' own top-left is used.</summary>
        public PointF ArrangementOrigin { get; set; }

        /// <summary>Space between separate trees.</summary>
        public SizeF ArrangementSpacing { get; set; } = new SizeF(50, 50);

        public float Angle
        {
            get { return RootDefaults.Angle; }
            set { RootDefaults.Angle = value; }
        }

        public GoLayoutTreeCompaction Compaction
        {
            get { return RootDefaults.Compaction; }
            set { RootDefaults.Compaction = value; }
        }

        public GoLayoutTreeAlignment Alignment
        {
            get { return RootDefaults.Alignment; }
            set { RootDefaults.Alignment = value; }
        }

        public float NodeIndent
        {
            get { return RootDefaults.NodeIndent; }
            set { RootDefaults.NodeIndent = value; }
        }

        public GoLayoutTreeSorting Sorting
        {
            get { return RootDefaults.Sorting; }
            set { RootDefaults.Sorting = value; }
        }

        public GoLayoutTreeNetwork CreateNetwork()
        {
            return new GoLayoutTreeNetwork();
        }

        /// <summary>
        /// Of the tree settings, this stub reads only Angle, the fixed node and layer spacings,
        /// ArrangementOrigin and ArrangementSpacing.Height. Path, Arrangement, Alignment, Sorting,
        /// Compaction and NodeIndent are never read. So children are always sorted by descending
        /// text and centred under their parent, and separate trees always stack down the page. The
        /// library's tree layout applies these settings instead.
        /// </summary>
        public override void PerformLayout()
        {
            GoLayoutTreeNetwork net = Network;
            if (net == null)
            {
                net = CreateNetwork();
                net.AddNodesAndLinksFromCollection(Document, true);
            }
            LayoutGraph g = net.Graph;
            if (g.Nodes.Count == 0) return;
            PointF origin = ArrangementOrigin != PointF.Empty ? ArrangementOrigin : g.TopLeft();

            Dictionary<GoObject, List<GoObject>> succ = g.Successors();
            var hasParent = new HashSet<GoObject>(g.Edges.Select(e => e.Value));
            var children = new Dictionary<GoObject, List<GoObject>>();
            var placed = new HashSet<GoObject>();
            var roots = new List<GoObject>();
            foreach (GoObject n in g.Nodes.Where(n => !hasParent.Contains(n)).Concat(g.Nodes))
            {
                if (placed.Contains(n)) continue;
                roots.Add(n);
                // Breadth first, so each node hangs under the nearest parent found.
                var queue = new Queue<GoObject>();
                queue.Enqueue(n);
                placed.Add(n);
                while (queue.Count > 0)
                {
                    GoObject p = queue.Dequeue();
                    var kids = new List<GoObject>();
                    foreach (GoObject c in succ[p])
                    {
                        if (!placed.Add(c)) continue;
                        kids.Add(c);
                        queue.Enqueue(c);
                    }
                    kids = kids.OrderByDescending(c => (c as GoNode)?.Text ?? string.Empty, StringComparer.CurrentCulture).ToList();
                    children[p] = kids;
                }
            }

            int quarter = ((int)Math.Round(Angle / 90) % 4 + 4) % 4;
            bool sideways = quarter % 2 == 0; // growing right or left: breadth runs down the page
            Func<GoObject, float> breadthOf = o => sideways ? o.Height : o.Width;
            Func<GoObject, float> lengthOf = o => sideways ? o.Width : o.Height;
            float nodeSpacing = RootDefaults.NodeSpacing, layerSpacing = RootDefaults.LayerSpacing;

            var span = new Dictionary<GoObject, float>();
            Func<GoObject, float> measure = null;
            measure = n =>
            {
                List<GoObject> kids = children[n];
                float sum = kids.Sum(k => measure(k)) + Math.Max(0, kids.Count - 1) * nodeSpacing;
                float s = Math.Max(breadthOf(n), sum);
                span[n] = s;
                return s;
            };

            float offset = 0;
            foreach (GoObject root in roots)
            {
                measure(root);
                // Depth positions: each layer starts after the longest node of the layer before.
                var layerLength = new List<float>();
                var depth = new Dictionary<GoObject, int>();
                var stack = new Stack<GoObject>();
                depth[root] = 0;
                stack.Push(root);
                while (stack.Count > 0)
                {
                    GoObject p = stack.Pop();
                    int d = depth[p];
                    while (layerLength.Count <= d) layerLength.Add(0);
                    layerLength[d] = Math.Max(layerLength[d], lengthOf(p));
                    foreach (GoObject c in children[p])
                    {
                        depth[c] = d + 1;
                        stack.Push(c);
                    }
                }
                var layerStart = new float[layerLength.Count];
                for (int i = 1; i < layerLength.Count; i++)
                    layerStart[i] = layerStart[i - 1] + layerLength[i - 1] + layerSpacing;
                float totalLength = layerStart[layerStart.Length - 1] + layerLength[layerLength.Count - 1];

                // Breadth positions: a parent centred over its children's span.
                var breadthPos = new Dictionary<GoObject, float>();
                Action<GoObject, float> place = null;
                place = (n, left) =>
                {
                    breadthPos[n] = left + (span[n] - breadthOf(n)) / 2;
                    List<GoObject> kids = children[n];
                    float used = kids.Sum(k => span[k]) + Math.Max(0, kids.Count - 1) * nodeSpacing;
                    float x = left + (span[n] - used) / 2;
                    foreach (GoObject k in kids)
                    {
                        place(k, x);
                        x += span[k] + nodeSpacing;
                    }
                };
                place(root, 0);

                foreach (KeyValuePair<GoObject, float> kv in breadthPos)
                {
                    GoObject n = kv.Key;
                    float b = kv.Value, l = layerStart[depth[n]];
                    float x, y;
                    switch (quarter)
                    {
                        case 1: x = b; y = l; break; // down
                        case 2: x = totalLength - l - n.Width; y = b; break; // left
                        case 3: x = b; y = totalLength - l - n.Height; break; // up
                        default: x = l; y = b; break; // right
                    }
                    n.Position = new PointF(origin.X + x, origin.Y + y + offset);
                }
                float treeHeight = sideways ? span[root] : totalLength;
                offset += treeHeight + ArrangementSpacing.Height;
            }
        }
    }

    #endregion

    #region Layered digraph layout

    public enum GoLayoutLayeredDigraphCycleRemove
    {
        /// <summary>Links found going back in a depth-first search are reversed.</summary>
        DepthFirst,
    }

    public enum GoLayoutLayeredDigraphLayering
    {
        /// <summary>Longest-path layers, then nodes pulled toward their neighbours to shorten links.</summary>
        OptimalLinkLength,
    }

    public enum GoLayoutLayeredDigraphInitIndices
    {
        /// <summary>Initial order within layers from a depth-first walk along outgoing links.</summary>
        DepthFirstOut,
    }

    public enum GoLayoutDirection
    {
        /// <summary>Links point up the page: the first layer is at the bottom.</summary>
        Up,
    }

    public class GoLayoutLayeredDigraphNetwork
    {
        internal readonly LayoutGraph Graph = new LayoutGraph();

        public void AddNodesAndLinksFromCollection(IGoCollection coll, bool onlyTopLevel)
        {
            Graph.Add(coll, onlyTopLevel);
        }
    }

    public class GoLayoutLayeredDigraph : GoLayout
    {
        public GoLayoutLayeredDigraphNetwork Network { get; set; }
        public GoLayoutLayeredDigraphCycleRemove CycleRemoveOption { get; set; }
        public GoLayoutLayeredDigraphLayering LayeringOption { get; set; }
        public GoLayoutLayeredDigraphInitIndices InitializeOption { get; set; }
        public GoLayoutDirection DirectionOption { get; set; }
        public float LayerSpacing { get; set; } = 25;
        public float ColumnSpacing { get; set; } = 25;

        public GoLayoutLayeredDigraphNetwork CreateNetwork()
        {
            return new GoLayoutLayeredDigraphNetwork();
        }

        /// <summary>
        /// CycleRemoveOption, LayeringOption, InitializeOption and DirectionOption are stored but
        /// never read here. Whatever they hold, this stub always runs the same depth-first
        /// reversal, longest-path layering and barycentre sweeps, and always puts the first layer
        /// at the bottom of the page. In the library, these options choose the algorithms and the
        /// direction of the layers.
        /// </summary>
        public override void PerformLayout()
        {
            GoLayoutLayeredDigraphNetwork net = Network;
            if (net == null)
            {
                net = CreateNetwork();
                net.AddNodesAndLinksFromCollection(Document, true);
            }
            LayoutGraph g = net.Graph;
            if (g.Nodes.Count == 0) return;
            PointF origin = g.TopLeft();

            // Cycle removal: depth first, reversing links that point back up the walk.
            Dictionary<GoObject, List<GoObject>> succ = g.Successors();
            var state = new Dictionary<GoObject, int>();
            var edges = new List<KeyValuePair<GoObject, GoObject>>();
            var dfsOrder = new List<GoObject>();
            Action<GoObject> visit = null;
            visit = n =>
            {
                state[n] = 1;
                dfsOrder.Add(n);
                foreach (GoObject m in succ[n])
                {
                    int s;
                    state.TryGetValue(m, out s);
                    if (s == 1) edges.Add(new KeyValuePair<GoObject, GoObject>(m, n));
                    else
                    {
                        edges.Add(new KeyValuePair<GoObject, GoObject>(n, m));
                        if (s == 0) visit(m);
                    }
                }
                state[n] = 2;
            };
            var hasPred = new HashSet<GoObject>(g.Edges.Select(e => e.Value));
            foreach (GoObject n in g.Nodes.Where(n => !hasPred.Contains(n)).Concat(g.Nodes))
                if (!state.ContainsKey(n)) visit(n);

            var preds = g.Nodes.ToDictionary(n => n, n => new List<GoObject>());
            var outs = g.Nodes.ToDictionary(n => n, n => new List<GoObject>());
            foreach (KeyValuePair<GoObject, GoObject> e in edges.Distinct())
            {
                preds[e.Value].Add(e.Key);
                outs[e.Key].Add(e.Value);
            }

            // Layering: longest path from the sources, then sources pulled up next to their successors.
            var layer = new Dictionary<GoObject, int>();
            Func<GoObject, int> layerOf = null;
            layerOf = n =>
            {
                int l;
                if (layer.TryGetValue(n, out l)) return l;
                layer[n] = 0;
                l = preds[n].Count == 0 ? 0 : preds[n].Max(p => layerOf(p)) + 1;
                layer[n] = l;
                return l;
            };
            foreach (GoObject n in g.Nodes) layerOf(n);
            foreach (GoObject n in g.Nodes)
                if (preds[n].Count == 0 && outs[n].Count > 0)
                    layer[n] = Math.Max(layer[n], outs[n].Min(m => layer[m]) - 1);

            int layerCount = layer.Values.Max() + 1;
            var rows = new List<List<GoObject>>();
            for (int i = 0; i < layerCount; i++) rows.Add(new List<GoObject>());
            foreach (GoObject n in dfsOrder) rows[layer[n]].Add(n);

            // Ordering: barycentre sweeps down and up.
            for (int sweep = 0; sweep < 4; sweep++)
            {
                bool down = sweep % 2 == 0;
                for (int k = 1; k < layerCount; k++)
                {
                    int i = down ? k : layerCount - 1 - k;
                    List<GoObject> fixedRow = rows[down ? i - 1 : i + 1];
                    Dictionary<GoObject, int> pos = fixedRow.Select((n, idx) => new { n, idx }).ToDictionary(x => x.n, x => x.idx);
                    List<GoObject> row = rows[i];
                    var keyed = row.Select((n, idx) =>
                    {
                        IEnumerable<GoObject> nbrs = (down ? preds[n] : outs[n]).Where(pos.ContainsKey);
                        double bc = nbrs.Any() ? nbrs.Average(m => pos[m]) : idx;
                        return new { n, bc, idx };
                    }).OrderBy(x => x.bc).ThenBy(x => x.idx).Select(x => x.n).ToList();
                    rows[i] = keyed;
                }
            }

            // Coordinates: rows centred on the widest one, the first layer at the bottom (Up).
            float[] rowWidth = rows.Select(r => r.Sum(n => n.Width) + Math.Max(0, r.Count - 1) * ColumnSpacing).ToArray();
            float[] rowHeight = rows.Select(r => r.Count == 0 ? 0 : r.Max(n => n.Height)).ToArray();
            float maxWidth = rowWidth.Max();
            float y = 0;
            var rowTop = new float[layerCount];
            for (int i = layerCount - 1; i >= 0; i--)
            {
                rowTop[i] = y;
                y += rowHeight[i] + LayerSpacing;
            }
            for (int i = 0; i < layerCount; i++)
            {
                float x = (maxWidth - rowWidth[i]) / 2;
                foreach (GoObject n in rows[i])
                {
                    n.Position = new PointF(origin.X + x, origin.Y + rowTop[i] + (rowHeight[i] - n.Height) / 2);
                    x += n.Width + ColumnSpacing;
                }
            }
        }
    }

    #endregion

    #region Force-directed layout

    public class GoLayoutForceDirectedNetwork
    {
        internal readonly LayoutGraph Graph = new LayoutGraph();

        public void AddNodesAndLinksFromCollection(IGoCollection coll, bool onlyTopLevel)
        {
            Graph.Add(coll, onlyTopLevel);
        }
    }

    /// <summary>Links act as springs, nodes repel like charges and are drawn toward the centre by their mass.</summary>
    public class GoLayoutForceDirected : GoLayout
    {
        public GoLayoutForceDirectedNetwork Network { get; set; }

        /// <summary>Whether the layout sets link spots on ports; this layout leaves ports as they are.</summary>
        public bool SetsPortSpots { get; set; } = true;

        public float DefaultSpringStiffness { get; set; } = 0.05f;
        public float DefaultSpringLength { get; set; } = 50;
        public float DefaultElectricalCharge { get; set; } = 150;
        public float DefaultGravitationalMass { get; set; }
        public int MaxIterations { get; set; } = 100;

        public GoLayoutForceDirectedNetwork CreateNetwork()
        {
            return new GoLayoutForceDirectedNetwork();
        }

        public override void PerformLayout()
        {
            GoLayoutForceDirectedNetwork net = Network;
            if (net == null)
            {
                net = CreateNetwork();
                net.AddNodesAndLinksFromCollection(Document, true);
            }
            LayoutGraph g = net.Graph;
            int count = g.Nodes.Count;
            if (count < 2) return;

            var pos = g.Nodes.Select(n => n.Center).ToArray();
            var radius = g.Nodes.Select(n => (float)Math.Sqrt(n.Width * n.Width + n.Height * n.Height) / 2).ToArray();
            Dictionary<GoObject, int> index = g.Nodes.Select((n, i) => new { n, i }).ToDictionary(x => x.n, x => x.i);
            var springs = g.Edges.Select(e => new { a = index[e.Key], b = index[e.Value] }).ToArray();

            // Nodes on the same spot would feel no direction; spread them a little first.
            var rnd = new Random(17);
            for (int i = 0; i < count; i++)
                for (int j = 0; j < i; j++)
                    if (Math.Abs(pos[i].X - pos[j].X) < 0.01 && Math.Abs(pos[i].Y - pos[j].Y) < 0.01)
                        pos[i] = new PointF(pos[i].X + (float)rnd.NextDouble() * 10, pos[i].Y + (float)rnd.NextDouble() * 10);

            float maxStep = 40;
            for (int iter = 0; iter < MaxIterations; iter++)
            {
                var force = new PointF[count];
                float cx = pos.Average(p => p.X), cy = pos.Average(p => p.Y);
                for (int i = 0; i < count; i++)
                {
                    for (int j = i + 1; j < count; j++)
                    {
                        float dx = pos[i].X - pos[j].X, dy = pos[i].Y - pos[j].Y;
                        float d = Math.Max(1, (float)Math.Sqrt(dx * dx + dy * dy) - radius[i] - radius[j] + 1);
                        float f = DefaultElectricalCharge * DefaultElectricalCharge / (d * d) / 10;
                        float len = Math.Max(0.01f, (float)Math.Sqrt(dx * dx + dy * dy));
                        force[i] = new PointF(force[i].X + f * dx / len, force[i].Y + f * dy / len);
                        force[j] = new PointF(force[j].X - f * dx / len, force[j].Y - f * dy / len);
                    }
                    if (DefaultGravitationalMass != 0)
                        force[i] = new PointF(force[i].X + (cx - pos[i].X) * DefaultGravitationalMass * 0.01f, force[i].Y + (cy - pos[i].Y) * DefaultGravitationalMass * 0.01f);
                }
                foreach (var s in springs)
                {
                    float dx = pos[s.b].X - pos[s.a].X, dy = pos[s.b].Y - pos[s.a].Y;
                    float len = Math.Max(0.01f, (float)Math.Sqrt(dx * dx + dy * dy));
                    float stretch = len - (DefaultSpringLength + radius[s.a] + radius[s.b]);
                    float f = DefaultSpringStiffness * stretch;
                    force[s.a] = new PointF(force[s.a].X + f * dx / len, force[s.a].Y + f * dy / len);
                    force[s.b] = new PointF(force[s.b].X - f * dx / len, force[s.b].Y - f * dy / len);
                }
                float moved = 0;
                for (int i = 0; i < count; i++)
                {
                    float fx = force[i].X, fy = force[i].Y;
                    float f = (float)Math.Sqrt(fx * fx + fy * fy);
                    if (f > maxStep)
                    {
                        fx = fx / f * maxStep;
                        fy = fy / f * maxStep;
                    }
                    pos[i] = new PointF(pos[i].X + fx, pos[i].Y + fy);
                    moved += Math.Abs(fx) + Math.Abs(fy);
                }
                maxStep = Math.Max(1, maxStep * 0.97f);
                if (moved < 0.05f * count) break;
            }

            for (int i = 0; i < count; i++)
                g.Nodes[i].Center = pos[i];
        }
    }

    #endregion
}
