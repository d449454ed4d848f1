<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucFindNode
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(ucFindNode))
        Me.txtNodeName = New System.Windows.Forms.TextBox()
        Me.labNodeName = New System.Windows.Forms.Label()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.splitTxtFromBtn = New System.Windows.Forms.SplitContainer()
        Me.splitLabelFromNodeNameBox = New System.Windows.Forms.SplitContainer()
        Me.labNumItems = New System.Windows.Forms.Label()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.rbWholeWord = New System.Windows.Forms.RadioButton()
        Me.rbBeginsWith = New System.Windows.Forms.RadioButton()
        Me.rbEndsWith = New System.Windows.Forms.RadioButton()
        Me.rbContains = New System.Windows.Forms.RadioButton()
        Me.gbMatchOptions = New System.Windows.Forms.GroupBox()
        Me.ckbMatchCase = New System.Windows.Forms.CheckBox()
        Me.ckbSearchNotes = New System.Windows.Forms.CheckBox()
        Me.ckbHasUnrel = New System.Windows.Forms.CheckBox()
        Me.ckbHasFragility = New System.Windows.Forms.CheckBox()
        CType(Me.splitTxtFromBtn, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitTxtFromBtn.Panel1.SuspendLayout()
        Me.splitTxtFromBtn.Panel2.SuspendLayout()
        Me.splitTxtFromBtn.SuspendLayout()
        CType(Me.splitLabelFromNodeNameBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitLabelFromNodeNameBox.Panel1.SuspendLayout()
        Me.splitLabelFromNodeNameBox.Panel2.SuspendLayout()
        Me.splitLabelFromNodeNameBox.SuspendLayout()
        Me.gbMatchOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtNodeName
        '
        Me.txtNodeName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtNodeName.Location = New System.Drawing.Point(10, 10)
        Me.txtNodeName.Name = "txtNodeName"
        Me.txtNodeName.Size = New System.Drawing.Size(660, 20)
        Me.txtNodeName.TabIndex = 0
        '
        'labNodeName
        '
        Me.labNodeName.AutoSize = True
        Me.labNodeName.Location = New System.Drawing.Point(9, 11)
        Me.labNodeName.Name = "labNodeName"
        Me.labNodeName.Size = New System.Drawing.Size(74, 15)
        Me.labNodeName.TabIndex = 2
        Me.labNodeName.Text = "Node Name"
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(13, 5)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(39, 23)
        Me.btnFind.TabIndex = 1
        Me.btnFind.Text = "Find"
        Me.btnFind.UseVisualStyleBackColor = True
        '
        'splitTxtFromBtn
        '
        Me.splitTxtFromBtn.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitTxtFromBtn.FixedPanel = System.Windows.Forms.FixedPanel.Panel2
        Me.splitTxtFromBtn.Location = New System.Drawing.Point(0, 0)
        Me.splitTxtFromBtn.Name = "splitTxtFromBtn"
        '
        'splitTxtFromBtn.Panel1
        '
        Me.splitTxtFromBtn.Panel1.Controls.Add(Me.splitLabelFromNodeNameBox)
        '
        'splitTxtFromBtn.Panel2
        '
        Me.splitTxtFromBtn.Panel2.Controls.Add(Me.labNumItems)
        Me.splitTxtFromBtn.Panel2.Controls.Add(Me.btnClear)
        Me.splitTxtFromBtn.Panel2.Controls.Add(Me.btnFind)
        Me.splitTxtFromBtn.Size = New System.Drawing.Size(1026, 36)
        Me.splitTxtFromBtn.SplitterDistance = 765
        Me.splitTxtFromBtn.TabIndex = 3
        '
        'splitLabelFromNodeNameBox
        '
        Me.splitLabelFromNodeNameBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitLabelFromNodeNameBox.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.splitLabelFromNodeNameBox.IsSplitterFixed = True
        Me.splitLabelFromNodeNameBox.Location = New System.Drawing.Point(0, 0)
        Me.splitLabelFromNodeNameBox.Margin = New System.Windows.Forms.Padding(2)
        Me.splitLabelFromNodeNameBox.Name = "splitLabelFromNodeNameBox"
        '
        'splitLabelFromNodeNameBox.Panel1
        '
        Me.splitLabelFromNodeNameBox.Panel1.Controls.Add(Me.labNodeName)
        '
        'splitLabelFromNodeNameBox.Panel2
        '
        Me.splitLabelFromNodeNameBox.Panel2.Controls.Add(Me.txtNodeName)
        Me.splitLabelFromNodeNameBox.Panel2.Padding = New System.Windows.Forms.Padding(10, 10, 10, 0)
        Me.splitLabelFromNodeNameBox.Size = New System.Drawing.Size(765, 36)
        Me.splitLabelFromNodeNameBox.SplitterDistance = 82
        Me.splitLabelFromNodeNameBox.SplitterWidth = 3
        Me.splitLabelFromNodeNameBox.TabIndex = 3
        '
        'labNumItems
        '
        Me.labNumItems.AutoSize = True
        Me.labNumItems.Location = New System.Drawing.Point(104, 10)
        Me.labNumItems.Name = "labNumItems"
        Me.labNumItems.Size = New System.Drawing.Size(85, 15)
        Me.labNumItems.TabIndex = 8
        Me.labNumItems.Text = "0 Items Found"
        '
        'btnClear
        '
        Me.btnClear.Image = CType(resources.GetObject("btnClear.Image"), System.Drawing.Image)
        Me.btnClear.Location = New System.Drawing.Point(59, 5)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(39, 23)
        Me.btnClear.TabIndex = 2
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'rbWholeWord
        '
        Me.rbWholeWord.AutoSize = True
        Me.rbWholeWord.Location = New System.Drawing.Point(240, 19)
        Me.rbWholeWord.Name = "rbWholeWord"
        Me.rbWholeWord.Size = New System.Drawing.Size(122, 19)
        Me.rbWholeWord.TabIndex = 5
        Me.rbWholeWord.Text = "Whole Word Only"
        Me.rbWholeWord.UseVisualStyleBackColor = True
        '
        'rbBeginsWith
        '
        Me.rbBeginsWith.AutoSize = True
        Me.rbBeginsWith.Location = New System.Drawing.Point(106, 19)
        Me.rbBeginsWith.Name = "rbBeginsWith"
        Me.rbBeginsWith.Size = New System.Drawing.Size(120, 19)
        Me.rbBeginsWith.TabIndex = 4
        Me.rbBeginsWith.Text = "Begins With Only"
        Me.rbBeginsWith.UseVisualStyleBackColor = True
        '
        'rbEndsWith
        '
        Me.rbEndsWith.AutoSize = True
        Me.rbEndsWith.Location = New System.Drawing.Point(372, 19)
        Me.rbEndsWith.Name = "rbEndsWith"
        Me.rbEndsWith.Size = New System.Drawing.Size(110, 19)
        Me.rbEndsWith.TabIndex = 6
        Me.rbEndsWith.Text = "Ends With Only"
        Me.rbEndsWith.UseVisualStyleBackColor = True
        '
        'rbContains
        '
        Me.rbContains.AutoSize = True
        Me.rbContains.Checked = True
        Me.rbContains.Location = New System.Drawing.Point(12, 19)
        Me.rbContains.Name = "rbContains"
        Me.rbContains.Size = New System.Drawing.Size(76, 19)
        Me.rbContains.TabIndex = 3
        Me.rbContains.TabStop = True
        Me.rbContains.Text = "Contains"
        Me.rbContains.UseVisualStyleBackColor = True
        '
        'gbMatchOptions
        '
        Me.gbMatchOptions.Controls.Add(Me.rbContains)
        Me.gbMatchOptions.Controls.Add(Me.rbEndsWith)
        Me.gbMatchOptions.Controls.Add(Me.rbWholeWord)
        Me.gbMatchOptions.Controls.Add(Me.rbBeginsWith)
        Me.gbMatchOptions.Location = New System.Drawing.Point(0, 52)
        Me.gbMatchOptions.Name = "gbMatchOptions"
        Me.gbMatchOptions.Size = New System.Drawing.Size(547, 47)
        Me.gbMatchOptions.TabIndex = 5
        Me.gbMatchOptions.TabStop = False
        Me.gbMatchOptions.Text = "Match Options"
        '
        'ckbMatchCase
        '
        Me.ckbMatchCase.AutoSize = True
        Me.ckbMatchCase.Location = New System.Drawing.Point(593, 52)
        Me.ckbMatchCase.Name = "ckbMatchCase"
        Me.ckbMatchCase.Size = New System.Drawing.Size(94, 19)
        Me.ckbMatchCase.TabIndex = 7
        Me.ckbMatchCase.Text = "Match Case"
        Me.ckbMatchCase.UseVisualStyleBackColor = True
        '
        'ckbSearchNotes
        '
        Me.ckbSearchNotes.AutoSize = True
        Me.ckbSearchNotes.Checked = True
        Me.ckbSearchNotes.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbSearchNotes.Location = New System.Drawing.Point(708, 52)
        Me.ckbSearchNotes.Name = "ckbSearchNotes"
        Me.ckbSearchNotes.Size = New System.Drawing.Size(103, 19)
        Me.ckbSearchNotes.TabIndex = 7
        Me.ckbSearchNotes.Text = "Search Notes"
        Me.ckbSearchNotes.UseVisualStyleBackColor = True
        '
        'ckbHasUnrel
        '
        Me.ckbHasUnrel.AutoSize = True
        Me.ckbHasUnrel.Location = New System.Drawing.Point(12, 118)
        Me.ckbHasUnrel.Name = "ckbHasUnrel"
        Me.ckbHasUnrel.Size = New System.Drawing.Size(133, 19)
        Me.ckbHasUnrel.TabIndex = 8
        Me.ckbHasUnrel.Text = "Has Failure Modes"
        Me.ckbHasUnrel.UseVisualStyleBackColor = True
        '
        'ckbHasFragility
        '
        Me.ckbHasFragility.AutoSize = True
        Me.ckbHasFragility.Location = New System.Drawing.Point(182, 118)
        Me.ckbHasFragility.Name = "ckbHasFragility"
        Me.ckbHasFragility.Size = New System.Drawing.Size(96, 19)
        Me.ckbHasFragility.TabIndex = 8
        Me.ckbHasFragility.Text = "Has Fragility"
        Me.ckbHasFragility.UseVisualStyleBackColor = True
        '
        'ucFindNode
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Controls.Add(Me.ckbHasFragility)
        Me.Controls.Add(Me.ckbHasUnrel)
        Me.Controls.Add(Me.ckbSearchNotes)
        Me.Controls.Add(Me.ckbMatchCase)
        Me.Controls.Add(Me.gbMatchOptions)
        Me.Controls.Add(Me.splitTxtFromBtn)
        Me.Name = "ucFindNode"
        Me.Size = New System.Drawing.Size(1026, 149)
        Me.splitTxtFromBtn.Panel1.ResumeLayout(False)
        Me.splitTxtFromBtn.Panel2.ResumeLayout(False)
        Me.splitTxtFromBtn.Panel2.PerformLayout()
        CType(Me.splitTxtFromBtn, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitTxtFromBtn.ResumeLayout(False)
        Me.splitLabelFromNodeNameBox.Panel1.ResumeLayout(False)
        Me.splitLabelFromNodeNameBox.Panel1.PerformLayout()
        Me.splitLabelFromNodeNameBox.Panel2.ResumeLayout(False)
        Me.splitLabelFromNodeNameBox.Panel2.PerformLayout()
        CType(Me.splitLabelFromNodeNameBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitLabelFromNodeNameBox.ResumeLayout(False)
        Me.gbMatchOptions.ResumeLayout(False)
        Me.gbMatchOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents txtNodeName As TextBox
    Protected Friend WithEvents labNodeName As Label
    Protected Friend WithEvents btnFind As Button
    Protected Friend WithEvents splitTxtFromBtn As SplitContainer
    Protected Friend WithEvents rbWholeWord As RadioButton
    Protected Friend WithEvents rbBeginsWith As RadioButton
    Protected Friend WithEvents rbEndsWith As RadioButton
    Protected Friend WithEvents rbContains As RadioButton
    Protected Friend WithEvents gbMatchOptions As GroupBox
    Protected Friend WithEvents btnClear As Button
    Protected Friend WithEvents ckbMatchCase As CheckBox
    Friend WithEvents splitLabelFromNodeNameBox As SplitContainer
    Friend WithEvents labNumItems As Label
    Protected Friend WithEvents ckbSearchNotes As CheckBox
    Friend WithEvents ckbHasUnrel As CheckBox
    Friend WithEvents ckbHasFragility As CheckBox
End Class
