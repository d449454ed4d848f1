// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): the
// enumerations that the program's chart code names. Written from the program's calls; only the
// values the program uses, plus a neutral first value where one is needed as a default.
using System;

namespace C1.Win.C1Chart
{
    public enum Chart2DTypeEnum { XYPlot, Bar, Area, Gantt, Step, Pie, Scatter }

    public enum ChartTypeEnum { XYPlot = Chart2DTypeEnum.XYPlot, Bar = Chart2DTypeEnum.Bar, Area = Chart2DTypeEnum.Area, Gantt = Chart2DTypeEnum.Gantt }

    public enum SymbolShapeEnum { None, Dot, Box, Tri, Diamond, Star, VerticalLine, HorizontalLine, Cross, Circle, Square, InvertedTri }

    public enum LinePatternEnum { Solid, Dash, Dot, DashDot, DashDotDot, None }

    public enum FillTypeEnum { Solid, Gradient, Hatch }

    public enum GradientStyleEnum { None, Horizontal, Vertical, ForwardDiagonal, BackwardDiagonal, VerticalCenter, HorizontalCenter }

    public enum HatchStyleEnum { WideDownwardDiagonal, WideUpwardDiagonal, Cross, DiagonalCross }

    public enum BorderStyleEnum { None, Solid, Dashed, Dotted }

    public enum AlignHorzEnum { General, Near, Center, Far }

    public enum AlignVertEnum { Top, Center, Bottom }

    public enum RotationEnum { Rotate0, Rotate90, Rotate180, Rotate270 }

    public enum CompassEnum { North, South, East, West }

    public enum LabelCompassEnum { Auto, North, South, East, West, NorthEast, NorthWest, SouthEast, SouthWest }

    public enum AttachMethodEnum { Coordinate, DataCoordinate, DataIndex }

    public enum CoordinateFocusEnum { XCoord, YCoord, XandYCoord }

    public enum FormatEnum { General, NumericGeneral, NumericManual, NumericPercent, NumericPercentage, NumericCurrency, DateShort, DateLong, DateManual, FullDateTime }

    public enum AnnotationMethodEnum { Values, ValueLabels, Mixed }

    public enum TickMarksEnum { None, Outside, Inside, Cross }

    public enum ScrollBarAppearanceEnum { Normal, XP, AlwaysVisible }

    public enum SeriesDisplayEnum { Show, Hide }

    public enum AlarmZoneShapeEnum { Rectangle, Ellipse, CompleteSpan }

    [Flags]
    public enum PointStyleSelectionEnum { Custom = 0, All = 1, Click = 2, ReplaceStyle = 4 }

    [Flags]
    public enum AxisFlagEnum { None = 0, AxisX = 1, AxisY = 2, AxisXY = 3, AxisY2 = 4 }

    public enum AxisIdEnum { X, Y, Y2 }

    public enum ChartRegionEnum { Outside, Header, Footer, Legend, ChartArea, PlotArea, AxisX, AxisY, AxisY2, ChartLabel }

    public enum HighlightActivationEnum { OnMouseOver, PointUnderCursor, OnMouseClick }

    public enum DataAppearanceEnum { ColorAndTransparency, AllChanges }

    public enum PrintScaleEnum { SinglePage, Stretch, Tile }
}
