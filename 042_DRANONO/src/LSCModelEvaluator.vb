Option Strict On

Imports System.IO
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Microsoft.Win32

Imports DRANONO.EPCRemoteDLL
Imports Common.Logging
Imports Common.Events
Imports Common.Collections
Imports Common.Undoing
Imports Common.Numerics
Imports DRANONO.ProOpta.Interfacing
Imports Common.DataManagement

<Common.Util.TypeName("LSC model evaluator")>
Partial Public Class LSCModelEvaluator
  Inherits BasicModelEvaluator

#Region "Events"

#Region "Copy Files"

#Region "Add Copy File Event"


  ''' <summary>
  ''' Raised when adding a copy file before the action is committed.
  ''' </summary>
  Public Event AddingCopyFile As EventHandler(Of LSCModelEvaluator, ModifyingListEventArgs(Of String))

  ''' <summary>
  ''' Raised when adding a copy file after the action is committed and before any
  ''' handlers of the <see cref="AddedCopyFile" /> event are called.
  ''' </summary>
  Public Event AfterAddingCopyFile As EventHandler(Of LSCModelEvaluator, ModifyingListEventArgs(Of String))

  ''' <summary>
  ''' Raised after adding a copy file.
  ''' </summary>
  Public Event AddedCopyFile As EventHandler(Of LSCModelEvaluator, ModifiedListWithUndoEventArgs(Of String))

  ''' <summary>
  ''' Raised when adding a copy file is canceled.
  ''' </summary>
  Public Event AddCopyFileCanceled As EventHandler(Of LSCModelEvaluator, ModifyListCanceledEventArgs(Of String))
#End Region 'Add Copy File Event

#Region "Remove Copy File Event"


  ''' <summary>
  ''' Raised when removing a copy file before the action is committed.
  ''' </summary>
  Public Event RemovingCopyFile As EventHandler(Of LSCModelEvaluator, ModifyingListEventArgs(Of String))

  ''' <summary>
  ''' Raised when removing a copy file after the action is committed and before any
  ''' handlers of the <see cref="RemovedCopyFile" /> event are called.
  ''' </summary>
  Public Event AfterRemovingCopyFile As EventHandler(Of LSCModelEvaluator, ModifyingListEventArgs(Of String))
#End Region 'Remove Copy File Event

#End Region 'Copy Files

#End Region 'Events

#Region "Constants & Read-Only Values"

#End Region 'Constants & Read-Only Values

#Region "Fields"

  Private _dsMap As DesignSpaceMap
  Private _desFileName As String
  Private _altIFileName As String
  Private _altInputFile As String
  Private _jobFolder As String
  Private _copyBackFolder As String
  ''' <summary>
  ''' This stays False until it is set.
  ''' </summary>
  Private _autoDetDeps As Boolean
#End Region 'Fields

#Region "Properties"

#Region "Local Properties"

#End Region 'Local Properties

#End Region 'Properties

#Region "Connection"

#End Region 'Connection

End Class
