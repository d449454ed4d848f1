Option Strict On
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI

Partial Public Class frmMDT
	Inherits frmNavBaseWithTasks

	' Used to save only those portions of the data that might be changed by synchronizing with the
	'	specifications DB.
	Partial Public Class SpecDBOnlySaver
		Implements DRANONO.GUI.TMOForm.IChangeSaver

		Public Event ChangesSaved As EventHandler(Of SingleValueEventArgs(Of Log)) Implements DRANONO.GUI.TMOForm.IChangeSaver.ChangesSaved

		Public Sub SaveChanges() Implements DRANONO.GUI.TMOForm.IChangeSaver.SaveChanges
			' Listeners hear BeforeSave before the specifications database is synchronized.
			RaiseEvent BeforeSave(Me, EventArgs.Empty)
			Dim errs As Log = Driver.INSTANCE.SynchronizeSpecificationsDB(Nothing)
			' The dialog appears only when synchronization returned a non-empty log.
			If Not errs.IsEmpty Then
				' Prompt the user to review the problems
				MMSaveFailed.Show(errs)
			End If
			' Raised even when problems were found, so handlers must check the log they receive.
			RaiseEvent ChangesSaved(Me, New SingleValueEventArgs(Of Log)(errs))
		End Sub
	End Class

	Protected Delegate Function DisplayLog(errs As Log, dlg As LogMessageManager, headerText As String, errTxt As String, warnTxt As String, msgTxt As String) As Boolean

	Protected Enum FileCloseResult
		Closed
		Canceled
		Deferred
		Failed
	End Enum

End Class
