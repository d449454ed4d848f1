// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): the event
// arguments and delegates of the chart events the program handles. Written from the program's
// calls.
using System;
using System.ComponentModel;
using System.Drawing;

namespace C1.Win.C1Chart
{
    public delegate void PointStyleSelectEventHandler(object sender, PointStyleSelectEventArgs e);
    public delegate void PostDrawSeriesEventHandler(object sender, PostDrawSeriesEventArgs e);
    public delegate void ShowTooltipEventHandler(object sender, ShowTooltipEventArgs e);
    public delegate void TransformEventHandler(object sender, TransformEventArgs e);
    public delegate void AxisScrollEventHandler(object sender, AxisScrollEventArgs e);

    /// <summary>Asks whether a point style applies to a point; set Selected to apply it.</summary>
    public class PointStyleSelectEventArgs : EventArgs
    {
        public PointStyleSelectEventArgs(int seriesIndex, int pointIndex)
        {
            SeriesIndex = seriesIndex;
            PointIndex = pointIndex;
        }

        public int SeriesIndex { get; }
        public int PointIndex { get; }
        public bool Selected { get; set; }
    }

    /// <summary>Raised after a series is drawn; Graphics is the surface it was drawn
    /// on.</summary>
    public class PostDrawSeriesEventArgs : EventArgs
    {
        public PostDrawSeriesEventArgs(Graphics graphics, int groupIndex, int seriesIndex)
        {
            Graphics = graphics;
            GroupIndex = groupIndex;
            SeriesIndex = seriesIndex;
        }

        public Graphics Graphics { get; }
        public int GroupIndex { get; }
        public int SeriesIndex { get; }
    }

    /// <summary>Raised before the chart shows a tooltip over a point; the text can be
    /// changed.</summary>
    public class ShowTooltipEventArgs : EventArgs
    {
        public ShowTooltipEventArgs(int groupIndex, int seriesIndex, int pointIndex, string text)
        {
            GroupIndex = groupIndex;
            SeriesIndex = seriesIndex;
            PointIndex = pointIndex;
            TooltipText = text;
        }

        public int GroupIndex { get; }
        public int SeriesIndex { get; }
        public int PointIndex { get; }
        public string TooltipText { get; set; }
    }

    /// <summary>Raised when mouse interaction is about to change the axis ranges; the new
    /// ranges can be changed or the change cancelled.</summary>
    public class TransformEventArgs : CancelEventArgs
    {
        public TransformEventArgs(double minX, double maxX, double minY, double maxY, double minY2, double maxY2)
        {
            MinX = minX;
            MaxX = maxX;
            MinY = minY;
            MaxY = maxY;
            MinY2 = minY2;
            MaxY2 = maxY2;
        }

        public double MinX { get; set; }
        public double MaxX { get; set; }
        public double MinY { get; set; }
        public double MaxY { get; set; }
        public double MinY2 { get; set; }
        public double MaxY2 { get; set; }
    }

    /// <summary>Raised when an axis scroll bar moves.</summary>
    public class AxisScrollEventArgs : EventArgs
    {
        public AxisScrollEventArgs(AxisIdEnum axisId, double min, double max)
        {
            AxisId = axisId;
            Min = min;
            Max = max;
        }

        public AxisIdEnum AxisId { get; }
        public double Min { get; }
        public double Max { get; }
    }
}
