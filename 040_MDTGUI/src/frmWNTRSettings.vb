' Edits one WNTRSettings object in a form: fourteen numeric text boxes, a check box and two enum
' combo boxes are bound to it through WNTRSettingsBindingSource, and a scrolling panel holds one
' collapsible editor per water rule. The rule panels are never edited directly; GUI actions change
' mySettings.Rules, and the settings' AddedRule, RemovedRule and MovedRule events then add,
' dispose or reorder panels and push the undo packs. mySettings must be set by a constructor
' before OnLoad runs, and it stays subscribed until OnFormClosed. The nested MyDataTester runs the
' same settings checks for a wizard without the form being open.
Imports System.ComponentModel

Imports MDT
Imports Common
Imports Common.Entities
Imports Common.Entities.GUI
Imports Common.GUI
Imports Common.GUI.Util
Imports Common.Events
Imports Common.Databinding
Imports Common.Databinding.GUI
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports C1.Win.C1FlexGrid

Public Class frmWNTRSettings
    Inherits MDT.GUI.MDTSiteForm

#Region "Member Variables"

    ''' <summary>Locally held settings</summary>
    Protected WithEvents mySettings As WNTRSettings

#End Region ' Member Variables

#Region "Handlers"

#Region "Overrides"

    ''' <summary>
    ''' Gives a wizard a tester bound to the given settings; no form instance is needed.
    ''' </summary>
    Public Shared Function CreateDataTester(forSets As WNTRSettings) As IWizardGridEntryTester
        Return New MyDataTester(forSets)
    End Function

    ''' <summary>
    ''' Threads the log returned by the base call through the rule panels and then the individual
    ''' fields, so all findings gather in one log that is returned.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateAllRuleErrorIndicators(errLog)
        UpdateFieldErrorIndicators(errLog)
        Return errLog
    End Function

#End Region ' Overrides

#Region "Extensions"

#Region "General Form GUI"

#Region "Form Stuff"

    ''' <summary>
    ''' Requires mySettings to be non-Nothing, because LoadAllRulePanels and
    ''' ManageDeleteAllRulesButton read its Rules at once.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        LoadAllRulePanels()

        ' Records the starting scrollbar state so panRules_ClientSizeChanged can detect when it
        ' changes from visible to hidden.
        _vScrollVis = panRules.VerticalScroll.Visible

        ' Sets the 10 ms delay before the deferred repaint started by panRules_ClientSizeChanged.
        tmrInvalidate.Interval = 10

        ManageDeleteAllRulesButton()

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridWaterNets, True, True)
        RebindWaterNetworkGrid() 'Needs the grid properties initialized
        ' Created here and closed in OnFormClosed.
        _notesBinder = New FlexGridNoteEditorTie(gridWaterNets, "Notes")

        ' The same fourteen boxes get the shared KeyUp, Validated and Parse handlers below; a new
        ' numeric box needs an entry in all three lists. The check box gets none of them.
        AddHandler txtViscosity.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMinPress.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtReqPress.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtSpecGrav.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtTrials.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtDampLimit.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtAccuracy.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtChkFrequency.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtHeadError.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtDemMult.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtPressExp.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtFlowChng.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtEmitExp.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMaxChecks.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

        AddHandler txtViscosity.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMinPress.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtReqPress.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtSpecGrav.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtTrials.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtDampLimit.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtAccuracy.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtChkFrequency.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtHeadError.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtDemMult.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtPressExp.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtFlowChng.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtEmitExp.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMaxChecks.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        ' Each box's Text binding must already exist at this point, since DataBindings("Text")
        ' returns Nothing for a missing binding and the AddHandler would then throw.
        AddHandler txtViscosity.DataBindings("Text").Parse, AddressOf viscosityBinding_Parse
        AddHandler txtMinPress.DataBindings("Text").Parse, AddressOf minPressBinding_Parse
        AddHandler txtReqPress.DataBindings("Text").Parse, AddressOf reqPressBinding_Parse
        AddHandler txtSpecGrav.DataBindings("Text").Parse, AddressOf specGravBinding_Parse
        AddHandler txtTrials.DataBindings("Text").Parse, AddressOf trialsBinding_Parse
        AddHandler txtDampLimit.DataBindings("Text").Parse, AddressOf dampLimitBinding_Parse
        AddHandler txtAccuracy.DataBindings("Text").Parse, AddressOf accuracyBinding_Parse
        AddHandler txtChkFrequency.DataBindings("Text").Parse, AddressOf chkFrequencyBinding_Parse
        AddHandler txtHeadError.DataBindings("Text").Parse, AddressOf headErrorBinding_Parse
        AddHandler txtDemMult.DataBindings("Text").Parse, AddressOf demMultBinding_Parse
        AddHandler txtPressExp.DataBindings("Text").Parse, AddressOf pressExpBinding_Parse
        AddHandler txtFlowChng.DataBindings("Text").Parse, AddressOf flowChngBinding_Parse
        AddHandler txtEmitExp.DataBindings("Text").Parse, AddressOf emitExpBinding_Parse
        AddHandler txtMaxChecks.DataBindings("Text").Parse, AddressOf maxChecksBinding_Parse

        ' The combo items are the raw enum values; the Format handlers replace only their
        ' displayed text.
        comboHeadlossModel.DataSource() = [Enum].GetValues(GetType(WNTRSettings.HeadlossModelEnum))
        comboDemandModel.DataSource() = [Enum].GetValues(GetType(WNTRSettings.DemandModelEnum))
        ' Sets the tooltips once now; after this, the ChangedHeadlossModel and ChangedDemandModel
        ' handlers refresh them.
        RefreshHeadlossModelComboTooltip()
        RefreshDemandModelComboTooltip()

        'Set up site tooltips:
        toolTip.SetToolTip(txtDampLimit, WNTRSettings.DampingLimitDescription)
        toolTip.SetToolTip(txtMinPress, WNTRSettings.MinimumPressureDescription)
        toolTip.SetToolTip(txtReqPress, WNTRSettings.RequiredPressureDescription)
        toolTip.SetToolTip(txtSpecGrav, WNTRSettings.SpecificGravityDescription)
        toolTip.SetToolTip(txtTrials, WNTRSettings.TrialsDescription)
        toolTip.SetToolTip(txtViscosity, WNTRSettings.ViscosityDescription)
        toolTip.SetToolTip(ckbEmitterBackflow, WNTRSettings.EmitterBackflowDescription)
        toolTip.SetToolTip(txtAccuracy, WNTRSettings.AccuracyDescription)
        toolTip.SetToolTip(txtChkFrequency, WNTRSettings.CheckFrequencyDescription)
        toolTip.SetToolTip(txtHeadError, WNTRSettings.HeadErrorDescription)
        toolTip.SetToolTip(txtDemMult, WNTRSettings.DemandMultiplierDescription)
        toolTip.SetToolTip(txtPressExp, WNTRSettings.PressureExponentDescription)
        toolTip.SetToolTip(txtFlowChng, WNTRSettings.FlowChangeDescription)
        toolTip.SetToolTip(txtEmitExp, WNTRSettings.EmitterExponentDescription)
        toolTip.SetToolTip(txtMaxChecks, WNTRSettings.MaximumChecksDescription)

        ' Assigned last, once the combo lists and the Parse handlers are in place, so the first
        ' values pushed into the controls meet controls that are ready for them.
        WNTRSettingsBindingSource.DataSource = mySettings
    End Sub

    ''' <summary>
    ''' Unhooks before mySettings is cleared, because RemoveSettingsHandlers returns early on
    ''' Nothing; if the order were reversed, the form would stay subscribed to the settings.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        RemoveSettingsHandlers()

        MyBase.OnFormClosed(e)

        ' Because the field is WithEvents, clearing it also detaches every Handles mySettings.*
        ' handler.
        mySettings = Nothing
        _notesBinder.Close()
    End Sub

    ''' <summary>
    ''' Each Check* result is shown on its control by SetError, and what SetError returns is merged
    ''' into the log as a one-element array. This covers the fourteen text boxes and the emitter
    ''' backflow check box.
    ''' </summary>
    Protected Overridable Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge({SetError(txtViscosity, mySettings.CheckViscosity())})
        errLog.Merge({SetError(txtMinPress, mySettings.CheckMinimumPressure())})
        errLog.Merge({SetError(txtReqPress, mySettings.CheckRequiredPressure())})
        errLog.Merge({SetError(txtSpecGrav, mySettings.CheckSpecificGravity())})
        errLog.Merge({SetError(txtTrials, mySettings.CheckTrials())})
        errLog.Merge({SetError(ckbEmitterBackflow, mySettings.CheckEmitterBackflow())})
        errLog.Merge({SetError(txtDampLimit, mySettings.CheckDampingLimit())})
        errLog.Merge({SetError(txtAccuracy, mySettings.CheckAccuracy())})
        errLog.Merge({SetError(txtChkFrequency, mySettings.CheckCheckFrequency())})
        errLog.Merge({SetError(txtHeadError, mySettings.CheckHeadError())})
        errLog.Merge({SetError(txtDemMult, mySettings.CheckDemandMultiplier())})
        errLog.Merge({SetError(txtPressExp, mySettings.CheckPressureExponent())})
        errLog.Merge({SetError(txtFlowChng, mySettings.CheckFlowChange())})
        errLog.Merge({SetError(txtEmitExp, mySettings.CheckEmitterExponent())})
        errLog.Merge({SetError(txtMaxChecks, mySettings.CheckMaximumChecks())})

        Return errLog
    End Function

    ''' <summary>
    ''' Links the settings' affiliated value events to this form. It is called through
    ''' AddSiteHandlers and does nothing while no settings are held.
    ''' </summary>
    Protected Overridable Sub AddSettingsHandlers()
        If mySettings Is Nothing Then Return
        UtilFuncs.AddAllAffiliatedValueEvents(mySettings, Me)
    End Sub

    Protected Overridable Sub RemoveSettingsHandlers()
        If mySettings Is Nothing Then Return
        UtilFuncs.RemoveAllAffiliatedValueEvents(mySettings, Me)
    End Sub

    ''' <summary>
    ''' Extends the base so the settings handlers are added and removed together with the site
    ''' handlers.
    ''' </summary>
    Protected Overrides Sub AddSiteHandlers()
        MyBase.AddSiteHandlers()
        AddSettingsHandlers()
    End Sub

    Protected Overrides Sub RemoveSiteHandlers()
        MyBase.RemoveSiteHandlers()
        RemoveSettingsHandlers()
    End Sub

