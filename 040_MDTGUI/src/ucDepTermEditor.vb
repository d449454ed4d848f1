' A grid editor for the terms of one SiteNecessitationDependency: setting Dependency rebinds
' gridTerms to the dependency's Terms, and each row is edited through two drop-down editors wired
' in OnLoad. The drop-down for the term's variable uses _varSelector, and the drop-down for its
' choice uses either _specSelector or _realSelector, depending on the type of the row's
' OptionEntity. Each drop-down follows the same cycle: before opening it loads its selector from
' the current bound row, and on closing it writes the selection back to that row. Site must be set
' before the variable drop-down opens, because it is passed to _varSelector on assignment, in
' OnLoad and on every open. UpdateAllErrorIndicators marks rows whose terms fail their own
' usability check.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1Common
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util
Imports MDT.GUI.Collections
Imports MDT.GUI.Logging
Imports System.ComponentModel

Public Class ucDepTermEditor

#Region "Constants"

    ''' <summary>
    ''' Tooltip text for each grid column, keyed by the same column names that OnLoad and the event
    ''' handlers use to look up columns.
    ''' </summary>
    Private Shared ReadOnly DEP_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String)

#End Region ' "Constants"

#Region "Constructor"
    Shared Sub New()
        DEP_PROP_DESC = New Common.Collections.Dictionary(Of String, String)() From {
            {"OptionEntityCol", "Select the variable for this term."},
            {"SuboptionEntityCol", "Select the specific variable choice for this term."}}
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region ' Constructor

#Region "Fields"

    Private _site As Site = Nothing

    Private WithEvents myDep As SiteNecessitationDependency = Nothing

    Private ReadOnly _varSelector As ucVariableSelector = New ucVariableSelector()
    Private ReadOnly _specSelector As ucSingleSpecSelector = New ucSingleSpecSelector()
    Private ReadOnly _realSelector As ucRealizationSelector = New ucRealizationSelector()

    Protected WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip = Nothing

#End Region ' "Fields"

#Region "Properties"

    ''' <summary>
    ''' Assigning a dependency immediately rebinds the grid through Reload, so a Nothing value
    ''' leaves an empty grid with the DependencyTerm columns.
    ''' </summary>
    Public Property Dependency() As SiteNecessitationDependency
        Get
            Return myDep
        End Get
        Set
            myDep = Value
            Reload()
        End Set
    End Property

    ''' <summary>
    ''' Passes the site on to the variable selector at once, so a drop-down opened later sees the
    ''' current site.
    ''' </summary>
    Public Property Site() As Site
        Get
            Return _site
        End Get
        Set
            _site = Value
            _varSelector.Site = _site
        End Set
    End Property

#End Region ' Properties

#Region "Functions"

    Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
        toolTip = newTip
    End Sub

    ''' <summary>
    ''' Skips the call when there is no tooltip component or the text is unchanged, which avoids
    ''' resetting a tooltip that is already shown.
    ''' </summary>
    Public Sub SetToolTip(content As String)
        If toolTip Is Nothing OrElse toolTip.GetToolTip(Me) = content Then
            Return
        End If
        toolTip.SetToolTip(Me, content)
    End Sub

    ''' <summary>
    ''' In debug builds, also prints the dependency's own usability errors. In every build, the
    ''' returned log is whatever the row-level checks merge into it.
    ''' </summary>
    Public Overridable Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

#If DEBUG Then
        If Not myDep Is Nothing AndAlso myDep.VerifyUsability(errLog).HasErrors Then
            Debug.Print(myDep.GetType().Name + " Invalid: " & errLog.ToString())
        End If
