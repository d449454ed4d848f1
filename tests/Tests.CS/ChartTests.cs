/*
 * Renders FlexChart setups through a sink that draws nothing, so each test only checks that layout
 * and series processing finish. Render lays the chart out in a 400 by 300 area, with text sized by
 * the sink's fixed metrics.
 */
using System;
using System.Threading.Tasks;
using C1.Chart;
using C1.Chart.Standard;
using C1.Util;
using Xunit;

namespace Tests.CS
{
    public class ChartTests
    {
        public class Point
        {
            public double X { get; set; }
            public double Y { get; set; }
            public DateTime Date { get; set; }
        }

        private class NoRendering : IRendering
        {
            public void SetFill(object fill) { }
            public void SetStroke(object stroke) { }
            public void SetStrokeThickness(double thickness) { }
            public void SetStrokePattern(object pattern) { }
            public void SetFont(object font) { }
            public void SetClipRect(double x, double y, double w, double h) { }
            public void ResetClipRect() { }
            /// <summary>
            /// Only measurement returns values: 7 units wide per character and 12 high, so "Jun" is
            /// 21 by 12 and a null string measures 0 by 12.
            /// </summary>
            public void MeasureString(string s, double maxWidth, out double width, out double height) { width = 7 * (s ?? "").Length; height = 12; }
            public void DrawLine(double x1, double y1, double x2, double y2) { }
            public void DrawLines(double[] xs, double[] ys) { }
            public void DrawRect(double x, double y, double w, double h) { }
            public void DrawEllipse(double cx, double cy, double rx, double ry) { }
            public void DrawPolygon(double[] xs, double[] ys) { }
            public void DrawString(string s, double x, double y, double cx, double cy, double angle) { }
            public void DrawImage(object image, double x, double y, double w, double h) { }
        }

        private static void Render(FlexChart chart)
        {
            ((IRenderingElement)chart).Render(new NoRendering(), 0, 0, 400, 300);
        }

        [Fact]
        public void DateAxisWithMonthUnitAndMajorUnitBelowHalfRenders()
        {
            var chart = new FlexChart { ChartType = ChartType.Line };
            chart.AxisX.TimeUnit = TimeUnits.Month;
            // A 0.4 major unit with months as the time unit asks for ticks less than half a month
            // apart across January to June.
            chart.AxisX.MajorUnit = 0.4;
            chart.Series.Add(new Series
            {
                Binding = "Y", BindingX = "Date",
                DataSource = new[] { new Point { Date = new DateTime(2020, 1, 1), Y = 1 }, new Point { Date = new DateTime(2020, 6, 1), Y = 2 } }
            });
            // Rendering runs on a pool thread so that a layout that never ends fails after 10
            // seconds instead of stalling the run.
            Assert.True(Task.Run(() => Render(chart)).Wait(10000), "rendering did not end");
        }

        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void LineSymbolsWithAlternateStyleRenderAMissingValue(bool interpolateNulls)
        {
            var chart = new FlexChart { ChartType = ChartType.LineSymbols };
            // Both settings run, because the NaN at X = 1 is either bridged or left as a gap next
            // to symbols drawn in the red alternate style.
            chart.Options.InterpolateNulls = interpolateNulls;
            chart.Series.Add(new Series
            {
                Binding = "Y", BindingX = "X", AltStyle = new ChartStyle { Fill = System.Drawing.Color.Red },
                DataSource = new[] { new Point { X = 0, Y = 1 }, new Point { X = 1, Y = double.NaN }, new Point { X = 2, Y = -2 }, new Point { X = 3, Y = 3 } }
            });
            // The test passes when Render returns without an exception.
            Render(chart);
        }
    }
}