#End Region ' Form Stuff

#Region "Water Networks"
    Private Sub RebindWaterNetworkGrid()
    End Sub

#End Region ' Water Networks

#End Region ' General Form GUI

#Region "Headloss Model"

    ''' <summary>
    ''' Looks up the Description of the DescriptionAttribute on the current DemandModel member. With
    ''' no settings, the tooltip is set to Nothing.
    ''' </summary>
    Private Sub RefreshDemandModelComboTooltip()
        Dim strTooltip As String = Nothing
        If mySettings IsNot Nothing Then strTooltip = GetEnumAttributeValue(Of WNTRSettings.DemandModelEnum,
                                                                            DescriptionAttribute)(
                                                                                mySettings.DemandModel,
                                                                                NameOf(DescriptionAttribute.Description))
        toolTip.SetToolTip(comboDemandModel, strTooltip)
    End Sub

    ''' <summary>
    ''' Same as RefreshDemandModelComboTooltip, but for HeadlossModel and its combo.
    ''' </summary>
    Private Sub RefreshHeadlossModelComboTooltip()
        Dim strTooltip As String = Nothing
        If mySettings IsNot Nothing Then strTooltip = GetEnumAttributeValue(Of WNTRSettings.HeadlossModelEnum,
                                                                            DescriptionAttribute)(
                                                                                mySettings.HeadlossModel,
                                                                                NameOf(DescriptionAttribute.Description))
        toolTip.SetToolTip(comboHeadlossModel, strTooltip)
    End Sub

    ''' <summary>
    ''' Shows each enum value by its "Name" display value rather than its identifier.
    ''' </summary>
    Private Sub comboHeadlossModel_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboHeadlossModel.Format
        e.Value = GetEnumDisplayValue(CType(e.Value, WNTRSettings.HeadlossModelEnum), "Name")
    End Sub

    ''' <summary>
    ''' Writes the choice through at once instead of waiting for validation, so the settings raise
    ''' ChangedHeadlossModel and the tooltip follows the selection straight away.
    ''' </summary>
    Private Sub comboHeadlossModel_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboHeadlossModel.SelectedValueChanged
        comboHeadlossModel.DataBindings("SelectedItem").WriteValue()
    End Sub

    Private Sub comboDemandModel_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboDemandModel.Format
        e.Value = GetEnumDisplayValue(CType(e.Value, WNTRSettings.DemandModelEnum), "Name")
    End Sub

    ''' <summary>
    ''' Same immediate write-through as the headloss combo, which triggers the ChangedDemandModel
    ''' tooltip refresh.
    ''' </summary>
    Private Sub comboDemandModel_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboDemandModel.SelectedValueChanged
        comboDemandModel.DataBindings("SelectedItem").WriteValue()
    End Sub
