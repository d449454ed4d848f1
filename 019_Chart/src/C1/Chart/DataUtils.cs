using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace C1.Chart
{
	/// <summary>
	/// Data helpers: validity, date conversion and reading values from bound items.
	/// </summary>
	[EditorBrowsable(EditorBrowsableState.Never)]
	public static class DataUtils
	{
		/// <summary>
		/// Gets whether the value is a finite number.
		/// </summary>
		public static bool IsValid(double value)
		{
			return !double.IsNaN(value) && !double.IsInfinity(value);
		}

		/// <summary>
		/// Gets whether both values are finite numbers.
		/// </summary>
		public static bool IsValid(double x, double y)
		{
			return IsValid(x) && IsValid(y);
		}

		/// <summary>
		/// Converts a date to its OLE Automation value.
		/// </summary>
		public static double ToOADate(DateTime date)
		{
			return date.ToOADate();
		}

		/// <summary>
		/// Converts an OLE Automation value to a date; values outside the date range are clamped.
		/// </summary>
		public static DateTime FromOADate(double value)
		{
			if (double.IsNaN(value))
				return DateTime.MinValue;
			const double min = -657434.999, max = 2958465.999;
			if (value < min)
				value = min;
			else if (value > max)
				value = max;
			return DateTime.FromOADate(value);
		}

		/// <summary>
		/// Converts a bound value to a double: numbers as they are, dates as OLE Automation
		/// values, text parsed; anything else gives NaN.
		/// </summary>
		public static double ToDouble(object value)
		{
			if (value == null || value is DBNull)
				return double.NaN;
			if (value is double)
				return (double)value;
			if (value is DateTime)
				return ToOADate((DateTime)value);
			if (value is DateTimeOffset)
				return ToOADate(((DateTimeOffset)value).DateTime);
			if (value is TimeSpan)
				return ((TimeSpan)value).TotalDays;
			if (value is bool)
				return (bool)value ? 1 : 0;
			var s = value as string;
			if (s != null)
			{
				double d;
				if (double.TryParse(s, NumberStyles.Any, CultureInfo.InvariantCulture, out d) ||
					double.TryParse(s, NumberStyles.Any, CultureInfo.CurrentCulture, out d))
					return d;
				return double.NaN;
			}
			if (value is IConvertible)
			{
				try
				{
					return Convert.ToDouble(value, CultureInfo.InvariantCulture);
				}
				catch (Exception)
				{
					return double.NaN;
				}
			}
			return double.NaN;
		}

		/// <summary>
		/// Reads a value from an item by a property path such as "Name" or "Address.City". Data
		/// rows are read by column and dictionaries (expando objects included) by key.
		/// </summary>
		public static object GetValue(object item, string path)
		{
			if (item == null || string.IsNullOrEmpty(path))
				return null;

			object current = item;
			foreach (var part in path.Split('.'))
			{
				if (current == null)
					return null;
				var name = part.Trim();
				current = GetMember(current, name);
			}
			return current;
		}

		private static object GetMember(object item, string name)
		{
			var rowView = item as DataRowView;
			if (rowView != null)
			{
				var table = rowView.DataView != null ? rowView.DataView.Table : rowView.Row.Table;
				return table != null && table.Columns.Contains(name) ? Normalize(rowView[name]) : null;
			}
			var row = item as DataRow;
			if (row != null)
				return row.Table.Columns.Contains(name) ? Normalize(row[name]) : null;

			var dict = item as IDictionary<string, object>;
			if (dict != null)
			{
				object v;
				return dict.TryGetValue(name, out v) ? v : null;
			}
			var odict = item as IDictionary;
			if (odict != null)
				return odict.Contains(name) ? odict[name] : null;

			var pd = TypeDescriptor.GetProperties(item).Find(name, false);
			if (pd != null)
				return pd.GetValue(item);

			var type = item.GetType();
			var pi = type.GetProperty(name, BindingFlags.Public | BindingFlags.Instance);
			if (pi != null && pi.GetIndexParameters().Length == 0)
				return pi.GetValue(item, null);
			var fi = type.GetField(name, BindingFlags.Public | BindingFlags.Instance);
			if (fi != null)
				return fi.GetValue(item);
			return null;
		}

		private static object Normalize(object value)
		{
			return value is DBNull ? null : value;
		}

		/// <summary>
		/// Splits a comma-separated list of bindings; null for an empty list.
		/// </summary>
		public static string[] SplitBindings(string binding)
		{
			if (string.IsNullOrEmpty(binding))
				return null;
			return binding.Split(',').Select(b => b.Trim()).ToArray();
		}

		/// <summary>
		/// Gets the sum of the absolute values of the valid values.
		/// </summary>
		public static double GetAbsSum(double[] values)
		{
			if (values == null)
				return 0;
			double sum = 0;
			foreach (var v in values)
			{
				if (IsValid(v))
					sum += Math.Abs(v);
			}
			return sum;
		}

		/// <summary>
		/// Gets the data extent of a series: X (the X values or the point indices) horizontally and
		/// Y vertically. Empty when the series has no valid point.
		/// </summary>
		public static _Rect GetDataRect(ISeries series)
		{
			var ys = series.GetValues(0);
			if (ys == null || ys.Length == 0)
				return _Rect.Empty;
			var xs = series.GetValues(1);

			double minX = double.NaN, maxX = double.NaN, minY = double.NaN, maxY = double.NaN;
			for (int i = 0; i < ys.Length; i++)
			{
				double y = ys[i];
				double x = xs != null ? (i < xs.Length ? xs[i] : double.NaN) : i;
				if (!IsValid(x, y))
					continue;
				if (double.IsNaN(minX) || x < minX) minX = x;
				if (double.IsNaN(maxX) || x > maxX) maxX = x;
				if (double.IsNaN(minY) || y < minY) minY = y;
				if (double.IsNaN(maxY) || y > maxY) maxY = y;
			}
			if (double.IsNaN(minX))
				return _Rect.Empty;
			return new _Rect(minX, minY, maxX - minX, maxY - minY);
		}

		/// <summary>
		/// Gets the kind of the values of a property of the items: String when the first
		/// non-null value is text, Date for dates, otherwise Number.
		/// </summary>
		internal static DataValueType GetPropKind(this object dataSource, string binding)
		{
			foreach (var item in Items(dataSource))
			{
				var v = GetValue(item, binding);
				if (v == null)
					continue;
				if (v is string)
					return DataValueType.String;
				if (v is DateTime || v is DateTimeOffset)
					return DataValueType.Date;
				return DataValueType.Number;
			}
			return DataValueType.Number;
		}

		/// <summary>
		/// Gets the values of a property of the items as text.
		/// </summary>
		internal static string[] GetPropValues(this object dataSource, string binding)
		{
			return Items(dataSource).Select(item => GetValue(item, binding)?.ToString()).ToArray();
		}

		/// <summary>
		/// Gets the values of a property of the items as numbers (dates as OLE Automation values).
		/// </summary>
		internal static double[] GetArray(this object dataSource, string binding)
		{
			return Items(dataSource).Select(item => ToDouble(GetValue(item, binding))).ToArray();
		}

		/// <summary>
		/// Gets, for each item, the collection of its children at the path (null where it has none).
		/// </summary>
		internal static IEnumerable<object> GetChilds(this object dataSource, string childItemsPath)
		{
			return Items(dataSource).Select(item => GetValue(item, childItemsPath) as IEnumerable).Select(e => e is string ? null : (object)e);
		}

		private static IEnumerable<object> Items(object dataSource)
		{
			var e = Helper.GetEnumerable(dataSource);
			if (e == null)
				yield break;
			foreach (var item in e)
				yield return item;
		}
	}

	/// <summary>
	/// Angle and distance helpers.
	/// </summary>
	internal static class MathUtils
	{
		/// <summary>
		/// The factor that turns degrees into radians.
		/// </summary>
		public const double Deg2Rad = Math.PI / 180;

		/// <summary>
		/// Brings an angle in degrees into the range (-180, 180].
		/// </summary>
		public static double ClampAngle(double angle)
		{
			if (double.IsNaN(angle) || double.IsInfinity(angle))
				return angle;
			angle %= 360;
			if (angle > 180)
				angle -= 360;
			else if (angle <= -180)
				angle += 360;
			return angle;
		}

		/// <summary>
		/// Gets the distance from the point (px, py) to the segment from (x1, y1) to (x2, y2).
		/// </summary>
		public static double DistanceToSegement(double px, double py, double x1, double y1, double x2, double y2)
		{
			double dx = x2 - x1, dy = y2 - y1;
			double len2 = dx * dx + dy * dy;
			double t = len2 == 0 ? 0 : ((px - x1) * dx + (py - y1) * dy) / len2;
			if (t < 0) t = 0;
			else if (t > 1) t = 1;
			double cx = x1 + t * dx - px, cy = y1 + t * dy - py;
			return Math.Sqrt(cx * cx + cy * cy);
		}
	}

	/// <summary>
	/// Binding helpers of the standard series.
	/// </summary>
	internal static class Helper
	{
		/// <summary>
		/// Gets the binding of a dimension: 0 the first Y binding, 1 the X binding, 2 and up the
		/// further Y bindings in order.
		/// </summary>
		public static string GetBindingByDim(int dim, string binding, string bindingX)
		{
			if (dim == 1)
				return string.IsNullOrEmpty(bindingX) ? null : bindingX.Trim();
			var bindings = DataUtils.SplitBindings(binding);
			if (bindings == null)
				return null;
			int index = dim == 0 ? 0 : dim - 1;
			if (dim < 0 || index >= bindings.Length)
				return null;
			return string.IsNullOrEmpty(bindings[index]) ? null : bindings[index];
		}

		/// <summary>
		/// Gets the items of a data source: an enumerable as it is, a list source (such as a data
		/// table) through its list. Text is no data source.
		/// </summary>
		public static IEnumerable GetEnumerable(object dataSource)
		{
			if (dataSource == null || dataSource is string)
				return null;
			var listSource = dataSource as IListSource;
			if (listSource != null)
				return listSource.GetList();
			return dataSource as IEnumerable;
		}

		/// <summary>
		/// Gets the values of a binding over the items as numbers; null without source or binding,
		/// and null when no value is a number, as for categories given as text, so that the points
		/// stand at their indices.
		/// </summary>
		public static double[] GetValues(object dataSource, string bindingName)
		{
			var items = GetEnumerable(dataSource);
			if (items == null || string.IsNullOrEmpty(bindingName))
				return null;
			var list = new List<double>();
			bool anyValue = false, anyNumber = false;
			foreach (var item in items)
			{
				var v = DataUtils.GetValue(item, bindingName);
				double d = DataUtils.ToDouble(v);
				anyValue |= v != null;
				anyNumber |= !double.IsNaN(d);
				list.Add(d);
			}
			if (anyValue && !anyNumber)
				return null;
			return list.ToArray();
		}

		/// <summary>
		/// Gets Date when the first non-null value of the binding is a date, otherwise Number.
		/// </summary>
		public static DataType GetDataType(object dataSource, string bindingName)
		{
			var items = GetEnumerable(dataSource);
			if (items != null && !string.IsNullOrEmpty(bindingName))
			{
				foreach (var item in items)
				{
					var v = DataUtils.GetValue(item, bindingName);
					if (v == null)
						continue;
					return v is DateTime || v is DateTimeOffset ? DataType.Date : DataType.Number;
				}
			}
			return DataType.Number;
		}
	}

	/// <summary>
	/// Reads bound data sources.
	/// </summary>
	internal static class DataReader
	{
		/// <summary>
		/// Gets the list of items a data source is bound to, or null.
		/// </summary>
		public static IEnumerable GetBoundList(object dataSource)
		{
			return Helper.GetEnumerable(dataSource);
		}
	}
}
