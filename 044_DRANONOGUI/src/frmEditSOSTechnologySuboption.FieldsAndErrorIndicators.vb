' Part of the suboption edit form that declares its split, docking-tab, button and Gantt controls,
' holds the option and suboption being edited, and supplies data testing and error marking. The
' data tester is always built around the form's suboption. Error indicators are refreshed in
' layers: the base form's checks run first and share one log, then this form's field and grid
' checks add to it. Clearing undoes the grid row marks and tab icons those checks set.
Imports DRANONO.GUI.GuiUtilFuncs
Imports Common
Imports Common.Logging
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1Common.CalendarGantt
Imports Common.Entities
Imports Common.Commands
Imports Common.Events
Imports Common.DataManagement


Partial Public Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

#Region " CONTROLS "

    Protected Friend WithEvents btnNextOpt2 As System.Windows.Forms.Button
    Protected Friend WithEvents btnPrevOpt2 As System.Windows.Forms.Button
    Protected Friend WithEvents gntResMods As C1Common.Chart.ExtendedGanttChart
    Protected Friend WithEvents ckbSelected As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillRightThenDownOffset As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillRightThenDownStraight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel1 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel2 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cdtEffects As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpConEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents C1SplitContainer2 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel3 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel4 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cdtpFuncEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpResEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents C1SplitContainer1 As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents C1SplitterPanel5 As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents C1SplitterPanel6 As C1.Win.C1SplitContainer.C1SplitterPanel

#End Region

#Region " EVENTS "

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Declared WithEvents so this form can handle events raised by the edited option and
    ''' suboption.
    ''' </summary>
    Private WithEvents myOption As SOSTechnologyOption
    Private WithEvents mySuboption As SOSTechnologySuboption

#End Region

#Region " CLASS-WIDE VARIABLES "

#End Region

#Region " CONSTRUCTORS "

#End Region

#Region " LOCALLY-CALLED FUNCTIONS "

#End Region

    ''' <summary>
    ''' Shared, so a tester can be created for a suboption without an open form.
    ''' </summary>
    Public Overloads Shared Function CreateSOSDataTester(ByVal suboption As SOSTechnologySuboption) As SOSDataTester
        Return New MySOSDataTester(suboption)
    End Function

    ''' <summary>
    ''' The sos argument is not used; the tester always wraps the suboption held by this form.
    ''' </summary>
    Public Overloads Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(mySuboption)
    End Function

    ''' <summary>
    ''' Returns the log passed in, or the one the base call creates when none is given, after this
    ''' form's checks have added to it.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log

        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        Me.UpdateFieldErrorIndicators(errLog)
        Me.UpdateEqModGridRowErrors(errLog)

        ' Resizes the fixed columns after the row error updates, so they fit whatever those
        ' updates placed there.
        C1Common.FlexGrid.UtilFuncs.AutosizeFixedColumns(gridFuncEqMods)
        Return errLog

    End Function

    Protected Overrides Sub ClearErrorIndicators()

        MyBase.ClearErrorIndicators()

        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridFuncEqMods, True, False)
        ' An ImageIndex of -1 removes the icon from each connection and function effect tab.
        For Each page As TabPage In tcConEffs.TabPages
            page.ImageIndex = -1
        Next
        For Each page As TabPage In tcFuncEffects.TabPages
            page.ImageIndex = -1
        Next

    End Sub

End Class
