' Declares the form's grids, group box, image list, binding source and cutset buttons, and manages
' switching the edited echelon and the form's first load. Setting Echelon follows a fixed order:
' detach listeners, bind every grid to an empty source, assign the base echelon, rebind the
' function grid, reattach listeners, then refresh tab labels and button states. OnLoad sets up the
' grids and handlers, builds keyed lists for the model and sub-echelon function grids, and fills
' the error icons. It ends with the same listener and refresh calls the setter uses, so both paths
' leave the buttons and labels in the same state.
Imports Common.Databinding
Imports Common.Collections
Imports Common.Logging
Imports Common.Identified
Imports Common

Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

Imports DRANONO.GUI.EchelonFuncPropNames
Imports DRANONO.GUI.SubEchPropNames

Partial Public Class frmEditEchelonFunctionEquations
    Inherits TMOEchelonForm

    ''' <summary>
    ''' Filled in OnLoad with one icon per log category, keyed by the category's string form.
    ''' </summary>
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents SplitContainer3 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbSubEchFuncs As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gridSubEchFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridEchFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents EchelonFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnCreateCurrSimpleFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreatePotSimpleFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreateCurrParFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreatePotParFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreateCurrMofNFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnCreatePotMofNFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelFuncs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrSimples As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotSimples As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrPars As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotPars As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrMofNs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotMofNs As System.Windows.Forms.Button

    Public Overrides Property Echelon As Echelon
        Get
            Return MyBase.Echelon
        End Get
        Set(value As Echelon)
            ' Listeners come off first, so the rebinding below runs with no echelon-function or
            ' cutset handlers attached to the old echelon.
            Me.RemoveAllCutsetListeners
            Me.RemoveAllEchelonFunctionListeners

            ' The function grid and all six term grids are bound to shared empty sources before
            ' the new echelon is stored, so no grid still shows the old echelon's rows while the
            ' base value changes.
            RebindEchFuncGrid(EMPTY_ECH_FUNC_SRC)

            RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
            RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_SRC)
            RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_SRC)
            RebindPotParallelCutsetGrid(EMPTY_PARALLEL_SRC)
            RebindCurrMofNCutsetGrid(EMPTY_MOFN_SRC)
            RebindPotMofNCutsetGrid(EMPTY_MOFN_SRC)

            ' Nothing is passed only after the new echelon is in place, which is the same call
            ' OnLoad makes, rather than an explicit empty source.
            MyBase.Echelon = value
            RebindEchFuncGrid(Nothing)

            ' Reattached only once the new echelon and its grid binding exist; the Manage calls
            ' that follow then refresh labels and buttons against that echelon.
            Me.AddAllEchelonFunctionListeners
            Me.ManageAllTermTabLabels
            ' April 2013 - Changing the way we manage rows for commandable and modulating functions.
            ' We now have add buttons instead
            Me.ManageAllAddNewButtons
            Me.ManageAllCreateFromSelButtons
            Me.ManageAllCutsetDeleteButtons
        End Set
    End Property

    ''' <summary>
    ''' Shared factory, so a tester can be made without a form instance; it always returns a
    ''' MyEchelonDataTester for the given echelon.
    ''' </summary>
    Public Shared Function CreateEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    ''' <summary>
    ''' Delegates to the shared factory, so instance and shared callers get the same tester type.
    ''' </summary>
    Public Overrides Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return CreateEchelonDataTester(ech)
    End Function

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        ' The base load runs first, before any grid styles or handlers are set here.
        MyBase.OnLoad(e)

        ' ----------------------------------------------------------
        ' October 2012 - Add columne headers to the columns
        ' and create the disabled style.  Also retrieve the descriptions from the code
        ' entities.
        ' ------------------------------------------
        Me._disabledStyle = Me.gridModFuncs.Styles.Add("Disabled")

        ' Greyed, right-aligned style applied below to columns the user should not edit.
        Me._disabledStyle.BackColor = Color.LightGray

        Me._disabledStyle.TextAlign = TextAlignEnum.RightCenter

        ' Maps each grid to its property descriptions; the current and potential grids of each
        ' cutset kind share one description set.
        Me._propDescs(Me.gridEchFuncs) = ECHFUNC_PROP_DESCS
        Me._propDescs(Me.gridModFuncs) = MODFUNC_PROP_DESCS

        Me._propDescs(Me.gridSubEchFuncs) = SUBECH_PROP_DESCS

        Me._propDescs(Me.gridPotSimpleTerms) = SIMPLE_CS_PROP_DESCS
        Me._propDescs(Me.gridCurrSimpleTerms) = SIMPLE_CS_PROP_DESCS
        Me._propDescs(Me.gridPotParTerms) = PAR_CS_PROP_DESCS
        Me._propDescs(Me.gridCurrParTerms) = PAR_CS_PROP_DESCS
        Me._propDescs(Me.gridPotMofNTerms) = MOFN_CS_PROP_DESCS
        Me._propDescs(Me.gridCurrMofNTerms) = MOFN_CS_PROP_DESCS

        ' Make certain areas disabled (e.g. formulaic)
        DirectCast(Me.gridCurrMofNTerms.Cols("N"), RowCol).Style = Me._disabledStyle
        ' Every column styled this way appears in both the current and the potential grid of the
        ' same kind, so the two stay visually matched.
        DirectCast(Me.gridPotMofNTerms.Cols("N"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridCurrParTerms.Cols("TotalTermCount"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridPotParTerms.Cols("TotalTermCount"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridCurrSimpleTerms.Cols("Term"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridPotSimpleTerms.Cols("Term"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridCurrSimpleTerms.Cols("TermOwner"), RowCol).Style = Me._disabledStyle
        DirectCast(Me.gridPotSimpleTerms.Cols("TermOwner"), RowCol).Style = Me._disabledStyle

        ' Each Notes column gets a named NotesStyle taken from a grid's Styles collection.
        DirectCast(Me.gridCurrMofNTerms.Cols("Notes"), RowCol).Style = Me.gridCurrMofNTerms.Styles("NotesStyle")
        DirectCast(Me.gridPotMofNTerms.Cols("Notes"), RowCol).Style = Me.gridPotMofNTerms.Styles("NotesStyle")
        DirectCast(Me.gridCurrParTerms.Cols("Notes"), RowCol).Style = Me.gridCurrMofNTerms.Styles("NotesStyle")
        DirectCast(Me.gridPotParTerms.Cols("Notes"), RowCol).Style = Me.gridPotParTerms.Styles("NotesStyle")
        DirectCast(Me.gridCurrSimpleTerms.Cols("Notes"), RowCol).Style = Me.gridCurrMofNTerms.Styles("NotesStyle")
        DirectCast(Me.gridPotSimpleTerms.Cols("Notes"), RowCol).Style = Me.gridPotSimpleTerms.Styles("NotesStyle")
        DirectCast(Me.gridCurrSimpleTerms.Cols("Notes"), RowCol).Style = Me.gridCurrMofNTerms.Styles("NotesStyle")
        DirectCast(Me.gridPotSimpleTerms.Cols("Notes"), RowCol).Style = Me.gridPotSimpleTerms.Styles("NotesStyle")

        ' The function grid's Notes column is styled the same way as the term grids' Notes
        ' columns.
        DirectCast(Me.gridEchFuncs.Cols("Notes"), RowCol).Style = Me.gridEchFuncs.Styles("NotesStyle")

        ' October 2012 - Add Index Autonumbering to Grids
        '           Purpose of this:  Pass "True" to ManageRowIndices Routine in UtilFuncs - 
        '                             This iterates through the rows of the grid and sets their values in the 
        '                             index column.  Because the index column is not backed by data on
        '                             the set, upon a grid delete or add, the datasource stays the
        '                             same, and the grid.rebind routine has not been called, meaning
        '                             that grid changed has not been evoked, thus effectively allowing for
        '                             the index column to auto-update.
        AddHandler Me.gridEchFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        ' The same index handler is attached to the sub-echelon and model function grids and to
        ' all six term grids.
        AddHandler Me.gridSubEchFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridModFuncs.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridCurrSimpleTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridPotSimpleTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridCurrParTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridPotParTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridCurrMofNTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        AddHandler Me.gridPotMofNTerms.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        ' July 2013 - Add Note Access to all the TermGrids
        AddHandler Me.gridEchFuncs.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        ' The notes editor is attached to the function grid and the six term grids; the
        ' sub-echelon and model function grids do not get it.
        AddHandler Me.gridCurrSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler Me.gridPotSimpleTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler Me.gridCurrParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler Me.gridPotParTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler Me.gridCurrMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler Me.gridPotMofNTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        ' Shows the current add count in the text box.
        Me.txtNum2Add.Text = _num2Add.ToString()

        ' April 2013 - Changing the way we manage rows for commandable and modulating functions.
        Dim modFuncs As New UIDObservableKeyedBindingList(Of ModelFunction)()
        ' The comparer for the model property is registered on the list before it is first bound.
        modFuncs.RegisterComparer( _
            MODEL_PROP, _
            StringIdentifiedComparer(Of Model).INSTANCE _
        )
        ' The grid is bound to this empty list first, and ReloadSubModFuncGrid runs only after
        ' that binding.
        RebindGrid(Me.gridModFuncs, modFuncs)

        ReloadSubModFuncGrid()

        ' Same pattern as for model functions, with a comparer for the echelon property and
        ' ReloadSubechFuncGrid run after binding.
        Dim newSubs As New UIDObservableKeyedBindingList(Of EchelonFunction)()
        newSubs.RegisterComparer(ECHELON_PROP, StringIdentifiedComparer(Of Echelon).INSTANCE)
        RebindGrid(Me.gridSubEchFuncs, newSubs)

        ReloadSubechFuncGrid()

        ' Binds the function grid with Nothing, matching the call the Echelon setter makes after
        ' it stores a new echelon.
        RebindEchFuncGrid(Nothing)

        Dim cats As Common.Collections.IReadOnlyList(Of LogCategories) = LogEntry.Categories
        With Me.ilErrors.Images
            ' Categories are walked from last to first, so with three categories A, B and C the
            ' images go in as C, B, A, each keyed by its name.
            For i As Integer = cats.Count - 1 To 0 Step -1
                .Add(cats(i).ToString, LogEntry.Icon(cats(i)))
            Next
        End With

        ' Attached only after every grid has been bound above.
        Me.AddAllEchelonFunctionListeners

        ' Complete Set 2 for Trim on Paste (12/31/13)
        RegisterGridForTrimOnPaste(Me.gridEchFuncs)
        ' All nine grids are registered for trim-on-paste: the three function grids here and the
        ' six term grids below.
        RegisterGridForTrimOnPaste(Me.gridModFuncs)
        RegisterGridForTrimOnPaste(Me.gridSubEchFuncs)

        ' Set 3 (12/31/13)
        RegisterGridForTrimOnPaste(Me.gridCurrSimpleTerms)
        RegisterGridForTrimOnPaste(Me.gridPotSimpleTerms)
        RegisterGridForTrimOnPaste(Me.gridCurrParTerms)
        RegisterGridForTrimOnPaste(Me.gridPotParTerms)
        RegisterGridForTrimOnPaste(Me.gridCurrMofNTerms)
        RegisterGridForTrimOnPaste(Me.gridPotMofNTerms)

        ' To put in the star (if necessary) on the tabs)

        Me.ManageAllTermTabLabels()
        ' April 2013 - Changing the way we manage rows for commandable and modulating functions.
        Me.ManageSubEchFuncGrid()
        ' Model-function grid management and its cell styles are refreshed before the same three
        ' button-refresh calls the Echelon setter ends with.
        Me.ManageModFuncGrid()
        Me.UpdateAllModFuncGridCellStyles()
        Me.ManageAllAddNewButtons
        Me.ManageAllCreateFromSelButtons
        Me.ManageAllCutsetDeleteButtons

    End Sub

End Class
