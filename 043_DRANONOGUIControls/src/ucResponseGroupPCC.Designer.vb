<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucResponseGroupPCC
    Inherits DRANONO.GUI.Controls.ucViewManaged

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <Global.System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <Global.System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
        pccRFGroups = New MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl
        Me.SuspendLayout()
        '
        'pccRFGroups
        '
        pccRFGroups.BackColor = System.Drawing.SystemColors.InactiveCaptionText
        pccRFGroups.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        pccRFGroups.ColorAxis = Nothing
        pccRFGroups.ColorScheme = MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl.ColorSchemes.None
        pccRFGroups.ConstantSchemeColor = System.Drawing.Color.Red
        pccRFGroups.DataMember = Nothing
        pccRFGroups.DataSource = Nothing
        pccRFGroups.Dock = System.Windows.Forms.DockStyle.Fill
        pccRFGroups.GradientBackgroundColor = True
        pccRFGroups.Location = New System.Drawing.Point(0, 0)
        pccRFGroups.Name = "pccRFGroups"
        pccRFGroups.ReadOnlyGrids = False
        pccRFGroups.RealTimeFilter = False
        pccRFGroups.ScrollPosition = New System.Drawing.Point(0, 0)
        pccRFGroups.SelectedLine = Nothing
        pccRFGroups.ShowGrids = False
        pccRFGroups.ShowMenu = True
        pccRFGroups.ShowStatusStrip = True
        pccRFGroups.ShowStems = True
        pccRFGroups.Size = New System.Drawing.Size(1014, 401)
        pccRFGroups.SlidersEnabled = True
        pccRFGroups.TabIndex = 0
        '
        'ucResponseGroupPCC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.Controls.Add(pccRFGroups)
        Me.Name = "ucResponseGroupPCC"
        Me.Size = New System.Drawing.Size(1014, 401)
        Me.ResumeLayout(False)

    End Sub
    Protected Friend WithEvents pccRFGroups As MultiObjectiveVisualization.ParallelCoordinates.ParallelCoordinateControl
End Class
