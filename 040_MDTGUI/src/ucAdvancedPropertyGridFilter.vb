' A user control that keeps a semicolon-separated filter string in a text box in step with a set
' of check boxes, each tied to one fixed text fragment. Checking a box appends its fragment, and
' unchecking it removes the fragment. Every write to Filter re-derives all box states from the
' text by substring search and raises FilterChanged with the new text. Loading the control runs
' the same sync, so text set before it is shown is reflected in the boxes.
Imports C1.Win.C1Command
Imports DRANONO
Imports Common.Collections
Imports Common.Events

Public Class ucAdvancedPropertyGridFilter

#Region "Events"
    Public Event FilterChanged(sender As ucAdvancedPropertyGridFilter, args As SingleValueEventArgs(Of String))
#End Region
#Region "Constants, Variables, Properties"
    Private Const METRIC_FILTER_TXT As String = "Metric Values"
    Private Const VARIABLE_FILTER_TXT As String = "Variable Selections"
    ''' <summary>
    ''' The surrounding quotes keep the fragments apart: the text "Load Service" (with its quotes)
    ''' does not contain "Load" (with its quotes), because a space follows the word, not a quote.
    ''' </summary>
    Private Const LOAD_SVC_FILTER_TXT As String = """Load Service"""
    Private Const LOAD_FILTER_TXT As String = """Load"""
    ''' <summary>
    ''' One box adds and removes both quoted names as a single fragment that carries its own
    ''' separator.
    ''' </summary>
    Private Const MISSION_SVC_FILTER_TXT As String = """Mission Service"";""Mission Function Service"""
    Private Const GENERATION_FILTER_TXT As String = "Generation"
    Private Const RFG_FILTER_TXT As String = "Response Function Group"

    Public Property Filter As String
        Get
            Return txtFullFilter.Text
        End Get
        Set(value As String)
            txtFullFilter.Text = value
            ' Setting Checked here fires the box handlers, but they change nothing: a box turned
            ' on already finds its fragment in the text, and a box turned off finds none to
            ' remove.
            ResetChecks()
            RaiseEvent FilterChanged(Me, New SingleValueEventArgs(Of String)(value))
        End Set
    End Property
#End Region
#Region "Event Handling"
    ''' <summary>
    ''' Syncs the boxes with any Filter text assigned before the control loads.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ResetChecks()
    End Sub
#End Region
#Region "Functions"
    Private Sub ResetChecks()
        Dim filterTxt = Me.Filter
        ckbShowMetrics.Checked = filterTxt.Contains(METRIC_FILTER_TXT)
        ckbShowVariables.Checked = filterTxt.Contains(VARIABLE_FILTER_TXT)
        ckbShowLoadService.Checked = filterTxt.Contains(LOAD_SVC_FILTER_TXT)
        ckbShowLoadDemand.Checked = filterTxt.Contains(LOAD_FILTER_TXT)
        ckbShowMissionService.Checked = filterTxt.Contains(MISSION_SVC_FILTER_TXT)
        ckbShowGenFilter.Checked = filterTxt.Contains(GENERATION_FILTER_TXT)
        ckbShowRFGs.Checked = filterTxt.Contains(RFG_FILTER_TXT)
    End Sub

    ''' <summary>
    ''' Appends a fragment only if it is absent, and adds ';' only between non-empty text and the
    ''' fragment. For example, inserting "Generation" into "Metric Values" gives "Metric
    ''' Values;Generation", while inserting it into empty text gives "Generation".
    ''' </summary>
    Private Sub InsertFilterTxt(txt As String)
        Dim filterTxt As String = Me.Filter
        'prevent overwriting or doubling text
        If filterTxt.Contains(txt) = False Then
            'check for the separator
            If Not String.IsNullOrEmpty(filterTxt) AndAlso Not filterTxt.EndsWith(";") Then
                'add a separator between filter texts
                filterTxt &= ";"
            End If
            'add the filter text
            Me.Filter = filterTxt & txt
        End If
    End Sub

    ''' <summary>
    ''' Removes only the first occurrence, together with one trailing ';'. For example, "Metric
    ''' Values;Generation" minus "Metric Values" has idx 0 and length 13, and the character at 13 is
    ''' ';', so 14 characters go and "Generation" is left.
    ''' </summary>
    Private Sub RemoveFilterTxt(txt As String)
        Dim filterTxt As String = Me.Filter
        Dim idx = filterTxt.IndexOf(txt)
        If idx >= 0 Then
            Dim removeLen = txt.Length
            ' The bounds check covers a fragment that ends the text; then a preceding ';' may
            ' remain, and InsertFilterTxt avoids doubling it.
            If idx + removeLen < filterTxt.Length AndAlso CStr(filterTxt.Chars(idx + removeLen)) = ";" Then
                removeLen += 1
            End If
            Me.Filter = filterTxt.Remove(idx, removeLen)
        End If
    End Sub

    Private Sub OnCheckedChanged(ckBox As CheckBox, filter As String)
        If ckBox.Checked Then
            InsertFilterTxt(filter)
        Else
            RemoveFilterTxt(filter)
        End If
    End Sub
#End Region
#Region "Control Event Handling"
    Private Sub ckbShowMetrics_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowMetrics.CheckedChanged
        OnCheckedChanged(ckbShowMetrics, METRIC_FILTER_TXT)
    End Sub

    Private Sub ckbShowVariables_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowVariables.CheckedChanged
        OnCheckedChanged(ckbShowVariables, VARIABLE_FILTER_TXT)
    End Sub

    Private Sub ckbShowLoadService_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowLoadService.CheckedChanged
        OnCheckedChanged(ckbShowLoadService, LOAD_SVC_FILTER_TXT)
    End Sub

    Private Sub ckbShowMissionService_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowMissionService.CheckedChanged
        OnCheckedChanged(ckbShowMissionService, MISSION_SVC_FILTER_TXT)
    End Sub

    Private Sub ckbShowRFGs_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowRFGs.CheckedChanged
        OnCheckedChanged(ckbShowRFGs, RFG_FILTER_TXT)
    End Sub

    Private Sub ckbShowLoadDemand_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowLoadDemand.CheckedChanged
        OnCheckedChanged(ckbShowLoadDemand, LOAD_FILTER_TXT)
    End Sub

    Private Sub ckbShowGenFilter_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ckbShowGenFilter.CheckedChanged
        OnCheckedChanged(ckbShowGenFilter, GENERATION_FILTER_TXT)
    End Sub

#End Region
#Region "New"
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region
End Class
