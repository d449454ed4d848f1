using System;

namespace C1.Chart
{
	/// <summary>
	/// DoubleRange is simple type of range for maps with Double properties for minimal and 
	/// maximum values.
	/// </summary>
	public class DoubleRange : IRange
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="DoubleRange"/> class.
		/// </summary>
		/// <param name="name">The name of the range.</param>
		/// <param name="min">Minimal value.</param>
		/// <param name="max">Maximum value.</param>
		public DoubleRange(string name, double min, double max)
		{
			Name = name;
			Min = min;
			Max = max;
		}

		/// <summary>
		/// The name of the range
		/// </summary>
		public string Name { get; set; }
		/// <summary>
		/// The full name of the range.
		/// </summary>
		public string FullName { get; set; }
		/// <summary>
		/// The minimal value of the range.
		/// </summary>
		public double Min { get; set; }
		/// <summary>
		/// The maximum value of the range.
		/// </summary>
		public double Max { get; set; }
	}

	/// <summary>
	/// TimeRange is used for maps when x-axis indicates the time in DateTime presentation and
	/// it is needed to support the arithmetic operation with DateTime using Min and Max in double presentation.
	/// </summary>
	public class TimeRange : IRange
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="TimeRange"/> class.
		/// </summary>
		/// <param name="name">The name of the range.</param>
		/// <param name="min">Minimal value.</param>
		/// <param name="max">Maximum value.</param>
		public TimeRange(string name, DateTime min, DateTime max)
		{
			Name = name;
			TimeMin = min;
			TimeMax = max;
		}

		/// <summary>
		/// The name of the range
		/// </summary>
		public string Name { get; set; }

		/// <summary>
		/// The minimal value of the range.
		/// </summary>
		public double Min { get; set; }
		/// <summary>
		/// The maximum value of the range.
		/// </summary>
		public double Max { get; set; }

		/// <summary>
		/// Min value of range in DateTime format.
		/// </summary>
		public DateTime TimeMin
		{
			get
			{
				return DataUtils.FromOADate(Min);
			}
			set
			{
				// Only the double Min and Max are stored; the DateTime properties convert to and
				// from OA dates on each access.
				Min = DataUtils.ToOADate(value);
			}
		}

		/// <summary>
		/// Max value of range in DateTime format.
		/// </summary>
		public DateTime TimeMax
		{
			get
			{
				return DataUtils.FromOADate(Max);
			}
			set
			{
				Max = DataUtils.ToOADate(value);
			}
		}
	}
}
