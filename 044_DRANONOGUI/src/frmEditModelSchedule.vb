Imports DRANONO.GUI.Controls
Imports Common.GUI

Public Class frmEditModelSchedule : Inherits TMOForm

    Public Delegate Sub OnNewConfigurationCreated(ByVal config As SOSUpgradeConfiguration)

    Private WithEvents myModel As Model
    Private _viewMgr As ResultViewManager

    ''' <summary>Creates a new instance of frmEditModelSchedule</summary>
    Public Sub New(ByVal prnt As Form, ByVal viewMgr As ResultViewManager, ByVal forModel As Model, ByVal dSpace As DesignSpace)
        ' Chains to the full constructor with viewMgr.CurrentSolutionInfo, so viewMgr must not
        ' be Nothing even on this shorter path.
        Me.New(prnt, viewMgr, forModel, dSpace, viewMgr.CurrentSolutionInfo)
    End Sub
    Public Sub New(ByVal prnt As Form, ByVal viewMgr As ResultViewManager, ByVal forModel As Model, ByVal dSpace As DesignSpace, ByVal initialConfig As ResultViewManager.SolutionInfo)
        ' Each window gets its own undo stack; the detector and saver are the null variants,
        ' as in the other forms.
        MyBase.New(prnt, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

        Me.myModel = forModel
        Me._viewMgr = viewMgr
        ' The editor is filled here in the constructor, before OnLoad, unlike
        ' frmEditSchedules, which hands its values over at load.
        ucSchedEditor.Model = Me.myModel
        ucSchedEditor.DesignSpace = dSpace
        ucSchedEditor.OriginalSolution = initialConfig
        ucSchedEditor.ViewManager = Me._viewMgr
    End Sub

    ''' <summary>Extends the base implementation to perform an additional action when the form has loaded.</summary>
    ''' <param name="e">An <see cref="{EventArgs}" /> containing the event data.</param>
    ''' <remarks>Initializes the user interface elements, other data bindings and populates data in user controls.</remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' first perform generic handling
        MyBase.OnLoad(e)
        ' Everything below reads the model passed to the constructor, so it is skipped when
        ' hosted by the designer.
        If Me.DesignMode Then Exit Sub

        ' Set once at load; no handler follows later renames of the model.
        Me.Text = "Manually Edit Solutions to """ & Me.myModel.StringID & """"

        ' This window offers no file or clipboard commands of its own, so the button panel and
        ' those toolbar items are hidden.
        Me.panFormBtns.Visible = False
        Me.tsbFilePrint.Visible = False
        Me.tsbEditCut.Visible = False
        Me.tsbEditCopy.Visible = False
        Me.tsbEditPaste.Visible = False
        Me.tssEditItems.Visible = False
        Me.tsbFileSave.Visible = False
        Me.tsbFileNew.Visible = False
        Me.tsbFileOpen.Visible = False
        Me.tssFileItems.Visible = False
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' first perform generic handling
        MyBase.OnFormClosed(e)

        ' Runs after the base handling, so the editor's session outlives any FormClosed
        ' handlers.
        ucSchedEditor.ShutDownCurrentSession()
    End Sub


#Region "form elements"

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ManuallyEditingSolutions.html"
        End Get
    End Property

#End Region

End Class
