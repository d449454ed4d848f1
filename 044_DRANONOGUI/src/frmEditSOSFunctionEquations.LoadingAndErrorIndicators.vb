' Supplies the form's data tester, keeps error indicators on the function and cutset grids up to
' date, and manages grid setup, teardown and SOS listeners for the form. OnLoad runs the base load
' first, then styles columns and fills the `_propDescs` map from grid to property descriptors. It
' also attaches shared handlers, binds the model and sub-echelon function grids, and loads error
' icons into `ilErrors`. grid_MouseMove reads `_propDescs` for each mouse move, so OnLoad must
' have filled it first. The error, close and listener overrides each call their base member before
' doing their own grid or listener work.
#Region "Imports"
Imports System.ComponentModel
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1SplitContainer
Imports C1.Win.C1SuperTooltip
Imports Common
Imports Common.Collections
Imports Common.Collections.Extensions.ReadOnlyListExtensions
Imports Common.Databinding
Imports Common.Identified
Imports Common.LinqUtils
Imports Common.Logging
Imports Common.Logging.LogEntry
Imports Common.Time
Imports DRANONO
Imports DRANONO.Collections
Imports DRANONO.Curves
Imports DRANONO.Curves.Entities
Imports DRANONO.Curves.Entities.KeyedCurveFeatsMultiStateKeyedCurveSetND
Imports DRANONO.DataManagement
Imports Common.Extensions.DictionaryExtensions
Imports DRANONO.Entities.Cloning
Imports DRANONO.Entities.Comparer
Imports DRANONO.Entities.Visitors
Imports DRANONO.GUI.Res
Imports Common.Extensions.NullableExtensions
Imports Common.Extensions.MathExtensions
Imports Common.LinqUtils.TryCatchLogExceptionExtensions
Imports Common.Extensions.ByRefExtensions
Imports System.ComponentModel.DataAnnotations
Imports DRANONO.Entities
Imports Common.Extensions.AssignExtensions
Imports DRANONO.Generators
Imports DRANONO.Entities.Cutsets
Imports DRANONO.Entities.Exceptions
Imports DRANONO.Entities.Exceptions.Empty
Imports DRANONO.Entities.Exceptions.NoRelationship
Imports DRANONO.Entities.Exceptions.NullData


Imports Common.Controls.Threading
Imports Common.Controls.Threading.WorkInvokerExtensions

Imports Common.MathT.CustomMath

Imports DRANONO.GUI.UtilFuncs

Imports CustomControls
Imports DRANONO.GUI.Controls
Imports C1.Win
#End Region ' Imports

Partial Public Class frmEditSOSFunctionEquations
    Inherits TMOSOSForm

#Region "Static Methods, Properties, Fields, Constructors"

    ''' <summary>
    ''' Creates a concrete instance of <c>SOSDataTester</c>
    ''' </summary>
    ''' <returns>the concrete instance of <c>SOSDataTester</c></returns>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        ' A new tester is built on each call. Because the method is shared, a tester can be had
        ' without a form instance.
        Return New MySOSDataTester(sos)
    End Function

#End Region ' Static Methods, Properties, Fields, Constructors

