' Holds the shared file-format and log-entry registries and the per-instance state of Driver: a
' site, solvers, sizing and settings objects, and keyed, undo-capable lists of run records, result
' view managers and equipment specifications. Every instance field here is declared WithEvents, so
' assigning a new object to one moves event handling from the old object to the new one.
Imports System.ComponentModel
Imports System.Windows.Forms

Imports Microsoft.VisualBasic.ApplicationServices

Imports Microsoft.Win32
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Runtime.CompilerServices
Imports System.Drawing.Drawing2D

Imports Common
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Extensions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Units
Imports Common.Util

Imports DRANONO
Imports TMO.Time

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "Events"

#End Region '  Events

#Region "Fields"

    ''' <summary>
    ''' Shared and read-only, so it can only be assigned in a shared initializer or shared
    ''' constructor, and every Driver instance sees the same manager.
    ''' </summary>
    Public Shared ReadOnly Property FileFormatManager As Common.Serialization.FileFormatManager

    ''' <summary>
    ''' Shared and writable, so assigning it swaps the registry for all Driver instances at once.
    ''' </summary>
    Public Shared Property LogEntryRegistry As StringLogEntryRegistry(Of Integer)

    Private WithEvents mySite As Site
    Private WithEvents mySolver As SolverInterface
    Private WithEvents myPRMSettings As PRMSettings
    Private WithEvents myMSC As MicrogridSizingCapability
    Private WithEvents myMSCSolver As MicrogridSizingSolver
    ''' <summary>
    ''' Same type as mySolver but a separate field, so the two can hold different solver objects
    ''' whose events are received independently.
    ''' </summary>
    Private WithEvents myParamStudySolver As SolverInterface
    Private WithEvents myParamStudyConfig As ParameterStudyConfig

    ''' <summary>
    ''' Run records and view managers use the same undo-capable keyed list type as the specification
    ''' lists below.
    ''' </summary>
    Private WithEvents myRunInfos As UIDObservableKeyedBindingListWithUndo(Of SolverRunInfo)
    Private WithEvents myViewManagers As UIDObservableKeyedBindingListWithUndo(Of ResultViewManager)

    'Non-SubstationElement specifications
    Private WithEvents myLineSpecs As UIDObservableKeyedBindingListWithUndo(Of LineSpec)
    Private WithEvents mySwitchSpecs As UIDObservableKeyedBindingListWithUndo(Of SwitchSpec)

    'SubstationElement specifications
    Private WithEvents myDGenSpecs As UIDObservableKeyedBindingListWithUndo(Of DieselGeneratorSpec)
    Private WithEvents myNGGenSpecs As UIDObservableKeyedBindingListWithUndo(Of NaturalGasGeneratorSpec)
    Private WithEvents myPGenSpecs As UIDObservableKeyedBindingListWithUndo(Of PropaneGeneratorSpec)
    Private WithEvents myWGenSpecs As UIDObservableKeyedBindingListWithUndo(Of WindGeneratorSpec)
    Private WithEvents myHGenSpecs As UIDObservableKeyedBindingListWithUndo(Of HydroGeneratorSpec)
    Private WithEvents mySGenSpecs As UIDObservableKeyedBindingListWithUndo(Of SolarGeneratorSpec)
    Private WithEvents myBatSpecs As UIDObservableKeyedBindingListWithUndo(Of BatterySpec)
    Private WithEvents myInvSpecs As UIDObservableKeyedBindingListWithUndo(Of InverterSpec)
    Private WithEvents myUPSSpecs As UIDObservableKeyedBindingListWithUndo(Of UPSSpec)
    Private WithEvents myTransSpecs As UIDObservableKeyedBindingListWithUndo(Of TransformerSpec)
    Private WithEvents myDTankSpecs As UIDObservableKeyedBindingListWithUndo(Of DieselTankSpec)
    Private WithEvents myPTankSpecs As UIDObservableKeyedBindingListWithUndo(Of PropaneTankSpec)

    'Water pipe specifications
    Private WithEvents myWtrPumpSpecs As UIDObservableKeyedBindingListWithUndo(Of WaterPumpSpec)
    ''' <summary>
    ''' Both water lists share the list type used by the electrical specifications above.
    ''' </summary>
    Private WithEvents myWtrTankSpecs As UIDObservableKeyedBindingListWithUndo(Of WaterStorageTankSpec)

#End Region '  Fields


End Class '  Driver
