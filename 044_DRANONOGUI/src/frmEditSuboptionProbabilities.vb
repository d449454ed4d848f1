' Edits, in one grid, the date-by-date use and implementation probabilities of every suboption of
' one technology option. Each suboption is put into the grid's binding list twice, so it gets two
' rows next to each other. Row parity picks which probability a row shows, and the date columns
' come from the first suboption's timeframe. Cell values are unbound and are read from and written
' to the suboption's date-indexed probability properties. Whenever the option or the filter
' changes, listeners are removed, the list is reloaded, columns and styles are rebuilt, and
' listeners are added again, in that order. A nested tester feeds the row error marks and the
' message menu, and the next and previous buttons walk a supplied option list.
Option Strict On
Option Explicit On
Option Infer On

Public Class frmEditSuboptionProbabilities
    Inherits TMOForm

#Region " Class Definitions "

    ''' <summary>
    ''' Groups the probability checks so that row error marks, the message dialog and the context
    ''' menu all build their logs the same way.
    ''' </summary>
    Private Class MyDataTester

        ''' <summary>
        ''' Runs the suboption checks for every suboption into one shared log, then finishes with
        ''' the option-wide check that it is manageable at all times, and returns what that call
        ''' returns.
        ''' </summary>
        Public Shared Function Test(ByVal techOpt As TechnologyOption) As Common.Logging.Log
            Dim log = New Common.Logging.Log
            For Each subOpt In techOpt.Suboptions
                MyDataTester.Test(subOpt, log)
            Next
            Return techOpt.CheckManageableAtAllTimes(log)
        End Function

        ''' <summary>
        ''' Starts a fresh log, so the result holds only this suboption's messages; row error marks
        ''' use it one row at a time.
        ''' </summary>
        Public Shared Function Test(ByVal subOpt As TechnologySuboption) As Common.Logging.Log
            Return MyDataTester.Test(subOpt, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' Runs the usability, implementability and relationship checks in that order, appending to
        ''' the given log, and returns that same log so callers can chain or merge it.
        ''' </summary>
        Public Shared Function Test(ByVal subOpt As TechnologySuboption, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            subOpt.CheckUsabilityProbabilities(errLog)
            subOpt.CheckImplementabilityProbabilities(errLog)
            subOpt.CheckProbabilityRelationships(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' A private constructor means the tester is never created from outside; only its shared
        ''' members are used.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

#End Region

#Region " Private Members "

    ''' <summary>
    ''' Shared empty list that the grid is pointed at on close, so that it stops reading suboptions
    ''' of an option that may later be deleted.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_SRC As Common.Databinding.UIDObservableKeyedBindingList(Of TechnologySuboption) = New Common.Databinding.UIDObservableKeyedBindingList(Of TechnologySuboption)
    ''' <summary>
    ''' Tooltip texts keyed by property name; filled once in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As Common.Collections.IReadOnlyDictionary(Of String, String)
    ''' <summary>
    ''' Stands in when the constructor is given no option list, so the navigation code can read
    ''' Count without a null check.
    ''' </summary>
    Private Shared ReadOnly EMPTY_OPT_LST As New Common.Collections.List(Of TechnologyOption)(0)

    ''' <summary>
    ''' Declared WithEvents so that renaming the edited option is caught by the handler marked
    ''' Handles myOption.ChangedStringID.
    ''' </summary>
    Private WithEvents myOption As TechnologyOption
    '''' <summary>Used to keep track of the options in the model or system of systems that go together with the option being edited.</summary>
    Private _optList As Common.Collections.IReadOnlyList(Of TechnologyOption)
    ''' <summary>
    ''' Holds each displayed suboption twice in a row, giving the use row and the implementation row
    ''' that the parity helpers expect.
    ''' </summary>
    Private ReadOnly _subOptSrc As New System.ComponentModel.BindingList(Of TechnologySuboption)
    ''' <summary>
    ''' Created in OnLoad and applied to every date cell whose value is non-zero; zero cells get no
    ''' custom style.
    ''' </summary>
    Private _nonZeroStyle As C1.Win.C1FlexGrid.CellStyle
    Private _sortUndo As Common.Undoing.UndoableSort(Of TechnologySuboption)

