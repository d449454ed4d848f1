''' <summary>
''' Hosts a 3D Pareto plot control in a resizable window tied to a ResultViewManager, and adds a
''' toolbar button that copies the chart to the clipboard. The ParetoControl property lets callers
''' swap in another plot control, which is re-docked to fill the form. OnLoad extends the toolbar,
''' hides the form buttons and, outside the designer, binds the manager to the plot and sets the
''' title. Title updates follow ChangedStringID until close drops the manager.
''' </summary>
Public Class frmParetoPlot


    Protected Sub New()
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
    Public Sub New(ByVal viewMgr As ResultViewManager)
        Me.New(Nothing, viewMgr)
    End Sub
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myViewMgr = viewMgr
    End Sub

    Public Property ParetoControl() As DRANONO.GUI.Controls.ucParetoPlot3D
        Get
            Return ucParetoPlot
        End Get
        Set(ByVal value As DRANONO.GUI.Controls.ucParetoPlot3D)

            ' The old control is removed before the field is replaced, so it does not stay on the
            ' form next to the new one. Assigning Nothing only removes it.
            Me.Controls.Remove(ucParetoPlot)

            ucParetoPlot = value

            If Not ucParetoPlot Is Nothing Then

                ' Add control to Form and Set Docked 
                Me.Controls.Add(ucParetoPlot)
                ucParetoPlot.Dock = Windows.Forms.DockStyle.Fill
                ' BringToFront puts the fill-docked plot on top of the other docked controls, such
                ' as the toolbar, in the z-order that docking uses.
                ucParetoPlot.BringToFront()
                Me.Invalidate()

            End If

        End Set
    End Property
#Region "GUI Defn"

#Region "Fields/Properties"
#Region "myViewMgr"

    Protected WithEvents myViewMgr As ResultViewManager
#End Region
    Protected Friend WithEvents tsbCopyChartToClip As New ToolStripButton
#End Region

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        Me.tsbCopyChartToClip.Image = My.Resources.CopyHS
        With Me.tsMain.Items
            ' Each Insert looks up tsbHelp again, because the first insert shifts it. With tsbHelp
            ' at index 5, the separator goes to 4, tsbHelp moves to 6 and the button goes to 5, so
            ' both land before the item that preceded tsbHelp. tsbHelp at index 0 would give index
            ' -1.
            .Insert(.IndexOf(Me.tsbHelp) - 1, New ToolStripSeparator)
            .Insert(.IndexOf(Me.tsbHelp) - 1, Me.tsbCopyChartToClip)
        End With
        Me.toolTip.SetToolTip(tsbCopyChartToClip, "Copy Chart to Clipboard")
        panFormBtns.Visible = False
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        ' The designer has no view manager, so binding and titling are skipped there.
        If Not Me.DesignMode Then
            ucParetoPlot.ViewManager = myViewMgr
            ' Manage the formtitle
            ManageFormTitle()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs) 
        MyBase.OnFormClosed(e)
        Me.myViewMgr = Nothing

    End Sub
#Region "Help"
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ParetoPlot.html"
        End Get
    End Property
    Protected Overridable Sub ManageFormTitle()
        ' The guard leaves the designer title in place when no manager is set, for example with
        ' the protected constructor.
        If Not myViewMgr Is Nothing Then
            Me.Text = "Pareto Solutions of """ & myViewMgr.StringID & """"
        End If
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub
#End Region

    Private Sub tsbCopyChartToClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCopyChartToClip.Click
        ' Copies the chart of whichever control ParetoControl currently holds, because the setter
        ' replaces this field.
        Me.ucParetoPlot.CopyChartToClipboard()
    End Sub

#End Region

End Class
