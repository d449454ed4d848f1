Partial Class frmEditModelTechnologySuboption
    Inherits TMOModelForm

    Protected Friend WithEvents gridProbs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridCons As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridComps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelConstraintBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelComponentBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelTechnologySuboptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ModelTechnologyOptionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcFuncEffects As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpMOPEffects As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpEqMods As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridFuncEqMods As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNumEqMod2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents btnAddEqMod As System.Windows.Forms.Button
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents EquationModificationBindingSource As BindingSource
    Protected Friend WithEvents gbAppTmProbs As GroupBox
    Protected Friend WithEvents cmsEqMods As ContextMenuStrip
    Protected Friend WithEvents cmsItemDelEqMod As ToolStripMenuItem
    Protected Friend WithEvents btnDelEqMods As Button
    Protected Friend WithEvents cmsItemAddEqMod As ToolStripMenuItem
    Protected Friend WithEvents tcConEffs As TabControl
    Protected Friend WithEvents tpSustEffs As TabPage
    Protected Friend WithEvents tpSalvEffs As TabPage
    Protected Friend WithEvents gridConSalvEffs As C1.Win.C1FlexGrid.C1FlexGrid
End Class
