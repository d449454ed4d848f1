Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Reflection
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Events.Delegates
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports RENDAVAN

''' <summary>Handles discovery and association of direct evaluators for arbitrary response functions.</summary>
Partial Public Class DirectEvaluationHelper
    Implements ISerializable
    Implements INotifyPropertyChanged

#Region "Static Reflection"

#End Region

#Region "Self-Discovery Parameters"

    Private _resDat As ResolveData

#End Region

    ''' <summary>
    ''' Adding and AfterAdding share the ModifyingListEventArgs(Of String) payload, and each
    ''' assembly is identified by a String rather than an Assembly object.
    ''' </summary>
    Public Event AddingAssembly As EventHandler(Of DirectEvaluationHelper, ModifyingListEventArgs(Of String))
    Public Event AfterAddingAssembly As EventHandler(Of DirectEvaluationHelper, ModifyingListEventArgs(Of String))
    ''' <summary>
    ''' Added takes ModifiedListWithUndoEventArgs, a different type from the two events above, so a
    ''' handler written for Adding cannot be attached here unchanged.
    ''' </summary>
    Public Event AddedAssembly As EventHandler(Of DirectEvaluationHelper, ModifiedListWithUndoEventArgs(Of String))
    Public Event AddAssemblyCanceled As EventHandler(Of DirectEvaluationHelper, ModifyListCanceledEventArgs(Of String))

    ''' <summary>
    ''' The four removal events mirror the four addition events one for one, with the same argument
    ''' types, so one handler fits an addition event and its removal counterpart.
    ''' </summary>
    Public Event RemovingAssembly As EventHandler(Of DirectEvaluationHelper, ModifyingListEventArgs(Of String))
    Public Event AfterRemovingAssembly As EventHandler(Of DirectEvaluationHelper, ModifyingListEventArgs(Of String))
    Public Event RemovedAssembly As EventHandler(Of DirectEvaluationHelper, ModifiedListWithUndoEventArgs(Of String))
    Public Event RemoveAssemblyCanceled As EventHandler(Of DirectEvaluationHelper, ModifyListCanceledEventArgs(Of String))

End Class
