' Holds one MicrogridDesignOptionRealization for a DesignOptionOption, which reads Realization to
' install it and to compute cost, volume and weight. Unlike the option, this suboption saves the
' realization in full, as a child node named by its GUID string. Loading rebuilds the realization
' from the first child of that type. ResolveAllReferences then resolves the realization against
' the owning microgrid and refreshes Notes from its text, so it must follow Deserialize. Clones
' share the same realization object.
Imports Common
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports DRANONO

'''<summary>Represents a suboption of a DesignOptionOption</summary>
Public Class DesignOptionRealizationSuboption
    Inherits ModelTechnologySuboption

    ''' <summary>The name of this type</summary>
    Private Const TYPE_NAME As String = "design option realization technology suboption"

    ''Custom data members
    ''' <summary>The realization this technology suboption wraps</summary>
    Private _realization As MicrogridDesignOptionRealization

    ''Properties
    '''<inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

    ''' <summary>The microgrid this suboption is relevant to</summary>
    Public ReadOnly Property Microgrid As Microgrid
        Get
            ' DirectCast throws if the model is not a Microgrid.
            Return DirectCast(Model, Microgrid)
        End Get
    End Property
    ''' <summary>The realization this suboption represents</summary>
    Public ReadOnly Property Realization As MicrogridDesignOptionRealization
        Get
            Return _realization
        End Get
    End Property
    ''Methods
    '''<inheritdoc/>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New DesignOptionRealizationSuboption(Me, copyUID)
    End Function

    '''<inheritdoc/>
    Public Overloads Overrides Function Clone(ByVal forOpt As TechnologyOption, Optional copyUID As Boolean = False) As TechnologySuboption
        'We have the entity - make a complete clone
        Dim asModelOpt = UtilFuncs.CastToModelOption(forOpt, True)
        ' The target option's model is passed as the clone's outer time provider, and the
        ' realization is shared, as in the clone constructor.
        Return New DesignOptionRealizationSuboption(Me, asModelOpt, asModelOpt.Model, copyUID)
    End Function

#Region "Serialization/Deserialization"

    '''<inheritdoc/>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Nothing is written when there is no realization, and Deserialize reads a missing child
        ' back as Nothing.
        If _realization IsNot Nothing Then into.AddChild(_realization, typeTag, _realization.GUID.ToString(), errLog)

        Return errLog
    End Function

    '''<inheritdoc/>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Only children saved as MicrogridDesignOptionRealization are considered. At most the
        ' first is used, and any extra ones are ignored.
        Dim frees As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(MicrogridDesignOptionRealization), False)
        If frees.Count = 0 Then
            _realization = Nothing
        Else
            ' Deserialize returns a collection, and its first item becomes the realization.
            Dim free = frees.First.Deserialize(Of MicrogridDesignOptionRealization)(typeTag, errLog)
            _realization = free.First
        End If


        Return errLog
    End Function

#End Region

    ''' <inheritdoc/>
    Public Overrides Sub ResolveAllReferences()
        ' The base class resolves first, then the realization against this suboption's microgrid.
        ' After that, Notes is rebuilt from the realization's text with the same arguments the
        ' constructor uses, or cleared when there is no realization.
        MyBase.ResolveAllReferences()

        'Resolve children
        If _realization IsNot Nothing Then _realization.ResolveAllReferences(Microgrid)

        'Update notes
        Notes = If(_realization Is Nothing, String.Empty, _realization.WriteText(1, 100, Nothing).ToString())
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' The realization's own check adds to the same log as the base class check.
        If _realization IsNot Nothing Then _realization.VerifyAllReferencesResolved(errLog)

        Return errLog
    End Function

    '''<summary>Create a new design option realization suboption in the provided option with the given outer time provider</summary>
    Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider)
        ' This leaves the realization Nothing and Notes unset, until deserialization or resolution
        ' fills them.
        MyBase.New(tecOpt, outerTimeProvider)
    End Sub

    '''<summary>Create a new design option realization suboption in the provided option for the given realization</summary>
    Public Sub New(ByVal tecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, ByVal realization As MicrogridDesignOptionRealization)
        ' The suboption is named after the realization's StringID, and Notes is filled the same
        ' way as in ResolveAllReferences, so realization must not be Nothing.
        MyBase.New(tecOpt, outerTimeProvider, realization.StringID)
        _realization = realization
        Me.Notes = _realization.WriteText(1, 100, Nothing).ToString()
    End Sub

    '''<summary>Clone constructor</summary>
    Public Sub New(ByVal copy As DesignOptionRealizationSuboption, ByVal forTecOpt As ModelTechnologyOption, ByVal outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = False)
        MyBase.New(copy, forTecOpt, outerTimeProvider, copyUID)

        ' The realization reference is shared with the source, not cloned.
        _realization = copy._realization
    End Sub

    ''' <summary>Copy constructor</summary>
    Public Sub New(ByVal copy As DesignOptionRealizationSuboption, Optional copyUID As Boolean = False)
        ' The copy reuses the source's option and time provider, so it belongs to the same option
        ' as the source.
        Me.New(copy, copy.myModelOption, copy.myOuterTimeProvider, copyUID)
    End Sub
End Class
