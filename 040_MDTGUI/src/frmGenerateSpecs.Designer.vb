<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGenerateSpecs(Of GenT As {SpecificationGenerator, New}, InputContT As {ucSpecGenerator, New})
    Inherits GUI.MDTForm

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.splitDismissBtns = New System.Windows.Forms.SplitContainer()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ucSpecGen = New InputContT()
        CType(Me.splitDismissBtns, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitDismissBtns.Panel1.SuspendLayout()
        Me.splitDismissBtns.Panel2.SuspendLayout()
        Me.splitDismissBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 492)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 492)
        Me.tspBottom.Size = New System.Drawing.Size(676, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(676, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 492)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(676, 55)
        '
        'splitDismissBtns
        '
        Me.splitDismissBtns.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splitDismissBtns.Location = New System.Drawing.Point(0, 461)
        Me.splitDismissBtns.Name = "splitDismissBtns"
        '
        'splitDismissBtns.Panel1
        '
        Me.splitDismissBtns.Panel1.Controls.Add(Me.btnOk)
        '
        'splitDismissBtns.Panel2
        '
        Me.splitDismissBtns.Panel2.Controls.Add(Me.btnCancel)
        Me.splitDismissBtns.Size = New System.Drawing.Size(676, 31)
        Me.splitDismissBtns.SplitterDistance = 326
        Me.splitDismissBtns.TabIndex = 9
        '
        'btnOk
        '
        Me.btnOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOk.Location = New System.Drawing.Point(237, 4)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "OK"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(14, 4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'ucSpecGen
        '
        Me.ucSpecGen.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucSpecGen.Location = New System.Drawing.Point(0, 37)
        Me.ucSpecGen.Name = "ucSpecGen"
        Me.ucSpecGen.NeedsErrorCheck = True
        Me.ucSpecGen.NeedsTaskCheck = True
        Me.ucSpecGen.Size = New System.Drawing.Size(451, 271)
        Me.ucSpecGen.TabIndex = 10
        '
        'frmGenerateSpecs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(676, 514)
        Me.Controls.Add(Me.ucSpecGen)
        Me.Controls.Add(Me.splitDismissBtns)
        Me.Name = "frmGenerateSpecs"
        Me.Size = New System.Drawing.Size(725, 600)
        Me.Text = "Generate {0}"
        Me.Controls.SetChildIndex(Me.tspLeft, 0)
        Me.Controls.SetChildIndex(Me.tspBottom, 0)
        Me.Controls.SetChildIndex(Me.tspRight, 0)
        Me.Controls.SetChildIndex(Me.tspTop, 0)
        Me.Controls.SetChildIndex(Me.splitDismissBtns, 0)
        Me.Controls.SetChildIndex(Me.ucSpecGen, 0)
        Me.splitDismissBtns.Panel1.ResumeLayout(False)
        Me.splitDismissBtns.Panel2.ResumeLayout(False)
        CType(Me.splitDismissBtns, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitDismissBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#Region "Controls"
#Region "UniqueField"

    Protected Friend WithEvents splitDismissBtns As System.Windows.Forms.SplitContainer
    ''' <summary>
    ''' Indicates user is ready for specifications to be generated and added
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend WithEvents btnOk As System.Windows.Forms.Button
    ''' <summary>
    ''' Indicates user has changed mind about adding specifcations and wishes to dismiss this form
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend WithEvents btnCancel As System.Windows.Forms.Button

#End Region 'UniqueField
#End Region 'Controls

    ''' <summary>
    ''' In charge of gathering information from the user pertaining to what specifications to generate
    ''' </summary>
    ''' <remarks></remarks>
    Protected Friend WithEvents ucSpecGen As InputContT
End Class
