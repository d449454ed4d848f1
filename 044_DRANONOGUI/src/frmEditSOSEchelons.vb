' Lets the user view and edit the echelon tree of a system of systems in a tree-style grid. The
' first data row stands for the SOS itself, and each later row holds one echelon, in the
' depth-first order kept in _allEchelons. User actions (cell edits, pasting, the add and delete
' buttons, the Delete key and the echelon wizard) change the model objects. The model's change
' events come back to handlers that rebuild the flat list and the grid, push undo packs and flag
' the form for checks. Handlers are attached to and detached from every echelon recursively,
' alongside the SOS listeners, and MySOSDataTester produces the logs shown as row errors and
' messages.
Imports DRANONO.ChangeDetector
Imports Common.Collections
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common
Imports Common.Util
Imports Common.Undoing
Imports Common.Databinding
Imports System.ComponentModel
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Identified
Imports Common.Entities
Imports Common.Events
Imports Common.Wizard.GUI
Imports C1Common

Partial Public Class frmEditSOSEchelons
    Inherits TMOSOSForm

#Region "Constants"

    ' ReSharper disable InconsistentNaming
    Private Shared ReadOnly EMPTY_ECHELON_SRC As New UIDObservableKeyedBindingList(Of Echelon)

    ''' <summary>
    ''' Message box shown when the model cancels an add or a remove of subechelons;
    ''' stNode_ChangeSubechelonsCanceled uses it for both kinds of cancellation.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Deletion Failed")
    ' ReSharper restore InconsistentNaming


    Protected Shared ReadOnly MMAddFailed As _
        New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                              Nothing, "", "", -1, True, False, "Addition Failed")


    ''' <summary>
    ''' Tooltip descriptions keyed by grid column name; gridEchelons_MouseMove passes them to
    ''' HandleAllToolTip.
    ''' </summary>
    Private Shared ReadOnly PROP_DESCS As IReadOnlyDictionary(Of String, String) = _
        New Dictionary(Of String, String)(2) From _
            {
                {"StringID",
                 "The name of the echelon."},
                {"Notes",
                 "Any user supplied notes associated with the echelon."}
            }


    ''' <summary>
    ''' Line separators for splitting pasted text. CRLF comes first so that a Windows line break is
    ''' matched as one separator rather than as a CR and then an LF, which would leave an empty line
    ''' between rows.
    ''' </summary>
    Private Shared ReadOnly NEWLINE_SEPS As String() = {vbCrLf, vbCr, vbLf}


#End Region

#Region "Fields"

    ''' <summary>
    ''' Number of echelons the add action creates under each parent; it starts at 1, and
    ''' txtNum2Add_Validating only stores values from 1 to 100.
    ''' </summary>
    Private _num2Add As Int32 = 1

    ''' <summary>
    ''' Every echelon below the SOS, with the SOS itself excluded, flattened depth-first so that
    ''' each parent comes before its subechelons; entry i is shown on grid row Rows.Fixed + 1 + i,
    ''' just after the SOS row.
    ''' </summary>
    Private ReadOnly _allEchelons As New UIDObservableKeyedBindingList(Of Echelon)

    '' counters to keep track of progress while deleting echelons
    Private ReadOnly _opProg As New CountProgressStore(0, 0)

    ''' <summary>
    ''' Bulk edits whose WarningEnabled flag is switched off when the form closes.
    ''' </summary>
    Private ReadOnly _warningUndos As New LinkedList(Of UndoableBulkEdit)

#End Region

#Region "Overrides"

    ''' <summary>
    ''' Shared factory, so a tester for a given SOS can be built without an instance of the form;
    ''' the instance override below delegates to it.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function


    ''' <summary>
    ''' The base indicators are updated first and the fixed columns resized, and only then are the
    ''' per-echelon row errors merged into the returned log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        '
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        AutosizeFixedColumns(gridEchelons)
        Return UpdateRowErrorIndicators(errLog)
    End Function


    ''' <summary>
    ''' Clears the base indicators first, then the error marks on the grid rows.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridEchelons, True, False)
    End Sub

    ''' <summary>
    ''' Moves the grid cursor to the row given by locTag, a zero-based offset from the first data
    ''' row: 0 is the SOS row and 1 the first echelon, so with one fixed row an offset of 3 selects
    ''' grid row 4. Returns False when the offset is past the last row, or when anything in the
    ''' block throws, such as CInt failing to convert locTag.
    ''' </summary>
    Public Overrides Function NavigateTo(locTag As Object) As Boolean

        Try

            Dim rowIndex = CInt(locTag)

            rowIndex += gridEchelons.Rows.Fixed

            If rowIndex >= gridEchelons.Rows.Count Then
                Return False
            End If

            gridEchelons.Row = rowIndex

            gridEchelons.Focus()
        Catch
            Return False
        End Try

        Return True

    End Function

#End Region

