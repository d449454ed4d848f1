' Shows the current solution of a result view manager as text in a swappable output control, with
' the standard form buttons hidden. The constructor stores the manager after InitializeComponent,
' and OnLoad passes it to whichever control is current. The title tracks the manager's StringID
' through the ChangedStringID event. Closing drops the manager.
Partial Public Class frmMSCOutput

#Region " Fields "

    Protected WithEvents myViewMgr As DRANONO.ResultViewManager

#End Region

#Region " Properties "

    Public Property MSCOutputControl() As ucMSCOutput
        Get
            Return ucSolText
        End Get
        Set(ByVal newControl As ucMSCOutput)
            ' The old control is removed first, so setting Nothing leaves the form without an
            ' output control.
            Controls.Remove(ucSolText)
            ucSolText = newControl
            If ucSolText IsNot Nothing Then
                ' The replacement shares the form's manager and fills the client area in front of
                ' other docked children.
                ucSolText.ViewManager = myViewMgr
                Controls.Add(ucSolText)
                ucSolText.Dock = DockStyle.Fill
                ucSolText.BringToFront()
                Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Methods "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        panFormBtns.Visible = False
        ' This runs again at load, so a control swapped in before the form was shown still gets
        ' the manager.
        ucSolText.ViewManager = myViewMgr
        ManageFormTitle()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Setting the WithEvents field to Nothing unhooks the title handler.
        myViewMgr = Nothing
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()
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
