<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WizardGrid
    Inherits C1.Win.C1FlexGrid.C1FlexGrid

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardGrid))
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardGrid
        '
        Me.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.AllowDrop = True
        Me.AllowEditing = False
        Me.AllowFiltering = True
        Me.AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.None
        Me.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AutoGenerateColumns = False
        Me.CausesValidation = False
        Me.ColumnInfo = "2,1,0,0,0,85,Columns:0{Width:20;}" & Global.Microsoft.VisualBasic.ChrW(9)
        Me.DragMode = C1.Win.C1FlexGrid.DragModeEnum.Manual
        Me.EditOptions = CType(119, C1.Win.C1FlexGrid.EditFlags)
        Me.ExtendLastCol = True
        Me.ImeMode = System.Windows.Forms.ImeMode.Disable
        Me.Rows.Count = 0
        Me.Rows.DefaultSize = 20
        Me.Rows.Fixed = 0
        Me.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        Me.ShowErrors = True
        Me.Size = New System.Drawing.Size(150, 150)
        Me.StyleInfo = resources.GetString("$this.StyleInfo")
        Me.Tree.Column = 1
        Me.Tree.Style = CType(15, C1.Win.C1FlexGrid.TreeStyleFlags)
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
