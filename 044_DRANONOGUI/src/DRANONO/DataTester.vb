' Base class for testers that check a wizard tree entry and return a log of findings. Subclasses
' supply TestEntry. The shared UpdateUserData helpers tag log entries with a NavFormPathData built
' from the tested entry and a caller-supplied payload. Each instance binds to the TMODriver
' singleton and passes its ChangedSOS event to an overridable hook.
Imports DRANONO.GUI
#Region "Imports"

Imports Common
Imports Common.Application.GUI
Imports Common.Events
Imports Common.Events.UtilFuncs

#End Region ' Imports

Namespace Global.DRANONO
Public MustInherit Class DataTester
	Implements Wizard.GUI.IWizardGridEntryTester


#Region "Constructors"

	''' <summary>
	''' Because myApp is declared WithEvents, this assignment also subscribes myApp_ChangedSOS.
	''' </summary>
	Protected Sub New()
		Me.myApp = TMODriver.INSTANCE
	End Sub

#End Region ' Constructors

#Region "Methods and Functions"

	Public MustOverride Function TestEntry(entry As Wizard.GUI.WizardTreeEntry, mgr As Wizard.GUI.WizardTreeManager) As Logging.Log _
	 Implements Wizard.GUI.IWizardGridEntryTester.TestEntry

	''' <summary>
	''' A null entry is neither added nor tagged. The same log is returned in both cases, so calls
	''' can be chained.
	''' </summary>
	Protected Shared Function UpdateUserData(into As Logging.Log, ent As Logging.LogEntry, entry As Wizard.GUI.WizardTreeEntry, pData As Object) As Logging.Log
		If ent.IsNull() Then
			Return into
		Else
			into.AddEntry(ent)
			UpdateUserData(ent, New NavFormPathData(entry, pData))
			Return into
		End If
	End Function

	''' <summary>
	''' Every entry already in the log gets the same NavFormPathData instance.
	''' </summary>
	Protected Shared Function UpdateUserData(into As Logging.Log, entry As Wizard.GUI.WizardTreeEntry, pData As Object) As Logging.Log
		Dim navDat As New NavFormPathData(entry, pData)
		For Each ent As Logging.LogEntry In into
			UpdateUserData(ent, navDat)
		Next
		Return into
	End Function

	''' <summary>
	''' Missing user data is created. An existing LogEntryUserData has its Tag overwritten. User
	''' data of any other type is left untouched.
	''' </summary>
	Protected Shared Sub UpdateUserData(ent As Logging.LogEntry, navDat As NavFormPathData)
		Dim oData As Object = ent.UserData
		If oData Is Nothing Then
			Dim entUserData As New Logging.LogEntryUserData()
			entUserData.Tag = navDat
			ent.UserData = entUserData
		Else
			Dim eud As Logging.LogEntryUserData = TryCast(oData, Logging.LogEntryUserData)

			If eud IsNot Nothing Then
				eud.Tag = navDat
			End If
		End If
	End Sub

#End Region ' Methods and Functions

#Region "Event Handlers"

	Protected Overridable Sub OnAppChangedSOS(app As TMODriver, args As ModifiedValueEventArgs(Of SystemOfSystems))

	End Sub

	Private Sub myApp_ChangedSOS(sender As TMODriver, args As ModifiedValueEventArgs(Of SystemOfSystems)) Handles myApp.ChangedSOS
		OnAppChangedSOS(sender, args)
	End Sub

#End Region ' Event Handlers

#Region "Properties"

	Protected WithEvents myApp As TMODriver

#End Region ' Properties

End Class
End Namespace
