/*
 * Draws a break-even analysis from a series' fixed cost, variable cost and sales price, and
 * supplies its nine legend entries. GetValues derives the break-even quantity, FixedCost /
 * (SalesPrice - VariableCost), and samples ten points from zero up toward 1.3 times it, either as
 * quantities or as revenue. Render takes both samplings and stops if either is null, which happens
 * when the margin is zero. It then draws three filled triangles and five stroked lines, each one
 * only when its named style exists. The legend methods use one shared index order, 0 to 8, for
 * names, styles and chart types.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Text;

namespace C1.Chart
{
	[EditorBrowsable(EditorBrowsableState.Never)]
    public class BreakEvenHelper
    {
    	IBreakEven _brakEven;
    	public BreakEvenHelper(IBreakEven series)
    	{
    		_brakEven = series;
    	}

    	public double[] GetValues(int dim)
    	{
    		// The margin is the profit per unit; with a zero margin the break-even division is
    		// impossible, so null is returned and Render draws nothing.
    		double margin = _brakEven.SalesPrice - _brakEven.VariableCost;
    		if (margin == 0) return null;
			double beven = _brakEven.FixedCost / margin;

    		// Example: FixedCost 1000, SalesPrice 15, VariableCost 5 gives margin 10, break-even
    		// 100 and max 130.
    		double max = (beven * 1.3);
    		double[] values = new double[10];
    		// Only i = 0 to 9 are used, so the last sample is 9/10 of max, which is 117 in the
    		// example. With dim 0 it is revenue, 117 * 15 = 1755; any dim other than 0 or 1 leaves
    		// all zeros.
    		for (var i = 0; i < 10; i++)
    		{
				if (dim == 0)
				{
				    values[i] = i * max / 10 * _brakEven.SalesPrice;
				}
				else if (dim == 1)
				{
					values[i] = (i * max / 10);
				}
    		}
    		return values;
    	}

    	public void Render(IRenderEngine eng)
		{
			var chart = _brakEven.Chart;
			var xa = chart.AxisX;
			var ya = chart.AxisY;

			var xs = this.GetValues(1);
			var xv = this.GetValues(0);
			if (xs == null || xv == null)
				return;

			// Clipping to the plot area keeps the fills and lines from spilling over the axes.
			var clip = ChartOptionReader.GetContentRect(chart, xa, ya);
			eng.SetClipRect(clip);

			double margin = _brakEven.SalesPrice - _brakEven.VariableCost;
			double beven = _brakEven.FixedCost / margin;
			// This equals fixed plus variable cost at the last quantity: 1000 + 1755 - 10 * 117 =
			// 1585 = 1000 + 5 * 117 in the example.
			double totalCost = _brakEven.FixedCost + xv[xv.Length - 1] - margin * xs[xs.Length - 1];

			//fill safe area
			// fill: safe
			_Style safeStyle = ((IStyleProvider)_brakEven).GetStyle(null);
			// The profit triangle joins the revenue end, the break-even point and the total cost
			// end. After each fill, the fill is reset to null so the fill does not carry over to
			// later drawing.
			if (safeStyle != null && safeStyle.Fill != null)
			{
				eng.SetFill(safeStyle.Fill);
				eng.DrawPolygon(
					new double[] 
					{
						xa.Convert(xs[xs.Length - 1]),
						xa.Convert(beven),
						xa.Convert(xs[xs.Length - 1])
					},
					new double[] 
					{
						ya.Convert(xv[xv.Length - 1]),
						ya.Convert(beven * _brakEven.SalesPrice),
						ya.Convert(totalCost)
					});
				eng.SetFill(null);
			}

			// fill: not safe
			_Style hazardStyle = ((IStyleProvider)_brakEven).GetStyle("AltStyle");
			if (hazardStyle != null && hazardStyle.Fill != null)
			{
				eng.SetFill(hazardStyle.Fill);
				// The loss triangle joins the origin, the break-even point and the fixed cost at
				// the first quantity, which is zero.
				eng.DrawPolygon(
					new double[] 
					{
						xa.Convert(xs[0]),
						xa.Convert(beven),
						xa.Convert(xs[0])
					},
					new double[] 
					{
						ya.Convert(0),
						ya.Convert(beven * _brakEven.SalesPrice),
						ya.Convert(_brakEven.FixedCost)
					});
				eng.SetFill(null);
			}

			// lines:
			// line: safety margin
			_Style safetyMarginStyle = ((IStyleProvider)_brakEven).GetStyle("SafetyMargin");
			// Each of the three areas needs a Fill in its style; the lines below only need the
			// style itself to exist.
			if (safetyMarginStyle != null && safetyMarginStyle.Fill != null)
			{
				eng.SetFill(safetyMarginStyle.Fill);
				eng.DrawPolygon(
					new double[] 
					{
						xa.Convert(xs[xs.Length - 1]),
						xa.Convert(beven),
						xa.Convert(xs[xs.Length - 1])
					},
					new double[] 
					{
						ya.Convert(xs[xs.Length - 1] * (_brakEven.SalesPrice - _brakEven.VariableCost)),
						ya.Convert(_brakEven.FixedCost),
						ya.Convert(_brakEven.FixedCost)
					});
				eng.SetFill(null);
			}

			////line: income
			_Style incomeStyle = ((IStyleProvider)_brakEven).GetStyle("SalesRevenue");
			if (incomeStyle != null)
			{
				SetStrokeStyle(eng, incomeStyle);
				eng.DrawLine(xa.Convert(0), ya.Convert(0), xa.Convert(xs[xs.Length - 1]), ya.Convert(xv[xv.Length - 1]));
			}

			////line: TotalCosts
			_Style totalCostsStyle = ((IStyleProvider)_brakEven).GetStyle("TotalCost");
			if (totalCostsStyle != null)
			{
				SetStrokeStyle(eng, totalCostsStyle);
				// The total cost line rises from the fixed cost at zero quantity to the total cost
				// at the last sampled quantity.
				eng.DrawLine(xa.Convert(xs[0]), ya.Convert(_brakEven.FixedCost), xa.Convert(xs[xs.Length - 1]), ya.Convert(totalCost));
			}

			////line: FixedCosts
			_Style fixedCostsStyle = ((IStyleProvider)_brakEven).GetStyle("FixedCost");
			if (fixedCostsStyle != null)
			{
				SetStrokeStyle(eng, fixedCostsStyle);
				eng.DrawLine(xa.Convert(xs[0]), ya.Convert(_brakEven.FixedCost), xa.Convert(xs[xs.Length - 1]), ya.Convert(_brakEven.FixedCost));
			}

			////line: VariableCosts
			_Style variableCostsStyle = ((IStyleProvider)_brakEven).GetStyle("VariableCost");
			if (variableCostsStyle != null)
			{
				SetStrokeStyle(eng, variableCostsStyle);
				eng.DrawLine(xa.Convert(xs[0]), ya.Convert(0), xa.Convert(xs[xs.Length - 1]), ya.Convert(xs[xs.Length - 1] * _brakEven.VariableCost));
			}

			////line: Profit
			_Style profitStyle = ((IStyleProvider)_brakEven).GetStyle("MarginalProfit");
			if (profitStyle != null)
			{
				SetStrokeStyle(eng, profitStyle);
				eng.DrawLine(xa.Convert(xs[0]), ya.Convert(0), xa.Convert(xs[xs.Length - 1]), ya.Convert(xs[xs.Length - 1] * (_brakEven.SalesPrice - _brakEven.VariableCost)));
			}

			////line: break even
			_Style feStyle = ((IStyleProvider)_brakEven).GetStyle("BreakEven");
			if (feStyle != null)
			{
				SetStrokeStyle(eng, feStyle);
				// The two lines meet at the break-even point, one dropping to the x axis and one
				// running left to quantity zero.
				eng.DrawLine(xa.Convert(beven), ya.Convert(0), xa.Convert(beven), ya.Convert(beven * _brakEven.SalesPrice));
				eng.DrawLine(xa.Convert(0), ya.Convert(beven * _brakEven.SalesPrice), xa.Convert(beven), ya.Convert(beven * _brakEven.SalesPrice));
			}
		}

		/// <summary>
		/// Sets the stroke of the rendering engine from the given style.
		/// </summary>
		/// <param name="style">The style to apply.</param>
		void SetStrokeStyle(IRenderEngine eng, _Style style)
		{
			eng.SetStroke(style.Stroke);
			// A style without a positive thickness is drawn three units thick.
			eng.SetStrokeThickness(style.StrokeThickness > 0 ? style.StrokeThickness : 3);
		}
		#region legend support
		public int GetLegendItemLength()
		{
			// Nine entries: three areas followed by six lines, in the same order as SeriesName and
			// GetLegendItemStyle.
			return 9;
		}

		public static string SeriesName = "Profit Area,Loss Area,Safety Margin,Sales Revenue,Total Cost,Fixed Cost,Variable Cost,Marginal Profit,Break Even";
		public static int ProfitAreaColor = unchecked((int)4278222848); // rgb(0,128,0)
		public static int LossAreaColor = unchecked((int)2164195328); // rgb(255,0,0)
		public static int SafetyMarginColor = unchecked((int)4287688336); // rgb(144,238,144)
		public static int SalesRevenueColor = unchecked((int)4278190219); // rgb(0, 0, 0x8b)
		public static int TotalCostColor = unchecked((int)4294901760); // rgb(255, 0, 0)
		public static int FixedCostColor = unchecked((int)4286611584); // rgb(128,128,128)
		public static int VariableCostColor = unchecked((int)4289309097); // rgb(169,169,169)
		public static int MarginalProfitColor = unchecked((int)4278215680); // rgb(0,100,0)
		public static int BreakEvenColor = unchecked((int)4289774814); // rgb(176,196,222)

		public string GetLegendItemName(int i)
		{
			string retVal = null;

			// A Name with commas is split per entry, so "A, B" gives "B" for index 1 and null for
			// index 2. A Name without commas is returned for every index, and an empty Name gives
			// null.
			if (!string.IsNullOrEmpty(_brakEven.Name) )
			{
				if (_brakEven.Name.IndexOf(",") >= 0)
				{
					string[] names = _brakEven.Name.Split(new char [] { ',' });
					if (names != null && names.Length - 1 >= i)
					{
						retVal = names[i].Trim();
					}
				}
				else
				{
					retVal = _brakEven.Name;
				}
			}

			return retVal;
		}

		/// <summary>
		/// Index 0 uses the series' default style for the profit area and index 1 uses AltStyle for
		/// the loss area; indices outside 0 to 8 give null.
		/// </summary>
		public _Style GetLegendItemStyle(int index)
		{
			switch (index)
			{
				case 0:
					return ((IStyleProvider)_brakEven).GetStyle(null);
				case 1:
					return ((IStyleProvider)_brakEven).GetStyle("AltStyle");
				case 2:
					return ((IStyleProvider)_brakEven).GetStyle("SafetyMargin");
				case 3:
					return ((IStyleProvider)_brakEven).GetStyle("SalesRevenue");
				case 4:
					return ((IStyleProvider)_brakEven).GetStyle("TotalCost");
				case 5:
					return ((IStyleProvider)_brakEven).GetStyle("FixedCost");
				case 6:
					return ((IStyleProvider)_brakEven).GetStyle("VariableCost");
				case 7:
					return ((IStyleProvider)_brakEven).GetStyle("MarginalProfit");
				case 8:
					return ((IStyleProvider)_brakEven).GetStyle("BreakEven");
			}
			return null;
		}

    	/// <summary>
    	/// Indices 0 to 2 are the filled areas; indices 3 and up show as lines.
    	/// </summary>
    	public ChartType GetLegendItemChartType(int index)
    	{
			// handle faked lines
			if (index >= 3)
				return ChartType.Line;

			return ChartType.Area;
    	}
		#endregion


	}
}
