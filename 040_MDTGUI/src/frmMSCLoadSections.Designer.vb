<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmMSCLoadSections
    Inherits frmLoadSections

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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMSCLoadSections))
        CType(gridLoadSects, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(cscMain, System.ComponentModel.ISupportInitialize).BeginInit()
        cscMain.SuspendLayout()
        cspData.SuspendLayout()
        cspSections.SuspendLayout()
        SuspendLayout()
        ' 
        ' gridLoadSects
        ' 
        gridLoadSects.ColumnInfo = resources.GetString("gridLoadSects.ColumnInfo")
        gridLoadSects.Rows.Count = 2
        gridLoadSects.Rows.DefaultSize = 19
        gridLoadSects.Rows.Fixed = 2
        gridLoadSects.Size = New Size(1436, 236)
        ' 
        ' ucLoadData
        ' 
        ucLoadData.Size = New Size(1436, 751)
        ' 
        ' cscMain
        ' 
        cscMain.HeaderHeight = 47
        cscMain.Location = New Point(0, 66)
        cscMain.Margin = New Padding(6, 8, 6, 8)
        cscMain.Size = New Size(1436, 1100)
        cscMain.SplitterWidth = 9
        ' 
        ' cspData
        ' 
        cspData.Height = 808
        cspData.Location = New Point(0, 349)
        cspData.MinHeight = 93
        cspData.MinWidth = 93
        cspData.Size = New Size(1436, 751)
        cspData.SizeRatio = 74.04R
        ' 
        ' cspSections
        ' 
        cspSections.Height = 283
        cspSections.Location = New Point(0, 47)
        cspSections.MinHeight = 93
        cspSections.MinWidth = 93
        cspSections.Size = New Size(1436, 236)
        ' 
        ' frmMSCLoadSections
        ' 
        AutoScaleDimensions = New SizeF(9F, 20F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New Size(1436, 1188)
        Margin = New Padding(72, 102, 72, 102)
        Name = "frmMSCLoadSections"
        Controls.SetChildIndex(tspLeft, 0)
        Controls.SetChildIndex(tspBottom, 0)
        Controls.SetChildIndex(tspRight, 0)
        Controls.SetChildIndex(tspTop, 0)
        Controls.SetChildIndex(cscMain, 0)
        CType(gridLoadSects, System.ComponentModel.ISupportInitialize).EndInit()
        CType(cscMain, System.ComponentModel.ISupportInitialize).EndInit()
        cscMain.ResumeLayout(False)
        cspData.ResumeLayout(False)
        cspSections.ResumeLayout(False)
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
