/*
 * Declares GetAxes, which returns a list of IAxis objects.
 */
using System.Collections.Generic;

namespace C1.Chart
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IAxesProvider
	{
		List<IAxis> GetAxes();
	}
}