#Region "Construction"

    Protected Sub New()
        '
        MyBase.New()
        InitializeComponent()
    End Sub


    ''' <summary>
    ''' Passes the SOS, the parent form and the utilities to the base before the designer controls
    ''' are built.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems, parent As Form, utils As Utilities)
        '
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub

#End Region

#Region "Form Behaviors"

    ''' <summary>
    ''' Turns off warnings on every bulk edit in _warningUndos before the base close handling runs.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        For Each warningEnabledUndo As UndoableBulkEdit In _warningUndos
            warningEnabledUndo.WarningEnabled = False
        Next

        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' sets the grid properties and column and row font settings/ initializations 
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridEchelons, True, True)
        gridEchelons.Cols("Notes").Style = gridEchelons.Styles("NotesStyle")

        ' fills gridEchelons with all echelon nodes of the SOS
        RebuildAllEchelonList()
        ' Must follow RebuildAllEchelonList, because the grid's row count and contents are read
        ' from _allEchelons.
        RebuildEchelonTree()

        ' allows for partial paste of text from the clipboard
        RegisterGridForTrimOnPaste(gridEchelons, New String() {"StringID"})

        ' Shows the current add count so the text box starts with a valid value.
        txtNum2Add.Text = _num2Add.ToString()

        ' The Edit button starts enabled only if exactly one echelon row is selected.
        ManageEditEchelonButton()

    End Sub

    ''' <summary>
    ''' Subscribes to every echelon in the tree, recursively, on top of the base SOS listeners;
    ''' mySOS's own add and remove events are wired through Handles clauses.
    ''' </summary>
    Protected Overrides Sub AddSOSListeners()
        MyBase.AddSOSListeners()

        If mySOS IsNot Nothing Then
            For Each ech As Echelon In mySOS.Subechelons
                AddAllEchelonListeners(ech)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddSOSListeners: detaches the handlers from every echelon reachable from the SOS.
    ''' </summary>
    Protected Overrides Sub RemoveSOSListeners()
        MyBase.RemoveSOSListeners()

        If mySOS IsNot Nothing Then
            For Each ech As Echelon In mySOS.Subechelons
                RemoveAllEchelonListeners(ech)
            Next
        End If
    End Sub

    ''' <summary>
    ''' updates the backend as the grid is edited by the user
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub gridEchelons_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridEchelons.AfterEdit
        '
        If e.Row < gridEchelons.Rows.Fixed Then Return

        ' The first data row is the SOS. Only its Notes are written back, because BeforeEdit
        ' already blocks editing its StringID.
        If e.Row = gridEchelons.Rows.Fixed Then
            If e.Col = gridEchelons.Cols("Notes").Index Then
                mySOS.Notes = gridEchelons.Item(e.Row, e.Col).ToString
            End If
            Return
        End If

        '
        Dim ech As Echelon = GetEchelonDataSource()(e.Row - (gridEchelons.Rows.Fixed + 1))
        ' Echelon rows start one past the SOS row, so with one fixed row, grid row 3 maps to
        ' _allEchelons(1). Setting the property raises the model's change or cancel events, and
        ' their handlers reload the row.
        With gridEchelons

            If e.Col = .Cols("StringID").Index Then
                ech.StringID = .Item(e.Row, e.Col).ToString

            ElseIf e.Col = .Cols("Notes").Index Then
                ech.Notes = .Item(e.Row, e.Col).ToString

            End If
        End With
    End Sub

    ''' <summary>
    ''' Double-clicking a StringID cell opens the wizard; GetEchelon yields Nothing for the SOS row
    ''' and the fixed rows, and EditEchelon then does nothing.
    ''' </summary>
    Protected Sub gridEchelons_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridEchelons.MouseDoubleClick
        With gridEchelons
            If e.Button = System.Windows.Forms.MouseButtons.Left Then
                Dim hti As HitTestInfo = .HitTest(e.X, e.Y)
                If hti.Column = .Cols("StringID").Index Then

                    EditEchelon(GetEchelon(hti.Row))

                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The Notes button edits the notes of the row's node, the SOS included; the StringID button
    ''' opens the echelon wizard.
    ''' </summary>
    Protected Sub gridEchelons_CellButtonClick(sender As Object, e As RowColEventArgs) Handles gridEchelons.CellButtonClick

        With gridEchelons
            If e.Col = .Cols("Notes").Index Then

                UtilFuncs.EditNotes(GetStructureNode(e.Row), False)

            ElseIf e.Col = .Cols("StringID").Index Then
                EditEchelon(GetEchelon(e.Row))

            End If
        End With
    End Sub

#End Region

