''' <summary>
''' Shows the feasibility progress plot in a resizable window, fed by a ResultViewManager and an
''' IResponseSetExtractor that are given at construction. OnLoad hides the form buttons, hands both
''' objects to ucFeasProgPlot and sets the title. The title is rebuilt on each ChangedStringID from
''' the manager, and closing the form drops the manager, which detaches that handler.
''' </summary>
Public Class frmFeasibilityProgress


    Protected Sub New()
        ' Designer path: leaves both _respSetExtract and myViewMgr as Nothing.
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal viewMgr As ResultViewManager, ByVal respSetExtract As IResponseSetExtractor)
        Me.New(Nothing, viewMgr, respSetExtract)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager, ByVal respSetExtract As IResponseSetExtractor)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._respSetExtract = respSetExtract
        myViewMgr = viewMgr
    End Sub

    ''' <summary>
    ''' Kept only until OnLoad passes it to the plot control, since the control does not exist
    ''' before InitializeComponent runs in the constructor.
    ''' </summary>
    Private _respSetExtract As IResponseSetExtractor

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
        ucFeasProgPlot.ResponseSetExtractor = _respSetExtract
        ucFeasProgPlot.ViewManager = myViewMgr
        ' Manage the formtitle
        ManageFormTitle()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Setting the WithEvents field to Nothing unhooks ChangedStringID for the closed form.
        Me.myViewMgr = Nothing

    End Sub
#Region "Help"
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property
    Protected Overridable Sub ManageFormTitle()
        ' StringID Run1 yields the title: Solutions of "Run1", with the doubled quotes emitted as
        ' single quotes.
        Me.Text = "Solutions of """ & myViewMgr.StringID & """"
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub
#End Region
#End Region

End Class
