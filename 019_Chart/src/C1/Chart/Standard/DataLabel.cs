namespace C1.Chart.Standard
{
    /// <summary>
	/// Represents the data labels associated with the current chart. 
	/// </summary>
	/// <remarks>
	/// Data labels can help your users understand the information behind the data points that are plotted on the chart.
	/// Data labels can be bound to either Cartesian data from each individual point, or the binding itself
	/// using the <b>DataLabel.Content</b> property.
	/// </remarks>
    public class DataLabel : DataLabelBase, IDataLabel
    {
        /// <summary>
        /// Only code inside this library can create data labels. FlexChart makes one in its
        /// constructor, bound to that chart.
        /// </summary>
        internal DataLabel(FlexChartBase chart)
            : base(chart)
        {
        }

        /// <summary>
        /// Gets or sets the position of the data labels.
        /// </summary>
        /// <example>
        ///   The following example places the data labels on the axes.
        ///   <code>
        ///     chart.DataLabel.Position = LabelPosition.Center;
        ///   </code>
        /// </example>
        public LabelPosition Position { get; set; }

        /// <summary>
        /// Gets or sets the control of data label overlapping.
        /// </summary>
        /// <example>
        ///   The following example resolves the overlapping data labels by hiding them.
        ///   <code>
        ///     chart.DataLabel.Overlapping = LabelOverlapping.Hide;
        ///   </code>
        /// </example>
        public LabelOverlapping Overlapping { get; set; } = LabelOverlapping.Show;

        /// <summary>
        /// Gets or sets whether to resolve data labels overlapping for <see cref="Overlapping"/> mode other than <b>Show</b>.
        /// </summary>
        /// <example>
        ///   The following example allows the overlapping data labels. And resolves the overlapping by hiding them.
        ///   <code>
        ///     chart.DataLabel.Overlapping = LabelOverlapping.Hide;
        ///     chart.DataLabel.OverlappingOptions = LabelOverlappingOptions.None;
        ///   </code>
        /// </example>
        public LabelOverlappingOptions OverlappingOptions { get; set; } = LabelOverlappingOptions.OutsidePlotArea;

        /// <summary>
        /// Gets or sets how to fit long labels in limited space.
        /// </summary>
        /// <example>
        ///   The following example specifies how long labels are displayed in limited space.
        ///   <code>
        ///     chart.DataLabel.ContentOptions = ContentOptions.EllipsisAll;
        ///   </code>
        /// </example>
        public ContentOptions ContentOptions { get; set; } = ContentOptions.WordWrap;

        /// <summary>
        /// Gets or sets the counting of labels not displaying on break with different auto range caused by data items hiding or showing.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.MaxAutoLabels = int.MaxValue 
        /// </code>
        /// </example>
        public int MaxAutoLabels { get; set; } = 100;

        /// <summary>
        /// Gets or sets the angle of data labels.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.Angle = 90;
        /// </code>
        /// </example>
        public int Angle { get; set; }

        /// <summary>
        /// Gets or sets the maximum width of data labels.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.MaxWidth = 200;
        /// </code>
        /// </example>
        public int MaxWidth { get; set; }

        /// <summary>
        /// Gets or sets the maximum lines of data labels.
        /// </summary>
        /// <example>
        /// <code>
        /// chart.DataLabel.MaxLines = 3;
        /// </code>
        /// </example>
        public int MaxLines { get; set; }
    }
}
