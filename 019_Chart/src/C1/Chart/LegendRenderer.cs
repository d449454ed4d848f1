/*
 * Measures and draws a chart legend and maps clicks back to series. Items come from the chart's
 * series, or, when the chart has no series list (pie or treemap), from legend labels with a null
 * series. GetDesiredSize must run before Render, because it builds _groups (items split by legend
 * group name) and fills _legendItemHeight, and Render reuses both. Render lays out each group or
 * the whole list, draws symbols and text, and records hit rectangles for HitTest. It also counts
 * rows to size the vertical scrollbar and to skip rows above the scroll position.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Reflection;

namespace C1.Chart
{
	/// <summary>
	/// Keeps layout state between the measure pass and the render pass, so one instance serves one
	/// legend.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class LegendRenderer
	{
		private ILegend _legend;
		private IChartBase _chart;
		/// <summary>
		/// Hit rectangles in drawing order; cleared at the start of each Render, so HitTest only
		/// sees the latest drawing.
		/// </summary>
		private List<LegendItemHit> _legItemInfoList = new List<LegendItemHit>();
		/// <summary>
		/// Heights of group headers and vertically aligned items, recorded during measuring;
		/// _GetItemsScrolled walks it backwards to clamp the scroll position.
		/// </summary>
		private List<int> _legendItemHeight = new List<int>();
		/// <summary>
		/// Rows (headers and items) whose running height still fits inside the legend rectangle
		/// during Render.
		/// </summary>
		private int _count;
		/// <summary>
		/// Rows passed so far in Render, including skipped ones; compared against the scroll
		/// position to decide what is drawn.
		/// </summary>
		private int _groupCount;
		private int _itemsHeight;
		/// <summary>
		/// Last scroll index, set to _count - 1 when the scrollbar is shown and 0 when it is
		/// hidden.
		/// </summary>
		private int _height;
		private _Rect _legendRect;
		/// <summary>
		/// Rewritten by every per-group measure, so the last group measured decides whether the
		/// scrollbar is reserved.
		/// </summary>
		private bool _scrolling;
		/// <summary>
		/// Null means the legend is drawn ungrouped as one list.
		/// </summary>
		private List<LegendGroup> _groups;
		private const double GroupSpace = 10;
		/// <summary>
		/// Pairs an item's drawn bounds with its series index, or its label index when the item has
		/// no series.
		/// </summary>
		private class LegendItemHit
		{
			private _Rect _rect;
			private int _index;
			public _Rect Bounds
			{
				get { return _rect; }
				set { _rect = value; }
			}
			public int SeriesIndex
			{
				get { return _index; }
				set { _index = value; }
			}
		}
		/// <summary>
		/// One legend group; Size is filled by measuring and reused as the group's rectangle in
		/// Render.
		/// </summary>
		private class LegendGroup
		{
			public string Name;
			public _Size Size;
			public IList<ISeries> Series;
			public const double Spacing = 10;
			public LegendGroup(string name)
			{
				Name = name;
				Size = new _Size(0, 0);
				Series = new List<ISeries>();
			}
		}
		public LegendRenderer(IChartBase chart, ILegend legend) 
		{
			_chart = chart;
			_legend = legend;
		}
		/// <summary>
		/// Reports no scrollbars when the legend does not support scrolling.
		/// </summary>
		private LegendScrollBars _ScrollBars
		{
			get 
			{
				IScrollableLegend scrollable = _legend as IScrollableLegend;
				return scrollable == null ? LegendScrollBars.None : scrollable.ScrollBars;
			}
		}

		/// <summary>
		/// Falls back to 12 by 12 when the legend cannot supply a scrollbar size.
		/// </summary>
		private _Size _ScrollBarSize
		{
			get
			{
				IScrollableLegend scrollable = _legend as IScrollableLegend;
				return scrollable == null ? new _Size(12, 12) : scrollable.ScrollBarSize;
			}
		}

		public _Rect Rect
		{
			get { return _legendRect; }
		}

		/// <summary>
		/// Example: series with groups "", "A" and "A" give groups ["", "A"] with the unnamed group
		/// first. If the only group found is unnamed, _groups is reset to null and the whole list
		/// is measured without headers.
		/// </summary>
		public _Size GetDesiredSize(IRenderEngine engine, double w, double h)
		{
			IList<ISeries> series = Chart == null ? null : Chart.Series;
			_groups = null;
			_Size size = new _Size(0, 0);
			_legendItemHeight.Clear();
			_Style style;
			// avoid clipping the title
			_Size titleSize = new _Size();
			string legendTitle = _legend.Title;
			if (!string.IsNullOrEmpty(legendTitle))
			{
				_Style titleStyle = ((IStyleProvider)_legend).GetStyle("Title");
				engine.SetFont(titleStyle.Font);

				titleSize = engine.MeasureString(legendTitle);
				// The 30% padding matches the offset Render applies below the title.
				titleSize.Height *= 1.3;
			}

			if (series != null && series.Count > 0)
			{
				_groups = new List<LegendGroup>();
				LegendGroup curGroup = null;
				for (int i = 0; i < series.Count; ++i)
				{
					if (series[i].Visibility == SeriesVisibility.Visible || series[i].Visibility == SeriesVisibility.Legend)
					{
						int count = _GetItemCount(series[i]);
						_Size sz;
						for (int j = 0; j < count; ++j)
						{
							// Only items with a name or an image count, matching the filter in the
							// per-group measure.
							if (!string.IsNullOrEmpty(_GetItemName(series[i], j)) || _GetItemImageSource(series[i], j, out sz) != null)
							{
								string name = series[i].GetLegendItemGroup(j);
								curGroup = _groups.FirstOrDefault(gd => gd.Name == name);
								if (curGroup == null)
								{
									curGroup = new LegendGroup(name);
									// The unnamed group is inserted first, so ungrouped items lead
									// the legend.
									if (string.IsNullOrEmpty(name))
										_groups.Insert(0, curGroup);
									else
										_groups.Add(curGroup);
								}
								if (!curGroup.Series.Contains(series[i]))
									curGroup.Series.Add(series[i]);
							}
						}
					}
				}
				// With one group, curGroup is that group, because a group was added for the item
				// that set it.
				if (_groups.Count == 1 && string.IsNullOrEmpty(curGroup.Name))
					_groups = null;
			}
			if (_groups != null && _groups.Count >= 1)
			{
				size = new _Size(0, 0);

				Position pos = GetPosition(w, h);
				bool isVert = pos == Position.Left || pos == Position.Right;
				foreach (LegendGroup group in _groups)
				{
					// Each group is measured against the space left by earlier groups. Example:
					// vertical with h = 300 and a first group 120 high gives the second group h =
					// 180. The 10 added between groups is removed once after the loop.
					group.Size = GetDesiredSize(engine, w, h, group.Series, group.Name);
					if (isVert)
					{
						h -= group.Size.Height;
						size.Height += group.Size.Height + 10;
						size.Width = Math.Max(size.Width, group.Size.Width);
					}
					else
					{
						w -= group.Size.Width;
						size.Width += group.Size.Width + 10;
						size.Height = Math.Max(size.Height, group.Size.Height);
					}
				}
				if (isVert)
					size.Height -= 10;
				else
					size.Width -= 10;
			}

			// A zero width means there are no groups, or they measured empty. When the chart has
			// no series list, series is null and the labels path is used.
			if (size.Width == 0)
				size = GetDesiredSize(engine, w, h, series, null);

			size.Height += titleSize.Height;
			size.Width = Math.Max(size.Width, titleSize.Width);

			// Horizontal room is reserved for the scrollbar only when the last measure decided to
			// scroll.
			if (_scrolling)
				size.Width += _ScrollBarSize.Width;

			// The border is added on both sides, matching the inset Render applies to the
			// rectangle.
			style = ((IStyleProvider)_legend).GetStyle("Border");
			if (style != null && style.Stroke != null && style.StrokeThickness > 0)
			{
				size.Width += 2 * style.StrokeThickness;
				size.Height += 2 * style.StrokeThickness;
			}

			return size;
		}

		/// <summary>
		/// Stacks items in columns when vertically aligned, or in rows otherwise, and starts a new
		/// column or row when the next item would exceed h or w. Example: h = 50 with items 20 high
		/// gives 20, then 40, and the third item (60 &gt; 50) starts a new column; the total width
		/// is the sum of column widths.
		/// </summary>
		public _Size GetDesiredSize(IRenderEngine engine, double w, double h, IList<ISeries> chartSeries, string groupName)
		{
			_Style style = ((IStyleProvider)_legend).GetStyle(null);
			Position position = GetPosition(w, h);
			bool isVert = position == Position.Left || position == Position.Right;
			// In a horizontal layout with several groups, the unnamed group gets a one-space
			// header so it reserves header height like the named ones. Render makes the same
			// substitution.
			if (string.IsNullOrEmpty(groupName) && _groups != null && _groups.Count > 1 && !isVert)
				groupName = " ";

			_Size groupSz = new _Size();
			if (!string.IsNullOrEmpty(groupName))
			{
				_Style groupStyle = ((IStyleProvider)_legend).GetStyle("GroupHeader");
				engine.SetFont(groupStyle.Font);
				groupSz = engine.MeasureString(groupName);
				// The header height is padded by 10%, which is the same factor Render advances by.
				// Every header after the first entry also records the 10-unit group spacing.
				groupSz.Height *= 1.10;
				if (_legendItemHeight.Count > 0)
					_legendItemHeight.Add((int)(groupSz.Height + 10));
				else
					_legendItemHeight.Add((int)groupSz.Height);
			}

			_Size size = new _Size();
			// A null list means one pass with a null series, which reads pie or treemap labels.
			int cSeries = chartSeries == null ? 1 : chartSeries.Count;
			double hh = 0; // used for table breaks when vertically aligned
			double ww = 0;
			Orientation orient = _legend.Orientation;
			bool areVertAligned = orient == Orientation.Vertical || (orient == Orientation.Auto && (position == Position.Left || position == Position.Right));
			for (int k = 0; k < cSeries; ++k)
			{
				ISeries ser = chartSeries == null ? null : chartSeries[k];

				int itemsCount = _GetItemCount(ser);
				for (int j = 0; j < itemsCount; ++j)
				{
					SeriesVisibility visibility = _GetVisibility(ser);
					string itemName = _GetItemName(ser, j);
					string effectiveGroupName = _GetItemGroup(ser, j);
					_Size sz;
					object img = _GetItemImageSource(ser, j, out sz);

					// string.Compare treats null and empty as different, so both are normalized to
					// the group name when both are empty.
					if (string.IsNullOrEmpty(effectiveGroupName) && string.IsNullOrEmpty(groupName))
						effectiveGroupName = groupName;

					// Hidden and Plot series are left out of the legend.
					if ((string.Compare(effectiveGroupName, groupName) == 0 && visibility != SeriesVisibility.Hidden && visibility != SeriesVisibility.Plot) &&
						(!string.IsNullOrEmpty(itemName) || img != null))
					{
						engine.SetFont(style.Font);
						_Size desiredSize = _CalcLegendSize(engine, itemName, sz);

						if (areVertAligned)
						{
							// Columns break only without vertical scrollbars. With them, items
							// keep stacking past h, and the excess height turns on _scrolling
							// below.
							if (_ScrollBars != LegendScrollBars.Vertical && hh + desiredSize.Height > h)
							{
								size.Width += ww;
								ww = 0;
								if (size.Height < hh)
									size.Height = hh;
								hh = 0;
								hh += desiredSize.Height;
							}
							else
							{
								hh += desiredSize.Height;
							}
							// Item heights are recorded only for vertical alignment, where
							// scrolling applies.
							_legendItemHeight.Add((int)desiredSize.Height);

							if (ww < desiredSize.Width)
								ww = desiredSize.Width;
						}
						else
						{
							// Starts a new row. The finished row's height goes into the total, and
							// the widest row sets the width.
							if (ww + desiredSize.Width > w)
							{
								size.Height += hh;
								hh = 0;
								if (size.Width < ww)
									size.Width = ww;
								ww = 0;
								ww += desiredSize.Width;
							}
							else
							{
								ww += desiredSize.Width;
							}
							
							if (hh < desiredSize.Height)
								hh = desiredSize.Height;
						}
					}
				}
			}

			// Adds the last unfinished column or row to the total.
			if (areVertAligned)
			{
				if (size.Height < hh)
					size.Height = hh;
				size.Width += ww;
			}
			else
			{
				if (size.Width < ww)
					size.Width = ww;
				size.Height += hh;
			}
			size.Height += groupSz.Height;
			size.Width = Math.Max(size.Width, groupSz.Width);

			_scrolling = _ScrollBars == LegendScrollBars.Vertical && areVertAligned == true && size.Height > h;

			return size;
		}

		/// <summary>
		/// Draws the border and title, then either each group in its own rectangle or the whole
		/// list. Every path except Position.None updates the scrollbar and clears the clip.
		/// </summary>
		public void Render(IRenderEngine engine, Position pos, _Rect rect)
		{
			_legItemInfoList.Clear();
			// Nothing is drawn and the hit list stays empty, so HitTest returns -1.
			if (pos == Position.None)
			{
				_ShowScrollBar(false);
				return;
			}

			_Style style = ((IStyleProvider)_legend).GetStyle("Border");
			if (style != null && (style.Fill != null || style.Stroke != null))
			{
				double thickness = style.StrokeThickness;
				style.SetStroke(engine);
				engine.SetFill(style.Fill);
				// The stroke is centred half a thickness inside the rectangle; the content area is
				// then inset by the full thickness on each side.
				engine.DrawRect(rect.Left + thickness * 0.5, rect.Top + thickness * 0.5, rect.Width - thickness, rect.Height - thickness);
				if (thickness > 0)
				{
					rect.Left += thickness;
					rect.Width -= 2 * thickness;
					rect.Top += thickness;
					rect.Height -= 2 * thickness;
				}
			}
			engine.SetClipRect(rect);

			string legendTitle = _legend.Title;
			if (!string.IsNullOrEmpty(legendTitle))
			{
				_Style titleStyle = ((IStyleProvider)_legend).GetStyle("Title");
				engine.SetFont(titleStyle.Font);
				engine.SetFill(titleStyle.Stroke);
				_Size titleSize = engine.MeasureString(legendTitle);
				// The title is drawn 0.2 of its height below the top. The area then shrinks by 1.3
				// times that height, as in the measure.
				RenderUtils.RenderText(engine, legendTitle, new _Point(rect.Left + 0.5 * rect.Width, rect.Top + 0.2 * titleSize.Height), ContentAlignment.Center, ContentAlignment.Near, null, null, null, false);
				titleSize.Height *= 1.3;
				rect.Top += titleSize.Height;
				rect.Height -= titleSize.Height;
			}

			IList<ISeries> series = Chart == null ? null : Chart.Series;
			_legendRect = new _Rect(rect.Left, rect.Top, rect.Width, rect.Height);
			// These counters accumulate across all groups of one render.
			_groupCount = _count = _itemsHeight = 0;
			bool isVert = pos == Position.Left || pos == Position.Right;
			if (_groups != null && _groups.Count > 0)
			{
				foreach (LegendGroup group in _groups)
				{
					// The measured group size becomes the group rectangle; vertical legends widen
					// it to the full legend width.
					_Rect groupRect = new _Rect(rect.Left, rect.Top, group.Size.Width, group.Size.Height);
					if (isVert)
						groupRect.Width = _legendRect.Width;
					_Point pt = Render(engine, pos, groupRect, group.Series, group.Name);
					if (isVert)
					{
						// While scrolling, rows above the scroll position pull pt.Y back, so the
						// next group starts where the previous one actually ended. GroupSpace is
						// added only if that point moved below the top.
						if (_scrolling)
						{
							if (pt.Y > _legendRect.Top)
								pt.Y += GroupSpace;
							rect.Top = pt.Y;
							_itemsHeight += (int)GroupSpace;
						}
						else
							rect.Top += groupRect.Height + GroupSpace;
					}
					else
						rect.Left += groupRect.Width + GroupSpace;
				}
				_ShowScrollBar(_scrolling);
				_ResetClipRect(engine);
				return;
			}

			Render(engine, pos, rect, series, null);
			_ShowScrollBar(_scrolling);
			_ResetClipRect(engine);
		}

		/// <summary>
		/// Any exception from clearing the clip is swallowed.
		/// </summary>
		private void _ResetClipRect(IRenderEngine ren)
		{
			try
			{
				ren.SetClipRect(null);
			}
			catch
			{

			}
		}

		/// <summary>
		/// Places the scrollbar along the inner right edge with the configured width. It passes 0,
		/// the total rows passed (_groupCount) and _height.
		/// </summary>
		private void _ShowScrollBar(bool enable)
		{
			IScrollableLegend scrollable = _legend as IScrollableLegend;
			if (scrollable == null)
				return;
			_height = _count - 1;
			if (enable && _height >= 0)
			{
				double v = _ScrollBarSize.Width;
				scrollable.ShowScrollBar(new _Rect(_legendRect.Right - v, _legendRect.Top, v, _legendRect.Height),
					0, _groupCount, _height);
			}
			else
			{
				_height = 0;
				scrollable.HideScrollBar();
			}
		}

		/// <summary>
		/// Only scrollable legends whose orientation is not horizontal read the scroll position. A
		/// position beyond Count - _height + 1 is recomputed by summing heights from the end until
		/// they fill the legend, then adding 2. Example: heights [20,20,20,20,20] with a legend 50
		/// high reach 60 at index 2, which gives 4. If they never fill it, the result is -1, and
		/// every row is drawn.
		/// </summary>
		private int _GetItemsScrolled()
		{
			int scrolled = _legend is IScrollableLegend && _legend.Orientation != Orientation.Horizontal ? ((IScrollableLegend)_legend).ScrollPosition : 0;

			if (scrolled > _legendItemHeight.Count - _height + 1)
			{
				int height = 0;
				scrolled = _legendItemHeight.Count - 1;
				for (; scrolled >= 0; scrolled--)
				{
					height += _legendItemHeight[scrolled];
					if (height >= _legendRect.Height)
					{
						scrolled += 2;
						break;
					}
				}
			}
			return scrolled;
		}

		/// <summary>
		/// Draws one group's header and items inside rect and returns the point after the last
		/// item, which the caller uses when scrolling.
		/// </summary>
		public _Point Render(IRenderEngine engine, Position pos, _Rect rect, IList<ISeries> chartSeries, string groupName)
		{
			_Style style = ((IStyleProvider)_legend).GetStyle(null);
			_Point prevPt = new _Point(rect.Left, rect.Top);
			bool isVert = pos == Position.Left || pos == Position.Right;
			if (string.IsNullOrEmpty(groupName) && _groups != null && _groups.Count > 1 && !isVert)
				groupName = " ";
			int itemsScrolled = _GetItemsScrolled();

			if (!string.IsNullOrEmpty(groupName))
			{
				_Style groupStyle = ((IStyleProvider)_legend).GetStyle("GroupHeader");
				engine.SetFont(groupStyle.Font);
				object fill = groupStyle.Stroke;
				// The header is drawn at half opacity when no series in the group is fully
				// Visible.
				if (chartSeries.FirstOrDefault(cs => cs.Visibility == SeriesVisibility.Visible) == null)
					engine.SetFill(engine.SetOpacity(fill, 0.5));
				else
					engine.SetFill(fill);
				_Size size = engine.MeasureString(groupName);

				// The header is drawn and advances the layout only once its row index reaches the
				// scroll position; it is counted either way.
				if (_groupCount >= itemsScrolled)
				{
					RenderUtils.RenderText(engine, groupName, new _Point(rect.Left + (0.5 * rect.Width), rect.Top), ContentAlignment.Center, ContentAlignment.Near, null, null, null, false);
					prevPt.Y += size.Height * 1.1;
				}

				_itemsHeight += (int)(size.Height * 1.1);
				// A row counts toward the scrollbar only while the running height fits the legend.
				if (_itemsHeight <= _legendRect.Height)
					_count++;
				_groupCount++;
			}

			int cSeries = chartSeries == null ? 1 : chartSeries.Count;
			_Point pt = prevPt.Clone();
			double hh = 0;
			double ww = 0;
			Orientation orient = _legend.Orientation;
			bool areVertAligned = orient == Orientation.Vertical || (orient == Orientation.Auto && (pos == Position.Left || pos == Position.Right));
			bool reversed = _chart.Legend.Reversed;
			// Reversing walks the series backwards. Pie and treemap have a single null series, so
			// their items are reversed through jj instead.
			bool swapAxes = reversed && (PieChart != null || TreeMap != null);
			for (int k = reversed ? cSeries - 1 : 0; reversed ? 0 <= k : k < cSeries; k = reversed ? k - 1 : k + 1)
			{
				ISeries ser = chartSeries == null ? null : chartSeries[k];

				int itemsCount = _GetItemCount(ser);
				SeriesVisibility visibility = _GetVisibility(ser);

				for (int j = 0; j < itemsCount; ++j)
				{
					int jj = swapAxes ? itemsCount - j - 1 : j;
					string itemName = _GetItemName(ser, jj);
					string effectiveGroupName = _GetItemGroup(ser, jj);
					_Size sz;
					object img = _GetItemImageSource(ser, jj, out sz);

					if (string.IsNullOrEmpty(effectiveGroupName) && string.IsNullOrEmpty(groupName))
						effectiveGroupName = groupName;

					if ((string.Compare(effectiveGroupName, groupName) == 0 && visibility != SeriesVisibility.Hidden && visibility != SeriesVisibility.Plot) && 
						(!string.IsNullOrEmpty(itemName) || img != null))
					{
						engine.SetFont(style.Font);
						_Size desiredSize = _CalcLegendSize(engine, itemName, sz);

						if (areVertAligned)
						{
							// A new column starts when the item would pass the rectangle's bottom
							// by more than 1 pixel, but only without vertical scrollbars.
							if (_ScrollBars != LegendScrollBars.Vertical && pt.Y + desiredSize.Height - (prevPt.Y + rect.Height) > 1)
							{
								pt.Y = prevPt.Y;
								pt.X += ww;
								ww = 0;
							}
						}
						else
						{
							if (pt.X + desiredSize.Width - (prevPt.X + rect.Width) > 1)
							{
								pt.X = prevPt.X;
								pt.Y += hh;
								hh = 0;
							}
						}

						_Rect newRect = new _Rect(pt.X, pt.Y, desiredSize.Width, desiredSize.Height);
						bool paintItem = true;
						if (visibility == SeriesVisibility.Legend || visibility == SeriesVisibility.Visible)
						{
							if (areVertAligned)
							{
								// Rows above the scroll position are not drawn, and pt.Y is pulled
								// back so the next row takes their place. Rows that pass the
								// legend bottom by more than 1 pixel are counted but not drawn.
								if (_groupCount >= itemsScrolled)
								{
									if (newRect.Bottom <= _legendRect.Bottom + 1)
										_RenderLegendItem(engine, ser, jj, newRect);
								}
								else
								{
									paintItem = false;
									pt.Y -= desiredSize.Height;
								}

								_itemsHeight += (int)desiredSize.Height;
								if (_itemsHeight <= _legendRect.Height)
									_count++;
								_groupCount++;
							}
							else
								_RenderLegendItem(engine, ser, jj, newRect);
						}
						if (paintItem)
							_legItemInfoList.Add(new LegendItemHit { Bounds = newRect, SeriesIndex = ser == null ? jj : Chart.Series.IndexOf(ser) });

						if (areVertAligned)
						{
							pt.Y += desiredSize.Height;
							if (ww < desiredSize.Width)
								ww = desiredSize.Width;
						}
						else
						{
							pt.X += desiredSize.Width;
							if (hh < desiredSize.Height)
								hh = desiredSize.Height;
						}
					}
				}
				// The fill is cleared after each series so later drawing does not inherit it.
				engine.SetFill(null);
			}
			return pt;
		}

		/// <summary>
		/// Auto puts the legend at the bottom of a tall area and on the right otherwise; for
		/// example w = 400 and h = 600 give Bottom.
		/// </summary>
		public Position GetPosition(double w, double h)
		{
			return _legend.Position == Position.Auto ?
				w < h ? Position.Bottom : Position.Right :
				_legend.Position;
		}

		private const double PreciseItemSize = 10;
		private const double BorderSpace = 4;

		/// <summary>
		/// Returns the index of the first recorded rectangle containing the point, or -1.
		/// </summary>
		public int HitTest(_Point pt)
		{
			List<LegendItemHit> infos = _legItemInfoList;
			for (int i = 0; i < _legItemInfoList.Count; i++)
			{
				LegendItemHit info = infos[i];
				if (info != null && info.Bounds.Contains(pt.X, pt.Y))
					return info.SeriesIndex;
			}
			return -1;
		}

		#region Internal

		protected IChart Chart
		{
			get { return _chart as IChart; }
		}
		
		private IPieChart PieChart
		{
			get { return _chart as IPieChart; }
		}

		private ITreeMap TreeMap
		{
			get { return _chart as ITreeMap; }
		}

		/// <summary>
		/// A funnel is detected from the first series' type, or from the chart type when that
		/// series has none or there are no series.
		/// </summary>
		private bool _ChartIsFunnel
		{
			get
			{
				if (Chart.Series.Count == 0)
					return Chart.ChartType == ChartType.Funnel;

				if (Chart.Series[0].ChartType == ChartType.Funnel)
					return true;

				if (Chart.Series[0].ChartType == null && Chart.ChartType == ChartType.Funnel)
					return true;

				return false;
			}
		}

		/// <summary>
		/// A funnel shows one item per X value, or per Y value of the series, or 1 when neither
		/// exists. Otherwise the series reports its own count, or the pie or treemap label count is
		/// used when there is no series.
		/// </summary>
		private int _GetItemCount(ISeries ser)
		{
			if (ser != null)
			{
				if (_ChartIsFunnel)
				{
					List<object> xvalues = Chart.GetXItems();
					if (xvalues != null)
						return xvalues.Count;

					double[] yvalues = ser.GetValues(0);
					return yvalues == null ? 1 : yvalues.Length;
				}
				return ser.GetLegendItemLength();
			}
			if (PieChart != null)
			{
				string[] labels = PieChart.GetLegendLabels();
				return labels == null ? 0 : labels.Length;
			}
			if (TreeMap != null)
			{
				string[] labels = TreeMap.GetLegendLabels();
				return labels == null ? 0 : labels.Length;
			}
			return 0;
		}

		/// <summary>
		/// A funnel names items by X value, or by the item's X binding read from a DataRowView
		/// column or a property found through reflection. If neither yields a value, it uses the
		/// series name.
		/// </summary>
		private string _GetItemName(ISeries ser, int j)
		{
			if (ser != null)
			{
				if (_ChartIsFunnel)
				{
					List<object> xvalues = Chart.GetXItems();
					if (xvalues != null)
						return xvalues[j].ToString();

					object itm = ser.GetItem(j);
					object val = null;
					DataRowView rowView = itm as DataRowView;
					if (rowView != null)
					{
						try
						{
							val = rowView[ser.BindingX];
						}
						catch
						{
							val = null;
						}
					}
					else if (itm != null)
					{
						PropertyInfo pi = itm.GetType().GetProperty(ser.BindingX);
						if (pi != null)
							val = pi.GetValue(itm, null);
					}
					if (val != null)
						return val.ToString();
					else
						return ser.Name;
				}
				return ser.GetLegendItemName(j);
			}
			if (PieChart != null)
				return PieChart.GetLegendLabels()[j];
			if (TreeMap != null)
				return TreeMap.GetLegendLabels()[j];
			return null;
		}

		private string _GetItemGroup(ISeries ser, int j)
		{
			if (ser != null)
				return ser.GetLegendItemGroup(j);
			return null;
		}

		/// <summary>
		/// Starts from the default 10 by 10 size, passed by ref so the series can change it. A null
		/// series has no image.
		/// </summary>
		private object _GetItemImageSource(ISeries ser, int j, out _Size size)
		{
			size = new _Size(PreciseItemSize, PreciseItemSize);
			if (ser != null)
				return ser.GetLegendItemImageSource(j, ref size);
			return null;
		}

		/// <summary>
		/// Symbol types with SymbolSize 0 fall back to a plain line. Without an IChart, items draw
		/// as Column rectangles.
		/// </summary>
		protected virtual ChartType GetItemChartType(ISeries ser)
		{
			IChart _chart = Chart;
			if (_chart != null)
			{
				ChartType ct = ser.ChartType ?? _chart.ChartType;
				if (ser.SymbolSize == 0 && (ct == ChartType.LineSymbols || ct == ChartType.SplineSymbols || ct == ChartType.StepSymbols))
					ct = ChartType.Line;
				return ct;
			}
			return ChartType.Column;
		}

		/// <summary>
		/// Resolves the item style. A funnel uses the series style with a palette fill per point.
		/// The selected series is combined with the Selected theme. In a pie, the selected point
		/// (for a sunburst, its root) takes the Selected style outright.
		/// </summary>
		private _Style _GetItemStyle(ISeries ser, int j)
		{
			_Style style = null;
			IChart chart = Chart;
			if (chart != null)
			{
				style = _ChartIsFunnel ? ((IStyleProvider)ser).GetStyle(null) : ser.GetLegendItemStyle(j);
				if (_ChartIsFunnel)
				{
					if (style != null && style.Fill == null)
						style.Fill = Chart.GetColor(j);
					j = 0;
				}
				if (chart.SelectionMode == ChartSelectionMode.Series && !(ser is IWaterfall) && ser == chart.SelectedSeries)
				{
					_Style theme = ((IStyleProvider)_chart).GetStyle("Selected");
					if (theme != null)
						style = theme.Combine(style);
				}
			}
			else
			{
				IPieChart pieChart = _chart as IPieChart;
				if (pieChart != null)
				{
					int selIdx = pieChart.SelectedIndex;
					ISunburst sunBurst = pieChart as ISunburst;
					if (sunBurst != null)
					{
						TreeItem group = sunBurst.GetTreeItem(selIdx);
						selIdx = group == null ? -1 : group.RootIndex;
					}

					if (pieChart.SelectionMode == ChartSelectionMode.Point && j == selIdx)
					{
						_Style theme = ((IStyleProvider)_chart).GetStyle("Selected");
						if (theme != null)
							style = theme;
					}
				}
			}
			if (style == null)
				style = new _Style() { StrokeThickness = 1 };
			// A missing fill comes from the palette by point index (no IChart) or by series index.
			// The stroke copies the fill before the fill is made 70% opaque, unless the
			// CustomPalette metric is nonzero.
			if (style.Fill == null)
			{
				if (chart == null)
					style.Fill = _chart.GetColor(j);
				else
				{
					int jSeries = chart.Series.IndexOf(ser);
					style.Fill = chart.GetColor(jSeries);
				}
				if (style.Stroke == null)
					style.Stroke = style.Fill;
				IMetricProvider p = _chart as IMetricProvider;
				if (p == null || p.GetMetric("CustomPalette") == 0)
					style.Fill = RenderUtils.SetOpacity(style.Fill, 0.7);  
			}
			return style;
		}

		private SeriesVisibility _GetVisibility(ISeries ser)
		{
			return ser == null ? SeriesVisibility.Visible : ser.Visibility;
		}

		private SymbolMarker _GetSymbol(ISeries ser)
		{
			return ser == null ? SymbolMarker.Box : ser.SymbolMarker;
		}

		private _Size _CalcLegendSize(IRenderEngine engine, string itemName)
		{
			_Size itm = new _Size(PreciseItemSize, PreciseItemSize);
			return _CalcLegendSize(engine, itemName, itm);
		}

		/// <summary>
		/// Width is symbol + text + 3 × 4 (left pad, gap, right pad), and height is the larger of
		/// symbol and text + 8. Example: a 10 by 10 symbol with 50 by 14 text gives 72 by 22.
		/// </summary>
		private _Size _CalcLegendSize(IRenderEngine engine, string itemName, _Size res)
		{
			if (!string.IsNullOrEmpty(itemName))
			{
				_Size itm;
				// No wrapping, or an ItemMaxWidth of 0, measures plain text. Truncate clamps the
				// width to ItemMaxWidth; any other mode wraps to that width with unlimited height.
				if (_legend.TextWrapping == TextWrapping.NoWrap || _legend.ItemMaxWidth == 0)
					itm = engine.MeasureString(itemName);
				else if (_legend.TextWrapping == TextWrapping.Truncate)
				{
					itm = engine.MeasureString(itemName);
					itm.Width = Math.Min(itm.Width, (double)_legend.ItemMaxWidth);
				}
				else
					itm = engine.MeasureString(itemName, new _Size(_legend.ItemMaxWidth, double.PositiveInfinity));

				res.Width += itm.Width;
				if (res.Height < itm.Height)
					res.Height = itm.Height;
			}
			res.Width += 3 * BorderSpace;
			res.Height += 2 * BorderSpace;
			return res;
		}

		/// <summary>
		/// Draws the symbol or image at the left pad, vertically centred, then the text after the
		/// symbol plus twice the pad.
		/// </summary>
		private void _RenderLegendItem(IRenderEngine engine, ISeries ser, int j, _Rect layout)
		{
			// draw the item
			ChartType ct = GetItemChartType(ser);
			if (ser is ILegendItemsProvider)
				ct = ((ILegendItemsProvider)ser).GetChartType(j);
			engine.SetStrokeThickness(1);
			double left = BorderSpace;
			_Style legendStyle = ((IStyleProvider)_legend).GetStyle(null);
			_Style style = _GetItemStyle(ser, j);
			object fill = style.Fill;
			object stroke = style.Stroke;
			object legendStroke = legendStyle.Stroke;
			// Legend-only series draw the symbol and the text at half opacity.
			if (_GetVisibility(ser) == SeriesVisibility.Legend)
			{
				fill = engine.SetOpacity(fill, 0.5);
				stroke = engine.SetOpacity(stroke, 0.5);
				legendStroke = engine.SetOpacity(legendStroke, 0.5);
			}
			engine.SetFill(fill);
			engine.SetStroke(stroke);
			engine.SetStrokeThickness(1);
			engine.SetStrokePattern(style.StrokePattern);

			// try to draw image, fallback on default if no image is set
			_Size sz;
			object img = _GetItemImageSource(ser, j, out sz);
			
			// symbol position and size
			double yc = layout.Top + 0.5 * layout.Height;
			double symbWidth = sz.Width;
			double symbHeight = sz.Height;

			if (img != null)
			{
				engine.DrawImage(img, layout.Left + left, yc - 0.5 * symbHeight, symbWidth, symbHeight);
			}
			else
			{
				// Chart types not listed draw no symbol, only text.
				switch (ct)
				{
					case ChartType.Area:
					case ChartType.SplineArea:
					case ChartType.StepArea:
						engine.DrawRect(layout.Left + left, yc - 0.5 * symbHeight, symbWidth, symbHeight);
						break;
					case ChartType.Column:
					case ChartType.Bar:
					case ChartType.Funnel:
					case ChartType.Histogram:
					case ChartType.RangedHistogram:
						engine.DrawRect(layout.Left + left, yc - 0.5 * symbHeight, symbWidth, symbHeight);
						break;
					case ChartType.Scatter:
					case ChartType.Bubble:
						// Markers take 60% of the smaller symbol side and are centred in the
						// symbol box.
						double symbSz = 0.6 * symbWidth;
						double sz2 = 0.6 * symbHeight;
						SymbolMarker sym = _GetSymbol(ser);
						_SetWireframeMode(engine, sym);
						RenderUtils.DrawSymbol(engine, layout.Left + 0.5 * symbWidth + left, yc, Math.Min(symbSz, sz2), sym);
						break;
					case ChartType.Line:
					case ChartType.Spline:
					case ChartType.Step:
						// make sure we don't cover the entire area
						engine.SetStrokeThickness(style.StrokeThickness < PreciseItemSize ? style.StrokeThickness : PreciseItemSize);
						engine.DrawLine(layout.Left + left, yc, layout.Left + symbWidth + left, yc);
						break;
					case ChartType.LineSymbols:
					case ChartType.SplineSymbols:
					case ChartType.StepSymbols:
						symbSz = 0.6 * symbWidth;
						sz2 = 0.6 * symbHeight;
						sym = _GetSymbol(ser);
						_SetWireframeMode(engine, sym);
						RenderUtils.DrawSymbol(engine, layout.Left + 0.5 * symbWidth + left, yc, Math.Min(symbSz, sz2), sym);
						engine.SetStrokeThickness(style.StrokeThickness < PreciseItemSize ? style.StrokeThickness : PreciseItemSize);
						engine.DrawLine(layout.Left + left, yc, layout.Left + symbWidth + left, yc);
						break;
					case ChartType.Candlestick:
						engine.DrawRect(layout.Left + left, yc - 0.5 * symbHeight, symbWidth, symbHeight);
						break;
					case ChartType.HighLowOpenClose:
						engine.SetStrokeThickness(style.StrokeThickness < PreciseItemSize ? style.StrokeThickness : PreciseItemSize);
						engine.DrawLine(layout.Left + left, yc, layout.Left + symbWidth + left, yc);
						break;
				}
			}

			string itemName = _GetItemName(ser, j);
			if (!string.IsNullOrEmpty(itemName))
			{
				engine.SetFill(legendStroke);
				if (_legend.TextWrapping == TextWrapping.NoWrap || _legend.ItemMaxWidth == 0)
					RenderUtils.RenderText(engine, itemName, new _Point(layout.Left + symbWidth + 2 * left, yc), ContentAlignment.Near, ContentAlignment.Center, null, null, null, false);
				else
				{
					// Wrapped text starts half the height of a one-character item below the top.
					// Truncate limits the text box to one line.
					_Size size = _CalcLegendSize(engine, "0", sz);
					_Rect txtLayout = new _Rect(layout.Left + symbWidth + 2 * left, layout.Top + size.Height * 0.5, _legend.ItemMaxWidth, layout.Height);
					if (_legend.TextWrapping == TextWrapping.Truncate)
						txtLayout.Height = engine.MeasureString("0").Height;
					RenderUtils.RenderText(engine, itemName, txtLayout, ContentAlignment.Near, ContentAlignment.Center, null, null, null, _legend.TextWrapping);
				}
			}
		}

		/// <summary>
		/// Open markers are drawn as outlines by clearing the fill.
		/// </summary>
		private void _SetWireframeMode(IRenderEngine engine, SymbolMarker marker)
		{
			if (marker == SymbolMarker.Circle || marker == SymbolMarker.OpenTri ||
				marker == SymbolMarker.OpenInvertedTri || marker == SymbolMarker.Square || marker == SymbolMarker.OpenDiamond)
				engine.SetFill(null);
		}
		#endregion
	}
}
