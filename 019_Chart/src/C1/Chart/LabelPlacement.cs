using System;
using System.Collections.Generic;

namespace C1.Chart
{
	/// <summary>
	/// Places the data labels of a Cartesian chart whose label position is Auto: each label takes
	/// the first of the places above, right of, below and left of its point that stays in the
	/// plot area and clear of the labels placed before it.
	/// </summary>
	internal class AutoPositionLabelRenderer
	{
		private const double Margin = 2;

		/// <summary>
		/// Sets the bounds of the labels; their size comes in their bounds. With more labels than
		/// maxAutoLabels every label is simply put above its point.
		/// </summary>
		public void Render(IRenderEngine engine, List<LabelItem> labels, _Rect plotRect, int maxAutoLabels)
		{
			var placed = new List<_Rect>();
			bool simple = maxAutoLabels > 0 && labels.Count > maxAutoLabels;
			foreach (var label in labels)
			{
				if (!label.Bounds.HasValue)
					continue;
				var size = label.Bounds.Value;
				var a = label.Anchor;
				var candidates = new[]
				{
					new _Rect(a.X - 0.5 * size.Width, a.Y - Margin - size.Height, size.Width, size.Height),
					new _Rect(a.X + Margin, a.Y - 0.5 * size.Height, size.Width, size.Height),
					new _Rect(a.X - 0.5 * size.Width, a.Y + Margin, size.Width, size.Height),
					new _Rect(a.X - Margin - size.Width, a.Y - 0.5 * size.Height, size.Width, size.Height)
				};
				var edges = new[]
				{
					new _Point(a.X, a.Y - Margin),
					new _Point(a.X + Margin, a.Y),
					new _Point(a.X, a.Y + Margin),
					new _Point(a.X - Margin, a.Y)
				};

				int choice = 0;
				if (!simple)
				{
					choice = -1;
					for (int i = 0; i < candidates.Length && choice < 0; i++)
					{
						if (Inside(candidates[i], plotRect) && Free(candidates[i], placed))
							choice = i;
					}
					// When no place is free the label goes above its point; the overlapping
					// options may hide it later.
					if (choice < 0)
						choice = 0;
				}
				label.Bounds = candidates[choice];
				label.LabelPoint = edges[choice];
				placed.Add(candidates[choice]);
			}
		}

		private static bool Inside(_Rect r, _Rect plot)
		{
			return r.Left >= plot.Left && r.Right <= plot.Right && r.Top >= plot.Top && r.Bottom <= plot.Bottom;
		}

		private static bool Free(_Rect r, List<_Rect> placed)
		{
			foreach (var p in placed)
			{
				if (p.Intersect(r))
					return false;
			}
			return true;
		}
	}

	/// <summary>
	/// Places the labels of a pie around it: each label moves out just beyond the pie, then
	/// overlapping labels are pushed up or down, away from each other, within the bounds.
	/// </summary>
	internal class LabelLayouter
	{
		private readonly double _radius;

		public LabelLayouter(double radius)
		{
			_radius = radius;
		}

		/// <summary>
		/// Moves the labels, at most iter rounds, until none overlaps another; the larger slices
		/// come first in the list and keep their places.
		/// </summary>
		public void Reposition(IRenderEngine engine, List<LabelItem> items, _Rect bounds, int iter)
		{
			var center = bounds.Center;
			// Each label first moves out along the direction of its point, just clear of the pie.
			foreach (var item in items)
			{
				if (!item.Bounds.HasValue)
					continue;
				var r = item.Bounds.Value;
				double dx = item.Anchor.X - center.X, dy = item.Anchor.Y - center.Y;
				double len = Math.Sqrt(dx * dx + dy * dy);
				if (len <= 0)
					continue;
				dx /= len;
				dy /= len;
				double reach = 0.5 * (Math.Abs(dx) * r.Width + Math.Abs(dy) * r.Height) + 4;
				var c = new _Point(center.X + dx * (_radius + reach), center.Y + dy * (_radius + reach));
				r.Left = c.X - 0.5 * r.Width;
				r.Top = c.Y - 0.5 * r.Height;
				item.Bounds = r;
				item.LabelPoint = c;
			}
			for (int round = 0; round < iter; round++)
			{
				bool moved = false;
				for (int i = 0; i < items.Count; i++)
				{
					if (!items[i].Bounds.HasValue)
						continue;
					for (int j = i + 1; j < items.Count; j++)
					{
						if (!items[j].Bounds.HasValue)
							continue;
						var ri = items[i].Bounds.Value;
						var rj = items[j].Bounds.Value;
						if (!ri.Intersect(rj))
							continue;

						double dy;
						if (rj.Center.Y >= ri.Center.Y)
							dy = ri.Bottom - rj.Top + 1;
						else
							dy = ri.Top - rj.Bottom - 1;
						rj.Top += dy;
						// A label pushed against the bounds goes the other way instead.
						if (rj.Top < bounds.Top || rj.Bottom > bounds.Bottom)
						{
							rj.Top -= dy;
							rj.Top += dy > 0 ? ri.Top - rj.Bottom - 1 : ri.Bottom - rj.Top + 1;
						}
						KeepOutsidePie(ref rj, center);
						items[j].Bounds = rj;
						items[j].LabelPoint = rj.Center;
						moved = true;
					}
				}
				if (!moved)
					break;
			}
		}

		/// <summary>
		/// Moves a label sideways out of the pie when its move brought it over the pie.
		/// </summary>
		private void KeepOutsidePie(ref _Rect r, _Point center)
		{
			if (_radius <= 0)
				return;
			var c = r.Center;
			double dy = c.Y - center.Y;
			if (Math.Abs(dy) >= _radius + 0.5 * r.Height)
				return;
			double dx = Math.Sqrt(Math.Max(0, _radius * _radius - dy * dy)) + 0.5 * r.Width + 2;
			if (c.X >= center.X && c.X - center.X < dx)
				r.Left = center.X + dx - 0.5 * r.Width;
			else if (c.X < center.X && center.X - c.X < dx)
				r.Left = center.X - dx - 0.5 * r.Width;
		}
	}
}
