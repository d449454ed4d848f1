<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ucDiagram
    Inherits MDTUserControl

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

End Class
