''' <summary>
''' Shows the responses of solutions in a resizable window through an embedded progress plot
''' control. The view manager, response tag and response set extractor are stored at construction
''' and passed to the plot control only when the form loads. The title is built from the manager's
''' StringID once, at load, and nothing here updates it afterwards.
''' </summary>
Public Class frmTransformedResponseProgressPlot
    Inherits Global.DRANONO.GUI.TMOForm

#Region "Properties"
    Protected WithEvents myViewMgr As ResultViewManager
#End Region

#Region "Standard Form Functions"

#Region "Window Events"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.Text = "View Responses of Solutions in " & myViewMgr.StringID
        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        ' The stored extractor and tag reach the control here, before its ViewManager is set. Both
        ' fields are readonly and cannot change after construction.
        Me.ucRespProgPlot.ResponseSetExtractor = _respSetExtract
        Me.ucRespProgPlot.ResponseTag = _respTag
        Me.ucRespProgPlot.ViewManager = myViewMgr
    End Sub


    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field drops the form's reference to the manager once the window
        ' has closed.
        Me.myViewMgr = Nothing
    End Sub
#End Region ' Window Events

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property
#End Region ' Standard Form Functions


#Region "Construction"
    Private ReadOnly _respSetExtract As IResponseSetExtractor
    Private ReadOnly _respTag As String

    Public Sub New(viewMgr As ResultViewManager, respTag As String, respSetExtract As IResponseSetExtractor)
        Me.New(Nothing, viewMgr, respTag, respSetExtract)
    End Sub

    Public Sub New(parent As Form, viewMgr As ResultViewManager, respTag As String, respSetExtract As IResponseSetExtractor)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        InitializeComponent()
        Me.myViewMgr = viewMgr
        Me._respTag = respTag
        Me._respSetExtract = respSetExtract
    End Sub
#End Region ' Construction
End Class
