Imports MDT
Imports Common
Imports Common.DotSpatial.Projections
Imports Common.Databinding
Imports Common.DataManagement
Imports Common.Identifiers
Imports Common.Events
Imports Common.Time
Imports Common.Tuples
Imports Common.Util
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations
Imports Common.Reflection
Imports Common.Tuples.RQL
Imports System.Math
Imports System.Text.Json.Serialization

Namespace Global.MDT
''' <summary>
''' A junction with water demands.
''' </summary>
Partial Public Class WaterJunction
    Inherits WaterNodeEntity
    Implements ILoadContainer
    Implements IElevated
    Implements IGridComponent


#Region "Period Events"

#Region "BeforeChangePeriod"
    ''' <summary> Occurs when about to change the value of Period and can throw an Exception to cancel the change. </summary>''' 
    Public Event ChangePeriodCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer)) Implements ILoadContainer.ChangePeriodCanceled
    ''' <summary> Occurs when about to change the value of Period and can be canceled by the Handler. </summary>''' 
    ''' <remarks> Also raises the Canceled event. </remarks>
    Public Event ChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangingPeriodUnits
    ''' <summary> Occurs just before the value of Period is about to change. </summary>''' 
    Public Event AfterChangingPeriodUnits As EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.AfterChangingPeriodUnits
    ''' <summary> Occurs after the value of Period has changed. </summary>
    Public Event ChangedPeriodUnits As EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangedPeriodUnits
    ''' <summary> Occurs when a call to ChangePeriod is canceled by a handler. </summary>
    Public Event ChangePeriodUnitsCanceled As EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units)) Implements ILoadContainer.ChangePeriodUnitsCanceled

#End Region 'BeforeChangePeriod

#End Region 'PeriodEvents

#Region "EmitterCoefficient Events"

#Region "BeforeChangeEmitterCoefficient"
    ''' <summary> Occurs when about to change the value of EmitterCoefficient and can be canceled by the Handler. </summary>''' 
    Public Event ChangingEmitterCoefficient As EventHandler(Of WaterJunction, ModifyingValueEventArgs(Of Double))
    ''' <summary> Occurs after PropertyChanging. </summary>''' 
    ''' <remarks> This should not be canceled. </remarks>
    Public Event AfterChangingEmitterCoefficient As EventHandler(Of WaterJunction, ModifyingValueEventArgs(Of Double))
    ''' <summary>
    ''' Unlike the Changing events, this one carries undo arguments. None of the emitter events
    ''' belong to ILoadContainer, so subscribers need a WaterJunction reference rather than the
    ''' interface.
    ''' </summary>
    Public Event ChangedEmitterCoefficient As EventHandler(Of WaterJunction, ModifiedValueWithUndoEventArgs(Of Double))
    ''' <summary>
    ''' Counterpart of ChangePeriodUnitsCanceled for the emitter coefficient. The sender is typed as
    ''' WaterJunction, not ILoadContainer.
    ''' </summary>
    Public Event ChangeEmitterCoefficientCanceled As EventHandler(Of WaterJunction, ModifyValueCanceledEventArgs(Of Double))

#End Region '' BeforeChangeEmitterCoefficient


#End Region 'EmitterCoefficient Events

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of WaterJunction)(Me, "Name")
        End Get
    End Property

End Class
End Namespace
