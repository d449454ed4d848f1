Partial Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

    Protected Friend WithEvents cmsResGantt As ContextMenuStrip
    Protected Friend WithEvents cmsItemResFillRight As ToolStripMenuItem
    Protected Friend WithEvents cmsItemResFillLeft As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As ToolStripSeparator
    Protected Friend WithEvents cmsItemResDeleteRange As ToolStripMenuItem
    Protected Friend WithEvents cmsItemResRngClear As ToolStripMenuItem
    Protected Friend WithEvents cmsItemResCopyDownOffset As ToolStripMenuItem
    Protected Friend WithEvents cmsItemResCopyDownStraight As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As ToolStripSeparator
    Protected Friend WithEvents cmsItemResAddRng As ToolStripMenuItem
    Protected Friend WithEvents cmsItemResEditRng As ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As ToolStripSeparator
    Protected Friend WithEvents gridConSustEffs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsItemResFillBoth As ToolStripMenuItem
    Protected Friend WithEvents btnRecoverAll As Button
    Protected Friend WithEvents btnRecoverNone As Button
    Protected Friend WithEvents tpImplEffs As TabPage
    Protected Friend WithEvents gridConImplEffs As C1.Win.C1FlexGrid.C1FlexGrid

    Protected Friend WithEvents cmsConFill As ContextMenuStrip
    Protected Friend WithEvents cmsItemConFillRight As ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillLeft As ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillBoth As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillDownOffset As ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillDownStraight As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillClear As ToolStripMenuItem
    Protected Friend WithEvents btnRecoverPct As System.Windows.Forms.Button
    Protected Friend WithEvents gbSelCon As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents btnPrevSubopt As Button
    Protected Friend WithEvents btnNextSubopt As Button
    Protected Friend WithEvents cmsItemConCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemConCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator6 As ToolStripSeparator
    Protected Friend WithEvents cmsItemEqModCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemEqModCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents btnNextOpt As Button
    Protected Friend WithEvents btnPrevOpt As Button
    Protected Friend WithEvents btnNextSubopt2 As Button
    Protected Friend WithEvents btnPrevSubopt2 As Button
End Class
