Imports Common.Events
Imports Common.Identified
Imports Common.Undoing

''' <summary>
''' Form used to contain a <see cref="ucConvergenceProgress">ResultViewManager+ucConvergenceProgress</see> for displaying convergence progress. The ultimate i.e. child class of <see cref="TMOForm">TMOForm.</see>
''' </summary>
''' <remarks>The <see cref="ucConvergenceProgress"/> object and host <see cref="ResultViewManager"/> are exposed to subclasses via <see cref="ucProgress.ViewManager">ucProgress.ViewManager</see> and the <see cref="myViewMgr"/> property.</remarks>
Public Class frmConvergenceProgress
    Inherits TMOForm

#Region "Properties"

    ''' <summary>
    ''' The <see cref="ResultViewManager"/> used to populate this dialog.
    ''' </summary>
    ''' <remarks>When set, the <see cref="ucConvProgress">ResultViewManager+ucProgress</see> object is populated with <paramref name="value"/> by setting its <see cref="ucProgress.ViewManger">ucProgress.ViewManager</see> property. A change to the <see cref="ResultViewManager.Optimizer"/> reference of <paramref name="value"/> will refresh the <see cref="ucConvProgress"/> object via binding, thereby updating <see cref="ucConvProgress">ResultViewManager+ucProgress</see> accordingly.</remarks>
    Protected WithEvents myViewMgr As ResultViewManager

#End Region

#Region "Base Class Overrides"

    ''' <summary>
    ''' Initiaizes <see cref="ucConvProgress">ResultViewManager+ucProgress</see> with <see cref="myViewMgr"/>.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' This viewer hides the inherited button panel and lets the user resize the window.
        panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        ucConvProgress.ViewManager = myViewMgr

        ' ManageFormTitle dereferences myViewMgr, so a constructor must have set it before the
        ' form loads.
        ManageFormTitle()
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Assigning Nothing to a WithEvents field also detaches myViewMgr_ChangedStringID, so a
        ' later rename no longer touches the closed form.
        myViewMgr = Nothing
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return ""
        End Get
    End Property

#End Region

#Region "Implementation"

    Protected Overridable Sub ManageFormTitle()
        ' Doubled quotes give literal quotes: a StringID of Run 1 yields the title Convergence
        ' Progress of "Run 1".
        Me.Text = "Convergence Progress of """ & myViewMgr.StringID & """"
    End Sub

#Region "Event Handlers"

    ''' <summary>
    ''' Keeps the title in step when the view manager's StringID changes.
    ''' </summary>
    Private Sub myViewMgr_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        Call ManageFormTitle()
    End Sub

#End Region

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The ultimate <see cref="TMOForm.New">parameterless constructor</see>.
    ''' </summary>
    Protected Sub New()
        ' Leaves myViewMgr Nothing. Each form gets its own new UndoStack rather than sharing one
        ' with another form.
        MyBase.New(Nothing, New Utilities(New UndoStack, New NullChangeDetector, New NullChangeSaver))
        Call InitializeComponent()
    End Sub

    ''' <summary>
    ''' The most derived specialized <see cref="TMOForm.New">parameterless constructor.</see>
    ''' </summary>
    Public Sub New(viewMgr As ResultViewManager)
        Call Me.New(Nothing, viewMgr)
    End Sub

    ''' <summary>
    ''' Non-MDI parent, <paramref name="viewMgr"/> constructor.
    ''' </summary>
    Public Sub New(parent As System.Windows.Forms.Form, viewMgr As ResultViewManager)
        MyBase.New(parent, New Utilities(New UndoStack, New NullChangeDetector, New NullChangeSaver))

        InitializeComponent()

        Me.myViewMgr = viewMgr
    End Sub

#End Region

End Class