#End Region ' Headloss Model

#Region "Rules"

    ''' <summary>
    ''' panRules also holds splitters; TryCast skips them so only rule panels add to the log.
    ''' </summary>
    Private Sub UpdateAllRuleErrorIndicators(errLog As Log)
        For Each ctl As Object In panRules.Controls
            Dim R As ucDefineWNTRControlRule = TryCast(ctl, ucDefineWNTRControlRule)
            If R IsNot Nothing Then R.UpdateAllErrorIndicators(errLog)
        Next
    End Sub

    ''' <summary>
    ''' Builds every panel collapsed and without touching the others. Each call still runs
    ''' ReorderRulePanels, which stops at the first rule that has no panel yet, so only the rules
    ''' loaded so far get ordered.
    ''' </summary>
    Private Sub LoadAllRulePanels()
        panRules.Controls.Clear()
        For Each C As WaterRule In mySettings.Rules
            ' ReSharper disable once ObjectCreationAsStatement
            AddRuleControlPanel(C, True, False)
        Next
    End Sub

    ''' <summary>
    ''' Handler for the click event of <see cref="tsbAddRule"/>.
    ''' </summary>
    ''' <param name="sender">The object that raised this event.</param>
    ''' <param name="e">Event arguments for this event.</param>
    Private Sub tsbAddRule_Click(sender As Object, e As EventArgs) Handles tsbAddRule.Click
    End Sub

    ''' <summary>
    ''' Marshals the change onto the UI thread with Invoke, which blocks until the panel has been
    ''' added.
    ''' </summary>
    Private Sub mySettings_AddedRule(sender As WNTRSettings, args As ModifiedListWithUndoEventArgs(Of WaterRule)) Handles mySettings.AddedRule
        Invoke(Sub() OnAddedRule(args))
    End Sub

    ''' <summary>
    ''' A newly added rule gets an expanded panel and collapses the others. Its undo pack goes onto
    ''' this form's UndoStack.
    ''' </summary>
    Private Sub OnAddedRule(args As ModifiedListWithUndoEventArgs(Of WaterRule))
        AddRuleControlPanel(args.Item)
        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
        ManageDeleteAllRulesButton()
    End Sub

    ''' <summary>
    ''' Each rule is shown as a panel plus a splitter, both docked Top. Tag links each to the other,
    ''' so removal can find the splitter and a splitter move can find the panel. WinForms docks in
    ''' reverse z-order, so bringing a control to the front places it below the ones already docked.
    ''' </summary>
    Private Function AddRuleControlPanel(forRule As WaterRule, Optional collapsed As Boolean = False, Optional collapseOthers As Boolean = True) As ucDefineWNTRControlRule
        If collapseOthers Then
            For Each ctl As Object In panRules.Controls
                Dim C As ucDefineWNTRControlRule = TryCast(ctl, ucDefineWNTRControlRule)
                If C IsNot Nothing Then C.Collapsed = True
            Next
        End If
        Dim p As New ucDefineWNTRControlRule(forRule) With {
                .Dock = DockStyle.Top,
                .toolTip = toolTip
                }

        panRules.Controls.Add(p)
        ' Brought to the front so the new panel docks below the existing pairs. Its splitter
        ' follows it and docks just beneath it.
        p.BringToFront()

        Dim s As New Splitter With {
                .Width = 10,
                .Dock = DockStyle.Top,
                .BorderStyle = BorderStyle.FixedSingle,
                .BackColor = Drawing.SystemColors.Control
                }

        panRules.Controls.Add(s)

        AddHandler s.SplitterMoved, AddressOf splitter_SplitterMoved
        s.BringToFront()

        s.Tag = p
        p.Tag = s

        p.Collapsed = collapsed

        ' Deletion only asks the settings to remove the rule; the panel disappears later, when
        ' RemovedRule fires.
        AddHandler p.DeleteRuleRequested, AddressOf OnDeleteRule

        ' Puts the whole stack back into the order of mySettings.Rules after the new pair was
        ' placed at the bottom.
        ReorderRulePanels()

        Return p
    End Function

    ''' <summary>
    ''' Repaints the panel tied to the moved splitter. A sender that is not a Splitter, or a
    ''' splitter with no panel in its Tag, is ignored.
    ''' </summary>
    Private Sub splitter_SplitterMoved(sender As Object, args As EventArgs)
        Dim U As ucDefineWNTRControlRule = TryCast(TryCast(sender, Splitter)?.Tag, ucDefineWNTRControlRule)
        U?.Invalidate()
    End Sub

    ''' <summary>
    ''' Changes only the model. The GUI and undo work happen in OnRemovedRule once the settings
    ''' raise RemovedRule.
    ''' </summary>
    Private Sub OnDeleteRule(sender As ucDefineWNTRControlRule, args As SingleValueEventArgs(Of WaterRule))
        mySettings.Rules.Remove(args.Value)
    End Sub

    Private Sub mySettings_RemovedRule(sender As WNTRSettings, args As ModifiedListWithUndoEventArgs(Of WaterRule)) Handles mySettings.RemovedRule
        Invoke(Sub() OnRemovedRule(args))
    End Sub

    ''' <summary>
    ''' Finds the panel by rule reference and removes and disposes both it and its paired splitter.
    ''' The undo pack is pushed and the button updated even when no panel is found.
    ''' </summary>
    Private Sub OnRemovedRule(args As ModifiedListWithUndoEventArgs(Of WaterRule))
        Dim P As ucDefineWNTRControlRule = FindPanel(args.Item)
        If P IsNot Nothing Then
            Dim S As Splitter = TryCast(P.Tag, Splitter)
            panRules.Controls.Remove(P)
            P.Dispose()
            If S IsNot Nothing Then panRules.Controls.Remove(S)
            S?.Dispose()
        End If

        Me(False, True, True, True) = True
        UndoStack.Push(args.UndoPack)
        ManageDeleteAllRulesButton()
    End Sub

    ''' <summary>
    ''' Keeps Clear All enabled only while at least one rule exists. It is called after load, add
    ''' and remove.
    ''' </summary>
    Private Sub ManageDeleteAllRulesButton()
        tsbClearRules.Enabled = mySettings.Rules.Count > 0
    End Sub

    ''' <summary>
    ''' With no rules, it returns at once. The confirmation, which lists every rule, appears only
    ''' when the manager's WillShow allows it, and CANCEL aborts. The clear is recorded as one undo
    ''' pack.
    ''' </summary>
    Private Sub tsbClearRules_Click(sender As Object, e As EventArgs) Handles tsbClearRules.Click
        If mySettings.Rules.Count <= 0 Then Return
        If MMVerifyClearRules.WillShow Then
            MMVerifyClearRules.Show(MakeRuleRemoveAllLog())
            If MMVerifyClearRules.LastResponse = GraphicalMessageManager.OperationResult.CANCEL Then Return
        End If
        mySettings.Rules.Clear(New UndoPack("Remove all water network rules."))
    End Sub

    ''' <summary>
    ''' Writes one information entry per rule in the form "StringID: rule text", in list order.
    ''' </summary>
    Private Function MakeRuleRemoveAllLog() As Log
        Dim ret As New Log()
        For Each C As WaterRule In mySettings.Rules
            ret.AddInformation(C.StringID & ": " & C.ToRuleString(), Nothing)
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Walks the rules in list order, bringing each panel and then its splitter to the front. For
    ''' rules A, B, the result from top to bottom is A, A's splitter, B, B's splitter. It returns at
    ''' the first rule with no panel and leaves the later panels as they are.
    ''' </summary>
    Private Sub ReorderRulePanels()
        For Each rule As WaterRule In mySettings.Rules
            Dim panel As ucDefineWNTRControlRule = FindPanel(rule)
            If panel Is Nothing Then Return
            Dim S As Splitter = TryCast(panel.Tag, Splitter)
            panel.BringToFront()
            S?.BringToFront()
        Next
    End Sub

    ''' <summary>
    ''' Matches by reference on Rule, not by equality; it returns Nothing when no panel shows the
    ''' rule.
    ''' </summary>
    Private Function FindPanel(forRule As WaterRule) As ucDefineWNTRControlRule
        For Each ctl As Object In panRules.Controls
            Dim C As ucDefineWNTRControlRule = TryCast(ctl, ucDefineWNTRControlRule)
            If C IsNot Nothing AndAlso C.Rule Is forRule Then Return C
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only the visual order changes; no panels are created or disposed.
    ''' </summary>
    Private Sub mySettings_MovedRule(sender As WNTRSettings, args As MovedListItemWithUndoEventArgs(Of WaterRule)) Handles mySettings.MovedRule
        ReorderRulePanels()
    End Sub

    Private Sub tsbExpandAll_Click(sender As Object, e As EventArgs) Handles tsbExpandAll.Click
        SetAllCollapsed(False)
    End Sub

    Private Sub tsbCollapseAll_Click(sender As Object, e As EventArgs) Handles tsbCollapseAll.Click
        SetAllCollapsed(True)
    End Sub

    ''' <summary>
    ''' Skips the splitters and sets every rule panel to the same collapsed state.
    ''' </summary>
    Private Sub SetAllCollapsed(collapsed As Boolean)
        For Each ctl As Object In panRules.Controls
            Dim C As ucDefineWNTRControlRule = TryCast(ctl, ucDefineWNTRControlRule)
            If C IsNot Nothing Then C.Collapsed = collapsed
        Next
    End Sub

    ''' <summary>
    ''' Starts the timer only when the vertical scrollbar goes from visible to hidden. The scrollbar
    ''' appearing, or no change in it, sets off no repaint.
    ''' </summary>
    Private Sub panRules_ClientSizeChanged(sender As Object, e As EventArgs) Handles panRules.ClientSizeChanged
        Dim curr As Boolean = panRules.VerticalScroll.Visible
        Dim old As Boolean = _vScrollVis
        _vScrollVis = curr
        If old <> curr AndAlso Not curr Then tmrInvalidate.Start()
    End Sub

    ''' <summary>
    ''' Repaints the form and all its children once, then stops, so each start gives a single
    ''' delayed repaint.
    ''' </summary>
    Private Sub tmrInvalidate_Tick(sender As Object, e As EventArgs) Handles tmrInvalidate.Tick
        Invalidate(True)
        tmrInvalidate.Stop()
    End Sub

    ''' <summary>
    ''' Keeps the headloss tooltip matched to the current model, including changes made outside the
    ''' combo.
    ''' </summary>
    Private Sub mySettings_ChangedHeadlossModel(sender As WNTRSettings, args As ModifiedValueWithUndoEventArgs(Of WNTRSettings.HeadlossModelEnum)) Handles mySettings.ChangedHeadlossModel
        RefreshHeadlossModelComboTooltip()
    End Sub

    Private Sub mySettings_ChangedDemandModel(sender As WNTRSettings, args As ModifiedValueWithUndoEventArgs(Of WNTRSettings.DemandModelEnum)) Handles mySettings.ChangedDemandModel
        RefreshDemandModelComboTooltip()
    End Sub

    ''' <summary>
    ''' Each Parse handler passes a field label, the ConvertEventArgs and the field's current value
    ''' to a shared helper. The helper is chosen by the field's kind: unsigned real, positive real,
    ''' positive integer, or real with a lower bound.
    ''' </summary>
    Private Sub viscosityBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("viscosity", e, mySettings.Viscosity)

    End Sub

    Private Sub minPressBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("minimum pressure", e, mySettings.MinimumPressure)

    End Sub

    Private Sub reqPressBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Unlike minimum pressure, which uses the unsigned-real helper, required pressure is
        ' parsed with an explicit lower bound of 0.1.
        lowerBoundedRealBinding_Parse("required pressure", e, 0.1, mySettings.RequiredPressure)

    End Sub

    Private Sub specGravBinding_Parse(sender As Object, e As ConvertEventArgs)
        positiveRealBinding_Parse("specific gravity", e, mySettings.SpecificGravity)

    End Sub

    Private Sub trialsBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Trials, check frequency and maximum checks are the three fields parsed as positive
        ' integers.
        positiveIntegerBinding_Parse("trials", e, mySettings.Trials)

    End Sub

    Private Sub dampLimitBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("damping limit", e, mySettings.DampingLimit)

    End Sub

    Private Sub accuracyBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("accuracy", e, mySettings.Accuracy)

    End Sub

    Private Sub chkFrequencyBinding_Parse(sender As Object, e As ConvertEventArgs)
        positiveIntegerBinding_Parse("check frequency", e, mySettings.CheckFrequency)

    End Sub

    Private Sub headErrorBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("head error", e, mySettings.HeadError)

    End Sub

    Private Sub demMultBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("demand multiplier", e, mySettings.DemandMultiplier)

    End Sub

    Private Sub pressExpBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("pressure exponent", e, mySettings.PressureExponent)

    End Sub

    Private Sub flowChngBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("flow change", e, mySettings.FlowChange)

    End Sub

    Private Sub emitExpBinding_Parse(sender As Object, e As ConvertEventArgs)
        uRealBinding_Parse("emitter exponent", e, mySettings.EmitterExponent)

    End Sub

    Private Sub maxChecksBinding_Parse(sender As Object, e As ConvertEventArgs)
        positiveIntegerBinding_Parse("maximum checks", e, mySettings.MaximumChecks)

    End Sub