#Region "Grid"

    ''' <summary>
    ''' Opens the notes editor for a node and reloads the node's row only if the editor returns
    ''' True, finding the row with GetRow when none is given.
    ''' </summary>
    Private Sub EditNotes(ofStNode As StructureNode, Optional r As Row = Nothing)

        If UtilFuncs.EditNotes(ofStNode, False) Then

            If r Is Nothing Then
                'get item from row data type
                r = GetRow(ofStNode)
            End If

            LoadRowData(r, ofStNode)
        End If
    End Sub

    ''' <summary>
    ''' Refills _allEchelons from the SOS's direct subechelons, each followed by its descendants;
    ''' clearing first keeps any echelon from appearing twice.
    ''' </summary>
    Private Sub RebuildAllEchelonList()
        _allEchelons.Clear()

        'load echelons less the SOS
        For Each ech As Echelon In mySOS.Subechelons
            LoadAllEchelons(ech)
        Next
    End Sub

    ''' <summary>
    ''' Sizes the grid to the fixed rows plus one SOS row plus one row per flattened echelon, then
    ''' loads each row. For example, one fixed row and four echelons give 6 rows: the SOS on row 1
    ''' and the echelons on rows 2 to 5. EndUpdate sits in Finally so painting resumes even if
    ''' loading throws.
    ''' </summary>
    Private Sub RebuildEchelonTree()
        '
        Try
            gridEchelons.BeginUpdate()

            With gridEchelons.Rows
                .Count = .Fixed + _allEchelons.Count + 1

                '
                Dim rIndex As Int32 = .Fixed
                Dim r As Row = .Item(rIndex)
                LoadRowData(r, mySOS)
                rIndex += 1

                '
                For Each ech As Echelon In _allEchelons
                    LoadRowData(.Item(rIndex), ech)
                    rIndex += 1
                Next
            End With

        Finally
            gridEchelons.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of the row layout: the SOS sits on the first data row, and an echelon sits at its
    ''' _allEchelons index plus the fixed rows plus one.
    ''' </summary>
    Private Function GetRow(ofStNode As StructureNode) As Row
        With gridEchelons.Rows
            If ofStNode Is mySOS Then
                Return .Item(.Fixed)
            Else
                Return .Item(_allEchelons.IndexOf(ofStNode.GUID) + .Fixed + 1)
            End If
        End With
    End Function


    Private Sub LoadRowData(ofEch As Echelon)
        LoadRowData(GetRow(ofEch), ofEch)
    End Sub


    ''' <summary>
    ''' Marks the row as a tree node indented by the node's Depth and stores the node object itself
    ''' in the StringID cell. That stored object is how GetEchelon and DeleteSelectedEchelons get
    ''' the node back from a row.
    ''' </summary>
    Private Sub LoadRowData(r As Row, stNode As StructureNode)

        With gridEchelons

            Dim stringIDCol = .Cols("StringID").Index
            Dim notesCol = .Cols("Notes").Index
            Dim useReliability = .Cols("UseReliability").Index
            Dim useFunctions = .Cols("UseFunctions").Index


            r.IsNode = True
            r.Node.Level = stNode.Depth

            r(stringIDCol) = stNode
            r(notesCol) = stNode.Notes

            ' Repaints the row with the values just written.
            r.Invalidate()
        End With
    End Sub


    ''' <summary>
    ''' Inserts ofEch at index (by default the end of the list), followed by its subtree in
    ''' depth-first order, and returns the index of the last echelon inserted so the caller can
    ''' continue after it. Example: into an empty list, A with children B (which has child C) and D
    ''' gives A at 0, B at 1, C at 2 and D at 3, and returns 3.
    ''' </summary>
    Private Function LoadAllEchelons(ofEch As Echelon,
                                        Optional into As IList(Of Echelon) = Nothing,
                                        Optional index As Int32 = -1) As Int32
        '
        If into Is Nothing Then into = _allEchelons
        If index = -1 Then index = into.Count

        into.Insert(index, ofEch)

        For Each ech As Echelon In ofEch.Subechelons
            index = LoadAllEchelons(ech, into, index + 1)
        Next

        Return index

    End Function

    ''' <summary>
    ''' Removes ofEch from the given list (or from _allEchelons), then calls itself for each
    ''' subechelon.
    ''' </summary>
    Private Sub UnloadAllEchelons(ofEch As Echelon,
                                    Optional [from] As ICollection(Of Echelon) = Nothing)

        If from Is Nothing Then
            from = _allEchelons
        End If

        from.Remove(ofEch)

        '
        For Each ech As Echelon In ofEch.Subechelons
            UnloadAllEchelons(ech)
        Next
    End Sub

    Private Function GetEchelon(r As Row) As Echelon
        Return GetEchelon(r.Index)
    End Function

    ''' <summary>
    ''' Returns Nothing for the fixed rows, the SOS row (index Rows.Fixed) and rows past the end, so
    ''' callers treat Nothing as meaning no echelon on that row.
    ''' </summary>
    Private Function GetEchelon(row As Int32) As Echelon
        With gridEchelons.Rows
            If row <= .Fixed OrElse row >= .Count Then Return Nothing

            Dim c As Int32 = gridEchelons.Cols("StringID").Index
            Return DirectCast(.Item(row).Item(c), Echelon)
        End With
    End Function

    Private Function GetStructureNode(r As Row) As StructureNode
        Return GetStructureNode(r.Index)
    End Function

    ''' <summary>
    ''' Same as GetEchelon, except that the SOS row maps to mySOS.
    ''' </summary>
    Private Function GetStructureNode(r As Int32) As StructureNode

        If r = gridEchelons.Rows.Fixed Then
            Return mySOS
        End If

        Return GetEchelon(r)
    End Function

    ''' <summary>
    ''' Opens the echelon wizard on its own undo stack. This echelon's handlers are detached while
    ''' the dialog is open, so changes the wizard makes to it do not reach this form's handlers, and
    ''' they are reattached afterwards. On OK, the wizard's redo entries are dropped and its undo
    ''' entries merged into the form's stack; the form is flagged for checks in either case.
    ''' </summary>
    Private Sub EditEchelon(ech As Echelon)

        If ech Is Nothing Then Return

        RemoveEchelonListeners(ech)
        Dim echCopyUndo As New UndoStack

        Dim dresult As System.Windows.Forms.DialogResult
        Using f As New frmEchelonWizardMain(ech, New Utilities(echCopyUndo, MyChangeDetector, myChangeSaver))
            dresult = f.ShowDialog
        End Using
        AddEchelonListeners(ech)

        If dresult = System.Windows.Forms.DialogResult.OK Then
            'Success
            echCopyUndo.ClearRedos()
            UndoStack.Merge(echCopyUndo)
            LoadRowData(ech)
        End If

        Me.NeedsChecks = True

    End Sub

    ''' <summary>
    ''' Tests each grid row's echelon with MySOSDataTester.Test, using GetEchelon to map rows to
    ''' echelons, and merges the resulting row errors into errLog.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog.Merge(UpdateRowErrors(gridEchelons, AddressOf MySOSDataTester.Test, AddressOf GetEchelon, True, False))
    End Function


#End Region

#Region "Add Echelon"

    ''' <summary>
    ''' Adds _num2Add new echelons under each selected node, or under the SOS when nothing is
    ''' selected. Example: with 3 to add and 2 parents selected, 6 echelons are created and the
    ''' progress bar runs to 6. Each Add raises AddedSubechelon, whose handler rebuilds the whole
    ''' list and grid and pushes an undo pack, which is why painting is suspended for the batch.
    ''' </summary>
    Private Sub btnAddChildEchelon_Click(sender As Object, e As EventArgs) _
    Handles btnAddChildEchelon.Click,
            cmsItemAddEchelon.Click

        Dim parents As IReadOnlyCollection(Of StructureNode) = GetSelectedNodes()
        If parents.Count = 0 Then parents = New List(Of StructureNode)(1) From {mySOS}

        Dim numtoAdd As Int32 = _num2Add * parents.Count
        SetEnabled(False)
        _opProg.Reset(numtoAdd, 0)
        ResetGeneralProgressBar(numtoAdd, 0, 0, True, 0, "Adding")

        'suspend update and add all echelons
        With gridEchelons
            .BeginUpdate()

            For Each parent As StructureNode In parents
                Dim parentsChildren As IKeyedCollectionWithUndo(Of Guid, Echelon) = parent.Subechelons
                For I = 1 To _num2Add
                    _opProg.Current += 1
                    ' The parent list was read before any add, so the grid rebuilds triggered by
                    ' each Add do not change which nodes receive children.
                    parentsChildren.Add(New Echelon(parent, GenerateTempName(Of Echelon)("Subechelon", 1, parentsChildren, False, False)))
                    sspbProgress.Value += 1
                Next
            Next

            .EndUpdate()
        End With

        '
        ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        _opProg.Reset(0, 0)
        SetEnabled(True)
        gridEchelons.Focus()
    End Sub

    ''' <summary>
    ''' Maps each selected row to its echelon; a selected SOS row adds Nothing to the result.
    ''' </summary>
    Private Function GetSelectedEchelons() As IReadOnlyCollection(Of Echelon)

        '
        Dim selRows As IReadOnlyCollection(Of Row) = SelectedRows(gridEchelons, False)
        Dim retVal As New List(Of Echelon)(selRows.Count)
        For Each r In selRows
            retVal.Add(GetEchelon(r.Index))
        Next

        '
        Return retVal
    End Function

    ''' <summary>
    ''' Same as GetSelectedEchelons, except that the SOS row yields mySOS, so the SOS can be chosen
    ''' as a parent.
    ''' </summary>
    Private Function GetSelectedNodes() As IReadOnlyCollection(Of StructureNode)
        '
        Dim selRows As IReadOnlyCollection(Of Row) = SelectedRows(gridEchelons, False)
        Dim retVal As New List(Of StructureNode)(selRows.Count)
        For Each r In selRows
            retVal.Add(GetStructureNode(r.Index))
        Next

        '
        Return retVal
    End Function

    ''' <summary>
    ''' After a canceled StringID or Notes change, shows the reasons and reloads the echelon's row,
    ''' so the grid drops the rejected value and shows the unchanged one.
    ''' </summary>
    Private Sub echelon_ChangePropCanceled(Of T, VT)(who As T, args As ModifyValueCanceledEventArgs(Of VT))
        DisplayCancellationReasons(args, True)

        Dim ech = TryCast(who, Echelon)
        If ech Is Nothing Then Return

        LoadRowData(ech)
    End Sub

    ''' <summary>
    ''' Reloads the sender's row when one of its flags changes.
    ''' </summary>
    Private Sub echelon_ChangedUseFuncsOrReliability(sender As StructureNode,
                                                     args As ModifiedValueWithUndoEventArgs(Of Boolean))
        LoadRowData(GetRow(sender), sender)

    End Sub

    Private Sub gridEchelons_MouseMove(sender As Object,
                                      e As System.Windows.Forms.MouseEventArgs) _
        Handles gridEchelons.MouseMove

        '
        HandleAllToolTip(gridEchelons, PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' A mouse-up outside the rows leaves the grid with no current row.
    ''' </summary>
    Private Sub gridEchelons_MouseUp(sender As Object,
                                      e As System.Windows.Forms.MouseEventArgs) _
        Handles gridEchelons.MouseUp

        '
        With gridEchelons
            Dim hti As HitTestInfo = .HitTest(e.X, e.Y)

            If hti.Row >= .Rows.Count OrElse hti.Row < 0 Then
                .Row = -1
            End If
        End With
    End Sub

    ''' <summary>
    ''' Handles additions under the SOS and, through AddEchelonListeners, under every echelon.
    ''' Listeners go onto the new subtree before the list and the grid are rebuilt from scratch, and
    ''' the event's undo pack goes onto the form's undo stack.
    ''' </summary>
    Private Sub stNode_AddedSubechelon(stNode As StructureNode,
                                       e As ModifiedListWithUndoEventArgs(Of Echelon)) _
        Handles mySOS.AddedSubechelon

        AddAllEchelonListeners(e.Item)
        RebuildAllEchelonList()
        RebuildEchelonTree()
        Me.NeedsChecks = True
        UndoStack.Push(e.UndoPack)
    End Sub

    ''' <summary>
    ''' Mirror of stNode_AddedSubechelon for removals: handlers come off the removed subtree before
    ''' the rebuild.
    ''' </summary>
    Private Sub stNode_RemovedSubechelon(stNode As StructureNode,
                                         e As ModifiedListWithUndoEventArgs(Of Echelon)) _
        Handles mySOS.RemovedSubechelon

        RemoveAllEchelonListeners(e.Item)
        RebuildAllEchelonList()
        RebuildEchelonTree()
        Me.NeedsChecks = True
        UndoStack.Push(e.UndoPack)
    End Sub

    ''' <summary>
    ''' Reloads the row of the echelon whose StringID changed.
    ''' </summary>
    Private Sub echelon_ChangedStringID(sender As IStringIdentified,
                                        e As ModifiedValueWithUndoEventArgs(Of String))
        LoadRowData(DirectCast(sender, Echelon))

    End Sub

    ''' <summary>
    ''' Reloads the row of the echelon whose Notes changed.
    ''' </summary>
    Private Sub echelon_ChangedNotes(sender As IEntity,
                                     e As ModifiedValueWithUndoEventArgs(Of String))
        LoadRowData(DirectCast(sender, Echelon))

    End Sub

    ''' <summary>
    ''' Runs for each row the grid deletes after the Delete key, which primed _opProg with the
    ''' selected row count. Each call advances the counter, and the call that completes it clears
    ''' the progress.
    ''' </summary>
    Private Sub gridEchelons_BeforeDeleteRow(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridEchelons.BeforeDeleteRow

        Dim fixedRows As Int32 = gridEchelons.Rows.Fixed

        _opProg.Current += 1
        sspbProgress.Value += 1

        If _opProg.IsDone Then
            _opProg.Reset(0, 0)
            ResetGeneralProgressBar(0, 0, 0, True, 0, "")
        End If

        ' The fixed rows and the SOS row (index Rows.Fixed) are never deleted.
        e.Cancel = e.Row < fixedRows + 1

        If Not e.Cancel Then
            ' Grid row Fixed + 1 + i holds _allEchelons(i), so with one fixed row, row 4 maps to
            ' index 2. When Remove returns True the grid's own deletion is canceled, because
            ' stNode_RemovedSubechelon has already rebuilt the rows from the model.
            Dim echIndex As Int32 = e.Row - fixedRows - 1
            Dim ech As Echelon = _allEchelons(echIndex)
            e.Cancel = ech.ParentNode.Subechelons.Remove(ech)
        End If

    End Sub

    ''' <summary>
    ''' Shared by add and remove cancellations; shows the reasons in the MMRemoveFailed box.
    ''' </summary>
    Private Sub stNode_ChangeSubechelonsCanceled(stNode As StructureNode,
                                                 e As ModifyListCanceledEventArgs(Of Echelon))

        DisplayCancellationReasons(e, MMRemoveFailed, True)
    End Sub

#End Region

#Region "Edit Echelon"

    ''' <summary>
    ''' PropertyChanged gives a second route to the row reload, alongside the ChangedStringID and
    ''' ChangedNotes handlers.
    ''' </summary>
    Private Sub AddEchelonPropertyListeners(e As Echelon)
        If e Is Nothing Then Return
        AddHandler e.PropertyChanged, AddressOf echelon_PropertyChanged
    End Sub

    Private Sub RemoveEchelonPropertyListeners(e As Echelon)
        If e Is Nothing Then Return
        RemoveHandler e.PropertyChanged, AddressOf echelon_PropertyChanged
    End Sub

    ''' <summary>
    ''' Only StringID and Notes are shown in the grid, so changes to other properties are ignored.
    ''' </summary>
    Private Sub echelon_PropertyChanged(sender As Object, args As PropertyChangedEventArgs)

        Select Case args.PropertyName
            Case "StringID", "Notes"
                LoadRowData(DirectCast(sender, Echelon))

        End Select
    End Sub

#End Region

#Region "GUI Handling"

    ''' <summary>
    ''' Enabled only when exactly one row is selected and the cursor row holds an echelon rather
    ''' than the SOS.
    ''' </summary>
    Private Function ManageEditEchelonButton() As Boolean
        btnEditEchelon.Enabled = (GetSelectedEchelon() Is Nothing) = False
        Return btnEditEchelon.Enabled
    End Function

    Private Function GetSelectedEchelon() As Echelon
        If SelectedRowCount(gridEchelons, False) <> 1 Then Return Nothing
        Return GetEchelon(gridEchelons.Row)
    End Function

    Private Sub btnEditEchelon_Click(sender As Object, e As EventArgs) _
        Handles btnEditEchelon.Click,
                cmsItemEditEchelon.Click

        Dim ech As Echelon = GetSelectedEchelon()
        If ech IsNot Nothing Then EditEchelon(ech)
    End Sub


    ''' <summary>
    ''' adds listeners
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub AddEchelonListeners(e As Echelon)
        '
        If e Is Nothing Then Return

        ' Covers subechelon list changes and their cancellations, then StringID and Notes
        ' cancellations and changes; each ChangedX event gets both the shared entity handler and
        ' the row-reload handler.
        AddHandler e.AddedSubechelon, AddressOf stNode_AddedSubechelon
        AddHandler e.RemovedSubechelon, AddressOf stNode_RemovedSubechelon
        AddHandler e.RemoveSubechelonCanceled, AddressOf stNode_ChangeSubechelonsCanceled
        AddHandler e.AddSubechelonCanceled, AddressOf stNode_ChangeSubechelonsCanceled

        AddHandler e.ChangeStringIDCanceled, AddressOf echelon_ChangePropCanceled
        AddHandler e.ChangeNotesCanceled, AddressOf echelon_ChangePropCanceled

        AddHandler e.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of IStringIdentified)
        AddHandler e.ChangedStringID, AddressOf echelon_ChangedStringID
        AddHandler e.ChangedNotes, AddressOf entity_ChangedProp_ForAll(Of IEntity)
        AddHandler e.ChangedNotes, AddressOf echelon_ChangedNotes

    End Sub


    ''' <summary>
    ''' removes listeners
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub RemoveEchelonListeners(e As Echelon)
        If e Is Nothing Then Return

        ' Must detach exactly the delegates AddEchelonListeners attached; each AddHandler of the
        ' same delegate adds one more call, so any add left unmatched would run a handler
        ' repeatedly.
        RemoveHandler e.AddedSubechelon, AddressOf stNode_AddedSubechelon
        RemoveHandler e.RemovedSubechelon, AddressOf stNode_RemovedSubechelon
        RemoveHandler e.RemoveSubechelonCanceled, AddressOf stNode_ChangeSubechelonsCanceled
        RemoveHandler e.AddSubechelonCanceled, AddressOf stNode_ChangeSubechelonsCanceled

        RemoveHandler e.ChangeStringIDCanceled, AddressOf echelon_ChangePropCanceled
        RemoveHandler e.ChangeNotesCanceled, AddressOf echelon_ChangePropCanceled

        RemoveHandler e.ChangedStringID, AddressOf entity_ChangedProp_ForAll(Of IStringIdentified)
        RemoveHandler e.ChangedStringID, AddressOf echelon_ChangedStringID
        RemoveHandler e.ChangedNotes, AddressOf entity_ChangedProp_ForAll(Of IEntity)
        RemoveHandler e.ChangedNotes, AddressOf echelon_ChangedNotes

    End Sub


    ''' <summary>
    ''' Grid rows below the SOS row index into this list.
    ''' </summary>
    Private Function GetEchelonDataSource() As UIDObservableKeyedBindingList(Of Echelon)
        Return _allEchelons
    End Function

    ''' <summary>
    ''' Attaches both the model event handlers and the PropertyChanged handler to ech and to every
    ''' echelon below it.
    ''' </summary>
    Private Sub AddAllEchelonListeners(ech As Echelon)
        '
        AddEchelonListeners(ech)


        AddEchelonPropertyListeners(ech)

        For Each cech In ech.Subechelons
            AddAllEchelonListeners(cech)
        Next
    End Sub

    ''' <summary>
    ''' Detaches everything AddAllEchelonListeners attached, over the same subtree.
    ''' </summary>
    Private Sub RemoveAllEchelonListeners(ech As Echelon)
        '
        RemoveEchelonListeners(ech)



        RemoveEchelonPropertyListeners(ech)

        For Each cech In ech.Subechelons
            RemoveAllEchelonListeners(cech)
        Next
    End Sub

