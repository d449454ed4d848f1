Partial Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

#Region "Windows Form Designer generated code"

    Protected Friend WithEvents gridRess As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsResGantt As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemResFillRight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResFillLeft As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemResDeleteRange As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResRngClear As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResCopyDownOffset As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResCopyDownStraight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemAddRng As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemResEditRng As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents gridConSustEffs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsItemResFillBoth As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnRecoverAll As System.Windows.Forms.Button
    Protected Friend WithEvents btnRecoverNone As System.Windows.Forms.Button
    Protected Friend WithEvents tpImplEffs As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridConImplEffs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cmsConFill As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemConFillRight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillLeft As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillBoth As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillDownOffset As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConFillDownStraight As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemConFillClear As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnRecoverPct As System.Windows.Forms.Button
    Protected Friend WithEvents gbSelCon As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents btnPrevSubopt As System.Windows.Forms.Button
    Protected Friend WithEvents btnNextSubopt As System.Windows.Forms.Button
    Protected Friend WithEvents cmsItemConCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemConCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEqModCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemEqModCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnNextOpt As System.Windows.Forms.Button
#End Region
End Class
