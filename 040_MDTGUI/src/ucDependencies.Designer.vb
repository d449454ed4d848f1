<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDependencies
    Inherits MDTUserControl

    'UserControl overrides dispose to clean up the component list.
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
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucDependencies))
        Me.gridNecDeps = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.DependencyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cddcTargetEnt = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcTargetSubopt = New C1.Win.C1Input.C1DropDownControl()
        Me.cddcTerms = New C1.Win.C1Input.C1DropDownControl()
        Me.NecessitationModelSuboptionDependencyBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridNecDeps, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DependencyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcTargetEnt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcTargetSubopt, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cddcTerms, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NecessitationModelSuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridNecDeps
        '
        Me.gridNecDeps.AllowAddNew = True
        Me.gridNecDeps.AllowDelete = True
        Me.gridNecDeps.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Rows
        Me.gridNecDeps.AllowFiltering = True
        Me.gridNecDeps.AutoClipboard = True
        Me.gridNecDeps.AutoGenerateColumns = False
        Me.gridNecDeps.ColumnInfo = resources.GetString("gridNecDeps.ColumnInfo")
        Me.gridNecDeps.DataSource = Me.DependencyBindingSource
        Me.gridNecDeps.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridNecDeps.ExtendLastCol = True
        Me.gridNecDeps.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridNecDeps.Location = New System.Drawing.Point(0, 0)
        Me.gridNecDeps.Name = "gridNecDeps"
        Me.gridNecDeps.Rows.Count = 1
        Me.gridNecDeps.Rows.DefaultSize = 19
        Me.gridNecDeps.Size = New System.Drawing.Size(715, 241)
        Me.gridNecDeps.TabIndex = 0
        '
        'DependencyBindingSource
        '
        Me.DependencyBindingSource.DataSource = GetType(Global.MDT.SiteNecessitationDependency)
        '
        'cddcTargetEnt
        '
        Me.cddcTargetEnt.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.cddcTargetEnt.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTargetEnt.Location = New System.Drawing.Point(44, 43)
        Me.cddcTargetEnt.Name = "cddcTargetEnt"
        Me.cddcTargetEnt.Size = New System.Drawing.Size(200, 18)
        Me.cddcTargetEnt.TabIndex = 1
        Me.cddcTargetEnt.Tag = Nothing
        Me.cddcTargetEnt.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        Me.cddcTargetEnt.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'cddcTargetSubopt
        '
        Me.cddcTargetSubopt.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTargetSubopt.Location = New System.Drawing.Point(250, 43)
        Me.cddcTargetSubopt.Name = "cddcTargetSubopt"
        Me.cddcTargetSubopt.Size = New System.Drawing.Size(217, 18)
        Me.cddcTargetSubopt.TabIndex = 1
        Me.cddcTargetSubopt.Tag = Nothing
        Me.cddcTargetSubopt.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        Me.cddcTargetSubopt.VisualStyle = C1.Win.C1Input.VisualStyle.System
        '
        'cddcTerms
        '
        Me.cddcTerms.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.cddcTerms.Location = New System.Drawing.Point(473, 43)
        Me.cddcTerms.Name = "cddcTerms"
        Me.cddcTerms.Size = New System.Drawing.Size(239, 18)
        Me.cddcTerms.TabIndex = 1
        Me.cddcTerms.Tag = Nothing
        Me.cddcTerms.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        '
        'NecessitationModelSuboptionDependencyBindingSource
        '
        Me.NecessitationModelSuboptionDependencyBindingSource.DataSource = GetType(Global.DRANONO.NecessitationModelSuboptionDependency)
        '
        'ucDependencies
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.cddcTerms)
        Me.Controls.Add(Me.cddcTargetSubopt)
        Me.Controls.Add(Me.cddcTargetEnt)
        Me.Controls.Add(Me.gridNecDeps)
        Me.Name = "ucDependencies"
        Me.Size = New System.Drawing.Size(715, 241)
        CType(Me.gridNecDeps, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DependencyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcTargetEnt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcTargetSubopt, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cddcTerms, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NecessitationModelSuboptionDependencyBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Protected Friend WithEvents DependencyBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gridNecDeps As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents cddcTargetEnt As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcTargetSubopt As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents cddcTerms As C1.Win.C1Input.C1DropDownControl
    Protected Friend WithEvents NecessitationModelSuboptionDependencyBindingSource As System.Windows.Forms.BindingSource

End Class
