' A Windows Forms editor binds an Echelon and its system of systems to controls and shows
' validation errors for the echelon's name. On load it points the binding sources at the current
' objects, subscribes to changes of StringID and Notes, and wires escape-to-revert and
' revert-on-validate handlers to the name box. On close it undoes those steps in reverse before
' the base close logic runs. A nested tester checks an echelon's StringID and Notes for a wizard
' tree.
Option Strict On

Imports System.Windows.Forms

Public Class frmEditEchelon

#Region "Property Access Functions"

    Public Overrides Property Echelon() As Echelon
        Get
            Return MyBase.Echelon
        End Get
        Set(ByVal value As Echelon)
            ' The base setter runs first, so the rebinding below sees the echelon as it stands
            ' after the assignment.
            MyBase.Echelon = value
            EchelonBindingSource.DataSource = myEchelon
            ManageUseFunctionsCheck()
            ManageUseReliabilityCheck()
        End Set
    End Property

#End Region 'Property Access Functions

#Region "Class Methods"

    Public Shared Function CreateEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return New MyEchelonDataTester(ech)
    End Function

    ''' <summary>
    ''' Delegates to the shared factory, so code with no form instance gets the same tester.
    ''' </summary>
    Public Overrides Function GetEchelonDataTester(ByVal ech As Echelon) As EchelonDataTester
        Return CreateEchelonDataTester(ech)
    End Function

    Protected Function ManageUseReliabilityCheck() As Boolean
        'If this form were to inherit from ParentSelectionForm, it should required reliability and functions for the parent
    End Function

    Protected Function ManageUseFunctionsCheck() As Boolean
        'If this form were to inherit from ParentSelectionForm, it should required reliability and functions for the parent
    End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        SystemOfSystemsBindingSource.DataSource = mySOS
        EchelonBindingSource.DataSource = myEchelon
        ' Listeners are attached only after both binding sources point at live objects.
        Me.AddEchelonListeners()

        ManageUseFunctionsCheck()
        ManageUseReliabilityCheck()
        AddHandler txtEchelonName.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtEchelonName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        ' Handlers come off before unbinding, so the echelon keeps no reference into the closed
        ' form.
        Me.RemoveEchelonListeners()
        ' Assigning a Type keeps the binding schema but leaves the source with no item, releasing
        ' the edited objects.
        SystemOfSystemsBindingSource.DataSource = GetType(SystemOfSystems)
        EchelonBindingSource.DataSource = GetType(Echelon)
        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base result is reused, so field entries append to the same log that is returned.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateFieldErrorIndicators(errLog)
    End Function

    Protected Overrides Sub AddEchelonListeners()
        If myEchelon IsNot Nothing Then
            ' These property names must match those in RemoveEchelonListeners, or handlers stay
            ' attached after close.
            AddAllValueChangeEvents(myEchelon, {"StringID", "Notes"})
        End If
    End Sub

    Protected Overrides Sub RemoveEchelonListeners()
        If myEchelon IsNot Nothing Then
            RemoveAllValueChangeEvents(myEchelon, {"StringID", "Notes"})
        End If
    End Sub

    Private Function UpdateFieldErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The StringID check result is shown as an error icon at the right middle of the name box
        ' and also logged.
        Common.Logging.UtilFuncs.ValidateLog(errLog).AddEntry(SetError(txtEchelonName, myEchelon.CheckStringID(), ErrorIconAlignment.MiddleRight))

        Return errLog
    End Function

#End Region 'Class Methods

#Region "Private Classes"

    Private Class MyEchelonDataTester
        Inherits EchelonDataTester

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return Test(Echelon)
        End Function
        ''' <summary>
        ''' Shadows hides the base Test; entries are added in order, StringID first, then Notes.
        ''' </summary>
        Public Shared Shadows Function Test(ByVal ech As Echelon, Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(ech.CheckStringID())
            errLog.AddEntry(ech.CheckNotes())
            Return errLog
        End Function
        Public Sub New(ByVal ech As Echelon)
            MyBase.New(ech)
        End Sub
    End Class

#End Region 'Private Classes

#Region "Constructors"

    ''' <summary>
    ''' Parameterless constructor builds only the controls and supplies no echelon, parent or
    ''' utilities.
    ''' </summary>
    Protected Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Sub New(ByVal ech As Echelon, ByVal parent As Form, ByVal utils As Utilities)
        MyBase.New(ech, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region 'Constructors

End Class
