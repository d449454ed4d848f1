' Hosts a response-group filter control filling a sizable window, with the form's own button panel
' hidden. The constructor only stores the view manager. OnLoad reads its StringID for the title
' and hands it to the control, so the manager must be non-null before the form is shown.
' FilterControl swaps the hosted control, and OnFormClosed drops the manager reference.
Partial Public Class frmRespFuncGroupPCC

    Protected WithEvents myViewMgr As ResultViewManager

#Region "Filter Control"

    Public Property FilterControl As Controls.ucResponseGroupPCC
        Get
            Return ucRFGroupPCC
        End Get
        Set(ByVal value As Controls.ucResponseGroupPCC)
            ' The old control is taken off the form first so that two hosted controls never share
            ' the client area.
            Me.Controls.Remove(ucRFGroupPCC)

            ucRFGroupPCC = value
            If ucRFGroupPCC IsNot Nothing Then
                Me.Controls.Add(ucRFGroupPCC)
                ucRFGroupPCC.Dock = DockStyle.Fill
                ' Fill docking uses the space left by docked siblings only when the control is
                ' frontmost in z-order.
                ucRFGroupPCC.BringToFront()
                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Form-Load Functions "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "Filter Response Group Values of Solutions in " & myViewMgr.StringID
        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ' Only OnLoad passes the manager on, so a control set through FilterControl after loading
        ' does not get it here.
        ucRFGroupPCC.ViewManager = myViewMgr
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Clearing a WithEvents field also unhooks any Handles-bound handlers for the manager's
        ' events.
        myViewMgr = Nothing
    End Sub

#End Region

#Region " Help Topic "

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region " Constructor "

    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        myViewMgr = viewMgr
    End Sub

#End Region

End Class
