' Edits a site's necessitation dependencies in a flex grid whose three unbound columns show each
' dependency's target option, its target suboption and a count of its terms. Setting Site unhooks
' handlers from the old site, rebinds the grid, then hooks the new site's dependencies, their
' target terms and their terms so that any property change repaints the grid. Each column is
' edited through a drop-down: a variable selector for the target, either a realization or a
' specification selector for the suboption depending on the target's type, and a term editor for
' the terms. BeforeEdit imposes an order of entry: target first, then suboption, then terms. Row
' errors come from each dependency's own usability check.
Option Strict On
Option Explicit On

Imports MDT.ExtensionMethods
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports C1.Win.C1Input
Imports System.ComponentModel
Imports DRANONO.GUI.Controls.UtilFuncs
Imports C1Common.UtilFuncs
Imports Common.Util.UtilFuncs
Imports Common.Data.Tests
Imports Common.Entities.Tests
Imports Common.Logging
Imports Common.Wizard.GUI
Imports Common.Wizard
Imports Common.Forms.UtilFuncs
Imports Common.Placeholders.Tests
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Collections
Imports Common
Imports Common.Logging.UtilFuncs
Imports Common.Databinding
Imports Common.Wizard.UtilFuncs


''' <summary>
''' A <see cref="UserControl"/> that can be used to edit the 
''' <see cref="NecessitationDependency">necessitation dependencies</see> 
''' that exist within a <see cref="Site"/>.
''' </summary>
Public Class ucDependencies : Inherits MDTUserControl

#Region "Fields"

    ''' <summary>
    ''' Tooltip text keyed by grid column name and passed to HandleAllToolTip in the mouse-move
    ''' handler, so the keys must match the column names used in OnLoad, BeforeEdit and
    ''' GetUnboundValue.
    ''' </summary>
    Private Shared ReadOnly DEP_PROP_DESC As Global.Common.Collections.IReadOnlyDictionary(Of String, String) = New Global.Common.Collections.Dictionary(Of String, String) From {
        {"TargetOptionCol", "Select the variable that serves in part as the target of this dependency."},
        {"TargetSuboptionCol", "Select the specific variable choice that in part as the target of this dependency."},
        {"TermsCol", "Edit the terms that are ""or'ed"" together to satisfy this dependency."}
    }

#End Region '  Fields

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses for added and removed dependencies follow
    ''' whichever site is assigned; VB moves those handlers when the field is reassigned.
    ''' </summary>
    Private WithEvents mySite As Site
    Public Property Site As Site
        Get
            Return mySite
        End Get
        Set(value As Site)
            ' Handlers must be removed while mySite still holds the old site; otherwise the old
            ' site's dependencies would keep invalidating this grid after the switch.
            RemoveSiteHandlers()
            mySite = value
            _varSelector.Site = mySite
            ' The grid is rebound before new handlers are added, so it already lists the new
            ' site's dependencies when their change events start arriving.
            RebindDepsGrid()
            AddSiteHandlers()
        End Set
    End Property

    Private _wn As WaterNetwork

#End Region '  Properties

