Partial Class ucEditMGDesignOptions
    Inherits MDTUserControl

    Protected Friend WithEvents cmsTransformers As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownTrans As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsSwitches As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownSwitches As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsDTanks As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownDTanks As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsDGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownDGens As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsNGGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownNGGens As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsSGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownSGens As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsWGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownWGens As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsBats As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownBats As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsUPSs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownUPSs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsInverters As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownInverters As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsHGens As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownHGens As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsLines As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemCopyDownLines As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ilErrors As ImageList
    Protected Friend WithEvents BusDesignOptionBindingSource As BindingSource
    Protected Friend WithEvents MicrogridDesignOptionNodeInsertionBindingSource As BindingSource
    Protected Friend WithEvents MicrogridDesignOptionBindingSource As BindingSource
    Protected Friend WithEvents cscDesOpts As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspOptions As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents gridDesOpts As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cspComps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents ccdDef As C1.Win.C1Command.C1CommandDock
    Protected Friend WithEvents cdtDes As C1.Win.C1Command.C1DockingTab
    Protected Friend WithEvents cdtpLines As C1.Win.C1Command.C1DockingTabPage
    Protected Friend WithEvents cddcLineNodes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcFailModes As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcLineSpecs As C1.Win.C1Input.C1DropDownControl
End Class
