' Shows a microgrid's diesel tanks as a tree in a C1FlexGrid with a check column, and keeps a set
' of selected tanks in step with those checks. Setting Microgrid, IncludedDesignOptions or
' Selections stores the new state and calls RebuildTankGrid. That method clears the data rows and
' lays out a microgrid label row, the microgrid's own tanks, then a section for each included
' design option that has tanks. Tank rows hold the DieselTank object itself in the Tanks column,
' so the check logic finds tank rows by type. Tank add and remove events from the microgrid and
' from included design options all lead to a full rebuild.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common.FlexGrid
Imports Common.Util
Imports Common.Collections
Imports Common.Events
Imports Common.Entities
Imports Common.Databinding

''' <summary>
''' LEGACY -- NOT USED IN CURRENT MDT VERSIONS 2.0
''' User control for selecting one or more diesel tanks in grid format.
''' Tanks in the microgrid are organized into 2 levels: directly in the MicrogridGrid (tree level 1), 
''' and in MicrogridDesignOptions that are included (level 2).
''' </summary>
''' <remarks>THIS DOES NOT GET THE MICROGRID FROM CORE!!!!!!!!!!!!!!!! THIS ALSO DOES NOT HAVE DELETE OR UNDO FUNCTIONALITY</remarks>
Public Class ucDieselTankSelector
    '''--------------------------------------------------------------
    ''' <summary>
    ''' Sets the control activated and focused.
    ''' </summary>
    '''--------------------------------------------------------------
    Public Sub GrabFocus()
        Me.gridTanks.Focus()
    End Sub
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim style As C1.Win.C1FlexGrid.CellStyle


        ' Creates one named style per tree depth, so with MAX_TREE_DEPTH = 2 only "TreeNode0" and
        ' "TreeNode1" exist; deeper levels fall back to "Italic" in GetRowStyle.
        For depth As Integer = 0 To MAX_TREE_DEPTH - 1
            _rowStyles.Add(depth, gridTanks.Styles.Add("TreeNode" & depth, "Normal"))
        Next
        style = GetRowStyle(0)
        style.ForeColor = SystemColors.ActiveCaption
        style.Font = New Drawing.Font(style.Font.FontFamily, 10, FontStyle.Bold)

        style = GetRowStyle(1)
        style.ForeColor = Drawing.Color.DarkGreen
        style.Font = New Drawing.Font(style.Font.FontFamily, 10, FontStyle.Regular)

        ' The "Italic" style must exist before any rebuild, because GetRowStyle returns it for
        ' every depth of 2 or more.
        style = gridTanks.Styles.Add("Italic", "Normal")
        style.Font = New Drawing.Font(style.Font.FontFamily, style.Font.Size, FontStyle.Italic)
    End Sub
    Const MAX_TREE_DEPTH As Integer = 2

#Region "Data members"
    Protected WithEvents myMicrogrid As Microgrid

    ''' <summary>
    ''' The selected tanks, kept apart from the grid so that checks survive rebuilds;
    ''' UpdateCellCheck reads it to set each check box.
    ''' </summary>
    Private ReadOnly _selections As New UIDHashSet(Of DieselTank)(25)
    ''' <summary>
    ''' Maps a tree depth (0 or 1) to its label style; it is filled only in the constructor.
    ''' </summary>
    Private ReadOnly _rowStyles As New Dictionary(Of Integer, CellStyle)
    ''' <summary>
    ''' Design options whose tanks are shown under their own section. Each entry has its
    ''' AddedDieselTank and RemovedDieselTank events wired to RebuildCallback while it is in this
    ''' set.
    ''' </summary>
    Private ReadOnly _includedOpts As New UIDHashSet(Of MicrogridDesignOption)(1)
#End Region

#Region "Loading/setup"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)


        ' Sizes the Tanks column before the first rebuild, so the width is based on the grid as it
        ' stands at load time.
        Me.gridTanks.AutoSizeCol(Me.gridTanks.Cols("Tanks").Index)

        Me.RebuildTankGrid()
    End Sub

    Private Sub me_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        Me.RemoveMicrogridHandlers()
        ' Clearing the WithEvents field also detaches the microgrid handlers declared with Handles
        ' clauses.
        Me.myMicrogrid = Nothing
    End Sub

    Protected Overrides Sub OnClosed(e As System.EventArgs)
        MyBase.OnClosed(e)
        Me.me_Disposed(Me, e)
    End Sub

    Protected Function GetRowStyle(depth As Integer) As CellStyle
        Dim style As CellStyle = Nothing
        ' Depth 0 gives the bold caption-colored style and depth 1 the dark green one. Any other
        ' depth, such as 2 for design option name rows, gets the italic style.
        If _rowStyles.TryGetValue(depth, style) Then
            Return style
        End If
        Return Me.gridTanks.Styles("Italic")
    End Function

    Protected Overridable Sub AddMicrogridHandlers()
        Me.AddAllMGDesOptHandlers()
    End Sub
    Protected Overridable Sub RemoveMicrogridHandlers()
        Me.RemoveAllMGDesOptHandlers()
    End Sub
