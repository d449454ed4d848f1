<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MDTUserControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    'NOTE: The Dispose procedure is required by the Component Designer
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        Me.myUndoStack = Nothing
        Me.myUIConfig = Nothing

        'clear events registered to application
        RemoveHandler Application.Idle, AddressOf Me.application_Idle

        MyBase.Dispose(disposing)
    End Sub
    Protected Friend WithEvents epMain As C1Common.SuperTooltip.ErrorProvider

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    Protected Friend WithEvents toolTip As C1.Win.C1SuperTooltip.C1SuperTooltip

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MDT.GUI.MDTUserControl))
        Me.epMain = New C1Common.SuperTooltip.ErrorProvider(Me.components)
        Me.toolTip = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)
        Me.SuspendLayout()
        '
        'epMain
        '
        Me.epMain.BlinkRate = 250
        Me.epMain.BlinkStyle = System.Windows.Forms.ErrorBlinkStyle.BlinkIfDifferentError
        Me.epMain.DefaultIcon = CType(resources.GetObject("epMain.DefaultIcon"), System.Drawing.Icon)
        Me.epMain.Tooltip = Me.toolTip
        '
        'toolTip
        '
        Me.toolTip.Font = New System.Drawing.Font("Tahoma", 8.0!)
        Me.toolTip.RightToLeft = System.Windows.Forms.RightToLeft.Inherit
        '
        'MDTUserControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Name = "MDTUserControl"
        Me.Size = New System.Drawing.Size(463, 386)
        Me.ResumeLayout(False)

    End Sub

End Class