#End Region

#Region "Add Num Child Echelons to Add"

    ''' <summary>
    ''' Delete primes the progress counter with the number of selected rows, and BeforeDeleteRow
    ''' advances it once per row. Ctrl+V is handled here instead of by the grid.
    ''' </summary>
    Private Sub gridEchelons_KeyDown(sender As Object,
                                     e As System.Windows.Forms.KeyEventArgs) _
     Handles gridEchelons.KeyDown
        '
        If e.KeyCode = System.Windows.Forms.Keys.Delete Then

            '
            Dim selCount As Int32 = SelectedRowCount(gridEchelons, True)
            _opProg.Reset(selCount, 0)
            ResetGeneralProgressBar(selCount, 0, 0, True, 0, "Deleting")

        ElseIf e.Control AndAlso e.KeyCode = Keys.V Then

            '' steal the pasting operation entirely, complicated!
            e.Handled = True

            ' Pasting starts at the cursor cell: line k of the clipboard goes to row firstCompRow
            ' + k, and tab-separated cell j goes to column firstCompCol + j.
            Dim firstCompRow As Int32 = gridEchelons.Row
            Dim firstCompCol As Int32 = gridEchelons.Col

            ' TrimEnd drops the trailing newline that copied grid text usually ends with, which would
            ' otherwise add an empty last line.
            Dim pastedLines As String() = _
                My.Computer.Clipboard.GetText.TrimEnd(ControlChars.Cr, ControlChars.Lf).Split(NEWLINE_SEPS, StringSplitOptions.None)

            ' Lines past the grid's last row are dropped. Example: with the cursor on row 4, three
            ' pasted lines and 6 rows (last index 5), only rows 4 and 5 are filled.
            Dim lastCompRow As Int32 = Math.Min(firstCompRow + pastedLines.Length - 1, gridEchelons.Rows.Count - 1)

            '' determine the starting and ending indices of the row
            Dim StringIDidx As Int32 = gridEchelons.Cols("StringID").Index
            Dim notesIdx As Int32 = gridEchelons.Cols("Notes").Index

            For compRow As Int32 = firstCompRow To lastCompRow
                '' get the entity on this row
                Dim ech As Echelon = GetEchelon(compRow)

                ' The SOS row has no echelon, so its line is skipped; lineIndex still follows the
                ' row, which keeps later lines aligned with their rows.
                If ech Is Nothing Then Continue For ' a pasted row can be empty and still count as a row

                '' get the index of the line in the pasted text that corresponds to this row
                Dim lineIndex As Int32 = compRow - firstCompRow

                '' get the cells to be pasted into this row
                Dim pastedCells As String() = pastedLines(lineIndex).Split(ControlChars.Tab)

                ' Cells past the last column are dropped. Only the StringID and Notes columns are
                ' written, but every column in range uses up one pasted cell. Each assignment goes
                ' through the model, so a rejected value triggers the cancel handler and the row
                ' is reloaded.
                Dim lastCompCol As Int32 = Math.Min(firstCompCol + pastedCells.Length - 1, gridEchelons.Cols.Count - 1)

                '' on each cell in the row to be pasted
                Dim pastedCellIndex As Int32 = 0
                For compColIdx As Int32 = firstCompCol To lastCompCol

                    '' modify the data on the entity and row as appropriate
                    If compColIdx = StringIDidx Then
                        ech.StringID = pastedCells(pastedCellIndex)
                    ElseIf compColIdx = notesIdx Then
                        ech.Notes = pastedCells(pastedCellIndex)
                    End If

                    'increment pasted cell index
                    pastedCellIndex += 1
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Re-evaluates the Edit button whenever the selection moves.
    ''' </summary>
    Private Sub gridEchelons_SelChange(sender As Object, e As EventArgs) Handles gridEchelons.SelChange
        ManageEditEchelonButton()
    End Sub

    ''' <summary>
    ''' The SOS's name cannot be edited in this grid, but its Notes can.
    ''' </summary>
    Private Sub gridEchelons_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridEchelons.BeforeEdit
        With gridEchelons
            e.Cancel = (e.Row = .Rows.Fixed AndAlso e.Col = .Cols("StringID").Index)
        End With
    End Sub

    ''' <summary>
    ''' Enter runs the same validation as leaving the box and performs the add only if it passes;
    ''' Escape replaces the typed text with the last accepted count.
    ''' </summary>
    Private Sub txtNum2Add_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNum2Add.KeyPress

        ' on enter, validate and perform the add
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim cancelEvent As New CancelEventArgs
            txtNum2Add_Validating(sender, cancelEvent)

            If Not cancelEvent.Cancel Then btnAddChildEchelon_Click(sender, e)
            e.Handled = True

            ' on escape, reset to the original value
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtNum2Add.Text = _num2Add.ToString()
        End If

    End Sub

    ''' <summary>
    ''' Accepts whole numbers from 1 to 100. For example, "0", "101" and "abc" are rejected
    ''' (TryParse leaves num at 0 for "abc") and the error reasons are shown; canceling the
    ''' Validating event keeps focus in the box.
    ''' </summary>
    Private Sub txtNum2Add_Validating(sender As Object, e As CancelEventArgs) Handles txtNum2Add.Validating

        Dim num As Int32 = 0
        Dim parsed As Boolean = Int32.TryParse(txtNum2Add.Text, num)

        e.Cancel = Not parsed OrElse
                   num < 1 OrElse
                   num > 100

        ' if the field transitioned into valid state, set it to the new value
        If Not e.Cancel Then
            _num2Add = num
        Else
            DisplayAddCountFieldErrorReasons(num, parsed, 20, MMPropChangeCanceled)
        End If

    End Sub

    ''' <summary>
    ''' Counts ech plus every echelon below it, which is the number of consecutive grid rows its
    ''' subtree occupies. Example: A with B (which has C) and D gives 1 + 2 + 1 = 4.
    ''' </summary>
    Private Function NumberOfRowsPerParentBlock(ech As Echelon) As Int32

        Dim rowsPerParentBlock As Int32 = 1

        For Each subEch In ech.Subechelons

            rowsPerParentBlock += NumberOfRowsPerParentBlock(subEch)
        Next
        Return rowsPerParentBlock

    End Function

    Private Sub btnDelChildEchelons_Click(sender As Object, e As EventArgs) _
        Handles btnDelChildEchelons.Click,
                cmsItemDelEchelon.Click

        DeleteSelectedEchelons(False)
    End Sub

    ''' <summary>
    ''' Deletes the selected echelons, skipping the SOS row and cells that hold no node.
    ''' </summary>
    Private Sub DeleteSelectedEchelons(wholeRows As Boolean)
        Dim stringIDIdx As Int32 = gridEchelons.Cols("StringID").Index
        Dim selRows As IReadOnlyCollection(Of Row) = SelectedRows(gridEchelons, wholeRows)

        ' Holds the echelons selected at the start. Only these may be removed, because rows shift
        ' after each removal and echelons that were not selected can land on selected rows.
        Dim achieved1StepEch As New UIDHashSet(Of Echelon)(selRows.Count)
        For Each selRow In selRows
            Dim potentialCandidateEch As StructureNode = TryCast(gridEchelons.Item(selRow.Index, stringIDIdx), StructureNode)

            If potentialCandidateEch Is Nothing Then Continue For

            Dim potentialEch As Echelon = TryCast(potentialCandidateEch, Echelon)

            If potentialEch Is Nothing Then Continue For

            achieved1StepEch.Add(potentialEch)
        Next

        ' determine if something was actually removed
        Dim removed As Boolean = False

        ' if something was removed, the rows must be reselected
        Do
            ' Each pass removes at most one echelon and then stops, because the removal rebuilds
            ' the grid and the rows read earlier may no longer match it. The selection is then
            ' read again, and the loop ends after a pass that removes nothing.
            removed = False
            For Each selRow In selRows

                Dim potentialCandidateEch As StructureNode = TryCast(gridEchelons.Item(selRow.Index, stringIDIdx), StructureNode)

                If potentialCandidateEch Is Nothing Then Continue For

                Dim potentialEch As Echelon = TryCast(potentialCandidateEch, Echelon)

                If potentialEch Is Nothing OrElse Not achieved1StepEch.Contains(potentialEch) Then
                    Continue For
                End If

                ' A failed Remove leaves removed False, and the pass moves on to the next row.
                removed = potentialEch.ParentNode.Subechelons.Remove(potentialEch)

                If removed Then
                    Exit For
                End If
            Next

            If removed Then
                selRows = SelectedRows(gridEchelons, wholeRows)
            End If
        Loop While removed

        ' all selected rows are deleted; removing an echelon also removes the rows of its subechelons
        RebuildAllEchelonList()
        ' A final rebuild keeps the grid in step with the model, even when no pass removed
        ' anything.
        RebuildEchelonTree()
    End Sub

    ''' <summary>
    ''' Lists every message from testing the single selected echelon; does nothing for the SOS row
    ''' or for a multiple selection.
    ''' </summary>
    Private Sub cmsItemEchelonShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemEchelonShowAllMsgs.Click
        Dim node As Echelon = GetSelectedEchelon()
        If node Is Nothing Then Return

        MMShowAllMessages.HeaderText = "The following are all reported messages of " & node.GetTypeAndIDString()
        MMShowAllMessages.Show(MySOSDataTester.Test(node))
    End Sub

