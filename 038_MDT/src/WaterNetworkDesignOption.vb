' Declares the events and private fields of this partial class, which derives from WaterEntity and
' implements IOptionalEntity and IComplexOption; only declarations appear here, with no logic.
Imports Common.Databinding
Imports Common.Events
Imports Common.Logging
Imports Common.Util

<TypeNameAttribute("water network design option")>
Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity, IComplexOption

#Region "Events"

#Region "Invalidate Realizations"

    ''' <summary>
    ''' Bound to the IComplexOption event through Implements, so handlers attached via the interface
    ''' receive this class's raises.
    ''' </summary>
    Public Event PreviousRealizationsInvalidated As Common.Events.UtilFuncs.EventHandler(Of IComplexOption, InvalidateRealizationsEventArgs) Implements IComplexOption.PreviousRealizationsInvalidated

#End Region

#Region "WaterPipe"

    Public Event AddingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPipe))

    Public Event AfterAddingWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifyingListEventArgs(Of WaterPipe))

    ''' <summary>
    ''' Unlike the two events above, handlers here get ModifiedListWithUndoEventArgs rather than
    ''' ModifyingListEventArgs.
    ''' </summary>
    Public Event AddedWaterPipe As Common.Events.UtilFuncs.EventHandler(Of WaterNetworkDesignOption, ModifiedListWithUndoEventArgs(Of WaterPipe))

#End Region

#End Region

#Region "Fields"

    Private Const TABOO_TAGS_TAG As String = "TabooTags"
    Private Const COLOR_TAG As String = "Color"
    Private Const PUMP_IDS_TAG As String = "PumpIDs"

    Private _cachedReals As Common.Collections.IList(Of WaterNetworkDesignOptionRealization)
    Private _cachedNonTabooReals As Common.Collections.IList(Of WaterNetworkDesignOptionRealization)
    Private _fixedPieces As FixedPieces
    Private _tabooClearSuspended As Boolean

    Private _color As System.Drawing.Color

    ''' <summary>
    ''' SpinLock is a value type, so it must be used through this field directly; a copy would carry
    ''' separate lock state.
    ''' </summary>
    Private _enumLock As System.Threading.SpinLock
    Private _resDat As ResolveData

#End Region ' Fields

End Class
