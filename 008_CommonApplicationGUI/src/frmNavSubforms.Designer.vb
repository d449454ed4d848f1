<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNavSubforms
    Inherits Common.Application.GUI.frmMainNav

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNavSubforms))
        Me.nbpInput.SuspendLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.nbMain.SuspendLayout()
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdMain.SuspendLayout()
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtMain.SuspendLayout()
        Me.cdtpMain.SuspendLayout()
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ccdBottom.SuspendLayout()
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cdtBottom.SuspendLayout()
        Me.cdtpErrors.SuspendLayout()
        Me.SuspendLayout()
        '
        'nbpInput
        '
        Me.nbpInput.Button.Image = CType(resources.GetObject("resource.Image"), System.Drawing.Image)
        Me.nbpInput.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpInput.Button.PanelHeader = "Input"
        Me.nbpInput.Button.SmallImage = CType(resources.GetObject("resource.SmallImage"), System.Drawing.Image)
        Me.nbpInput.Button.Text = "Input"
        Me.nbpInput.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.nbpInput.Size = New System.Drawing.Size(445, 922)
        '
        'nbpProgMon
        '
        Me.nbpProgMon.Button.Image = CType(resources.GetObject("resource.Image1"), System.Drawing.Image)
        Me.nbpProgMon.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpProgMon.Button.PanelHeader = "Progress Monitor"
        Me.nbpProgMon.Button.SmallImage = CType(resources.GetObject("resource.SmallImage1"), System.Drawing.Image)
        Me.nbpProgMon.Button.Text = "Progress Monitor"
        Me.nbpProgMon.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.nbpProgMon.Size = New System.Drawing.Size(445, 922)
        '
        'nbpResults
        '
        Me.nbpResults.Button.Image = CType(resources.GetObject("resource.Image2"), System.Drawing.Image)
        Me.nbpResults.Button.ImageTransparentColor = System.Drawing.Color.FromArgb(CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer), CType(CType(238, Byte), Integer))
        Me.nbpResults.Button.PanelHeader = "Results Viewer"
        Me.nbpResults.Button.SmallImage = CType(resources.GetObject("resource.SmallImage2"), System.Drawing.Image)
        Me.nbpResults.Button.Text = "Results Viewer"
        Me.nbpResults.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.nbpResults.Size = New System.Drawing.Size(445, 922)
        '
        'legMain
        '
        Me.legMain.Location = New System.Drawing.Point(0, 67)
        Me.legMain.Rows.Count = 1
        Me.legMain.Rows.DefaultSize = 17
        Me.legMain.Size = New System.Drawing.Size(1256, 237)
        '
        'labErrRep
        '
        Me.labErrRep.Margin = New System.Windows.Forms.Padding(6, 0, 6, 0)
        '
        'wgInput
        '
        Me.wgInput.Location = New System.Drawing.Point(0, 38)
        Me.wgInput.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.wgInput.Rows.Count = 0
        Me.wgInput.Rows.DefaultSize = 17
        Me.wgInput.Rows.Fixed = 0
        Me.wgInput.Size = New System.Drawing.Size(445, 884)
        Me.wgInput.StyleInfo = resources.GetString("wgInput.StyleInfo")
        Me.wgInput.Tree.Column = 1
        Me.wgInput.Tree.Style = C1.Win.C1FlexGrid.TreeStyleFlags.CompleteLeaf
        '
        'nbMain
        '
        Me.nbMain.Size = New System.Drawing.Size(447, 1061)
        Me.nbMain.Style.Panel.Header.Background = System.Drawing.SystemColors.ControlLight
        Me.nbMain.Style.Panel.Header.Font = New System.Drawing.Font("Arial", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Panel.Header.Height = 1
        Me.nbMain.Style.Panel.Header.ImageTransparentColor = System.Drawing.Color.Empty
        Me.nbMain.Style.Section.Header.Font = New System.Drawing.Font("Tahoma", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.nbMain.Style.Section.Header.Height = 24
        Me.nbMain.Style.Separator.LightColor = System.Drawing.SystemColors.InactiveBorder
        Me.nbMain.Style.Separator.NormalColor = System.Drawing.SystemColors.ActiveBorder
        Me.nbMain.VisualStyle = C1.Win.C1Command.VisualStyle.Custom
        '
        'ccdMain
        '
        Me.ccdMain.Location = New System.Drawing.Point(0, 74)
        Me.ccdMain.Size = New System.Drawing.Size(450, 1092)
        '
        'cdtMain
        '
        Me.cdtMain.Margin = New System.Windows.Forms.Padding(6, 8, 6, 8)
        Me.cdtMain.Size = New System.Drawing.Size(450, 1092)
        '
        'cdtpMain
        '
        Me.cdtpMain.Size = New System.Drawing.Size(447, 1091)
        Me.cdtpMain.Text = "Input Editor"
        '
        'tspLeft
        '
        Me.tspLeft.Location = New System.Drawing.Point(450, 74)
        Me.tspLeft.Size = New System.Drawing.Size(0, 784)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1706, 74)
        '
        'frmNavSubforms
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 20.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1706, 1188)
        Me.Margin = New System.Windows.Forms.Padding(14, 18, 14, 18)
        Me.Name = "frmNavSubforms"
        Me.nbpInput.ResumeLayout(False)
        Me.nbpInput.PerformLayout()
        CType(Me.legMain, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.wgInput, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.nbMain.ResumeLayout(False)
        CType(Me.ccdMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdMain.ResumeLayout(False)
        CType(Me.cdtMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtMain.ResumeLayout(False)
        Me.cdtpMain.ResumeLayout(False)
        CType(Me.ccdBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ccdBottom.ResumeLayout(False)
        CType(Me.cdtBottom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cdtBottom.ResumeLayout(False)
        Me.cdtpErrors.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
