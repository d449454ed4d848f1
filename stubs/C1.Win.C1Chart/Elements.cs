// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): titles,
// legend, free chart labels, the tooltip settings and the mouse interaction settings. Written
// from the program's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1Chart
{
    /// <summary>Header or footer text of the chart.</summary>
    public class Title
    {
        private readonly C1Chart _chart;
        private string _text = "";
        private bool _visible = true;

        internal Title(C1Chart chart, CompassEnum compass)
        {
            _chart = chart;
            Compass = compass;
            Style = new Style { OnChanged = chart.Relayout, HorizontalAlignment = AlignHorzEnum.Center };
        }

        /// <summary>The title text; setting it drops the runs added with AppendRtfText.</summary>
        public string Text
        {
            get { return _text; }
            set { _text = value ?? ""; Runs.Clear(); _chart.Relayout(); }
        }

        public bool Visible { get { return _visible; } set { _visible = value; _chart.Relayout(); } }
        public CompassEnum Compass { get; set; }
        public Style Style { get; }

        /// <summary>Appends a run of text in its own colour, font and alignment (the text may
        /// hold line breaks).</summary>
        public void AppendRtfText(string text, Color color, Font font = null, HorizontalAlignment alignment = HorizontalAlignment.Left)
        {
            if (Runs.Count == 0 && _text.Length > 0) Runs.Add(new TextRun { Text = _text });
            Runs.Add(new TextRun { Text = text ?? "", Color = color, Font = font, Alignment = alignment });
            _text += text ?? "";
            _chart.Relayout();
        }

        internal sealed class TextRun
        {
            public string Text;
            public Color Color = Color.Empty;
            public Font Font;
            public HorizontalAlignment? Alignment;
        }

        internal readonly List<TextRun> Runs = new List<TextRun>();

        /// <summary>The size the title takes in the chart (empty when hidden or blank).</summary>
        public Size Size => _chart.TitleRectangle(this).Size;

        public Point Location => _chart.TitleRectangle(this).Location;

        internal bool Shown => _visible && !string.IsNullOrEmpty(_text);
    }

    /// <summary>The legend: one entry per shown series with its symbol and line.</summary>
    public class Legend
    {
        private readonly C1Chart _chart;
        private bool _visible;
        private string _text = "";
        private CompassEnum _compass = CompassEnum.East;

        internal Legend(C1Chart chart)
        {
            _chart = chart;
            Style = new Style { OnChanged = chart.Relayout };
        }

        public bool Visible { get { return _visible; } set { _visible = value; _chart.Relayout(); } }
        public string Text { get { return _text; } set { _text = value ?? ""; _chart.Relayout(); } }
        public CompassEnum Compass { get { return _compass; } set { _compass = value; _chart.Relayout(); } }
        public Orientation Orientation { get; set; } = Orientation.Vertical;
        public bool Reversed { get; set; }
        public Style Style { get; }
        public Size Size => _chart.LegendRectangle.Size;
        public Point Location => _chart.LegendRectangle.Location;
    }

    /// <summary>Where a chart label is attached: a pixel (Coordinate), a data coordinate, or a
    /// data point.</summary>
    public class AttachMethodData
    {
        internal Label Owner;
        private int _group, _series, _point;
        private double _x, _y;

        public int GroupIndex { get { return _group; } set { _group = value; Changed(); } }
        public int SeriesIndex { get { return _series; } set { _series = value; Changed(); } }
        public int PointIndex { get { return _point; } set { _point = value; Changed(); } }
        public double X { get { return _x; } set { _x = value; Changed(); } }
        public double Y { get { return _y; } set { _y = value; Changed(); } }

        private void Changed()
        {
            Owner?.Changed();
        }
    }

    /// <summary>A free text label drawn on the chart next to its attach point.</summary>
    public class Label
    {
        internal LabelsCollection Owner;
        private string _text = "";
        private bool _visible;
        private LabelCompassEnum _compass = LabelCompassEnum.East;
        private AttachMethodEnum _attach = AttachMethodEnum.DataIndex;
        private Size? _size;
        private int _offset;

        internal Label(Style defaults)
        {
            AttachMethodData = new AttachMethodData { Owner = this };
            Style = new Style { OnChanged = Changed };
            if (defaults != null)
            {
                Style.BackColor = defaults.BackColor;
                Style.BackColor2 = defaults.BackColor2;
                Style.GradientStyle = defaults.GradientStyle;
                Style.ForeColor = defaults.ForeColor;
                Style.Font = defaults.Font;
                Style.HorizontalAlignment = defaults.HorizontalAlignment;
                Style.VerticalAlignment = defaults.VerticalAlignment;
                Style.Autowrap = defaults.Autowrap;
                Style.Rotation = defaults.Rotation;
                Style.Border.BorderStyle = defaults.Border.BorderStyle;
                Style.Border.Color = defaults.Border.Color;
            }
        }

        public string Text { get { return _text; } set { _text = value ?? ""; Changed(); } }
        public bool Visible { get { return _visible; } set { _visible = value; Changed(); } }
        public LabelCompassEnum Compass { get { return _compass; } set { _compass = value; Changed(); } }
        public AttachMethodEnum AttachMethod { get { return _attach; } set { _attach = value; Changed(); } }
        public AttachMethodData AttachMethodData { get; }
        public Style Style { get; }
        public int Offset { get { return _offset; } set { _offset = value; Changed(); } }
        public bool Connected { get; set; }
        public string Name { get; set; }
        public object Tag { get; set; }

        /// <summary>The label's size: as set, or else the size of its text.</summary>
        public Size Size
        {
            get { return _size ?? NaturalSize(); }
            set { _size = value; Changed(); }
        }

        internal bool SizeSet => _size.HasValue;

        internal Size NaturalSize()
        {
            var chart = Owner?.Chart;
            if (chart == null) return Size.Empty;
            using (var bmp = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bmp))
                return Style.MeasureText(g, _text, chart.Font, 0);
        }

        internal void Changed()
        {
            Owner?.Chart.Invalidate();
        }
    }

    public class LabelsCollection : IEnumerable
    {
        internal readonly C1Chart Chart;
        private readonly List<Label> _list = new List<Label>();

        internal LabelsCollection(C1Chart chart) { Chart = chart; }

        public int Count => _list.Count;

        public int Capacity { get { return _list.Capacity; } set { if (value >= _list.Count) _list.Capacity = value; } }
        public Label this[int index] => _list[index];

        public Label AddNewLabel()
        {
            var l = new Label(Chart.ChartLabels.DefaultLabelStyle) { Owner = this };
            _list.Add(l);
            Chart.Invalidate();
            return l;
        }

        public void Remove(Label label)
        {
            if (_list.Remove(label)) Chart.Invalidate();
        }

        public void RemoveAt(int index)
        {
            _list.RemoveAt(index);
            Chart.Invalidate();
        }

        public void Clear()
        {
            _list.Clear();
            Chart.Invalidate();
        }

        public IEnumerator GetEnumerator() => _list.ToArray().GetEnumerator();
    }

    public class ChartLabels
    {
        internal ChartLabels(C1Chart chart)
        {
            DefaultLabelStyle = new Style { OnChanged = chart.Invalidate };
            LabelsCollection = new LabelsCollection(chart);
        }

        public Style DefaultLabelStyle { get; }
        public LabelsCollection LabelsCollection { get; }
    }

    /// <summary>Tooltip settings: when enabled the chart shows a tip over data points (the text
    /// can be changed in the ShowTooltip event).</summary>
    public class ChartToolTip
    {
        public bool Enabled { get; set; }
        public int AutomaticDelay { get; set; } = 500;
        public int InitialDelay { get; set; } = 500;
        public int AutoPopDelay { get; set; } = 5000;
        public string PlotElement { get; set; }
    }

    /// <summary>A mouse action of the chart: dragging with the given button and modifier key
    /// zooms, translates or scales the given axes.</summary>
    public class Action
    {
        internal Action(string name) { Name = name; }
        public string Name { get; }
        public AxisFlagEnum Axis { get; set; } = AxisFlagEnum.AxisXY;
        public Keys Modifier { get; set; } = Keys.None;
        public MouseButtons MouseButton { get; set; } = MouseButtons.Left;
        public bool Enabled { get; set; } = true;

        internal bool Matches(MouseButtons button, Keys modifiers)
        {
            return Enabled && button == MouseButton && modifiers == Modifier;
        }

        /// <summary>Reads the "axes;modifier;button" form (e.g. "AxisX;Control;Left").</summary>
        internal void Parse(string data)
        {
            if (string.IsNullOrEmpty(data)) return;
            var parts = data.Split(';');
            if (parts.Length > 0)
            {
                string a = parts[0].Trim();
                Axis = a == "AxisX" ? AxisFlagEnum.AxisX : a == "AxisY" ? AxisFlagEnum.AxisY : a == "None" ? AxisFlagEnum.None : AxisFlagEnum.AxisXY;
            }
            if (parts.Length > 1)
            {
                Keys k;
                Modifier = Enum.TryParse(parts[1].Trim(), true, out k) ? k : Keys.None;
            }
            if (parts.Length > 2)
            {
                MouseButtons b;
                MouseButton = Enum.TryParse(parts[2].Trim(), true, out b) ? b : MouseButtons.Left;
            }
        }

        internal string Format()
        {
            string a = Axis == AxisFlagEnum.AxisX ? "AxisX" : Axis == AxisFlagEnum.AxisY ? "AxisY" : Axis == AxisFlagEnum.None ? "None" : "AxesXY";
            return a + ";" + Modifier + ";" + MouseButton;
        }
    }

    public class ActionsCollection : IEnumerable
    {
        private readonly List<Action> _list = new List<Action>();

        internal ActionsCollection()
        {
            _list.Add(new Action("Zoom") { Modifier = Keys.Alt, Axis = AxisFlagEnum.AxisXY });
            _list.Add(new Action("Translate") { Modifier = Keys.Shift, Axis = AxisFlagEnum.AxisXY });
            _list.Add(new Action("Scale") { Modifier = Keys.Control, Axis = AxisFlagEnum.AxisXY });
            _list.Add(new Action("Rotate") { Modifier = Keys.None, Axis = AxisFlagEnum.AxisXY });
        }

        public Action this[string name] => _list.Find(a => string.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase));
        public Action this[int index] => _list[index];
        public int Count => _list.Count;
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>Mouse interaction of the chart (zoom with a rubber band, translate and scale by
    /// dragging). Rotation has no effect on a flat chart.</summary>
    public class Interaction
    {
        public bool Enabled { get; set; }
        public ActionsCollection Actions { get; } = new ActionsCollection();

        public string ZoomData { get { return Actions["Zoom"].Format(); } set { Actions["Zoom"].Parse(value); } }
        public string TranslationData { get { return Actions["Translate"].Format(); } set { Actions["Translate"].Parse(value); } }
        public string ScaleData { get { return Actions["Scale"].Format(); } set { Actions["Scale"].Parse(value); } }
        public string RotateData { get { return Actions["Rotate"].Format(); } set { Actions["Rotate"].Parse(value); } }
    }
}
