Partial Class frmEditModelFunctionEquations
    Inherits TMOModelForm
    Protected Friend WithEvents ModelFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddNewModFunc As System.Windows.Forms.Button
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridComps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents ModelComponentBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gbComps As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbCutsets As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gbFuncs As Common.CustomControls.ImageGroupBox
    Protected Friend WithEvents tcCutsets As TabControl
    Protected Friend WithEvents tpSimpleTerms As TabPage
    Protected Friend WithEvents tpParallelTerms As TabPage
    Protected Friend WithEvents tpMofNTerms As TabPage
    Protected Friend WithEvents gridCurrMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridCurrSimpleTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SimpleCutsetBindingSource As BindingSource
    Protected Friend WithEvents ParallelCutsetBindingSource As BindingSource
    Protected Friend WithEvents MofNCutsetBindingSource As BindingSource
    Protected Friend WithEvents tcMofNTerms As TabControl
    Protected Friend WithEvents tpCurrMofN As TabPage
    Protected Friend WithEvents tpPotMofN As TabPage
    Protected Friend WithEvents gridPotMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
End Class
