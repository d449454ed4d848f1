<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDepTermEditor
    Inherits C1.Win.C1Input.DropDownForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.gridTerms = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DependencyTermBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcTermEntity = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcTermChoice = New C1.Win.C1Input.C1DropDownControl()
        CType(Me.gridTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DependencyTermBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcTermEntity, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcTermChoice, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridTerms
        '
        Me.gridTerms.AllowAddNew = True
        Me.gridTerms.AllowDelete = True
        Me.gridTerms.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridTerms.AllowFiltering = True
        Me.gridTerms.AutoClipboard = True
        Me.gridTerms.AutoGenerateColumns = False
        Me.gridTerms.ColumnInfo = "3,1,0,0,0,95,Columns:1{Width:153;Name:""OptionEntityCol"";Caption:""Term Entity"";St" &
    "yle:""TextAlign:GeneralCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & "2{Name:""SuboptionEntityCol"";Caption:""Term Choi" &
    "ce"";Style:""TextAlign:GeneralCenter;"";}" & Global.Microsoft.VisualBasic.ChrW(9) & ""
        Me.gridTerms.DataSource = Me.DependencyTermBindingSource
        Me.gridTerms.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridTerms.ExtendLastCol = True
        Me.gridTerms.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveDown
        Me.gridTerms.Location = New System.Drawing.Point(0, 0)
        Me.gridTerms.Name = "gridTerms"
        Me.gridTerms.Rows.Count = 1
        Me.gridTerms.Rows.DefaultSize = 19
        Me.gridTerms.Size = New System.Drawing.Size(458, 347)
        Me.gridTerms.TabIndex = 0
        '
        'DependencyTermBindingSource
        '
        Me.DependencyTermBindingSource.DataSource = GetType(MDT.DependencyTerm)
        '
        'cddcTermEntity
        '
        Me.cddcTermEntity.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTermEntity.Location = New System.Drawing.Point(32, 52)
        Me.cddcTermEntity.Name = "cddcTermEntity"
        Me.cddcTermEntity.Size = New System.Drawing.Size(149, 18)
        Me.cddcTermEntity.TabIndex = 1
        Me.cddcTermEntity.Tag = Nothing
        Me.cddcTermEntity.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'cddcTermChoice
        '
        Me.cddcTermChoice.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTermChoice.Location = New System.Drawing.Point(187, 52)
        Me.cddcTermChoice.Name = "cddcTermChoice"
        Me.cddcTermChoice.Size = New System.Drawing.Size(266, 18)
        Me.cddcTermChoice.TabIndex = 2
        Me.cddcTermChoice.Tag = Nothing
        Me.cddcTermChoice.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'ucDepTermEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(458, 347)
        Me.Controls.Add(Me.cddcTermChoice)
        Me.Controls.Add(Me.cddcTermEntity)
        Me.Controls.Add(Me.gridTerms)
        Me.Name = "ucDepTermEditor"
        CType(Me.gridTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DependencyTermBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcTermEntity, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcTermChoice, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents gridTerms As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents DependencyTermBindingSource As BindingSource
    Friend WithEvents cddcTermChoice As C1.Win.C1Input.C1DropDownControl
    Friend WithEvents cddcTermEntity As C1.Win.C1Input.C1DropDownControl
End Class
