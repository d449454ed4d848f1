Imports System.Windows.Forms

''' <summary>
''' The program's main window. <see cref="frmTMOBase"/> cannot run on its own: its run records
''' (<see cref="CreateInProgressRunRecord"/>, <see cref="CreateCompletedRunRecord"/>) are left to a
''' derived form, and the solver button, the solver and Results menu items and the input editor
''' panel are created but placed by the derived form. This form supplies those pieces.
''' </summary>
Public Class frmTMOMain
    Inherits frmTMOBase

    ''' <summary>
    ''' The solver kinds the user can pick, each with the form that configures it. The pairs are
    ''' those of DisplaySolverOf, in its order, with the concrete
    ''' solver types that can be created and run. The manual solvers are left out: they take
    ''' their designs from the Manual Editor of a run's View Manager Controls, which makes one.
    ''' </summary>
    Private Shared ReadOnly SOLVER_KINDS As Type(,) = {
        {GetType(JEGAMOModelOnlyOptimizer), GetType(frmConfigureJEGAMOModelOptimizer)},
        {GetType(JEGASOModelOnlyOptimizer), GetType(frmConfigureSOLLENIXModelOptimizer)},
        {GetType(StackelbergEnumerativeModelSolver), GetType(frmConfigureStackelEnumModelSolver)},
        {GetType(SteepestDescentModelOptimizer), GetType(frmConfigureSteepestDescent)},
        {GetType(SOLLENIXFlatMOSOSOptimizer), GetType(frmConfigureJEGAMOSOSOptimizer)},
        {GetType(SOLLENIXFlatSOSOSOptimizer), GetType(frmConfigureJEGASOSOptimizer)},
        {GetType(StackelbergEnumerativeSOSSolver), GetType(frmConfigureStackelEnumSOSSolver)}
    }

    ''' <summary>Opens the system of systems wizard on the application's system of systems.</summary>
    Protected Friend WithEvents btnEditSOS As New Button

    Public Sub New()
        MyBase.New()

        btnEditSOS.Text = "Edit System of Systems..."
        btnEditSOS.Dock = DockStyle.Top
        btnEditSOS.Height = 30
        nbpInput.Controls.Add(btnEditSOS)

        tsbEditSolver.Text = "Solver"
        tsbEditSolver.Image = My.Resources.SolverEditWOErrors
        For i As Integer = 0 To SOLVER_KINDS.GetUpperBound(0)
            Dim kindItem As New ToolStripMenuItem(SOLVER_KINDS(i, 0).Name, Nothing, AddressOf solverKind_Click)
            kindItem.Tag = i
            tsbEditSolver.DropDownItems.Add(kindItem)
        Next
        tsMain.Items.Add(tsbEditSolver)

        tsMenuEdit.DropDownItems.Add(itemEditSolver)
        tsMenuFile.DropDownItems.Insert(tsMenuFile.DropDownItems.IndexOf(tssAbovePrint), itemFileImport)
        tsMenuFile.DropDownItems.Insert(tsMenuFile.DropDownItems.IndexOf(tssAbovePrint), itemFileExport)
        tsMenuView.DropDownItems.AddRange(New ToolStripItem() {itemViewErrors, itemViewTasks, itemViewLogMsgReg})
        ' Their handlers run on CheckStateChanged; both tabs are shown at the start.
        For Each item In {itemViewErrors, itemViewTasks}
            item.CheckOnClick = True : item.Checked = True
        Next
        ' Mono's system renderer draws no check mark for a checked menu item; it is drawn here.
        AddHandler msMain.Renderer.RenderItemCheck, Sub(s, e) ControlPaint.DrawMenuGlyph(e.Graphics, e.ImageRectangle, MenuGlyph.Checkmark)
        tsMenuResults.DropDownItems.AddRange(New ToolStripItem() {itemResultsLoadPrev, itemResultsSaveSelected, itemResultsRemoveSelected, itemResultsClear})
        msMain.Items.Insert(msMain.Items.IndexOf(tsMenuWindows), tsMenuResults)
        tsMenuTools.DropDownItems.Insert(0, New ToolStripMenuItem("Run", Nothing, Sub(s, e) tsbRun.PerformClick()))

        ' The run buttons' images are blank placeholders, so they show their names.
        tsbRun.Text = "Run" : tsbPause.Text = "Pause" : tsbStop.Text = "Stop"
        For Each b As ToolStripItem In tsRun.Items
            b.DisplayStyle = ToolStripItemDisplayStyle.Text
        Next
        ssMain.Items.AddRange(New ToolStripItem() {sslStatus, sspbProgress, sslStatusDat, sslElapsed, sslElapsedDat, sslSpaceSize, sslSpaceSizeDat, sslEvals, sslEvalsDat})
        ' Under Mono an AutoSize form keeps the bars' first layout, and the top tool strip panel
        ' sizes to one row; the panel is given the height of its menu and tool strip rows instead.
        AutoSize = False
        tspTop.AutoSize = False
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        tspTop.Height = tspTop.Controls.Cast(Of Control)().Max(Function(c) c.Bottom)
    End Sub

    Protected Overrides Function CreateInProgressRunRecord(viewMgr As ResultViewManager) As InProgressRunRecord
        Dim sri As SolverRunInfo = viewMgr.SolverRunInfos(0)
        Dim modSolvr As IModelSolver = TryCast(sri.Solver, IModelSolver)
        If modSolvr IsNot Nothing Then Return New InProgressModelRunRecord(viewMgr, modSolvr.Model)
        Return New InProgressSOSRunRecord(viewMgr, sri.SystemOfSystems)
    End Function

    Protected Overrides Function CreateCompletedRunRecord(viewMgr As ResultViewManager) As CompletedRunRecord
        ' A manager with no run infos (an empty or loaded one) is shown against the current system.
        If viewMgr.SolverRunInfos.Count = 0 Then Return New CompletedSOSRunRecord(viewMgr, myApp.SystemOfSystems)
        Dim sri As SolverRunInfo = viewMgr.SolverRunInfos(0)
        Dim modSolvr As IModelSolver = TryCast(sri.Solver, IModelSolver)
        If modSolvr IsNot Nothing Then Return New CompletedModelRunRecord(viewMgr, modSolvr.Model)
        Return New CompletedSOSRunRecord(viewMgr, sri.SystemOfSystems)
    End Function

    ''' <summary>
    ''' This form inputs the solver of the application's system of systems, so its checks (the
    ''' main panel's count) take in the system's own, as the run's usability check does.
    ''' </summary>
    Public Overrides Function CrossCheckSOSAndSolver(Optional ByVal errLog As Log = Nothing) As Log
        Return myApp.ValidateSOS(MyBase.CrossCheckSOSAndSolver(errLog))
    End Function

    ''' <summary>
    ''' Edits the application's system of systems in the wizard. Its edits join this form's undo
    ''' stack only when the wizard closes with OK.
    ''' </summary>
    Private Sub btnEditSOS_Click(sender As Object, e As EventArgs) Handles btnEditSOS.Click
        Dim tmpUndo As New UndoStack
        Using wiz As New frmSOSWizardMain(myApp.SystemOfSystems, New TMOForm.Utilities(tmpUndo, myChngManager.First, myChngManager.Second))
            If wiz.ShowDialog(Me) = DialogResult.OK Then
                tmpUndo.ClearRedos()
                UndoStack.Merge(tmpUndo)
            End If
        End Using
        NeedsErrorCheck = True
    End Sub

    ''' <summary>Picking a solver kind makes a solver of that kind current (if it is not) and edits it.</summary>
    Private Sub solverKind_Click(sender As Object, e As EventArgs)
        Dim i As Integer = CInt(DirectCast(sender, ToolStripItem).Tag)
        If myApp.Solver Is Nothing OrElse myApp.Solver.GetType() IsNot SOLVER_KINDS(i, 0) Then
            ' A model solver is made for one model (the system's first), which gives it its evaluator.
            Dim forWhat As Object = myApp.SystemOfSystems
            If GetType(IModelSolver).IsAssignableFrom(SOLVER_KINDS(i, 0)) Then forWhat = myApp.SystemOfSystems.Models.FirstOrDefault()
            If forWhat Is Nothing Then
                MessageBox.Show(Me, "Add a model to the system of systems before choosing a model solver.", "No Model")
                Return
            End If
            myApp.Solver = CreateObjectInstance(Of SolverInterface)(SOLVER_KINDS(i, 0), forWhat)
        End If
        EditSolver()
    End Sub

    Private Sub editSolver_Click(sender As Object, e As EventArgs) Handles tsbEditSolver.ButtonClick, itemEditSolver.Click
        ' With no solver yet, the user first picks a kind from the button's list.
        If myApp.Solver Is Nothing Then
            tsbEditSolver.ShowDropDown()
        Else
            EditSolver()
        End If
    End Sub

    ''' <summary>Shows the configuration form that matches the current solver's kind.</summary>
    Private Sub EditSolver()
        Dim solvr As SolverInterface = myApp.Solver
        For i As Integer = 0 To SOLVER_KINDS.GetUpperBound(0)
            If SOLVER_KINDS(i, 0).IsInstanceOfType(solvr) Then
                Dim modSolvr As IModelSolver = TryCast(solvr, IModelSolver)
                Dim input As Object = If(modSolvr Is Nothing, CObj(solvr.SystemOfSystems), CObj(modSolvr.Model))
                Dim utils As New TMOForm.Utilities(UndoStack, New TMOForm.SerializedSolverChangeDetector(myApp), myChngManager.Second)
                Using formObj As TMOForm = CreateObjectInstance(Of TMOForm)(SOLVER_KINDS(i, 1), input, solvr, Nothing, utils)
                    formObj.ShowDialog(Me)
                End Using
                Exit For
            End If
        Next
        NeedsErrorCheck = True
    End Sub

End Class
