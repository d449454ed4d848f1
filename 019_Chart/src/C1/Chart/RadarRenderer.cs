using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Linq;
using C1.Chart.Plotters;

namespace C1.Chart
{
	/// <summary>
	/// Implements rendering of a <see cref="RadarChartBase"/> using the
	/// specified <see cref="IRenderEngine"/>.
	/// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public class RadarRenderer : ChartRenderer
    {
        /// <summary>
		/// Creates a new instance of the <see cref="RadarRenderer"/> class.
		/// </summary>
		/// <param name="chart">The chart.</param>
        public RadarRenderer(IChart chart)
            : base(chart)
        {
        }

        private _Point _center;
        /// <summary>
        /// The center of radar.
        /// </summary>
        public _Point Center
        {
            get { return _center; }
        }

        private double _radius;
        /// <summary>
        /// The radius of radar.
        /// </summary>
        public double Radius
        {
            get { return _radius; }
        }

        private bool _isPolar = false;
        /// <summary>
        /// Determine whether is polar.
        /// </summary>
        public bool IsPolar
        {
            get
            {
                return _isPolar;
            }
        }
        /// <summary>
        /// Performs layout.
        /// </summary>
        /// <param name="engine">The <see cref="IRenderEngine"/> to use.</param>
        /// <param name="rect">The client rectangle.</param>
        /// <param name="size">The available size.</param>
        public override void Layout(IRenderEngine engine, _Rect rect, _Size size)
        {
            var xItems = Chart.GetXItems();

            // The radar is polar when the first X item is a double; X values are then read as
            // degrees instead of category positions.
            _isPolar = xItems != null && xItems.Count > 0 && xItems[0] is double;

            if (Chart.Legend.Position != Position.None)
            {
                rect = MeasureLegend(engine, Chart.Legend, rect);
            }

            _center = new _Point(rect.Left + 0.5 * rect.Width, rect.Top + 0.5 * rect.Height);
            _radius = 0.5 * Math.Min(rect.Width, rect.Height);

            var axisYThickness = Chart.AxisY.GetHeight(engine, _radius);
            var xThickness = Chart.AxisX.GetHeight(engine, _radius);

            // The radius is reduced by the taller axis label plus 8, but only if enough radius is
            // left to do so.
            var padding = Math.Max(Chart.AxisX.AnnoSize.Height, Chart.AxisY.AnnoSize.Height) + 8;

            if (_radius > padding)
            {
                _radius -= padding;
            }

            SetPlotRect();

            // Layout axis
            Chart.AxisY.Layout(new _Rect(
                _center.X - axisYThickness, _center.Y - _radius, _radius, axisYThickness),
                new _Rect(_center.X, _center.Y - _radius, _radius, _radius));
        }


        internal override void RenderAxes(IRenderEngine engine, System.Collections.Generic.IList<IAxis> axes)
        {
            Chart.AxisX.RenderPolar(engine, RadarChart);
            Chart.AxisY.RenderPolar(engine, RadarChart);
        }


        /// <summary>
        /// Converts a point in data coordinates to a point in rendering coordinates.
        /// </summary>
        /// <param name="pt">The data point.</param>
        /// <param name="ax">The x axis.</param>
        /// <param name="ay">The y axis.</param>
        /// <returns>The point in rendering coordinates.</returns>
        public override _Point Convert(_Point pt, IAxis ax, IAxis ay)
        {
            // Y is mapped linearly from the center (at the axis minimum) to the radius (at the
            // axis maximum). When the minimum equals the maximum, this divides by zero.
            var axisYTransformLength = Radius * (pt.Y - ay.GetMin()) / (ay.GetMax() - ay.GetMin());
            var axisXTransformAngle = ConvertAngle(pt.X);

            return new _Point(
                Center.X + axisYTransformLength * Math.Cos(axisXTransformAngle),
                Center.Y + axisYTransformLength * Math.Sin(axisXTransformAngle));
        }

        /// <summary>
        /// Convert value to angle.
        /// </summary>
        /// <param name="value">Value.</param>
        /// <returns>Angle.</returns>
        public double ConvertAngle(double value)
        {
            var chart = RadarChart;
            var xAxis = chart.AxisX;


            // Categories use range+1 slots, so the last category does not wrap onto the first. For
            // example, X 0..4 gives 5 steps of 72 degrees.
            double angle = (IsPolar
                ? value * MathUtils.Deg2Rad
                : (2 * Math.PI) * (value - xAxis.GetMin()) / (xAxis.GetMax() - xAxis.GetMin() + 1));

            if (chart.Reversed)
            {
                angle = -angle;
            }
            // Angle 0 points up, and StartAngle turns the chart clockwise in screen coordinates.
            angle -= (Math.PI / 2) - chart.StartAngle * MathUtils.Deg2Rad;

            return angle;
        }

		/// <summary>
		/// Gets an <see cref="IPlotter"/> according to <see cref="ISeries"/> properties.
		/// </summary>
		/// <param name="series">An <see cref="ISeries"/> being rendered.</param>
		/// <returns>An <see cref="IPlotter"/> object.</returns>
		protected override IPlotter GetPlotter(ISeries series = null)
		{
			// A series with its own chart type uses that type; otherwise the radar chart's type is
			// used.
			var t = series?.ChartType;
			if (t == null)
				t = RadarChart.ChartType;
			return GetPlotter(t.Value);
		}

        /// <summary>
        /// Parsed chart as <see cref="IRadarChart"/> object.
        /// </summary>
        protected IRadarChart RadarChart
        {
            get { return Chart as IRadarChart; }
        }
    }
}
