Imports libmo.GUI
Imports DRANONO.Targets
Imports Common.Util
Imports DRANONO.Test.Targets
Imports DRANONO.Controls.GUI
Imports Common.GUI.Binding
Imports DRANONO.Attack.Strategic

Partial Class frmConfigureModelFitnessAssessor
  Inherits frmConfigureFitnessAssessor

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
    Me.splitMain.Panel1.SuspendLayout()
    Me.splitMain.Panel2.SuspendLayout()
    Me.splitMain.SuspendLayout()
    CType(Me.FitnessAssessorBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.panFormBtns.SuspendLayout()
    Me.SuspendLayout()
    '
    'splitMain
    '
    Me.splitMain.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.splitMain.Dock = System.Windows.Forms.DockStyle.Fill
    Me.splitMain.Location = New System.Drawing.Point(0, 49)
    Me.splitMain.Size = New System.Drawing.Size(1058, 440)
    '
    'gbNormInput
    '
    Me.gbNormInput.Size = New System.Drawing.Size(1050, 365)
    '
    'frmConfigureModelFitnessAssessor
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(1058, 540)
    Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
    Me.Name = "frmConfigureModelFitnessAssessor"
    Me.hpMain.SetShowHelp(Me, True)
    Me.splitMain.Panel1.ResumeLayout(False)
    Me.splitMain.Panel1.PerformLayout()
    Me.splitMain.Panel2.ResumeLayout(False)
    Me.splitMain.ResumeLayout(False)
    CType(Me.FitnessAssessorBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
    Me.panFormBtns.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

End Class
