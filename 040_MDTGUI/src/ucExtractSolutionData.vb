Option Compare Binary
Option Explicit On
Option Infer Off
Option Strict On

Imports DRANONO
Imports C1.Win.C1FlexGrid

''' <summary>
''' Feasibility view of solver solution data; adds a solution configuration selector to the
''' inherited extract control and hides columns the program does not let the user change.
''' </summary>
Public Class ucExtractSolutionData
    Inherits DRANONO.GUI.Controls.ucExtractSolutionData

    ''' <summary>
    ''' Override raises an event to let any interested party know that the ViewManager has changed. 
    ''' </summary>
    ''' <param name="prevMgr">Previous ResultViewManager.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As DRANONO.ResultViewManager)

        MyBase.OnViewManagerChanged(prevMgr)

        ' Program doesn't allow changes in these columns. If enabled these columns change to a drop down box instead of radio buttons.
        ' -- Changes to the entries carry to all additional solutions executed by the solver.
        ' -- Show Cumulative Impacts did not appear to have any effect on the table. Turning it off.
        Me.ckbShowCumulative.Visible = False
        ' Both boxes stay in the layout while hidden, so their positions can still be reused
        ' below.
        Me.ckbShowPerPeriod.Visible = False

        'Dividing up the checkboxes for easier viewing of params.
        Me.ckbShowRoadmaps.Location = Me.ckbShowCumulative.Location
        ' Roadmaps and Structures move into the slots freed by the two hidden boxes, so no gap
        ' remains.
        Me.ckbShowStructures.Location = Me.ckbShowPerPeriod.Location

        ' Allow user to toggle between Impact Feasibility and Selection Feasibility.
        If (Me.tsSolConfig.Items.Count = 0) Then
            ' The empty-strip check stops a second label and combobox being added each time the
            ' view manager changes.
            Dim configItems As New SolConfigToolStripItems(Me, Me.ViewManager)

            Me.tsSolConfig.Items.Add(configItems.ConfigLabel)
            Me.tsSolConfig.Items.Add(configItems.ConfigCombobox)
        End If

    End Sub

    ''' <summary>
    ''' Creates the control for the given view manager and view type.
    ''' </summary>
    ''' <param name="viewMgr">An instance of a ResultViewManager</param>
    ''' <param name="newViewType">Represents the type of solution data (current, all, or neither of the solutions).</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal viewMgr As DRANONO.ResultViewManager, ByVal newViewType As DRANONO.GUI.Controls.ucExtractSolutionData.ViewTypeEnum)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ViewType = newViewType
        Me.ViewManager = viewMgr
    End Sub
End Class
