/*
 * Populate takes a list of DataItem; Scale takes a factor that defaults to zero.
 */
using System.Collections.Generic;

internal interface IDataBinder
{
	void Populate(IList<DataItem> items);

	void Scale(double factor = 0);
}
