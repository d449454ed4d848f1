namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents the <see cref="Series"/> of the RadarChart.
	/// </summary>
	public class RadarSeries : Series, ISeries, IStyleProvider
	{
		#region ** object model

		/// <summary>
		/// Gets or sets the <see cref="ChartType"/> of the <see cref="RadarSeries"/>.
		/// </summary>
		/// <value>
		/// The <see cref="ChartType"/>.
		/// </value>
		public virtual RadarChartType? ChartType { get; set; }

		/// <summary>
		/// Gets or sets the chart type for the series.
		/// </summary>
		ChartType? ISeries.ChartType
		{
			// Only the four radar types map onto a base chart type; an unset value, or any other
			// value, gives null.
			get
			{
				switch (ChartType)
				{
					case RadarChartType.Area:
						return C1.Chart.ChartType.Area;
					case RadarChartType.Line:
						return C1.Chart.ChartType.Line;
					case RadarChartType.LineSymbols:
						return C1.Chart.ChartType.LineSymbols;
					case RadarChartType.Scatter:
						return C1.Chart.ChartType.Scatter;
				}
				return null;
			}
			// Setting the type through the interface has no effect; it can only be changed through
			// the typed ChartType property.
			set { }
		}
	}
	#endregion
}
