' Hosts a response filter control in a sizable window, with the form's button panel hidden. It
' supplies the control with a response set extractor and a result view manager. Both come in
' through the constructor and are held until OnLoad, which passes them to the control and uses the
' manager's StringID in the title. FilterControl can replace the hosted control, and closing the
' form releases the manager reference.
Partial Public Class frmRespFuncPCC

    Protected WithEvents myViewMgr As ResultViewManager

#Region "Filter Control"

    Public Property FilterControl As Controls.ucResponseFuncPCC
        Get
            Return ucRespFuncPCC
        End Get
        Set(ByVal value As Controls.ucResponseFuncPCC)
            ' The previous control is removed before the field changes. Setting Nothing therefore
            ' leaves the form empty rather than holding a stale control.
            Me.Controls.Remove(ucRespFuncPCC)

            ucRespFuncPCC = value
            If ucRespFuncPCC IsNot Nothing Then
                Me.Controls.Add(ucRespFuncPCC)
                ' Docking to Fill together with BringToFront makes the new control take whatever
                ' client area other docked children leave.
                ucRespFuncPCC.Dock = DockStyle.Fill
                ucRespFuncPCC.BringToFront()
                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region " Form-Load Functions "

    'Called from outside to pass in data set extractor
    Private ReadOnly _respSetExtract As IResponseSetExtractor

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "Filter Responses of Solutions in " & myViewMgr.StringID
        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ' The extractor is assigned before the view manager, so the control already holds it when
        ' the manager arrives.
        ucRespFuncPCC.ResponseSetExtractor = _respSetExtract

        ucRespFuncPCC.ViewManager = myViewMgr
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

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

    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal respSetExtract As IResponseSetExtractor)
        Me.New(Nothing, viewMgr, respSetExtract)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager, ByVal respSetExtract As IResponseSetExtractor)
        ' Each form gets a fresh undo stack and null change detector and saver, built here and not
        ' shared between forms.
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        _respSetExtract = respSetExtract
        ' The manager is only stored here, because OnLoad needs the control that
        ' InitializeComponent creates.
        myViewMgr = viewMgr
    End Sub

#End Region

End Class
