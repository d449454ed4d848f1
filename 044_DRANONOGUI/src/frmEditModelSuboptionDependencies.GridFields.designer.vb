Partial Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

    Protected Friend WithEvents tcMain As System.Windows.Forms.TabControl
    Protected Friend WithEvents tpNecessitate As System.Windows.Forms.TabPage
    Protected Friend WithEvents tpObviate As System.Windows.Forms.TabPage
    Protected Friend WithEvents gridNecSuboptDep As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents gridNecTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents ModelSuboptionDependencyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents DependencyTermBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents btnDelNecDeps As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddNewNecDep As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelNecDepTerms As System.Windows.Forms.Button
    Protected Friend WithEvents btnAddNewNecDepTerm As System.Windows.Forms.Button
    Protected Friend WithEvents SplitContainer2 As System.Windows.Forms.SplitContainer
    Protected Friend WithEvents btnDelObvDeps As System.Windows.Forms.Button
    Protected Friend WithEvents gridObvSuboptDep As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents btnAddNewObvDep As System.Windows.Forms.Button
    Protected Friend WithEvents btnDelObvDepTerms As System.Windows.Forms.Button
    Protected Friend WithEvents gridObvTerms As C1.Win.C1FlexGrid.C1FlexGrid
End Class
