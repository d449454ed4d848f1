using C1.Chart;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

#if MVC
using System.Web.Mvc;
#elif WINFX
using System.Windows;
using System.Windows.Controls;
#elif !GRAPECITY
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
#endif

namespace C1.Chart
{
	internal class LabelLayout
	{
		IChart _model;
		ChartRenderer _renderer;
		List<RectArea> _areas = new List<RectArea>();

		public LabelLayout(IChart model, ChartRenderer renderer)
		{
			_model = model;
			_renderer = renderer;
		}

		public void Render(IRenderEngine engine, HitTester _hitTester)
		{
			var info = MeasureLabels(engine, _hitTester);
			if (info == null || info.Count == 0) 
				return;

			// define text boundaries
			LayoutLabels(engine, info);

			// render labels
			RenderLabels(engine, info);
		}

		private List<LabelItem> MeasureLabels(IRenderEngine engine, HitTester _hitTester)
		{
			_areas.Clear();
			
			var plotRect = _renderer.PlotRect;
			// expand plot rect a little - if data label lies before X axis
			var rect = new _Rect(plotRect.Left - 1, plotRect.Top - 1, plotRect.Width + 2, plotRect.Height + 2);

			var list = new List<LabelItem>();
			for (int i = 0; i < _model.Series.Count; i++)
			{
				var series = _model.Series[i];
				var label = series.DataLabel != null ? series.DataLabel : _model.DataLabel;
				if (label == null || string.IsNullOrEmpty(label.Content) || label.Position == LabelPosition.None)
					continue;

				var dataLabelProvider = series as IDataLabelProvider;
				var areas = _hitTester.GetArea(i);
				if (areas == null)
					continue;

				for (int j = 0, n = areas.Count; j < n; j++)
				{
					var dp = areas[j].Tag as DataPoint;
					if (dataLabelProvider != null && !dataLabelProvider.IsDataLabel(dp))
						dp = null;
					if (dp != null)
					{
						var hitInfo = new HitTestInfo(_model, new _Point(), ChartElement.None);
						hitInfo.SetDataPoint(dp);

						var kws = new Keywords(hitInfo);
						var labelText = kws.Replace(label.Content);

						var xAxis = series.AxisX != null ? series.AxisX : _model.AxisX;
						var yAxis = series.AxisY != null ? series.AxisY : _model.AxisY;
						var ptLabel = _renderer.Convert(new _Point(dp.DataX, dp.DataY), xAxis, yAxis);

						var area = areas[j];
						if (area is RectArea)
						{
							RectArea rc = ((RectArea)area);
							if (_model.IsRotated())
								ptLabel.Y = rc.Rect.Top + 0.5 * rc.Rect.Height;
							else
								ptLabel.X = rc.Rect.Left + 0.5 * rc.Rect.Width;
						}
						else if (area is BarArea)
						{
							BarArea barArea = ((BarArea)area);
							ptLabel.X = barArea.Center.X;
							ptLabel.Y = barArea.Center.Y;
						}
						if (rect.Contains(ptLabel.X, ptLabel.Y))
							list.Add(new LabelItem { Anchor = ptLabel, Content = labelText, Source = dp });
					}
				}
			}
			return list;
		}

