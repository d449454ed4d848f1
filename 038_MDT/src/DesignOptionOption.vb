' Lets a microgrid design option be treated as a technology option, so it can be installed and
' have its purchase cost, volume and weight computed. Each of those calls is handed to the
' realization carried by a DesignOptionRealizationSuboption. When saved, the wrapped design option
' is stored only as a GUID. Deserialize keeps that GUID in ResolveData, and ResolveAllReferences
' must run afterwards to look it up in the owning microgrid's DesignOptions. Clones point at the
' same design option object rather than copying it.
Imports Common
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports DRANONO

''' <summary>
''' Represents an option to use some design option
''' </summary>
''' <remarks></remarks>
Public Class DesignOptionOption
    Inherits TechnologyOption

    '''<summary>The name of this type</summary>
    Private Const TYPE_NAME As String = "design option technology option"

    '''<summary>Tag indicating the design option for this option</summary>
    Private Const DES_OPT_ID_TAG As String = "DesignOptionID"

    ''Custom data members

    ''' <summary>The microgrid design option represented by this option</summary>
    Private _desOpt As MicrogridDesignOption

    ''' <summary>Resolve data for this design option option</summary>
    Protected _resDat As ResolveData

    ''Properties
    ''' <summary>The name of this class</summary>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

    ''' <summary>The design option this option wraps</summary>
    Public ReadOnly Property DesignOption As MicrogridDesignOption
        Get
            Return _desOpt
        End Get
    End Property
    ''Methods
    '''<inheritdoc/>
    Public Overrides Sub Install(ByVal subOpt As ModelTechnologySuboption, ByVal into As MicrogridRealization)
        ' GetSuboption throws an ApplicationError for any other suboption type, so only a
        ' DesignOptionRealizationSuboption reaches Install. Its realization does the actual
        ' installing into the target realization.
        GetSuboption(Of DesignOptionOption, DesignOptionRealizationSuboption)(Me, subOpt).Realization.Install(into)
    End Sub

    '''<inheritdoc/>
    Public Overrides Function ComputePurchaseCost(ByVal subOpt As ModelTechnologySuboption) As Decimal
        Dim desOptSubOpt = TryCast(subOpt, DesignOptionRealizationSuboption)
        ' TryCast gives Nothing for a wrong type, so the type check throws first; otherwise the
        ' call below would fail on a Nothing reference.
        If TypeOf (subOpt) IsNot DesignOptionRealizationSuboption Then _
            Throw New ApplicationError("A DesignOptionOption was asked to compute purchase cost for a non DesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")

        Return desOptSubOpt.Realization.ComputePurchaseCost()
    End Function

    '''<inheritdoc/>
    Public Overrides Function ComputeVolume(ByVal subOpt As ModelTechnologySuboption) As Double
        Dim desOptSubOpt = TryCast(subOpt, DesignOptionRealizationSuboption)
        ' Same type guard as ComputePurchaseCost; the value comes entirely from the wrapped
        ' realization.
        If TypeOf (subOpt) IsNot DesignOptionRealizationSuboption Then _
            Throw New ApplicationError("A DesignOptionOption was asked to compute volume for a non DesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")

        Return desOptSubOpt.Realization.ComputeVolume()
    End Function

    '''<inheritdoc/>
    Public Overrides Function ComputeWeight(ByVal subOpt As ModelTechnologySuboption) As Double
        Dim desOptSubOpt = TryCast(subOpt, DesignOptionRealizationSuboption)
        ' Same type guard as ComputePurchaseCost; the weight is taken straight from the
        ' realization.
        If TypeOf (subOpt) IsNot DesignOptionRealizationSuboption Then _
            Throw New ApplicationError("A DesignOptionOption was asked to compute weight for a non DesignOptionRealizationSuboption (Type was " & subOpt.GetType.Name & ").")

        Return desOptSubOpt.Realization.ComputeWeight()
    End Function