#End Region ' Rules

#End Region ' Extensions

#End Region 'Handlers

#Region "Types"

    ''' <summary>
    ''' Lets the wizard tree test the settings. The TestEntry overload that takes a manager runs the
    ''' usability check, and the one without it runs the to-do scan. The shared functions do the
    ''' work, so they can also be called without an instance.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester

        Private ReadOnly _settings As WNTRSettings

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _settings)
        End Function

        Public Shared Function ErrorTest(entry As WizardTreeEntry, settings As WNTRSettings) As Log
            ' The entry argument is not used; the result is only what VerifyUsability returns when
            ' passed Nothing.
            Return settings.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _settings)
        End Function

        ''' <summary>
        ''' Checks each rule's notes for to-dos and tags each rule's log with a navigation target
        ''' built from its index under the key "gridRuleProps" before merging. The third rule, for
        ''' example, gets index 2. With no rules, it returns an empty log.
        ''' </summary>
        Public Shared Function TaskTest(entry As WizardTreeEntry, settings As WNTRSettings) As Log
            Dim ret As New Log()
            Dim rules As IKeyedCollectionWithUndo(Of Guid, WaterRule) = settings.Rules
            For i As Int32 = 0 To rules.Count - 1
                Dim curRuleLog As Log = rules(i).CheckEntityNotesForToDos(Nothing, True)
                Dim p As UtilFuncs.BasicNavigation = New UtilFuncs.C1FlexGridRowColNavigation(i, Nothing, 0)
                DataTester.UpdateUserData(curRuleLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridRuleProps", p))
                ret.Merge(curRuleLog)
            Next
            Return ret
        End Function

        Public Sub New(settings As WNTRSettings)
            _settings = settings
        End Sub
    End Class

#End Region ' Types

#Region "Dialog Design"

#Region "Constructors"

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Assigning the WithEvents field after InitializeComponent also attaches the Handles
    ''' mySettings.* handlers.
    ''' </summary>
    Public Sub New(settings As WNTRSettings)
        MyBase.New()
        InitializeComponent()
        Me.mySettings = settings
    End Sub

    Public Sub New(s As Site)
        Me.New()
    End Sub

    ''' <summary>
    ''' Passes the site to the base and keeps the settings that OnLoad depends on.
    ''' </summary>
    Public Sub New(s As Site, settings As WNTRSettings)
        MyBase.New(s)
        InitializeComponent()
        Me.mySettings = settings
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)
        InitializeComponent()
    End Sub

    Public Sub New(s As Site, parent As Form)
        Me.New()
    End Sub

    Public Sub New(s As Site, settings As WNTRSettings, parent As Form)
        MyBase.New(s, parent)
        InitializeComponent()
        Me.mySettings = settings
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        Me.New()
    End Sub

    Public Sub New(settings As WNTRSettings, parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
        Me.mySettings = settings
    End Sub

    Public Sub New(s As Site, parent As Form, utils As SubformUtilities)
        Me.New()
    End Sub

    Public Sub New(s As Site, settings As WNTRSettings, parent As Form, utils As SubformUtilities)
        MyBase.New(s, parent, utils)
        InitializeComponent()
        Me.mySettings = settings
    End Sub

#End Region ' Constructors

#End Region ' Dialog Design

#Region "Variables"

    Private ReadOnly _propDescs As New Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, IReadOnlyDictionary(Of String, String))(4)