#End If

        UpdateRowErrorIndicators(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' The selectors become the editors' drop-down forms only here, so the column editors are not
    ''' active before the control loads.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        _varSelector.Site = _site

        ' Wire forms to controls
        ' Attach editor control
        cddcTermEntity.DropDownForm = _varSelector
        cddcTermChoice.DropDownForm = _realSelector
        With Me.gridTerms
            .Cols("OptionEntityCol").Editor = Me.cddcTermEntity
            .Cols("SuboptionEntityCol").Editor = Me.cddcTermChoice

        End With
    End Sub

    ''' <summary>
    ''' Clearing DataSource detaches the grid from the dependency's Terms list once the form closes.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        gridTerms.DataSource = Nothing
    End Sub

    Protected Overridable Function UpdateRowErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        ' Each bound DependencyTerm is checked through Test, and the per-row results are merged
        ' into errLog.
        Return errLog.Merge(FlexGrid.UtilFuncs.UpdateRowErrors(Of DependencyTerm)(gridTerms, Function(t) Me.Test(t), True, False))
    End Function

    Private Function Test(depTerm As DependencyTerm) As Log
        Return depTerm.VerifyUsability(Nothing)
    End Function
#End Region ' Functions

#Region "Event Handlers"
    Private Sub gridTerms_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridTerms.MouseMove

        ' Without a tooltip component assigned through ResetToolTip, mouse movement over the grid
        ' does nothing.
        If toolTip Is Nothing Then
            Return
        End If

        C1Common.UtilFuncs.HandleAllToolTip(gridTerms, DEP_PROP_DESC, toolTip, 13, e, True, False, True, 8, True)

    End Sub

    Private Sub Reload()
        If Me.myDep Is Nothing Then
            ' Binding to the type rather than Nothing keeps the columns of DependencyTerm while
            ' showing no rows.
            Me.gridTerms.DataSource = GetType(DependencyTerm)
        Else
            Me.gridTerms.DataSource = Me.myDep.Terms
        End If
    End Sub

    Private Sub cddcTermEntity_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcTermEntity.BeforeDropDownOpen
        ' The dependency's TargetOption is passed in the entity list when reloading the selector;
        ' this handler reads myDep without a null check.
        _varSelector.Reload(_site, New IEntity() {myDep.TargetOption})
    End Sub

    Private Sub cddcTermEntity_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTermEntity.DropDownOpened
        _varSelector.GrabFocus()

        ' The current selection is preloaded from the current row, or cleared when the row has no
        ' bound term, such as a new row.
        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)
        If myBoundRowItem Is Nothing Then
            _varSelector.SelectedVariable = Nothing
        Else
            _varSelector.SelectedVariable = myBoundRowItem.OptionEntity
        End If
    End Sub

    Private Sub cddcTermEntity_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTermEntity.DropDownClosed
        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)
        If myBoundRowItem Is Nothing Then
            Return
        End If
        myBoundRowItem.OptionEntity = _varSelector.SelectedVariable
        ' Setting Text makes the cell show the new entity at once, or an empty string when no
        ' variable was chosen.
        cddcTermEntity.Text = If(myBoundRowItem.OptionEntity Is Nothing, String.Empty, myBoundRowItem.OptionEntity.ToString())
    End Sub

    Private Sub gridTerms_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridTerms.BeforeEdit
        ' The variable column is always editable, so the checks below apply only to other columns.
        If gridTerms.Cols("OptionEntityCol").Index = e.Col Then
            Return
        End If

        Dim dt As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)
        Dim suboptionIndex = gridTerms.Cols("SuboptionEntityCol").Index
        ' The choice column cannot be edited on a row with no bound term, or before the term has a
        ' variable, since the choice drop-down depends on that variable.
        If dt Is Nothing AndAlso e.Col = suboptionIndex Then
            e.Cancel = True
            Return
        End If

        If e.Col = suboptionIndex AndAlso dt.OptionEntity Is Nothing Then
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Both editor columns are unbound: the variable column shows the entity object itself, and the
    ''' choice column shows the term's display name, not the stored SuboptionEntity.
    ''' </summary>
    Private Sub gridTerms_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridTerms.GetUnboundValue
        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, e.Row)
        If myBoundRowItem Is Nothing Then
            Return
        End If

        Dim optionIndex = gridTerms.Cols("OptionEntityCol").Index
        Dim suboptionIndex = gridTerms.Cols("SuboptionEntityCol").Index
        If optionIndex = e.Col Then
            e.Value = myBoundRowItem.OptionEntity
        ElseIf suboptionIndex = e.Col Then
            e.Value = myBoundRowItem.SuboptionDisplayName
        End If
    End Sub

    Private Sub cddcTermChoice_BeforeDropDownOpen(sender As Object, e As CancelEventArgs) Handles cddcTermChoice.BeforeDropDownOpen
        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)
        If myBoundRowItem Is Nothing Then
            e.Cancel = True
            Return
        End If
        ' Any OptionEntity that is not an IComplexOption, Nothing included, gets the specification
        ' selector. Only complex options get the realization selector.
        cddcTermChoice.DropDownForm = Common.Util.UtilFuncs.IIf(Of DropDownForm)(TypeOf myBoundRowItem.OptionEntity IsNot IComplexOption, _specSelector, _realSelector)
    End Sub

    Private Sub cddcTermChoice_DropDownOpened(sender As Object, e As EventArgs) Handles cddcTermChoice.DropDownOpened

        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)
        If myBoundRowItem Is Nothing Then
            Return
        End If

        Dim optionEntity = myBoundRowItem.OptionEntity
        Dim myComplexOption = TryCast(optionEntity, IComplexOption)
        If myComplexOption IsNot Nothing Then
            ' The realizations are matched by comparing StringID with the term's display name. For
            ' example, with StringIDs "A" and "B" and a display name of "B", the second
            ' realization is preselected, and if nothing matches the selection is Nothing.
            Dim variableReals As New UIDObservableKeyedBindingList(Of IComplexOptionRealization)(myComplexOption.Enumerate(False), 0, SortType.Default)
            _realSelector.Realizations = variableReals
            Dim targetDisplay = myBoundRowItem.SuboptionDisplayName
            Dim targetReal As IComplexOptionRealization = Nothing
            For Each real In variableReals
                If real.StringID = targetDisplay Then
                    targetReal = real
                    Exit For
                End If
            Next

            _realSelector.SelectedRealization = targetReal
            Return
        Else
            Dim mySpecBase = TryCast(optionEntity, ISpecifiedBase)
            If mySpecBase IsNot Nothing Then
                ' The stored SuboptionEntity is unboxed as a Guid and looked up in the base
                ' specifications, with Guid.Empty used when nothing is stored yet.
                Dim mySpecificationList = New UIDObservableKeyedBindingListWithUndo(Of Specification)(mySpecBase.BaseSpecifications, 0, SortType.Default)
                _specSelector.Specifications = mySpecificationList
                Dim currGuid As Guid = If(myBoundRowItem.SuboptionEntity Is Nothing, Guid.Empty, DirectCast(myBoundRowItem.SuboptionEntity, Guid))
                Dim targetSpec As Specification = Nothing
                mySpecificationList.TryGetItem(currGuid, targetSpec)
                _specSelector.SelectedSpec = targetSpec
            End If
        End If

    End Sub

    Private Sub cddcTermChoice_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcTermChoice.DropDownClosed
        Dim myBoundRowItem As DependencyTerm = FlexGrid.UtilFuncs.GetBoundRowItem(Of DependencyTerm)(gridTerms, gridTerms.Row)

        If myBoundRowItem IsNot Nothing Then
            ' The kind of value written back depends on which selector was open: a realization
            ' stores its StringID or Nothing, and a specification stores its GUID or Guid.Empty.
            If cddcTermChoice.DropDownForm Is _realSelector Then
                Dim r = _realSelector.SelectedRealization
                myBoundRowItem.SuboptionEntity = If(r Is Nothing, Nothing, r.StringID)
            ElseIf cddcTermChoice.DropDownForm Is _specSelector Then
                Dim sp = _specSelector.SelectedSpec
                myBoundRowItem.SuboptionEntity = If(sp Is Nothing, Guid.Empty, sp.GUID)
            End If
            ' The cell text is refreshed from the term's display name after the write-back, so it
            ' matches what GetUnboundValue will show.
            cddcTermChoice.Text = myBoundRowItem.SuboptionDisplayName
        End If
    End Sub
#End Region ' Event Handlers


End Class
