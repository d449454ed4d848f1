// Stand-in for ComponentOne C1Chart (outside library, not served by any registry): reads the
// chart's PropBag XML, in the form the program itself holds: named styles, chart groups with
// their series (styles, label, X/Y/Y1.. values), header, footer, legend, chart area and the three
// axes (range, units, format, title, grid, value labels, scroll bar). Unknown parts are skipped.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Xml.Linq;

namespace C1.Win.C1Chart
{
    internal static class PropBagReader
    {
        public static void Apply(C1Chart chart, string xml)
        {
            if (string.IsNullOrWhiteSpace(xml)) return;
            XElement root;
            try
            {
                root = XElement.Parse(xml);
            }
            catch (System.Xml.XmlException)
            {
                return;
            }

            ApplyStyles(chart, root.Element("StyleCollection"));

            var groups = root.Element("ChartGroupsCollection");
            if (groups != null)
            {
                int gi = 0;
                foreach (var ge in groups.Elements("ChartGroup"))
                {
                    if (gi >= chart.ChartGroups.Count) break;
                    ApplyGroup(chart.ChartGroups[gi], ge);
                    gi++;
                }
            }

            ApplyTitle(chart.Header, root.Element("Header"));
            ApplyTitle(chart.Footer, root.Element("Footer"));
            var leg = root.Element("Legend");
            if (leg != null)
            {
                SetProperties(chart.Legend, leg);
                var t = leg.Element("Text");
                if (t != null) chart.Legend.Text = t.Value;
            }

            var area = root.Element("ChartArea");
            if (area != null)
            {
                var inv = area.Attribute("Inverted");
                if (inv != null) chart.ChartArea.Inverted = ParseBool(inv.Value);
                var loc = ParsePoint(area.Attribute("LocationDefault")?.Value);
                if (loc.HasValue && loc.Value.X >= 0 && loc.Value.Y >= 0) chart.ChartArea.Location = loc.Value;
                var sz = ParsePoint(area.Attribute("SizeDefault")?.Value);
                if (sz.HasValue && sz.Value.X > 0 && sz.Value.Y > 0) chart.ChartArea.Size = new Size(sz.Value.X, sz.Value.Y);
            }

            var axes = root.Element("Axes");
            if (axes != null)
            {
                var list = axes.Elements("Axis").ToList();
                var targets = new[] { chart.ChartArea.AxisX, chart.ChartArea.AxisY, chart.ChartArea.AxisY2 };
                for (int i = 0; i < list.Count && i < targets.Length; i++) ApplyAxis(targets[i], list[i]);
            }
        }

        private static void ApplyTitle(Title t, XElement e)
        {
            if (e == null) return;
            SetProperties(t, e);
            var text = e.Element("Text");
            if (text != null) t.Text = text.Value;
        }

        private static void ApplyGroup(ChartGroup g, XElement ge)
        {
            var ct = ge.Attribute("ChartType");
            if (ct != null)
            {
                Chart2DTypeEnum type;
                if (Enum.TryParse(ct.Value, true, out type)) g.ChartType = type;
            }
            var name = ge.Attribute("Name");
            if (name != null) g.Name = name.Value;
            var data = ge.Element("DataSerializer");
            if (data == null) return;
            var hole = data.Attribute("Hole");
            if (hole != null) g.ChartData.Hole = ParseDouble(hole.Value);
            var coll = data.Element("DataSeriesCollection");
            if (coll == null) return;
            g.ChartData.SeriesList.Clear();
            foreach (var se in coll.Elements("DataSeriesSerializer"))
            {
                var s = new ChartDataSeries();
                var types = (se.Element("DataTypes")?.Value ?? "").Split(';');
                foreach (var c in se.Elements())
                {
                    switch (c.Name.LocalName)
                    {
                        case "LineStyle": SetProperties(s.LineStyle, c); break;
                        case "SymbolStyle": SetProperties(s.SymbolStyle, c); break;
                        case "FillStyle": SetProperties(s.FillStyle, c); break;
                        case "SeriesLabel": s.Label = c.Value; break;
                        case "X": Fill(s.X, c.Value, TypeAt(types, 0)); break;
                        case "Y": Fill(s.Y, c.Value, TypeAt(types, 1)); break;
                        case "Y1": Fill(s.Y1, c.Value, TypeAt(types, 2)); break;
                        case "Y2": Fill(s.Y2, c.Value, TypeAt(types, 3)); break;
                        case "Y3": Fill(s.Y3, c.Value, TypeAt(types, 4)); break;
                        case "Display":
                            SeriesDisplayEnum d;
                            if (Enum.TryParse(c.Value, true, out d)) s.Display = d;
                            break;
                        case "LegendEntry": s.LegendEntry = ParseBool(c.Value); break;
                    }
                }
                g.ChartData.SeriesList.Add(s);
            }
        }

