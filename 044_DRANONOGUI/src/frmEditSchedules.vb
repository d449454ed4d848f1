Imports Common.GUI
Imports Common.Identified
Imports Common.Events
Imports Common.Undoing

Public Class frmEditSchedules : Inherits TMOForm

#Region "constructor"

    ' not to be used, but required by the designer
    Protected Sub New()
        ' Passes no parent; only the designer should build the form this way.
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref = "frmEditSchedules" /> class.
    ''' </summary>
    ''' <param name="parent">The parent form.</param>
    ''' <param name="viewMgr">A shared copy of the result view manager through which changes to the solution data are to be performed.</param>
    ''' <param name="dSpace">The re-use relationships used to create the specified solution.</param>
    ''' <param name="initConfig">The initially selected solution to start editing.</param>
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager, ByVal dSpace As DesignSpace, ByVal initConfig As ResultViewManager.SolutionInfo)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.myViewMgr = viewMgr
        ' Kept until OnLoad, where the editor receives them together with the view manager.
        Me._dSpace = dSpace
        Me._initConfig = initConfig
    End Sub

#End Region

#Region "event-aware properties"

    ''' <summary>
    ''' WithEvents, so the ChangedStringID handler below attaches whenever this field is
    ''' assigned.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager

#End Region

#Region "additional form load and close handling"
    ''' <summary>Extends the base implementation to perform an additional action when the form has loaded.</summary>
    ''' <param name="e">An <see cref="{EventArgs}" /> containing the event data.</param>
    ''' <remarks>Initializes the user interface elements, other data bindings and populates data in user controls.</remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' first perform generic handling
        MyBase.OnLoad(e)

        ' The editor and title need the constructor arguments, which the designer never
        ' supplies.
        If Me.DesignMode Then Exit Sub

        Me.panFormBtns.Visible = False
        ' Set at run time because the designer file leaves the border style unset.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

        ' set the view manager
        Me.ucSchedEditor.ViewManager = Me.myViewMgr
        ' The editor only gets its design space and starting solution here, after the view
        ' manager.
        Me.ucSchedEditor.DesignSpace = _dSpace
        Me.ucSchedEditor.OriginalSolution = _initConfig

        ' create caption
        Call Me.ManageFormTitle()
    End Sub

    ''' <summary>Extends the base implementation to request a cancel of the form closing if the control is not ready.</summary>
    ''' <param name="e">A <see cref="{CancelEventArgs}" /> containing the event data.</param>
    Protected Overrides Sub OnFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        ' first perform generic checks
        MyBase.OnFormClosing(e)

        ' check if the control can be closed
        If Not Me.ucSchedEditor.CanShutDown Then e.Cancel = True
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' first perform generic handling
        MyBase.OnFormClosed(e)

        ' Reached only when closing was not cancelled, that is, after CanShutDown allowed it.
        Me.ucSchedEditor.ShutDownCurrentSession()

        ' Releasing the WithEvents field detaches the ChangedStringID handler from the shared view manager.
        Me.myViewMgr = Nothing
    End Sub


#End Region

#Region "form elements"

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ManuallyEditingSolutions.html"
        End Get
    End Property

    ''' <summary>
    ''' With a view manager whose StringID is "Run A" the title reads Manually Edit Solutions to
    ''' "Run A"; without one, just Manually Edit Solutions.
    ''' </summary>
    Protected Overridable Sub ManageFormTitle()
        Me.Text = "Manually Edit Solutions"
        If Not Me.myViewMgr Is Nothing Then
            Me.Text &= " to """ & Me.myViewMgr.StringID() & """"
        End If
    End Sub

    ''' <summary>
    ''' Keeps the title in step when the solution set is renamed.
    ''' </summary>
    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        Me.ManageFormTitle()
    End Sub

#End Region

#Region "private members"
    Private _dSpace As DesignSpace
    Private _initConfig As ResultViewManager.SolutionInfo
#End Region

End Class
