Option Explicit On
Option Strict On
Option Infer On
Imports MDT
Imports MDT.UnitFormats
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports Common
Imports Common.Collections
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Events
Imports Common.Util.FlagArgsFuncs
Imports Common.Databinding
Imports Common.Entities

''' <summary>
''' A drop down control to allow the selection of multiple propane tanks in the microgrid under design.
''' </summary>
Public Class ucPropaneTankSelector
    Inherits DropDownForm

#Region " Fields "

    ''' <summary>
    ''' Tracks the currently selected tanks.
    ''' </summary>
    Private ReadOnly _selections As New UIDHashSet(Of PropaneTank)(25)

    ''' <summary>
    ''' Tracks row styles for computing cell styles.
    ''' </summary>
    Private ReadOnly _rowStyles As New Common.Collections.Dictionary(Of Integer, CellStyle)

    ''' <summary>
    ''' Tracks the included design options.
    ''' </summary>
    Private ReadOnly _includedOpts As New UIDHashSet(Of MicrogridDesignOption)(1)

#End Region

#Region " Properties "

    ''' <summary>
    ''' WithEvents makes the Handles clauses below attach to each microgrid assigned here, and
    ''' detach when it is replaced or set to Nothing.
    ''' </summary>
    Protected WithEvents myMicrogrid As Microgrid

    ''' <summary>
    ''' Gets or sets the <see cref="Microgrid"/> to display tanks for.
    ''' </summary>
    Public Property Microgrid As MDT.Microgrid
        Get
            Return Me.myMicrogrid
        End Get
        Set
            ' Reassigning the same microgrid would only rehook handlers and rebuild for
            ' nothing.
            If Value Is Me.myMicrogrid Then Exit Property

            ' Unhook before hooking again, or each design option would call RebuildCallback
            ' twice per change.
            RemoveMicrogridHandlers()

            'Update data source
            Me.myMicrogrid = Value

            'Set up new handlers
            AddMicrogridHandlers()

            'Recreate grid
            Me.RebuildTankGrid()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the tank selections.
    ''' </summary>
    Public Property Selections As Common.Collections.IReadOnlyCollection(Of PropaneTank)
        Get
            ' This hands out the live set, so callers see later check changes.
            Return Me._selections
        End Get
        Set
            'Clear selections
            Me._selections.Clear()

            'Update selections
            For Each sel In Value
                Me._selections.Add(sel)
            Next

            'Update grid view
            RebuildTankGrid()

            ' The rebuild must come first so the new rows exist before checks are reapplied
            ' and checked rows are expanded into view.
            C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridTanks, 2, True)

            'Reset selection checks
            ResetSelectionChecks(True)
        End Set
    End Property

    ''' <summary>
    ''' Gets the <see cref="MicrogridDesignOption"/> objects for which <see cref="PropaneTank"/> objects will be
    ''' tracked for display.
    ''' </summary>
    Public Property IncludedDesignOptions As Common.Collections.IReadOnlyCollection(Of MicrogridDesignOption)
        Get
            Return Me._includedOpts
        End Get
        Set

            'Don't attempt to set the same options again
            If Common.Collections.UtilFuncs.ItemListEquality(Value, Me._includedOpts, Nothing) Then Exit Property

            'Clean up the included opts need to be removed
            RemoveAllMGDesOptHandlers()

            'Add the new options
            Me._includedOpts.Clear()
            ' The old options were unhooked before the clear, because once cleared they can no
            ' longer be reached to unhook.
            Common.Collections.UtilFuncs.CopyTo(Value, Me._includedOpts)
            ' Hook only after the copy, since this walks _includedOpts.
            AddAllMGDesOptHandlers()

            'Rebuild the grid
            RebuildTankGrid()
        End Set
    End Property

    ''' <summary>
    ''' Gets the <see cref="C1FlexGrid"/> that makes up this control.
    ''' </summary>
    Public ReadOnly Property Grid As C1FlexGrid
        Get
            Return Me.gridTanks
        End Get
    End Property

#End Region

#Region " Event Processing "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Rebuilding can be repeated: it always cuts back to the fixed rows first, so this
        ' never duplicates rows built by earlier setters.
        Me.gridTanks.AutoSizeCol(gridTanks.Cols("Tanks").Index)
        RebuildTankGrid()
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        ' Closing runs the dispose cleanup: handlers are unhooked and the microgrid is
        ' released, so Microgrid reads Nothing afterwards. me_Disposed runs again when
        ' Disposed fires.
        Me.me_Disposed(Me, e)
    End Sub

#End Region

#Region " Formatting "

    ''' <summary>
    ''' Gets the style for the row with the specified <paramref name="depth"/>.
    ''' </summary>
    ''' <param name="depth">The depth of the row.</param>
    ''' <returns></returns>
    Protected Function GetRowStyle(depth As Integer) As CellStyle
        ' Only depths 0 and 1 have their own styles, set in the constructor. Deeper label
        ' rows, such as a design option name at depth 2, fall back to the Italic style.
        Dim style As CellStyle = Nothing
        If Me._rowStyles.TryGetValue(depth, style) Then
            GetRowStyle = style
        Else
            GetRowStyle = gridTanks.Styles("Italic")
        End If
    End Function

