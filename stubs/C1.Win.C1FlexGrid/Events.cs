// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): the event
// arguments and handlers of the grid's events, as the program's handlers read them.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace C1.Win.C1FlexGrid
{
    public class RowColEventArgs : EventArgs
    {
        public RowColEventArgs(int row, int col) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
        public bool Cancel { get; set; }
    }
    public delegate void RowColEventHandler(object sender, RowColEventArgs e);

    public class SortColEventArgs : EventArgs
    {
        public SortColEventArgs(int col, SortFlags order) { Col = col; Order = order; }
        public int Col { get; }
        public SortFlags Order { get; set; }
        public bool Handled { get; set; }
        public bool Cancel { get; set; }
    }
    public delegate void SortColEventHandler(object sender, SortColEventArgs e);

    public class UnboundValueEventArgs : EventArgs
    {
        public UnboundValueEventArgs(int row, int col, object value) { Row = row; Col = col; Value = value; }
        public int Row { get; }
        public int Col { get; }
        public object Value { get; set; }
    }
    public delegate void UnboundValueEventHandler(object sender, UnboundValueEventArgs e);

    public class GridChangedEventArgs : EventArgs
    {
        public GridChangedEventArgs(GridChangedTypeEnum type, int r1, int c1, int r2, int c2)
        { GridChangedType = type; this.r1 = r1; this.c1 = c1; this.r2 = r2; this.c2 = c2; }
        public GridChangedTypeEnum GridChangedType { get; }
        public int r1 { get; }
        public int c1 { get; }
        public int r2 { get; }
        public int c2 { get; }
    }
    public delegate void GridChangedEventHandler(object sender, GridChangedEventArgs e);

    public class RangeEventArgs : EventArgs
    {
        public RangeEventArgs(CellRange oldRange, CellRange newRange) { OldRange = oldRange; NewRange = newRange; }
        public CellRange OldRange { get; }
        public CellRange NewRange { get; }
        public bool Cancel { get; set; }
    }
    public delegate void RangeEventHandler(object sender, RangeEventArgs e);

    public class DragRowColEventArgs : EventArgs
    {
        public DragRowColEventArgs(int rowCol, int position) { Row = rowCol; Col = rowCol; Position = position; }
        /// <summary>The row (or column) being dragged.</summary>
        public int Row { get; }
        public int Col { get; }
        /// <summary>The index it is dropped at.</summary>
        public int Position { get; set; }
        public bool Cancel { get; set; }
    }
    public delegate void DragRowColEventHandler(object sender, DragRowColEventArgs e);

    public class KeyEditEventArgs : KeyEventArgs
    {
        public KeyEditEventArgs(int row, int col, Keys keyData) : base(keyData) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
    }
    public delegate void KeyEditEventHandler(object sender, KeyEditEventArgs e);

    public class KeyPressEditEventArgs : KeyPressEventArgs
    {
        public KeyPressEditEventArgs(int row, int col, char keyChar) : base(keyChar) { Row = row; Col = col; }
        public int Row { get; }
        public int Col { get; }
    }
    public delegate void KeyPressEditEventHandler(object sender, KeyPressEditEventArgs e);

    public class ValidateEditEventArgs : EventArgs
    {
        public ValidateEditEventArgs(int row, int col, CheckEnum checkbox) { Row = row; Col = col; Checkbox = checkbox; }
        public int Row { get; }
        public int Col { get; }
        public CheckEnum Checkbox { get; }
        public bool Cancel { get; set; }
    }
    public delegate void ValidateEditEventHandler(object sender, ValidateEditEventArgs e);

    public class GridErrorEventArgs : EventArgs
    {
        public GridErrorEventArgs(int row, int col, Exception exception) { Row = row; Col = col; Exception = exception; }
        public int Row { get; }
        public int Col { get; }
        public Exception Exception { get; }
        /// <summary>True (the default) means the grid shows no message of its own.</summary>
        public bool Handled { get; set; }
        public bool Cancel { get; set; }
    }
    public delegate void GridErrorEventHandler(object sender, GridErrorEventArgs e);

    public class BeforeMouseDownEventArgs : MouseEventArgs
    {
        public BeforeMouseDownEventArgs(MouseEventArgs e) : base(e.Button, e.Clicks, e.X, e.Y, e.Delta) { }
        public bool Cancel { get; set; }
    }
    public delegate void BeforeMouseDownEventHandler(object sender, BeforeMouseDownEventArgs e);

    public class OwnerDrawCellEventArgs : EventArgs
    {
        private readonly C1FlexGrid _grid;
        internal OwnerDrawCellEventArgs(C1FlexGrid grid, Graphics g, int row, int col, Rectangle bounds, CellStyle style, string text, Image image)
        { _grid = grid; Graphics = g; Row = row; Col = col; Bounds = bounds; Style = style; Text = text; Image = image; }
        public Graphics Graphics { get; }
        public int Row { get; }
        public int Col { get; }
        public Rectangle Bounds { get; }
        public CellStyle Style { get; set; }
        public string Text { get; set; }
        public Image Image { get; set; }
        /// <summary>Set when the handler drew the whole cell; the grid then draws nothing more.</summary>
        public bool Handled { get; set; }
        internal DrawCellFlags Drawn;
        /// <summary>Draws the given parts of the cell with the current Style, Text and Image.</summary>
        public void DrawCell(DrawCellFlags flags)
        {
            _grid.PaintCell(Graphics, Row, Col, Bounds, Style, Text, Image, flags);
            Drawn |= flags;
        }
        public void DrawCell() { DrawCell(DrawCellFlags.All); Handled = true; }
    }
    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);
}
