' Declares the child controls and filter objects that the 3D Pareto plot control keeps as fields.
' Every field is declared WithEvents, so methods of the class can handle their events through
' Handles clauses. Assigning a different object to one of these fields moves those handlers from
' the old object to the new one. The controls are Protected Friend, so derived controls and the
' rest of the assembly can reach them, while the filter fields are Private to this class.
Imports DRANONO
Imports C1.Win.C1Chart
Imports C1.Win.C1FlexGrid

Partial Public Class ucParetoPlot3D
    Inherits ucViewManaged

    Protected Friend WithEvents chrtPareto As C1.Win.C1Chart3D.C1Chart3D
    Protected Friend WithEvents rbShowAll As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbShowFeas As System.Windows.Forms.RadioButton
    Protected Friend WithEvents gbOrthoView As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbIsoView As System.Windows.Forms.GroupBox
    Protected Friend WithEvents btnSEIso As System.Windows.Forms.Button
    Protected Friend WithEvents btnSWIso As System.Windows.Forms.Button
    Protected Friend WithEvents btnNWIso As System.Windows.Forms.Button
    Protected Friend WithEvents btnNEIso As System.Windows.Forms.Button
    Protected Friend WithEvents cbDropLines As System.Windows.Forms.CheckBox
    Protected Friend WithEvents btnFrontOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents btnRightOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents btnLeftOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents btnBottomOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents btnTopOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents cbPointLabels As System.Windows.Forms.CheckBox
    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip
    Protected Friend WithEvents cbShowGrids As System.Windows.Forms.CheckBox
    Protected Friend WithEvents labPtSize As System.Windows.Forms.Label
    ''' <summary>
    ''' A NumericUpDown keeps its Value between its Minimum and Maximum, so handlers of this control
    ''' only ever read values inside that range.
    ''' </summary>
    Protected Friend WithEvents nudPointSize As System.Windows.Forms.NumericUpDown
    Protected Friend WithEvents tsbCopyChart As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' These C1Command fields make up the docking structure: a command dock holds a docking tab,
    ''' and the docking tab holds its tab pages.
    ''' </summary>
    Protected Friend WithEvents ccdControls As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtControls As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpControls As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents tslNumPts As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tslNumPtsDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tslFeasible As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tslFeasibleDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tslInfeasible As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tslInfeasibleDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents ssMain As System.Windows.Forms.StatusStrip
    Protected Friend WithEvents gbAxes As System.Windows.Forms.GroupBox
    Protected Friend WithEvents labXAxis As System.Windows.Forms.Label
    ''' <summary>
    ''' Each axis combo box is a separate WithEvents field, so one Handles clause can name one, two
    ''' or all three of them.
    ''' </summary>
    Protected Friend WithEvents comboXAxis As System.Windows.Forms.ComboBox
    Protected Friend WithEvents labZAxis As System.Windows.Forms.Label
    Protected Friend WithEvents labYAxis As System.Windows.Forms.Label
    Protected Friend WithEvents comboZAxis As System.Windows.Forms.ComboBox
    Protected Friend WithEvents comboYAxis As System.Windows.Forms.ComboBox
    Protected Friend WithEvents tsControls As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents t As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents tsslAction As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents cdtpActionKey As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents gridActionKey As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnBackOrtho As System.Windows.Forms.Button
    Protected Friend WithEvents panControls As System.Windows.Forms.Panel
    Protected Friend WithEvents ccdLeft As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ccdTop As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ccdBottom As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents ckbColorByFeas As System.Windows.Forms.CheckBox
    Protected Friend WithEvents btnRescaleAxes As System.Windows.Forms.Button
    Protected Friend WithEvents ckbDupFilterAll As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbDupFilter As System.Windows.Forms.CheckBox

#Region "Membership"

    ''' <summary>
    ''' The filters are Private, unlike the controls, so a derived control cannot assign a new
    ''' filter here and so cannot detach the handlers this class binds through WithEvents.
    ''' </summary>
    Private WithEvents mySelFilter As SelectionFilter

    ''' <summary>
    ''' Until an instance is assigned, this field holds Nothing and none of its handlers run.
    ''' Setting it back to Nothing detaches them again.
    ''' </summary>
    Private WithEvents myDupFilter As DuplicateFilter

    Private WithEvents myDupFilterAll As DuplicateFilterAll

    Private WithEvents mySelVisFilter As SelectionVisibilityFilter

#End Region

End Class
