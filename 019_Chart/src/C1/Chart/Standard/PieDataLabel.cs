namespace C1.Chart.Standard
{
    /// <summary>
	/// Represents the data labels associated with the <b>FlexPie</b> control.
	/// </summary>
	/// <remarks>
	/// Data labels can help your users understand the information behind the slices of <b>FlexPie</b>
	/// by avoiding the need to interpret the data manually based on its relation to other parts of
	/// the chart (like the axes).
    /// <para/>
    /// Currently, the only content supported by pie data labels is the y-value of each slice, while
    /// label position may be set within the <see cref="PieLabelPosition"/> enumeration.
	/// </remarks>    
    public class PieDataLabel : DataLabelBase, IPieDataLabel
    {
        /// <summary>
        /// Only code inside this library can create pie data labels. FlexPie makes one in its
        /// constructor, so the labels share the pie's base style.
        /// </summary>
        internal PieDataLabel(FlexChartBase chart)
            : base(chart)
        {
        }

        /// <summary>
        /// Gets or sets the position of the data labels.
        /// </summary>
        /// <example>
        ///   The following example shows the data labels on slices.
        ///   <code>
        ///     pie.DataLabel.Position = PieLabelPosition.Center;
        ///   </code>
        /// </example>
        public PieLabelPosition Position { get; set; }

        /// <summary>
        /// Gets or sets the control of data label overlapping.
        /// </summary>
        /// <example>
        ///   The following example resolves the overlapping data labels by hiding them.
        ///   <code>
        ///     pie.DataLabel.Overlapping = PieLabelOverlapping.Hide;
        ///   </code>
        /// </example>
        public PieLabelOverlapping Overlapping { get; set; }


    }
}
