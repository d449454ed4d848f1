' Edits, in bulk, the necessitation and obviation suboption dependencies of the models checked in
' the model grid, and the terms inside those dependencies. Each kind has a dependency grid and a
' term grid. Their rows are proxies that group equal entities from several sources, built as an
' intersection (groups found in every source) or a union, with equality judged on a per-tag set of
' property names. Model events, radio buttons, check boxes and selection changes only flag a tag
' through NeedsProxyReload; ReloadProxies, an override called by the base form, rebuilds the grid
' for that tag, and a dependency rebuild in turn flags its term grid. Add and delete buttons
' change every entity behind the selected rows inside one undo pack, which goes onto the form's
' undo stack.
Imports System.ComponentModel

Imports DRANONO
Imports DRANONO.GUI.Controls
Imports C1.Win.C1FlexGrid
Imports C1Common
Imports C1Common.FlexGrid
Imports C1.Win.C1SplitContainer

Imports Common
Imports Common.Collections
Imports Common.Application.GUI
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Wizard.GUI
Imports Common.Events
Imports System.ComponentModel.DataAnnotations
Imports System.Windows.Forms
Imports DRANONO.GUI.Controls.UtilFuncs

Public Class frmEditSOSModelSuboptionDependencies : Inherits frmBulkModelEditBase

    ''' <summary>
    ''' Factory for the tester that validates the whole system of systems; GetSOSDataTester hands
    ''' out the same kind of tester.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    ''' <summary>
    ''' The Test overloads also serve as row validators: UpdateRowErrorIndicators passes them by
    ''' AddressOf, and the overload that gets bound is the one whose parameter matches each grid's
    ''' row item type.
    ''' </summary>
    Private Class MySOSDataTester : Inherits SOSDataTester
        ''' <summary>
        ''' Ignores the tree entry and manager and validates the tester's whole SystemOfSystems.
        ''' </summary>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return Test(SystemOfSystems)
        End Function

        ''' <summary>
        ''' Merges each model's log into one result; with no models the result has no entries.
        ''' </summary>
        Public Shared Function Test(sos As SystemOfSystems) As Log
            Dim ret As New Log()
            For Each m As Model In sos.Models
                ret.Merge(Test(m))
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Returns a fresh log with nothing added, so the model rows in gridModels get no row
        ''' errors from this form.
        ''' </summary>
        Public Shared Function Test(m As Model) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Calls VerifyUsability with Nothing as its argument; the log it returns becomes the error
        ''' source for that dependency row in UpdateRowErrorIndicators.
        ''' </summary>
        Public Shared Function Test(sodProxy As ModelSuboptionDependencyProxy) As Log
            Return sodProxy.VerifyUsability(Nothing)
        End Function

        Public Shared Function Test(termProxy As SuboptionDependencyTermProxy) As Log
            Return termProxy.VerifyUsability(Nothing)
        End Function

        Public Sub New(sos As SystemOfSystems)
            MyBase.New(sos)
        End Sub
    End Class

    Public Overrides Function GetSOSDataTester(sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Runs the base checks first and autosizes the fixed columns of gridModels, then adds the
    ''' per-row errors of all five grids to the same log.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridModels)

        Return UpdateRowErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Clears row errors in the same five grids that UpdateRowErrorIndicators fills, so no marker
    ''' from an earlier check survives.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridModels, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNecDeps, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridNecDepTerms, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridObvDeps, True, False)
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridObvDepTerms, True, False)
    End Sub

    ''' <summary>
    ''' Grid setup runs after the base OnLoad. Button states are set at the end so they match
    ''' whatever selection the grids hold once set up.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        DefaultInitializeGrid(gridNecDeps, True, True)
        DefaultInitializeGrid(gridObvDeps, True, True)
        DefaultInitializeGrid(gridNecDepTerms, True, True)
        DefaultInitializeGrid(gridObvDepTerms, True, True)

        ' The dependency grids get the base model-highlighting mouse handlers. The term grids get
        ' only the notes handler, because their mouse moves highlight dependency rows instead (see
        ' gridDepTerms_MouseMove).
        AddHandler gridNecDeps.MouseMove, AddressOf proxyGrid_MouseMove_SelectModels(Of ModelSuboptionDependency)
        AddHandler gridObvDeps.MouseMove, AddressOf proxyGrid_MouseMove_SelectModels(Of ModelSuboptionDependency)

        AddHandler gridNecDeps.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectModels
        AddHandler gridObvDeps.MouseLeave, AddressOf proxyGrid_MouseLeave_DeselectModels

        AddHandler gridNecDeps.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of ModelSuboptionDependency)
        AddHandler gridObvDeps.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of ModelSuboptionDependency)
        AddHandler gridNecDepTerms.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of SuboptionDependencyTerm)
        AddHandler gridObvDepTerms.CellButtonClick, AddressOf proxyGrid_CellButtonClick_EditNotes(Of SuboptionDependencyTerm)

        ' Only the two dependency grids have a Notes column styled here.
        gridNecDeps.Cols("Notes").Style = gridNecDeps.Styles("NotesStyle")
        gridObvDeps.Cols("Notes").Style = gridObvDeps.Styles("NotesStyle")

        AddColumnHeaderChecks(gridNecDeps, CheckEnum.Unchecked)
        AddColumnHeaderChecks(gridObvDeps, CheckEnum.Unchecked)
        AddColumnHeaderChecks(gridNecDepTerms, CheckEnum.Unchecked)
        AddColumnHeaderChecks(gridObvDepTerms, CheckEnum.Unchecked)

        ' Both dependency grids take their EvaluationMode and Stiffness choices from the combo
        ' strings on ResponseFunctionProxy.
        gridNecDeps.Cols("EvaluationMode").ComboList = ResponseFunctionProxy(Of ModelSuboptionDependency).EVAL_MODE_COMBO_STR
        gridObvDeps.Cols("EvaluationMode").ComboList = ResponseFunctionProxy(Of ModelSuboptionDependency).EVAL_MODE_COMBO_STR


        gridNecDeps.Cols("Stiffness").ComboList = ResponseFunctionProxy(Of ModelSuboptionDependency).LIMIT_STIFF_COMBO_STR
        gridObvDeps.Cols("Stiffness").ComboList = ResponseFunctionProxy(Of ModelSuboptionDependency).LIMIT_STIFF_COMBO_STR

        ' Links each tag to its grid; NeedsProxyReload and ReloadProxies are keyed on these tags.
        RegisterProxyTag(NEC_DEP_TAG, True, gridNecDeps)
        RegisterProxyTag(OBV_DEP_TAG, True, gridObvDeps)

        RegisterProxyTag(NEC_DEP_TERMS_TAG, True, gridNecDepTerms)
        RegisterProxyTag(OBV_DEP_TERMS_TAG, True, gridObvDepTerms)

        ' Header merging lets the several element columns, which RebuildElementCols gives the same
        ' caption, appear under one header.
        gridNecDepTerms.Rows(0).AllowMerging = True
        gridObvDepTerms.Rows(0).AllowMerging = True

        ' Sets every add and delete button from the current selection; the Enabled state each
        ' Manage function returns is not used here.
        ManageDeleteNecDepsButton()
        ManageDeleteObvDepsButton()
        ManageAddNecTermsButton()
        ManageAddObvTermsButton()
        ManageDeleteNecTermsButton
        ManageDeleteObvTermsButton()
    End Sub

    ''' <summary>
    ''' Once the form has closed, detaches this form's handlers from the dependency proxies still
    ''' bound to the grids.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        RemoveAllSODProxyListeners()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid for the flagged tag, choosing intersection or union from its radio button.
    ''' Term rows derive from the selected dependency rows, so a dependency rebuild also flags the
    ''' matching term tag. A term rebuild resizes the element columns to fit the new rows. Every
    ''' branch ends by requesting a new error check.
    ''' </summary>
    Protected Overrides Sub ReloadProxies(tag As Object)
        If (tag Is NEC_DEP_TAG) Then
            If (rbNecDepIntersection.Checked) Then
                LoadNecDepIntersectionProxies()
            Else
                LoadNecDepUnionProxies()
            End If
            gridNecDeps.AutoSizeCols()

            NeedsProxyReload(NEC_DEP_TERMS_TAG) = True
        ElseIf (tag Is OBV_DEP_TAG) Then
            If (rbObvDepIntersection.Checked) Then
                LoadObvDepIntersectionProxies()
            Else
                LoadObvDepUnionProxies()
            End If
            gridObvDeps.AutoSizeCols()

            NeedsProxyReload(OBV_DEP_TERMS_TAG) = True
        ElseIf (tag Is NEC_DEP_TERMS_TAG) Then
            If (rbNecDepTermsIntersection.Checked) Then
                LoadNecDepTermIntersectionProxies()
            Else
                LoadNecDepTermUnionProxies()
            End If
            gridNecDepTerms.AutoSizeCols()

            RebuildElementCols(gridNecDepTerms)
        ElseIf (tag Is OBV_DEP_TERMS_TAG) Then
            If (rbObvDepTermIntersection.Checked) Then
                LoadObvDepTermIntersectionProxies()
            Else
                LoadObvDepTermUnionProxies()
            End If
            gridObvDepTerms.AutoSizeCols()

            RebuildElementCols(gridObvDepTerms)
        End If
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Returns ALL_TAGS, which holds the two dependency tags. The term tags get flagged by the
    ''' dependency rebuilds and by the selection and check handlers.
    ''' </summary>
    Protected Overrides ReadOnly Property AllProxyTags As Object()
        Get
            Return ALL_TAGS
        End Get
    End Property

    ''' <summary>
    ''' Only models whose UseSuboptionDependencies is set may be selected.
    ''' </summary>
    Protected Overrides Function AllowModelSelection(m As Model) As Boolean
        Return m.UseSuboptionDependencies
    End Function

    ''' <summary>
    ''' The tags are compared by reference (Is) in ReloadProxies and termProxy_PropertyChanged, so
    ''' these exact instances must be passed around; an equal string from elsewhere would match no
    ''' branch.
    ''' </summary>
    Protected Shared ReadOnly NEC_DEP_TAG As Object = "Nec Deps"
    Protected Shared ReadOnly OBV_DEP_TAG As Object = "Obv Deps"
    Protected Shared ReadOnly NEC_DEP_TERMS_TAG As Object = "Nec Deps Terms"
    Protected Shared ReadOnly OBV_DEP_TERMS_TAG As Object = "Obv Deps Terms"
    Protected Shared ReadOnly ALL_TAGS As Object() = {NEC_DEP_TAG, OBV_DEP_TAG}
    ''' <summary>
    ''' Maps each dependency tag to the tag of its term grid; filled in the shared constructor and
    ''' read by sodProxy_PropertyChanged.
    ''' </summary>
    Protected Shared ReadOnly TERM_TAG As IReadOnlyDictionary(Of Object, Object)
    ''' <summary>
    ''' Tooltip text for the dependency grid columns, keyed by column name; filled in the shared
    ''' constructor.
    ''' </summary>
    Private Shared ReadOnly DEP_PROP_DESCS As IReadOnlyDictionary(Of String, String)

    ''' <summary>
    ''' Bound to a grid as soon as its old proxies lose their listeners, so those proxies stop
    ''' showing. The grid stays bound to this list when a loader returns early.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SOD_PROXY_SRC As New BindingList(Of ModelSuboptionDependencyProxy)()
    Private Shared ReadOnly EMPTY_TERM_PROXY_SRC As New BindingList(Of SuboptionDependencyTermProxy)()


    ''' <summary>
    ''' Builds both lookup tables once and exposes them only through read-only dictionary
    ''' interfaces.
    ''' </summary>
    Shared Sub New()
        Dim tmp As New Dictionary(Of Object, Object)(2)
        tmp.Add(NEC_DEP_TAG, NEC_DEP_TERMS_TAG)
        tmp.Add(OBV_DEP_TAG, OBV_DEP_TERMS_TAG)
        TERM_TAG = tmp

        Dim dicTmp As New Dictionary(Of String, String)(7)
        dicTmp.Add("StringID", "The name of the dependency.")
        dicTmp.Add("IsSelected", "Whether or not this dependency is selected for inclusion in the model.")
        dicTmp.Add("TargetSuboption", "The suboption for which a dependency is being defined.")
        dicTmp.Add("TargetOption", "The option to which the target suboption belongs.")
        dicTmp.Add("RelativeImportance", "The importance of the dependency relative to all other responses.")
        dicTmp.Add("Stiffness", "How strictly to enforce compliance for this dependency.")
        dicTmp.Add("Notes", "Any user supplied notes associated with the constraint.")
        DEP_PROP_DESCS = dicTmp
    End Sub

    ''' <summary>
    ''' Selection snapshot taken in BeforeSortGrid and consumed in AfterSortGrid; Nothing outside a
    ''' sort.
    ''' </summary>
    Private _selSODProxies As IReadOnlyCollection(Of ModelSuboptionDependencyProxy)
    ''' <summary>
    ''' Last seen selected rows of each dependency grid. Being Nothing before the first SelChange
    ''' makes that first event count as a change.
    ''' </summary>
    Private _selNecDepRows As IReadOnlyCollection(Of Row) = Nothing
    Private _selObvDepRows As IReadOnlyCollection(Of Row) = Nothing

    ''' <summary>
    ''' Builds only the controls; no system of systems reaches the base form through this
    ''' constructor.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Passes the system, owner form and utilities to the base form before the controls are built.
    ''' </summary>
    Public Sub New(sos As SystemOfSystems, parent As Form, utils As TMOForm.Utilities)
        MyBase.New(sos, parent, utils)
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Covers both dependency grids; term proxies are detached separately by
    ''' RemoveAllTermProxyListeners.
    ''' </summary>
    Protected Sub RemoveAllSODProxyListeners()
        RemoveAllSODProxyListeners(gridNecDeps)
        RemoveAllSODProxyListeners(gridObvDeps)
    End Sub

    ''' <summary>
    ''' Acts only when the grid's DataSource is an enumerable of dependency proxies; for any other
    ''' source, including Nothing, no handler is removed.
    ''' </summary>
    Protected Sub RemoveAllSODProxyListeners(fromGrid As C1FlexGrid)
        Dim proxies As IEnumerable(Of ModelSuboptionDependencyProxy) = TryCast(fromGrid.DataSource, IEnumerable(Of ModelSuboptionDependencyProxy))
        If (proxies IsNot Nothing) Then
            For Each proxy As ModelSuboptionDependencyProxy In proxies
                RemoveSODProxyListeners(proxy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds the base entity listeners plus termProxy_PropertyChanged, which reacts to Elements
    ''' changes; a Nothing proxy is skipped. Every proxy that gets these listeners must later pass
    ''' through RemoveTermProxyListeners.
    ''' </summary>
    Protected Overridable Sub AddTermProxyListeners(proxy As SuboptionDependencyTermProxy)
        If (proxy IsNot Nothing) Then
            MyBase.AddEntityProxyListeners(proxy)
            AddHandler proxy.PropertyChanged, AddressOf termProxy_PropertyChanged
        End If
    End Sub

    Protected Sub RemoveAllTermProxyListeners()
        RemoveAllTermProxyListeners(gridNecDepTerms)
        RemoveAllTermProxyListeners(gridObvDepTerms)
    End Sub

    ''' <summary>
    ''' Acts only when the grid's DataSource is an enumerable of term proxies; any other source
    ''' leaves every handler in place.
    ''' </summary>
    Protected Sub RemoveAllTermProxyListeners(fromGrid As C1FlexGrid)
        Dim proxies As IEnumerable(Of SuboptionDependencyTermProxy) = TryCast(fromGrid.DataSource, IEnumerable(Of SuboptionDependencyTermProxy))
        If (proxies IsNot Nothing) Then
            For Each proxy As SuboptionDependencyTermProxy In proxies
                RemoveTermProxyListeners(proxy)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirror of AddTermProxyListeners. Keep both in step, so a proxy dropped from a grid keeps no
    ''' handler that points at this form.
    ''' </summary>
    Protected Overridable Sub RemoveTermProxyListeners(proxy As SuboptionDependencyTermProxy)
        If (proxy IsNot Nothing) Then
            MyBase.RemoveEntityProxyListeners(proxy)
            RemoveHandler proxy.PropertyChanged, AddressOf termProxy_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Each Partial/Changed pair forwards a dependency proxy's property event to the base handlers,
    ''' naming the property as a string; the pairs differ only in that name and the value type.
    ''' </summary>
    Protected Overridable Sub sodProxy_PartialIsSelectedChange(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), undos As IUndoPack, args As ModifyValueCanceledEventArgs(Of Boolean))
        OnProxyPartialPropertyChange(sender, undos, args, "IsSelected")
    End Sub

    Protected Overridable Sub sodProxy_ChangedIsSelected(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), args As ModifiedValueWithUndoEventArgs(Of Boolean))
        OnProxyPropertyChange(sender, args, "IsSelected")
    End Sub

    Protected Overridable Sub sodProxy_PartialEvaluationModeChange(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), undos As IUndoPack, args As ModifyValueCanceledEventArgs(Of ResponseFunctionProxy(Of ModelSuboptionDependency).EvaluationModeEnum))
        OnProxyPartialPropertyChange(sender, undos, args, "EvaluationMode")
    End Sub

    Protected Overridable Sub sodProxy_ChangedEvaluationMode(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), args As ModifiedValueWithUndoEventArgs(Of ResponseFunctionProxy(Of ModelSuboptionDependency).EvaluationModeEnum))
        OnProxyPropertyChange(sender, args, "EvaluationMode")
    End Sub

    Protected Overridable Sub sodProxy_PartialRelativeImportanceChange(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), undos As IUndoPack, args As ModifyValueCanceledEventArgs(Of Double))
        OnProxyPartialPropertyChange(sender, undos, args, "RelativeImportance")
    End Sub

    Protected Overridable Sub sodProxy_ChangedRelativeImportance(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), args As ModifiedValueWithUndoEventArgs(Of Double))
        OnProxyPropertyChange(sender, args, "RelativeImportance")
    End Sub

    Protected Overridable Sub sodProxy_PartialStiffnessChange(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), undos As IUndoPack, args As ModifyValueCanceledEventArgs(Of ResponseFunctionProxy(Of ModelSuboptionDependency).LimitStiffnessEnum))
        OnProxyPartialPropertyChange(sender, undos, args, "Stiffness")
    End Sub

    Protected Overridable Sub sodProxy_ChangedStiffness(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), args As ModifiedValueWithUndoEventArgs(Of ResponseFunctionProxy(Of ModelSuboptionDependency).LimitStiffnessEnum))
        OnProxyPropertyChange(sender, args, "Stiffness")
    End Sub

    Protected Overridable Sub sodProxy_PartialTargetSuboptionChange(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), undos As IUndoPack, args As ModifyValueCanceledEventArgs(Of String))
        OnProxyPartialPropertyChange(sender, undos, args, "TargetSuboption")
    End Sub

    Protected Overridable Sub sodProxy_ChangedTargetSuboption(sender As ResponseFunctionProxy(Of ModelSuboptionDependency), args As ModifiedValueWithUndoEventArgs(Of String))
        OnProxyPropertyChange(sender, args, "TargetSuboption")
    End Sub

    ''' <summary>
    ''' Subscribes to the necessitation and obviation list events and to the
    ''' UseSuboptionDependencies switch, on top of the base handlers; must remove exactly the
    ''' handlers RemoveModelHandlers takes off.
    ''' </summary>
    Protected Overrides Sub AddModelHandlers(m As Model)
        If (m IsNot Nothing) Then
            MyBase.AddModelHandlers(m)
            AddHandler m.AddedNecessitationSuboptionDependency, AddressOf model_AddedNecessitationSuboptionDependency
            AddHandler m.RemovedNecessitationSuboptionDependency, AddressOf model_RemovedNecessitationSuboptionDependency
            AddHandler m.AddedObviationSuboptionDependency, AddressOf model_AddedObviationSuboptionDependency
            AddHandler m.RemovedObviationSuboptionDependency, AddressOf model_RemovedObviationSuboptionDependency
            AddHandler m.ChangedUseSuboptionDependencies, AddressOf model_ChangedUseSuboptionDependencies
        End If
    End Sub

    Protected Overrides Sub RemoveModelHandlers(m As Model)
        If (m IsNot Nothing) Then
            MyBase.RemoveModelHandlers(m)
            RemoveHandler m.AddedNecessitationSuboptionDependency, AddressOf model_AddedNecessitationSuboptionDependency
            RemoveHandler m.RemovedNecessitationSuboptionDependency, AddressOf model_RemovedNecessitationSuboptionDependency
            RemoveHandler m.AddedObviationSuboptionDependency, AddressOf model_AddedObviationSuboptionDependency
            RemoveHandler m.RemovedObviationSuboptionDependency, AddressOf model_RemovedObviationSuboptionDependency
            RemoveHandler m.ChangedUseSuboptionDependencies, AddressOf model_ChangedUseSuboptionDependencies
        End If
    End Sub

    ''' <summary>
    ''' Runs the rows of each grid through the MySOSDataTester.Test overload for its item type,
    ''' merging every result into errLog; column 0 of each dependency and term grid is resized after
    ''' its errors are set.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        errLog.Merge(UpdateRowErrors(Of Model)(gridModels, AddressOf MySOSDataTester.Test, True, False))
        errLog.Merge(UpdateRowErrors(Of ModelSuboptionDependencyProxy)(gridNecDeps, AddressOf MySOSDataTester.Test, True, False))
        gridNecDeps.AutoSizeCol(0)
        errLog.Merge(UpdateRowErrors(Of ModelSuboptionDependencyProxy)(gridObvDeps, AddressOf MySOSDataTester.Test, True, False))
        gridObvDeps.AutoSizeCol(0)
        errLog.Merge(UpdateRowErrors(Of SuboptionDependencyTermProxy)(gridNecDepTerms, AddressOf MySOSDataTester.Test, True, False))
        gridNecDepTerms.AutoSizeCol(0)
        errLog.Merge(UpdateRowErrors(Of SuboptionDependencyTermProxy)(gridObvDepTerms, AddressOf MySOSDataTester.Test, True, False))
        gridObvDepTerms.AutoSizeCol(0)

        Return errLog
    End Function

    ''' <summary>
    ''' Routes the check box to the shared handler, together with the necessitation term tag.
    ''' </summary>
    Private Sub ckbNecDepTermElems_CheckedChanged(sender As Object, e As EventArgs) Handles ckbNecDepTermElems.CheckedChanged
        ckbDepTermElems_CheckedChanged(ckbNecDepTermElems, NEC_DEP_TERMS_TAG)
    End Sub

    ''' <summary>
    ''' Adds or removes the check box's Tag string in the property-name set held for termTag. That
    ''' is the set the term loaders pass to SpecificPropertyEquals, so it decides which term
    ''' entities share a row, and changing it flags the term grid for a rebuild.
    ''' </summary>
    Private Sub ckbDepTermElems_CheckedChanged(sender As CheckBox, termTag As Object)
        Dim termElemHST = Me(termTag)
        Dim senderTag = sender.Tag
        If (sender.Checked) Then
            If (Not termElemHST.Contains(senderTag.ToString())) Then
                termElemHST.Add(senderTag.ToString())
            End If
        Else
            termElemHST.Remove(senderTag.ToString())
        End If

        NeedsProxyReload(termTag) = True
    End Sub

    ''' <summary>
    ''' A change to a dependency proxy's terms flags the term grid of the same kind, found by
    ''' looking up the proxy's tag in TERM_TAG.
    ''' </summary>
    Private Sub sodProxy_PropertyChanged(sender As Object, args As PropertyChangedEventArgs)
        If (args.PropertyName = "SuboptionTerms") Then
            Dim sodProxy = CType(sender, ModelSuboptionDependencyProxy)
            NeedsProxyReload(TERM_TAG(sodProxy.Tag)) = True
        End If
    End Sub

    ''' <summary>
    ''' When a term's elements change, a rebuild is flagged only if the term tag's property set
    ''' includes the element check box's tag, meaning elements take part in row grouping. The
    ''' element columns are resized in either case, since the longest list may have changed.
    ''' </summary>
    Private Sub termProxy_PropertyChanged(sender As Object, args As PropertyChangedEventArgs)
        Dim termProxy = CType(sender, SuboptionDependencyTermProxy)
        If (args.PropertyName = "Elements") Then
            If (Me(termProxy.Tag).Contains(ckbNecDepTermElems.Tag.ToString())) Then
                NeedsProxyReload(termProxy.Tag) = True
            End If
            RebuildElementCols(If(termProxy.Tag Is OBV_DEP_TERMS_TAG, gridObvDepTerms, gridNecDepTerms))
        End If
    End Sub

    ''' <summary>
    ''' Sizes the element columns to the longest Elements list among the bound term rows. The grid
    ''' needs Fixed + maxElems + 2 columns, and any change happens just before the last column. For
    ''' example, with 1 fixed column, a longest list of 3 and 4 columns, 6 are needed, so 2 are
    ''' inserted at index 3. With 6 needed and 8 present, the 2 columns from index 5 are removed and
    ''' the last column stays.
    ''' </summary>
    Private Sub RebuildElementCols(termGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        ' BeginUpdate and EndUpdate bracket all column changes, and the Finally restores drawing
        ' even if a step throws.
        termGrid.BeginUpdate()
        Try
            Dim maxElems = 0
            Dim termRows As RowCollection = termGrid.Rows
            Dim r As Integer, termRowCount As Integer = termRows.Count
            Dim termProxy As SuboptionDependencyTermProxy
            ' Every non-fixed row is expected to hold a term proxy, since its Elements list is
            ' read without a null check.
            For r = termRows.Fixed To termRowCount - 1
                termProxy = GetBoundRowItem(Of SuboptionDependencyTermProxy)(termGrid, r)
                maxElems = Math.Max(maxElems, termProxy.Elements.Count)
            Next

            Dim termCols As ColumnCollection = termGrid.Cols
            Dim reqElemCols As Integer = termCols.Fixed + maxElems + 2
            Dim countToAdd As Integer = reqElemCols - termCols.Count
            If (countToAdd > 0) Then
                Dim insertPos As Integer = termCols.Count - 1
                termCols.InsertRange(insertPos, countToAdd)

                Dim elemCol As Column
                For c = insertPos To insertPos + countToAdd - 1
                    elemCol = termCols(c)
                    ' Element columns are display-only; their values come from the GetUnboundValue
                    ' handlers.
                    elemCol.Caption = "Elements (or'ed)"
                    elemCol.AllowEditing = False
                    elemCol.AllowSorting = False
                    elemCol.AllowFiltering = AllowFiltering.None
                Next
            ElseIf (countToAdd < 0) Then
                termCols.RemoveRange(reqElemCols - 1, -countToAdd)
            End If
        Finally
            termGrid.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Shows tooltips for gridNecDeps, with column descriptions taken from DEP_PROP_DESCS.
    ''' </summary>
    Private Sub gridNecDeps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridNecDeps.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridNecDeps, DEP_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Sorting reorders the rows, so the selected proxies are captured before the sort and
    ''' reselected after it.
    ''' </summary>
    Private Sub gridDeps_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridNecDeps.BeforeSort, gridObvDeps.BeforeSort
        BeforeSortGrid(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid))
    End Sub

    Private Sub gridDeps_AfterSort(sender As Object, e As SortColEventArgs) Handles gridNecDeps.AfterSort, gridObvDeps.AfterSort
        AfterSortGrid(CType(sender, C1.Win.C1FlexGrid.C1FlexGrid))
    End Sub

    Private Sub BeforeSortGrid(grid As C1.Win.C1FlexGrid.C1FlexGrid)
        _selSODProxies = GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(grid, True)
    End Sub

    ''' <summary>
    ''' Reselects each row whose proxy matches a captured one under UniquelyIdentifiedComparer
    ''' rather than by row index, then drops the snapshot so a later sort starts clean.
    ''' </summary>
    Private Sub AfterSortGrid(grid As C1.Win.C1FlexGrid.C1FlexGrid)
        If (_selSODProxies IsNot Nothing) Then
            Dim uidc = UniquelyIdentifiedComparer(Of ModelSuboptionDependencyProxy).INSTANCE
            With (grid.Rows)
                Dim r As Integer, rowCount = .Count
                Dim proxy As ModelSuboptionDependencyProxy
                For r = .Fixed To rowCount - 1
                    proxy = GetBoundRowItem(Of ModelSuboptionDependencyProxy)(grid, r)
                    .Item(r).Selected = _selSODProxies.Contains(proxy, uidc)
                Next
            End With
            _selSODProxies = Nothing
        End If
    End Sub

    ''' <summary>
    ''' SelChange can fire while the set of selected rows stays the same. Comparing row indexes with
    ''' the last seen set skips the button updates and the term rebuild in that case.
    ''' </summary>
    Private Sub gridNecDeps_SelChange(sender As Object, e As EventArgs) Handles gridNecDeps.SelChange
        If (_selNecDepRows Is Nothing OrElse Not Common.Collections.UtilFuncs.ItemListEquality(_selNecDepRows, SelectedRows(gridNecDeps, False), RowIndexComparer.INSTANCE)) Then
            ManageDeleteNecDepsButton()
            ManageAddNecTermsButton()
            NeedsProxyReload(NEC_DEP_TERMS_TAG) = True
            _selNecDepRows = SelectedRows(gridNecDeps, False)
        End If
    End Sub

    ''' <summary>
    ''' Term selection affects only the term delete button.
    ''' </summary>
    Private Sub gridNecDepTerms_SelChange(sender As Object, e As EventArgs) Handles gridNecDepTerms.SelChange
        ManageDeleteNecTermsButton()
    End Sub

    Private Sub gridObvDeps_SelChange(sender As Object, e As EventArgs) Handles gridObvDeps.SelChange
        If (_selObvDepRows Is Nothing OrElse Not Common.Collections.UtilFuncs.ItemListEquality(_selObvDepRows, SelectedRows(gridObvDeps, False), RowIndexComparer.INSTANCE)) Then
            ManageDeleteObvDepsButton()
            ManageAddObvTermsButton()
            NeedsProxyReload(OBV_DEP_TERMS_TAG) = True
            _selObvDepRows = SelectedRows(gridObvDeps, False)
        End If
    End Sub

    Private Sub gridObvDepTerms_SelChange(sender As Object, e As EventArgs) Handles gridObvDepTerms.SelChange
        ManageDeleteObvTermsButton()
    End Sub

    ''' <summary>
    ''' Enabled while at least one row of the grid is selected; returns the state it has just set.
    ''' </summary>
    Private Function ManageDeleteNecDepsButton() As Boolean
        btnDelNecDeps.Enabled = (SelectedRowCount(gridNecDeps, False) > 0)
        Return btnDelNecDeps.Enabled
    End Function

    Private Function ManageDeleteObvDepsButton() As Boolean
        btnDelObvDeps.Enabled = (SelectedRowCount(gridObvDeps, False) > 0)
        Return btnDelObvDeps.Enabled
    End Function

    ''' <summary>
    ''' Adding terms needs at least one dependency proxy among the selected rows.
    ''' </summary>
    Private Function ManageAddNecTermsButton() As Boolean
        btnAddNecDepTerms.Enabled = (GetSelectedNecDeps().Count > 0)
        Return btnAddNecDepTerms.Enabled
    End Function

    Private Function ManageAddObvTermsButton() As Boolean
        btnAddObvDepTerms.Enabled = (GetSelectedObvDeps().Count > 0)
        Return btnAddObvDepTerms.Enabled
    End Function

    Private Function GetSelectedNecDeps() As IReadOnlyCollection(Of ModelSuboptionDependencyProxy)
        Return GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(gridNecDeps, Nothing, False)
    End Function

    Private Function GetSelectedObvDeps() As IReadOnlyCollection(Of ModelSuboptionDependencyProxy)
        Return GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(gridObvDeps, Nothing, False)
    End Function

    Private Function ManageDeleteNecTermsButton() As Boolean
        btnDelNecTerms.Enabled = (SelectedRowCount(gridNecDepTerms, False) > 0)
        Return btnDelNecTerms.Enabled
    End Function

    Private Function ManageDeleteObvTermsButton() As Boolean
        btnDelObvTerms.Enabled = (SelectedRowCount(gridObvDepTerms, False) > 0)
        Return btnDelObvTerms.Enabled
    End Function

    ''' <summary>
    ''' Shows tooltips for gridObvDeps, with the same column descriptions as the necessitation grid.
    ''' </summary>
    Private Sub gridObvDeps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridObvDeps.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(gridObvDeps, DEP_PROP_DESCS, toolTip, 13, e, True, False, True, 8, True)
    End Sub

    ''' <summary>
    ''' Writes each term's elements into its row, starting one column past the fixed columns, which
    ''' is the layout the GetUnboundValue handlers read.
    ''' </summary>
    Private Sub RefreshElements(termGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        With (termGrid.Rows)
            Dim r As Integer, rowCount As Integer = .Count
            Dim termProxy As SuboptionDependencyTermProxy
            Dim col As Integer, elemVals As IReadOnlyList(Of String)
            For r = .Fixed To rowCount - 1
                termProxy = GetBoundRowItem(Of SuboptionDependencyTermProxy)(termGrid, r)
                col = termGrid.Cols.Fixed + 1
                elemVals = termProxy.Elements
                For Each elem As String In elemVals
                    termGrid(r, col) = elem
                    col += 1
                Next
            Next
        End With
    End Sub

    ''' <summary>
    ''' Supplies element cells on demand. The element index is the column minus the fixed columns
    ''' minus one, and a column past the end of the list shows an empty string. For example, with 1
    ''' fixed column and elements {"a","b"}, column 2 shows "a", column 3 "b" and column 4 "".
    ''' </summary>
    Private Sub gridObvDepTerms_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridObvDepTerms.GetUnboundValue
        Dim elems As IReadOnlyList(Of String) = GetBoundRowItem(Of SuboptionDependencyTermProxy)(gridObvDepTerms, e.Row).Elements
        Dim elemIndex As Integer = e.Col - gridObvDepTerms.Cols.Fixed - 1
        e.Value = If(elemIndex < elems.Count, elems(elemIndex), String.Empty)
    End Sub

    ''' <summary>
    ''' Same element layout as the obviation term grid.
    ''' </summary>
    Private Sub gridNecDepTerms_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridNecDepTerms.GetUnboundValue
        Dim elems As IReadOnlyList(Of String) = GetBoundRowItem(Of SuboptionDependencyTermProxy)(gridNecDepTerms, e.Row).Elements
        Dim elemIndex As Integer = e.Col - gridNecDepTerms.Cols.Fixed - 1
        e.Value = If(elemIndex < elems.Count, elems(elemIndex), String.Empty)
    End Sub

    ''' <summary>
    ''' The tooltip helper is tried first; only when it returns False are the dependency rows that
    ''' hold the hovered term highlighted.
    ''' </summary>
    Private Sub gridObvDepTerms_MouseMove(sender As Object, e As MouseEventArgs) Handles gridObvDepTerms.MouseMove
        If (Not C1Common.UtilFuncs.HandleAllToolTip(gridObvDepTerms, Nothing, toolTip, 13, e, True, False, True, 8, True)) Then
            gridDepTerms_MouseMove(gridObvDepTerms, gridObvDeps)
        End If
    End Sub

    Private Sub gridNecDepTerms_MouseMove(sender As Object, e As MouseEventArgs) Handles gridNecDepTerms.MouseMove
        If (Not C1Common.UtilFuncs.HandleAllToolTip(gridNecDepTerms, Nothing, toolTip, 13, e, True, False, True, 8, True)) Then
            gridDepTerms_MouseMove(gridNecDepTerms, gridNecDeps)
        End If
    End Sub

    ''' <summary>
    ''' Leaving a term grid clears the highlight from its dependency grid.
    ''' </summary>
    Private Sub gridObvDepTerms_MouseLeave(sender As Object, e As EventArgs) Handles gridObvDepTerms.MouseLeave
        gridDepTerms_MouseLeave(gridObvDeps)
    End Sub

    Private Sub gridNecDepTerms_MouseLeave(sender As Object, e As EventArgs) Handles gridNecDepTerms.MouseLeave
        gridDepTerms_MouseLeave(gridNecDeps)
    End Sub

    ''' <summary>
    ''' Resets the StringID cell of every data row to the normal style, which undoes
    ''' gridDepTerms_MouseMove.
    ''' </summary>
    Private Sub gridDepTerms_MouseLeave(depGrid As C1FlexGrid)

        Dim strIDCol As Integer = depGrid.Cols("StringID").Index
        Dim normalStyle As CellStyle = depGrid.Styles.Normal

        With depGrid.Rows
            Dim r As Integer, rowCount As Integer = .Count
            For r = .Fixed To rowCount - 1
                depGrid.SetCellStyle(r, strIDCol, normalStyle)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Marks the StringID cell of each selected dependency row that holds any entity of the hovered
    ''' term, using the grid's "Contained" style; every other row gets the normal style. Containment
    ''' is tested by the term's GUID among the keys of each dependency's SuboptionTerms. Hovering
    ''' outside the data rows clears all marks.
    ''' </summary>
    Private Sub gridDepTerms_MouseMove(termGrid As C1FlexGrid, depGrid As C1FlexGrid)

        Dim r As Integer = termGrid.MouseRow
        Dim c As Integer = termGrid.MouseCol
        Dim termProxy As SuboptionDependencyTermProxy = GetTermProxy(termGrid, r)
        If (termProxy Is Nothing) Then
            gridDepTerms_MouseLeave(depGrid)
            Return
        End If

        Dim selProxies As IReadOnlyCollection(Of ModelSuboptionDependencyProxy) = GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(depGrid, True)
        ' Each dependency proxy is added once, even when several of its entities or terms match;
        ' the row count serves as the initial capacity.
        Dim containingDeps As New UIDHashSet(Of ModelSuboptionDependencyProxy)(depGrid.Rows.Count)

        For Each t As SuboptionDependencyTerm In termProxy.Entities
            For Each p As ModelSuboptionDependencyProxy In selProxies
                For Each d As SuboptionDependency In p.Entities
                    If (d.SuboptionTerms.ContainsKey(t.GUID) AndAlso Not containingDeps.Contains(p)) Then
                        containingDeps.Add(p)
                    End If
                Next
            Next
        Next

        Dim nameCol As Integer = depGrid.Cols("StringID").Index
        Dim containedStyle As CellStyle = depGrid.Styles("Contained")
        Dim normalStyle As CellStyle = depGrid.Styles.Normal
        With depGrid.Rows
            Dim depR As Integer, depRowCount As Integer = .Count
            Dim proxy As ModelSuboptionDependencyProxy
            For depR = .Fixed To depRowCount - 1
                proxy = GetBoundRowItem(Of ModelSuboptionDependencyProxy)(depGrid, depR)
                depGrid.SetCellStyle(depR, nameCol, If(containingDeps.Contains(proxy), containedStyle, normalStyle))
            Next
        End With
    End Sub

    ''' <summary>
    ''' Returns Nothing for fixed rows and for any row index outside the grid, such as a negative
    ''' MouseRow.
    ''' </summary>
    Private Function GetTermProxy(fromGrid As C1FlexGrid, row As Integer) As SuboptionDependencyTermProxy
        If (row < fromGrid.Rows.Fixed OrElse row >= fromGrid.Rows.Count) Then
            Return Nothing
        End If

        Return GetBoundRowItem(Of SuboptionDependencyTermProxy)(fromGrid, row)
    End Function

    ''' <summary>
    ''' Refreshes the model's row when its dependency switch changes, since AllowModelSelection
    ''' reads that switch.
    ''' </summary>
    Private Sub model_ChangedUseSuboptionDependencies(sender As Model, args As ModifiedValueWithUndoEventArgs(Of Boolean))
        ManageModelRow(sender)
    End Sub

    ''' <summary>
    ''' List changes only flag the grid; the rebuild happens later in ReloadProxies.
    ''' </summary>
    Private Sub model_AddedObviationSuboptionDependency(sender As Model, args As ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency))
        NeedsProxyReload(OBV_DEP_TAG) = True
    End Sub

    Private Sub model_RemovedObviationSuboptionDependency(sender As Model, args As ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency))
        NeedsProxyReload(OBV_DEP_TAG) = True
    End Sub

    Private Sub model_AddedNecessitationSuboptionDependency(sender As Model, args As ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
        NeedsProxyReload(NEC_DEP_TAG) = True
    End Sub

    Private Sub model_RemovedNecessitationSuboptionDependency(sender As Model, args As ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
        NeedsProxyReload(NEC_DEP_TAG) = True
    End Sub

    ''' <summary>
    ''' The lambdas adapt GetNecDeps and GetObvDeps to UnaryFunction, so one generic loader serves
    ''' both dependency kinds.
    ''' </summary>
    Private Sub LoadNecDepIntersectionProxies()
        LoadDepIntersectionProxies(gridNecDeps, NEC_DEP_TAG, Function(m) GetNecDeps(m))
    End Sub

    Private Sub LoadObvDepIntersectionProxies()
        LoadDepIntersectionProxies(gridObvDeps, OBV_DEP_TAG, Function(m) GetObvDeps(m))
    End Sub

    ''' <summary>
    ''' Builds the dependency rows found in every checked model. The first model's dependencies seed
    ''' the rows, grouped when the properties named in the tag's set are equal. Each later model
    ''' then adds every dependency that matches a row, and drops any row with no match in that
    ''' model. With an empty property set or no checked models, the grid stays on the empty source.
    ''' </summary>
    Private Sub LoadDepIntersectionProxies(Of DepT As ModelSuboptionDependency)(depGrid As C1.Win.C1FlexGrid.C1FlexGrid, depTag As Object, depExtract As UnaryFunction(Of IKeyedCollectionWithUndo(Of Guid, DepT), Model))

        RemoveAllSODProxyListeners(depGrid)
        depGrid.DataSource = EMPTY_SOD_PROXY_SRC

        Dim propList As HashSet(Of String) = Me(depTag)
        If (propList.Count = 0) Then
            Return
        End If

        Dim selModels As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim modelCount As Integer = selModels.Count
        If (modelCount = 0) Then
            Return
        End If

        SetEnabled(False)

        Dim rows As New ObservableBindingList(Of ModelSuboptionDependencyProxy)()
        ' iniCount totals the dependencies over all checked models and sizes the progress bar
        ' below.
        Dim iniCount As Integer = 0
        For Each m As Model In selModels
            iniCount += depExtract(m).Count
        Next
        Dim dep_proxy As ModelSuboptionDependencyProxy
        Dim proxy_match As Boolean
        For Each dep As DepT In depExtract(selModels(0))
            dep_proxy = Nothing
            For Each proxy As ModelSuboptionDependencyProxy In rows
                ' Only the first entity is compared, because every entity in a row has already
                ' matched it.
                If (SpecificPropertyEquals(Of ModelSuboptionDependency)(proxy.Entities(0), dep, propList, Nothing)) Then
                    dep_proxy = proxy
                    Exit For
                End If
            Next
            If (dep_proxy Is Nothing) Then
                dep_proxy = New ModelSuboptionDependencyProxy(depTag)
                rows.Add(dep_proxy)
                AddSODProxyListeners(dep_proxy)
            End If
            dep_proxy.Entities.Add(dep)
        Next

        ' Each surviving row adds the current model's dependency count, so the maximum starts at
        ' rows times the dependencies still to scan and shrinks when rows drop. For example, 2
        ' seed rows and 3 dependencies in each of models 2 and 3 give left 6 and maximum 12. After
        ' model 2 the value is 6; if one row dropped, left is 3 and the maximum is 12 - 3 = 9,
        ' which the single row reaches on model 3.
        Dim left As Integer = iniCount - depExtract(selModels(0)).Count
        ResetGeneralProgressBar(rows.Count * left, 0, 0, True, 1500, "Rebuilding Suboption Dependency Rows")
        For m As Integer = 1 To modelCount - 1
            Dim c As Integer = 0
            Dim rowCount As Integer = rows.Count
            Dim rowProxy As ModelSuboptionDependencyProxy
            ' rows.Count is read again on each pass because RemoveAt shifts later rows down, and c
            ' advances only past a kept row. rowCount keeps the count from before filtering for
            ' the maximum correction.
            While (c < rows.Count)
                rowProxy = rows(c)
                proxy_match = False
                For Each dep As DepT In depExtract(selModels(m))
                    If (SpecificPropertyEquals(Of ModelSuboptionDependency)(rowProxy.Entities(0), dep, propList, Nothing)) Then
                        rowProxy.Entities.Add(dep)
                        proxy_match = True
                    End If
                Next
                sspbProgress.Value += depExtract(selModels(m)).Count
                ' DoEvents lets the progress bar repaint during the long loop while the form is
                ' disabled.
                System.Windows.Forms.Application.DoEvents()
                If (proxy_match) Then
                    c += 1
                Else
                    RemoveSODProxyListeners(rowProxy)
                    rows.RemoveAt(c)
                End If
            End While
            left -= depExtract(selModels(m)).Count
            sspbProgress.Maximum -= left * (rowCount - rows.Count)
        Next

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        ' The grid is bound only to the finished list.
        depGrid.DataSource = rows
    End Sub

    Private Sub LoadNecDepUnionProxies()
        LoadDepUnionProxies(gridNecDeps, NEC_DEP_TAG, Function(m) GetNecDeps(m))
    End Sub

    Private Sub LoadObvDepUnionProxies()
        LoadDepUnionProxies(gridObvDeps, OBV_DEP_TAG, Function(m) GetObvDeps(m))
    End Sub

    ''' <summary>
    ''' Groups every dependency of every checked model into rows by the tag's property set, without
    ''' dropping any group. Each dependency joins the first row whose first entity matches it, or
    ''' starts a new row.
    ''' </summary>
    Private Sub LoadDepUnionProxies(Of DepT As ModelSuboptionDependency)(depGrid As C1.Win.C1FlexGrid.C1FlexGrid, depTag As Object, depExtract As UnaryFunction(Of IKeyedCollectionWithUndo(Of Guid, DepT), Model))

        RemoveAllSODProxyListeners(depGrid)
        depGrid.DataSource = EMPTY_SOD_PROXY_SRC

        Dim propList As HashSet(Of String) = Me(depTag)
        If (propList.Count = 0) Then
            Return
        End If

        Dim selModels As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")
        Dim modelCount As Integer = selModels.Count
        If (modelCount = 0) Then
            Return
        End If

        SetEnabled(False)

        Dim rows As New ObservableBindingList(Of ModelSuboptionDependencyProxy)()
        With gridModels.Rows
            Dim iniCount As Integer = 0
            For Each m As Model In selModels
                iniCount += depExtract(m).Count
            Next
            ' The bar advances by one per dependency, so its maximum is the total dependency
            ' count.
            ResetGeneralProgressBar(iniCount, 0, 0, True, 1500, "Rebuilding Suboption Dependency Rows")
            Dim dep_proxy As ModelSuboptionDependencyProxy
            For Each m As Model In selModels
                For Each dep As DepT In depExtract(m)
                    dep_proxy = Nothing
                    For Each proxy As ModelSuboptionDependencyProxy In rows
                        If (SpecificPropertyEquals(Of ModelSuboptionDependency)(proxy.Entities(0), dep, propList, Nothing)) Then
                            dep_proxy = proxy
                            Exit For
                        End If
                    Next
                    If (dep_proxy Is Nothing) Then
                        dep_proxy = New ModelSuboptionDependencyProxy(depTag)
                        rows.Add(dep_proxy)
                        AddSODProxyListeners(dep_proxy)
                    End If
                    dep_proxy.Entities.Add(dep)

                    sspbProgress.Value += 1
                    System.Windows.Forms.Application.DoEvents()
                Next
            Next
        End With

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        depGrid.DataSource = rows
    End Sub

    Private Sub LoadNecDepTermIntersectionProxies()
        ' Term rows come from the dependency proxies selected in depGrid and are shown in
        ' termGrid.
        LoadDepTermIntersectionProxies(gridNecDeps, gridNecDepTerms, NEC_DEP_TERMS_TAG)
    End Sub

    Private Sub LoadObvDepTermIntersectionProxies()
        LoadDepTermIntersectionProxies(gridObvDeps, gridObvDepTerms, OBV_DEP_TERMS_TAG)
    End Sub

    ''' <summary>
    ''' Builds the term rows shared by every selected dependency proxy. The terms of the first
    ''' proxy's dependencies seed the rows, grouped by the term tag's property set. Each dependency
    ''' of each later proxy then filters the rows in turn: matching terms join a row, and a row with
    ''' no match in that dependency is dropped. A surviving row therefore has a match in every
    ''' dependency scanned.
    ''' </summary>
    Private Sub LoadDepTermIntersectionProxies(depGrid As C1FlexGrid, termGrid As C1FlexGrid, termTag As Object)

        RemoveAllTermProxyListeners(termGrid)
        termGrid.DataSource = EMPTY_TERM_PROXY_SRC

        Dim propList As HashSet(Of String) = Me(termTag)
        If (propList.Count = 0) Then
            Return
        End If

        Dim selProxies As IReadOnlyCollection(Of ModelSuboptionDependencyProxy) = GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(depGrid, True)
        Dim proxyCount As Integer = selProxies.Count
        If (proxyCount = 0) Then
            Return
        End If

        SetEnabled(False)

        Dim rows As New ObservableBindingList(Of SuboptionDependencyTermProxy)()
        Dim iniCount As Integer = 0
        For Each dep As ModelSuboptionDependencyProxy In selProxies
            For Each d As ModelSuboptionDependency In dep.Entities
                iniCount += d.SuboptionTerms.Count
            Next
        Next
        Dim p0 As ModelSuboptionDependencyProxy = selProxies(0)
        Dim sameTerms = 0
        For Each d As ModelSuboptionDependency In p0.Entities
            sameTerms += d.SuboptionTerms.Count
            For Each t As SuboptionDependencyTerm In d.SuboptionTerms
                Dim termProxy As SuboptionDependencyTermProxy = Nothing
                For Each p As SuboptionDependencyTermProxy In rows
                    If (SpecificPropertyEquals(Of SuboptionDependencyTerm)(p.Entities(0), t, propList, Nothing)) Then
                        termProxy = p
                        Exit For
                    End If
                Next
                If (termProxy Is Nothing) Then
                    termProxy = New SuboptionDependencyTermProxy(termTag)
                    rows.Add(termProxy)
                    AddTermProxyListeners(termProxy)
                End If
                termProxy.Entities.Add(t)
            Next
        Next

        ' Same progress scheme as LoadDepIntersectionProxies, counted per dependency instead of
        ' per model; sameTerms is the term count of the seed proxy.
        Dim left As Integer = iniCount - sameTerms
        ResetGeneralProgressBar(rows.Count * left, 0, 0, True, 1500, "Rebuilding Suboption Dependency Term Rows")
        For p As Integer = 1 To proxyCount - 1
            p0 = selProxies(p)
            For Each dep As ModelSuboptionDependency In p0.Entities
                Dim c = 0
                Dim rowCount As Integer = rows.Count
                Dim proxy As SuboptionDependencyTermProxy
                Dim proxy_match As Boolean
                While (c < rows.Count)
                    proxy = rows(c)
                    proxy_match = False
                    For Each t As SuboptionDependencyTerm In dep.SuboptionTerms
                        If (SpecificPropertyEquals(Of SuboptionDependencyTerm)(proxy.Entities(0), t, propList, Nothing)) Then
                            proxy.Entities.Add(t)
                            proxy_match = True
                        End If
                    Next
                    sspbProgress.Value += dep.SuboptionTerms.Count
                    System.Windows.Forms.Application.DoEvents()
                    If (proxy_match) Then
                        c += 1
                    Else
                        RemoveTermProxyListeners(proxy)
                        rows.RemoveAt(c)
                    End If
                End While
                left -= dep.SuboptionTerms.Count
                sspbProgress.Maximum -= left * (rowCount - rows.Count)
            Next
        Next

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        termGrid.DataSource = rows
    End Sub

    Private Sub LoadNecDepTermUnionProxies()
        LoadDepTermUnionProxies(gridNecDeps, gridNecDepTerms, NEC_DEP_TERMS_TAG)
    End Sub

    Private Sub LoadObvDepTermUnionProxies()
        LoadDepTermUnionProxies(gridObvDeps, gridObvDepTerms, OBV_DEP_TERMS_TAG)
    End Sub

    ''' <summary>
    ''' Union counterpart: every term of every dependency in the selected proxies joins the first
    ''' matching row or starts a new one.
    ''' </summary>
    Private Sub LoadDepTermUnionProxies(depGrid As C1FlexGrid, termGrid As C1FlexGrid, termTag As Object)
        RemoveAllTermProxyListeners(termGrid)
        termGrid.DataSource = EMPTY_TERM_PROXY_SRC

        Dim propList As HashSet(Of String) = Me(termTag)
        If (propList.Count = 0) Then
            Return
        End If

        Dim selProxies As IReadOnlyCollection(Of ModelSuboptionDependencyProxy) = GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(depGrid, True)
        Dim proxyCount As Integer = selProxies.Count
        If (proxyCount = 0) Then
            Return
        End If

        SetEnabled(False)

        Dim rows As New ObservableBindingList(Of SuboptionDependencyTermProxy)()
        Dim iniCount As Integer = 0
        For Each dep As ModelSuboptionDependencyProxy In selProxies
            For Each d As ModelSuboptionDependency In dep.Entities
                iniCount += d.SuboptionTerms.Count
            Next
        Next
        ResetGeneralProgressBar(iniCount, 0, 0, True, 1500, "Rebuilding Suboption Dependency Term Rows")
        Dim termProxy As SuboptionDependencyTermProxy
        For Each dep As ModelSuboptionDependencyProxy In selProxies
            For Each d As ModelSuboptionDependency In dep.Entities
                For Each t As SuboptionDependencyTerm In d.SuboptionTerms
                    termProxy = Nothing
                    For Each p As SuboptionDependencyTermProxy In rows
                        If (SpecificPropertyEquals(Of SuboptionDependencyTerm)(p.Entities(0), t, propList, Nothing)) Then
                            termProxy = p
                            Exit For
                        End If
                    Next
                    If (termProxy Is Nothing) Then
                        termProxy = New SuboptionDependencyTermProxy(termTag)
                        rows.Add(termProxy)
                        AddTermProxyListeners(termProxy)
                    End If
                    termProxy.Entities.Add(t)
                Next
                ' Advances once per dependency by its term count, reaching iniCount after the last
                ' one.
                sspbProgress.Value += d.SuboptionTerms.Count
            Next
        Next

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        termGrid.DataSource = rows
    End Sub

    ''' <summary>
    ''' Switching between intersection and union only flags the grid; ReloadProxies reads the radio
    ''' button later.
    ''' </summary>
    Private Sub rbUserDef_CheckedChanged(sender As Object, e As EventArgs) Handles rbNecDepIntersection.CheckedChanged, rbNecDepUnion.CheckedChanged
        NeedsProxyReload(NEC_DEP_TAG) = True
    End Sub

    Private Sub rbPreDef_CheckedChanged(sender As Object, e As EventArgs) Handles rbNecDepTermsIntersection.CheckedChanged, rbNecDepTermsUnion.CheckedChanged
        NeedsProxyReload(NEC_DEP_TERMS_TAG) = True
    End Sub

    Private Sub rbObvDep_CheckedChanged(sender As Object, e As EventArgs) Handles rbObvDepIntersection.CheckedChanged, rbObvDepUnion.CheckedChanged
        NeedsProxyReload(OBV_DEP_TAG) = True
    End Sub

    Private Sub rbObvDepTerm_CheckedChanged(sender As Object, e As EventArgs) Handles rbObvDepTermIntersection.CheckedChanged, rbObvDepTermUnion.CheckedChanged
        NeedsProxyReload(OBV_DEP_TERMS_TAG) = True
    End Sub

    ''' <summary>
    ''' Adds a new necessitation dependency, with one generated name, to each checked model. The
    ''' names of the existing necessitation dependencies in all those models are collected first, so
    ''' the new name clashes with none of them. All additions share one undo pack, so a single undo
    ''' removes the dependency from every model.
    ''' </summary>
    Private Sub btnAddNecDeps_Click(sender As Object, e As EventArgs) Handles btnAddNecDeps.Click


        SetEnabled(False)

        Dim sibs As New StringIDKeyedCollection(Of ModelSuboptionDependency)()
        Dim selMdls As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")

        With gridModels.Rows

            For Each m As Model In selMdls
                For Each dep As NecessitationModelSuboptionDependency In m.NecessitationSuboptionDependencies
                    ' Keeps one entry per StringID when several models share a dependency name.
                    If (Not sibs.ContainsKey(dep.StringID)) Then
                        sibs.Add(dep)
                    End If
                Next
            Next
        End With

        Dim mdlCount As Integer = selMdls.Count

        ResetGeneralProgressBar(mdlCount, 0, 0, True, 1000, "Adding")

        With gridModels.Rows

            Dim pck As New UndoPack("Add a Necessitation Suboption Dependency to " & MakePluralPhrase("selected Model", selMdls.Count, False, True) & ".", ICompoundUndoable.BehaviorType.Sequential)

            Dim name As String = GenerateTempName(Of ModelSuboptionDependency)("Necessitation Suboption Dependency", 1, sibs, False, False)
            sslStatus.Text = "Adding """ + name + """"
            System.Windows.Forms.Application.DoEvents()
            For Each mdl As Model In selMdls
                ' Passing the pack records each addition for the undo.
                mdl.NecessitationSuboptionDependencies.Add(New NecessitationModelSuboptionDependency(mdl, name), pck)
                sspbProgress.Value = sspbProgress.Value + 1
            Next

            myUndoStack.Push(pck)
        End With


        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        ' Focus moves to the grid that will show the new rows after the rebuild.
        gridNecDeps.Focus()

        NeedsProxyReload(NEC_DEP_TAG) = True
    End Sub

    Private Sub btnDelNecDeps_Click(sender As Object, e As EventArgs) Handles btnDelNecDeps.Click
        ' Hands the grid, the per-model collection accessor and a display noun to the generic
        ' DeleteEntities of the base form.
        DeleteEntities(Of ModelSuboptionDependency, NecessitationModelSuboptionDependency, ModelSuboptionDependencyProxy)(gridNecDeps, Function(m) GetNecDeps(m), "Suboption Dependency")
    End Sub

    ''' <summary>
    ''' Accessors passed as delegates to the generic loaders and to DeleteEntities.
    ''' </summary>
    Private Function GetNecDeps(ByVal m As Model) As IKeyedCollectionWithUndo(Of Guid, NecessitationModelSuboptionDependency)
        Return m.NecessitationSuboptionDependencies
    End Function

    Private Function GetObvDeps(ByVal m As Model) As IKeyedCollectionWithUndo(Of Guid, ObviationModelSuboptionDependency)
        Return m.ObviationSuboptionDependencies
    End Function

    ''' <summary>
    ''' Obviation counterpart of btnAddNecDeps_Click, with its own sibling names, generated name and
    ''' undo pack.
    ''' </summary>
    Private Sub btnAddObvDep_Click(sender As Object, e As EventArgs) Handles btnAddObvDep.Click

        SetEnabled(False)

        Dim sibs As New StringIDKeyedCollection(Of ModelSuboptionDependency)()
        Dim selMdls As IReadOnlyCollection(Of Model) = GetCheckedModels("Selection")

        With gridModels.Rows

            For Each m As Model In selMdls
                For Each dep As ObviationModelSuboptionDependency In m.ObviationSuboptionDependencies
                    If (Not sibs.ContainsKey(dep.StringID)) Then
                        sibs.Add(dep)
                    End If
                Next
            Next
        End With

        Dim mdlCount As Integer = selMdls.Count

        ResetGeneralProgressBar(mdlCount, 0, 0, True, 1000, "Adding")

        With gridModels.Rows

            Dim pck As New UndoPack("Add an Obviation Suboption Dependency to " & MakePluralPhrase("selected Model", selMdls.Count, False, True) & ".", ICompoundUndoable.BehaviorType.Sequential)

            Dim name As String = GenerateTempName(Of ModelSuboptionDependency)("Obviation Suboption Dependency", 1, sibs, False, False)
            sslStatus.Text = "Adding """ + name + """"
            System.Windows.Forms.Application.DoEvents()
            For Each mdl As Model In selMdls
                mdl.ObviationSuboptionDependencies.Add(New ObviationModelSuboptionDependency(mdl, name), pck)
                sspbProgress.Value = sspbProgress.Value + 1
            Next

            myUndoStack.Push(pck)
        End With


        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        gridObvDeps.Focus()

        NeedsProxyReload(OBV_DEP_TAG) = True
    End Sub

    Private Sub btnDelObvDeps_Click(sender As Object, e As EventArgs) Handles btnDelObvDeps.Click
        DeleteEntities(Of ModelSuboptionDependency, ObviationModelSuboptionDependency, ModelSuboptionDependencyProxy)(gridObvDeps, Function(m) GetObvDeps(m), "Suboption Dependency")
    End Sub

    ''' <summary>
    ''' Term rows are rebuilt after a cell check in the dependency grid, as they are after a
    ''' selection change.
    ''' </summary>
    Private Sub gridNecDeps_CellChecked(sender As Object, e As RowColEventArgs) Handles gridNecDeps.CellChecked
        NeedsProxyReload(NEC_DEP_TERMS_TAG) = True
    End Sub

    Private Sub gridObvDeps_CellChecked(sender As Object, e As RowColEventArgs) Handles gridObvDeps.CellChecked
        NeedsProxyReload(OBV_DEP_TERMS_TAG) = True
    End Sub

    Private Sub btnAddNecDepTerms_Click(sender As Object, e As EventArgs) Handles btnAddNecDepTerms.Click
        btnAddDepTerms_Click(gridNecDeps, gridNecDepTerms, NEC_DEP_TERMS_TAG)
    End Sub

    Private Sub btnAddObvDepTerms_Click(sender As Object, e As EventArgs) Handles btnAddObvDepTerms.Click
        btnAddDepTerms_Click(gridObvDeps, gridObvDepTerms, OBV_DEP_TERMS_TAG)
    End Sub

    ''' <summary>
    ''' Adds one term, with one generated name, to every dependency entity behind the selected
    ''' dependency rows. Existing term names over all those dependencies are gathered first, so the
    ''' name is new to each. For example, 2 selected rows that each group 3 models' dependencies
    ''' give depCount 6: 6 new terms and a progress maximum of 6, all in one undo pack.
    ''' </summary>
    Private Sub btnAddDepTerms_Click(depGrid As C1FlexGrid, termGrid As C1FlexGrid, termTag As Object)
        SetEnabled(False)

        Dim sibs As New StringIDKeyedCollection(Of SuboptionDependencyTerm)()
        Dim selProxies As IReadOnlyCollection(Of ModelSuboptionDependencyProxy) = GetSelectedBoundRowItems(Of ModelSuboptionDependencyProxy)(depGrid, True)
        Dim depCount As Integer = 0
        For Each p As ModelSuboptionDependencyProxy In selProxies
            depCount += p.Entities.Count
            For Each d As ModelSuboptionDependency In p.Entities
                For Each t As SuboptionDependencyTerm In d.SuboptionTerms
                    If (Not sibs.ContainsKey(t.StringID)) Then
                        sibs.Add(t)
                    End If
                Next
            Next
        Next

        ResetGeneralProgressBar(depCount, 0, 0, True, 1000, "Adding")

        With depGrid.Rows
            Dim pck As New UndoPack("Add a term to " & MakePluralPhrase(" selected dependency", depCount, False, True) & ".", ICompoundUndoable.BehaviorType.Sequential)

            Dim name As String = GenerateTempName(Of SuboptionDependencyTerm)("Term", 1, sibs, False, False)
            sslStatus.Text = "Adding """ + name + """"
            System.Windows.Forms.Application.DoEvents()
            For Each d As ModelSuboptionDependencyProxy In selProxies
                For Each dep As ModelSuboptionDependency In d.Entities
                    ' Each dependency gets its own term object, recorded in the shared pack.
                    dep.SuboptionTerms.Add(New SuboptionDependencyTerm(dep, name), pck)
                    sspbProgress.Value = sspbProgress.Value + 1
                Next
            Next

            myUndoStack.Push(pck)
        End With

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        termGrid.Focus()

        ' Only the term grid is flagged; the dependency rows stay as they are.
        NeedsProxyReload(termTag) = True
    End Sub

    Private Sub btnDelNecTerms_Click(sender As Object, e As EventArgs) Handles btnDelNecTerms.Click
        DeleteDepTerms(gridNecDepTerms)
    End Sub

    Private Sub btnDelObvTerms_Click(sender As Object, e As EventArgs) Handles btnDelObvTerms.Click
        DeleteDepTerms(gridObvDepTerms)
    End Sub

    ''' <summary>
    ''' Removes every term entity behind the selected term rows from the dependency it belongs to,
    ''' in one undo pack whose description counts distinct terms, dependencies and models. Returns
    ''' at once when no term row is selected.
    ''' </summary>
    Protected Sub DeleteDepTerms(fromGrid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim termProxies As IReadOnlyCollection(Of SuboptionDependencyTermProxy) = GetSelectedBoundRowItems(Of SuboptionDependencyTermProxy)(fromGrid, Nothing, False)
        If (termProxies.Count = 0) Then
            Return
        End If

        SetEnabled(False)

        Dim deps As Integer = 0
        Dim dep_tgts As Integer = 0
        Dim terms As Integer = 0
        Dim top_terms As Integer = 0
        Dim seen_dep_sbstns As New HashSet(Of String)()
        Dim seen_sbstns As New HashSet(Of String)()
        Dim seen_terms As New HashSet(Of String)()

        ' All selected rows come from one grid, so the first proxy's tag names the term grid to
        ' rebuild at the end.
        Dim dep_tag As Object = termProxies.First().Tag
        For Each termProxy As SuboptionDependencyTermProxy In termProxies
            For Each t As SuboptionDependencyTerm In termProxy.Entities
                ' These counts feed only the undo description and go by StringID. For example,
                ' "Term 1" in dependency "D" across 3 models counts as 1 term in 1 dependency across 3
                ' models. top_terms counts all 3, and that sets the progress maximum.
                If (Not seen_sbstns.Contains(t.SuboptionDependency.StringID)) Then
                    seen_sbstns.Add(t.SuboptionDependency.StringID)
                    deps += 1
                End If
                ' dep_tgts counts distinct model StringIDs; a term whose dependency is not a
                ' ModelSuboptionDependency adds no model.
                Dim mdl_d As ModelSuboptionDependency = TryCast(t.SuboptionDependency, ModelSuboptionDependency)
                If (mdl_d IsNot Nothing AndAlso Not seen_dep_sbstns.Contains(mdl_d.Model.StringID)) Then
                    seen_dep_sbstns.Add(mdl_d.Model.StringID)
                    dep_tgts += 1
                End If

                If (Not seen_terms.Contains(t.StringID)) Then
                    seen_terms.Add(t.StringID)
                    terms += 1
                End If
            Next
            top_terms += termProxy.Entities.Count
        Next

        Dim pck As New UndoPack("Remove " & MakePluralPhrase("Dependency Term", terms, False, True) & " in " & MakePluralPhrase("Dependency", deps, False, True) _
                                + " across " & MakePluralPhrase("Model", dep_tgts, False, True) & ".", ICompoundUndoable.BehaviorType.Sequential)

        ' One step per term entity, so the bar ends at top_terms.
        ResetGeneralProgressBar(top_terms, 0, 0, True, 1000, "Deleting")

        sslStatus.Text = "Deleting " + Pluralize("Suboption", False, True)
        System.Windows.Forms.Application.DoEvents()
        For Each termProxy As SuboptionDependencyTermProxy In termProxies
            For Each t As SuboptionDependencyTerm In termProxy.Entities
                ' Each term is removed from its own dependency's collection, and the removal is
                ' recorded in the pack.
                t.SuboptionDependency.SuboptionTerms.Remove(t, pck)
                sspbProgress.Value = sspbProgress.Value + 1
            Next
        Next

        myUndoStack.Push(pck)

        ResetGeneralProgressBar(0, 0, 0, True, 0, "")

        SetEnabled(True)

        fromGrid.Focus()

        ' Flags the term grid that the deleted rows came from.
        NeedsProxyReload(dep_tag) = True
    End Sub

End Class
