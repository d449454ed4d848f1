' Shows a reliability summary for one result view manager. After designer setup, the constructor
' stores the manager and hands it to the embedded reliability grid.
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Entities
Imports Common.GUI
Imports Common.GUI.WizardUI
Imports Common.IWizardStep(Of DRANONO.ResultViewManager)
Imports Common.Undoing
Imports Common.Util

Imports DRANONO
Imports DRANONO.GUI
Imports System.ComponentModel

Public Class frmReliabilitySummary
  Inherits TMOForm

  Protected WithEvents myViewMgr As ResultViewManager

 

  Protected Overrides Sub OnLoad(e As System.EventArgs)
    MyBase.OnLoad(e)

  End Sub

  Public Sub New(viewMgr As ResultViewManager)
    Me.New(Nothing, viewMgr)
  End Sub

  Public Sub New(parent As Form, viewMgr As ResultViewManager)
    ' The form gets its own new UndoStack, paired with the Null change detector and saver.
    MyBase.New(parent, New TMOForm.Utilities(New UndoStack, New TMOForm.NullChangeDetector, New TMOForm.NullChangeSaver))

    ' This call is required by the Windows Form Designer.
    InitializeComponent()
    ' Add any initialization after the InitializeComponent() call.

    Me.myViewMgr = viewMgr
    ucRelGrid.ViewManager = viewMgr

  End Sub

End Class
