// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): cell styles
// (colours, font, format, alignment, data type, editor) and the grid's named style collection.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    /// <summary>A named set of display settings. Settings not given here come from the style it
    /// is based on (Normal by default), so a custom style need only name what it changes.</summary>
    public class CellStyle
    {
        private readonly Dictionary<string, object> _own = new Dictionary<string, object>();
        internal CellStyleCollection Owner;
        internal CellStyle BasedOn;

        internal CellStyle(CellStyleCollection owner, string name, CellStyle basedOn)
        { Owner = owner; Name = name; BasedOn = basedOn; }

        public string Name { get; set; }

        internal bool HasOwn(string key) => _own.ContainsKey(key);
        internal object Own(string key) => _own.TryGetValue(key, out var v) ? v : null;

        /// <summary>Own value, else the value along the BasedOn chain; stopAt ends the chain.</summary>
        internal bool TryGet(string key, CellStyle stopAt, out object value)
        {
            for (var s = this; s != null && s != stopAt; s = s.BasedOn)
                if (s._own.TryGetValue(key, out value)) return true;
            value = null;
            return false;
        }

        private T Get<T>(string key, T dflt)
        {
            if (TryGet(key, null, out var v) && v is T t) return t;
            if (Owner != null && this != Owner.Normal && Owner.Normal.TryGet(key, null, out v) && v is T t2) return t2;
            return dflt;
        }
        private void Set(string key, object value)
        {
            if (value == null) _own.Remove(key); else _own[key] = value;
            Owner?.Grid?.Invalidate();
        }

        public Color BackColor { get => Get("BackColor", Owner?.Grid?.BackColor ?? SystemColors.Window); set => Set("BackColor", value); }
        public Color ForeColor { get => Get("ForeColor", Owner?.Grid?.ForeColor ?? SystemColors.WindowText); set => Set("ForeColor", value); }
        public Font Font { get => Get<Font>("Font", Owner?.Grid?.Font ?? Control.DefaultFont); set => Set("Font", value); }
        public string Format { get => Get<string>("Format", null); set => Set("Format", string.IsNullOrEmpty(value) ? null : value); }
        public TextAlignEnum TextAlign { get => Get("TextAlign", TextAlignEnum.GeneralCenter); set => Set("TextAlign", value); }
        public ImageAlignEnum ImageAlign { get => Get("ImageAlign", ImageAlignEnum.LeftCenter); set => Set("ImageAlign", value); }
        public Type DataType { get => Get<Type>("DataType", null); set => Set("DataType", value); }
        public Control Editor { get => Get<Control>("Editor", null); set => Set("Editor", value); }
        public string ComboList { get => Get<string>("ComboList", null); set => Set("ComboList", value); }
        public IDictionary DataMap { get => Get<IDictionary>("DataMap", null); set => Set("DataMap", value); }
        public bool WordWrap { get => Get("WordWrap", false); set => Set("WordWrap", value); }
        public Image BackgroundImage { get => Get<Image>("BackgroundImage", null); set => Set("BackgroundImage", value); }

        /// <summary>Copies the settings of s and of the styles it is based on, up to stopAt.</summary>
        internal void MergeChain(CellStyle s, CellStyle stopAt)
        {
            var chain = new List<CellStyle>();
            for (var x = s; x != null && x != stopAt; x = x.BasedOn) chain.Add(x);
            for (int i = chain.Count - 1; i >= 0; i--)
                foreach (var kv in chain[i]._own) _own[kv.Key] = kv.Value;
        }
        internal void SetOwn(string key, object value) { if (value == null) _own.Remove(key); else _own[key] = value; }

        /// <summary>Drops every setting of this style, so it shows as its base.</summary>
        public void Clear() { _own.Clear(); Owner?.Grid?.Invalidate(); }

        /// <summary>Copies the settings of another style into this one.</summary>
        public void MergeWith(CellStyle other)
        {
            if (other == null) return;
            foreach (var kv in other._own) _own[kv.Key] = kv.Value;
            Owner?.Grid?.Invalidate();
        }

        /// <summary>Reads settings written as "Key:Value;Key:Value;" (as in the designers'
        /// StyleInfo and ColumnInfo strings). Unknown keys and values that do not parse are skipped.</summary>
        public void ParseString(string text)
        {
            foreach (var kv in SplitPairs(text)) ApplySetting(kv.Key, kv.Value);
        }

        internal bool ApplySetting(string key, string value)
        {
            try
            {
                switch (key)
                {
                    case "BackColor": BackColor = ParseColor(value); return true;
                    case "ForeColor": ForeColor = ParseColor(value); return true;
                    case "Font": Font = (Font)new FontConverter().ConvertFromInvariantString(value); return true;
                    case "Format": Format = value; return true;
                    case "TextAlign": TextAlign = (TextAlignEnum)Enum.Parse(typeof(TextAlignEnum), value, true); return true;
                    case "ImageAlign": ImageAlign = (ImageAlignEnum)Enum.Parse(typeof(ImageAlignEnum), value, true); return true;
                    case "DataType": DataType = ParseType(value); return true;
                    case "ComboList": ComboList = value; return true;
                    case "WordWrap": WordWrap = bool.Parse(value); return true;
                    // Keys that this stub does not read, such as the Border and Margins settings
                    // that C1FlexGrid's own style strings carry, return false here and are
                    // dropped, while the library applies them to the style.
                    default: return false;
                }
            }
            catch (Exception) { return false; }
        }

        internal static Color ParseColor(string s)
        {
            s = s.Trim();
            var parts = s.Split(',');
            if (parts.Length >= 3 && int.TryParse(parts[0].Trim(), out _))
            {
                var n = Array.ConvertAll(parts, p => int.Parse(p.Trim(), CultureInfo.InvariantCulture));
                return n.Length == 4 ? Color.FromArgb(n[0], n[1], n[2], n[3]) : Color.FromArgb(n[0], n[1], n[2]);
            }
            return (Color)new ColorConverter().ConvertFromInvariantString(s);
        }

        internal static Type ParseType(string s)
        {
            s = s.Trim();
            var t = Type.GetType(s);
            if (t != null) return t;
            foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
            {
                t = a.GetType(s);
                if (t != null) return t;
            }
            return null;
        }

        /// <summary>Splits "Key:Value;Key:""quoted; value"";" into pairs.</summary>
        internal static List<KeyValuePair<string, string>> SplitPairs(string text)
        {
            var result = new List<KeyValuePair<string, string>>();
            if (string.IsNullOrEmpty(text)) return result;
            int i = 0;
            while (i < text.Length)
            {
                int colon = text.IndexOf(':', i);
                if (colon < 0) break;
                string key = text.Substring(i, colon - i).Trim();
                i = colon + 1;
                string value;
                if (i < text.Length && text[i] == '"')
                {
                    int end = text.IndexOf('"', i + 1);
                    if (end < 0) end = text.Length;
                    value = text.Substring(i + 1, end - i - 1);
                    i = end + 1;
                    int semi = text.IndexOf(';', Math.Min(i, text.Length));
                    i = semi < 0 ? text.Length : semi + 1;
                }
                else
                {
                    int semi = text.IndexOf(';', i);
                    if (semi < 0) semi = text.Length;
                    value = text.Substring(i, semi - i);
                    i = semi + 1;
                }
                if (key.Length > 0) result.Add(new KeyValuePair<string, string>(key, value));
            }
            return result;
        }

        public override string ToString() => Name;
    }

    /// <summary>The grid's named styles: the built-in ones (Normal, Fixed, Highlight, ...) and
    /// those the program adds.</summary>
    public class CellStyleCollection : IEnumerable
    {
        private readonly List<CellStyle> _styles = new List<CellStyle>();
        internal readonly C1FlexGrid Grid;

        internal CellStyleCollection(C1FlexGrid grid)
        {
            Grid = grid;
            Normal = AddBuiltIn("Normal", null);
            Alternate = AddBuiltIn("Alternate", Normal);
            Fixed = AddBuiltIn("Fixed", Normal);
            Fixed.BackColor = SystemColors.Control; Fixed.ForeColor = SystemColors.ControlText;
            Highlight = AddBuiltIn("Highlight", Normal);
            Highlight.BackColor = SystemColors.Highlight; Highlight.ForeColor = SystemColors.HighlightText;
            Focus = AddBuiltIn("Focus", Normal);
            Editor = AddBuiltIn("Editor", Normal);
            Frozen = AddBuiltIn("Frozen", Normal);
            NewRow = AddBuiltIn("NewRow", Normal);
            NewRow.ForeColor = SystemColors.GrayText;
            EmptyArea = AddBuiltIn("EmptyArea", Normal);
            EmptyArea.BackColor = SystemColors.Window;
        }

        private CellStyle AddBuiltIn(string name, CellStyle basedOn)
        {
            var s = new CellStyle(this, name, basedOn);
            _styles.Add(s);
            return s;
        }

        public CellStyle Normal { get; }
        public CellStyle Alternate { get; }
        public CellStyle Fixed { get; }
        public CellStyle Highlight { get; }
        public CellStyle Focus { get; }
        public CellStyle Editor { get; }
        public CellStyle Frozen { get; }
        public CellStyle NewRow { get; }
        public CellStyle EmptyArea { get; }

        public int Count => _styles.Count;

        /// <summary>The style with that name, or Nothing.</summary>
        public CellStyle this[string name] => _styles.Find(s => string.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase));
        public CellStyle this[int index] => _styles[index];
        public CellStyle this[CellStyleEnum style] => this[style.ToString()];

        public bool Contains(string name) => this[name] != null;

        /// <summary>A style of its own for one row, column or range, based on Normal and not listed.</summary>
        internal CellStyle CreateUnnamed() => new CellStyle(this, null, Normal);

        /// <summary>Adds a style based on Normal; a name already present gives that style back.</summary>
        public CellStyle Add(string name) => Add(name, (CellStyle)null);
        public CellStyle Add(string name, string basedOn) => Add(name, this[basedOn]);
        public CellStyle Add(string name, CellStyle basedOn)
        {
            var existing = string.IsNullOrEmpty(name) ? null : this[name];
            if (existing != null) return existing;
            var s = new CellStyle(this, name, basedOn ?? Normal);
            _styles.Add(s);
            return s;
        }

        public void Remove(string name)
        {
            var s = this[name];
            if (s != null && s != Normal) _styles.Remove(s);
        }

        public IEnumerator GetEnumerator() => _styles.GetEnumerator();

        /// <summary>Reads "Name{Key:Value;...}" entries separated by tabs or new lines.</summary>
        internal void Parse(string info)
        {
            if (string.IsNullOrEmpty(info)) return;
            int i = 0;
            while (i < info.Length)
            {
                int open = info.IndexOf('{', i);
                if (open < 0) break;
                int close = FindClose(info, open);
                string name = info.Substring(i, open - i).Trim('\t', '\r', '\n', ' ');
                string body = info.Substring(open + 1, close - open - 1);
                if (name.Length > 0) Add(name).ParseString(body);
                i = close + 1;
            }
        }

        internal static int FindClose(string s, int open)
        {
            bool quoted = false;
            for (int k = open + 1; k < s.Length; k++)
            {
                if (s[k] == '"') quoted = !quoted;
                else if (s[k] == '}' && !quoted) return k;
            }
            return s.Length - 1;
        }
    }
}
