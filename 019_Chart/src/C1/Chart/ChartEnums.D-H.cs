namespace C1.Chart
{
	/// <summary>
	/// Specifies the data type.
	/// </summary>
	public enum DataType
	{
		/// <summary>
		/// The number type.
		/// </summary>
		Number,
		/// <summary>
		/// The date type.
		/// </summary>
		Date,
	}

	/// <summary>
	/// This adds String, which DataType does not expose publicly.
	/// </summary>
	internal enum DataValueType
	{
		Number,
		Date,
		String
	}

	/// <summary>
	/// Specifies the axis group type by date.
	/// </summary>
	public enum DatetimeAxisGroupType
	{
		/// <summary>
		/// None.
		/// </summary>
		None,
		/// <summary>
		/// Period: Year.
		/// </summary>
		Year,
		/// <summary>
		/// Period: Quarter.
		/// </summary>
		Quarter,
		/// <summary>
		/// Period: Month.
		/// </summary>
		Month,
		/// <summary>
		/// Period: Day.
		/// </summary>
		Day,
		/// <summary>
		/// Period: Hour.
		/// </summary>
		Hour
	}

	/// <summary>
	/// Specifies the easing function of an animation.
	/// </summary>
	public enum Easing
	{
		Linear,
		Swing,
		ExpIn,
		ExpOut,
		ExpInOut,
		BackIn,
		BackOut,
		BackInOut,
		BounceIn,
		BounceOut,
		BounceInOut,
		CircleIn,
		CircleOut,
		CircleInOut,
		CubicIn,
		CubicOut,
		CubicInOut,
		ElasticIn,
		ElasticOut,
		ElasticInOut
	}

	/// <summary>
	/// Specifies how the size of an element is measured.
	/// </summary>
	public enum ElementSizeType
	{
		/// <summary>
		/// The size is a percentage.
		/// </summary>
		Percentage,
		/// <summary>
		/// The size is an absolute value.
		/// </summary>
		Absolute
	}

	/// <summary>
	/// Specifies how text is shortened with an ellipsis.
	/// </summary>
	[System.Flags]
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public enum EllipsisFormat
	{
		None = 0,
		End = 1,
		Start = 2,
		/// <summary>
		/// Middle is End and Start together, giving 3.
		/// </summary>
		Middle = End | Start,
		Path = 4,
		Word = 8
	}

	/// <summary>
	/// Specifies how the error amount is calculated.
	/// </summary>
	public enum ErrorAmount
	{
		FixedValue,
		Percentage,
		StandardDeviation,
		StandardError,
		Custom
	}

	/// <summary>
	/// Specifies the direction of the error bars.
	/// </summary>
	public enum ErrorBarDirection
	{
		Both,
		Minus,
		Plus
	}

	/// <summary>
	/// Specifies the end style of the error bars.
	/// </summary>
	public enum ErrorBarEndStyle
	{
		Cap,
		NoCap
	}

	/// <summary>
	/// Specifies the error value type.
	/// </summary>
	public enum ErrorValueType
	{
		Minus,
		Plus
	}

	/// <summary>
	/// Specifies the fit type of a trend line.
	/// </summary>
	public enum FitType
	{
		Linear,
		Polynom,
		Exponent,
		Logarithmic,
		Power,
		Fourier,
		MinX,
		MinY,
		MaxX,
		MaxY,
		AverageX,
		AverageY
	}

	/// <summary>
	/// Specifies the funnel chart type.
	/// </summary>
	public enum FunnelChartType
	{
		Default,
		Rectangle
	}

	/// <summary>
	/// Specifies the unit type of a grid length.
	/// </summary>
	public enum GridUnitType
	{
		Auto,
		Pixel,
		Star
	}

	/// <summary>
	/// Specifies the appearance of the histogram.
	/// </summary>
	public enum HistogramAppearance
	{
		/// <summary>
		/// Histogram only.
		/// </summary>
		Histogram = 1,
		/// <summary>
		/// Frequency polygon only.
		/// </summary>
		FrequencyPolygon = 2,
		/// <summary>
		/// Histogram and frequency polygon.
		/// </summary>
		HistogramAndFrequencyPolygon = 0
	}

	/// <summary>
	/// Specifies how the histogram bins are determined.
	/// </summary>
	public enum HistogramBinning
	{
		Automatic,
		BinWidth,
		NumberOfBins
	}
}
