<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucSolarDataContainer
  Inherits ucSingleLoadContainer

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucSolarDataContainer))
    Me.btnGeneratePVLib = New System.Windows.Forms.Button()
    Me.bgwPVLib = New System.ComponentModel.BackgroundWorker()
    Me.panDataControls.SuspendLayout()
    CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.gridData, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'panDataControls
    '
    Me.panDataControls.Controls.Add(Me.btnGeneratePVLib)
    Me.panDataControls.Controls.SetChildIndex(Me.btnImportCSV, 0)
    Me.panDataControls.Controls.SetChildIndex(Me.cddcGenData, 0)
    Me.panDataControls.Controls.SetChildIndex(Me.btnSaveProfile, 0)
    Me.panDataControls.Controls.SetChildIndex(Me.btnGeneratePVLib, 0)
    '
    'btnSaveProfile
    '
    Me.btnSaveProfile.Location = New System.Drawing.Point(295, 6)
    '
    'cddcGenData
    '
    Me.cddcGenData.Size = New System.Drawing.Size(182, 18)
    '
    'gridData
    '
    Me.gridData.Rows.Count = 1
    Me.gridData.Rows.DefaultSize = 19
    '
    'btnGeneratePVLib
    '
    Me.btnGeneratePVLib.Image = CType(resources.GetObject("btnGeneratePVLib.Image"), System.Drawing.Image)
    Me.btnGeneratePVLib.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
    Me.btnGeneratePVLib.Location = New System.Drawing.Point(428, 6)
    Me.btnGeneratePVLib.Name = "btnGeneratePVLib"
    Me.btnGeneratePVLib.Size = New System.Drawing.Size(156, 23)
    Me.btnGeneratePVLib.TabIndex = 7
    Me.btnGeneratePVLib.Text = "Generate Using"
    Me.btnGeneratePVLib.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btnGeneratePVLib.UseVisualStyleBackColor = True
    Me.btnGeneratePVLib.Visible = False
    '
    'bgwPVLib
    '
    '
    'ucSolarDataContainer
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Name = "ucSolarDataContainer"
    Me.panDataControls.ResumeLayout(False)
    CType(Me.cddcGenData, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.gridData, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)

  End Sub
  Friend WithEvents btnGeneratePVLib As System.Windows.Forms.Button
  Friend WithEvents bgwPVLib As System.ComponentModel.BackgroundWorker
End Class