#End Region

#Region "Rebuild the grid"
    Private Sub RebuildTankGrid()
        Me.gridTanks.BeginUpdate()
        Try
            ' Cutting the row count back to the fixed rows removes every data row. A null
            ' microgrid therefore leaves an empty grid, and the Finally block still calls
            ' EndUpdate after the Exit Sub.
            Me.gridTanks.Rows.Count = Me.gridTanks.Rows.Fixed
            If (Me.myMicrogrid Is Nothing) Then Exit Sub
            Dim currRow As Integer = Me.gridTanks.Rows.Fixed
            Dim tankCol As Integer = gridTanks.Cols("Tanks").Index
            Dim depth As Integer = 0
            AddLabelRow(currRow, depth, FirstCharUpper(Me.myMicrogrid.GetTypeAndIDString()))
            currRow += 1
            ' The microgrid's own tanks go at level 1, under the level 0 label. currRow moves past
            ' them so that design option rows follow right after.
            currRow += AddTankRows(currRow, depth + 1, Me.myMicrogrid.DieselTanks)
            LoadDesignOptionRows(currRow, depth + 1)
            ExpandTreeToLevel(gridTanks, 2, False)
        Finally
            Me.gridTanks.EndUpdate()
        End Try
    End Sub

    Private Sub LoadDesignOptionRows(currRow As Integer, initDepth As Integer)
        ' Design option rows are added only below any included options. The header is skipped when
        ' none of them has a tank, and so is every option that has no tanks.
        If _includedOpts.Count = 0 Then Exit Sub
        '''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Included Design Options for List of Tanks
        Dim anyDieselTanks As Boolean = False
        For Each mgOpt As MicrogridDesignOption In _includedOpts
            If mgOpt.DieselTanks.Count > 0 Then
                anyDieselTanks = True
                Exit For
            End If
        Next
        If anyDieselTanks Then
            ' The "Design Option Tanks" header sits at the same level as the microgrid's own
            ' tanks. Each option name goes one level below it, and that option's tanks one level
            ' below the name (levels 1, 2 and 3 when initDepth is 1).
            AddLabelRow(currRow, initDepth, "Design Option Tanks")

            currRow += 1

            For Each mgOpt As MicrogridDesignOption In _includedOpts
                If mgOpt.DieselTanks.Count = 0 Then Continue For
                AddLabelRow(currRow, initDepth + 1, mgOpt.StringID)

                currRow += 1

                currRow += AddTankRows(currRow, initDepth + 2, mgOpt.DieselTanks)
            Next
        End If
    End Sub
    Private Sub AddLabelRow(currRow As Integer,
                                    level As Integer,
                                    label As String)
        Dim col As Integer = Me.gridTanks.Cols("Tanks").Index
        Dim r As Row = Me.AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level
        r(col) = label
        r.Style = GetRowStyle(level)
    End Sub
    ''' <summary>
    ''' Returns how many rows were written so the caller can move its row index on. For example,
    ''' three tanks starting at row 2 fill rows 2, 3 and 4 and return 3.
    ''' </summary>
    Private Function AddTankRows(currRow As Integer, level As Integer, nodes As IEnumerable(Of DieselTank)) As Integer
        Dim initRow As Integer = currRow
        For Each tnk As DieselTank In nodes
            Me.AddTankRow(currRow, level, tnk)
            currRow += 1
        Next
        Return (currRow - initRow)
    End Function

    Private Sub AddTankRow(currRow As Integer, level As Integer, forTank As DieselTank)
        Dim col As Integer = Me.gridTanks.Cols("Tanks").Index
        Dim r As Row = Me.AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level
        ' The cell holds the DieselTank object, not text. ResetSelectionChecks,
        ' gridTanks_BeforeEdit and gridTanks_CellChecked recover it with TryCast or TypeOf to tell
        ' tank rows from label rows.
        r(col) = forTank
        UpdateCellCheck(currRow, forTank)
        r.Style = Me.gridTanks.Styles.Normal
    End Sub

    ''' <summary>
    ''' Sets the Selected check from membership in _selections and returns that membership, so
    ''' callers know whether the row is selected.
    ''' </summary>
    Private Function UpdateCellCheck(r As Integer, n As DieselTank) As Boolean
        Dim setting As Boolean = _selections.Contains(n)
        Me.gridTanks.SetCellCheck(r, Me.gridTanks.Cols("Selected").Index, If(setting, CheckEnum.Checked, CheckEnum.Unchecked))
        Return setting
    End Function

    Private Function AddRowIfNeeded(currRow As Integer) As Row
        ' Rows are written one after another, so currRow is normally equal to Count when it is
        ' past the end. For example, Count = 5 and currRow = 5 adds 5 - 5 + 1 = 1 row; otherwise
        ' the existing row is reused.
        If (currRow >= Me.gridTanks.Rows.Count) Then
            Me.gridTanks.Rows.Add(Me.gridTanks.Rows.Count - currRow + 1)
        End If
        Return Me.gridTanks.Rows(currRow)
    End Function
#End Region

#Region "Declared properties"
    Public Property Microgrid As Microgrid
        Get
            Return Me.myMicrogrid
        End Get
        Set(ByVal value As Microgrid)
            If (value IsNot Me.myMicrogrid) Then
                ' Design option handlers are detached before the swap and attached again after it.
                ' Assigning the WithEvents field rewires the Handles-based microgrid events on its
                ' own.
                Me.RemoveMicrogridHandlers()
                Me.myMicrogrid = value
                Me.AddMicrogridHandlers()
                Me.RebuildTankGrid()
            End If
        End Set
    End Property
    Public Property Selections As IReadOnlyCollection(Of DieselTank)
        Get
            Return _selections
        End Get
        Set(value As IReadOnlyCollection(Of DieselTank))
            ' Copies the incoming items first, because the value may be _selections itself (the
            ' getter returns it), and clearing before copying would then empty both.
            Dim incoming As New List(Of DieselTank)(value)
            Me._selections.Clear()
            For Each n As DieselTank In incoming
                Me._selections.Add(n)
            Next
            Me.RebuildTankGrid()
            ExpandTreeToLevel(gridTanks, 2, True)
            ' Selected rows are expanded and scrolled into view only when selections are set from
            ' outside, not after a check click.
            Me.ResetSelectionChecks(True)
        End Set
    End Property

    Public Property IncludedDesignOptions As IReadOnlyCollection(Of MicrogridDesignOption)
        Get
            Return _includedOpts
        End Get
        Set(value As IReadOnlyCollection(Of MicrogridDesignOption))
            ' Skips the rebuild when the incoming set matches the current one. Otherwise handlers
            ' are removed from the old options before the set is cleared, so none stay attached to
            ' options that are no longer included.
            If Common.Collections.UtilFuncs.ItemListEquality(value, _includedOpts, Nothing) Then Exit Property
            Me.RemoveAllMGDesOptHandlers()
            Me._includedOpts.Clear()
            Common.Collections.UtilFuncs.CopyTo(value, _includedOpts)
            Me.AddAllMGDesOptHandlers()
            Me.RebuildTankGrid()
        End Set
    End Property
    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return Me.gridTanks
        End Get
    End Property


#End Region

#Region "Selections & Checking"
    Private Sub ResetSelectionChecks(Optional makeSelsVisible As Boolean = False)
        ' Detaches CellChecked while checks are set in code. gridTanks_CellChecked itself calls
        ' this method, and this keeps it from running again for each programmatic check.
        RemoveHandler Me.gridTanks.CellChecked, AddressOf Me.gridTanks_CellChecked
        Dim selCol As Integer = Me.gridTanks.Cols("Selected").Index
        Dim dieselTankCol As Integer = Me.gridTanks.Cols("Tanks").Index
        Try
            Me.gridTanks.BeginUpdate()
            With Me.gridTanks.Rows
                Dim r As Integer
                ' Every data row is visited, and label rows are skipped because their Tanks cell
                ' holds a string, not a DieselTank.
                For r = .Fixed To .Count - 1
                    Dim tank = TryCast(.Item(r)(dieselTankCol), DieselTank)
                    If tank IsNot Nothing Then
                        If Me.UpdateCellCheck(r, tank) Then
                            If makeSelsVisible Then
                                Me.MakeVisible(r, makeSelsVisible)
                            End If
                        End If
                    End If
                Next
            End With
        Finally
            Me.gridTanks.EndUpdate()
        End Try
        AddHandler Me.gridTanks.CellChecked, AddressOf Me.gridTanks_CellChecked
    End Sub

    ''' <summary>
    ''' Expands the row's node and then each ancestor in turn. Only the first call can scroll,
    ''' because the recursive calls pass the default False.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        With Me.gridTanks.Rows(r)
            If (.Node IsNot Nothing) Then
                .Node.Expanded = True
                If .Node.Parent IsNot Nothing Then
                    Me.MakeVisible(.Node.Parent.Row.Index)
                End If
            End If
        End With
        If scroll Then
            ' Keeps about five rows above the target row in view. For example, r = 12 gives TopRow
            ' 7, and r = 3 gives 0.
            Me.gridTanks.TopRow = Math.Max(r - 5, 0)
        End If
    End Sub

    Private Sub gridTanks_BeforeEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTanks.BeforeEdit
        Dim checkCol As Integer = Me.gridTanks.Cols("Selected").Index
        If e.Col <> checkCol Then Exit Sub
        Dim datCol As Integer = Me.gridTanks.Cols("Tanks").Index
        ' Only tank rows may have their Selected cell edited; editing on label rows is cancelled.
        If TypeOf Me.gridTanks.Rows(e.Row)(datCol) Is DieselTank Then Exit Sub
        e.Cancel = True
    End Sub
    Private Sub gridTanks_CellChecked(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridTanks.CellChecked
        Dim checked As Boolean = (Me.gridTanks.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked)
        Dim node As Integer = (Me.gridTanks.Cols("Tanks").Index)
        Dim t As DieselTank = TryCast(Me.gridTanks(e.Row, node), DieselTank)
        If (t IsNot Nothing) Then
            If checked Then
                Me._selections.Add(t)
            Else
                Me._selections.Remove(t)
            End If
            ' After the set changes, every tank row's check is refreshed from _selections so all
            ' rows agree with it.
            Me.ResetSelectionChecks(False)
        End If
    End Sub
#End Region

#Region "Updates to MicrogridBays, LoadControllers, and DieselTanks"
    Private Sub AddAllMGDesOptHandlers()
        ' Iterates _includedOpts, so it must run after that set has been filled;
        ' RemoveAllMGDesOptHandlers must run before the set is cleared.
        For Each ADesignOption In _includedOpts

            AddMGDesOptHandlers(ADesignOption)

        Next
    End Sub
    Private Sub AddMGDesOptHandlers(desOpt As MicrogridDesignOption)
        AddHandler desOpt.AddedDieselTank, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedDieselTank, AddressOf Me.RebuildCallback
    End Sub

    Private Sub RemoveAllMGDesOptHandlers()
        For Each MGDesOpt In _includedOpts
            RemoveMGDesOptHandlers(MGDesOpt)
        Next
    End Sub

    Private Sub RemoveMGDesOptHandlers(desOpt As MicrogridDesignOption)
        RemoveHandler desOpt.AddedDieselTank, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedDieselTank, AddressOf Me.RebuildCallback
    End Sub
#Region "Change anything -- rebuild"
    ''' <summary>
    ''' Handles the microgrid's tank events by its Handles clause and the included design options'
    ''' tank events through AddMGDesOptHandlers. Any tank change rebuilds the whole grid and keeps
    ''' the current selections.
    ''' </summary>
    Private Sub RebuildCallback(sender As Object, args As EventArgs) Handles myMicrogrid.AddedDieselTank, myMicrogrid.RemovedDieselTank
        Me.RebuildTankGrid()
    End Sub

    Private Sub myMicrogrid_AddedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddedDesignOption
        ' The option's tank events are wired once, and only if it is in IncludedDesignOptions.
        If _includedOpts.Contains(args.Item) Then
            Me.RemoveMGDesOptHandlers(args.Item)
            Me.AddMGDesOptHandlers(args.Item)
        End If
        Me.RebuildTankGrid()
    End Sub
    Private Sub myMicrogrid_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
        ' Detaches whether or not the option is included. RemoveHandler on a delegate that is not
        ' attached does nothing.
        Me.RemoveMGDesOptHandlers(args.Item)
        Me.RebuildTankGrid()
    End Sub
#End Region
#End Region

End Class
