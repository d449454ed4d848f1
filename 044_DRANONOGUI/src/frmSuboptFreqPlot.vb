''' <summary>
''' Shows suboption frequency charts for one ResultViewManager in a resizable window. The manager
''' comes in through the constructor. On load it is handed to the embedded chart control and used to
''' build the title. Its ChangedStringID event keeps that title current until closing clears the
''' field. The chart control itself can be swapped through SuboptFreqControl, which docks the
''' replacement.
''' </summary>
Public Class frmSuboptFreqPlot
    Inherits TMOForm

#Region "Properties"
    Protected WithEvents myViewMgr As ResultViewManager


    ''' <summary>
    ''' Swapping removes the old control from the form and docks the new one to fill the client
    ''' area. BringToFront puts it on top of the z-order, so it fills whatever other docked controls
    ''' leave. Assigning Nothing only removes the current control.
    ''' </summary>
    Public Property SuboptFreqControl() As Global.DRANONO.GUI.Controls.ucSuboptFreqCharts
        Get
            Return Me.ucSuboptFreq
        End Get
        Set(value As Global.DRANONO.GUI.Controls.ucSuboptFreqCharts)
            Controls.Remove(ucSuboptFreq)
            Me.ucSuboptFreq = value
            If (Not (ucSuboptFreq) Is Nothing) Then
                Controls.Add(ucSuboptFreq)
                ucSuboptFreq.Dock = DockStyle.Fill
                ucSuboptFreq.BringToFront()
                Me.Invalidate()
            End If
        End Set
    End Property


#End Region


#Region "Standard Form Functions"

#Region "Window Events"
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Me.panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        Me.ucSuboptFreq.ViewManager = myViewMgr

        ManageFormTitle()
    End Sub


    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Assigning Nothing to a WithEvents field detaches its Handles subscriptions, so the
        ' closed form stops reacting to the manager's renames.
        myViewMgr = Nothing
    End Sub
#End Region ' Window Events

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "FrequencyPlots.html"
        End Get
    End Property
#End Region ' Standard Form Functions

#Region "Locals"

    Protected Overridable Sub ManageFormTitle()
        ' Doubled quotes wrap the ID in literal quotes, so an ID of Run1 gives: Suboption
        ' Frequency Display of "Run1". This needs myViewMgr to be set.
        Me.Text = "Suboption Frequency Display of """ & myViewMgr.StringID & """"
    End Sub
#End Region ' Locals

#Region "frmSuboptFreqPlot Event Handlers"

    Private Sub myViewMgr_ChangedStringID(sender As Common.Identified.IStringIdentified, args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub


#End Region ' frmSuboptFreqPlot Event Handlers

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
