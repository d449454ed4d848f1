' Shows a ResultViewManager's weakest-condition results in a resizable form whose content is a
' replaceable 3D bar chart control. OnLoad adds a clipboard button to the inherited toolbar and
' hides the inherited form buttons. Outside the designer it also gives the chart the view manager
' and sets the title. The manager's ChangedStringID event then keeps the title in step until the
' form closes and drops the manager.
Imports DRANONO
Imports Common.Identified
Imports Common.Events

Public Class frmWeakestCondition
    Inherits TMOForm

    Protected WithEvents myViewMgr As ResultViewManager
    Protected Friend WithEvents tsbCopyChartToClip As New ToolStripButton

    Public Property WeakestConditionControl As DRANONO.GUI.Controls.ucWC3DBarChart
        Get
            Return ucWCChart
        End Get
        Set(ByVal value As DRANONO.GUI.Controls.ucWC3DBarChart)
            ' Reset UcWC3DBarChart1
            Controls.Remove(ucWCChart)
            ' Setting Nothing removes the current chart and adds none, after which OnLoad would
            ' fail when it assigns the chart's ViewManager.
            ucWCChart = value
            If Not ucWCChart Is Nothing Then
                Controls.Add(ucWCChart)
                ucWCChart.Dock = DockStyle.Fill
                ' With Dock Fill the z-order decides layout, so bringing the chart to the front
                ' makes it fill only the space the other docked controls leave.
                ucWCChart.BringToFront()
                Invalidate()
            End If
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Manage Toolbar
        tsbCopyChartToClip.Image = My.Resources.CopyHS
        With tsMain.Items
            ' Both inserts land just before the item preceding Help: with [A, B, Help], the
            ' separator goes to index 1 giving [A, Sep, B, Help], then the button to index 2
            ' giving [A, Sep, Btn, B, Help]; with Help at index 0 or missing, the index is
            ' negative and Insert throws.
            .Insert(.IndexOf(tsbHelp) - 1, New ToolStripSeparator)
            .Insert(.IndexOf(tsbHelp) - 1, tsbCopyChartToClip)
        End With
        tsbCopyChartToClip.ToolTipText = "Copy Chart to Clipboard"

        panFormBtns.Visible = False
        FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable

        If Not DesignMode Then
            ucWCChart.ViewManager = myViewMgr
            ManageFormTitle()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Clearing a WithEvents field detaches its Handles handlers, so a closed form no longer
        ' reacts to ChangedStringID.
        myViewMgr = Nothing
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "WeakestCondition.html"
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()
        If Not myViewMgr Is Nothing Then
            ' A StringID of Run1 gives the title Weakest Condition Solutions of "Run1".
            Text = "Weakest Condition Solutions of """ & myViewMgr.StringID & """"
        End If
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ManageFormTitle()
    End Sub

    Private Sub tsbCopyChartToClip_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsbCopyChartToClip.Click

    End Sub

    Protected Sub New()
        MyBase.New(Nothing, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
    Public Sub New(ByVal viewMgr As ResultViewManager)
        ' Chains to the two-argument constructor with no parent form.
        Me.New(Nothing, viewMgr)
    End Sub

    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        MyBase.New(parent, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.myViewMgr = viewMgr

    End Sub
End Class
