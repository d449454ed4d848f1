Partial Public Class frmResponseViewer

    ''' <summary>
    ''' Set once by the constructor, handed to the response view control on load, and cleared again
    ''' when the form closes.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager

#Region " Form-Load Functions "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Throws if the constructor was given Nothing for the view manager.
        Me.Text = "View Responses of Solutions in " & myViewMgr.StringID
        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ' The control receives the manager here instead of in the constructor, so the assignment
        ' happens after the base load.
        ucRespView.ViewManager = myViewMgr
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Runs after FormClosed handlers. Clearing this WithEvents field detaches its Handles
        ' subscriptions.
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
        ' Delegates to the two-argument constructor with Nothing as the parent form.
        Me.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        ' Each form instance gets its own new UndoStack, paired with the null change detector and
        ' null saver.
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        ' The manager is not checked here; a Nothing value only fails later in OnLoad.
        myViewMgr = viewMgr
    End Sub

#End Region

End Class
