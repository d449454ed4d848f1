Partial Class frmEditSOSFunctionEquations
    Inherits DRANONO.GUI.TMOSOSForm

    Protected Friend WithEvents gridCurrParTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tpPotParallel As System.Windows.Forms.TabPage
    Protected Friend WithEvents btnCreatePotParFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddPotParallel As System.Windows.Forms.Button
    Protected Friend WithEvents gridPotParTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tpMofNTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents tcMofNTerms As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpCurrMofN As System.Windows.Forms.TabPage
    Protected Friend WithEvents btnCreateCurrMofNFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddCurrMofN As System.Windows.Forms.Button
    Protected Friend WithEvents gridCurrMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tpPotMofN As System.Windows.Forms.TabPage
    Protected Friend WithEvents btnCreatePotMofNFromSel As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddPotMofN As System.Windows.Forms.Button
    Protected Friend WithEvents gridPotMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnDelFuncs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrSimples As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotSimples As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrPars As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotPars As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelCurrMofNs As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelPotMofNs As System.Windows.Forms.Button
    Protected Friend WithEvents cmsCurrMofN As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddCurrMofN As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelCurrMofN As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyCurrMofN As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrMofNCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCurrMofNCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tss2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCreateCurrMofNFromSel As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrMofNShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsFuncs As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyFunc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator9 As System.Windows.Forms.ToolStripSeparator
End Class