#Region "Methods"

    ''' <summary>
    ''' The getter reads only AllowEditing, so it reflects AllowAddNew and AllowDelete only when
    ''' they were set together through this property.
    ''' </summary>
    Public Property IsReadOnly As Boolean
        Set(value As Boolean)
            gridNecDeps.AllowEditing = Not value
            gridNecDeps.AllowAddNew = Not value
            gridNecDeps.AllowDelete = Not value
        End Set
        Get
            Return Not gridNecDeps.AllowEditing
        End Get
    End Property

    ''' <summary>
    ''' The new tooltip component is passed on to the term editor so both controls show tips through
    ''' the same component.
    ''' </summary>
    Public Sub ResetToolTip(newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        toolTip = newTip
        _termEditor.ResetToolTip(newTip)
    End Sub

    Public Sub SetToolTip(content As String)
        ' The tip is set only when its text differs from the current one, so repeated calls with
        ' the same content cause no refresh.
        If toolTip IsNot Nothing AndAlso Not toolTip.GetToolTip(Me) = content Then toolTip.SetToolTip(Me, content)
    End Sub

    ''' <summary>
    ''' Base-class errors are gathered first and the per-row dependency errors are merged into the
    ''' same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Public Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridNecDeps, True, False)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid is initialized before the column editors are attached below.
        DefaultInitializeGrid(gridNecDeps, True, True)

        ' Gives the variable selector whatever site was assigned before the control loaded.
        _varSelector.Site = mySite

        ' Each drop-down control gets its popup form here; the suboption popup starts as the
        ' realization selector but is swapped in cddcTargetSubopt_BeforeDropDownOpen according to
        ' the row's target type.
        cddcTargetEnt.DropDownForm = _varSelector
        cddcTargetSubopt.DropDownForm = _realSelector
        cddcTerms.DropDownForm = _termEditor
        With gridNecDeps
            ' Columns are looked up by name, so these names must stay in step with the grid's
            ' column definitions and DEP_PROP_DESC.
            CType(.Cols.Item("TargetOptionCol"), RowCol).Editor = cddcTargetEnt
            CType(.Cols.Item("TargetSuboptionCol"), RowCol).Editor = cddcTargetSubopt
            CType(.Cols.Item("TermsCol"), RowCol).Editor = cddcTerms
        End With

        ' The drop-down controls are hidden so they show only when the grid hosts them as cell
        ' editors.
        cddcTargetEnt.Visible = False
        cddcTargetSubopt.Visible = False
        cddcTerms.Visible = False

    End Sub

#Region "Handlers"

#Region "Handle Site Events"

    ''' <summary>
    ''' Hooks every dependency already in the site; dependencies added later are hooked by
    ''' site_AddedNecessitationDependency.
    ''' </summary>
    Private Sub AddSiteHandlers()
        If mySite IsNot Nothing Then
            For Each plc In mySite.Microgrids
                AddMicrogridHandlers(plc)
            Next
            For Each dep In mySite.NecessitationDependencies
                AddDependencyHandlers(dep)
            Next
        End If
    End Sub

    Private Shadows Sub RemoveSiteHandlers()
        If mySite IsNot Nothing Then
            For Each plc In mySite.Microgrids
                RemoveMicrogridHandlers(plc)
            Next

            For Each dep In mySite.NecessitationDependencies
                RemoveDependencyHandlers(dep)
            Next
        End If
    End Sub

    Private Sub AddMicrogridHandlers(mg As Microgrid)
    End Sub

    Private Sub AddWaterNetworkHandlers(wn As WaterNetwork)
    End Sub

    Private Sub RemoveMicrogridHandlers(mg As Microgrid)
    End Sub

    Private Sub RemoveWaterNetworkHandlers(wn As WaterNetwork)
    End Sub

    ''' <summary>
    ''' Mirrors AddDependencyHandlers so that a dependency leaving the site no longer repaints this
    ''' grid.
    ''' </summary>
    Private Sub RemoveDependencyHandlers(dep As SiteNecessitationDependency)
        If dep IsNot Nothing Then
            RemoveHandler dep.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
            RemoveDependencyTermHandlers(dep)
        End If
    End Sub

    Private Sub RemoveDependencyTermHandlers(dep As SiteNecessitationDependency)
        If dep IsNot Nothing Then
            RemoveHandler dep.TargetTerm.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
            For Each dt In dep.Terms
                RemoveHandler dt.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
            Next
        End If
    End Sub

    ''' <summary>
    ''' args.Item is the newly added dependency, which gets the same repaint handlers as the
    ''' existing ones.
    ''' </summary>
    Private Sub site_AddedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) Handles mySite.AddedNecessitationDependency
        AddDependencyHandlers(args.Item)
    End Sub

    Private Sub site_RemovedNecessitationDependency(sender As Site, args As ModifiedListWithUndoEventArgs(Of SiteNecessitationDependency)) Handles mySite.RemovedNecessitationDependency
        RemoveDependencyHandlers(args.Item)
    End Sub

    Private Sub AddDependencyHandlers(dep As SiteNecessitationDependency)
        If dep IsNot Nothing Then
            AddHandler dep.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
            AddDependencyTermHandlers(dep)
        End If
    End Sub

    ''' <summary>
    ''' Has no null check of its own; its only caller, AddDependencyHandlers, checks dep first.
    ''' </summary>
    Private Sub AddDependencyTermHandlers(dep As SiteNecessitationDependency)
        AddHandler dep.TargetTerm.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
        For Each dt In dep.Terms
            AddHandler dt.PropertyChanged, AddressOf dep_PropertyChanged_Invalidate
        Next
    End Sub

    ''' <summary>
    ''' A repaint is enough because the column values are recomputed from the dependency in
    ''' GetUnboundValue on each paint.
    ''' </summary>
    Private Overloads Sub dep_PropertyChanged_Invalidate(sender As Object, args As EventArgs)
        gridNecDeps.Invalidate()
    End Sub

#End Region

    ''' <summary>
    ''' MyDataTester.Test is run for each bound row, and its log is wrapped in a one-element array
    ''' for Merge.
    ''' </summary>
    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim myLogs(0 To 0) As Log
        myLogs(0) = UpdateRowErrors(Of SiteNecessitationDependency)(gridNecDeps, AddressOf MyDataTester.Test, True, False)
        Return errLog.Merge(myLogs)
    End Function

    ''' <summary>
    ''' Closes the four popup forms owned by this control and detaches from the site so its
    ''' dependencies stop calling into a disposed grid.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        _specSelector.Close()
        _realSelector.Close()
        _varSelector.Close()
        _termEditor.Close()

        RemoveSiteHandlers()
    End Sub

    ''' <summary>
    ''' With no site, the grid is bound to the dependency type itself rather than to a list.
    ''' </summary>
    Private Sub RebindDepsGrid()
        If mySite Is Nothing Then
            gridNecDeps.DataSource = GetType(SiteNecessitationDependency)
        Else
            gridNecDeps.DataSource = mySite.NecessitationDependencies
        End If
    End Sub

#Region "Control Handlers"
    ''' <summary>
    ''' The popups are created once and reused on every open; _realSelector and _specSelector take
    ''' turns as the suboption popup.
    ''' </summary>
    Private ReadOnly _specSelector As New ucSingleSpecSelector()
    Private ReadOnly _realSelector As New ucRealizationSelector()
    Private ReadOnly _varSelector As New ucVariableSelector()
    Private ReadOnly _termEditor As New ucDepTermEditor()

    Private Sub cddcTargetEnt_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcTargetEnt.BeforeDropDownOpen
        ' The site is assigned again on each open so the selector lists the current site's
        ' variables.
        _varSelector.Site = mySite
    End Sub

    Private Sub cddcTargetEnt_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTargetEnt.DropDownOpened
        ' The dependency may be Nothing on a new row, in which case the selector's selection is
        ' cleared.
        _varSelector.GrabFocus()

        'set the selected variable based on the dependency
        Dim dep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row)
        _varSelector.SelectedVariable = dep?.TargetOption
    End Sub

    Private Sub cddcTargetEnt_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTargetEnt.DropDownClosed
        'set the target variable based on the user's selection
        Dim dep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row)
        If dep IsNot Nothing Then
            ' Assigning TargetOption raises the dependency's change event, which repaints the
            ' grid; the editor text is then updated to the option's ToString, or to empty when
            ' nothing was chosen.
            dep.TargetOption = _varSelector.SelectedVariable
            cddcTargetEnt.Text = If(dep.TargetOption Is Nothing, String.Empty, dep.TargetOption.ToString)
        End If
    End Sub
    Private Sub cddcTargetSubopt_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTargetSubopt.DropDownClosed
        'Deals with selection from the specification drop down or the realization drop down, sets the targetsuboption of the selected site dependency
        Dim selectedRow = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row)

        If selectedRow IsNot Nothing Then
            ' The active popup decides the stored form: a complex target stores the realization's
            ' StringID (Nothing if none), and a specified target stores the spec's GUID, or
            ' Guid.Empty when no spec is chosen.
            If cddcTargetSubopt.DropDownForm Is _realSelector Then
                Dim selectedReal = _realSelector.SelectedRealization
                selectedRow.TargetSuboption = selectedReal?.StringID
            ElseIf cddcTargetSubopt.DropDownForm Is _specSelector Then
                Dim selectedSpec = _specSelector.SelectedSpec
                selectedRow.TargetSuboption = If(selectedSpec Is Nothing, Guid.Empty, selectedSpec.GUID)
            End If
            cddcTargetSubopt.Text = selectedRow.SuboptionDisplayName
        End If
    End Sub

    Private Sub gridNecDeps_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridNecDeps.BeforeEdit
        ' A row with no bound item (the new-row line) allows only the target column; any other
        ' column's edit is cancelled.
        Dim selecteddep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, e.Row)
        Dim targetCol = gridNecDeps.Cols.Item("TargetOptionCol").Index
        If selecteddep Is Nothing Then
            e.Cancel = Not (targetCol = e.Col)
            Return
        End If

        Dim targetSuboptCol = gridNecDeps.Cols.Item("TargetSuboptionCol").Index
        Dim termsCol = gridNecDeps.Cols.Item("TermsCol").Index
        ' Example: with a target set but TargetSuboption still Nothing, the suboption column opens
        ' but the terms column is cancelled; once a suboption is set, all three columns open.
        If selecteddep.TargetOption Is Nothing Then
            'cannot edit the suboption nor the or'ed dependency
            If e.Col = targetSuboptCol OrElse e.Col = termsCol Then
                e.Cancel = True
                Return
            End If
        End If

        If selecteddep.TargetSuboption Is Nothing Then
            'cannot edit the or'ed dependency
            If e.Col = termsCol Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub gridNecDeps_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridNecDeps.GetUnboundValue
        ' Values are computed on demand for each cell; rows with no bound dependency are left
        ' empty.
        Dim myDep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, e.Row)
        If myDep IsNot Nothing Then
            Dim targetCol = gridNecDeps.Cols.Item("TargetOptionCol").Index
            Dim targetSuboptCol = gridNecDeps.Cols.Item("TargetSuboptionCol").Index
            Dim termsCol = gridNecDeps.Cols.Item("TermsCol").Index
            If e.Col = targetCol Then
                e.Value = myDep.TargetOption
            ElseIf e.Col = targetSuboptCol Then
                e.Value = myDep.SuboptionDisplayName
            ElseIf e.Col = termsCol Then
                ' The terms column shows a count phrase built by MakePluralPhrase from the number
                ' of terms, followed by " Defined".
                e.Value = MakePluralPhrase("Term", myDep.Terms.Count, False, True) & " Defined"
            End If
        End If
    End Sub
    Private Sub cddcTargetSubopt_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcTargetSubopt.BeforeDropDownOpen
        ' Opening is cancelled when the current row has no dependency.
        Dim selectedDep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row) 'There needs to be a valid selected dependency.
        If selectedDep Is Nothing Then
            e.Cancel = True
            Return
        Else
            ' A target implementing IComplexOption gets the realization selector; any other
            ' target, including Nothing, gets the specification selector.
            cddcTargetSubopt.DropDownForm = Global.Common.Util.UtilFuncs.IIf(Of DropDownForm)(TypeOf selectedDep.TargetOption Is IComplexOption, _realSelector, _specSelector)
        End If
    End Sub
    Private Sub cddcTargetSubopt_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTargetSubopt.DropDownOpened
        'When the dropdown opens, a dependency would need to be selected, so look for the selected dep and set the dropdown's fillers accordingly here.
        Dim selectedDep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row)
        ' The popup lists are rebuilt from the row's current target on every open, so a changed
        ' target never shows stale choices.
        If selectedDep IsNot Nothing Then
            Dim tOpt = selectedDep.TargetOption
            If TypeOf tOpt Is IComplexOption Then
                Dim t = CType(tOpt, IComplexOption)
                'A complex option contains multiple datum, which correspond to a possible selection in the drop down list. 
                Dim rl As New UIDObservableKeyedBindingList(Of IComplexOptionRealization)(t.Enumerate(False), 0, SortType.Default)
                'Sets the realization drop down list to have items from the complex option.
                _realSelector.Realizations = rl
                ' The realization whose StringID equals the row's SuboptionDisplayName is
                ' preselected; when none matches, the selection stays Nothing.
                Dim selectedRealStringID = selectedDep.SuboptionDisplayName
                Dim currentSelectedReal As IComplexOptionRealization = Nothing
                For Each eachReal In rl
                    If eachReal.StringID = selectedRealStringID Then
                        currentSelectedReal = eachReal
                        Exit For
                    End If
                Next
                'With the way the drop down is set up, the drop down displays the selectedRealization so we do not have to manually put the string in the drop down normally.
                _realSelector.SelectedRealization = currentSelectedReal
            ElseIf TypeOf tOpt Is ISpecifiedBase Then
                Dim t = CType(tOpt, ISpecifiedBase)
                ' The specification list is built from the target's BaseSpecifications and keyed
                ' by GUID, which TryGetItem uses below.
                Dim sl As New UIDObservableKeyedBindingListWithUndo(Of Specification)(t.BaseSpecifications, 0, SortType.Default)
                'Sets the specifications list drop down to have items from the option's BaseSpecifications property.
                _specSelector.Specifications = sl
                'Checking for the selected dep's targetsuboption to grab the appropriate specification and selecting it in the drop down.
                If selectedDep.TargetSuboption IsNot Nothing Then
                    ' For specified targets the suboption is stored as a Guid, so it is converted
                    ' back here; when TryGetItem finds no match, spec stays Nothing and the
                    ' selection is cleared.
                    Dim targID As Guid = CType(selectedDep.TargetSuboption, Guid)
                    Dim spec As Specification = Nothing
                    sl.TryGetItem(targID, spec)
                    _specSelector.SelectedSpec = spec
                End If
            End If
        End If
    End Sub

    Private Sub cddcTerms_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTerms.DropDownOpened
        Dim dep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.Row)

        ' The term editor gets the row's dependency, which may be Nothing, and the site, and then
        ' shows its error indicators at once.
        _termEditor.Dependency = dep
        _termEditor.Site = mySite
        _termEditor.UpdateAllErrorIndicators(Nothing)

    End Sub

    Private Sub gridNecDeps_MouseMove(sender As Object, e As MouseEventArgs) Handles gridNecDeps.MouseMove
        ' When HandleAllToolTip returns True the handler stops; otherwise the tip describes the
        ' dependency under the mouse.
        If toolTip Is Nothing OrElse HandleAllToolTip(gridNecDeps, DEP_PROP_DESC, toolTip, 13, e, False, False, True, 8, True) Then Return

        Dim dep = GetBoundRowItem(Of SiteNecessitationDependency)(gridNecDeps, gridNecDeps.MouseRow)
        ' Rows with no dependency clear the tip so no stale description lingers.
        If dep Is Nothing Then
            toolTip?.SetToolTip(gridNecDeps, Nothing)
            Return
        End If
        If toolTip IsNot Nothing Then
            Dim curTip = toolTip.GetToolTip(gridNecDeps)
            Dim newTip = dep.Describe(True)
            ' The tip is replaced only when the description changes, which avoids resetting it on
            ' every mouse move within the same row.
            If Not curTip = newTip Then toolTip.SetToolTip(gridNecDeps, newTip)
        End If
    End Sub

#End Region '  Control Handlers

#End Region '  Handlers

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region '  Methods

    ''' <summary>
    ''' Supplies the per-row checks: Test drives the grid's row error indicators, and both TestEntry
    ''' overrides return empty logs.
    ''' </summary>
    Private Class MyDataTester : Inherits DataTester

        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Row errors are whatever the dependency's own VerifyUsability reports.
        ''' </summary>
        Public Shared Function Test(mgDep As SiteNecessitationDependency) As Log
            Return mgDep.VerifyUsability(Nothing)
        End Function

        Public Overrides Function TestEntry(entry As WizardTreeEntry) As Log
            Return New Log()
        End Function

        ''' <summary>
        ''' Reports to-do items found in the dependency's notes through CheckNotesForToDos.
        ''' </summary>
        Public Shared Function TaskTest(mgDep As SiteNecessitationDependency) As Log
            Return mgDep.CheckNotesForToDos(Nothing, True)
        End Function

    End Class

End Class
