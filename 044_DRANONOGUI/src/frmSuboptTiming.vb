''' <summary>
''' Shows suboption timing charts for one ResultViewManager in a resizable window, with the form's
''' button panel hidden. The manager arrives through the constructor, is handed to the embedded
''' timing control on load, and names the window. The title follows the manager's ChangedStringID
''' event until closing clears the field, and with it the event hookup.
''' </summary>
Public Class frmSuboptTiming

#Region "Properties"
    Protected WithEvents myViewMgr As ResultViewManager


#End Region

#Region "Standard Form Functions"

#Region "Window Events"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.ucSuboptTiming.ViewManager = myViewMgr

        ' ManageFormTitle reads myViewMgr.StringID, so a form built with the protected
        ' parameterless constructor needs myViewMgr set before it loads.
        ManageFormTitle()
    End Sub


    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        myViewMgr = Nothing
    End Sub
#End Region ' Window Events

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "TimingPlots.html"
        End Get
    End Property
#End Region ' Standard Form Functions

#Region "Locals"
    Protected Overridable Sub ManageFormTitle()
        Me.Text = "Suboption Timing Display of """ & myViewMgr.StringID & """"
    End Sub

#End Region ' Locals

#Region "frmSuboptTiming Event Handlers"
    ''' <summary>
    ''' Handles on the WithEvents field wires this up whenever myViewMgr is assigned, so renaming
    ''' the result set updates the title while the form is open.
    ''' </summary>
    Private Sub myViewMgr_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub

#End Region ' frmSuboptTiming Event Handlers

#Region "Construction"

    Protected Sub New()
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
    End Sub

    Public Sub New(viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub

    Public Sub New(parent As Form, viewMgr As ResultViewManager)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        Me.InitializeComponent()
        Me.myViewMgr = viewMgr

    End Sub
#End Region ' Construction

End Class
