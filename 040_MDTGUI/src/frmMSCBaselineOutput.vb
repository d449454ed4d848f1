' Shows the current solution text of a result view manager in a form whose body is a replaceable
' ucMSCBaselineOutput. The view manager is handed to the control both on load and whenever a new
' control is assigned. The title is rebuilt from the view manager's StringID at load and on each
' StringID change.
Imports Common
Imports Common.Identified
Imports DRANONO
Imports DRANONO.GUI

Public Class frmMSCBaselineOutput
    Inherits TMOForm

#Region "Public Construction"

    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)

        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        InitializeComponent()
        Me.myViewMgr = viewMgr

    End Sub

#End Region

#Region "Protected Properties"

    Protected WithEvents myViewMgr As ResultViewManager

#End Region

#Region "Public Properties"

    Public Property MSCBaselineOutputControl As ucMSCBaselineOutput
        Get
            Return Me.ucSolText
        End Get
        Set(value As ucMSCBaselineOutput)

            ' The old control is always removed; a non-null replacement is bound to the view
            ' manager, docked to fill and brought in front, while assigning Nothing leaves the
            ' form without one.
            Me.Controls.Remove(Me.ucSolText)
            Me.ucSolText = value

            If Me.ucSolText IsNot Nothing Then
                Me.ucSolText.ViewManager = Me.myViewMgr
                Me.Controls.Add(Me.ucSolText)
                Me.ucSolText.Dock = DockStyle.Fill
                Me.ucSolText.BringToFront()
                Me.Invalidate()
            End If

        End Set
    End Property

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Me.panFormBtns.Visible = False
        If Me.ucSolText IsNot Nothing Then
            Me.ucSolText.ViewManager = Me.myViewMgr
        End If

        Me.ManageFormTitle()

    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        MyBase.OnFormClosed(e)

        ' Releasing the view manager field also ends the ChangedStringID handling declared with
        ' Handles.
        Me.myViewMgr = Nothing

    End Sub

    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return ""
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()

        Me.Text = "Current Solution of """ & Me.myViewMgr.StringID & """ (Current Configuration)"

    End Sub

    Private Sub myViewMgr_ChangedStringID(sender As IStringIdentified, args As Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID

        Me.ManageFormTitle()

    End Sub


#End Region

End Class
