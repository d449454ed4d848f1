<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmParameterStudy
    Inherits MDT.GUI.MDTMicrogridForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmParameterStudy))
        Me.panDismissBtns = New System.Windows.Forms.Panel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ucParamStudy = New ucParamStudy()
        Me.SpecBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.tsSolver = New System.Windows.Forms.ToolStrip()
        Me.tsbRun = New System.Windows.Forms.ToolStripButton()
        Me.bgwSolver = New System.ComponentModel.BackgroundWorker()
        Me.timerRunTime = New System.Windows.Forms.Timer(Me.components)
        Me.tspTop.SuspendLayout()
        Me.panDismissBtns.SuspendLayout()
        CType(Me.SpecBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsSolver.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 720)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 720)
        '
        'tspRight
        '
        Me.tspRight.Size = New System.Drawing.Size(0, 720)
        '
        'tspTop
        '
        Me.tspTop.Controls.Add(Me.tsSolver)
        Me.tspTop.Controls.SetChildIndex(Me.tsSolver, 0)
        '
        'panDismissBtns
        '
        Me.panDismissBtns.Controls.Add(Me.btnCancel)
        Me.panDismissBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.panDismissBtns.Location = New System.Drawing.Point(0, 691)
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
        'ucParamStudy
        '
        Me.ucParamStudy.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucParamStudy.Entity = Nothing
        Me.ucParamStudy.Location = New System.Drawing.Point(0, 55)
        Me.ucParamStudy.Name = "ucParamStudy"
        Me.ucParamStudy.ParameterStudyConfig = Nothing
        Me.ucParamStudy.Size = New System.Drawing.Size(957, 636)
        Me.ucParamStudy.TabIndex = 7
        Me.ucParamStudy.UndoStack = Nothing
        '
        'tsSolver
        '
        Me.tsSolver.Dock = System.Windows.Forms.DockStyle.None
        Me.tsSolver.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.tsSolver.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbRun})
        Me.tsSolver.Location = New System.Drawing.Point(348, 0)
        Me.tsSolver.Name = "tsSolver"
        Me.tsSolver.Size = New System.Drawing.Size(81, 27)
        Me.tsSolver.TabIndex = 3
        '
        'tsbRun
        '
        Me.tsbRun.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbRun.Image = CType(resources.GetObject("tsbRun.Image"), System.Drawing.Image)
        Me.tsbRun.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbRun.Name = "tsbRun"
        Me.tsbRun.Size = New System.Drawing.Size(29, 24)
        Me.tsbRun.Text = "Run the Solver"
        '
        'bgwSolver
        '
        Me.bgwSolver.WorkerSupportsCancellation = True
        '
        'timerRunTime
        '
        Me.timerRunTime.Interval = 1000
        '
        'frmParameterStudy
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(957, 742)
        Me.Controls.Add(Me.ucParamStudy)
        Me.Controls.Add(Me.panDismissBtns)
        Me.Name = "frmParameterStudy"
        Me.Text = "Configure Parameter Study"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panDismissBtns, 0)
        Me.Controls.SetChildIndex(Me.ucParamStudy, 0)
        Me.tspTop.ResumeLayout(False)
        Me.tspTop.PerformLayout()
        Me.panDismissBtns.ResumeLayout(False)
        CType(Me.SpecBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsSolver.ResumeLayout(False)
        Me.tsSolver.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents panDismissBtns As System.Windows.Forms.Panel
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button
    Protected Friend WithEvents ucParamStudy As ucParamStudy
    Protected Friend WithEvents SpecBindingSource As System.Windows.Forms.BindingSource
    Protected Friend WithEvents tsSolver As System.Windows.Forms.ToolStrip
    Protected Friend WithEvents tsbRun As System.Windows.Forms.ToolStripButton
    Protected Friend WithEvents timerRunTime As System.Windows.Forms.Timer
    Protected Friend WithEvents bgwSolver As System.ComponentModel.BackgroundWorker

End Class
