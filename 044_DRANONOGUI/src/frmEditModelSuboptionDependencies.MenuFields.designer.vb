Partial Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

#Region "Field Declarations"

    Protected Friend WithEvents btnAddNewObvDepTerm As System.Windows.Forms.Button
    Protected Friend WithEvents gbNecDeps As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbNecDepTerms As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents gbObvDeps As System.Windows.Forms.GroupBox
    Protected Friend WithEvents gbObvDepTerms As Common.Identified.GUI.StringIDBoundGroupBox
    Protected Friend WithEvents cmsNecDepTerms As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddNecDepTerm As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelNecDepTerms As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditNecDepTermElems As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsNecDeps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddNecDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelNecDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditNecSrcSubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsObvDeps As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddObvDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelObvDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditObvSrcSubopt As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsObvDepTerms As System.Windows.Forms.ContextMenuStrip
    Protected Friend WithEvents cmsItemAddObvDepTerm As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemDelObvDepTerms As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemEditObvDepTermElems As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ilErrors As System.Windows.Forms.ImageList
    Protected Friend WithEvents cmsItemCopyNecTerm As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyNecDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyObvDep As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCopyObvTerm As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents btnViewNecDesc As System.Windows.Forms.Button
    Protected Friend WithEvents btnViewObvDesc As System.Windows.Forms.Button
    Protected Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemViewNecDepDesc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemViewObvDepDesc As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemNecDepCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemNecDepCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemNecDepTermCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemNecDepTermCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemObvDepCopyWithHead As System.Windows.Forms.ToolStripMenuItem
#End Region 'Field Declarations

End Class
