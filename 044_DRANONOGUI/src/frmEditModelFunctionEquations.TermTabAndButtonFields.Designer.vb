Imports C1.Win.C1FlexGrid
Imports System.ComponentModel

Partial Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region " Windows Form Designer generated code "

    Protected Friend WithEvents tcParTerms As TabControl
    Protected Friend WithEvents tpPotParallel As TabPage
    Protected Friend WithEvents btnAddPotParallel As Button
    Protected Friend WithEvents gridPotParTerms As C1FlexGrid
    Protected Friend WithEvents tcSimpleTerms As TabControl
    Protected Friend WithEvents tpCurrSimple As TabPage
    Protected Friend WithEvents tpPotSimple As TabPage
    Protected Friend WithEvents gridPotSimpleTerms As C1FlexGrid
    Protected Friend WithEvents tpCurrParallel As TabPage
    Protected Friend WithEvents btnAddCurrParallel As Button
    Protected Friend WithEvents gridCurrParTerms As C1FlexGrid
    Protected Friend WithEvents btnAddPotMofN As Button
    Protected Friend WithEvents btnAddCurrMofN As Button
    Protected Friend WithEvents btnAddPotSimple As Button
    Protected Friend WithEvents btnAddCurrSimple As Button
    Protected Friend WithEvents ilErrors As ImageList
    Protected Friend WithEvents btnCreatePotSimpleFromSel As Button
    Protected Friend WithEvents btnCreateCurrSimpleFromSel As Button
    Protected Friend WithEvents btnCreateCurrParFromSel As Button
    Protected Friend WithEvents btnCreatePotParFromSel As Button
    Protected Friend WithEvents btnCreateCurrMofNFromSel As Button
    Protected Friend WithEvents btnCreatePotMofNFromSel As Button
    Protected Friend WithEvents cmsFuncs As ContextMenuStrip
    Protected Friend WithEvents cmsItemVisMOPEffects As ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelFunc As ToolStripMenuItem
    Protected Friend WithEvents cmsCurrSimple As ContextMenuStrip
    Protected Friend WithEvents cmsItemDelCurrSimple As ToolStripMenuItem
    Protected Friend WithEvents cmsPotSimple As ContextMenuStrip
    Protected Friend WithEvents cmsItemDelPotSimple As ToolStripMenuItem
    Protected Friend WithEvents cmsCurrPar As ContextMenuStrip
    Protected Friend WithEvents cmsItemDelCurrPar As ToolStripMenuItem

#End Region


End Class
