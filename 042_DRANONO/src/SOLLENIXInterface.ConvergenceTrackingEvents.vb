' Declares the events of this partial class for three settings, the number of tracked generations,
' the tracked percent change and the crosser name, plus a cancel event for the maximum time. Each
' setting has four events, and all four use the same value type.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Text.Json.Serialization
Imports System.Windows.Forms
Imports BCLDoubleList = System.Collections.Generic.List(Of Double)
Imports BCLStringList = System.Collections.Generic.List(Of String)

Imports SysPath = System.IO.Path

Imports Common.Collections
Imports Common.Tuples
Imports Common.Logging
Imports Common.Extensions.FileSystem
Imports Common.Extensions.EventHandlerExtensions
Imports Common.Numerics
Imports Common.Util.FuzzyMath
Imports Common.Exceptions
Imports Common.Events

Imports DRANONO.Solvers.SOLLENIX.Enums
Imports DRANONO.Solvers.SOLLENIX.Events
Imports DRANONO.UI

Imports SOLLENIX.FrontEnd
Imports SOLLENIX.FrontEnd.VisualBasic

Imports EPCRemoteDLL.ESAClasses


Partial Public MustInherit Class SOLLENIXInterface
Inherits SolverInterface
Implements VBJEGAProblemConfigLoader
Implements VBJEGAAlgorithmConfigLoader
Implements SOLLENIX.FrontEnd.Managed.MEvaluationFunctor

#Region "Events"

''' <summary>
''' Only the cancel event exists here for the maximum time, so its value type is Double.
''' </summary>
Public Event ChangeMaxTimeCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of Double))

''' <summary>
''' Changing and AfterChanging take the same ModifyingValueEventArgs(Of UInteger), so one handler
''' signature fits both.
''' </summary>
Public Event ChangingNumTrackedGenerations As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

Public Event AfterChangingNumTrackedGenerations As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of UInteger))

''' <summary>
''' Of the four events for this setting, only Changed carries ModifiedValueWithUndoEventArgs.
''' </summary>
Public Event ChangedNumTrackedGenerations As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of UInteger))

''' <summary>
''' Handlers for the cancel event get ModifyValueCanceledEventArgs, not the modifying argument type.
''' </summary>
Public Event ChangeNumTrackedGenerationsCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of UInteger))

''' <summary>
''' The percent-change events use Double values, while the generation count uses UInteger.
''' </summary>
Public Event ChangingTrackedPercentChange As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

Public Event AfterChangingTrackedPercentChange As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of Double))

Public Event ChangedTrackedPercentChange As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of Double))

Public Event ChangeTrackedPercentChangeCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of Double))

''' <summary>
''' The crosser name is carried as a String in all four events.
''' </summary>
Public Event ChangingCrosserName As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

Public Event AfterChangingCrosserName As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyingValueEventArgs(Of String))

Public Event ChangedCrosserName As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifiedValueWithUndoEventArgs(Of String))

''' <summary>
''' The sender is always the SOLLENIXInterface instance itself, typed by the generic handler.
''' </summary>
Public Event ChangeCrosserNameCanceled As Common.Events.UtilFuncs.EventHandler(Of SOLLENIXInterface, ModifyValueCanceledEventArgs(Of String))

#End Region

End Class
