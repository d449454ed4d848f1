<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmEditLoadSection
    Inherits MDT.GUI.MDTForm

    'Form overrides dispose to clean up the component list.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditLoadSection))
        Me.gridLoadSection = New C1.Win.C1FlexGrid.C1FlexGrid()
        Me.LoadSectionBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.panDismissBtns = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        CType(Me.gridLoadSection, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.LoadSectionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panDismissBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(957, 61)
        '
        'gridLoadSection
        '
        Me.gridLoadSection.AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.None
        Me.gridLoadSection.AllowMerging = C1.Win.C1FlexGrid.AllowMergingEnum.Custom
        Me.gridLoadSection.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
        Me.gridLoadSection.AutoClipboard = True
        Me.gridLoadSection.AutoGenerateColumns = False
        Me.gridLoadSection.ColumnInfo = resources.GetString("gridLoadSection.ColumnInfo")
        Me.gridLoadSection.DataSource = Me.LoadSectionBindingSource
        Me.gridLoadSection.Dock = System.Windows.Forms.DockStyle.Top
        Me.gridLoadSection.ExtendLastCol = True
        Me.gridLoadSection.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.gridLoadSection.KeyActionTab = C1.Win.C1FlexGrid.KeyActionEnum.MoveAcross
        Me.gridLoadSection.Location = New System.Drawing.Point(0, 61)
        Me.gridLoadSection.Name = "gridLoadSection"
        Me.gridLoadSection.Rows.Count = 2
        Me.gridLoadSection.Rows.DefaultSize = 19
        Me.gridLoadSection.Rows.Fixed = 2
        Me.gridLoadSection.Size = New System.Drawing.Size(957, 106)
        Me.gridLoadSection.StyleInfo = resources.GetString("gridLoadSection.StyleInfo")
        Me.gridLoadSection.TabIndex = 5
        '
        'LoadSectionBindingSource
        '
        Me.LoadSectionBindingSource.DataSource = GetType(MDT.LoadSection)
        '
        'panDismissBtns
        '
        Me.panDismissBtns.Controls.Add(Me.btnCancel)
        Me.panDismissBtns.Controls.Add(Me.btnOk)
        Me.panDismissBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panDismissBtns.Location = New System.Drawing.Point(0, 721)
        Me.panDismissBtns.Name = "panDismissBtns"
        Me.panDismissBtns.Size = New System.Drawing.Size(957, 29)
        Me.panDismissBtns.TabIndex = 6
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(487, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(393, 3)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'frmEditLoadSection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 772)
        Me.Controls.Add(Me.panDismissBtns)
        Me.Controls.Add(Me.gridLoadSection)
        Me.Name = "frmEditLoadSection"
        Me.Text = "Edit Load Section"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.gridLoadSection, 0)
        Me.Controls.SetChildIndex(Me.panDismissBtns, 0)
        CType(Me.gridLoadSection, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LoadSectionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panDismissBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents ucLoadData As ucTierLoads
    Protected Friend WithEvents gridLoadSection As C1.Win.C1FlexGrid.C1FlexGrid
    Protected Friend WithEvents LoadSectionBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents panDismissBtns As System.Windows.Forms.Panel
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
End Class
