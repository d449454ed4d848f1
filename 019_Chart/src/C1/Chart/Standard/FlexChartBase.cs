using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;

namespace C1.Chart.Standard
{
	/// <summary>
	/// Represents a base class for the Flex Chart controls.
	/// </summary>
	/// <remarks>
	/// <para>The <see cref="FlexChartBase"/> control is a base class for several Flex Chart controls
	/// which include the Flex Cartesian chart, Flex Pie and Flex Radar controls.</para>
	/// <para>The common behaviors exposed by this base class are palette management, such as
	/// through the <see cref="Palette"/> property, and the use of titles for the chart through
	/// the <see cref="Header"/> and <see cref="Footer"/> properties.
	/// </para>
	/// </remarks>
	public class FlexChartBase : IChartBase, IStyleProvider, IPalette, IBrushConverter, IMetricProvider, C1.Util.IRenderingElement, IFontConverter
    {
        private Legend _Legend;
        /// <summary>
        /// Colors are served through this helper, which is rebuilt whenever Palette changes.
        /// </summary>
        private PaletteHelper _PaletteHelper = new PaletteHelper();

        Palette _Palette;
        Title _Header = new Title();
        Title _Footer = new Title();

        Dictionary<string, double> _Metrics = new Dictionary<string, double>();

        /// <summary>
        /// Gets or sets the foreground color.
        /// </summary>
        /// <example>
        /// <code>
        /// this._FlexChart.ForeColor = Color.PaleGoldenrod;
        /// </code>
        /// </example>
        public Color ForeColor { get; set; } = Color.Black;
        /// <summary>
        /// Gets or sets the background color.
        /// </summary>
        /// <example>
        /// <code>
        /// this._FlexChart.BackColor = Color.PaleGoldenrod;
        /// </code>
        /// </example>
        public Color BackColor { get; set; } = Color.White;

        /// <summary>
        /// Gets or sets a text font.
        /// </summary>
        /// <example>
        /// <code>
        /// this._FlexChart.Font = new Font { FontName = "Tahoma", FontSize = 12 };
        /// </code>
        /// </example>
        public Font Font { get; set; } = new Font { FontName = "Arial", FontSize = 12 };

        /// <summary>
        /// Initializes a new instance of the <see cref="FlexChartBase"/> class.
        /// </summary>
        public FlexChartBase()
        {
            // The helper is first filled from Palette's initial value. The legend is created last
            // and gets this chart.
            _PaletteHelper.Update(Palette);
			((IMetricProvider)this).SetMetric("CustomPalette", 1);
			_Legend = new Legend(this);
        }

        /// <summary>
        /// Gets the chart legend.
        /// </summary>
        public Legend Legend
        {
            get
            {
                return _Legend;
            }
        }

        /// <summary>
        /// Gets the chart header.
        /// </summary>
        /// <example>
        /// <code>
        /// this._FlexChart.Header.Content = "Custom chart title";
        /// </code>
        /// </example>
        public Title Header
        {
            get
            {
                return _Header;
            }
        }

        /// <summary>
        /// Gets the chart footer.
        /// </summary>
        /// <example>
        /// <code>
        /// this._FlexChart.Footer.Content = "Custom chart footer";
        /// </code>
        /// </example>
        public Title Footer
        {
            get
            {
                return _Footer;
            }
        }

		/// <summary>
		/// Gets or sets the color palette.
		/// </summary>
		/// <remarks>
		/// The colors in the custom palette will be cycled to cover all required 
		/// color requests if there are fewer colors in the palette than required. 
		/// </remarks>
		public Palette Palette
        {
            get
            {
                return _Palette;
            }
            set
            {
                // The helper is rebuilt only when a different value is assigned. Assigning the
                // same value again does nothing.
                if (_Palette != value)
                {
                    _Palette = value;
                    _PaletteHelper.Update(Palette);
                }
            }
        }

        /// <summary>
        /// Gets the index of selected series or slice.
        /// </summary>
        public int SelectedIndex
        {
            // This always returns -1.
            get { return -1; }
        }

        /// <summary>
        /// Gets or sets the selection mode.
        /// </summary>
        public ChartSelectionMode SelectionMode { get; set; }

        string IChartBase.Header
        {
            get
            {
                return _Header.Content;
            }
            set
            {
                _Header.Content = value;
            }
        }

        string IChartBase.Footer
        {
            get
            {
                return _Footer.Content;
            }
            set
            {
                _Footer.Content = value;
            }
        }

        ILegend IChartBase.Legend
        {
            get
            {
                return _Legend;
            }
        }

        string IBrushConverter.Convert(object brush)
        {
            // Only boxed ints are converted. The X4 format pads to at least 4 hex digits, and a
            // negative ARGB int such as one with alpha FF prints all 8 digits. Any other brush
            // gives null.
            if (brush is int)
            {
                var color = (int)brush;
                return string.Format("{0:X4}", color);
            }
            return null;
        }

        object IBrushConverter.ConvertBack(string str)
        {
            int rgba;
            // int.TryParse reads hex digits, matching the output of Convert. Any other text gives
            // null.
            if (int.TryParse(str, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out rgba))
            {
                return rgba;
            }
            return null;
        }

