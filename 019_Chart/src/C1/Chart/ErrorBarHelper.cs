using System;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace C1.Chart
{
	/// <summary>
	/// Provides the helper functions for working with <see cref="IErrorBar"/>.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public class ErrorBarHelper
	{
		/// <summary>
		/// Full width of a cap in chart pixels; half of it is drawn on each side of the error
		/// point.
		/// </summary>
		private const double sCapSize = 8.0;
		private IErrorBar _errorBar;
		private double[] _plusErrorValues;
		private double[] _minusErrorValues;
		/// <summary>
		/// Creates a new instance of the <see cref="ErrorBarHelper"/> class.
		/// </summary>
		/// <param name="errorBar">The error bar.</param>
		public ErrorBarHelper(IErrorBar errorBar)
		{
			_errorBar = errorBar;
		}

		/// <summary>
		/// Gets the error value by valueType and index.
		/// </summary>
		/// <param name="valueType">Type of the value.</param>
		/// <param name="index">The index.</param>
		/// <returns>The error value.</returns>
		public double GetErrorValue(ErrorValueType valueType, int index)
		{
			// Each direction's values are computed once and then cached until ClearCache runs; a
			// stale cache is returned even if the source values or settings change.
			if (valueType == ErrorValueType.Plus)
			{
				if (_plusErrorValues == null)
				{
					_plusErrorValues = GetErrorValues(valueType);
				}
				return _plusErrorValues == null ? double.NaN : _plusErrorValues[index];
			}

			if (_minusErrorValues == null)
			{
				_minusErrorValues = GetErrorValues(valueType);
			}
			return _minusErrorValues == null ? double.NaN : _minusErrorValues[index];
		}

		private double GetMean()
		{
			// Only the first value set of the error bar is used for every statistic here.
			var values = _errorBar.GetValues(0);
			if (values == null || values.Length == 0)
			{
				return double.NaN;
			}

			// Average throws on an empty sequence, so a set whose values are all invalid throws
			// here rather than returning NaN.
			return values.Where(v => DataUtils.IsValid(v)).Average();
		}

		private double GetStandardDeviation(double[] values)
		{
			double mean = values.Where(v => DataUtils.IsValid(v)).Average();
			var vs = values.Where(v => DataUtils.IsValid(v)).ToList();
			// Sample deviation with an n - 1 divisor: one valid value gives 0/0 = NaN. For values
			// 2, 4, 6 the mean is 4, the squares sum to 8, and the result is sqrt(8/2) = 2.
			return Math.Sqrt((vs.Select(v => Math.Pow((v - mean), 2))).Sum() / (vs.Count - 1));
		}

		private double GetStandardError(double[] values)
		{
			// Divides by the full length, invalid entries included, while the deviation counts
			// only the valid ones.
			return GetStandardDeviation(values) / Math.Sqrt(values.Length);
		}

		/// <summary>
		/// Gets the point by value type, x and y.
		/// </summary>
		/// <param name="valueType">Type of the value.</param>
		/// <param name="isRotated">isRotated</param>
		/// <param name="index">The index.</param>
		/// <param name="x">The x.</param>
		/// <param name="y">The y.</param>
		/// <returns>The point of the error value, or null if the value is not valid.</returns>
		public _Point? GetErrorValuePoint(ErrorValueType valueType, bool isRotated, int index, double x, double y)
		{
			double v = GetErrorValue(valueType, index);
			if (DataUtils.IsValid(v))
			{
				if (!isRotated)
				{
					var axis = GetAxisY();
					return new _Point(x, axis.Convert(v));
				}
				else
				{
					return new _Point(GetAxisX().Convert(v), y);
				}
			}
			return null;
		}

		/// <summary>
		/// Gets the data rect.
		/// </summary>
		/// <param name="currentRect">The current rect.</param>
		/// <returns>The data rect extended by the error values.</returns>
		public _Rect? GetDataRect(_Rect currentRect)
		{
			var values = _errorBar.GetValues(0);

			// With no valid values the rectangle comes back unchanged, since Min and Max would
			// throw on an empty sequence.
			if (values == null || values.Length == 0 || values.Where(s => DataUtils.IsValid(s)).Count() == 0)
				return currentRect;

			var minY = values.Where(s => DataUtils.IsValid(s)).Min();
			var maxY = values.Where(s => DataUtils.IsValid(s)).Max();

			if (_errorBar.Direction == ErrorBarDirection.Both || _errorBar.Direction == ErrorBarDirection.Plus)
			{
				var plusErrorValues = GetErrorValues(ErrorValueType.Plus);
				if (plusErrorValues != null && plusErrorValues.Length != 0)
				{

					// The computed error values are used directly as data bounds, so they are
					// absolute positions and not offsets.
					var minEY = plusErrorValues.Where(s => DataUtils.IsValid(s)).DefaultIfEmpty(double.NaN).Min();
					var maxEY = plusErrorValues.Where(s => DataUtils.IsValid(s)).DefaultIfEmpty(double.NaN).Max();
					if (minEY < minY)
					{
						minY = minEY;
					}
					if (maxEY > maxY)
					{
						maxY = maxEY;
					}
				}
			}

			if (_errorBar.Direction == ErrorBarDirection.Both || _errorBar.Direction == ErrorBarDirection.Minus)
			{
				var minusErrorValues = GetErrorValues(ErrorValueType.Minus);
				if (minusErrorValues != null && minusErrorValues.Length != 0)
				{
					var minEY = minusErrorValues.Where(s => DataUtils.IsValid(s)).DefaultIfEmpty(double.NaN).Min();
					var maxEY = minusErrorValues.Where(s => DataUtils.IsValid(s)).DefaultIfEmpty(double.NaN).Max();
					if (minEY < minY)
					{
						minY = minEY;
					}
					if (maxEY > maxY)
					{
						maxY = maxEY;
					}
				}
			}

			// Only the vertical extent is replaced; Left and Width come from the current
			// rectangle.
			return new _Rect(currentRect.Left, minY, currentRect.Width, maxY - minY);
		}

		/// <summary>
		/// Gets the start point of the errorbar.
		/// </summary>
		/// <param name="isRotated">isRotated</param>
		/// <param name="x">The x.</param>
		/// <param name="y">The y.</param>
		/// <returns>The start point.</returns>
		public _Point GetStartPoint(bool isRotated, double x, double y)
		{
			if (_errorBar.ErrorAmount == ErrorAmount.StandardDeviation)
			{
				// In standard-deviation mode every bar starts at the mean rather than at its own
				// point, so all bars share one centre line.
				double v = GetMean();
				if (!isRotated)
				{
					var axis = GetAxisY();
					return new _Point(x, axis.Convert(v));
				}
				else
				{
					return new _Point(GetAxisX().Convert(v), y);
				}
			}

			return new _Point(x, y);
		}

		private IAxis GetAxisX()
		{
			// A series-level axis takes precedence; the chart axis is the fallback.
			return _errorBar.AxisX == null ? _errorBar.Chart.AxisX : _errorBar.AxisX;
		}

		private IAxis GetAxisY()
		{
			return _errorBar.AxisY == null ? _errorBar.Chart.AxisY : _errorBar.AxisY;
		}

		/// <summary>
		/// Gets the error values by value type.
		/// </summary>
		/// <param name="valueType">Type of the value.</param>
		/// <returns>The error values.</returns>
		public double[] GetErrorValues(ErrorValueType valueType)
		{
			double[] errorValues = null;
			// The sign for the direction: Minus gives -1, and Plus or anything else gives +1.
			var factory = valueType == ErrorValueType.Minus ? -1 : 1;
			var values = _errorBar.GetValues(0);
			if (values != null && values.Length != 0)
			{
				if (_errorBar.ErrorAmount == ErrorAmount.StandardDeviation)
				{
					double mean = values.Where(s => DataUtils.IsValid(s)).Average();
					double sd = GetStandardDeviation(values);
					// Entries for invalid values are set to NaN, as in the other modes.
					errorValues = new double[values.Length];
					for (int i = 0; i < values.Length; i++)
					{
						if (DataUtils.IsValid(values[i]))
						{
							// Every valid point gets the same bound. For mean 4 and deviation 2
							// that is 6 for Plus and 2 for Minus.
							errorValues[i] = mean + sd * factory;
						}
						else
						{
							errorValues[i] = double.NaN;
						}
					}
				}
				else if (_errorBar.ErrorAmount == ErrorAmount.StandardError)
				{
					double stdErr = GetStandardError(values);
					errorValues = values.Select(v => DataUtils.IsValid(v) ? v + stdErr * factory : double.NaN).ToArray();
				}
				else if (_errorBar.ErrorAmount == ErrorAmount.FixedValue)
				{
					errorValues = values.Select(v => DataUtils.IsValid(v) ? v + _errorBar.ErrorValue * factory : double.NaN).ToArray();
				}
				else if (_errorBar.ErrorAmount == ErrorAmount.Percentage)
				{
					// ErrorValue is a fraction, so 0.1 on a value of 50 gives 55 and 45.
					errorValues = values.Select(v => DataUtils.IsValid(v) ? v + v * _errorBar.ErrorValue * factory : double.NaN).ToArray();
				}
				else if (_errorBar.ErrorAmount == ErrorAmount.Custom)
				{
					// In custom mode an invalid custom value for the requested direction leaves
					// the result null.
					if (valueType == ErrorValueType.Plus && DataUtils.IsValid(_errorBar.CustomPlusErrorValue))
					{
						errorValues = values.Select(v => DataUtils.IsValid(v) ? v + _errorBar.CustomPlusErrorValue : double.NaN).ToArray();
					}
					if (valueType == ErrorValueType.Minus && DataUtils.IsValid(_errorBar.CustomMinusErrorValue))
					{
						// The custom minus value is subtracted, so it is given as a positive size.
						errorValues = values.Select(v => DataUtils.IsValid(v) ? v - _errorBar.CustomMinusErrorValue : double.NaN).ToArray();
					}
				}
			}
			// Null when there are no values or the mode produces nothing; GetErrorValue then
			// returns NaN.
			return errorValues;
		}

		/// <summary>
		/// Draws the error bar.
		/// </summary>
		/// <param name="engine">The render engine.</param>
		/// <param name="i">The index of value.</param>
		/// <param name="x">The x.</param>
		/// <param name="y">The y.</param>
		public void DrawErrorBar(IRenderEngine engine, int i, double x, double y)
		{
			var isRotated = _errorBar.Chart.IsRotated();
			var startPoint = GetStartPoint(isRotated, x, y);
			if (_errorBar.Direction == ErrorBarDirection.Both)
			{
				DrawErrorValue(engine, ErrorValueType.Plus, startPoint, isRotated, i, x, y);
				DrawErrorValue(engine, ErrorValueType.Minus, startPoint, isRotated, i, x, y);
			}
			else if (_errorBar.Direction == ErrorBarDirection.Plus)
			{
				DrawErrorValue(engine, ErrorValueType.Plus, startPoint, isRotated, i, x, y);
			}
			else if (_errorBar.Direction == ErrorBarDirection.Minus)
			{
				DrawErrorValue(engine, ErrorValueType.Minus, startPoint, isRotated, i, x, y);
			}
		}

		private void DrawErrorValue(IRenderEngine engine, ErrorValueType valueType, _Point startPoint, bool isRotated, int i, double x, double y)
		{
			_Point? p = GetErrorValuePoint(valueType, isRotated, i, x, y);
			if (p != null)
			{
				var style = ((IStyleProvider)_errorBar).GetStyle("ErrorBar");
				if (style != null)
				{
					engine.SetStroke(style.Stroke);
					engine.SetStrokeThickness(style.StrokeThickness);
				}
				var errorPoint = p.Value;
				engine.DrawLine(startPoint.X, startPoint.Y, errorPoint.X, errorPoint.Y);
				if (_errorBar.EndStyle == ErrorBarEndStyle.Cap)
				{
					// The cap is drawn across the bar, horizontal for vertical bars and vertical
					// when the chart is rotated.
					double ed = sCapSize / 2;
					if (!isRotated)
					{
						engine.DrawLine(errorPoint.X - ed, errorPoint.Y, errorPoint.X + ed, errorPoint.Y);
					}
					else
					{
						engine.DrawLine(errorPoint.X, errorPoint.Y - ed, errorPoint.X, errorPoint.Y + ed);
					}
				}
			}
		}

		/// <summary>
		/// Clears the cache.
		/// </summary>
		public void ClearCache()
		{
			// This must be called after the data or error settings change, or GetErrorValue keeps
			// returning the old values.
			_plusErrorValues = null;
			_minusErrorValues = null;
		}
	}
}
