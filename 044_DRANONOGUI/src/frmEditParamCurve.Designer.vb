<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditParamCurve
    Inherits TMOForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEditParamCurve))
        Me.cccMain = New Common.Curves.GUI.CurveChooserControl
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 352)
        Me.panFormBtns.Size = New System.Drawing.Size(1003, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 381)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 381)
        Me.tspBottom.Size = New System.Drawing.Size(1003, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(1003, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 381)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(1003, 49)
        '
        'cccMain
        '
        Me.cccMain.AllowedCurves = CType(resources.GetObject("cccMain.AllowedCurves"), Global.System.Collections.Generic.IEnumerable(Of String))
        Me.cccMain.CurrentCurve = Nothing
        Me.cccMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cccMain.FixedDomainMax = Double.PositiveInfinity
        Me.cccMain.FixedDomainMin = Double.NegativeInfinity
        Me.cccMain.Location = New System.Drawing.Point(0, 49)
        Me.cccMain.Name = "cccMain"
        Me.cccMain.SampleSpacing = 0.01R
        Me.cccMain.Size = New System.Drawing.Size(1003, 303)
        Me.cccMain.TabIndex = 11
        '
        'frmEditParamCurve
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1003, 403)
        Me.Controls.Add(Me.cccMain)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        Me.Name = "frmEditParamCurve"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.panFormBtns, 0)
        Me.Controls.SetChildIndex(Me.cccMain, 0)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Protected Friend WithEvents cccMain As Common.Curves.GUI.CurveChooserControl

End Class
