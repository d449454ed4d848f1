<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMissionSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMissionSelector))
        Me.gridMissions = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MissionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridMissions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MissionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridMissions
        '
        Me.gridMissions.AutoGenerateColumns = False
        Me.gridMissions.ColumnInfo = resources.GetString("gridMissions.ColumnInfo")
        Me.gridMissions.DataSource = Me.MissionBindingSource
        Me.gridMissions.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMissions.ExtendLastCol = True
        Me.gridMissions.Location = New System.Drawing.Point(0, 0)
        Me.gridMissions.Name = "gridMissions"
        Me.gridMissions.Rows.Count = 1
        Me.gridMissions.Size = New System.Drawing.Size(802, 469)
        Me.gridMissions.TabIndex = 0
        '
        'MissionBindingSource
        '
        Me.MissionBindingSource.DataSource = GetType(Mission)
        '
        'ucMissionSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(802, 469)
        Me.Controls.Add(Me.gridMissions)
        Me.Name = "ucMissionSelector"
        CType(Me.gridMissions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MissionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridMissions As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents MissionBindingSource As System.Windows.Forms.BindingSource

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucMissionFuncSelector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucMissionFuncSelector))
        Me.gridMissionFuncs = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.MissionFunctionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        CType(Me.gridMissionFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MissionFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gridMissionFuncs
        '
        Me.gridMissionFuncs.AutoGenerateColumns = False
        Me.gridMissionFuncs.ColumnInfo = resources.GetString("gridMissionFuncs.ColumnInfo")
        Me.gridMissionFuncs.DataSource = Me.MissionFunctionBindingSource
        Me.gridMissionFuncs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gridMissionFuncs.ExtendLastCol = True
        Me.gridMissionFuncs.Location = New System.Drawing.Point(0, 0)
        Me.gridMissionFuncs.Name = "gridMissionFuncs"
        Me.gridMissionFuncs.Rows.Count = 1
        Me.gridMissionFuncs.Size = New System.Drawing.Size(686, 682)
        Me.gridMissionFuncs.TabIndex = 1
        '
        'MissionFunctionBindingSource
        '
        Me.MissionFunctionBindingSource.DataSource = GetType(Global.MDT.MissionFunction)
        '
        'ucMissionFuncSelector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(686, 682)
        Me.Controls.Add(Me.gridMissionFuncs)
        Me.Name = "ucMissionFuncSelector"
        CType(Me.gridMissionFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MissionFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gridMissionFuncs As C1.Win.C1FlexGrid.C1FlexGrid
    Friend WithEvents MissionFunctionBindingSource As BindingSource
End Class
