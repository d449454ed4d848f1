Imports Common.Entities
Imports Common.Undoing

''' <summary>
''' The water network as a whole, as the object of network-wide control conditions (the SYSTEM
''' object of the network rules, e.g. "SYSTEM CLOCKTIME &gt;= 10"). Each water network holds one.
''' </summary>
<TypeName("water system")>
Public Class WaterSystemEntity
    Inherits WaterEntity

    ''' <summary>
    ''' The time attributes a rule condition may test on the whole network.
    ''' </summary>
    Private Shared ReadOnly ATTRIBUTES As WaterControlAttribute() = New WaterControlAttribute() {
        New WaterControlAttribute("TIME", GetType(Double)),
        New WaterControlAttribute("CLOCKTIME", GetType(Double))}

    Public Sub New(wn As WaterNetwork)
        MyBase.New(wn, "System")
    End Sub

    Public Sub New(copy As WaterSystemEntity, forWN As WaterNetwork, Optional copyUID As Boolean = False)
        MyBase.New(copy, forWN, copyUID)
    End Sub

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property WNTRTypeName As String
        Get
            Return "SYSTEM"
        End Get
    End Property

    Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
        Get
            Return ATTRIBUTES
        End Get
    End Property

    ''' <summary>
    ''' The system entity has no values in units, so nothing is converted.
    ''' </summary>
    Public Overrides Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing)
    End Sub

    ''' <summary>
    ''' The system entity is created by its water network and is never added to one.
    ''' </summary>
    Public Overrides Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing)
        Throw New Common.Exceptions.ApplicationError("The water system entity cannot be installed into a water network.")
    End Sub

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New Common.Exceptions.ApplicationError("The water system entity cannot be installed into a site.")
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New WaterSystemEntity(Me, WaterNetwork, copyUID)
    End Function

    Public Overrides Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity
        Return New WaterSystemEntity(Me, forWN, copyUID)
    End Function

End Class
