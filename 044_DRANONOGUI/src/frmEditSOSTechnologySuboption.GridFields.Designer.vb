Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SplitContainer
Imports C1.Win.C1Command

Partial Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm


    Protected Friend WithEvents gridProbs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SOSFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtName As System.Windows.Forms.TextBox
    Protected Friend WithEvents labName As System.Windows.Forms.Label
    Protected Friend WithEvents labParentOpt As System.Windows.Forms.Label
    Protected Friend WithEvents txtParentOpt As System.Windows.Forms.TextBox
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents SOSConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SOSComponentBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SOSTechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents SOSTechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcFuncEffects As TabControl
    Protected Friend WithEvents tpMOPEffects As TabPage
    Protected Friend WithEvents tpEqMods As TabPage
    Protected Friend WithEvents gridFuncEqMods As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNumEqMod2Add As TextBox
    Protected Friend WithEvents btnAddEqMod As Button
    Protected Friend WithEvents ilErrors As ImageList
    Protected Friend WithEvents EquationModificationBindingSource As BindingSource
    Protected Friend WithEvents btnNotes As Button
    Protected Friend WithEvents panMain As Panel
    Protected Friend WithEvents gbAppTmProbs As GroupBox
    Protected Friend WithEvents cmsEqMods As ContextMenuStrip
    Protected Friend WithEvents cmsItemDelEqMod As ToolStripMenuItem
    Protected Friend WithEvents btnDelEqMods As Button
    Protected Friend WithEvents cmsItemAddEqMod As ToolStripMenuItem
    Protected Friend WithEvents tcConEffs As TabControl
    Protected Friend WithEvents tpSustEffs As TabPage
    Protected Friend WithEvents tpSalvEffs As TabPage
    Protected Friend WithEvents gridConSalvEffs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridRess As C1.Win.C1FlexGrid.C1FlexGrid

End Class