        object IPalette.GetColor(int index)
        {
            return _PaletteHelper.GetColor(index);
        }

		/// <summary>
		/// Gets the chart margin.
		/// </summary>
		public _Margin GetMargin()
        {
            return new _Margin();
        }

        /// <summary>
        /// Gets the style of the chart element with the specified name.
        /// </summary>
        /// <param name="name">The element name, or null for the chart itself.</param>
        /// <returns>The style of the element, or null if there is none.</returns>
        protected virtual _Style GetStyle(string name)
        {
            if (name == null)
            {
                // A null name gives the chart-level style: ForeColor as stroke, BackColor as fill,
                // plus Font.
                return new _Style { Stroke = ForeColor.ToArgb(), Fill = BackColor.ToArgb(), Font = Font };
            }
            if (name == "Header")
            {
                var style = Header.Style.ToStyle();
                // HAlign is encoded as 0 for Left, 1 for Center and 2 for any other alignment.
                style.HAlign = Header.HorizontalAlignment == HorizontalAlignment.Left ? 0 : Header.HorizontalAlignment == HorizontalAlignment.Center ? 1 : 2;
                return style;
            }
            if (name == "Footer")
            {
                var style = Footer.Style.ToStyle();
                style.HAlign = Footer.HorizontalAlignment == HorizontalAlignment.Left ? 0 : Footer.HorizontalAlignment == HorizontalAlignment.Center ? 1 : 2;
                return style;
            }
            if (name == "HeaderBorder")
            {
                // With Border off this returns null, not an empty style.
                if (!Header.Border)
                    return null;
                return Header.BorderStyle.ToStyle();
            }
            if (name == "FooterBorder")
            {
                if (!Footer.Border)
                    return null;
                return Footer.BorderStyle.ToStyle();
            }
            // Any other name gives null.
            return null;
        }

        _Style IStyleProvider.GetStyle(string name)
        {
            return GetStyle(name);
        }

        void IChartBase.OnRendered(IRenderEngine engine, double x, double y)
        {
        }

        void IChartBase.OnRendering(IRenderEngine engine, double x, double y)
        {
        }

        void IStyleProvider.SetStyle(_Style styleFromContext, string name)
        {
            if (string.IsNullOrEmpty(name))
            {
                // The chart-level style must be non-null, with Fill and Stroke as boxed ints,
                // because both are unboxed directly.
                BackColor = Color.FromArgb((int)styleFromContext.Fill);
                ForeColor = Color.FromArgb((int)styleFromContext.Stroke);
                Font = styleFromContext.Font as Font;
            }
            else if (name == "Header")
            {
                Header.Style.ApplyStyle(styleFromContext);
                // HAlign 0 maps to Left, 1 to Center, and any other value to Right.
                Header.HorizontalAlignment = styleFromContext.HAlign == 0 ? HorizontalAlignment.Left : styleFromContext.HAlign == 1 ? HorizontalAlignment.Center : HorizontalAlignment.Right;
            }
            else if (name == "Footer")
            {
                Footer.Style.ApplyStyle(styleFromContext);
                Footer.HorizontalAlignment = styleFromContext.HAlign == 0 ? HorizontalAlignment.Left : styleFromContext.HAlign == 1 ? HorizontalAlignment.Center : HorizontalAlignment.Right;
            }
            else if (name == "HeaderBorder")
            {
                // A null style turns the border off, and the border style is reset from an empty
                // _Style.
                Header.Border = styleFromContext != null;
                Header.BorderStyle.ApplyStyle(styleFromContext ?? new _Style());
            }
            else if (name == "FooterBorder")
            {
                Footer.Border = styleFromContext != null;
                Footer.BorderStyle.ApplyStyle(styleFromContext ?? new _Style());
            }
        }

		double IMetricProvider.GetMetric(string name)
		{
			double value;
			// An unknown metric name returns NaN instead of throwing.
			if (!_Metrics.TryGetValue(name, out value))
				return double.NaN;
			return value;
		}

		void IMetricProvider.SetMetric(string name, double value)
		{
			_Metrics[name] = value;
		}

		void C1.Util.IRenderingElement.Render(C1.Util.IRendering engine, double x, double y, double w, double h)
		{
			// The external rendering engine is wrapped so it can use this chart's own render path.
			RenderAdapter adapter = new RenderAdapter(engine);
			this.Render(adapter, x, y, w, h);
		}

		(string fontName, double fontSize, int fontStyle) IFontConverter.Convert(object f)
        {
            // The font style is always reported as 0. A value that is not an IFont gives an empty
            // name and size 0.
            var font = f as IFont;
            if (font != null)
                return (font.FontName, font.FontSize, 0);
            return ("", 0, 0);
        }

        object IFontConverter.ConvertBack(string fontName, double fontSize, int fontStyle)
        {
            // An empty or null name gives no font. The style argument is ignored.
            if (!string.IsNullOrEmpty(fontName))
                return new Font { FontName = fontName, FontSize = fontSize };
            return null;
        }
    }
}