#Region "Methods"

    ''' <summary>
    ''' Returns the data tester that is appropriate to this form.
    ''' </summary>
    ''' <param name="sos">the <c>SystemOfSystems</c> to test</param>
    ''' <returns>the concrete instance of <c>SOSDataTester</c></returns>
    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        ' Delegates to the shared factory, so the instance path and the shared path yield the same
        ' tester type.
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Overridden to handle UI management of errors.
    ''' </summary>
    ''' <param name="errLog">the <c>Logging.Log</c> to add errors to</param>
    ''' <returns>the <c>Logging.Log</c> containing the errors or Nothing if there are no
    ''' errors</returns>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Logging.Log = Nothing) _
        As Logging.Log

        ' errLog may be Nothing on entry. The base pass may return a different log, so its result
        ' is carried forward instead of the original argument.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' Only the SOS function grid and the six cutset term grids get their fixed columns
        ' autosized. The model and sub-echelon function grids are left as they are. This runs
        ' before the row indicators are updated.
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridFuncs)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrSimpleTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrParTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridCurrMofNTerms)

        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotSimpleTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotParTerms)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridPotMofNTerms)

        ' The caller receives whatever UpdateRowErrorIndicators returns. Per the summary, that may
        ' be Nothing when no errors were found.
        Return UpdateRowErrorIndicators(errLog)

    End Function

    ''' <summary>
    ''' Overridden to handle ui management of errors.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()

        ' The base indicators are cleared first, then the row errors of the same seven grids
        ' autosized in UpdateAllErrorIndicators.
        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridFuncs, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrSimpleTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotSimpleTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrParTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotParTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridCurrMofNTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridPotMofNTerms, True, False)

        ' An ImageIndex of -1 shows no image. This resets all nine tab pages: the six current and
        ' potential cutset tabs and the three term-group tabs.
        tpCurrSimple.ImageIndex = -1
        tpPotSimple.ImageIndex = -1
        tpCurrParallel.ImageIndex = -1
        tpPotParallel.ImageIndex = -1
        tpCurrMofN.ImageIndex = -1
        tpPotMofN.ImageIndex = -1
        tpSimpleTerms.ImageIndex = -1
        tpParallelTerms.ImageIndex = -1
        tpMofNTerms.ImageIndex = -1

    End Sub

    ''' <summary>
    ''' Rebinding happens before MyBase.OnFormClosed, so any FormClosed subscribers of the base see
    ''' grids already detached from SOS data.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        ' If these grids are rebound at this point, then it should
        ' *hopefully* fix some problems with things being modified
        ' while the user is toggling off the grids on other screens.
        ' This could possibly be the result of an unknown event
        ' handling referencing variables that have been disposed.
        RebindSOSFuncGrid(EMPTY_SOS_FUNC_SRC)
        ' The shared empty list is passed as both list arguments, with Nothing for the last one.
        ' At load, by contrast, a fresh list and two Nothing values are passed.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ModelFunction)(gridModFuncs, EMPTY_MOD_FUNC_SRC, EMPTY_MOD_FUNC_SRC, Nothing)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of EchelonFunction)(gridSubEchFuncs, EMPTY_ECH_FUNC_SRC, EMPTY_ECH_FUNC_SRC, Nothing)

        ' Each of the six cutset grids is rebound to the empty source of its kind. Current and
        ' potential grids of one kind share that same empty source.
        Call RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        Call RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
        Call RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        Call RebindPotParallelCutsetGrid(EMPTY_PARALLEL_SRC)
        Call RebindCurrMofNCutsetGrid(EMPTY_MOFN_SRC)
        Call RebindPotMofNCutsetGrid(EMPTY_MOFN_SRC)

        MyBase.OnFormClosed(e)

    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)

        ' The base load runs before any grid styling or binding below.
        Call MyBase.OnLoad(e)

        ' The style is created in gridModFuncs' style collection, but the same object is then
        ' assigned to columns of the cutset grids. It gives a light gray, right-aligned look.
        _disabledStyle = gridModFuncs.Styles.Add("Disabled")
        _disabledStyle.BackColor = System.Drawing.Color.LightGray
        _disabledStyle.TextAlign = TextAlignEnum.RightCenter

        ' grid_MouseMove looks up this map by the sender grid. Every grid in its Handles clause
        ' therefore needs an entry here, and current and potential grids of one kind share a
        ' descriptor set.
        _propDescs(gridFuncs) = SOSFUNC_PROP_DESCS
        _propDescs(gridModFuncs) = MODFUNC_PROP_DESCS
        _propDescs(gridSubEchFuncs) = SUBECH_PROP_DESCS

        _propDescs(gridPotSimpleTerms) = SIMPLE_CS_PROP_DESCS
        _propDescs(gridCurrSimpleTerms) = SIMPLE_CS_PROP_DESCS
        _propDescs(gridPotParTerms) = PAR_CS_PROP_DESCS
        _propDescs(gridCurrParTerms) = PAR_CS_PROP_DESCS
        _propDescs(gridPotMofNTerms) = MOFN_CS_PROP_DESCS
        _propDescs(gridCurrMofNTerms) = MOFN_CS_PROP_DESCS

        ' Columns are found by name, so these strings must match the grid's column names. The cast
        ' to RowCol gives access to Style for the column.
        DirectCast(gridCurrMofNTerms.Cols("N"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridPotMofNTerms.Cols("N"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridCurrParTerms.Cols("TotalTermCount"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridPotParTerms.Cols("TotalTermCount"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridCurrSimpleTerms.Cols("Term"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridPotSimpleTerms.Cols("Term"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridCurrSimpleTerms.Cols("TermOwner"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle
        DirectCast(gridPotSimpleTerms.Cols("TermOwner"), C1.Win.C1FlexGrid.RowCol).
                   Style = _disabledStyle

        ' NotesStyle is not created here. Each grid must already hold a style by that name in its
        ' Styles collection.
        DirectCast(gridCurrMofNTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridCurrMofNTerms.Styles("NotesStyle")
        DirectCast(gridPotMofNTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridPotMofNTerms.Styles("NotesStyle")
        DirectCast(gridCurrParTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridCurrParTerms.Styles("NotesStyle")
        DirectCast(gridPotParTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridPotParTerms.Styles("NotesStyle")
        DirectCast(gridCurrSimpleTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridCurrSimpleTerms.Styles("NotesStyle")
        DirectCast(gridPotSimpleTerms.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridPotSimpleTerms.Styles("NotesStyle")
        DirectCast(gridFuncs.Cols("Notes"), C1.Win.C1FlexGrid.RowCol).
                   Style = gridFuncs.Styles("NotesStyle")

        'use GridChanged event because it is fired once for each set of changed for each column (see Adjacency Matrix Screen for example)
        AddHandler gridFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        ' One shared handler from C1Common serves all nine grids. It takes no state from this
        ' form.
        AddHandler gridSubEchFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridModFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridCurrSimpleTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridPotSimpleTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridCurrParTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridPotParTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridCurrMofNTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler gridPotMofNTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        ' Only the seven grids whose Notes column was styled above get the notes-editing button
        ' handler. The model and sub-echelon function grids get none.
        AddHandler gridFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridCurrSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridCurrParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridCurrMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridPotMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        ' Put defaults for new item text fields into related grids.
        txtNum2Add.Text = _num2Add.ToString

        ' Setup the grids to be incrementally sorted and maintain original ordering, then
        ' set the grid's binding.
        Dim modFuncsList =
            New UIDObservableKeyedBindingList(Of ModelFunction)(0, SortType.Default)
        ' Registering this comparer for MODEL_PROP lets sorting by the model column compare Model
        ' objects through StringIdentifiedComparer.
        modFuncsList.RegisterComparer(MODEL_PROP, StringIdentifiedComparer(Of Model).INSTANCE)
        ' The grid is bound to the new sorted list, which replaces any earlier source.
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of ModelFunction)(gridModFuncs, modFuncsList, Nothing, Nothing)

        Dim subEchFuncsList =
                New UIDObservableKeyedBindingList(Of EchelonFunction)(8, SortType.Default)
        ' As with models, sub-echelon function rows sorted on ECHELON_PROP compare their Echelon
        ' values through StringIdentifiedComparer.
        subEchFuncsList.RegisterComparer(ECHELON_PROP, StringIdentifiedComparer(Of Echelon).INSTANCE)
        C1Common.FlexGrid.UtilFuncs.RebindGrid(Of EchelonFunction)(gridSubEchFuncs, subEchFuncsList, Nothing, Nothing)

        ' Passing Nothing here differs from the close path, which passes EMPTY_SOS_FUNC_SRC.
        RebindSOSFuncGrid(Nothing)

        ' Dynamically add icons for each log category so they can be shown in the UI.
        Dim cats = LogEntry.Categories
        With ilErrors.Images
            ' The loop walks the categories from last to first, so images are added in reverse
            ' order. Each image is keyed by the category's ToString value, so lookups by key do
            ' not depend on that order. With no categories, the loop does not run.
            For k = cats.Count - 1 To 0 Step -1
                .Add(cats(k).ToString(), LogEntry.Icon(cats(k)))
            Next
        End With
        ' Pasted text is trimmed only in the listed columns: StringID for most grids, Quantity for
        ' sub-echelon functions, and TermCount as well for both simple-term grids.
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridFuncs, {"StringID"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridModFuncs, {"StringID"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridSubEchFuncs, {"Quantity"})

        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrSimpleTerms, {"StringID", "TermCount"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotSimpleTerms, {"StringID", "TermCount"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrParTerms, {"StringID"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotParTerms, {"StringID"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridCurrMofNTerms, {"StringID"})
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridPotMofNTerms, {"StringID"})

        ' These calls come last, after every grid is styled and bound.
        ManageAllTermTabLabels()

        Call ManageSubEchFuncGrid()
        Call ManageModFuncGrid()
        ' Cell styles for the model function grid are updated after ManageModFuncGrid has run.
        UpdateAllModFuncGridCellStyles()

        Call ManageAllAddNewButtons()
        Call ManageAllCreateFromSelButtons()

    End Sub

    Protected Overrides Sub AddSOSListeners()
        ' Base listeners are added even when mySOS is Nothing. Model, sub-echelon and cutset
        ' listeners are added only when an SOS exists.
        MyBase.AddSOSListeners()

        ' Returns early when no SOS is loaded.
        If mySOS Is Nothing Then Return

        Dim mdl As Model
        For Each mdl In mySOS.Models
            AddModelListeners(mdl)
        Next

        For Each ech As Echelon In mySOS.Subechelons
            AddSubEchListeners(ech)
        Next

        ' Add any SOS cutset listeners.
        AddAllCutsetListeners()

    End Sub

    ''' <summary>
    ''' Mirrors AddSOSListeners with the same guard and order, so each model, sub-echelon and cutset
    ''' listener added there is removed here.
    ''' </summary>
    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        If mySOS Is Nothing Then Return

        Dim mdl As Model
        For Each mdl In mySOS.Models
            RemoveModelListeners(mdl)
        Next

        For Each ech As Echelon In mySOS.Subechelons
            RemoveSubEchListeners(ech)
        Next

        ' Remove any SOS cutset listeners.
        RemoveAllCutsetListeners()

    End Sub

    ''' <summary>
    ''' Handles manual tooltips for the grid.
    ''' </summary>
    ''' <param name="sender">the sending <c>C1.Win.C1FlexGrid.C1FlexGrid</c> instance</param>
    ''' <param name="e">the associated event arguments for the mouse movement</param>
    Private Sub grid_MouseMove(sender As Object, e As MouseEventArgs) _
        Handles gridModFuncs.MouseMove,
                gridFuncs.MouseMove,
                gridSubEchFuncs.MouseMove,
                gridCurrSimpleTerms.MouseMove,
                gridPotSimpleTerms.MouseMove,
                gridCurrParTerms.MouseMove,
                gridPotParTerms.MouseMove,
                gridCurrMofNTerms.MouseMove,
                gridPotMofNTerms.MouseMove

        ' Only grids in the Handles clause raise this event, and each is a C1FlexGrid, so the cast
        ' holds.
        Dim grid = DirectCast(sender, C1.Win.C1FlexGrid.C1FlexGrid)

        ' The tooltip text comes from the descriptor set stored for this grid in OnLoad. The
        ' literal arguments are passed unchanged to HandleAllToolTip.
        C1Common.UtilFuncs.HandleAllToolTip(grid,
                                            _propDescs(grid),
                                            Me.toolTip,
                                            13,
                                            e,
                                            True,
                                            False,
                                            True,
                                            8,
                                            True)

    End Sub

    ''' <summary>
    ''' The grids are checked in a fixed order, and the first visible one is returned. When none is
    ''' visible the result is Nothing, so callers must handle that case.
    ''' </summary>
    Private Function GetVisibleCutsetGrid() As C1.Win.C1FlexGrid.C1FlexGrid

        If gridCurrSimpleTerms.Visible Then
            GetVisibleCutsetGrid = gridCurrSimpleTerms
        ElseIf gridPotSimpleTerms.Visible Then
            GetVisibleCutsetGrid = gridPotSimpleTerms
        ElseIf gridCurrParTerms.Visible Then
            GetVisibleCutsetGrid = gridCurrParTerms
        ElseIf gridPotParTerms.Visible Then
            GetVisibleCutsetGrid = gridPotParTerms
        ElseIf gridCurrMofNTerms.Visible Then
            GetVisibleCutsetGrid = gridCurrMofNTerms
        ElseIf gridPotMofNTerms.Visible Then
            GetVisibleCutsetGrid = gridPotMofNTerms
        Else
            GetVisibleCutsetGrid = Nothing
        End If

    End Function

    ''' <summary>
    ''' Returns the item bound to the given row, typed as CutsetT. The type argument must match the
    ''' item type bound to the grid.
    ''' </summary>
    Private Shared Function GetCutset(Of CutsetT As Cutset)(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                                            ofRow As Integer) As CutsetT

        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of CutsetT)(fromGrid, ofRow)

    End Function

#End Region ' Methods

    ''' <summary>
    ''' These context menu fields are declared WithEvents, so Handles clauses can attach to them.
    ''' </summary>
    Protected Friend WithEvents cmsItemCreateCurrSimpleFromSel As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem9 As ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrSimpleShowAllMsgs As ToolStripMenuItem
    ''' <summary>
    ''' The context menu and its items for the potential M-of-N grid.
    ''' </summary>
    Protected Friend WithEvents cmsPotMofN As ContextMenuStrip
    Protected Friend WithEvents cmsItemAddPotMofN As ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelPotMofN As ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyPotMofN As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Protected Friend WithEvents cmsItemPotMofNCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemPotMofNCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem7 As ToolStripSeparator
    Protected Friend WithEvents cmsItemCreatePotMofNFromSel As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem14 As ToolStripSeparator
    Protected Friend WithEvents cmsItemPotMofNShowAllMsgs As ToolStripMenuItem

End Class
