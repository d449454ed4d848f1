<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDeploymentSettings
    Inherits MDT.GUI.MDTSiteForm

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
        Me.cspMain = New C1.Win.C1SplitContainer.C1SplitContainer()
        Me.cspSiteDesc = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.txtSiteNotes = New System.Windows.Forms.TextBox()
        Me.SiteBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.cspSiteProps = New C1.Win.C1SplitContainer.C1SplitterPanel()
        Me.gbDepTiming = New System.Windows.Forms.GroupBox()
        Me.dtpDayOfYear = New System.Windows.Forms.DateTimePicker()
        Me.rbRandomTiming = New System.Windows.Forms.RadioButton()
        Me.rbAutumn = New System.Windows.Forms.RadioButton()
        Me.rbSummer = New System.Windows.Forms.RadioButton()
        Me.rbSpring = New System.Windows.Forms.RadioButton()
        Me.rbWinter = New System.Windows.Forms.RadioButton()
        Me.rbSpecificDay = New System.Windows.Forms.RadioButton()
        Me.labDepDur = New System.Windows.Forms.Label()
        Me.txtDepDur = New System.Windows.Forms.TextBox()
        Me.PowerUtilityBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.labSiteName = New System.Windows.Forms.Label()
        Me.txtSiteName = New System.Windows.Forms.TextBox()
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspMain.SuspendLayout()
        Me.cspSiteDesc.SuspendLayout()
        CType(Me.SiteBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.cspSiteProps.SuspendLayout()
        Me.gbDepTiming.SuspendLayout()
        CType(Me.PowerUtilityBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 544)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 544)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 544)
        '
        'cspMain
        '
        Me.cspMain.AutoSizeElement = C1.Framework.AutoSizeElement.Both
        Me.cspMain.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.cspMain.CollapsingCueColor = System.Drawing.Color.FromArgb(CType(CType(133, Byte), Integer), CType(CType(133, Byte), Integer), CType(CType(150, Byte), Integer))
        Me.cspMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cspMain.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.cspMain.Location = New System.Drawing.Point(0, 49)
        Me.cspMain.Name = "cspMain"
        Me.cspMain.Panels.Add(Me.cspSiteDesc)
        Me.cspMain.Panels.Add(Me.cspSiteProps)
        Me.cspMain.Size = New System.Drawing.Size(957, 495)
        Me.cspMain.TabIndex = 7
        '
        'cspSiteDesc
        '
        Me.cspSiteDesc.Collapsible = True
        Me.cspSiteDesc.Controls.Add(Me.txtSiteNotes)
        Me.cspSiteDesc.Dock = C1.Win.C1SplitContainer.PanelDockStyle.Bottom
        Me.cspSiteDesc.Height = 204
        Me.cspSiteDesc.Location = New System.Drawing.Point(0, 319)
        Me.cspSiteDesc.Name = "cspSiteDesc"
        Me.cspSiteDesc.Size = New System.Drawing.Size(957, 176)
        Me.cspSiteDesc.SizeRatio = 41.463R
        Me.cspSiteDesc.TabIndex = 0
        Me.cspSiteDesc.Text = "Description"
        '
        'txtSiteNotes
        '
        Me.txtSiteNotes.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "Notes", True))
        Me.txtSiteNotes.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtSiteNotes.Location = New System.Drawing.Point(0, 0)
        Me.txtSiteNotes.Multiline = True
        Me.txtSiteNotes.Name = "txtSiteNotes"
        Me.txtSiteNotes.Size = New System.Drawing.Size(957, 176)
        Me.txtSiteNotes.TabIndex = 0
        '
        'SiteBindingSource
        '
        Me.SiteBindingSource.DataSource = GetType(Global.MDT.Site)
        '
        'cspSiteProps
        '
        Me.cspSiteProps.Collapsible = True
        Me.cspSiteProps.Controls.Add(Me.gbDepTiming)
        Me.cspSiteProps.Controls.Add(Me.labDepDur)
        Me.cspSiteProps.Controls.Add(Me.txtDepDur)
        Me.cspSiteProps.Controls.Add(Me.labSiteName)
        Me.cspSiteProps.Controls.Add(Me.txtSiteName)
        Me.cspSiteProps.Height = 287
        Me.cspSiteProps.Location = New System.Drawing.Point(0, 21)
        Me.cspSiteProps.Name = "cspSiteProps"
        Me.cspSiteProps.Size = New System.Drawing.Size(957, 266)
        Me.cspSiteProps.TabIndex = 1
        Me.cspSiteProps.Text = "Properties"
        '
        'gbDepTiming
        '
        Me.gbDepTiming.Controls.Add(Me.dtpDayOfYear)
        Me.gbDepTiming.Controls.Add(Me.rbRandomTiming)
        Me.gbDepTiming.Controls.Add(Me.rbAutumn)
        Me.gbDepTiming.Controls.Add(Me.rbSummer)
        Me.gbDepTiming.Controls.Add(Me.rbSpring)
        Me.gbDepTiming.Controls.Add(Me.rbWinter)
        Me.gbDepTiming.Controls.Add(Me.rbSpecificDay)
        Me.gbDepTiming.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.gbDepTiming.Location = New System.Drawing.Point(8, 88)
        Me.gbDepTiming.Name = "gbDepTiming"
        Me.gbDepTiming.Size = New System.Drawing.Size(427, 137)
        Me.gbDepTiming.TabIndex = 19
        Me.gbDepTiming.TabStop = False
        Me.gbDepTiming.Text = "Deployment Timing"
        '
        'dtpDayOfYear
        '
        Me.dtpDayOfYear.Location = New System.Drawing.Point(134, 26)
        Me.dtpDayOfYear.Name = "dtpDayOfYear"
        Me.dtpDayOfYear.Size = New System.Drawing.Size(254, 20)
        Me.dtpDayOfYear.TabIndex = 1
        '
        'rbRandomTiming
        '
        Me.rbRandomTiming.AutoSize = True
        Me.rbRandomTiming.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbRandomTiming.Location = New System.Drawing.Point(6, 104)
        Me.rbRandomTiming.Name = "rbRandomTiming"
        Me.rbRandomTiming.Size = New System.Drawing.Size(148, 17)
        Me.rbRandomTiming.TabIndex = 0
        Me.rbRandomTiming.TabStop = True
        Me.rbRandomTiming.Text = "Random Throughout Year"
        Me.rbRandomTiming.UseVisualStyleBackColor = True
        '
        'rbAutumn
        '
        Me.rbAutumn.AutoSize = True
        Me.rbAutumn.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbAutumn.Location = New System.Drawing.Point(98, 79)
        Me.rbAutumn.Name = "rbAutumn"
        Me.rbAutumn.Size = New System.Drawing.Size(61, 17)
        Me.rbAutumn.TabIndex = 0
        Me.rbAutumn.TabStop = True
        Me.rbAutumn.Text = "Autumn"
        Me.rbAutumn.UseVisualStyleBackColor = True
        '
        'rbSummer
        '
        Me.rbSummer.AutoSize = True
        Me.rbSummer.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSummer.Location = New System.Drawing.Point(98, 54)
        Me.rbSummer.Name = "rbSummer"
        Me.rbSummer.Size = New System.Drawing.Size(63, 17)
        Me.rbSummer.TabIndex = 0
        Me.rbSummer.TabStop = True
        Me.rbSummer.Text = "Summer"
        Me.rbSummer.UseVisualStyleBackColor = True
        '
        'rbSpring
        '
        Me.rbSpring.AutoSize = True
        Me.rbSpring.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSpring.Location = New System.Drawing.Point(6, 79)
        Me.rbSpring.Name = "rbSpring"
        Me.rbSpring.Size = New System.Drawing.Size(55, 17)
        Me.rbSpring.TabIndex = 0
        Me.rbSpring.TabStop = True
        Me.rbSpring.Text = "Spring"
        Me.rbSpring.UseVisualStyleBackColor = True
        '
        'rbWinter
        '
        Me.rbWinter.AutoSize = True
        Me.rbWinter.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbWinter.Location = New System.Drawing.Point(6, 54)
        Me.rbWinter.Name = "rbWinter"
        Me.rbWinter.Size = New System.Drawing.Size(56, 17)
        Me.rbWinter.TabIndex = 0
        Me.rbWinter.TabStop = True
        Me.rbWinter.Text = "Winter"
        Me.rbWinter.UseVisualStyleBackColor = True
        '
        'rbSpecificDay
        '
        Me.rbSpecificDay.AutoSize = True
        Me.rbSpecificDay.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rbSpecificDay.Location = New System.Drawing.Point(6, 29)
        Me.rbSpecificDay.Name = "rbSpecificDay"
        Me.rbSpecificDay.Size = New System.Drawing.Size(122, 17)
        Me.rbSpecificDay.TabIndex = 0
        Me.rbSpecificDay.TabStop = True
        Me.rbSpecificDay.Text = "Specific Day of Year"
        Me.rbSpecificDay.UseVisualStyleBackColor = True
        '
        'labDepDur
        '
        Me.labDepDur.AutoSize = True
        Me.labDepDur.Location = New System.Drawing.Point(8, 53)
        Me.labDepDur.Name = "labDepDur"
        Me.labDepDur.Size = New System.Drawing.Size(139, 13)
        Me.labDepDur.TabIndex = 16
        Me.labDepDur.Text = "Deployment Duration (Days)"
        '
        'txtDepDur
        '
        Me.txtDepDur.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.PowerUtilityBindingSource, "MTTR", True))
        Me.txtDepDur.Location = New System.Drawing.Point(153, 50)
        Me.txtDepDur.Name = "txtDepDur"
        Me.txtDepDur.Size = New System.Drawing.Size(282, 20)
        Me.txtDepDur.TabIndex = 15
        '
        'PowerUtilityBindingSource
        '
        Me.PowerUtilityBindingSource.DataSource = GetType(Global.MDT.PowerUtility)
        '
        'labSiteName
        '
        Me.labSiteName.AutoSize = True
        Me.labSiteName.Location = New System.Drawing.Point(3, 15)
        Me.labSiteName.Name = "labSiteName"
        Me.labSiteName.Size = New System.Drawing.Size(35, 13)
        Me.labSiteName.TabIndex = 4
        Me.labSiteName.Text = "Name"
        '
        'txtSiteName
        '
        Me.txtSiteName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.SiteBindingSource, "StringID", True))
        Me.txtSiteName.Location = New System.Drawing.Point(55, 12)
        Me.txtSiteName.Name = "txtSiteName"
        Me.txtSiteName.Size = New System.Drawing.Size(380, 20)
        Me.txtSiteName.TabIndex = 5
        '
        'frmDeploymentSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 566)
        Me.Controls.Add(Me.cspMain)
        Me.Name = "frmDeploymentSettings"
        Me.Text = "Deployment Settings"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.cspMain, 0)
        CType(Me.cspMain, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspMain.ResumeLayout(False)
        Me.cspSiteDesc.ResumeLayout(False)
        Me.cspSiteDesc.PerformLayout()
        CType(Me.SiteBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.cspSiteProps.ResumeLayout(False)
        Me.cspSiteProps.PerformLayout()
        Me.gbDepTiming.ResumeLayout(False)
        Me.gbDepTiming.PerformLayout()
        CType(Me.PowerUtilityBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cspMain As C1.Win.C1SplitContainer.C1SplitContainer
    Protected Friend WithEvents cspSiteDesc As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents txtSiteNotes As System.Windows.Forms.TextBox
    Protected Friend WithEvents cspSiteProps As C1.Win.C1SplitContainer.C1SplitterPanel
    Protected Friend WithEvents labSiteName As System.Windows.Forms.Label
    Protected Friend WithEvents txtSiteName As System.Windows.Forms.TextBox
    Protected Friend WithEvents SiteBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents labDepDur As System.Windows.Forms.Label
    Protected Friend WithEvents txtDepDur As System.Windows.Forms.TextBox
    Protected Friend WithEvents PowerUtilityBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents gbDepTiming As System.Windows.Forms.GroupBox
    Protected Friend WithEvents rbAutumn As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSummer As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSpring As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbWinter As System.Windows.Forms.RadioButton
    Protected Friend WithEvents rbSpecificDay As System.Windows.Forms.RadioButton
    Protected Friend WithEvents dtpDayOfYear As System.Windows.Forms.DateTimePicker
    Protected Friend WithEvents rbRandomTiming As System.Windows.Forms.RadioButton

End Class
