' Displays a solution diagram for a result view manager, handing the manager and its configuration
' tool-strip items to the embedded diagram control on load. The title follows the manager's string
' ID and is rebuilt whenever that ID changes.
Imports System.Windows.Forms
Imports C1.Win.C1SuperTooltip
Imports Common
Imports Common.Events
Imports Common.Identified
Imports Common.Undoing
Imports Util
Imports DRANONO
Imports DRANONO.GUI

Public Class frmSolutionDiagram
    Inherits TMOForm

    Protected WithEvents myViewMgr As ResultViewManager
    Protected configTSItems As SolConfigToolStripItems

    Public Sub New(ByVal viewMgr As ResultViewManager)
        MyClass.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        ' Each form gets a new undo stack, paired with null change detector and saver objects.
        MyBase.New(parent, New Utilities(New UndoStack, New NullChangeDetector, New NullChangeSaver))
        InitializeComponent()
        myViewMgr = viewMgr
        configTSItems = New SolConfigToolStripItems(Me, myViewMgr)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        panFormBtns.Visible = False
        ucSolDiagram.ViewManager = myViewMgr
        ucSolDiagram.SolConfigToolStripItems = configTSItems
        ManageFormTitle()
        ucSolDiagram.ResetToolTip(toolTip)
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Assigning Nothing to a WithEvents field unhooks its handlers, so title updates stop
        ' after closing.
        myViewMgr = Nothing
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()
        ' For a StringID of A, the title reads: Current Solution Diagram of "A" (Current
        ' Configuration).
        Text = "Current Solution Diagram" & " of """ & myViewMgr.StringID & """ (Current Configuration)"
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub
End Class
