/*
 * Computes item rectangles for the treemap layouts. Squarified, Horizontal and Vertical each give
 * an item an area proportional to its Value out of sum and write it into the item's Rect. All
 * three pass strips of weighted items to Layoutcol, which places one strip along an edge of the
 * remaining bounds and returns what is left. Squarified grows each strip with Layoutrow for as
 * long as Worst reports a better aspect ratio. GetObservableCollections separately walks the data
 * through ChildItemsPath to collect nested collections that raise change notifications.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;


namespace C1.Chart
{
    /// <exclude/>
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
    public class TreeMapUtils
    {
        /// <summary>
        /// Pairs a node with its pixel area, scaled from its value.
        /// </summary>
        private class WeightedItem
        {
            private TreeMapItem _item;
            private double _area;

            public WeightedItem(TreeMapItem item, double area)
            {
                this.Item = item;
                this.Area = area;
            }

            public TreeMapItem Item
            {
                get { return _item; }
                set { _item = value; }
            }

            public double Area
            {
                get { return _area; }
                set { _area = value; }
            }
        }

        /// <exclude/>
        public static void Squarified(List<TreeMapItem> items, _Rect rect, double sum)
        {
            // Works on a copy because Layoutrow removes items as it places them; items must be
            // non-empty and sum must be positive.
            List<TreeMapItem> _items = new List<TreeMapItem>();
            _items.AddRange(items);
            _Rect bounds = rect;
            // Pixels per unit of value: a 200×100 rect with sum 10 gives 2000, so a value of 3
            // gets 6000 square pixels.
            double _area = (bounds.Width * bounds.Height) / sum;

            do
            {
                List<WeightedItem> rows = Layoutrow(_items, bounds, _area);
                // The strip goes along the shorter side: a wide area gets a column at its left,
                // and a tall one gets a row at its top.
                bounds = Layoutcol(rect, rows, bounds, bounds.Width > bounds.Height);
            } while (_items.Count > 0);
        }

        /// <exclude/>
        public static void Horizontal(List<TreeMapItem> items, _Rect rect, double sum)
        {
            // Each item becomes a full-width band, stacked top to bottom. In a 200×100 rect with
            // sum 10, a value of 5 gets area 10000 and a band 50 high.
            _Rect bounds = rect;

            items.ForEach(v =>
                        {
                            List<WeightedItem> rows = new List<WeightedItem>();
                            rows.Add(new WeightedItem(v, v.Value * rect.Width * rect.Height / sum));
                            bounds = Layoutcol(rect, rows, bounds, false);
                        });
        }

        /// <exclude/>
        public static void Vertical(List<TreeMapItem> items, _Rect rect, double sum)
        {
            // Each item becomes a full-height column, placed left to right.
            _Rect bounds = rect;

            items.ForEach(v =>
                        {
                            List<WeightedItem> rows = new List<WeightedItem>();
                            rows.Add(new WeightedItem(v, v.Value * rect.Width * rect.Height / sum));
                            bounds = Layoutcol(rect, rows, bounds, true);
                        });
        }

        /// <summary>
        /// Returns the shorter side, which Layoutrow uses as the strip length for Worst.
        /// </summary>
        private static double Max(_Rect r)
        {
            return Math.Min(r.Width, r.Height);
        }

        /// <exclude/>
        private static WeightedItem CreateRow(TreeMapItem node, _Rect bounds, double area)
        {
            double newArea = area * node.Value;
            return new WeightedItem(node, newArea);
        }

        /// <summary>
        /// Takes the first item, then keeps adding the next one while the strip's worst aspect
        /// ratio strictly drops, removing each taken item from items. It stops at the first item
        /// that would not improve the ratio.
        /// </summary>
        private static List<WeightedItem> Layoutrow(List<TreeMapItem> items, _Rect bounds, double area)
        {
            TreeMapItem node = items[0];
            items.RemoveAt(0);
            List<WeightedItem> rows = new List<WeightedItem>(), bestrow = new List<WeightedItem>();
            double len = Max(bounds);

            WeightedItem row = CreateRow(node, bounds, area);
            rows.Add(row);
            bestrow.Add(row);

            if (items.Count > 0)
            {
                do
                {
                    bestrow.Add(CreateRow(items[0], bounds, area));
                    if (Worst(rows, len) > Worst(bestrow, len))
                    {
                        rows.Clear();
                        rows.AddRange(bestrow);
                        items.RemoveAt(0);
                    }
                    else
                        break;

                } while (items.Count > 0);
            }

            return rows;
        }

        /// <exclude/>
        private static _Rect Layoutcol(_Rect rect, List<WeightedItem> items, _Rect bounds, bool v)
        {
            // With v, the strip is a column of width area / height at the left of bounds;
            // otherwise it is a row of height area / width at the top. The thickness is clamped to
            // the space left, and the last item takes the rest of the strip length so rounding
            // leaves no gap.
            double h;
            List<WeightedItem> child = items;
            double x = bounds.Left;
            double y = bounds.Top;
            double mx = x + bounds.Width;
            double my = y + bounds.Height;
            double area = Sum(child);

            if (v)
            {
                h = bounds.Height == 0 ? 0 : area / bounds.Height;

                if (x + h >= mx)
                {
                    h = mx - x;
                }

                child.ForEach(item =>
                    {
                        double w = h == 0 ? 0 : item.Area / h;
                        if ((y + w > my) || (child.IndexOf(item) == (child.Count - 1)))
                        {
                            w = my - y;
                        }

                        // Here h is the column width and w is the item's height.
                        _Rect rc = new _Rect(x, y, h, w);

                        item.Item.Rect = rc;

                        y += w;
                    });

                // The consumed strip is cut from the bounds that are returned.
                bounds.Left += h;
                bounds.Width -= h;
            }
            else
            {
                h = bounds.Width == 0 ? 0 : area / bounds.Width;

                if (y + h >= my)
                {
                    var ratio = my - y;
                    h = ratio;
                }

                child.ForEach(item =>
                    {
                        double w = h == 0 ? 0 : item.Area / h;
                        if ((x + w > mx) || (child.IndexOf(item) == (child.Count - 1)))
                        {
                            w = mx - x;
                        }

                        _Rect iRect = new _Rect(x, y, w, h);
                        item.Item.Rect = iRect;
                        x += w;
                    });

                bounds.Top += h;
                bounds.Height -= h;
            }

            return bounds;
        }

        /// <exclude/>
        private static double Sum(List<WeightedItem> items)
        {
            double sum = 0;
            int c = items.Count;
            for (int i = 0; i < c; i++)
            {
                sum += items[i].Area;
            }
            return sum;
        }

        /// <exclude/>
        private static double Worst(List<WeightedItem> r, double w)
        {
            // Worst aspect ratio of a strip of length w: max(w²·rmax/s², s²/(w²·rmin)), where s is
            // the total area. With w 10, one area of 40 gives 2.5 (a 10×4 cell), while two areas
            // of 40 give 1.6 (5×8 cells), so Layoutrow keeps both.
            double rmax, rmin, rmax1;
            double max;
            double s = Sum(r);
            rmin = rmax = r[0].Area;
            rmax1 = s * s;

            double w1 = w * w;

            r.ForEach(item =>
                        {
                            if (item.Area > rmax)
                                rmax = item.Area;
                            else if (item.Area < rmin)
                                rmin = item.Area;
                        });

            max = Math.Max(w1 * rmax / rmax1, rmax1 / (w1 * rmin));
            return max;
        }

        /// <summary>
        /// Gets observable collections to which we should attach CollectionChanged event handler.
        /// </summary>
        /// <param name="treeMap">TreeMap instance.</param>
        /// <returns></returns>
        public static List<INotifyCollectionChanged> GetObservableCollections(ITreeMap treeMap)
        {
            // Returns null when there are no items or no child path.
            if (treeMap.Items == null || string.IsNullOrEmpty(treeMap.ChildItemsPath))
                return null;

            var collections = new List<INotifyCollectionChanged>();

            // get all observable collections from items property via binding path
            var paths = treeMap.ChildItemsPath.Split(new char[] {','});

            foreach (var item in treeMap.Items)
            {
                GetObservableCollections(item, paths, collections);
            }

            return collections;
        }

        private static void GetObservableCollections(object item, string[] paths, List<INotifyCollectionChanged> collections)
        {
            if (paths == null || paths.Length == 0)
                return;

            // Each value found along the path is collected if it raises change notifications, and
            // descended into if it is enumerable.
            object value = DataUtils.GetValue(item, paths[0]);
            var notifyCollection = value as INotifyCollectionChanged;
            if (notifyCollection != null)
                collections.Add(notifyCollection);

            var collection = value as System.Collections.IEnumerable;
            if (collection != null)
            {
                // Paths are comma-separated, one per nesting level, and the last one is reused for
                // all deeper levels: "A,B" reads A at the top and B at every level below.
                var childPaths = paths.Length > 1 ? paths.Skip(1).ToArray() : paths;
                foreach (var child in collection)
                {
                    GetObservableCollections(child, childPaths, collections);
                }
            }
        }        
    }
}