        private static string TypeAt(string[] types, int i) => i < types.Length ? types[i].Trim() : "";

        private static void Fill(ChartDataArray a, string text, string type)
        {
            var parts = text.Split(new[] { '\t', ' ', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries);
            var values = new List<object>(parts.Length);
            foreach (var p in parts)
            {
                if (type.Equals("DateTime", StringComparison.OrdinalIgnoreCase))
                {
                    DateTime dt;
                    if (DateTime.TryParse(p, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt)) { values.Add(dt); continue; }
                }
                values.Add(ParseDouble(p));
            }
            a.CopyDataIn(values);
        }

        private static void ApplyAxis(Axis ax, XElement e)
        {
            SetProperties(ax, e);
            var text = e.Element("Text");
            if (text != null) ax.Text = text.Value;
            var gm = e.Element("GridMajor");
            if (gm != null) SetProperties(ax.GridMajor, gm);
            var gn = e.Element("GridMinor");
            if (gn != null) SetProperties(ax.GridMinor, gn);
            var vls = e.Element("ValueLabels");
            if (vls != null)
            {
                ax.ValueLabels.Clear();
                foreach (var v in vls.Elements("ValueLabel"))
                {
                    var lab = ax.ValueLabels.AddNewLabel();
                    lab.Text = v.Attribute("Text")?.Value ?? "";
                    var val = v.Attribute("Value") ?? v.Attribute("NumericValue");
                    lab.NumericValue = val == null ? 0 : ParseDouble(val.Value);
                    var gl = v.Attribute("GridLine");
                    if (gl != null) lab.GridLine = ParseBool(gl.Value);
                }
            }
            var sb = e.Element("SB");
            if (sb != null)
            {
                var vis = sb.Attribute("Visible");
                if (vis != null) ax.ScrollBar.Visible = ParseBool(vis.Value);
                var app = sb.Attribute("Appearance");
                ScrollBarAppearanceEnum a;
                if (app != null && Enum.TryParse(app.Value, true, out a)) ax.ScrollBar.Appearance = a;
                var min = sb.Attribute("Min");
                var max = sb.Attribute("Max");
                if (min != null || max != null)
                    ax.ScrollBar.SetRange(min == null ? double.NaN : ParseDouble(min.Value), max == null ? double.NaN : ParseDouble(max.Value));
            }
        }

        // ------------------------------------------------------------------ named styles

        private static void ApplyStyles(C1Chart chart, XElement coll)
        {
            if (coll == null) return;
            var defs = new Dictionary<string, XElement>(StringComparer.OrdinalIgnoreCase);
            foreach (var ns in coll.Elements("NamedStyle"))
            {
                var n = ns.Attribute("Name")?.Value;
                if (n != null) defs[n] = ns;
            }
            var targets = new Dictionary<string, Style>(StringComparer.OrdinalIgnoreCase)
            {
                { "Control", chart.Style },
                { "Area", chart.ChartArea.Style },
                { "PlotArea", chart.ChartArea.PlotArea.Style },
                { "Header", chart.Header.Style },
                { "Footer", chart.Footer.Style },
                { "Legend", chart.Legend.Style },
                { "AxisX", chart.ChartArea.AxisX.Style },
                { "AxisY", chart.ChartArea.AxisY.Style },
                { "AxisY2", chart.ChartArea.AxisY2.Style },
                { "LabelStyleDefault", chart.ChartLabels.DefaultLabelStyle },
            };
            foreach (var kv in targets)
            {
                // Settings are collected from the root of the parent chain down, so a style's own
                // entries win over those it inherits.
                var chain = new List<XElement>();
                string name = kv.Key;
                while (!string.IsNullOrEmpty(name) && defs.ContainsKey(name) && chain.Count < 16)
                {
                    var d = defs[name];
                    chain.Insert(0, d);
                    name = d.Attribute("ParentName")?.Value;
                }
                var settings = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                foreach (var d in chain)
                    foreach (var item in (d.Attribute("StyleData")?.Value ?? "").Split(';'))
                    {
                        int eq = item.IndexOf('=');
                        if (eq > 0) settings[item.Substring(0, eq).Trim()] = item.Substring(eq + 1).Trim();
                    }
                ApplyStyleData(kv.Value, settings);
            }
        }

        private static void ApplyStyleData(Style s, Dictionary<string, string> d)
        {
            string v;
            Color c;
            if (d.TryGetValue("BackColor", out v) && TryColor(v, out c)) s.BackColor = c;
            if (d.TryGetValue("BackColor2", out v) && TryColor(v, out c)) s.BackColor2 = c;
            if (d.TryGetValue("ForeColor", out v) && TryColor(v, out c)) s.ForeColor = c;
            GradientStyleEnum gs;
            if (d.TryGetValue("GradientStyle", out v) && Enum.TryParse(v, true, out gs)) s.GradientStyle = gs;
            AlignHorzEnum ah;
            if (d.TryGetValue("AlignHorz", out v) && Enum.TryParse(v, true, out ah)) s.HorizontalAlignment = ah;
            AlignVertEnum av;
            if (d.TryGetValue("AlignVert", out v) && Enum.TryParse(v, true, out av)) s.VerticalAlignment = av;
            RotationEnum rot;
            if (d.TryGetValue("Rotation", out v) && Enum.TryParse(v, true, out rot)) s.Rotation = rot;
            if (d.TryGetValue("Wrap", out v)) s.Autowrap = ParseBool(v);
            if (d.TryGetValue("Font", out v))
            {
                try { s.Font = (Font)new FontConverter().ConvertFromInvariantString(v); }
                catch (Exception) { }
            }
            if (d.TryGetValue("Border", out v))
            {
                var parts = v.Split(',');
                BorderStyleEnum bs;
                if (parts.Length > 0 && Enum.TryParse(parts[0].Trim(), true, out bs)) s.Border.BorderStyle = bs;
                if (parts.Length > 1 && TryColor(parts[1].Trim(), out c)) s.Border.Color = c;
                int t;
                if (parts.Length > 2 && int.TryParse(parts[2].Trim(), out t)) s.Border.Thickness = t;
            }
        }

        // ------------------------------------------------------------------ values

        /// <summary>Sets each attribute on the property of the same name, where there is one and
        /// the text converts to its type.</summary>
        private static void SetProperties(object target, XElement e)
        {
            var type = target.GetType();
            foreach (var a in e.Attributes())
            {
                var p = type.GetProperty(a.Name.LocalName, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase);
                if (p == null || !p.CanWrite || p.GetIndexParameters().Length > 0) continue;
                object v;
                if (TryConvert(a.Value, p.PropertyType, out v))
                {
                    try { p.SetValue(target, v, null); }
                    catch (TargetInvocationException) { }
                }
            }
        }

        private static bool TryConvert(string text, Type t, out object value)
        {
            value = null;
            if (t == typeof(string)) { value = text; return true; }
            if (t == typeof(bool)) { value = ParseBool(text); return true; }
            if (t == typeof(double)) { value = ParseDouble(text); return !double.IsNaN((double)value); }
            if (t == typeof(int))
            {
                int i;
                if (int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out i)) { value = i; return true; }
                return false;
            }
            if (t == typeof(Color))
            {
                Color c;
                if (TryColor(text, out c)) { value = c; return true; }
                return false;
            }
            if (t.IsEnum)
            {
                try { value = Enum.Parse(t, text, true); return true; }
                catch (ArgumentException) { return false; }
            }
            return false;
        }

        private static bool TryColor(string text, out Color c)
        {
            c = Color.Empty;
            if (string.IsNullOrWhiteSpace(text)) return false;
            try
            {
                c = (Color)new ColorConverter().ConvertFromInvariantString(text.Trim());
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }

        private static bool ParseBool(string s) => string.Equals(s?.Trim(), "true", StringComparison.OrdinalIgnoreCase) || s?.Trim() == "1";

        private static double ParseDouble(string s)
        {
            double d;
            return double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out d) ? d : double.NaN;
        }

        private static Point? ParsePoint(string s)
        {
            if (s == null) return null;
            var parts = s.Split(',');
            int x, y;
            if (parts.Length == 2 && int.TryParse(parts[0].Trim(), out x) && int.TryParse(parts[1].Trim(), out y)) return new Point(x, y);
            return null;
        }
    }
}
