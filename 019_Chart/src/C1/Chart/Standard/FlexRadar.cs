using System;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents a Flex Radar control. 
	/// </summary>
    public class FlexRadar : FlexChart, IRadarChart, IChart
    {
        private RadarRenderer _Renderer;

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexRadar"/> class.
        /// </summary>
        public FlexRadar()
        {
            // The X axis is placed Left and the Y axis Bottom before the renderer is created.
            AxisX.Position = Position.Left;
            AxisY.Position = Position.Bottom;

            _Renderer = new RadarRenderer(this);
        }

        internal RadarRenderer Renderer
        {
            get
            {
                return _Renderer;
            }
        }

        /// <summary>
        /// Gets or sets the type of the radar chart. 
        /// </summary>
        /// <example>
        /// This sample changes the chart type to LineSymbols.
        /// <code>
        /// this._FlexRadar.ChartType = RadarChartType.LineSymbols;
        /// </code>
        /// </example>
        public new RadarChartType ChartType { get; set; }

        /// <summary>
        /// Gets or sets the start angle of the radar chart.
        /// </summary>
        public double StartAngle { get; set; } = 0;

        /// <summary>
		/// Gets or sets whether the radar chart is reversed or not.
		/// </summary>
		public bool Reversed { get; set; } = false;

		#region IRadarChart interface
		_Point IRadarChart.Center
		{
			get
			{
				return _Renderer.Center;
			}
		}

		double IRadarChart.Radius
		{
			get
			{
				return _Renderer.Radius;
			}
		}

        ChartType IChart.ChartType
        {
            get
            {
                // Radar types map one-to-one onto chart types, and any unlisted value falls back
                // to Line.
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
                    case RadarChartType.Column:
                        return C1.Chart.ChartType.Column;
                    default:
                        return C1.Chart.ChartType.Line;
                }
            }
            // Assignments through the interface are ignored. The type is set only through the
            // public ChartType.
            set
            {
                // ignore
            }
        }

        _Point IRadarChart.Convert(_Point p)
		{
			return _Renderer.Convert(p, AxisX, AxisY);
		}

		double IRadarChart.ConvertAngle(double a)
		{
			return _Renderer.ConvertAngle(a);
		}

		bool IRadarChart.IsPolar
		{
			get
			{
				return _Renderer.IsPolar;
			}
		}

		ISeries IChart.CreateSeries()
		{
            // Series created through the interface are radar series.
            return new RadarSeries();
		}
		#endregion
	}
}
