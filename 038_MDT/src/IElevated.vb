Imports Common.Events
Imports Common.Units
Imports Common.Units.Conversion
Imports Common.Units.Managed

' <summary>
' Provides the interface by which an element's elevation is managed within the microgrid.
' </summary>
Public Interface IElevated

#Region " EVENTS "

    ''' <summary>
    ''' Only ChangedElevation carries undo information. The value is a bare Double with no unit
    ''' attached.
    ''' </summary>
    Event ChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, Common.Events.ModifyingValueEventArgs(Of Double))
    Event AfterChangingElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, Common.Events.ModifyingValueEventArgs(Of Double))
    Event ChangedElevation As Common.Events.UtilFuncs.EventHandler(Of IElevated, Common.Events.ModifiedValueWithUndoEventArgs(Of Double))
    Event ChangeElevationCanceled As Common.Events.UtilFuncs.EventHandler(Of IElevated, Common.Events.ModifyValueCanceledEventArgs(Of Double))

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Holds no unit of its own. Read ElevationUnits to interpret the number.
    ''' </summary>
    Property Elevation As Double

    ''' <summary>
    ''' Sets the <see cref="Elevation"/> to the
    ''' given value - this is used to set the value
    ''' and assign an undo operation based upon the result.
    ''' </summary>
    WriteOnly Property Elevation(undos As Common.Undoing.IUndoPack) As Double

    ReadOnly Property ElevationUnits As Common.Units.Managed.Unit

#End Region

    ''' <summary>Checks the stored elevation and logs any problem into <paramref name="errLog"/>.</summary>
    Function CheckElevation(Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
    ''' <summary>The elevation expressed in the given unit system.</summary>
    Function ConvertElevation(toSys As Common.Units.Managed.System) As Double
    ''' <summary>The elevation converted from one unit system into another.</summary>
    Function ConvertElevation(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System) As Double

End Interface
