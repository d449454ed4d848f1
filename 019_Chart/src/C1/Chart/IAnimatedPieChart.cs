/*
 * Extends IPieChart with animation state, progress, data source and transforms for slices and
 * value arrays.
 */
namespace C1.Chart
{
	[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
	public interface IAnimatedPieChart : IPieChart
	{
		bool IsAnimating { get; }

		double Progress { get; }

		object DataSource { get; }
		void Transform(PieSlice slice);

		double[] TransformValues(double[] values);
	}
}