#Region "Cloning"

    '''<inheritdoc/>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New DesignOptionOption(Me, copyUID)
    End Function

    ''' <inheritdoc/>
    Public Overrides Function Clone(ByVal forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
        Dim mg = TryCast(forModel, Microgrid)
        ' This option can only belong to a Microgrid, so any other model type is rejected before
        ' the clone constructor runs.
        If mg Is Nothing Then Throw New ApplicationError("Attempt made to clone " & GetTypeAndIDString() & " for " & forModel.GetTypeAndIDString & " which is not a Microgrid")

        ' The clone refers to the same design option object as this option, not a copy of it.
        Return New DesignOptionOption(Me, mg, copyUID)
    End Function

#End Region

#Region "Serialization/Deserialization"

    '''<inheritdoc/>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The tag is always written, holding an empty GUID when no design option is set, so
        ' Deserialize can always read it back.
        into.AddGuid(DES_OPT_ID_TAG, If(_desOpt Is Nothing, Guid.Empty, _desOpt.GUID))

        Return errLog
    End Function

    '''<inheritdoc/>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Only the ID is read here, because the design option belongs to the microgrid.
        ' ResolveAllReferences later swaps this ID for the actual object.
        _resDat = New ResolveData With {.DesOptID = from.ExtractGuid(DES_OPT_ID_TAG, Me.StringID)}
        MyBase.IsSingleUpdate = True

        Return errLog
    End Function

#End Region

    ''' <inheritdoc/>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences() 'Base class first

        ' _resDat is Nothing for options built in memory, or once a lookup has already succeeded.
        If _resDat Is Nothing Then Exit Sub 'Nothing to resolve
        ' _resDat is cleared only when the lookup succeeds. If it fails, the ID is kept so a later
        ' call can try again.
        If Microgrid.DesignOptions.TryGetItem(_resDat.DesOptID, _desOpt) Then _resDat = Nothing 'Success
    End Sub

    '''<summary>Attempt to cast a technology suboption to the correct type, or throw an exception if unable</summary>
    Protected Function GetSuboption(Of OptionT As Entity, SuboptT As ModelTechnologySuboption)(ByVal opt As OptionT, ByVal subOpt As ModelTechnologySuboption) As SuboptT
        Dim asExSuboptType = TryCast(subOpt, SuboptT)
        ' opt supplies only the type name for the error message. The message says "install"
        ' whichever operation called this helper.
        If asExSuboptType Is Nothing Then Throw New ApplicationError("A " & opt.TypeName & " was asked to install a non " & GetType(SuboptT).Name & " (Type was " & subOpt.GetType.Name & ").")

        Return asExSuboptType
    End Function

    '''<summary>Creates a new design option option for the given microgrid</summary>
    Public Sub New(ByVal forGrid As Microgrid)
        ' No design option is set here. _desOpt stays Nothing until Deserialize and
        ' ResolveAllReferences fill it.
        MyBase.New(forGrid, "")
        MyBase.IsSingleUpdate = True
    End Sub

    '''<summary>Creates a new design option option for an existing design option</summary>
    Public Sub New(ByVal forGrid As Microgrid, ByVal forDesOpt As MicrogridDesignOption)
        ' The option is named after the design option's StringID, so forDesOpt must not be
        ' Nothing.
        MyBase.New(forGrid, forDesOpt.StringID)
        _desOpt = forDesOpt
        MyBase.IsSingleUpdate = True
    End Sub

    '''<summary>Clone constructor</summary>
    Public Sub New(ByVal copy As DesignOptionOption, ByVal forGrid As Microgrid, Optional copyUID As Boolean = True)
        MyBase.New(copy, forGrid, copyUID)

        ' The design option reference is shared with the source, not cloned.
        _desOpt = copy._desOpt
    End Sub

    '''<summary>Copy constructor</summary>
    Public Sub New(ByVal copy As DesignOptionOption, Optional copyUID As Boolean = True)
        ' copy.Model must be a Microgrid, or DirectCast throws.
        Me.New(copy, DirectCast(copy.Model, Microgrid), copyUID)
    End Sub

    ''' <summary>Resolve data for this tech option</summary>
    Protected Class ResolveData
        ''' <summary>
        ''' Holds the design option GUID between Deserialize and ResolveAllReferences.
        ''' </summary>
        Public Property DesOptID As Guid
    End Class
End Class
