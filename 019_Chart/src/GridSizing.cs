/*
 * Splits a width or height among the columns or rows of a grid of plot areas. A column's size
 * definition is the Width of the plot area in row 0 of that column, and a row's is the Height of
 * the plot area in column 0, defaulting to one star. layoutItems then gives absolute entries their
 * fixed size and shares the rest among star and auto entries.
 */
using System;
using System.Collections.Generic;
using C1.Chart;

class GridSizing
{
    /// <summary>
    /// Returns the first matching plot area's Width, and a column without a row-0 plot area gets
    /// 1*.
    /// </summary>
    static GridLength GetColumnWidth(int col, IList<IPlotArea> list)
    {
        var res = new GridLength(1, GridUnitType.Star);

        for (int i = 0; i < list.Count; i++)
        {
            var pd = list[i];
            if (pd.Column == col && pd.Row == 0)
                return pd.Width;
        }

        return res;
    }

    static GridLength GetRowHeight(int row, IList<IPlotArea> list)
    {
        var res = new GridLength(1, GridUnitType.Star);

        for (int i = 0; i < list.Count; i++)
        {
            var pd = list[i];
            if (pd.Row == row && pd.Column == 0)
                return pd.Height;
        }

        return res;
    }

    public static double[] ComputeColumnSizes(double width, int ncols, IList<IPlotArea> plots)
    {
        // At least one column is required.
        if (ncols <= 0) throw new ArgumentException("ncols");
        GridLength[] columns = new GridLength[ncols];
        for (int i = 0; i < ncols; i++)
        {
            GridLength lenDef = GetColumnWidth(i, plots);
            columns[i] = lenDef;
        }
        return layoutItems(width, ncols, columns);
    }

    public static double[] ComputeRowSizes(double height, int nrows, IList<IPlotArea> plots)
    {
        if (nrows <= 0) throw new ArgumentException("nrows");
        GridLength[] rows = new GridLength[nrows];
        for (int i = 0; i < nrows; i++)
        {
            GridLength lenDef = GetRowHeight(i, plots);
            rows[i] = lenDef;
        }
        return layoutItems(height, nrows, rows);
    }

    private static double[] layoutItems(double size, int itemCount, GridLength[] rows)
    {
        var res = new double[itemCount];
        double usedSize = 0;
        double starCount = 0;

        // Auto entries are weighted as one star.
        for (int i = 0; i < itemCount; i++)
        {
            if (rows[i].IsAbsolute)
            {
                res[i] = rows[i].Value;
                usedSize += res[i];
            }
            else if (rows[i].IsStar)
            {
                starCount += rows[i].Value;
            }
            else if (rows[i].IsAuto)
                starCount += 1;
        }

        // Remaining space per star unit. With size 500 and entries 100 absolute, 1* and 3*,
        // starSize = 400 / 4 = 100, giving 100, 100 and 300. With no star or auto entries
        // starCount is 0, but starSize is then never used.
        double starSize = (size - usedSize) / starCount;
        for (int i = 0; i < itemCount; i++)
        {
            if (rows[i].IsStar)
                res[i] = starSize * rows[i].Value;
            else if (rows[i].IsAuto)
                res[i] = starSize;
            // Absolute entries larger than the space leave a negative remainder, so negative
            // results are clamped to 0.
            if (res[i] < 0) res[i] = 0;
        }
        return res;
    }
}
