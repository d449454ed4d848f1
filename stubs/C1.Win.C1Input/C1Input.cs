// Stand-in for ComponentOne C1Input (outside library, not served by any registry): a text box with
// a typed Value (C1TextBox), a text box with a drop-down button that shows a DropDownForm under it
// (C1DropDownControl) and a colour picker. Written from the program's calls and designer code.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace C1.Win.C1Input
{
    public enum VisualStyle { Custom, System, Office2007Blue, Office2010Blue, Office2010Black, Windows7, Classic }
    public enum DropDownStyle { Default, DropDownList }
    [Flags] public enum DropDownControlButtonFlags { None = 0, UpDown = 1, DropDown = 2, Modal = 4 }
    /// <summary>The designers give CType(39, ...): AlwaysPostChanges, AutoResize, Focus and FixedSize together.</summary>
    [Flags]
    public enum DropDownFormOptionsFlags { None = 0, AlwaysPostChanges = 1, AutoResize = 2, Focus = 4, NoPostOnEnter = 8, NoPostOnClose = 16, FixedSize = 32 }
    public enum PostValidationTypeEnum { None, ValuesAndIntervals, PostValidatingEvent }

    public class ErrorInfo
    {
        public bool ShowErrorMessage { get; set; } = true;
        public string ErrorMessage { get; set; }
    }

    public class PostValidation
    {
        public PostValidationTypeEnum Validation { get; set; } = PostValidationTypeEnum.None;
    }

    /// <summary>A text box whose Value is typed by DataType: typing sets Value, setting Value shows it.</summary>
    public class C1TextBox : TextBox, ISupportInitialize
    {
        private object _value;
        private Type _dataType = typeof(string);
        private bool _settingText;

        public C1TextBox() { ErrorInfo = new ErrorInfo(); PostValidation = new PostValidation(); }

        public Type DataType { get => _dataType; set => _dataType = value ?? typeof(string); }
        /// <summary>True keeps Text apart from Value: setting one does not change the other.</summary>
        public bool TextDetached { get; set; }
        public ErrorInfo ErrorInfo { get; }
        public PostValidation PostValidation { get; }
        public Padding ImagePadding { get; set; }
        /// <summary>
        /// VisualStyle is only stored and never read in this stub, so the box always draws as a
        /// plain TextBox, while C1TextBox paints itself in the chosen style.
        /// </summary>
        public VisualStyle VisualStyle { get; set; } = VisualStyle.System;
        /// <summary>
        /// FormatType and CustomFormat are only stored in this stub: ShowValue writes Value through
        /// Convert.ToString with no format applied, while C1TextBox formats the shown text by them.
        /// </summary>
        public string FormatType { get; set; }
        public string CustomFormat { get; set; }

        [Bindable(true)]
        public object Value
        {
            get => _value;
            set
            {
                if (Equals(_value, value)) { if (!TextDetached) ShowValue(); return; }
                _value = value;
                if (!TextDetached) ShowValue();
                OnValueChanged(EventArgs.Empty);
            }
        }

        public bool ValueIsDbNull => _value == null || _value is DBNull;

        private void ShowValue()
        {
            _settingText = true;
            try { base.Text = _value == null || _value is DBNull ? "" : Convert.ToString(_value, CultureInfo.CurrentCulture); }
            finally { _settingText = false; }
        }

        public event EventHandler ValueChanged;
        protected virtual void OnValueChanged(EventArgs e) => ValueChanged?.Invoke(this, e);

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            if (_settingText || TextDetached) return;
            object v = null;
            string t = Text;
            if (_dataType == typeof(string) || _dataType == typeof(object)) v = t;
            else if (t.Length > 0)
            {
                try { v = TypeDescriptor.GetConverter(_dataType).ConvertFromString(null, CultureInfo.CurrentCulture, t); }
                catch (Exception) { return; }
            }
            if (!Equals(_value, v)) { _value = v; OnValueChanged(EventArgs.Empty); }
        }

        public void BeginInit() { }
        public void EndInit() { }
    }

    public delegate void DropDownClosedEventHandler(object sender, DropDownClosedEventArgs e);

    public class DropDownClosedEventArgs : EventArgs
    {
        public DropDownClosedEventArgs(bool selected) { Selected = selected; }
        /// <summary>True when the drop-down was closed to take its value, False when cancelled (Escape).</summary>
        public bool Selected { get; }
    }

    /// <summary>A C1TextBox with a button that drops its DropDownForm down under it.</summary>
    public class C1DropDownControl : C1TextBox
    {
        private readonly Button _button;
        private DropDownForm _form;
        private DropDownControlButtonFlags _buttons = DropDownControlButtonFlags.DropDown;
        private DropDownStyle _style;

        public C1DropDownControl()
        {
            _button = new Button { Width = 17, TabStop = false, FlatStyle = FlatStyle.Flat, BackColor = SystemColors.Control, Cursor = Cursors.Default, Padding = Padding.Empty };
            _button.FlatAppearance.BorderSize = 0;
            _button.Paint += (s, e) =>
            {
                var r = _button.ClientRectangle;
                int cx = r.Width / 2, cy = r.Height / 2;
                e.Graphics.FillPolygon(Enabled ? SystemBrushes.ControlText : SystemBrushes.GrayText,
                    new[] { new Point(cx - 4, cy - 2), new Point(cx + 4, cy - 2), new Point(cx, cy + 2) });
            };
            _button.Click += (s, e) => { if (DroppedDown) CloseDropDown(); else OpenDropDown(); };
            Controls.Add(_button);
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);
            _button.Bounds = new Rectangle(ClientSize.Width - 17, 0, 17, ClientSize.Height);
        }
        protected override void OnResize(EventArgs e) { base.OnResize(e); PerformLayout(); }

        public DropDownForm DropDownForm
        {
            get => _form;
            set
            {
                if (_form != null) _form.Deactivate -= Form_Deactivate;
                _form = value;
                if (_form != null) { _form.OwnerControl = this; _form.Deactivate += Form_Deactivate; }
            }
        }
        public DropDownControlButtonFlags VisibleButtons
        {
            get => _buttons;
            set { _buttons = value; _button.Visible = (value & (DropDownControlButtonFlags.DropDown | DropDownControlButtonFlags.Modal)) != 0; }
        }
        public DropDownStyle DropDownStyle
        {
            get => _style;
            set { _style = value; ReadOnly = value == DropDownStyle.DropDownList; }
        }
        public bool DroppedDown { get; private set; }

        public event CancelEventHandler BeforeDropDownOpen;
        public event EventHandler DropDownOpened;
        public event DropDownClosedEventHandler DropDownClosed;

        /// <summary>Shows the drop-down form under the control (BeforeDropDownOpen may cancel).</summary>
        public void OpenDropDown()
        {
            if (_form == null || DroppedDown || !Enabled) return;
            var ce = new CancelEventArgs();
            BeforeDropDownOpen?.Invoke(this, ce);
            if (ce.Cancel) return;
            var scr = Screen.FromControl(this).WorkingArea;
            var pt = PointToScreen(new Point(0, Height));
            if ((_form.Options & DropDownFormOptionsFlags.AutoResize) != 0 && _form.Width < Width) _form.Width = Width;
            if (pt.Y + _form.Height > scr.Bottom) pt.Y = PointToScreen(Point.Empty).Y - _form.Height;
            if (pt.X + _form.Width > scr.Right) pt.X = scr.Right - _form.Width;
            _form.StartPosition = FormStartPosition.Manual;
            _form.Location = pt;
            _form.OwnerControl = this;
            DroppedDown = true;
            _form.RaiseOpen();
            var owner = FindForm();
            if (owner != null && !_form.Visible) _form.Show(owner); else _form.Show();
            _form.Activate();
            DropDownOpened?.Invoke(this, EventArgs.Empty);
        }

        public void CloseDropDown() => CloseDropDown(true);

        /// <summary>Hides the drop-down form and raises DropDownClosed.</summary>
        public void CloseDropDown(bool selected)
        {
            if (!DroppedDown) return;
            DroppedDown = false;
            _form?.Hide();
            DropDownClosed?.Invoke(this, new DropDownClosedEventArgs(selected));
            if (CanFocus) Focus();
        }

        private void Form_Deactivate(object sender, EventArgs e)
        {
            if (DroppedDown) BeginInvoke(new Action(() => CloseDropDown(true)));
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if ((e.KeyCode == Keys.Down && e.Alt) || e.KeyCode == Keys.F4) { OpenDropDown(); e.Handled = true; return; }
            base.OnKeyDown(e);
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            if (_style == DropDownStyle.DropDownList && e.Button == MouseButtons.Left && !DroppedDown) OpenDropDown();
        }
    }

    /// <summary>The form a C1DropDownControl drops down; it closes when it loses focus or on CloseDropDown.</summary>
    public class DropDownForm : Form
    {
        public DropDownForm()
        {
            FormBorderStyle = FormBorderStyle.None;
            ShowInTaskbar = false;
            StartPosition = FormStartPosition.Manual;
            KeyPreview = true;
        }

        public DropDownFormOptionsFlags Options { get; set; } = DropDownFormOptionsFlags.None;
        /// <summary>The control that dropped this form down.</summary>
        public C1DropDownControl OwnerControl { get; internal set; }
        public bool IsDroppedDown => OwnerControl != null && OwnerControl.DroppedDown;

        public event EventHandler Open;
        internal void RaiseOpen() => OnOpen(EventArgs.Empty);
        protected virtual void OnOpen(EventArgs e) => Open?.Invoke(this, e);

        public void CloseDropDown() => CloseDropDown(true);
        public void CloseDropDown(bool doPost)
        {
            if (OwnerControl != null && OwnerControl.DroppedDown) OwnerControl.CloseDropDown(doPost);
            else Hide();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (e.Handled) return;
            if (e.KeyCode == Keys.Escape) { CloseDropDown(false); e.Handled = true; }
        }

        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; CloseDropDown(false); }
            base.OnFormClosing(e);
        }
    }

    /// <summary>A colour box that opens the colour dialog when clicked.</summary>
    public class C1ColorPicker : Control, ISupportInitialize
    {
        private Color _color = Color.Empty;
        public C1ColorPicker()
        {
            SetStyle(ControlStyles.ResizeRedraw | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint, true);
            Size = new Size(120, 20);
        }
        public bool AllowEmpty { get; set; } = true;
        public Padding ImagePadding { get; set; }
        public Color Color
        {
            get => _color;
            set { if (_color == value) return; _color = value; Invalidate(); ValueChanged?.Invoke(this, EventArgs.Empty); }
        }
        public object Value { get => Color; set => Color = value is Color c ? c : Color.Empty; }
        public event EventHandler ValueChanged;

        protected override void OnPaint(PaintEventArgs e)
        {
            var r = new Rectangle(2, 2, Width - 5, Height - 5);
            using (var b = new SolidBrush(_color.IsEmpty ? BackColor : _color)) e.Graphics.FillRectangle(b, r);
            e.Graphics.DrawRectangle(SystemPens.ControlDark, r);
            if (_color.A < 255 && !_color.IsEmpty)
                TextRenderer.DrawText(e.Graphics, _color.IsNamedColor ? _color.Name : "", Font, r, ForeColor);
        }

        protected override void OnClick(EventArgs e)
        {
            base.OnClick(e);
            // A click opens the system ColorDialog in this stub, while C1ColorPicker picks its
            // colour from a drop-down palette.
            using (var d = new ColorDialog { Color = _color.IsEmpty ? Color.White : _color, FullOpen = true })
                if (d.ShowDialog(FindForm()) == DialogResult.OK) Color = d.Color;
        }

        public void BeginInit() { }
        public void EndInit() { }
    }
}
