' Validates suboption dependencies and their terms, orders dependencies by target option, and
' routes the dependency and term grids' copy, message and row-drag actions to the model.
' MyModelDataTester logs problems into a Log and skips any dependency that is not selected. Test
' on a single dependency sums up term problems as one entry, while TestFull and the whole-model
' Test log each term problem. Row drags are cancelled in the grid and replayed as Move on the
' model's lists, so row order comes from the model. The shared constructor fills the property
' description tables and the relative-importance choice string once for the class.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports System.ComponentModel
Imports System.Reflection
Imports DRANONO
Imports Common
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Budgeting
Partial Public Class frmEditModelSuboptionDependencies : Inherits TMOModelForm

    ''' <summary>
    ''' Shared OK-style message managers of a fixed 500 by 125 size, one for each kind of failed
    ''' edit, told apart by the text passed as their last argument.
    ''' </summary>
    Protected Shared ReadOnly MMRemoveFailed As New Common.Logging.GUI.LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Deletion Failed")
    Protected Shared ReadOnly MMAddFailed As New Common.Logging.GUI.LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Addition Failed")
    Protected Shared ReadOnly MMCantAddTerm As New Common.Logging.GUI.LogMessageManager( _
        Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
        "", "", -1, True, False, "Term Addition Failed")

    ''' <summary>
    ''' Shared empty binding lists, one for each element type the grids show (necessitations,
    ''' obviations and terms).
    ''' </summary>
    Private Shared ReadOnly EMPTY_NEC_SUBOPT_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency)
    Private Shared ReadOnly EMPTY_OBV_SUBOPT_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency)
    Private Shared ReadOnly EMPTY_DEP_TERM_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of SuboptionDependencyTerm)

    ''' <summary>
    ''' Looked up once by name from the SuboptionDependency type; if the property is renamed,
    ''' TypeDescriptor yields Nothing here.
    ''' </summary>
    Private Shared ReadOnly TARGET_SUBOPT_PROP As PropertyDescriptor = TypeDescriptor.GetProperties( _
        GetType(SuboptionDependency))("TargetSuboption")

    Private ReadOnly _opProg As New CountProgressStore(0, 0)
    Private _inDragMode As Boolean = False

    ''' <summary>
    ''' Runs once, before the class is first used, so the description tables and combo string are
    ''' ready before any form instance is built.
    ''' </summary>
    Shared Sub New()
        Dim tmp As New Common.Collections.Dictionary(Of String, String)(7)

        tmp.Add("StringID", "The name of the dependency.")
        tmp.Add("IsSelected", "Whether or not this dependency is selected for inclusion in the model.")
        tmp.Add("TargetSuboption", "The suboption for which a dependency is being defined.")
        tmp.Add("TargetOption", "The option to which the target suboption belongs.")
        tmp.Add("RelativeImportance", "The importance of the dependency relative to all other responses.")
        tmp.Add("Stiffness", "How strictly to enforce compliance for this dependency.")
        tmp.Add("Applicability", "Modify the time periods for which this dependency must be applied.")
        tmp.Add("Notes", "Any user supplied notes associated with the constraint.")

        ' Keys are property names of a dependency; values are the help text for each property.
        DEP_PROP_DESCS = tmp

        tmp = New Common.Collections.Dictionary(Of String, String)(2)

        tmp.Add("StringID", "The name of the dependency term.")
        tmp.Add("Notes", "Any user supplied notes associated with the dependency term.")

        ' Terms have only a name and notes, so their table holds just these two entries.
        TERM_PROP_DESCS = tmp

        ' Appends 101 choices from 0 to 10 in steps of 0.1, each preceded by "|": i = 25 gives
        ' "|2.5". ToString uses the current culture, so the decimal separator may be a comma.
        For i As Integer = 0 To 100
            REL_IMPS_COMBO_STR = REL_IMPS_COMBO_STR & "|" & (CDbl(i) / 10.0R).ToString()
        Next i
    End Sub

    ''' <summary>
    ''' Gathers validation checks for this form into Log objects; every entry point returns its log
    ''' unchanged when the dependency under test is not selected.
    ''' </summary>
    Private Class MyModelDataTester : Inherits ModelDataTester
        ''' <summary>
        ''' Ignores the entry and manager it is given and always validates the whole model.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As Common.Wizard.GUI.WizardTreeEntry, ByVal mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return MyModelDataTester.Test(Model)
        End Function

        ''' <summary>
        ''' Convenience overload that starts from a fresh log.
        ''' </summary>
        Public Shared Function Test(ByVal dt As SuboptionDependencyTerm) As Common.Logging.Log
            Return Test(dt, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' Runs the term's own checks, then the parent dependency's checks that are limited to this
        ''' term. The uselessness check runs only when the parent is an obviation dependency.
        ''' </summary>
        Public Shared Function Test(ByVal dt As SuboptionDependencyTerm, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Dim dep As SuboptionDependency = dt.SuboptionDependency
            If (Not dep.IsSelected) Then Return errLog
            errLog.AddEntry(dt.CheckNotes)
            errLog.AddEntry(dt.CheckStringID)
            dt.CheckHasSuboptions(errLog)
            dt.CheckAllSuboptsUsable(errLog)
            dep.CheckForSelfReference(dt, errLog)
            dep.CheckForSameOptionReference(dt, errLog)
            dep.CheckForDuplicateTerms(dt, errLog)
            Dim obv As ObviationModelSuboptionDependency = TryCast(dep, ObviationModelSuboptionDependency)
            If (obv IsNot Nothing) Then obv.CheckForUselessness(dt, errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal res As ModelSuboptionDependency) As Common.Logging.Log
            Return Test(res, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' Shared base for Test and TestFull: it checks the dependency's own fields, target,
        ''' references and time applicability, but runs no per-term checks.
        ''' </summary>
        Public Shared Function TestAllButTerms(ByVal sod As ModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            errLog.AddEntry(sod.CheckStringID)
            errLog.AddEntry(sod.CheckNotes)
            sod.CheckHasTarget(errLog)
            sod.CheckTargetIsSelected(errLog)
            sod.CheckForSelfReferences(errLog)
            sod.CheckForSameOptionReferences(errLog)
            sod.CheckForDuplicateTerms(errLog)
            sod.CheckHasTerms(errLog)
            sod.CheckHasApplicableTimes(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Term checks go into a separate log, so errLog gets at most one summary entry. If the
        ''' term log holds a warning and an error, the summary is added at the category reported by
        ''' MostSeriousEntryCategory.
        ''' </summary>
        Public Shared Function Test(ByVal sod As ModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            TestAllButTerms(sod, errLog)
            Dim termsLog As Common.Logging.Log = sod.CheckTerms(Nothing)
            Dim od As ObviationModelSuboptionDependency = TryCast(sod, ObviationModelSuboptionDependency)
            If (od IsNot Nothing) Then od.CheckForUselessTerms(termsLog)
            If (Not termsLog.IsEmpty) Then errLog.AddEntry(termsLog.MostSeriousEntryCategory, "Terms of this dependency require attention.", Nothing)
            Return errLog
        End Function

        ''' <summary>
        ''' Unlike Test, CheckTerms writes each term problem straight into errLog. VB picks this
        ''' overload from the static type of the argument, so callers must hold an obviation-typed
        ''' reference to get the model-level obviation check.
        ''' </summary>
        Public Shared Function TestFull(ByVal sod As ObviationModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            TestAllButTerms(sod, errLog)
            sod.Model.CheckNotObviatingAllSuboptionsOfOption(sod, errLog)
            sod.CheckTerms(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Necessitation counterpart: adds the model-wide check against necessitating several
        ''' suboptions of one option.
        ''' </summary>
        Public Shared Function TestFull(ByVal sod As NecessitationModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            TestAllButTerms(sod, errLog)
            sod.Model.CheckNotNecessitatingMultipleSuboptionsOfOption(sod, errLog)
            sod.CheckTerms(errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' Chosen when the argument is typed only as the base dependency, so no model-level check
        ''' runs.
        ''' </summary>
        Public Shared Function TestFull(ByVal sod As ModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            TestAllButTerms(sod, errLog)
            sod.CheckTerms(errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal res As ObviationModelSuboptionDependency) As Common.Logging.Log
            Return Test(res, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' The cast makes the call bind to the base-dependency overload; without it this overload
        ''' would call itself without end.
        ''' </summary>
        Public Shared Function Test(ByVal sod As ObviationModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            ' Obviation checks run only after the general checks have filled the same log.
            Test(CType(sod, ModelSuboptionDependency), errLog)
            sod.CheckNotObviatingAllOfAnOption(errLog)
            sod.Model.CheckNotObviatingAllSuboptionsOfOption(sod, errLog)
            Return errLog
        End Function

        Public Shared Function Test(ByVal res As NecessitationModelSuboptionDependency) As Common.Logging.Log
            Return Test(res, New Common.Logging.Log)
        End Function

        ''' <summary>
        ''' Necessitation counterpart of the obviation Test above: general checks first, then the
        ''' necessitation-specific ones.
        ''' </summary>
        Public Shared Function Test(ByVal sod As NecessitationModelSuboptionDependency, ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            If (Not sod.IsSelected) Then Return errLog
            Test(CType(sod, ModelSuboptionDependency), errLog)
            sod.CheckForSameOptionRequires(errLog)
            sod.CheckForImpossibleTerms(errLog)
            sod.Model.CheckNotNecessitatingMultipleSuboptionsOfOption(sod, errLog)
            Return errLog
        End Function

        ''' <summary>
        ''' The loops below are typed by dependency kind, so each TestFull call binds to its
        ''' kind-specific overload. They then add checks that TestFull leaves out. Unselected
        ''' dependencies add nothing.
        ''' </summary>
        Public Shared Function Test(ByVal m As Model) As Common.Logging.Log
            Dim errLog As New Common.Logging.Log

            m.CheckHasResponseFunctions(errLog)

            For Each dep As NecessitationModelSuboptionDependency In m.NecessitationSuboptionDependencies
                If (dep.IsSelected) Then
                    TestFull(dep, errLog)
                    dep.CheckForSameOptionRequires(errLog)
                    dep.CheckForImpossibleTerms(errLog)
                End If
            Next

            For Each dep As ObviationModelSuboptionDependency In m.ObviationSuboptionDependencies
                If (dep.IsSelected) Then
                    TestFull(dep, errLog)
                    dep.CheckNotObviatingAllOfAnOption(errLog)
                    dep.CheckForUselessTerms(errLog)
                End If
            Next

            Return errLog
        End Function

        ''' <summary>
        ''' The model passed here is the one TestEntry later validates.
        ''' </summary>
        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class

    ''' <summary>
    ''' Sorts dependencies by the option that owns their target suboption and flips the sign for
    ''' descending order.
    ''' </summary>
    Private Class TargetOptionComparer(Of DepT As ModelSuboptionDependency) : Implements Common.Collections.IDirectionAwareComparer(Of DepT)
        Protected _sortDir As SortFlags
        ''' <summary>
        ''' Only SortFlags.Descending reports Descending; any other flag value reports Ascending.
        ''' </summary>
        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements Common.Collections.IDirectionAwareComparer(Of DepT).Direction
            Get
                If (_sortDir = SortFlags.Descending) Then
                    Return ListSortDirection.Descending
                Else
                    Return ListSortDirection.Ascending
                End If
            End Get
        End Property

        Public Function Compare(ByVal x As DepT, ByVal y As DepT) As Integer Implements System.Collections.Generic.IComparer(Of DepT).Compare
            Dim mult As Integer

            If (_sortDir = SortFlags.Descending) Then
                mult = -1
            Else
                mult = 1
            End If

            ' A missing target suboption counts as a missing option.
            Dim xOption As TechnologyOption = If(x.TargetSuboption Is Nothing, Nothing, x.TargetSuboption.Option)
            Dim yOption As TechnologyOption = If(y.TargetSuboption Is Nothing, Nothing, y.TargetSuboption.Option)

            ' Missing options sort first in ascending order and last in descending order. With x
            ' missing and y present in ascending order, mult is 1 and the result is -1. Two
            ' missing options compare equal.
            If (xOption Is Nothing) Then
                Return If(yOption IsNot Nothing, -mult, 0)
            ElseIf (yOption Is Nothing) Then
                Return mult
            Else
                ' Both options are present, so they are ordered by their string IDs.
                Return mult * Common.Identified.StringIdentifiedComparer(Of TechnologyOption).INSTANCE.Compare(xOption, yOption)
            End If
        End Function

        Public Sub New(ByVal sortDir As SortFlags)
            _sortDir = sortDir
        End Sub
    End Class

    ''' <summary>
    ''' Builds only the controls; no model, parent or utilities are attached.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal model As Model, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub

#Region "Grid Declaration"
    ''' <summary>
    ''' Reacts only to a left double-click on a real column (HitTest gives a negative column outside
    ''' them). The caption must match exactly, so renaming the column stops the term editor from
    ''' opening.
    ''' </summary>
    Private Sub gridNecDepTerm_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridNecTerms.MouseDoubleClick
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridNecTerms.HitTest(e.X, e.Y)
            If (ht.Column >= 0 AndAlso gridNecTerms.Cols(ht.Column).Caption = "Elements (or'ed)") Then EditSuboptDepTerms(gridNecSuboptDep, gridNecTerms)
        End If
    End Sub

    Private Sub gridObvDepTerm_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridObvTerms.MouseDoubleClick
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            Dim ht As C1.Win.C1FlexGrid.HitTestInfo = gridObvTerms.HitTest(e.X, e.Y)
            If (ht.Column >= 0 AndAlso gridObvTerms.Cols(ht.Column).Caption = "Elements (or'ed)") Then EditSuboptDepTerms(gridObvSuboptDep, gridObvTerms)
        End If
    End Sub

    ''' <summary>
    ''' Each copy handler differs only in grid and mode: DataAndAllHeaders copies headers with the
    ''' cells, DataOnly copies cells alone.
    ''' </summary>
    Private Sub cmsItemNecDepCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepCopyWithHead.Click
        CopyGridData(gridNecSuboptDep, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemNecDepCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepCopyWithoutHead.Click
        CopyGridData(gridNecSuboptDep, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemNecDepTermCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepTermCopyWithHead.Click
        CopyGridData(gridNecTerms, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemNecDepTermCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepTermCopyWithoutHead.Click
        CopyGridData(gridNecTerms, ClipboardCopyModeEnum.DataOnly)
    End Sub


    Private Sub cmsItemObvDepCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepCopyWithHead.Click
        CopyGridData(gridObvSuboptDep, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemObvDepCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepCopyWithoutHead.Click
        CopyGridData(gridObvSuboptDep, ClipboardCopyModeEnum.DataOnly)
    End Sub

    Private Sub cmsItemObvDepTermCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepTermCopyWithHead.Click
        CopyGridData(gridObvTerms, ClipboardCopyModeEnum.DataAndAllHeaders)
    End Sub

    Private Sub cmsItemObvDepTermCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepTermCopyWithoutHead.Click
        CopyGridData(gridObvTerms, ClipboardCopyModeEnum.DataOnly)
    End Sub

    ''' <summary>
    ''' With nothing selected the click does nothing. The header is reset on each click because
    ''' these four handlers share one message manager.
    ''' </summary>
    Private Sub cmsItemNecDepShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecDepShowAllMsgs.Click
        Dim nec As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        If (nec Is Nothing) Then Return
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & nec.GetTypeAndIDString
        ' Uses the necessitation-typed Test, which adds the necessitation checks to the general
        ' ones.
        MMShowAllMessages.Show(MyModelDataTester.Test(nec))
    End Sub

    Private Sub cmsItemNecTermShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemNecTermShowAllMsgs.Click
        Dim dt As SuboptionDependencyTerm = GetSelectedNecDepTerm()
        If (dt Is Nothing) Then Return
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & dt.GetTypeAndIDString
        MMShowAllMessages.Show(MyModelDataTester.Test(dt))
    End Sub

    Private Sub cmsItemObvDepShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvDepShowAllMsgs.Click
        Dim obv As ObviationModelSuboptionDependency = GetSelectedObvDep()
        If (obv Is Nothing) Then Return
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & obv.GetTypeAndIDString
        MMShowAllMessages.Show(MyModelDataTester.Test(obv))
    End Sub

    Private Sub cmsItemObvTermShowAllMsgs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemObvTermShowAllMsgs.Click
        Dim dt As SuboptionDependencyTerm = GetSelectedObvDepTerm()
        If (dt Is Nothing) Then Return
        MMShowAllMessages.HeaderText = "The following are all reported messages of " & dt.GetTypeAndIDString
        MMShowAllMessages.Show(MyModelDataTester.Test(dt))
    End Sub

    ''' <summary>
    ''' The grid's own row move is cancelled and the move is made on the model list instead. Grid
    ''' rows are offset by the fixed header rows: with one fixed row, dragging row 3 to position 1
    ''' gives Move(2, 0).
    ''' </summary>
    Private Sub gridNecSuboptDep_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridNecSuboptDep.BeforeDragRow
        e.Cancel = True
        Dim hdr As Integer = gridNecSuboptDep.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdr
        Dim toIdx As Integer = e.Position - hdr
        myModel.NecessitationSuboptionDependencies.Move(fromIdx, toIdx)
    End Sub

    ''' <summary>
    ''' Terms belong to the selected dependency. If none is selected, the drag is still cancelled
    ''' and nothing moves.
    ''' </summary>
    Private Sub gridNecTerms_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridNecTerms.BeforeDragRow
        e.Cancel = True
        Dim dep As NecessitationModelSuboptionDependency = GetSelectedNecDep()
        If (dep Is Nothing) Then Return

        Dim hdr As Integer = gridNecTerms.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdr
        Dim toIdx As Integer = e.Position - hdr

        dep.SuboptionTerms.Move(fromIdx, toIdx)
    End Sub

    ''' <summary>
    ''' Same replay as the necessitation grid, applied to the obviation list.
    ''' </summary>
    Private Sub gridObvSuboptDep_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridObvSuboptDep.BeforeDragRow
        e.Cancel = True
        Dim hdr As Integer = gridObvSuboptDep.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdr
        Dim toIdx As Integer = e.Position - hdr
        myModel.ObviationSuboptionDependencies.Move(fromIdx, toIdx)
    End Sub

    ''' <summary>
    ''' Same as the necessitation terms: the move goes into the selected obviation's term list.
    ''' </summary>
    Private Sub gridObvTerms_BeforeDragRow(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridObvTerms.BeforeDragRow
        e.Cancel = True
        Dim dep As ObviationModelSuboptionDependency = GetSelectedObvDep()
        If (dep Is Nothing) Then Return

        Dim hdr As Integer = gridObvTerms.Rows.Fixed
        Dim fromIdx As Integer = e.Row - hdr
        Dim toIdx As Integer = e.Position - hdr

        dep.SuboptionTerms.Move(fromIdx, toIdx)
    End Sub
#End Region

End Class