#End Region

#Region " Properties "

    ''' <summary>
    ''' Switching options follows a fixed order: detach listeners while the old suboptions are still
    ''' in the list, swap the option, rebind and rebuild, and only then attach listeners to the new
    ''' suboptions.
    ''' </summary>
    Public Overridable Property [Option]() As TechnologyOption
        Get
            Return Me.myOption
        End Get
        Set(ByVal value As TechnologyOption)
            'Remove all event handlers
            Me.RemoveAllSuboptListeners()
            ' Must run before myOption is replaced, because it finds the owner to unhook through
            ' the current option.
            Me.RemoveOwnerHandlers()
            'Attach the option to the form and add necessary event handlers
            Me.myOption = value
            Me.AddOwnerHandlers()
            'Set grid sources
            TechnologyOptionBindingSource.DataSource = Me.myOption
            ' The list is reloaded before the columns are rebuilt, because RebuildProbColumns
            ' reads the timeframe from the first item of the grid's data source.
            Me.LoadSuboptionSource()
            Me.RebuildProbColumns()
            'Perform initial setups
            C1Common.FlexGrid.UtilFuncs.ManageRowIndices(Me.gridAllProbs, -1, -1, Integer.MinValue)
            Me.gridAllProbs.AutoSizeCols()
            Me.SetAllCellStyles()
            'Add all suboption level event handlers
            Me.AddAllSuboptListeners()
            'Set the next/previous option button targets
            ManageNextAndPreviousButtons()
        End Set
    End Property

#End Region

#Region " Functions "

    ''' <summary>
    ''' Runs the base checks, resizes the fixed columns, then merges one log per grid row produced
    ''' by the suboption tester.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(Me.gridAllProbs)
        Return Me.UpdateAllRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears the base indicators and also the per-row error marks that UpdateAllErrorIndicators
    ''' sets.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridAllProbs, True, False)
    End Sub

    ''' <summary>
    ''' Load-time setup mirrors the Option setter; in addition it creates the NonZero style and
    ''' binds the grid to the suboption list.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        'Add owner handlers
        Me.AddOwnerHandlers()
        'Create the style to be used by non-zero fractions
        Me._nonZeroStyle = Me.gridAllProbs.Styles.Add("NonZero", "Normal")
        ' Light green background for cells with a non-zero probability.
        Me._nonZeroStyle.BackColor = Color.FromArgb(CType(220, Byte), CType(255, Byte), CType(220, Byte))
        'Setup the suboption source so items can't be added or reordered
        '  and then bind the grid to it
        Me._subOptSrc.AllowNew = False
        Me._subOptSrc.AllowRemove = False
        Me.LoadSuboptionSource()
        Me.gridAllProbs.DataSource = Me._subOptSrc
        'Register the grid with the copy/paste trim algorithm
        C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(Me.gridAllProbs)
        'Setup the entities lists
        TechnologyOptionBindingSource.DataSource = Me.myOption
        'Build the data/time columns (option probabilities cols)
        Me.RebuildProbColumns()
        C1Common.FlexGrid.UtilFuncs.ManageRowIndices(Me.gridAllProbs, -1, -1, Integer.MinValue)
        Me.gridAllProbs.AutoSizeCols()
        'Set background colors for non-zero fractions
        Me.SetAllCellStyles()
        'Add event handlers to all suboptions
        Me.AddAllSuboptListeners()
        'Set the next/previous option button targets
        Me.ManageNextAndPreviousButtons()
        'Autosize the probability grid
        Me.gridAllProbs.AutoSizeCols()
        'Initialize the cancel and finish button's visibility based on the values used
        Me.btnFinish.Visible = panFormBtns.Visible
        ' Finish and Cancel show only if the button panel was visible before load; the panel
        ' itself is then shown in every case.
        Me.btnCancel.Visible = panFormBtns.Visible
        Me.panFormBtns.Visible = True
    End Sub

    ''' <summary>
    ''' Unhooks every event first, so that no model or suboption keeps calling into a closed form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'Disconnect all object event handlers
        Me.RemoveAllSuboptListeners()
        Me.RemoveOwnerHandlers()
        'If we didn't do this, we'd get exceptions when deleting ModelOptions from the Model
        Me.gridAllProbs.DataSource = EMPTY_SUBOPT_SRC
        Me.myOption = Nothing
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "EditSuboptionProbsInput.html"
        End Get
    End Property

    ''' <summary>
    ''' Toggling the filter changes which suboptions are listed, so listeners come off the old list
    ''' before reloading and go back on the new one.
    ''' </summary>
    Private Sub ckbShowOnlySel_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowOnlySel.CheckedChanged
        Me.RemoveAllSuboptListeners()
        Me.LoadSuboptionSource()
        C1Common.FlexGrid.UtilFuncs.ManageRowIndices(Me.gridAllProbs, -1, -1, Integer.MinValue)
        Me.gridAllProbs.AutoSizeCols()
        Me.SetAllCellStyles()
        Me.AddAllSuboptListeners()
        Me.gridAllProbs.AutoSizeCols()
    End Sub

    ''' <summary>
    ''' Does nothing when no option is set, leaving the list as it was.
    ''' </summary>
    Private Sub LoadSuboptionSource()
        Dim showOnlySelected = ckbShowOnlySel.Checked
        If Me.myOption IsNot Nothing Then
            Me.gridAllProbs.BeginUpdate()
            Try
                'Load the suboption list box with the suboptions for this option
                Me._subOptSrc.Clear()
                ' With the filter on, only selected suboptions are listed. With it off, all are
                ' listed, and the Deselected style marks the unselected ones.
                For Each subOpt As TechnologySuboption In Me.myOption.Suboptions
                    'If the suboption isn't selected, then skip it
                    If Not showOnlySelected OrElse subOpt.IsSelected Then
                        ' Each suboption is added twice on purpose: the first copy is its use row
                        ' and the second its implementation row. For example, suboptions A and B
                        ' give A, A, B, B.
                        Me._subOptSrc.Add(subOpt)
                        Me._subOptSrc.Add(subOpt)
                    End If
                Next
            Finally
                Me.gridAllProbs.EndUpdate()
            End Try
        End If
    End Sub

#Region " Input Checking Handlers "

    ''' <summary>
    ''' Only Model and SystemOfSystems owners are hooked; for any other owner, no add or remove
    ''' events reach the form.
    ''' </summary>
    Private Sub AddOwnerHandlers()
        If TypeOf Me.myOption.Owner Is Model Then
            AddHandler CType(Me.myOption.Owner, Model).RemovedTechnologyOption, AddressOf owner_RemovedTechnologyOption
            AddHandler CType(Me.myOption.Owner, Model).AddedTechnologyOption, AddressOf owner_AddedTechnologyOption
        ElseIf TypeOf Me.myOption.Owner Is SystemOfSystems Then
            AddHandler CType(Me.myOption.Owner, SystemOfSystems).RemovedTechnologyOption, AddressOf owner_RemovedTechnologyOption
            AddHandler CType(Me.myOption.Owner, SystemOfSystems).AddedTechnologyOption, AddressOf owner_AddedTechnologyOption
        End If
    End Sub

    Private Sub RemoveOwnerHandlers()
        If Me.myOption IsNot Nothing Then
            If TypeOf Me.myOption.Owner Is Model Then
                RemoveHandler CType(Me.myOption.Owner, Model).RemovedTechnologyOption, AddressOf owner_RemovedTechnologyOption
                RemoveHandler CType(Me.myOption.Owner, Model).AddedTechnologyOption, AddressOf owner_AddedTechnologyOption
            ElseIf TypeOf Me.myOption.Owner Is SystemOfSystems Then
                RemoveHandler CType(Me.myOption.Owner, SystemOfSystems).RemovedTechnologyOption, AddressOf owner_RemovedTechnologyOption
                RemoveHandler CType(Me.myOption.Owner, SystemOfSystems).AddedTechnologyOption, AddressOf owner_AddedTechnologyOption
            End If
        End If
    End Sub

    ''' <summary>
    ''' Generic over owner and option types, so one handler fits both Model and SystemOfSystems
    ''' events.
    ''' </summary>
    Private Sub owner_RemovedTechnologyOption(Of OwnerT, OptionT As TechnologyOption)(ByVal who As OwnerT, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of OptionT))
        'If we were dealing with the deleted option, then close
        If args.Item Is Me.myOption Then Me.Dismiss(DialogResult.Cancel)
        'Handle the next/previous option button if the vicinity of the option is changed
        ManageNextAndPreviousButtons()
    End Sub

    ''' <summary>
    ''' An added option can change which neighbours the edited option has, so the button targets are
    ''' refreshed.
    ''' </summary>
    Private Sub owner_AddedTechnologyOption(Of OwnerT, OptionT As TechnologyOption)(ByVal who As OwnerT, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of OptionT))
        'Handle the next/previous option button if the vicinity of the option is changed
        ManageNextAndPreviousButtons()
    End Sub

    ''' <summary>
    ''' Styles start at two columns past the fixed ones, matching where RebuildProbColumns puts the
    ''' date columns. The first scrollable column of a row is greyed as Deselected when its
    ''' suboption is not selected.
    ''' </summary>
    Private Sub SetAllCellStyles()
        'Set the style for all non-zero fractions and mark deselected suboptions
        Dim deselectedStyle = Me.gridAllProbs.Styles("Deselected")
        With Me.gridAllProbs
            For r As Integer = .Rows.Fixed To .Rows.Count - 1
                For c As Integer = .Cols.Fixed + 2 To .Cols.Count - 1
                    Me.SetCellStyle(r, c)
                Next
                If Not Me.GetSuboption(r).IsSelected Then Me.gridAllProbs.SetCellStyle(r, .Cols.Fixed, deselectedStyle)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Listens for changes to the two probability properties, so that edits made elsewhere are
    ''' shown in the grid.
    ''' </summary>
    Private Sub AddSuboptListeners(ByVal subOpt As TechnologySuboption)
        If subOpt Is Nothing Then Exit Sub

        With subOpt
            Me.AddAllValueChangeEvents(subOpt, New String() {"UsabilityProbability", "ImplementabilityProbability"}, False, True, True)
        End With
    End Sub

    ''' <summary>
    ''' A rename is pushed onto the form's undo stack and flags the data for checking again.
    ''' </summary>
    Private Sub myOption_ChangedStringID(ByVal who As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myOption.ChangedStringID
        Me.NeedsChecks = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    ''' <summary>
    ''' Each suboption appears twice in the list, so the set makes sure each one is subscribed only
    ''' once.
    ''' </summary>
    Private Sub AddAllSuboptListeners()
        Dim addedSubOpts = New Common.Databinding.UIDHashSet(Of TechnologySuboption)
        For Each subOpt In Me._subOptSrc
            If Not addedSubOpts.Contains(subOpt) Then
                Me.AddSuboptListeners(subOpt)
                addedSubOpts.Add(subOpt)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirror of AddSuboptListeners, with the same property names and flags.
    ''' </summary>
    Private Sub RemoveSuboptListeners(ByVal subOpt As TechnologySuboption)
        If subOpt Is Nothing Then Exit Sub

        With subOpt
            Me.RemoveAllValueChangeEvents(subOpt, New String() {"UsabilityProbability", "ImplementabilityProbability"}, False, True, True)
        End With
    End Sub

    ''' <summary>
    ''' Reads the current list, so it must run before LoadSuboptionSource replaces the contents.
    ''' </summary>
    Private Sub RemoveAllSuboptListeners()
        For Each subOpt In Me._subOptSrc
            Me.RemoveSuboptListeners(subOpt)
        Next
    End Sub

    ''' <summary>
    ''' Tests the suboption bound to each grid row and merges those logs into the given one, which
    ''' is created when none is passed.
    ''' </summary>
    Private Function UpdateAllRowErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Return errLog.Merge(New Common.Logging.Log() {C1Common.FlexGrid.UtilFuncs.UpdateRowErrors(Of TechnologySuboption)(Me.gridAllProbs, Function(s As TechnologySuboption) MyDataTester.Test(s), True, False)})
    End Function

#End Region

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Builds the tooltip description table once for all instances; it has just the StringID entry.
    ''' </summary>
    Shared Sub New()
        Dim m_tempDescriptions = New Common.Collections.Dictionary(Of String, String)(1)
        m_tempDescriptions.Add("StringID", "The name of the technology suboption.")
        PROP_DESCS = m_tempDescriptions
    End Sub

    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Only stores the option and list here; binding, columns and listeners are set up later in
    ''' OnLoad.
    ''' </summary>
    Public Sub New(ByVal tecOpt As TechnologyOption, ByVal optList As Common.Collections.IReadOnlyList(Of TechnologyOption), ByVal utils As TMOForm.Utilities)
        MyBase.New(Nothing, utils)
        InitializeComponent()
        Me.myOption = tecOpt
        Me._optList = If(optList Is Nothing, EMPTY_OPT_LST, optList)
    End Sub

