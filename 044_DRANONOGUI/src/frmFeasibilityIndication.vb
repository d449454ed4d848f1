''' <summary>
''' Shows the feasibility indicator control in a resizable window bound to one ResultViewManager.
''' The public constructors store the manager, OnLoad hides the form buttons, passes the manager to
''' ucFeasIndicator and sets the title, and every ChangedStringID event from the manager rebuilds
''' the title until the form closes and drops the manager.
''' </summary>
Public Class frmFeasibilityIndication


    Protected Sub New()
        ' Designer path: no parent and no view manager, so myViewMgr stays Nothing.
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myViewMgr = viewMgr
    End Sub


#Region "GUI Defn"

#Region "Fields/Properties"
#Region "myViewMgr"

    Protected WithEvents myViewMgr As ResultViewManager
#End Region
#End Region

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        ucFeasIndicator.ViewManager = myViewMgr
        ' Manage the formtitle
        ManageFormTitle()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field also unhooks ChangedStringID, so the closed form stops
        ' reacting to renames.
        Me.myViewMgr = Nothing

    End Sub
#Region "Help"
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "InfeasibilityPlot.html"
        End Get
    End Property
    Protected Overridable Sub ManageFormTitle()
        ' Doubled quotes become literal quotes, e.g. StringID Run1 gives: Solution Infeasibility
        ' of "Run1" (Current Configuration).
        Me.Text = "Solution Infeasibility of """ & myViewMgr.StringID & """ (Current Configuration)"
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub
#End Region
#End Region

End Class
