Partial Class frmMDT
    Inherits MDT.GUI.frmNavBaseWithTasks

    Protected Friend WithEvents tsbRun As ToolStripButton
    Protected Friend WithEvents tsbPause As ToolStripButton
    Protected Friend WithEvents tsbStop As ToolStripButton

    Protected Friend WithEvents bgwSolver As System.ComponentModel.BackgroundWorker
    Protected Friend WithEvents tsProgMon As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbExpandProgPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseProgPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents gridProgressView As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsProgPlots As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsResultPlots As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents tsResultViewer As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbExpandResultPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents tsbCollapseResultPlots As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents gridResultView As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents sslStatus As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sspbProgress As System.Windows.Forms.ToolStripProgressBar
    Protected Friend WithEvents sslStatusDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslElapsed As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslElapsedDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslSpaceSize As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslSpaceSizeDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslEvals As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents sslEvalsDat As System.Windows.Forms.ToolStripStatusLabel
    Protected Friend WithEvents cmsResultItemViewInput As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsProgressItemViewInput As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRenameResultSet As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents timerRunTime As System.Windows.Forms.Timer
    Protected Friend WithEvents cmsItemAddMicrogrid As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemRemoveMicrogrid As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyMicrogrid As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPasteMicrogrid As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDuplicateMicrogrid As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents timerBackup As System.Windows.Forms.Timer


    Protected WithEvents myDriver As Driver
End Class
