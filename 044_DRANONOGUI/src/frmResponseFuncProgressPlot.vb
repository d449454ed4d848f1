' Shows a progress plot of responses in a sizable window, with the form's button panel hidden. The
' form has no public members of its own beyond its constructors. The constructors capture a view
' manager, a response function and a response set extractor. OnLoad hands all three to the
' designer-created plot control and titles the window from the manager's StringID. Closing the
' form releases the manager reference.
Partial Public Class frmResponseFuncProgressPlot

    Protected WithEvents myViewMgr As ResultViewManager

#Region " Form-Load Functions "

    'Called from outside to pass in data set extractor
    Private ReadOnly _respSetExtract As IResponseSetExtractor

    'Called from outside to pass in response function
    Private ReadOnly _respFunc As ResponseFunction

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "View Responses of Solutions in " & myViewMgr.StringID
        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ucRespProgPlot.ResponseSetExtractor = _respSetExtract
        ' The extractor and function are both set before the view manager, which is assigned last.
        ucRespProgPlot.ResponseFunction = _respFunc

        ' OnLoad dereferences myViewMgr for the title above, so a Nothing manager fails before
        ' reaching this line.
        ucRespProgPlot.ViewManager = myViewMgr
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Setting the WithEvents field to Nothing also detaches any Handles-bound handlers for the
        ' manager's events.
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

    Public Sub New(ByVal viewMgr As ResultViewManager, _
                   ByVal respFunc As ResponseFunction, _
                   ByVal respSetExtract As IResponseSetExtractor)
        Me.New(Nothing, viewMgr, respFunc, respSetExtract)
    End Sub

    Public Sub New(ByVal parent As Form, _
                   ByVal viewMgr As ResultViewManager, _
                   ByVal respFunc As ResponseFunction, _
                   ByVal respSetExtract As IResponseSetExtractor)
        ' The two-argument-shorter overload passes Nothing as parent. The base receives new
        ' per-form utilities.
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        myViewMgr = viewMgr
        _respFunc = respFunc
        _respSetExtract = respSetExtract
    End Sub

#End Region

End Class
