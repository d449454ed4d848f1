// Stand-in for ComponentOne C1SuperTooltip (outside library, not served by any registry): a tool
// tip component and a label that show simple HTML (bold, italic, underline, line breaks,
// paragraphs, list items, table rows, links and images named "res://key" from the Images
// collection). Written from the program's calls and designer code.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Net;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace C1.Win.C1SuperTooltip
{
    /// <summary>A named image that tool tip HTML can show with &lt;img src='res://name'&gt;.</summary>
    public class ImageEntry
    {
        public ImageEntry() { }
        public ImageEntry(string name, Image image) { Name = name; Image = image; }
        public string Name { get; set; }
        public Image Image { get; set; }
    }

    public class ImageEntryCollection : IEnumerable
    {
        private readonly List<ImageEntry> _list = new List<ImageEntry>();
        public int Count => _list.Count;
        public ImageEntry this[int index] => _list[index];
        public ImageEntry this[string name] => _list.FirstOrDefault(e => string.Equals(e.Name, name, StringComparison.OrdinalIgnoreCase));
        public void Add(ImageEntry entry)
        {
            var old = this[entry.Name];
            if (old != null) _list.Remove(old);
            _list.Add(entry);
        }
        public void Add(string name, Image image) => Add(new ImageEntry(name, image));
        /// <summary>Adds every image of the list under its key (or its index when it has none).</summary>
        public void Add(ImageList images)
        {
            if (images == null) return;
            for (int i = 0; i < images.Images.Count; i++)
            {
                string key = images.Images.Keys.Count > i && !string.IsNullOrEmpty(images.Images.Keys[i]) ? images.Images.Keys[i] : i.ToString();
                Add(key, images.Images[i]);
            }
        }
        public bool Contains(string name) => this[name] != null;
        public void Remove(string name) { var e = this[name]; if (e != null) _list.Remove(e); }
        public void Clear() => _list.Clear();
        public IEnumerator GetEnumerator() => _list.GetEnumerator();
    }

    /// <summary>Lays out and draws the small HTML subset.</summary>
    internal sealed class HtmlText
    {
        private sealed class Piece
        {
            public string Text; public Image Image; public FontStyle Style; public string Link; public Rectangle Bounds;
        }
        private readonly List<Piece> _pieces = new List<Piece>();
        public Size Size { get; private set; }

        public static HtmlText Layout(Graphics g, string html, Font font, int maxWidth, Func<string, Image> images)
        {
            var h = new HtmlText();
            if (string.IsNullOrEmpty(html)) return h;
            bool isHtml = html.IndexOf('<') >= 0;
            if (!isHtml) html = WebUtility.HtmlEncode(html).Replace("\r\n", "<br>").Replace("\n", "<br>");
            int x = 0, y = 0, lineH = font.Height, width = 0;
            int bold = 0, italic = 0, under = 0;
            string link = null;
            if (maxWidth <= 0) maxWidth = int.MaxValue;
            void NewLine() { y += lineH; x = 0; lineH = font.Height; }
            foreach (Match m in Regex.Matches(html, @"<[^>]*>|[^<\s]+|\s+"))
            {
                string tok = m.Value;
                if (tok.StartsWith("<"))
                {
                    var tag = Regex.Match(tok, @"^</?\s*(\w+)").Groups[1].Value.ToLowerInvariant();
                    bool close = tok.StartsWith("</");
                    // Only the tags below change the output. Any other tag, such as font or span,
                    // is dropped, and so is any style or colour attribute. Table cells only add a
                    // gap on the same line, so columns do not line up. The real component renders
                    // HTML with CSS and lays out tables with aligned columns.
                    switch (tag)
                    {
                        case "b": case "strong": bold += close ? -1 : 1; break;
                        case "i": case "em": italic += close ? -1 : 1; break;
                        case "u": under += close ? -1 : 1; break;
                        case "br": NewLine(); break;
                        case "p": case "div": case "tr": case "table": case "h1": case "h2": case "h3": case "ul": case "ol":
                            if (x > 0) NewLine(); break;
                        case "li": if (x > 0) NewLine(); if (!close) x += 12; break;
                        case "td": case "th": if (!close && x > 0) x += 8; break;
                        case "hr": if (x > 0) NewLine(); y += 4; break;
                        case "a":
                            link = close ? null : Regex.Match(tok, @"href\s*=\s*['""]?([^'"" >]+)", RegexOptions.IgnoreCase).Groups[1].Value;
                            if (!close) under++; else under = Math.Max(0, under - 1);
                            break;
                        case "img":
                            var src = Regex.Match(tok, @"src\s*=\s*['""]?([^'"" >]+)", RegexOptions.IgnoreCase).Groups[1].Value;
                            var img = images?.Invoke(src.StartsWith("res://", StringComparison.OrdinalIgnoreCase) ? src.Substring(6) : src);
                            if (img != null)
                            {
                                if (x > 0 && x + img.Width > maxWidth) NewLine();
                                h._pieces.Add(new Piece { Image = img, Bounds = new Rectangle(x, y, img.Width, img.Height), Link = link });
                                x += img.Width + 2; lineH = Math.Max(lineH, img.Height);
                                width = Math.Max(width, x);
                            }
                            break;
                    }
                    continue;
                }
                if (char.IsWhiteSpace(tok[0])) { if (x > 0) x += (int)(font.Size / 2) + 1; continue; }
                string text = WebUtility.HtmlDecode(tok);
                var style = (bold > 0 ? FontStyle.Bold : 0) | (italic > 0 ? FontStyle.Italic : 0) | (under > 0 ? FontStyle.Underline : 0);
                using (var f = new Font(font, style))
                {
                    var sz = TextRenderer.MeasureText(g, text, f, Size.Empty, TextFormatFlags.NoPadding);
                    if (x > 0 && x + sz.Width > maxWidth) NewLine();
                    h._pieces.Add(new Piece { Text = text, Style = style, Link = link, Bounds = new Rectangle(x, y, sz.Width, sz.Height) });
                    x += sz.Width;
                    lineH = Math.Max(lineH, sz.Height);
                    width = Math.Max(width, x);
                }
            }
            h.Size = new Size(width, y + (x > 0 ? lineH : 0));
            return h;
        }

        public void Draw(Graphics g, Point origin, Font font, Color fore)
        {
            foreach (var p in _pieces)
            {
                var r = p.Bounds; r.Offset(origin);
                if (p.Image != null) g.DrawImage(p.Image, r);
                else using (var f = new Font(font, p.Style))
                        TextRenderer.DrawText(g, p.Text, f, r.Location, p.Link != null ? Color.Blue : fore, TextFormatFlags.NoPadding);
            }
        }

        public string LinkAt(Point pt)
        {
            foreach (var p in _pieces) if (p.Link != null && p.Bounds.Contains(pt)) return p.Link;
            return null;
        }
    }

    /// <summary>A tool tip component whose tips may hold simple HTML.</summary>
    public class C1SuperTooltip : Component
    {
        private readonly Dictionary<Control, string> _tips = new Dictionary<Control, string>();
        private readonly Dictionary<ToolStripItem, string> _itemTips = new Dictionary<ToolStripItem, string>();
        private readonly ToolTip _tip;

        public C1SuperTooltip()
        {
            _tip = new ToolTip { OwnerDraw = true, AutoPopDelay = 5000 };
            _tip.Popup += Tip_Popup;
            _tip.Draw += Tip_Draw;
        }
        public C1SuperTooltip(IContainer container) : this() { container?.Add(this); }

        public ImageEntryCollection Images { get; } = new ImageEntryCollection();
        public int AutoPopDelay { get => _tip.AutoPopDelay; set => _tip.AutoPopDelay = value; }
        public int AutomaticDelay { get => _tip.AutomaticDelay; set => _tip.AutomaticDelay = value; }
        public int InitialDelay { get => _tip.InitialDelay; set => _tip.InitialDelay = value; }
        public int ReshowDelay { get => _tip.ReshowDelay; set => _tip.ReshowDelay = value; }
        public bool Active { get => _tip.Active; set => _tip.Active = value; }
        public bool ShowAlways { get => _tip.ShowAlways; set => _tip.ShowAlways = value; }
        /// <summary>
        /// IsBalloon, FollowCursor, RoundedCorners, Opacity and RightToLeft are only stored in this
        /// stub and nothing reads them. Tips are therefore drawn as a plain rectangle at full
        /// opacity, unlike the real C1SuperTooltip, which uses these properties to shape, place and
        /// fade the tip.
        /// </summary>
        public bool IsBalloon { get; set; }
        public bool FollowCursor { get; set; }
        public bool RoundedCorners { get; set; }
        public double Opacity { get; set; } = 1.0;
        public int MaximumWidth { get; set; } = 400;
        public Color BackColor { get; set; } = SystemColors.Info;
        public Color ForeColor { get; set; } = SystemColors.InfoText;
        public Font Font { get; set; } = new Font("Tahoma", 8f);
        public RightToLeft RightToLeft { get; set; } = RightToLeft.Inherit;

        public void SetToolTip(Control control, string text)
        {
            if (control == null) return;
            if (string.IsNullOrEmpty(text)) { _tips.Remove(control); _tip.SetToolTip(control, null); }
            else { _tips[control] = text; _tip.SetToolTip(control, text); }
        }

        public string GetToolTip(Control control) => control != null && _tips.TryGetValue(control, out var t) ? t : "";

        /// <summary>A tool strip item shows its tip through its strip's own tool tip, as plain text.</summary>
        public void SetToolTip(ToolStripItem item, string text)
        {
            if (item == null) return;
            if (string.IsNullOrEmpty(text)) { _itemTips.Remove(item); item.ToolTipText = null; }
            else
            {
                _itemTips[item] = text;
                string plain = Regex.Replace(text, @"<br\s*/?>|</p>|</tr>|</li>", "\n", RegexOptions.IgnoreCase);
                item.ToolTipText = WebUtility.HtmlDecode(Regex.Replace(plain, "<[^>]*>", "")).Trim();
            }
        }

        public string GetToolTip(ToolStripItem item) => item != null && _itemTips.TryGetValue(item, out var t) ? t : "";

        public void Show(string text, Control control) => Show(text, control, control.PointToClient(Cursor.Position + new Size(0, 20)));
        public void Show(string text, Control control, Point location) { if (!string.IsNullOrEmpty(text)) _tip.Show(text, control, location, AutoPopDelay); }
        public void Show(string text, Control control, int x, int y) => Show(text, control, new Point(x, y));
        public void Show(string text, Control control, Point location, int duration) { if (!string.IsNullOrEmpty(text)) _tip.Show(text, control, location, duration); }

        public void Hide() { foreach (var c in _tips.Keys.ToList()) _tip.Hide(c); }
        public void Hide(Control control) { if (control != null) _tip.Hide(control); }
        public void RemoveAll() { _tips.Clear(); _tip.RemoveAll(); }

        private Image FindImage(string key) => Images[key]?.Image;

        private void Tip_Popup(object sender, PopupEventArgs e)
        {
            string text = e.AssociatedControl != null ? _tip.GetToolTip(e.AssociatedControl) : null;
            using (var bmp = new Bitmap(1, 1))
            using (var g = Graphics.FromImage(bmp))
            {
                var h = HtmlText.Layout(g, text ?? "", Font, MaximumWidth - 8, FindImage);
                e.ToolTipSize = new Size(Math.Max(8, h.Size.Width + 10), Math.Max(8, h.Size.Height + 8));
            }
        }

        private void Tip_Draw(object sender, DrawToolTipEventArgs e)
        {
            using (var b = new SolidBrush(BackColor)) e.Graphics.FillRectangle(b, e.Bounds);
            e.Graphics.DrawRectangle(SystemPens.WindowFrame, e.Bounds.X, e.Bounds.Y, e.Bounds.Width - 1, e.Bounds.Height - 1);
            var h = HtmlText.Layout(e.Graphics, e.ToolTipText ?? "", Font, MaximumWidth - 8, FindImage);
            h.Draw(e.Graphics, new Point(e.Bounds.X + 5, e.Bounds.Y + 4), Font, ForeColor);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _tip.Dispose();
            base.Dispose(disposing);
        }
    }

    public class C1SuperLabelLinkClickedEventArgs : EventArgs
    {
        public C1SuperLabelLinkClickedEventArgs(string href) { HRef = href; }
        public string HRef { get; }
    }
    public delegate void C1SuperLabelLinkClickedEventHandler(object sender, C1SuperLabelLinkClickedEventArgs e);

    /// <summary>A label that shows simple HTML; clicking a link raises LinkClicked.</summary>
    public class C1SuperLabel : Control
    {
        private HtmlText _layout;
        public C1SuperLabel()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.SupportsTransparentBackColor, true);
        }
        public bool UseMnemonic { get; set; }
        public ImageEntryCollection Images { get; } = new ImageEntryCollection();
        public event C1SuperLabelLinkClickedEventHandler LinkClicked;

        /// <summary>The size the text needs when wrapped at the given width.</summary>
        public Size Measure(int width)
        {
            using (var g = CreateGraphics())
            {
                var h = HtmlText.Layout(g, Text, Font, width - Padding.Horizontal, k => Images[k]?.Image);
                return new Size(h.Size.Width + Padding.Horizontal, h.Size.Height + Padding.Vertical);
            }
        }

        protected override void OnTextChanged(EventArgs e) { base.OnTextChanged(e); _layout = null; Invalidate(); }
        protected override void OnResize(EventArgs e) { base.OnResize(e); _layout = null; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            _layout = HtmlText.Layout(e.Graphics, Text, Font, ClientSize.Width - Padding.Horizontal, k => Images[k]?.Image);
            _layout.Draw(e.Graphics, new Point(Padding.Left, Padding.Top), Font, ForeColor);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Cursor = _layout?.LinkAt(new Point(e.X - Padding.Left, e.Y - Padding.Top)) != null ? Cursors.Hand : Cursors.Default;
        }

        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);
            var href = _layout?.LinkAt(new Point(e.X - Padding.Left, e.Y - Padding.Top));
            if (href != null) LinkClicked?.Invoke(this, new C1SuperLabelLinkClickedEventArgs(href));
        }
    }
}
