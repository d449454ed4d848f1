' Edits a SpecificationGenerator through two views: text boxes bound via
' SpecificationGeneratorBindingSource for the name pattern and the base and multiplier values, and
' a flex grid of its failure modes whose MTTR and MTBF cells use a drop-down distribution editor.
' Assigning the SpecificationGenerator property moves the per-failure-mode handlers from the old
' entity to the new one. It also rebinds the fields, the name-tag combo and the grid, and
' refreshes error indicators. Entity events for property changes and added or removed failure
' modes keep the handlers and indicators in step. Grid keys copy, paste and delete failure modes,
' and row drags are turned into moves on the model list.
Imports C1Common.FlexGrid
Imports Common
Imports Common.Application
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Util
Imports DRANONO.GUI.Controls
Imports C1.Win.C1FlexGrid
Public Class ucSpecGenerator
    Inherits MDTUserControl

#Region " Entity "

    ''' <summary>
    ''' Because of WithEvents, the Handles clauses below (PropertyChanged, AddedFailureMode,
    ''' RemovedFailureMode) follow whatever object is assigned here, so only the per-failure-mode
    ''' handlers need moving by hand.
    ''' </summary>
    Protected WithEvents mySpecGen As SpecificationGenerator

    Public Overridable Property SpecificationGenerator As SpecificationGenerator
        Get
            Return mySpecGen
        End Get
        Set(ByVal value As SpecificationGenerator)
            ' Removal must run while mySpecGen still refers to the old entity, and attachment
            ' after the assignment, or the old failure modes would keep calling into this control.
            RemoveAllFailureModeHandlers()
            mySpecGen = value
            AddAllFailureModeHandlers()
            SpecificationGeneratorBindingSource.DataSource = mySpecGen
            UpdateAllErrorIndicators()
            ReloadNamePatternCombo()
            RebindFailureModeGrid()
        End Set
    End Property

#End Region

#Region " Interface Implementations / Overrides "

    ''' <summary>
    ''' Descriptions handed to the grid tooltip helper in gridFailModes_MouseMove.
    ''' </summary>
    Private Shared ReadOnly FM_PROP_DESC As IDictionary(Of String, String)
    ''' <summary>
    ''' One editor instance serves both the MTTR and MTBF columns; BeforeEdit and BeforeDropDownOpen
    ''' load the right distribution and settings for the current column.
    ''' </summary>
    Private WithEvents ucDistEdit As New ucEditDistribution
    Private _notesBinder As Common.Entities.GUI.FlexGridNoteEditorTie
    ''' <summary>
    ''' Shared empty list the grid binds to when there is no entity, so it never keeps showing a
    ''' previous generator's rows.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FM_SRC As New UIDObservableKeyedBindingList(Of FailureMode)

    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' In designer mode only the base load runs; grid, editor and handler setup is skipped.
        If DesignMode Then Return

        ' Do basic initializations
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridFailModes, True, True)
        ' Binds again after the grid's default initialization, so a generator assigned before load
        ' still appears in the grid.
        RebindFailureModeGrid()

        ' Set the text of the control from the current entity.
        Dim manName As String = GetEntityNameString()
        ' For example "Edit Failure Modes" alone, or with an entity, followed by " of " and its
        ' type-and-ID string.
        Me.Text = "Edit Failure Modes"
        If Not String.IsNullOrEmpty(manName) Then
            Me.Text &= " of " & manName
        End If
        ucDistEdit.ParamUnits = Pluralize(Driver.Units.Hour.ToUnitString(), False, True)
        cddcDistEdit.DropDownForm = ucDistEdit
        ' Both distribution columns share the one drop-down control, which stays hidden until the
        ' grid opens it as a cell editor.
        gridFailModes.Cols("MTTRCol").Editor = cddcDistEdit
        gridFailModes.Cols("MTBFCol").Editor = cddcDistEdit
        cddcDistEdit.Visible = False


        ' add an improved note editor binder
        _notesBinder = New Common.Entities.GUI.FlexGridNoteEditorTie(gridFailModes, "Notes")

        ' Update error indicators
        UpdateAllErrorIndicators()

        ' Add handlers for the entry revert.
        AddHandler txtNamePat.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        ' txtNamePat gets only the Escape revert; the eight numeric boxes also get the revert on
        ' Validated.
        AddHandler txtBaseCost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtCostMult.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtBaseOpCost.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtOpCostMult.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtBaseVol.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtVolMult.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtBaseWeight.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtWeightMult.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
        AddHandler txtBaseCost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtCostMult.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtBaseOpCost.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtOpCostMult.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtBaseVol.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtVolMult.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtBaseWeight.Validated, AddressOf boundTextBox_Validated_Revert
        AddHandler txtWeightMult.Validated, AddressOf boundTextBox_Validated_Revert

    End Sub

    ' Update Error Indicators
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' The log from the base call is threaded through the field checks and then the row checks,
        ' so all entries end up together, and the row step's merged log is returned.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateFieldErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overridable Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each bound FailureMode's VerifyUsability result becomes that row's error indicator and
        ' is merged into the log.
        Return errLog.Merge(UpdateRowErrors(Of FailureMode)(gridFailModes, Function(fm As FailureMode)
                                                                               Return fm.VerifyUsability()
                                                                           End Function))
    End Function


    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' With no entity no field errors are set and the log comes back as validated.
        If mySpecGen Is Nothing Then Return errLog

        ' Each check both sets the error marker on its text box and adds its result to the log.
        errLog.AddEntry(SetError(txtNamePat, mySpecGen.CheckNamePattern()))
        errLog.AddEntry(SetError(txtBaseCost, mySpecGen.CheckBaseCost()))
        errLog.AddEntry(SetError(txtCostMult, mySpecGen.CheckCostMultiplier()))
        errLog.AddEntry(SetError(txtBaseOpCost, mySpecGen.CheckBaseOperationalCost()))
        errLog.AddEntry(SetError(txtOpCostMult, mySpecGen.CheckOperationalCostMultiplier()))
        errLog.AddEntry(SetError(txtBaseWeight, mySpecGen.CheckBaseWeight()))
        errLog.AddEntry(SetError(txtWeightMult, mySpecGen.CheckWeightMultiplier()))
        errLog.AddEntry(SetError(txtBaseVol, mySpecGen.CheckBaseVolume()))
        errLog.AddEntry(SetError(txtVolMult, mySpecGen.CheckVolumeMultiplier()))

        Return errLog
    End Function

#End Region

#Region " Entity Change Implementations "

    Protected Sub RebindFailureModeGrid()
        ' Pointing the grid at the empty list first ensures a Nothing entity leaves no stale rows
        ' behind.
        gridFailModes.DataSource = EMPTY_FM_SRC
        If mySpecGen IsNot Nothing Then

            ' Set the grid's data source
            gridFailModes.DataSource = mySpecGen.FailureModes

            ' Make sure all error indicators are up-to-date
            UpdateAllErrorIndicators()
        End If
    End Sub

    Protected Overridable Overloads Sub AddAllFailureModeHandlers()
        If mySpecGen Is Nothing Then Return
        ' Covers only failure modes present now; later additions and removals go through the
        ' AddedFailureMode and RemovedFailureMode handlers.
        For Each fm As FailureMode In mySpecGen.FailureModes
            AddFailureModeHandlers(fm)
        Next fm
    End Sub

    Protected Overridable Overloads Sub RemoveAllFailureModeHandlers()
        If mySpecGen Is Nothing Then Return
        For Each fm As FailureMode In mySpecGen.FailureModes
            RemoveFailureModeHandlers(fm)
        Next fm
    End Sub

    Protected Sub ReloadNamePatternCombo()
        Dim cPatternElements As New List(Of String)(8)
        ' With no entity the combo gets an empty list and no selection; otherwise the entity fills
        ' the list and its default element is preselected.
        If mySpecGen IsNot Nothing Then mySpecGen.LoadNamePatternElements(cPatternElements)
        comboNameTags.DataSource = cPatternElements
        If mySpecGen IsNot Nothing Then comboNameTags.SelectedItem = mySpecGen.DefaultPatternElement
    End Sub

    Private Sub cddcDistEdit_BeforeDropDownOpen(sender As Object, e As EventArgs) Handles cddcDistEdit.BeforeDropDownOpen
        ' Both columns use a PDF curve but offer different allowed distribution sets.
        Select Case gridFailModes.Col
            Case gridFailModes.Cols("MTTRCol").Index
                ucDistEdit.AllowedDistributions = FailureMode.MTTR_DISTS
                ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
            Case gridFailModes.Cols("MTBFCOL").Index
                ucDistEdit.AllowedDistributions = FailureMode.MTBF_DISTS
                ucDistEdit.CurveType = ucEditDistribution.CurveTypeEnum.PDF
        End Select
    End Sub

    Private Function GetEntityNameString() As String
        If mySpecGen Is Nothing Then Return String.Empty
        Return Common.Entities.UtilFuncs.GetTypeAndIDString(mySpecGen)
    End Function

    Private Sub gridFailModes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridFailModes.BeforeEdit
        Dim i As Integer = gridFailModes.Cols("MTTRCol").Index
        Dim j As Integer = gridFailModes.Cols("MTBFCol").Index
        Dim fm As FailureMode = GetBoundRowItem(Of FailureMode)(gridFailModes, e.Row)
        ' A row with no bound FailureMode cannot edit the distribution columns; its other columns
        ' edit normally.
        If fm Is Nothing Then
            e.Cancel = (e.Col = i OrElse e.Col = j)
        ElseIf e.Col = i Then
            ucDistEdit.Distribution = fm.MTTR
        ElseIf e.Col = j Then
            ucDistEdit.Distribution = fm.MTBF
        End If
    End Sub

    Private Sub cddcDistEdit_DropDownClosed(sender As Object, e As C1.Win.C1Input.DropDownClosedEventArgs) Handles cddcDistEdit.DropDownClosed
        Dim iRow As Integer = gridFailModes.Row
        Dim iCol As Integer = gridFailModes.Col
        Dim fm As FailureMode = GetBoundRowItem(Of FailureMode)(gridFailModes, iRow)
        ' StoreInput commits the editor's pending input so that Distribution holds the user's
        ' final choice before it is copied to the failure mode.
        ucDistEdit.StoreInput()
        If iCol = gridFailModes.Cols("MTTRCol").Index Then
            fm.MTTR = ucDistEdit.Distribution
        ElseIf iCol = gridFailModes.Cols("MTBFCol").Index Then
            fm.MTBF = ucDistEdit.Distribution
        End If

        ' Recomputes the cell's display value through the GetUnboundValue handler so the drop-down
        ' shows the newly stored distribution.
        Dim vArgs As New UnboundValueEventArgs(iRow, iCol, Nothing)
        gridFailModes_GetUnboundValue(gridFailModes, vArgs)
        cddcDistEdit.Value = vArgs.Value
    End Sub

    Private Sub gridFailModes_BeforeDragRow(sender As Object, e As DragRowColEventArgs) Handles gridFailModes.BeforeDragRow
        ' Cancel the grid's own move of the row
        e.Cancel = True

        ' Move the failure mode on the model instead
        Dim iFixed As Integer = gridFailModes.Rows.Fixed
        ' Grid rows include fixed header rows; with one fixed row, dragging grid row 3 to position
        ' 1 moves list item 2 to index 0.
        mySpecGen.FailureModes.Move(e.Row - iFixed, e.Position - iFixed)
    End Sub

    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Commits any open cell edit whenever the control is shown or hidden.
        gridFailModes.FinishEditing()
    End Sub

    Private Sub mySpecGen_AddedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) Handles mySpecGen.AddedFailureMode
        ' A new failure mode needs its handlers attached, and the changed list can change row and
        ' field errors.
        AddFailureModeHandlers(args.Item)
        UpdateAllErrorIndicators()
    End Sub

    Private Sub mySpecGen_RemovedFailureMode(sender As IUnreliable(Of FailureMode), args As ModifiedListWithUndoEventArgs(Of FailureMode)) Handles mySpecGen.RemovedFailureMode
        RemoveFailureModeHandlers(args.Item)
        UpdateAllErrorIndicators()
    End Sub

    Private Sub gridFailModes_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridFailModes.GetUnboundValue
        ' MTTR and MTBF cells show the failure mode's distribution objects directly; rows without
        ' a bound item are left unset.
        Dim fm As FailureMode = GetBoundRowItem(Of FailureMode)(gridFailModes, e.Row)
        If fm Is Nothing Then Return
        If e.Col = gridFailModes.Cols("MTTRCol").Index Then
            e.Value = fm.MTTR
        ElseIf e.Col = gridFailModes.Cols("MTBFCol").Index Then
            e.Value = fm.MTBF
        End If
    End Sub

    Private Sub gridFailModes_MouseMove(sender As Object, e As MouseEventArgs) Handles gridFailModes.MouseMove
        ' Shows column tooltips from FM_PROP_DESC as the mouse moves across the grid.
        C1Common.UtilFuncs.HandleAllToolTip(gridFailModes, FM_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    Private Sub gridFailModes_KeyDown(sender As Object, e As KeyEventArgs) Handles gridFailModes.KeyDown
        Dim isCtrl As Boolean = e.Control
        ' Ctrl-C copies, Ctrl-V pastes, and Delete removes the selected failure modes.
        If isCtrl AndAlso e.KeyCode = Keys.C Then ' Ctrl-C
            CopySelectedItemsToClipboard(e)
        ElseIf isCtrl AndAlso e.KeyCode = Keys.V Then ' Ctrl-V
            PasteSelectedItemsFromClipboard(e)
        ElseIf e.KeyCode = Keys.Delete Then
            DeleteSelectedItems(e)
        End If
    End Sub

    Private Sub DeleteSelectedItems(e As KeyEventArgs)
        Dim sNewName As String = Common.Entities.UtilFuncs.GetTypeAndIDString(mySpecGen)
        ' The key is marked handled only when at least one item was deleted; otherwise it passes
        ' on to the grid.
        e.Handled = UtilFuncs.DeleteSelectedItems(gridFailModes, mySpecGen.FailureModes, EachWordUpper(GetTypeName(Of FailureMode)("Name")),
                                                  sNewName, Nothing, False) > 0
    End Sub

    Private Sub PasteSelectedItemsFromClipboard(e As KeyEventArgs)
        Dim sNewName As String = Common.Entities.UtilFuncs.GetTypeAndIDString(mySpecGen)
        ' Pasted items are named from the generator's type-and-ID string, and paste problems go to
        ' MMPasteErrors; the key is always marked handled.
        UtilFuncs.PasteItemsFromClipboard(mySpecGen.FailureModes, gridFailModes, True,
                                          EachWordUpper(GetTypeName(Of FailureMode)("Name")), sNewName,
                                          MMPasteErrors)
        e.Handled = True
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        Dim selFm As IReadOnlyCollection(Of FailureMode) = GetSelectedBoundRowItems(Of FailureMode)(gridFailModes, True)
        ' With nothing selected the key is left unhandled and the clipboard untouched.
        If selFm.Count <= 0 Then Return
        UtilFuncs.CopyItemsToClipboard(selFm, "Archive", Nothing, Nothing)
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Distribution cells are written only by cddcDistEdit_DropDownClosed, so grid writes to
    ''' unbound cells are ignored.
    ''' </summary>
    Private Sub gridFailModes_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridFailModes.SetUnboundValue
        'no-op
    End Sub

#End Region

    Private Sub mySpecGen_PropertyChanged(sender As Object, e As ComponentModel.PropertyChangedEventArgs) Handles mySpecGen.PropertyChanged
        ' Any property change may affect any field check, so every indicator is recomputed.
        UpdateAllErrorIndicators()
    End Sub

    Private Sub btnInsertTag_Click(sender As Object, e As EventArgs) Handles btnInsertTag.Click
        If comboNameTags.SelectedItem Is Nothing Then Return
        Dim iSelectStart As Integer = txtNamePat.SelectionStart, iLen As Integer = txtNamePat.SelectionLength,
            sTag As String = comboNameTags.SelectedItem.ToString()
        ' With no selection the tag goes in at the caret, otherwise it replaces the selection; for
        ' text "ab", caret 1 and tag "xyz", the result is "axyzb".
        If iLen = 0 Then txtNamePat.Text = txtNamePat.Text.Insert(iSelectStart, sTag) Else txtNamePat.SelectedText = sTag
        ' Setting Text resets the caret, so it is placed after the inserted tag explicitly, at 4
        ' in the example.
        txtNamePat.SelectionStart = iSelectStart + sTag.Length
    End Sub
End Class
