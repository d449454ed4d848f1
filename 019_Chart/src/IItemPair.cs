/// <summary>
/// Pairs two read-only DataItem values with a settable integer Index.
/// </summary>
internal interface IItemPair
{
	DataItem First { get; }

	DataItem Second { get; }

	int Index { get; set; }
}
