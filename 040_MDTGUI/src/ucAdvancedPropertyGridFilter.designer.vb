<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ucAdvancedPropertyGridFilter
    Inherits System.Windows.Forms.UserControl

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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtFullFilter = New System.Windows.Forms.TextBox()
        Me.labFullFilter = New System.Windows.Forms.Label()
        Me.ckbShowMetrics = New System.Windows.Forms.CheckBox()
        Me.ckbShowVariables = New System.Windows.Forms.CheckBox()
        Me.ckbShowLoadService = New System.Windows.Forms.CheckBox()
        Me.ckbShowLoadDemand = New System.Windows.Forms.CheckBox()
        Me.gbResultFilters = New System.Windows.Forms.GroupBox()
        Me.ckbShowRFGs = New System.Windows.Forms.CheckBox()
        Me.ckbShowGenFilter = New System.Windows.Forms.CheckBox()
        Me.ckbShowMissionService = New System.Windows.Forms.CheckBox()
        Me.gbResultFilters.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFullFilter
        '
        Me.txtFullFilter.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFullFilter.Location = New System.Drawing.Point(88, 240)
        Me.txtFullFilter.Name = "txtFullFilter"
        Me.txtFullFilter.ReadOnly = True
        Me.txtFullFilter.Size = New System.Drawing.Size(449, 20)
        Me.txtFullFilter.TabIndex = 0
        '
        'labFullFilter
        '
        Me.labFullFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.labFullFilter.AutoSize = True
        Me.labFullFilter.Location = New System.Drawing.Point(10, 243)
        Me.labFullFilter.Name = "labFullFilter"
        Me.labFullFilter.Size = New System.Drawing.Size(83, 15)
        Me.labFullFilter.TabIndex = 1
        Me.labFullFilter.Text = "Full Filter Text"
        '
        'ckbShowMetrics
        '
        Me.ckbShowMetrics.AutoSize = True
        Me.ckbShowMetrics.Location = New System.Drawing.Point(6, 27)
        Me.ckbShowMetrics.Name = "ckbShowMetrics"
        Me.ckbShowMetrics.Size = New System.Drawing.Size(137, 19)
        Me.ckbShowMetrics.TabIndex = 2
        Me.ckbShowMetrics.Text = "Show Metric Values"
        Me.ckbShowMetrics.UseVisualStyleBackColor = True
        '
        'ckbShowVariables
        '
        Me.ckbShowVariables.AutoSize = True
        Me.ckbShowVariables.Location = New System.Drawing.Point(6, 60)
        Me.ckbShowVariables.Name = "ckbShowVariables"
        Me.ckbShowVariables.Size = New System.Drawing.Size(168, 19)
        Me.ckbShowVariables.TabIndex = 2
        Me.ckbShowVariables.Text = "Show Variable Selections"
        Me.ckbShowVariables.UseVisualStyleBackColor = True
        '
        'ckbShowLoadService
        '
        Me.ckbShowLoadService.AutoSize = True
        Me.ckbShowLoadService.Location = New System.Drawing.Point(6, 95)
        Me.ckbShowLoadService.Name = "ckbShowLoadService"
        Me.ckbShowLoadService.Size = New System.Drawing.Size(134, 19)
        Me.ckbShowLoadService.TabIndex = 2
        Me.ckbShowLoadService.Text = "Show Load Service"
        Me.ckbShowLoadService.UseVisualStyleBackColor = True
        '
        'ckbShowLoadDemand
        '
        Me.ckbShowLoadDemand.AutoSize = True
        Me.ckbShowLoadDemand.Location = New System.Drawing.Point(13, 30)
        Me.ckbShowLoadDemand.Name = "ckbShowLoadDemand"
        Me.ckbShowLoadDemand.Size = New System.Drawing.Size(142, 19)
        Me.ckbShowLoadDemand.TabIndex = 2
        Me.ckbShowLoadDemand.Text = "Show Load Demand"
        Me.ckbShowLoadDemand.UseVisualStyleBackColor = True
        '
        'gbResultFilters
        '
        Me.gbResultFilters.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbResultFilters.Controls.Add(Me.ckbShowMissionService)
        Me.gbResultFilters.Controls.Add(Me.ckbShowVariables)
        Me.gbResultFilters.Controls.Add(Me.ckbShowMetrics)
        Me.gbResultFilters.Controls.Add(Me.ckbShowRFGs)
        Me.gbResultFilters.Controls.Add(Me.ckbShowLoadService)
        Me.gbResultFilters.Location = New System.Drawing.Point(278, 3)
        Me.gbResultFilters.Name = "gbResultFilters"
        Me.gbResultFilters.Size = New System.Drawing.Size(259, 231)
        Me.gbResultFilters.TabIndex = 3
        Me.gbResultFilters.TabStop = False
        Me.gbResultFilters.Text = "Result Filters"
        '
        'ckbShowRFGs
        '
        Me.ckbShowRFGs.AutoSize = True
        Me.ckbShowRFGs.Location = New System.Drawing.Point(6, 128)
        Me.ckbShowRFGs.Name = "ckbShowRFGs"
        Me.ckbShowRFGs.Size = New System.Drawing.Size(212, 19)
        Me.ckbShowRFGs.TabIndex = 2
        Me.ckbShowRFGs.Text = "Show Response Function Groups"
        Me.ckbShowRFGs.UseVisualStyleBackColor = True
        '
        'ckbShowGenFilter
        '
        Me.ckbShowGenFilter.AutoSize = True
        Me.ckbShowGenFilter.Location = New System.Drawing.Point(13, 63)
        Me.ckbShowGenFilter.Name = "ckbShowGenFilter"
        Me.ckbShowGenFilter.Size = New System.Drawing.Size(124, 19)
        Me.ckbShowGenFilter.TabIndex = 2
        Me.ckbShowGenFilter.Text = "Show Generation"
        Me.ckbShowGenFilter.UseVisualStyleBackColor = True
        '
        'ckbShowMissionService
        '
        Me.ckbShowMissionService.AutoSize = True
        Me.ckbShowMissionService.Location = New System.Drawing.Point(6, 163)
        Me.ckbShowMissionService.Name = "ckbShowMissionService"
        Me.ckbShowMissionService.Size = New System.Drawing.Size(149, 19)
        Me.ckbShowMissionService.TabIndex = 2
        Me.ckbShowMissionService.Text = "Show Mission Service"
        Me.ckbShowMissionService.UseVisualStyleBackColor = True
        '
        'ucAdvancedPropertyGridFilter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbResultFilters)
        Me.Controls.Add(Me.ckbShowGenFilter)
        Me.Controls.Add(Me.ckbShowLoadDemand)
        Me.Controls.Add(Me.labFullFilter)
        Me.Controls.Add(Me.txtFullFilter)
        Me.Name = "ucAdvancedPropertyGridFilter"
        Me.Size = New System.Drawing.Size(540, 273)
        Me.gbResultFilters.ResumeLayout(False)
        Me.gbResultFilters.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents txtFullFilter As System.Windows.Forms.TextBox
    Protected Friend WithEvents labFullFilter As System.Windows.Forms.Label
    Protected Friend WithEvents ckbShowMetrics As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowVariables As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowLoadService As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowLoadDemand As System.Windows.Forms.CheckBox
    Protected Friend WithEvents gbResultFilters As System.Windows.Forms.GroupBox
    Protected Friend WithEvents ckbShowGenFilter As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowRFGs As System.Windows.Forms.CheckBox
    Protected Friend WithEvents ckbShowMissionService As System.Windows.Forms.CheckBox
End Class
