Imports MDT
Imports Common.Events
Imports Common.Time
Imports Common.Util

Namespace Global.MELVARIA
    ''' <summary>
    ''' A water pump node in the water network.
    ''' </summary>
    <TypeName("water pump")>
    Public Class WaterPump
        Inherits SpecifiedUnreliableFragileWaterNodeEntity(Of WaterPumpSpec)
        Implements ILoadSection
        Implements IElevated

#Region "Fields & properties"

        ''' <summary>
        ''' Gets the elevation in [m+ref] (may be NaN).
        ''' </summary>
        Public Function GetElevation() As Single Implements IElevated.GetElevation
            ' Elevation is taken from the lowest Z coordinate of the spec's figure, so a figure
            ' that spans a height range reports its base.
            Return Spec.Figure.GetCoordinates.ZMin
        End Function

#End Region

#Region "Constructors"

        ''' <inheritdoc/>
        Public Sub New(ByVal id As String, ByVal name As String,
                       ByVal spec As WaterPumpSpec)
            MyBase.New(id, name, spec)
        End Sub

#End Region

#Region "ILoadSection"

#Disable Warning IDE0060 ' Remove unused parameter
        ''' <inheritdoc/>
        Public Sub CreateLoads(out As List(Of ILoad)) Implements ILoadSection.CreateLoads

        End Sub
#Enable Warning IDE0060 ' Remove unused parameter

#End Region ' ILoadSection

#Region "LoadCondition"

#Region "IsIntervalAllowed"
        ''' <summary>
        ''' Handlers receive the sender typed as ILoadContainer, not WaterPump. ChangingInterval and
        ''' AfterChangingInterval share one argument type, and ChangedInterval alone carries undo
        ''' arguments.
        ''' </summary>
        Public Event ChangingInterval As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
        Public Event AfterChangingInterval As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
        Public Event ChangedInterval As UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer))
        ''' <summary>
        ''' Raised in place of ChangedInterval when an interval edit is abandoned.
        ''' </summary>
        Public Event ChangeIntervalCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer))

        ''' <summary>
        ''' Units events follow the same four-stage pattern as the interval events, carrying
        ''' TimeAccumulation.Units values.
        ''' </summary>
        Public Event ChangingIntervalUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
        Public Event AfterChangingIntervalUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of TimeAccumulation.Units))
        Public Event ChangedIntervalUnits As UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of TimeAccumulation.Units))
        Public Event ChangeIntervalUnitsCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of TimeAccumulation.Units))
#End Region

#Region "IsPeriodAllowed"

        ''' <summary>
        ''' Period events repeat the interval pattern with Integer values and separate handlers.
        ''' </summary>
        Public Event ChangingPeriod As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
        Public Event AfterChangingPeriod As UtilFuncs.EventHandler(Of ILoadContainer, ModifyingValueEventArgs(Of Integer))
        Public Event ChangedPeriod As UtilFuncs.EventHandler(Of ILoadContainer, ModifiedValueWithUndoEventArgs(Of Integer))
        Public Event ChangePeriodCanceled As UtilFuncs.EventHandler(Of ILoadContainer, ModifyValueCanceledEventArgs(Of Integer))

#End Region

#End Region ' LoadCondition

    End Class
End Namespace
