Partial Class frmEditSOSFunctionEquations
	Inherits TMOSOSForm

	Protected Friend WithEvents splitMain As System.Windows.Forms.SplitContainer
	Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
	Protected Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
	Protected Friend WithEvents gridModFuncs As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents MofNCutsetBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
	Protected Friend WithEvents gridFuncs As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents SOSFunctionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents txtNum2Add As System.Windows.Forms.TextBox
	Protected Friend WithEvents btnAddNewSOSFunc As System.Windows.Forms.Button
	Protected Friend WithEvents ModelFunctionBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents ParallelCutsetBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents SimpleCutsetBindingSource As System.Windows.Forms.BindingSource
	Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
	Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
	Protected Friend WithEvents gbSubEchFuncs As System.Windows.Forms.GroupBox
	Protected Friend WithEvents gridSubEchFuncs As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents gbCutsets As Common.Identified.GUI.StringIDBoundGroupBox
	Protected Friend WithEvents tcCutsets As System.Windows.Forms.TabControl
	Protected Friend WithEvents tpSimpleTerms As System.Windows.Forms.TabPage
	Protected Friend WithEvents tcSimpleTerms As System.Windows.Forms.TabControl
	Protected Friend WithEvents tpCurrSimple As System.Windows.Forms.TabPage
	Protected Friend WithEvents btnCreateCurrSimpleFromSel As System.Windows.Forms.Button
	Protected Friend WithEvents btnAddCurrSimple As System.Windows.Forms.Button
	Protected Friend WithEvents gridCurrSimpleTerms As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents tpPotSimple As System.Windows.Forms.TabPage
	Protected Friend WithEvents btnCreatePotSimpleFromSel As System.Windows.Forms.Button
	Protected Friend WithEvents btnAddPotSimple As System.Windows.Forms.Button
	Protected Friend WithEvents gridPotSimpleTerms As C1.Win.C1FlexGrid.C1FlexGrid
	Protected Friend WithEvents tpParallelTerms As System.Windows.Forms.TabPage
	Protected Friend WithEvents tcParTerms As System.Windows.Forms.TabControl
	Protected Friend WithEvents tpCurrParallel As System.Windows.Forms.TabPage
	Protected Friend WithEvents btnCreateCurrParFromSel As System.Windows.Forms.Button
	Protected Friend WithEvents btnAddCurrParallel As System.Windows.Forms.Button
End Class