#End Region

#Region " Model Updates "

    ''' <summary>
    ''' Hooks up this control's handlers for changes in its <see cref="myMicrogrid"/>.
    ''' </summary>
    Protected Overridable Sub AddMicrogridHandlers()
        AddAllMGDesOptHandlers()
    End Sub

    ''' <summary>
    ''' Unhooks/removes this control's handlers for changes in its <see cref="myMicrogrid"/>.
    ''' </summary>
    Protected Overridable Sub RemoveMicrogridHandlers()
        RemoveAllMGDesOptHandlers()
    End Sub

#End Region

#Region " Private Event Specializations "

    ''' <summary>
    ''' Removes the handlers and releases the microgrid when this component disposes.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Me.RemoveMicrogridHandlers()
        ' Setting the WithEvents field to Nothing detaches the Handles clauses on the
        ' microgrid's events.
        myMicrogrid = Nothing
    End Sub
#End Region

#Region " Grid Methods "

    ''' <summary>
    ''' Rebuilds and refreshes the grid.
    ''' </summary>
    Private Sub RebuildTankGrid()
        Dim r As Integer

        'Don't waste time updating while building
        Me.gridTanks.BeginUpdate()

        ' Exit Sub inside the Try still runs Finally, so EndUpdate is never skipped.
        Try

            'Remove all but the fixed rows
            Me.gridTanks.Rows.Count = Me.gridTanks.Rows.Fixed

            'Return if the source for this is nothing
            If myMicrogrid Is Nothing Then Exit Sub

            'Add this microgrid
            Dim nameCol As Integer = Me.gridTanks.Cols("Tanks").Index
            ' Row layout with one fixed row: the microgrid label at depth 0, its tanks at
            ' depth 1, then the design option header at depth 1, each option name at depth 2
            ' and its tanks at depth 3. Two microgrid tanks and one option with three tanks
            ' fill rows 1 to 8.
            r = Me.gridTanks.Rows.Fixed
            Me.AddLabelRow(r, 0, Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString))
            r += 1

            'Add the microgrid's tanks
            r += Me.AddTankRows(r, 1, myMicrogrid.PropaneTanks)
            ' Option rows start right after the last microgrid tank row.
            Me.LoadDesignOptionRows(r, 1)

            'Expand the tree to the tank level
            C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(Me.gridTanks, 2, False)

        Finally

            'Resume updating
            Me.gridTanks.EndUpdate()

        End Try

    End Sub

    ''' <summary>
    ''' Loads the tanks for the included <see cref="MicrogridDesignOption"/> objects into the grid.
    ''' </summary>
    ''' <param name="currRow">The current row in the grid to add strings to.</param>
    ''' <param name="initDepth">The depth to start adding strings at.</param>
    Private Sub LoadDesignOptionRows(ByVal currRow As Integer, ByVal initDepth As Integer)

        'Return if there are no included options
        If Me._includedOpts.Count = 0 Then Exit Sub

        'Check if designs alone have any tanks
        Dim hasNodes As Boolean = False
        ' The header row is added only if some option has tanks, so an empty branch is never
        ' shown.
        For Each dOpt As MicrogridDesignOption In Me._includedOpts
            If dOpt.PropaneTanks.Count > 0 Then
                hasNodes = True
                Exit For
            End If
        Next

        'Return if we have no tanks
        If Not hasNodes Then Exit Sub

        Me.AddLabelRow(currRow, initDepth, "Design Option Tanks")
        currRow += 1

        'Start adding strings for each option
        For Each dOpt As MicrogridDesignOption In Me._includedOpts
            ' Options without tanks get no name row.
            If dOpt.PropaneTanks.Count = 0 Then Continue For
            Me.AddLabelRow(currRow, initDepth + 1, dOpt.StringID)
            currRow += 1
            currRow += Me.AddTankRows(currRow, initDepth + 2, dOpt.PropaneTanks)
        Next

    End Sub

    ''' <summary>
    ''' Adds a row to the grid with the specified <paramref name="label"/> at the specified <paramref name="level"/> in the grid tree.
    ''' </summary>
    ''' <param name="currRow">The row to add the label at.</param>
    ''' <param name="level">The depth to show the label at.</param>
    ''' <param name="label">The string to show.</param>
    Private Sub AddLabelRow(currRow As Integer, level As Integer, label As String)

        'Get the columns
        Dim nameCol As Integer = Me.gridTanks.Cols("Tanks").Index

        'Manage the row
        Dim r As Row = Me.AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level

        'Show the label
        r(nameCol) = label
        ' Label rows take the style for their depth; tank rows use Normal instead.
        r.Style = Me.GetRowStyle(level)

    End Sub

    ''' <summary>
    ''' Adds the <paramref name="nodes"/> to the grid at the specified <paramref name="level"/>.
    ''' </summary>
    ''' <param name="currRow">The row to add <paramref name="nodes"/>.</param>
    ''' <param name="level">The depth to show the label at.</param>
    ''' <param name="nodes">The tanks to add.</param>
    Private Function AddTankRows(currRow As Integer, level As Integer, nodes As IEnumerable(Of PropaneTank)) As Integer
        Dim startRow As Integer = currRow
        For Each n In nodes
            Me.AddTankRow(currRow, level, n)
            currRow += 1
        Next
        ' Returns the count of rows added, zero for no tanks, so callers can advance their row
        ' index.
        Return currRow - startRow
    End Function

    ''' <summary>
    ''' Adds the <paramref name="forTank"/> to the grid at the specified <paramref name="level"/>.
    ''' </summary>
    ''' <param name="currRow">The row to add <paramref name="forTank"/>.</param>
    ''' <param name="level">The depth to show the label at.</param>
    ''' <param name="forTank">The tank to add.</param>
    Private Sub AddTankRow(ByVal currRow As Integer, level As Integer, forTank As PropaneTank)

        'Get the columns
        Dim nameCol As Integer = Me.gridTanks.Cols("Tanks").Index

        'Manage the row
        Dim r As Row = Me.AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level

        'Show the tank info
        r(nameCol) = forTank

        'Manage checked state
        UpdateCellCheck(currRow, forTank)

        'Set the style
        r.Style = Me.gridTanks.Styles.Normal

    End Sub

    ''' <summary>
    ''' Updates the check of the grid cell centered at <paramref name="r"/> with the associated information in
    ''' <paramref name="n"/>.
    ''' </summary>
    ''' <param name="r">The grid row to be updated.</param>
    ''' <param name="n">The tank used to updat this grid row.</param>
    Private Function UpdateCellCheck(ByVal r As Integer, ByVal n As PropaneTank) As Boolean
        Dim selected As Boolean = Me._selections.Contains(n)
        ' Each tank row's check is taken from _selections, so checks survive a rebuild.
        Me.gridTanks.SetCellCheck(r, Me.gridTanks.Cols("Selected").Index, If(selected, CheckEnum.Checked, CheckEnum.Unchecked))
        Return selected
    End Function

    ''' <summary>
    ''' Adds a row to the grid if more room is requested at the specified row.
    ''' </summary>
    ''' <param name="currRow">The index to add a row at.</param>
    ''' <returns></returns>
    Private Function AddRowIfNeeded(currRow As Integer) As Row

        'Add a row if needed
        If currRow >= Me.gridTanks.Rows.Count Then
            ' Callers fill rows strictly in order after cutting back to the fixed rows, so
            ' currRow equals Rows.Count here and one row is added.
            Me.gridTanks.Rows.Add(Me.gridTanks.Rows.Count - currRow + 1)
        End If

        Return Me.gridTanks.Rows(currRow)

    End Function

    ''' <summary>
    ''' Resets the browse check for each row in the grid, setting those in <see cref="_selections"/> to true.
    ''' </summary>
    Private Sub ResetSelectionChecks(Optional ByVal makeSelsVisible As Boolean = False)

        'Remove handler
        RemoveHandler Me.gridTanks.CellChecked, AddressOf gridTanks_CellChecked

        'Get columns
        Dim checkCol As Integer = Me.gridTanks.Cols("Selected").Index
        Dim nameCol As Integer = Me.gridTanks.Cols("Tanks").Index

        ' CellChecked is detached for this loop, so checks set here never reach
        ' gridTanks_CellChecked, which itself calls this method.
        Try

            'Don't go through the data binding of the list of selections while updating
            Me.gridTanks.BeginUpdate()

            'Start updating
            Dim rows As RowCollection = Me.gridTanks.Rows
            ' Label rows hold strings, not tanks, and are skipped by the TryCast.
            For r = rows.Fixed To rows.Count - 1
                Dim n As PropaneTank = TryCast(rows(r)(nameCol), PropaneTank)
                If n IsNot Nothing Then
                    ' With makeSelsVisible, each checked row is expanded and scrolled to, so
                    ' the last checked row sets the final scroll position.
                    If Me.UpdateCellCheck(r, n) Then

                        'Make this row visible if necessary
                        If makeSelsVisible Then Me.MakeVisible(r, makeSelsVisible)

                    End If
                End If
            Next

        Finally

            'Resume updating
            Me.gridTanks.EndUpdate()

        End Try

        'Add handler
        AddHandler Me.gridTanks.CellChecked, AddressOf gridTanks_CellChecked

    End Sub

    ''' <summary>
    ''' Expands all the required parent nodes of the row <paramref name="r"/> in the grid so that it's visible.
    ''' </summary>
    ''' <param name="r">The row to make visible.</param>
    ''' <param name="scroll">
    ''' True to scroll the grid so that it's in view; otherwise, false to leave the scroll alone.
    ''' </param>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)

        'Expand the tree
        Dim row As Row = Me.gridTanks.Rows(r)
        ' The row's own node is expanded and the call repeats for every ancestor. Ancestors
        ' pass False, so only the starting row scrolls. Scrolling leaves five rows above it,
        ' clamped at 0: row 12 gives TopRow 7.
        If row.Node IsNot Nothing Then
            row.Node.Expanded = True

            'Recurse for the parent
            If row.Node.Parent IsNot Nothing Then Me.MakeVisible(row.Node.Parent.Row.Index, False)
        End If

        'Scroll if readying for view is requested
        If scroll Then Me.gridTanks.TopRow = Math.Max(r - 5, 0)

    End Sub

#End Region

#Region " Event Handlers "

    Private Sub gridTanks_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridTanks.BeforeEdit

        'Only allow checking rows that hold a tank
        Dim checkCol As Integer = Me.gridTanks.Cols("Selected").Index
        ' Label rows hold no tank, so their check cell cannot be edited.
        If e.Col = checkCol Then

            'Determine which tank this row holds
            Dim nameCol As Integer = Me.gridTanks.Cols("Tanks").Index
            Dim n As PropaneTank = TryCast(Me.gridTanks.Rows(e.Row)(nameCol), PropaneTank)
            If n Is Nothing Then

                'Spoil the edit, it's not allowed
                e.Cancel = True

            End If

        End If

    End Sub

    Private Sub gridTanks_CellChecked(sender As Object, e As RowColEventArgs) Handles gridTanks.CellChecked

        'Determine checked state
        Dim checked As Boolean = Me.gridTanks.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked

        'Determine which tank is in this row
        Dim tnkCol As Integer = Me.gridTanks.Cols("Tanks").Index
        ' Label rows give Nothing here and are ignored.
        Dim tnk As PropaneTank = TryCast(Me.gridTanks(e.Row, tnkCol), PropaneTank)
        If tnk Is Nothing Then Exit Sub

        'Process
        If checked Then
            ' The set is updated first; ResetSelectionChecks below then redraws every tank
            ' row's check from it.
            Me._selections.Add(tnk)
        Else
            Me._selections.Remove(tnk)
        End If

        'Refresh
        Me.ResetSelectionChecks()

    End Sub

#End Region

#Region " Design Option Handling "

    ''' <summary>
    ''' Adds handlers to all the tracked <see cref="MicrogridDesignOption"/> objects.
    ''' </summary>
    Private Sub AddAllMGDesOptHandlers()

        'Invoke my micrgrid handlers
        For Each desOpt In Me._includedOpts
            AddMGDesOptHandlers(desOpt)
        Next

    End Sub

    ''' <summary>
    ''' Adds handlers for the specified <see cref="MicrogridDesignOption"/>.
    ''' </summary>
    ''' <param name="desOpt">The option to add handlers for.</param>
    Private Sub AddMGDesOptHandlers(desOpt As MicrogridDesignOption)

        'Hook up the design option
        AddHandler desOpt.AddedPropaneTank, AddressOf RebuildCallback
        AddHandler desOpt.RemovedPropaneTank, AddressOf RebuildCallback

    End Sub

    ''' <summary>
    ''' Removes handlers from all the tracked <see cref="MicrogridDesignOption"/> objects.
    ''' </summary>
    Private Sub RemoveAllMGDesOptHandlers()

        'Remove handlers for the tracked design options
        For Each desOpt In Me._includedOpts
            RemoveMGDesOptHandlers(desOpt)
        Next

    End Sub

    ''' <summary>
    ''' Removes handlers for the specified <see cref="MicrogridDesignOption"/>.
    ''' </summary>
    ''' <param name="desOpt">The option to remove handlers for.</param>
    Private Sub RemoveMGDesOptHandlers(desOpt As MicrogridDesignOption)

        'Remove handlers for the specified design option
        RemoveHandler desOpt.AddedPropaneTank, AddressOf RebuildCallback
        RemoveHandler desOpt.RemovedPropaneTank, AddressOf RebuildCallback

    End Sub

#End Region

#Region " Model Updates "

    ''' <summary>
    ''' Serves both the microgrid's tank events and those of each hooked design option; any tank
    ''' change rebuilds the whole grid.
    ''' </summary>
    Private Sub RebuildCallback(sender As Object, args As EventArgs) Handles myMicrogrid.AddedPropaneTank, myMicrogrid.RemovedPropaneTank
        Me.RebuildTankGrid()
    End Sub

    Private Sub myMicrogrid_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddedDesignOption
        RemoveMGDesOptHandlers(args.Item)
        If Me._includedOpts.Contains(args.Item) Then AddMGDesOptHandlers(args.Item)
        Me.RebuildTankGrid()
    End Sub

    Private Sub myMicrogrid_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
        RemoveMGDesOptHandlers(args.Item)
        Me.RebuildTankGrid()
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Grabs focus for this control.
    ''' </summary>
    Public Sub GrabFocus()
        gridTanks.Focus()
    End Sub

#End Region

#Region " Constructors "

    Public Sub New()

        'Initialize
        InitializeComponent()

        'Add the row styles
        Dim s As CellStyle
        ' Depths 0 and 1 get the styles TreeNode0 and TreeNode1, based on Normal; GetRowStyle
        ' maps other depths to Italic.
        For i = 0 To 1
            Me._rowStyles.Add(i, Me.gridTanks.Styles.Add("TreeNode" & i, "Normal"))
        Next

        'Style the tree from root to leaf for design option
        s = Me.GetRowStyle(0)
        s.ForeColor = SystemColors.ActiveCaption
        s.Font = New Font(s.Font.FontFamily, 10, FontStyle.Bold)

        s = Me.GetRowStyle(1)
        s.ForeColor = Color.DarkGreen
        s.Font = New Font(s.Font.FontFamily, 10, FontStyle.Regular)

        'Item
        s = gridTanks.Styles.Add("Italic", "Normal")
        ' Italic must exist before any rebuild, since GetRowStyle looks it up by name for
        ' depth 2 and deeper.
        s.Font = New Font(s.Font.FontFamily, s.Font.Size, FontStyle.Italic)

    End Sub

#End Region

End Class