#End Region


#Region "Nested Types"

    ''' <summary>
    ''' Validation for this form: the SOS must have echelons, and each echelon must pass
    ''' VerifyUsability.
    ''' </summary>
    Private Class MySOSDataTester
        Inherits SOSDataTester

        ''' <summary>
        ''' Tests the SOS held by the base class for the given wizard entry.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(SystemOfSystems, entry)
        End Function

        ''' <summary>
        ''' Starts from the SOS's echelon check and appends each echelon's log depth-first. rowIndex
        ''' starts at 1 and is passed by reference through the recursion, so the numbers match
        ''' _allEchelons index + 1: A with children B and C, followed by D, numbers A=1, B=2, C=3,
        ''' D=4.
        ''' </summary>
        Public Shared Function Test(sos As SystemOfSystems, entry As WizardTreeEntry) As Log

            Test = sos.CheckHasEchelons(Nothing)

            Dim rowIndex As Int32 = 1
            For Each ech In sos.Subechelons
                Test.Merge(Test(ech, rowIndex, entry))
            Next

        End Function

        ''' <summary>
        ''' Tests one echelon and passes its log, the entry and its number to UpdateUserData, then
        ''' numbers and tests its subechelons in order.
        ''' </summary>
        Private Shared Function Test(ech As Echelon, ByRef rowIndex As Int32, entry As WizardTreeEntry) As Log
            Test = Test(ech)
            UpdateUserData(Test, entry, rowIndex)
            rowIndex += 1
            For Each cech In ech.Subechelons
                Test.Merge(Test(cech, rowIndex, entry))
            Next
        End Function

        ''' <summary>
        ''' Checks a single echelon without its subechelons; the grid's row errors and the
        ''' show-all-messages item use it.
        ''' </summary>
        Public Shared Function Test(ech As Echelon) As Log
            Return ech.VerifyUsability(Nothing)
        End Function

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub

    End Class

#End Region

End Class
