''' <summary>Form for displaying the all values for the current solution
''' </summary>
Public Class frmSolutionText
    Inherits TMOForm

#Region "Constructors"
    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        ' The change detector and saver do nothing, which fits a form that edits nothing.
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        ' The control receives this manager only in OnLoad.
        Me.myViewMgr = viewMgr
    End Sub
#End Region

#Region "Properties"
    ''' <summary>Handles the control for displaying text specific to the current viewManager and selected solution.
    ''' </summary>
    ''' <remarks>THIS MUST BE A READ/WRITE PROPERTY for java based GUI interop!!</remarks>
    Public Property SolutionTextControl() As Controls.ucSolutionText
        Get
            Return Me.ucSolText
        End Get
        Set(ByVal value As Controls.ucSolutionText)
            Me.Controls.Remove(Me.ucSolText)
            Me.ucSolText = value
            If Me.ucSolText IsNot Nothing Then
                Me.ucSolText.ViewManager = myViewMgr
                Me.Controls.Add(Me.ucSolText)
                Me.ucSolText.Dock = DockStyle.Fill
                ' The filled control must sit in front so that it docks last and takes only the
                ' space the tool strips and button panel leave.
                Me.ucSolText.BringToFront()
                Me.Invalidate()
            End If
        End Set
    End Property

    Protected WithEvents myViewMgr As ResultViewManager
#End Region

#Region "Methods"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.onLoad(e)
        Me.panFormBtns.Visible = False 'Want to make this form read only to keep it from getting real may is
        '                               supposed to happen?  There are other ways to change the solution that don't have
        '                               everything setup..
        Me.ucSolText.ViewManager = myViewMgr
        ' myViewMgr must not be Nothing here, because the title reads its StringID.
        ManageFormTitle()
    End Sub
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing the WithEvents field detaches the rename handler, so a closed form is no longer
        ' retitled.
        Me.myViewMgr = Nothing
    End Sub
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "GUI_Specific_Curve_Info"
        End Get
    End Property
    ''' <summary>Creates the Form title for Basic forms</summary>
    Protected Overridable Sub ManageFormTitle()
        'Setup a specified title
        Me.Text = "Current Solution of """ & myViewMgr.StringID & """ (Current Configuration)"
    End Sub
    ''' <summary>
    ''' Keeps the title in step when the view is renamed.
    ''' </summary>
    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        Call ManageFormTitle()
    End Sub
#End Region

End Class
