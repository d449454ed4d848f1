using System;

namespace C1.Chart.Standard
{
    /// <summary>
    /// A class that shows the properties of normal curve shown on the histogram.
    /// </summary>
	public class NormalCurve: INormalCurve, IStyleProvider
	{
        /// <summary>
        /// The default line is two units thick unless LineStyle is changed.
        /// </summary>
        private ChartStyle _lineStyle = new ChartStyle() { StrokeThickness = 2 };

        /// <summary>
        /// Gets or sets a value that indicates whether to display normal curve on histogram.
        /// </summary>
        public bool Visible { get; set; }

        /// <summary>
        /// Gets style used to render the normal curve.
        /// </summary>
        public ChartStyle LineStyle
        {
            get { return _lineStyle; }
        }

        /// <summary>
        /// The name argument is ignored; the line style is returned whatever name is asked for.
        /// </summary>
        _Style IStyleProvider.GetStyle(string name)
        {
            return _lineStyle?.ToStyle();
        }

        void IStyleProvider.SetStyle(_Style style, string name)
        {
            // Styles cannot be set through this interface; callers must change LineStyle directly.
            throw new NotImplementedException();
        }
    }
}
