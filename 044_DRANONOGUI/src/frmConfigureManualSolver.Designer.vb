<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmConfigureManualSolver
    Inherits frmConfigureSolver

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splitMain.Panel1.SuspendLayout()
        Me.splitMain.Panel2.SuspendLayout()
        Me.splitMain.SuspendLayout()
        Me.splitEvalFtns.Panel1.SuspendLayout()
        Me.splitEvalFtns.Panel2.SuspendLayout()
        Me.splitEvalFtns.SuspendLayout()
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcAlgorithmMain.SuspendLayout()
        Me.tpResponseGroups.SuspendLayout()
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.splitGroupFromResps.Panel1.SuspendLayout()
        Me.splitGroupFromResps.Panel2.SuspendLayout()
        Me.splitGroupFromResps.SuspendLayout()
        Me.splitRespFuncs.Panel1.SuspendLayout()
        Me.splitRespFuncs.Panel2.SuspendLayout()
        Me.splitRespFuncs.SuspendLayout()
        Me.gbGroupRespFuncs.SuspendLayout()
        Me.gbUnusedRespFuncs.SuspendLayout()
        Me.gbRespFuncGroups.SuspendLayout()
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tplMoveBtns.SuspendLayout()
        Me.panRFGps.SuspendLayout()
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panFormBtns.SuspendLayout()
        Me.SuspendLayout()
        '
        'splitMain
        '
        Me.splitMain.Size = New System.Drawing.Size(874, 407)
        '
        'splitMain.Panel1
        '
        '
        'splitMain.Panel2
        '
        '
        'btnNotes
        '
        Me.btnNotes.Location = New System.Drawing.Point(795, 10)
        '
        'txtName
        '
        Me.txtName.Size = New System.Drawing.Size(702, 20)
        '
        'btnEditEvaler
        '
        Me.btnEditEvaler.Location = New System.Drawing.Point(338, 7)
        '
        'comboEvaler
        '
        Me.comboEvaler.Size = New System.Drawing.Size(271, 21)
        '
        'splitEvalFtns
        '
        Me.splitEvalFtns.Size = New System.Drawing.Size(867, 43)
        Me.splitEvalFtns.SplitterDistance = 405
        '
        'splitEvalFtns.Panel1
        '
        '
        'splitEvalFtns.Panel2
        '
        '
        'btnEditFtnsAssess
        '
        Me.btnEditFtnsAssess.Location = New System.Drawing.Point(390, 7)
        '
        'comboFtnsAssess
        '
        Me.comboFtnsAssess.Size = New System.Drawing.Size(285, 21)
        '
        'tcAlgorithmMain
        '
        Me.tcAlgorithmMain.Size = New System.Drawing.Size(870, 311)
        '
        'tpAlgorithm
        '
        Me.tpAlgorithm.Size = New System.Drawing.Size(862, 285)
        '
        'tpResponseGroups
        '
        Me.tpResponseGroups.Size = New System.Drawing.Size(862, 285)
        '
        'ResponseFunctionGroupBindingSource
        '
        '
        'gridRFGroups
        '
        Me.gridRFGroups.Rows.Count = 1
        Me.gridRFGroups.Rows.DefaultSize = 19
        Me.gridRFGroups.ShowCellLabels = True
        Me.gridRFGroups.Size = New System.Drawing.Size(199, 234)
        '
        'ResponseFunctionBindingSource
        '
        '
        'splitGroupFromResps
        '
        Me.splitGroupFromResps.Size = New System.Drawing.Size(862, 285)
        Me.splitGroupFromResps.SplitterDistance = 205
        '
        'splitGroupFromResps.Panel1
        '
        '
        'splitGroupFromResps.Panel2
        '
        '
        'splitRespFuncs
        '
        Me.splitRespFuncs.Size = New System.Drawing.Size(653, 285)
        Me.splitRespFuncs.SplitterDistance = 315
        '
        'splitRespFuncs.Panel1
        '
        '
        'splitRespFuncs.Panel2
        '
        '
        'btnMoveOutOfGroup
        '
        Me.btnMoveOutOfGroup.Location = New System.Drawing.Point(3, 145)
        '
        'btnMoveIntoGroup
        '
        Me.btnMoveIntoGroup.Location = New System.Drawing.Point(3, 116)
        '
        'gbGroupRespFuncs
        '
        Me.gbGroupRespFuncs.Size = New System.Drawing.Size(315, 285)
        '
        'gbUnusedRespFuncs
        '
        Me.gbUnusedRespFuncs.Size = New System.Drawing.Size(306, 285)
        '
        'gbRespFuncGroups
        '
        Me.gbRespFuncGroups.Size = New System.Drawing.Size(205, 285)
        '
        'btnMoveAllOutOfRFGroup
        '
        Me.btnMoveAllOutOfRFGroup.Location = New System.Drawing.Point(3, 174)
        '
        'btnMoveAllIntoRFGroup
        '
        Me.btnMoveAllIntoRFGroup.Location = New System.Drawing.Point(3, 87)
        '
        'btnRemRFGroup
        '
        Me.btnRemRFGroup.Location = New System.Drawing.Point(79, 6)
        '
        'btnAddRFGroup
        '
        Me.btnAddRFGroup.Location = New System.Drawing.Point(143, 6)
        '
        'gridUnusedRespFuncs
        '
        Me.gridUnusedRespFuncs.Rows.Count = 1
        Me.gridUnusedRespFuncs.Rows.DefaultSize = 19
        Me.gridUnusedRespFuncs.ShowCellLabels = True
        Me.gridUnusedRespFuncs.Size = New System.Drawing.Size(300, 266)
        '
        'gridGroupFuncs
        '
        Me.gridGroupFuncs.Rows.Count = 1
        Me.gridGroupFuncs.Rows.DefaultSize = 19
        Me.gridGroupFuncs.ShowCellLabels = True
        Me.gridGroupFuncs.Size = New System.Drawing.Size(309, 266)
        '
        'tplMoveBtns
        '
        Me.tplMoveBtns.Size = New System.Drawing.Size(28, 285)
        '
        'panRFGps
        '
        Me.panRFGps.Location = New System.Drawing.Point(3, 250)
        Me.panRFGps.Size = New System.Drawing.Size(199, 32)
        '
        'MMInputCheckFailedBindingSource
        '
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(2125, 3)
        '
        'btnFinish
        '
        Me.btnFinish.Location = New System.Drawing.Point(2044, 3)
        '
        'panFormBtns
        '
        Me.panFormBtns.Location = New System.Drawing.Point(0, 456)
        Me.panFormBtns.Size = New System.Drawing.Size(874, 29)
        '
        'tspLeft
        '
        Me.tspLeft.Size = New System.Drawing.Size(0, 485)
        '
        'tspBottom
        '
        Me.tspBottom.Location = New System.Drawing.Point(0, 485)
        Me.tspBottom.Size = New System.Drawing.Size(874, 0)
        '
        'tspRight
        '
        Me.tspRight.Location = New System.Drawing.Point(874, 0)
        Me.tspRight.Size = New System.Drawing.Size(0, 485)
        '
        'tspTop
        '
        Me.tspTop.Size = New System.Drawing.Size(874, 49)
        '
        'frmConfigureManualSolver
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(874, 507)
        Me.hpMain.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.Topic)
        Me.Name = "frmConfigureManualSolver"
        Me.hpMain.SetShowHelp(Me, True)
        Me.splitMain.Panel1.ResumeLayout(False)
        Me.splitMain.Panel1.PerformLayout()
        Me.splitMain.Panel2.ResumeLayout(False)
        Me.splitMain.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.ResumeLayout(False)
        Me.splitEvalFtns.Panel1.PerformLayout()
        Me.splitEvalFtns.Panel2.ResumeLayout(False)
        Me.splitEvalFtns.Panel2.PerformLayout()
        Me.splitEvalFtns.ResumeLayout(False)
        CType(Me.SolverInterfaceBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcAlgorithmMain.ResumeLayout(False)
        Me.tpResponseGroups.ResumeLayout(False)
        CType(Me.ResponseFunctionGroupBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridRFGroups, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ResponseFunctionBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.splitGroupFromResps.Panel1.ResumeLayout(False)
        Me.splitGroupFromResps.Panel2.ResumeLayout(False)
        Me.splitGroupFromResps.ResumeLayout(False)
        Me.splitRespFuncs.Panel1.ResumeLayout(False)
        Me.splitRespFuncs.Panel2.ResumeLayout(False)
        Me.splitRespFuncs.ResumeLayout(False)
        Me.gbGroupRespFuncs.ResumeLayout(False)
        Me.gbUnusedRespFuncs.ResumeLayout(False)
        Me.gbRespFuncGroups.ResumeLayout(False)
        CType(Me.gridUnusedRespFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gridGroupFuncs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tplMoveBtns.ResumeLayout(False)
        Me.panRFGps.ResumeLayout(False)
        CType(Me.MMInputCheckFailedBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panFormBtns.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