		private void LayoutLabels(IRenderEngine engine, List<LabelItem> info)
		{
			for (int i = 0; i < info.Count; i++)
			{
				var li = info[i];
				var series = _model.Series[li.Source.SeriesIndex];
				var label = series.DataLabel != null ? series.DataLabel : _model.DataLabel;

				var pt = li.Anchor;
				var labelText = li.Content;
				var position = label.Position;

				var style = ((IStyleProvider)label).GetStyle();
				var borderStyle = label.Border ? ((IStyleProvider)label).GetStyle(ChartStyle.Border) : null;

				const int margin = 2;
				int offset = label.Offset;
				bool connectingLine = label.ConnectingLine;
				if (offset == 0) offset = connectingLine ? 16 : 0;
				if (label.Border) offset -= margin;

				engine.SetFill(style.Stroke);
				engine.SetStrokeThickness(style.StrokeThickness);
				engine.SetStroke(style.Stroke);
				engine.SetFont(style.Font);
				engine.SetStrokePattern(style.StrokePattern);

				var size = engine.MeasureString(labelText);
				
				if (label.MaxWidth > 0)
				{
					if (label.ContentOptions == ContentOptions.Trim)
					{
						labelText = RenderUtils.Compact(engine, labelText, label.MaxWidth, EllipsisFormat.End);
						size = engine.MeasureString(labelText);
						li.Content = labelText;
					}
					else if (label.ContentOptions == ContentOptions.WordWrap)
					{
						labelText = RenderUtils.Wrap(engine, labelText, label.MaxWidth, label.MaxLines);
						size = engine.MeasureString(labelText);
						li.Content = labelText;
					}
				}

				switch (position)
				{
				case LabelPosition.Top:
					li.LabelPoint = new _Point(pt.X, pt.Y - offset);
					pt.Y -= margin + offset;
					pt.X -= 0.5 * size.Width;
					pt.Y -= size.Height;
					break;
				case LabelPosition.Bottom:
					li.LabelPoint = new _Point(pt.X, pt.Y + offset);
					pt.Y += margin + offset;
					pt.X -= 0.5 * size.Width;
					break;
				case LabelPosition.Left:
					li.LabelPoint = new _Point(pt.X - offset, pt.Y);
					pt.X -= margin + offset;
					pt.X -= size.Width;
					pt.Y -= 0.5 * size.Height;
					break;
				case LabelPosition.Right:
					li.LabelPoint = new _Point(pt.X + offset, pt.Y);
					pt.X += margin + offset;
					pt.Y -= 0.5 * size.Height;
					break;
				case LabelPosition.Center:
					pt.X -= 0.5 * size.Width;
					pt.Y -= 0.5 * size.Height;
					break;
				case LabelPosition.Auto:
					if (borderStyle != null)
						size.Width += 2 * (margin + borderStyle.StrokeThickness);
					pt.X = 0;
					pt.Y = 0;
					break;
				}

				li.Bounds = new _Rect(pt.X, pt.Y, size.Width, size.Height);
			}

			if (_model.DataLabel.Position == LabelPosition.Auto)
				AutoPositionRenderer(engine, info, _model.DataLabel.MaxAutoLabels);

			bool bHide = _model.DataLabel.Overlapping == LabelOverlapping.Hide;
			if (!bHide)
			{
				foreach (var series in _model.Series)
				{
					if (series.DataLabel != null && series.DataLabel.Overlapping == LabelOverlapping.Hide)
					{
						bHide = true;
						break;
					}
				}
			}

			if (bHide)
				FindAndHideIntersections(info, _model.GetPlotRect(), _model.DataLabel.OverlappingOptions);
		}

		private void AutoPositionRenderer(IRenderEngine engine, List<LabelItem> listInfo, int maxAutoLabels)
		{
			AutoPositionLabelRenderer rendererAutoPosition = new AutoPositionLabelRenderer();
			rendererAutoPosition.Render(engine, listInfo, _model.GetPlotRect(), maxAutoLabels);
		}

		private void RenderLabels(IRenderEngine engine, List<LabelItem> listInfo)
		{
			for (int i = 0; i < listInfo.Count; i++)
			{
				if (!listInfo[i].Bounds.HasValue)
					continue;

				_Rect? rcRendered = null;
				_Rect _rect = listInfo[i].Bounds.Value;

				_Point _ptActualBounds = listInfo[i].Anchor;
				_Point _ptLabelOutside = listInfo[i].LabelPoint;
				string sLabelText = listInfo[i].Content;
				DataPoint dataPoint = listInfo[i].Source;
				var series = _model.Series[dataPoint.SeriesIndex];
				var label = series.DataLabel != null ? series.DataLabel : _model.DataLabel;
				bool bConnectingLine = label.ConnectingLine && label.Position != LabelPosition.Center;
				var style = ((IStyleProvider)label).GetStyle();
				var borderStyle = label.Border ? ((IStyleProvider)label).GetStyle(ChartStyle.Border) : null;
				int iPointIndex = dataPoint.PointIndex;

				_Point p = new _Point(_rect.Left, _rect.Top);
				if (_model.OnLabelRendering(engine, ref sLabelText, series, iPointIndex, ref p.X, ref p.Y))
				{
					if (bConnectingLine)
					{
						engine.DrawLine(_ptActualBounds.X, _ptActualBounds.Y, _ptLabelOutside.X, _ptLabelOutside.Y);
					}

					if (style != null && style.Font != null)
					{
						engine.SetFont(style.Font);
					}

					if (label.Angle != 0 && label.Position != LabelPosition.Auto)
					{
						RenderRotatedLabel(engine, sLabelText, label, p, _rect, style, borderStyle);
					}
					else
					{
						rcRendered = RenderUtils.RenderText(engine, sLabelText, p, ContentAlignment.Near, ContentAlignment.Near, style, borderStyle);
					}
				}

				if (rcRendered.HasValue)
				{
					var ra = new RectArea(rcRendered.Value);
					ra.Tag = dataPoint;
					_areas.Add(ra);
				}

				_model.OnLabelRendered(engine, sLabelText, series, iPointIndex, (float)p.X, (float)p.Y);
			}


		}