#End Region

#Region " Data Manipulators "

    ''' <summary>
    ''' Shows why a requested probability change was refused.
    ''' </summary>
    Private Sub subOpt_ChangeProbabilityCanceled(ByVal who As TechnologySuboption, ByVal args As Common.Events.ModifyDependentValueCanceledEventArgs(Of Date, Double))
        Me.DisplayCancellationReasons(args, True)
    End Sub

    ''' <summary>
    ''' Finds the row from the suboption's first place in the list and the column from the changed
    ''' date, then writes the value and restyles the cell.
    ''' </summary>
    Private Sub subOpt_ChangedUsabilityProbability(ByVal who As TechnologySuboption, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Date, Double))
        Me.SetCellData(Me.GetUseRowOf(who), Me.GetColOf(args.Dependent), args.NewValue)
    End Sub

    ''' <summary>
    ''' Same as the usability handler, but aims at the row below, which is the implementation row.
    ''' </summary>
    Private Sub subOpt_ChangedImplementabilityProbability(ByVal who As TechnologySuboption, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of Date, Double))
        Me.SetCellData(Me.GetImplRowOf(who), Me.GetColOf(args.Dependent), args.NewValue)
    End Sub

    '''<summary>Rebuilds the probability columns on the grid based on the time frame of the suboption.</summary>
    Private Sub RebuildProbColumns()
        'Rebuild all the columns here
        Dim subOpt As TechnologySuboption = CType(Common.Collections.UtilFuncs.First(Me.GetProbGridDataSource), TechnologySuboption)
        ' All suboptions of an option are taken to share the first one's timeframe. Columns are
        ' fixed ones, then two label columns, then one per date. For example, one fixed column and
        ' five dates give eight columns, with dates in columns 3 to 7.
        With Me.gridAllProbs
            .BeginUpdate()
            'Get the timeframe
            Dim timeframe As Common.Collections.IReadOnlyList(Of Date) = Nothing
            ' With no suboption there is no timeframe, so only the fixed and label columns remain.
            If subOpt IsNot Nothing Then timeframe = subOpt.EnumerateTimeframe()
            'Set the number of columns
            Dim numCols As Integer = .Cols.Fixed + 2
            If timeframe IsNot Nothing Then numCols += timeframe.Count
            .Cols.Count = numCols
            'Setup each column's header
            Dim c As Integer = .Cols.Fixed + 2
            If timeframe IsNot Nothing Then
                For Each d As Date In timeframe
                    ' The date goes into the header row, where GetColOf and GetDate look it up
                    ' again.
                    .Item(0, c) = d
                    With .Cols(c)
                        .Format = "0.0##"
                        .Width = 70
                        .AllowSorting = True
                    End With
                    c += 1
                Next
            End If
            .EndUpdate()
        End With
    End Sub

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Only certain change types renumber the row captions; all other grid changes leave them
    ''' alone.
    ''' </summary>
    Private Sub gridAllProbs_GridChanged(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.GridChangedEventArgs) Handles gridAllProbs.GridChanged
        If e.GridChangedType = CType(14, C1.Win.C1FlexGrid.GridChangedTypeEnum) OrElse e.GridChangedType = CType(15, C1.Win.C1FlexGrid.GridChangedTypeEnum) OrElse
           e.GridChangedType = CType(1, C1.Win.C1FlexGrid.GridChangedTypeEnum) OrElse e.GridChangedType = CType(2, C1.Win.C1FlexGrid.GridChangedTypeEnum) Then
            Dim rFirst As Integer = Math.Max(0, Me.gridAllProbs.Rows.Fixed)
            Dim rLast As Integer = Me.gridAllProbs.Rows.Count - 1
            Dim doubleRows = True
            ' Both rows of a suboption share one number. For example, with one fixed row, rows 1
            ' and 2 show 1 and rows 3 and 4 show 2, and the baseline suboption gets a trailing
            ' asterisk.
            Dim optNum As Integer = 1
            With Me.gridAllProbs.Rows
                For r As Integer = rFirst To rLast
                    Dim subOpt = Me.GetSuboption(r)
                    With .Item(r)
                        .Caption = optNum.ToString
                        If subOpt.IsBaselineSuboption Then .Caption &= "*"
                    End With
                    doubleRows = Not doubleRows
                    If doubleRows Then optNum += 1
                Next
            End With
        End If
    End Sub

    ''' <summary>
    ''' Over a date header the tooltip names that date; everywhere else the shared tooltip helper
    ''' handles it, using the description table.
    ''' </summary>
    Private Sub gridAllProbs_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridAllProbs.MouseMove
        Const PROB_ROW_TT_ROWS = 13
        With Me.gridAllProbs
            If .MouseRow = 0 AndAlso .MouseCol >= .Cols.Fixed + 2 AndAlso .MouseCol < .Cols.Count Then
                Me.toolTip.SetToolTip(Me.gridAllProbs, "The probability that a technology suboption can be implemented/used at " & .Cols(.MouseCol).Caption & ".")
            Else
                C1Common.UtilFuncs.HandleAllToolTip(Me.gridAllProbs, PROP_DESCS, Me.toolTip, PROB_ROW_TT_ROWS, e, True, False, True, 8, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sorting moves rows, so position-based cell styles are applied again and the data is flagged
    ''' for checking.
    ''' </summary>
    Private Sub subOptList_SortApplied(ByVal who As Common.Collections.ISortable(Of TechnologySuboption), ByVal args As System.EventArgs)
        Me.NeedsChecks = True
        Me.SetAllCellStyles()
    End Sub

    Private Function GetProbGridDataSource() As IList
        Return CType(Me.gridAllProbs.DataSource, IList)
    End Function

    ''' <summary>
    ''' Parity decides the row kind. With one fixed row, a suboption at list index 2k sits on odd
    ''' row 2k+1 (use), and its copy sits on even row 2k+2 (implementation).
    ''' </summary>
    Private Function IsUseProbRow(ByVal r As Integer) As Boolean
        Return If(r < Me.gridAllProbs.Rows.Fixed, False, r Mod 2 = 1)
    End Function

    Private Function IsImplProbRow(ByVal r As Integer) As Boolean
        Return If(r < Me.gridAllProbs.Rows.Fixed, False, r Mod 2 = 0)
    End Function

    ''' <summary>
    ''' IndexOf finds the first of the two copies, so this gives the use row.
    ''' </summary>
    Private Function GetUseRowOf(ByVal subOpt As TechnologySuboption) As Integer
        Return Me.gridAllProbs.Rows.Fixed + Me._subOptSrc.IndexOf(subOpt)
    End Function

    Private Function GetImplRowOf(ByVal subOpt As TechnologySuboption) As Integer
        Return Me.GetUseRowOf(subOpt) + 1
    End Function

    ''' <summary>
    ''' Returns -1 when no date column's header matches the given date.
    ''' </summary>
    Private Function GetColOf(ByVal d As Date) As Integer
        With Me.gridAllProbs.Cols
            For c As Integer = .Fixed + 2 To .Count - 1
                If CDate(.Item(c)(0)) = d Then Return c
            Next
        End With
        Return -1
    End Function

    Private Function GetDate(ByVal ofCol As Integer) As Date
        Return If(ofCol <= Me.gridAllProbs.Cols.Fixed, Nothing, CDate(Me.gridAllProbs.Item(0, ofCol))) 'If the col is a fixed col it has no date
    End Function

    ''' <summary>
    ''' Reads the cell's current value as a Double and applies the zero or non-zero style for it.
    ''' </summary>
    Private Sub SetCellStyle(ByVal r As Integer, ByVal c As Integer)
        Me.SetCellStyle(r, c, CType(Me.gridAllProbs.Item(r, c), Double))
    End Sub

    Private Sub SetCellStyle(ByVal r As Integer, ByVal c As Integer, ByVal data As Double)
        Me.gridAllProbs.SetCellStyle(r, c, If(data = 0, Nothing, Me._nonZeroStyle))
    End Sub

    ''' <summary>
    ''' Writes the value and restyles it together, so the green marking follows live changes.
    ''' </summary>
    Private Sub SetCellData(ByVal r As Integer, ByVal c As Integer, ByVal data As Double)
        Me.gridAllProbs.Item(r, c) = data
        Me.SetCellStyle(r, c, data)
    End Sub

    ''' <summary>
    ''' Returns Nothing unless exactly one row is selected; either row of a suboption returns that
    ''' suboption.
    ''' </summary>
    Private Function GetSelectedSuboption() As TechnologySuboption
        Return If(C1Common.FlexGrid.UtilFuncs.SelectedRowCount(Me.gridAllProbs, False) <> 1, Nothing, Me.GetSuboption(Me.gridAllProbs.Row))
    End Function

    Private Function GetSuboption(ByVal row As Integer) As TechnologySuboption
        Return C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of TechnologySuboption)(Me.gridAllProbs, row)
    End Function

#End Region

#Region " Grid Methods "

    ''' <summary>
    ''' Supplies unbound cells: the ProbID column gets a row label, and other columns get the
    ''' probability for the date in that column's header.
    ''' </summary>
    Private Sub gridAllProbs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridAllProbs.GetUnboundValue
        Dim subOpt As TechnologySuboption = Me.GetSuboption(e.Row)
        If subOpt Is Nothing Then Exit Sub
        If e.Col = Me.gridAllProbs.Cols("ProbID").Index Then
            If Me.IsUseProbRow(e.Row) Then
                e.Value = "Use"
            ElseIf Me.IsImplProbRow(e.Row) Then
                e.Value = "Implementation"
            End If
        Else
            If Me.IsUseProbRow(e.Row) Then
                e.Value = subOpt.UsabilityProbability(Me.GetDate(e.Col))
            ElseIf Me.IsImplProbRow(e.Row) Then
                e.Value = subOpt.ImplementabilityProbability(Me.GetDate(e.Col))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes an edited cell back into the date-indexed property chosen by row parity, then flags
    ''' the data for checking.
    ''' </summary>
    Private Sub gridAllProbs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridAllProbs.SetUnboundValue
        Dim subOpt As TechnologySuboption = Me.GetSuboption(e.Row)
        If subOpt Is Nothing Then Exit Sub
        If Me.IsUseProbRow(e.Row) Then
            subOpt.UsabilityProbability(Me.GetDate(e.Col)) = CType(e.Value, Double)
        ElseIf Me.IsImplProbRow(e.Row) Then
            subOpt.ImplementabilityProbability(Me.GetDate(e.Col)) = CType(e.Value, Double)
        End If
        Me.NeedsChecks = True
    End Sub

#End Region

#Region " Contextual Menu Methods "

    Private Sub cmsItemCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridAllProbs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridAllProbs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' Shows every message the tester reports for the one selected suboption.
    ''' </summary>
    Private Sub cmsItemShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemShowAllMsgs.Click
        Dim subOpt As TechnologySuboption = Me.GetSelectedSuboption
        If subOpt Is Nothing Then Exit Sub
        MMShowAllMessages.HeaderText = "The following are all reported messages regarding probability of " & subOpt.GetTypeAndIDString
        MMShowAllMessages.Show(MyDataTester.Test(subOpt))
    End Sub

    ''' <summary>
    ''' The item is enabled only when one suboption is selected and it has messages. Its text then
    ''' reads, for example, Show All "X" Messages.
    ''' </summary>
    Private Sub cmsSuboptProbs_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsSuboptProbs.Opening
        Dim subOpt = Me.GetSelectedSuboption
        With Me.cmsItemShowAllMsgs
            .Enabled = subOpt IsNot Nothing AndAlso Not MyDataTester.Test(subOpt).IsEmpty
            .Text = "Show All"
            If subOpt IsNot Nothing Then .Text &= " """ & subOpt.StringID & """"
            .Text &= " Messages"
        End With
    End Sub

#End Region

#Region " Option Manipulation Methods "

    '''<summary>Manages the target of the next/previous option button.</summary>
    Private Sub ManageNextAndPreviousButtons()
        ManageNextButton()
        ManagePreviousButton()
    End Sub

    '''<summary>Manages the target of the next option button.</summary>
    Private Sub ManageNextButton()
        ' Works out the edited option's place with the unique-id comparer. If it is not found, the
        ' index is -1, so Next points at the first option.
        Dim optCount As Integer = Me._optList.Count
        If optCount = 0 Then
            btnNextOpt.Enabled = False
            Me.toolTip.SetToolTip(btnNextOpt, Nothing)
        Else
            Dim optNum As Integer = Me._optList.IndexOf(Me.myOption, Common.Identified.UniquelyIdentifiedComparer(Of TechnologyOption).INSTANCE)
            ' For example, with four options, Next is enabled up to index 2 and disabled on the
            ' last one.
            If optNum < optCount - 1 Then
                btnNextOpt.Enabled = True
                Me.toolTip.SetToolTip(btnNextOpt, "Move To: " & Me._optList(optNum + 1).StringID)
            Else
                btnNextOpt.Enabled = False
                Me.toolTip.SetToolTip(btnNextOpt, Nothing)
            End If
        End If
    End Sub

    '''<summary>Manages the target of the previous option button.</summary>
    Private Sub ManagePreviousButton()
        ' Same lookup as ManageNextButton. Here a missing option, index -1, leaves Previous
        ' disabled.
        Dim optCount As Integer = Me._optList.Count
        If optCount = 0 Then
            btnPrevOpt.Enabled = False
            Me.toolTip.SetToolTip(btnPrevOpt, Nothing)
        Else
            Dim optNum As Integer = Me._optList.IndexOf(Me.myOption, Common.Identified.UniquelyIdentifiedComparer(Of TechnologyOption).INSTANCE)
            If optNum > 0 Then
                btnPrevOpt.Enabled = True
                Me.toolTip.SetToolTip(btnPrevOpt, "Move To: " & Me._optList(optNum - 1).StringID)
            Else
                btnPrevOpt.Enabled = False
                Me.toolTip.SetToolTip(btnPrevOpt, Nothing)
            End If
        End If
    End Sub

    Private Sub btnPrevOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevOpt.Click
        If Me._optList.Count = 0 Then Exit Sub
        Dim optNum As Integer = Me._optList.IndexOf(Me.myOption)
        If optNum = 0 Then Exit Sub 'Can't move to previous because we're on the first option in the list
        ' When the option is not in the list, Previous jumps to the last option. With three
        ' options, for example, it moves to index 2.
        If optNum < 0 Then optNum = Me._optList.Count
        Dim nextOption As TechnologyOption = Me._optList(optNum - 1)
        ' Going through the Option property repeats the full rebind and listener switch.
        Me.[Option] = nextOption
    End Sub

    Private Sub btnNextOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextOpt.Click
        If Me._optList.Count = 0 Then Exit Sub
        Dim optNum As Integer = Me._optList.IndexOf(Me.myOption)
        If optNum = Me._optList.Count - 1 Then Exit Sub 'Can't move to next because we're on the last option in the list
        ' When the option is not in the list, Next starts from the first option.
        If optNum < 0 Then optNum = -1
        Dim nextOption As TechnologyOption = Me._optList(optNum + 1)
        Me.[Option] = nextOption
    End Sub

#End Region

End Class
