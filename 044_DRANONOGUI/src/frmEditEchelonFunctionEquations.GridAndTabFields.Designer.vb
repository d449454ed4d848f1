Partial Class frmEditEchelonFunctionEquations
    Inherits TMOEchelonForm

    Protected Friend WithEvents ModelFunctionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnAddNewEchFunc As System.Windows.Forms.Button
    Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridModFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
    Protected Friend WithEvents gbModFuncs As System.Windows.Forms.GroupBox
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gbCutsets As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gbFuncs As System.Windows.Forms.GroupBox
    Protected Friend WithEvents tcCutsets As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpSimpleTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpParallelTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpMofNTerms As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridCurrMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents gridCurrSimpleTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SimpleCutsetBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents ParallelCutsetBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents MofNCutsetBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tcMofNTerms As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpCurrMofN As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpPotMofN As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridPotMofNTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tcParTerms As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpPotParallel As System.Windows.Forms.TabPage
    Protected Friend WithEvents btnAddPotParallel As System.Windows.Forms.Button
    Protected Friend WithEvents gridPotParTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tcSimpleTerms As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpCurrSimple As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpPotSimple As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridPotSimpleTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents tpCurrParallel As System.Windows.Forms.TabPage
    Protected Friend WithEvents btnAddCurrParallel As System.Windows.Forms.Button
    Protected Friend WithEvents gridCurrParTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnAddPotMofN As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddCurrMofN As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddPotSimple As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddCurrSimple As System.Windows.Forms.Button
End Class
