/// <summary>
/// Holds constants for the chart namespace and library title, hidden from designers and editor
/// listings.
/// </summary>
[System.ComponentModel.Browsable(false)]
[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
internal static class ChartLibraryInfo
{
	public const string ChartNamespace = "C1.Chart";

	public const string LibraryTitle = "C1.Chart Library for .NET";
}
