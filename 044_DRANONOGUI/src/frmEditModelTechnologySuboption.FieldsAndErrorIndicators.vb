' Declares the controls and the edited option and suboption for the technology suboption editor,
' and handles its error indicators. The base form's error routines are extended here: a refresh
' passes one shared log through the base form's checks, then the field checks, then the row checks
' of the gridFuncEqMods, gridCons and gridRess grids. After that, the fixed columns of
' gridFuncEqMods are resized. Clearing works the other way: it empties the row errors of those
' same grids and removes the icons from the effect tab pages.
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid
Imports Common.Events
Imports Common.UI

Partial Public Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

#Region "Controls"

    Protected Friend WithEvents btnPrevOpt As System.Windows.Forms.Button
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents splitNamePrnt As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnNextSubopt2 As System.Windows.Forms.Button
    Protected Friend WithEvents btnPrevSubopt2 As System.Windows.Forms.Button
    Protected Friend WithEvents btnNotes As System.Windows.Forms.Button
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents btnNextOpt2 As System.Windows.Forms.Button
    Protected Friend WithEvents btnPrevOpt2 As System.Windows.Forms.Button
    Protected Friend WithEvents txtParentOpt As System.Windows.Forms.TextBox
    Protected Friend WithEvents labParentOpt As System.Windows.Forms.Label
    Protected Friend WithEvents gntResMods As C1Common.Chart.ExtendedGanttChart
    Protected Friend WithEvents cscMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspGeneral As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspEffects As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cscConEffs As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspConList As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspConEffs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cscResEffs As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspResList As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cspResEffs As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents cdtEffects As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpConEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpCompEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpFuncEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cdtpResEffs As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents ToolStripMenuItem7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillRightThenDownOffset As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillRightThenDownStraight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ckbSelected As System.Windows.Forms.CheckBox

#End Region

#Region "Public Variables"

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Declared WithEvents so this form can handle events raised by the option it is showing.
    ''' </summary>
    Private WithEvents myOption As ModelTechnologyOption
    ''' <summary>
    ''' The suboption being edited, and the only source of the form's model data tester.
    ''' </summary>
    Private WithEvents mySuboption As ModelTechnologySuboption

#End Region

#Region "Override Functions"

    ''' <summary>
    ''' Creates a model data tester for the specific form
    ''' </summary>
    Public Overloads Shared Function CreateModelDataTester(ByVal suboption As ModelTechnologySuboption) As ModelDataTester
        ' Being Shared, this builds a tester for any suboption without needing an open form
        ' instance.
        Return New MyModelDataTester(suboption)
    End Function

    ''' <summary>
    ''' The model argument is ignored. The tester is always built from mySuboption, whatever model
    ''' is passed in.
    ''' </summary>
    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(mySuboption)
    End Function

    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The log returned by the base is reassigned to errLog, so every following step writes
        ' into that same log and the caller gets all findings together.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        UpdateFieldErrorIndicators(errLog)
        UpdateEqModGridRowErrors(errLog)
        UpdateConGridRowErrors(errLog)
        UpdateResourceGridRowErrors(errLog)
        ' Runs after all the row error updates, so the fixed columns are sized to whatever those
        ' updates left in them.
        AutosizeFixedColumns(gridFuncEqMods)
        Return errLog
    End Function

    ''' <summary>
    ''' Clears all error indicators
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        ' The base form's indicators are cleared first, before this form's own grids and tabs are
        ' reset.
        MyBase.ClearErrorIndicators()
        ClearRowErrors(gridRess, True, False)
        ClearRowErrors(gridFuncEqMods, True, False)
        ClearRowErrors(gridCons, True, False)
        ' An ImageIndex of -1 shows no image, which removes the error icon from each tab page.
        cdtpConEffs.ImageIndex = -1
        tpEqMods.ImageIndex = -1
        cdtpFuncEffs.ImageIndex = -1
        cdtpResEffs.ImageIndex = -1
    End Sub
#End Region

End Class
