Partial Class frmTMOBase
    Inherits Common.Application.GUI.frmNavSubforms

    Protected Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents SimpleCutsetBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents cmsToolStrip As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemToolBarShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents splitResults As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents tsRun As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbRun As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbPause As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbStop As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents hpMain As System.Windows.Forms.HelpProvider
    Protected Friend WithEvents tsResultViewer As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents cmsProgPlots As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents tsProgMon As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents gridProgressView As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents sslStatus As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sspbProgress As System.Windows.Forms.ToolStripProgressBar
    Protected Friend WithEvents sslStatusDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslElapsed As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslElapsedDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslSpaceSize As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslSpaceSizeDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents bgwExecuteSolve As System.ComponentModel.BackgroundWorker
    Protected Friend WithEvents timerRunTime As System.Windows.Forms.Timer
    Protected Friend WithEvents bgwFileOperation As System.ComponentModel.BackgroundWorker
    Protected Friend WithEvents tsbExpandProgPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseProgPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents cmsLogGrid As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemHideMsg As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemHideMsgEntity As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tssMsgTags As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowTags As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemShowEntryDetails As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents sslEvals As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslEvalsDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents cmsResultPlots As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents gridResultView As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnResultExpandAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbResultCollapseAll As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents labToDo As System.Windows.Forms.Label
    Protected Friend WithEvents legTasks As Common.Logging.GUI.LogEntryGrid
    Protected Friend WithEvents cdtpTasks As C1.Win.C1Command.C1DockingTabPage
End Class
