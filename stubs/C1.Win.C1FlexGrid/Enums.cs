// Stand-in for ComponentOne C1FlexGrid (outside library, not served by any registry): the
// enumerations the program's grids set and test. Written from the callers; where a caller
// compares a value by number (CType(14, GridChangedTypeEnum) and the like), that number is kept.
using System;

namespace C1.Win.C1FlexGrid
{
    public enum AllowDraggingEnum { None, Columns, Rows, Both }
    public enum AllowSortingEnum { None, SingleColumn, MultiColumn }
    public enum AllowResizingEnum { None, Columns, Rows, Both }
    public enum AllowFreezingEnum { None, Columns, Rows, Both }
    public enum AllowMergingEnum { None, Free, RestrictRows, RestrictCols, RestrictAll, Spill, FixedOnly, Nodes, Custom }
    /// <summary>Per column: whether the column takes part in filtering.</summary>
    public enum AllowFiltering { Default, None, Custom }
    public enum SelectionModeEnum { Default, Cell, CellRange, Row, RowRange, Column, ColumnRange, ListBox }
    public enum KeyActionEnum { None, MoveDown, MoveAcross }
    public enum DropModeEnum { None, Manual }
    public enum DragModeEnum { Automatic, Manual }
    public enum DrawModeEnum { Normal, OwnerDraw }
    public enum VisualStyle { Custom, System, Office2007Blue, Office2010Blue, Office2010Black, Windows7, Classic }

    /// <summary>CType(119, EditFlags) in the designers stands for AutoSearch, CycleOnDoubleClick,
    /// MultiCheck, ExitOnLeftRightKeys, UseMnemonicKeys and EditOnRequest together.</summary>
    [Flags]
    public enum EditFlags
    {
        None = 0,
        AutoSearch = 1,
        CycleOnDoubleClick = 2,
        MultiCheck = 4,
        UseMouseWheel = 8,
        ExitOnLeftRightKeys = 16,
        UseMnemonicKeys = 32,
        EditOnRequest = 64,
        DelayedCommit = 128,
        UseNumericEditor = 256,
        AutoSearchDelayed = 512,
        AddEditableToAllowEditing = 1024,
        Default = AutoSearch | CycleOnDoubleClick | MultiCheck | UseMouseWheel | ExitOnLeftRightKeys | UseMnemonicKeys,
        All = 0xFF
    }

    public enum CheckEnum { None, Checked, Unchecked, Grayed, TSChecked, TSUnchecked, TSGrayed }

    /// <summary>CType(0, ...) copies the data alone and CType(3, ...) the data with the column headers.</summary>
    public enum ClipboardCopyModeEnum
    {
        None = 0, DataOnly = 1, DataAndRowHeaders = 2, DataAndColumnHeaders = 3, DataAndAllHeaders = 4,
        AllCellsWithHeaders = 5, Default = 6
    }

    [Flags]
    public enum TreeStyleFlags
    {
        None = 0, Lines = 1, Symbols = 2, ButtonBar = 4, Leaf = 8,
        Simple = Lines | Symbols, SimpleLeaf = Simple | Leaf,
        Complete = Lines | Symbols | ButtonBar, CompleteLeaf = Complete | Leaf
    }

    [Flags]
    public enum SortFlags { None = 0, Ascending = 1, Descending = 2, IgnoreCase = 4, UseColSort = 8 }

    /// <summary>The callers test 1 and 2 (whole grid), 13 (row moved), 14 and 15 (row added or
    /// removed) and 18 (a column, in c1, came in) by number.</summary>
    public enum GridChangedTypeEnum
    {
        None = 0, GridChanged = 1, LayoutChanged = 2, CellChanged = 4, StyleChanged = 5,
        RowMoved = 13, RowAdded = 14, RowRemoved = 15, ColMoved = 16, ColRemoved = 17, ColAdded = 18,
        AddedItem = 21, DeletedItem = 22, Notify = 23, ReIndex = 24, Cleared = 25
    }

    public enum TextAlignEnum
    {
        LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom,
        RightTop, RightCenter, RightBottom, GeneralTop, GeneralCenter, GeneralBottom
    }
    public enum ImageAlignEnum
    {
        LeftTop, LeftCenter, LeftBottom, CenterTop, CenterCenter, CenterBottom,
        RightTop, RightCenter, RightBottom, Stretch, Hide
    }

    [Flags]
    public enum DrawCellFlags { Background = 1, Border = 2, Content = 4, All = 7 }

    public enum CellStyleEnum { Normal, Alternate, Fixed, Highlight, Focus, Editor, Frozen, NewRow, EmptyArea }

    [Flags]
    public enum PrintGridFlags
    {
        None = 0, ActualSize = 0, FitToPageWidth = 1, FitToPage = 2, ShowPreviewDialog = 4,
        ShowPrintDialog = 8, ShowPageSetupDialog = 16
    }

    public enum NodeTypeEnum { Root, Parent, FirstChild, LastChild, FirstSibling, LastSibling, NextSibling, PreviousSibling }

    /// <summary>A caller tests CType(8, HitTestTypeEnum) for a click on a check box.</summary>
    public enum HitTestTypeEnum
    {
        None = 0, Cell = 1, ColumnHeader = 2, RowHeader = 3, TopLeft = 4, ColumnResize = 5, RowResize = 6,
        OutlineTree = 7, Checkbox = 8, EditButton = 9, OutlineBar = 10
    }
}

namespace C1.Win.C1FlexGrid.Util.BaseControls
{
    public enum BorderStyleEnum { None, FixedSingle, Fixed3D, Light3D }
}
