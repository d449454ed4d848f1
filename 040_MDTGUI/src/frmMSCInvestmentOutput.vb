''' <summary>
''' Shows the current solution of a result view manager in an embedded investment-output control,
''' with the standard form buttons hidden. The constructor stores the manager, OnLoad hands it to
''' the control and sets the title, and ChangedStringID events rebuild the title. The base form gets
''' a fresh undo stack with null change detection and saving.
''' </summary>
Public Class frmMSCInvestmentOutput

#Region " Fields "

    Protected WithEvents myViewMgr As DRANONO.ResultViewManager

#End Region

#Region " Methods "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        panFormBtns.Visible = False
        ucInvestOutput.ViewManager = myViewMgr
        ManageFormTitle()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field also detaches the ChangedStringID handler, so a closed
        ' form stops retitling itself.
        myViewMgr = Nothing
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()
        ' A StringID of Plan A gives the title: Current Solution of "Plan A" (Current
        ' Configuration).
        Me.Text = "Current Solution of """ & myViewMgr.StringID & """ (Current Configuration)"
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub

#End Region

#Region " Constructors "

    Public Sub New(ByVal viewMgr As DRANONO.ResultViewManager)
        MyClass.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As DRANONO.ResultViewManager)
        MyBase.New(parent, New DRANONO.GUI.TMOForm.Utilities(New Common.Undoing.UndoStack(), New DRANONO.GUI.TMOForm.NullChangeDetector, New DRANONO.GUI.TMOForm.NullChangeSaver))
        InitializeComponent()

        myViewMgr = viewMgr
    End Sub

#End Region

End Class
