Imports Common.Identified

''' <summary>
''' GUID Map Manager
''' </summary>
''' <remarks>Class that manages the re-maps of an entity's sub-objects based on the parent entity's GUID remap.
''' For example, if in the saved form, an entity had 3 sub-entities with A, B, C IDs, when we load it, we create D, E, F anew.
''' Then we need to record that D is created from A, E from B and F from C. This class remembers this mapping and also allows
''' remapping already defined GUIDs as well.
''' More like a service than a utility class, really.</remarks>
Public Class GUIDMapManager
    Private _idMap As Dictionary(Of Guid, Guid)
    ''' <summary>
    ''' Shared empty placeholder so that new or cleared managers allocate nothing. It is never
    ''' written to, because the setter swaps in a private dictionary first.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MAP As New Dictionary(Of Guid, Guid)

    Default Public Property [Item](ByVal orig As Guid) As Guid 'This guy's got two different types of arguments.
        Get
            Return ResolvedID(orig)
        End Get
        Set(value As Guid)
            ' Mapping an ID to itself is skipped, since ResolvedID already returns unmapped
            ' IDs unchanged, and skipping keeps HasMappings false.
            If value <> orig Then
                If (_idMap Is EMPTY_MAP) Then
                    _idMap = New Dictionary(Of Guid, Guid)(20)
                End If
                _idMap(orig) = value
            End If
        End Set
    End Property

    Default Public Property [Item](ByVal orig As IUniquelyIdentified) As Guid
        Get
            Return ResolvedID(orig.GUID)
        End Get
        Set(value As Guid)
            Me(orig.GUID) = value
        End Set
    End Property

    ''' <summary>
    ''' Resolved ID is the ID that the original ID is mapped to, or the original ID itself if it has no mapping.
    ''' </summary>
    ''' <param name="orig">The original ID</param>
    ''' <returns>The mapped ID</returns>
    Public Function ResolvedID(orig As Guid) As Guid
        Dim mapped As Guid
        ' Only one lookup is made, so mappings are not chained: with A→D and D→G, A resolves
        ' to D.
        If Not _idMap.TryGetValue(orig, mapped) Then
            ResolvedID = orig
        Else
            ResolvedID = mapped
        End If
    End Function

    Public Sub Absorb(other As IReadOnlyDictionary(Of Guid, Guid))
        For Each pair In other
            ' Goes through the setter, so an existing key is overwritten and the later value
            ' wins.
            Me(pair.Key) = pair.Value
        Next
    End Sub

    Public Sub AbsorbFrom(fromEnt As IEntity)
        For Each pair In fromEnt.IDMapManager._idMap
            Me(pair.Key) = pair.Value
        Next
    End Sub

    Public ReadOnly Property HasMappings As Boolean
        Get
            Return _idMap.Count > 0
        End Get
    End Property

    Public Sub Clear()
        ' Swaps back to the shared placeholder rather than emptying a dictionary in place.
        _idMap = EMPTY_MAP
    End Sub

    Public Sub New()
        Clear()
    End Sub
End Class
