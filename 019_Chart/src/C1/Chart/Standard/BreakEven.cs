using System.Drawing;

namespace C1.Chart.Standard
{
    /// <summary>
    /// Represents the BreakEven series, which can be used to display Break-Even analysis plotted on an <see cref="FlexChart"/>.
    /// </summary>
    /// <seealso cref="FlexChart.ChartType"/>
    /// <seealso cref="FlexChart.Series"/>
    /// <seealso cref="Series.Binding"/>
    /// <seealso cref="Series.BindingX"/>
    public class BreakEven : Series, IBreakEven
    {
        /// <summary>
        /// The helper supplies this series' values, draws its extra break-even elements and builds
        /// its legend entries.
        /// </summary>
        BreakEvenHelper _Helper;

        /// <summary>
        /// Each style is built once per instance and the getters hand back that same object, so
        /// callers change these styles in place, as the examples' nested initializers do.
        /// </summary>
        ChartStyle _safetyMarginStyle =
            new ChartStyle { Fill = Color.FromArgb(BreakEvenHelper.SafetyMarginColor) };
        ChartStyle _salesRevenueStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.SalesRevenueColor), StrokeThickness = 3 };
        ChartStyle _totalCostStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.TotalCostColor), StrokeThickness = 3 };
        ChartStyle _fixedCostStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.FixedCostColor), StrokeThickness = 3 };
        ChartStyle _variableCostStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.VariableCostColor), StrokeThickness = 3 };
        ChartStyle _marginalProfitStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.MarginalProfitColor), StrokeThickness = 3 };
        ChartStyle _breakEvenStyle =
            new ChartStyle { Stroke = Color.FromArgb(BreakEvenHelper.BreakEvenColor), StrokeThickness = 3 };

        /// <summary>
        /// Initializes a new instance of the <see cref="BreakEven"/> class.
        /// </summary>
        public BreakEven()
        {
            // The helper is created before Name and the profit and loss fills are set.
            _Helper = new BreakEvenHelper(this);
            Name = BreakEvenHelper.SeriesName;
            // The series' own fill paints the profit area and AltStyle paints the loss area.
            Style.Fill = Color.FromArgb(BreakEvenHelper.ProfitAreaColor);
            AltStyle = new ChartStyle() { Fill = Color.FromArgb(BreakEvenHelper.LossAreaColor) };
        }

        /// <summary>
        /// Gets or sets a value indicating fixed cost of a series.
        /// </summary>
        public double FixedCost { get; set; }
        /// <summary>
        /// Gets or sets a value indicating variable cost of a series.
        /// </summary>
        public double VariableCost { get; set; }
        /// <summary>
        /// Gets or sets a value indicating sales price for a series.
        /// </summary>
        public double SalesPrice { get; set; }

        /// <summary>
        /// Gets the customized style settings for the safety margin.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the safety margin style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, SafetyMarginStyle = { Fill = Color.Red } });
        /// </code>
        /// </example>
        public ChartStyle SafetyMarginStyle
        {
            get { return _safetyMarginStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the sales revenue.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the sales revenue line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, SalesRevenueStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle SalesRevenueStyle
        {
            get { return _salesRevenueStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the total cost.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the total cost line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, TotalCostStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle TotalCostStyle
        {
            get { return _totalCostStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the fixed cost.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the fixed cost line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, FixedCostStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle FixedCostStyle
        {
            get { return _fixedCostStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the variable cost.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the variable cost line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, VariableCostStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle VariableCostStyle
        {
            get { return _variableCostStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the marginal profit.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the marginal profit line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, MarginalProfitStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle MarginalProfitStyle
        {
            get { return _marginalProfitStyle; }
        }
        /// <summary>
        /// Gets the customized style settings for the break even line.
        /// </summary>
        /// <example>
        /// The following example demonstrates how to set properties for the break even line style:
        /// <code>
        /// chart.Series.Add(new BreakEven() { FixedCost = 2.5, VariableCost = 1, SalesPrice = 1.75, BreakEvenStyle = { Stroke = Color.Red, StrokeThickness = 1 } });
        /// </code>
        /// </example>
        public ChartStyle BreakEvenStyle
        {
            get { return _breakEvenStyle; }
        }

        /// <inheritdoc/>
        public override double[] GetValues(int dim)
        {
            // Values come from the helper, so the series does not plot bound data directly.
            return _Helper.GetValues(dim);
        }

        void ISeries.OnRendered(IRenderEngine engine)
        {
            // The break-even elements are drawn by the helper when the series' rendered callback
            // runs.
            _Helper.Render(engine);
        }

        /// <inheritdoc/>
        protected override ChartType? GetChartType()
        {
            // The series always reports Line, whatever chart type the chart uses.
            return C1.Chart.ChartType.Line;
        }

        /// <inheritdoc/>
        protected override _Style GetStyle(string name = null)
        {
            // Each element name selects one of the seven styles. Any other name, including null,
            // falls back to the base series style. ToStyle builds a new _Style on every call, so
            // the result is a snapshot of the current settings.
            switch (name)
            {
                case "SafetyMargin":
                    return SafetyMarginStyle.ToStyle();
                case "SalesRevenue":
                    return SalesRevenueStyle.ToStyle();
                case "TotalCost":
                    return TotalCostStyle.ToStyle();
                case "FixedCost":
                    return FixedCostStyle.ToStyle();
                case "VariableCost":
                    return VariableCostStyle.ToStyle();
                case "MarginalProfit":
                    return MarginalProfitStyle.ToStyle();
                case "BreakEven":
                    return BreakEvenStyle.ToStyle();
                default:
                    return base.GetStyle(name);
            }
        }

        int ISeries.GetLegendItemLength()
        {
            // The legend item count comes from the helper, so this one series can add several
            // legend entries. The index is passed through unchanged.
            return _Helper.GetLegendItemLength();
        }
        string ISeries.GetLegendItemName(int index)
        {
            return _Helper.GetLegendItemName(index);
        }
        _Style ISeries.GetLegendItemStyle(int index)
        {
            return _Helper.GetLegendItemStyle(index);
        }
        ChartType ILegendItemsProvider.GetChartType(int index)
        {
            // The chart type used for each legend entry also comes from the helper, so entries can
            // draw differently.
            return _Helper.GetLegendItemChartType(index);
        }
    }
}
