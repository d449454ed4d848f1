/// <summary>
/// Exposes a numeric range as settable Minimum and Maximum doubles.
/// </summary>
internal interface IValueRange
{
	double Minimum { get; set; }

	double Maximum { get; set; }
}
