// Stand-in for the Northwoods GoDiagram WinForms library (outside code that no registry serves):
// the event data of views and documents. Written from the calls of the GUI in part 040 only.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Northwoods.Go
{
    /// <summary>Where a mouse gesture stands.</summary>
    public enum GoInputState
    {
        Start,
        Continue,
        Finish,
        Cancel,
    }

    /// <summary>The last mouse or key input of a view, in view and document coordinates.</summary>
    public class GoInputEventArgs : EventArgs
    {
        public GoInputEventArgs()
        {
        }

        internal GoInputEventArgs(GoInputEventArgs other)
        {
            ViewPoint = other.ViewPoint;
            DocPoint = other.DocPoint;
            Buttons = other.Buttons;
            Modifiers = other.Modifiers;
            Delta = other.Delta;
            Key = other.Key;
            DoubleClick = other.DoubleClick;
            InputState = other.InputState;
            MouseEventArgs = other.MouseEventArgs;
        }

        public Point ViewPoint { get; set; }
        public PointF DocPoint { get; set; }
        internal MouseButtons Buttons { get; set; }
        public Keys Modifiers { get; set; }
        internal int Delta { get; set; }
        internal Keys Key { get; set; }
        internal bool DoubleClick { get; set; }
        internal GoInputState InputState { get; set; }

        /// <summary>The mouse event the input came from, or Nothing for key input.</summary>
        public MouseEventArgs MouseEventArgs { get; set; }

        internal bool Shift => (Modifiers & Keys.Shift) != 0;
        internal bool Control => (Modifiers & Keys.Control) != 0;
        internal bool Alt => (Modifiers & Keys.Alt) != 0;
    }

    public delegate void GoSelectionEventHandler(object sender, GoSelectionEventArgs e);

    /// <summary>Names the object a selection or link event is about.</summary>
    public class GoSelectionEventArgs : EventArgs
    {
        public GoSelectionEventArgs(GoObject obj)
        {
            GoObject = obj;
        }

        public GoObject GoObject { get; }
    }

    public delegate void GoObjectEventHandler(object sender, GoObjectEventArgs e);

    /// <summary>Names the object a click was on, with the input.</summary>
    public class GoObjectEventArgs : GoInputEventArgs
    {
        public GoObjectEventArgs(GoObject obj, GoInputEventArgs evt) : base(evt ?? new GoInputEventArgs())
        {
            GoObject = obj;
        }

        public GoObject GoObject { get; }
    }

    /// <summary>One change of one object: the sub-hint says what changed, with old and new values.</summary>
    public class GoChangedEventArgs : EventArgs
    {
        internal GoChangedEventArgs(GoObject obj, int subhint, int oldI, object oldVal, RectangleF oldRect, int newI, object newVal, RectangleF newRect)
        {
            GoObject = obj;
            SubHint = subhint;
            OldInt = oldI;
            OldValue = oldVal;
            OldRect = oldRect;
            NewInt = newI;
            NewValue = newVal;
            NewRect = newRect;
        }

        internal GoObject GoObject { get; }
        public int SubHint { get; }
        internal int OldInt { get; }
        internal object OldValue { get; }
        internal RectangleF OldRect { get; }
        internal int NewInt { get; }
        internal object NewValue { get; }
        internal RectangleF NewRect { get; }

        /// <summary>The old integer when undoing, the new one when redoing.</summary>
        public int GetInt(bool undo)
        {
            return undo ? OldInt : NewInt;
        }

        internal object GetValue(bool undo)
        {
            return undo ? OldValue : NewValue;
        }

        internal RectangleF GetRect(bool undo)
        {
            return undo ? OldRect : NewRect;
        }
    }
}