		private void RenderRotatedLabel(IRenderEngine engine, string sText, IDataLabel label, _Point _pt, _Rect _rect,
			_Style style, _Style shadowstyle)
		{
			int angle = label.Angle;
			if (label.Position == LabelPosition.Top)
			{
				_pt.X += 0.5 * _rect.Width;
				_pt.Y += _rect.Height;

				if (angle != 90 && angle != -90)
					_pt.Y -= 0.5 * _rect.Height * Math.Abs(Math.Sin(angle * Math.PI / 180.0));

				if (angle > 0)
					RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Near, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				else if (angle < 0)
					RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Far, ContentAlignment.Center, _pt, angle, style, shadowstyle);
			}
			else if (label.Position == LabelPosition.Bottom)
			{
				_pt.X += 0.5 * _rect.Width;
				if (angle != 90 && angle != -90)
					_pt.Y += 0.5 * _rect.Height * Math.Abs(Math.Sin(angle * Math.PI / 180.0));

				if (angle > 0)
					RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Far, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				else if (angle < 0)
					RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Near, ContentAlignment.Center, _pt, angle, style, shadowstyle);
			}
			else if (label.Position == LabelPosition.Left)
			{
				_pt.X += _rect.Width;
				_pt.Y += 0.5 * _rect.Height;

				if (angle > 0)
				{
					if (angle == 90)
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Center, ContentAlignment.Far, _pt, angle, style, shadowstyle);
					else
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Far, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				}
				else if (angle < 0)
				{
					if (angle == -90)
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Center, ContentAlignment.Near, _pt, angle, style, shadowstyle);
					else
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Far, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				}
			}
			else if (label.Position == LabelPosition.Right)
			{
				_pt.Y += 0.5 * _rect.Height;

				if (angle > 0)
				{
					if (angle == 90)
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Center, ContentAlignment.Near, _pt, angle, style, shadowstyle);
					else
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Near, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				}
				else if (angle < 0)
				{
					if (angle == -90)
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Center, ContentAlignment.Far, _pt, angle, style, shadowstyle);
					else
						RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Near, ContentAlignment.Center, _pt, angle, style, shadowstyle);
				}
			}
			else
			{
				_pt.X += 0.5 * _rect.Width;
				_pt.Y += 0.5 * _rect.Height;
				RenderUtils.RenderRotatedText(engine, sText, _pt, ContentAlignment.Center, ContentAlignment.Center, _pt, label.Angle, style, shadowstyle);
			}
		}

		private void FindAndHideIntersections(List<LabelItem> info, _Rect plotRect, LabelOverlappingOptions options)
		{

			for (int i = 0, n = info.Count; i < n; i++)
			{
				_Rect? rcInner = info[i].Bounds;
				if (!rcInner.HasValue) continue;

				var series = _model.Series[info[i].Source.SeriesIndex];
				var label = series.DataLabel != null ? series.DataLabel : _model.DataLabel;
				if (label.Overlapping == LabelOverlapping.Show) continue;

				var canLeaveInner = (label.OverlappingOptions & LabelOverlappingOptions.HideFirst) <= 0;
				var canHideOuter = (label.OverlappingOptions & LabelOverlappingOptions.StayInsidePlotArea) <= 0;

				var inn = rcInner.Value;

				if (canHideOuter)
				{
					var inter = _Rect.Intersect(inn, plotRect);

					if ((inn.Width - inter.Width > 2) || (inn.Height - inter.Height > 2))
					{
						info[i].Bounds = null;
						continue;
					}
				}

				for (int j = 0; j < i; ++j)
				{
					var rect = info[j].Bounds;
					if (rect == null)
						continue;
					var _rcOuter = rect.Value;
					if (canLeaveInner && inn.Contains(info[j].Anchor.X, info[j].Anchor.Y))
					{
						info[i].Bounds = null;
					}
					else
					{
						var intersection = _Rect.Intersect(inn, _rcOuter);
						if (intersection != _Rect.Empty && intersection.Width > 4 && intersection.Height > 4)
						{
							info[i].Bounds = null;
						}
					}
				}
			}
		}
	}

	class LabelItem
	{
		public _Point Anchor { get; set; }
		public _Point LabelPoint { get; set; }
		public _Rect? Bounds { get; set; }
		public string Content { get; set; }
		public DataPoint Source { get; set; }
		public object Tag { get; set; }
	}

}