#End Region ' Variables

#Region "Message Managers"
    ''' <summary>
    ''' A Shared instance, so every open form of this type uses the same manager, including its
    ''' WillShow state and LastResponse.
    ''' </summary>
    Protected Shared ReadOnly MMVerifyClearRules As New LogMessageManager(PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(600, 400), Nothing, "Are you certain you would like to delete all rules from the model?", String.Empty, -1, True, False, "Clear All Rules?")
#End Region ' Message Managers

#Region "Constants"
    Private Shared ReadOnly EMPTY_WN_SRC As New UIDObservableKeyedBindingList(Of DRANONO.Model)()

    ''' <summary>
    ''' Dictionary of property descriptions.
    ''' </summary>
    Private Shared ReadOnly WN_PROP_DESC As IDictionary(Of String, String)

#End Region 'Constants

#Region "Properties"

    ''' <summary>
    ''' WithEvents so tmrInvalidate_Tick is attached; it runs as a one-shot delay started by
    ''' panRules_ClientSizeChanged.
    ''' </summary>
    Private WithEvents tmrInvalidate As New Timer
    ''' <summary>
    ''' Holds the last seen visibility of panRules' vertical scrollbar; it is set in OnLoad and
    ''' updated on each client size change.
    ''' </summary>
    Private _vScrollVis As Boolean = False
    ''' <summary>
    ''' Links gridWaterNets' "Notes" column to a note editor; it is created in OnLoad and closed in
    ''' OnFormClosed.
    ''' </summary>
    Private _notesBinder As FlexGridNoteEditorTie
#End Region ' Properties

End Class
