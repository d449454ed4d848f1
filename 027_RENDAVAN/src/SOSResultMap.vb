''' <summary>
''' Represents a System of Systems (SOS)-level result map.
''' </summary>
<Serializable>
Public Class SOSResultMap
    Inherits ResultMap

    ''' <summary>
    ''' Shared, permanently empty placeholders. A map with no model or echelon results points at one
    ''' of these instead of holding Nothing, so lookups, enumeration and Clear work without null
    ''' checks. The Reset methods never add into them; they swap in a new collection first.
    ''' </summary>
    <NonSerialized>
    Private Shared ReadOnly EMPTY_MOD_RESULTS As New ModelResultMapKeyedCollection
    <NonSerialized>
    Private Shared ReadOnly EMPTY_ECH_RESULTS As New EchelonResultMapKeyedCollection

    Private _sos As String
    Private _modelResults As KeyedCollection(Of String, ModelResultMap)
    Private _echelonResults As KeyedCollection(Of String, EchelonResultMap)
    ''' <summary>
    ''' Ownership flags. A flag is True only when ResetModelResults or ResetEchelonResults built the
    ''' collection itself, which means it may be cleared and refilled in place. It is False for
    ''' collections adopted from a caller. The flags are not serialized, so after deserialization
    ''' they read False and the next ICollection reset builds a fresh collection.
    ''' </summary>
    <NonSerialized>
    Private _ownsModelResults As Boolean
    <NonSerialized>
    Private _ownsEchelonResults As Boolean

    ''' <summary>
    ''' Gets the name of the SOS.
    ''' </summary>
    Public Property SystemOfSystems As String
        Get
            Return Me._sos
        End Get
        Protected Friend Set(value As String)
            Me._sos = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the results for the specified model.
    ''' </summary>
    Default Public ReadOnly Property ModelResultMap(ofModel As String) As ModelResultMap
        Get
            ' A model with no entry returns the preset Nothing rather than raising an error.
            Dim result As ModelResultMap = Nothing
            Me._modelResults.TryGetItem(ofModel, result)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the results for each model.
    ''' </summary>
    Public ReadOnly Property ModelResultMaps As ReadOnlyKeyedCollection(Of String, ModelResultMap)
        Get
            ' A new wrapper is built on every call, around whatever collection the field holds at
            ' that moment.
            Return New ReadOnlyKeyedCollection(Of String, ModelResultMap)(Me._modelResults)
        End Get
    End Property

    ''' <summary>
    ''' Gets the results for the specified echelon.
    ''' </summary>
    Public ReadOnly Property EchelonResultMap(ofEchelon As String) As EchelonResultMap
        Get
            Dim result As EchelonResultMap = Nothing
            Me._echelonResults.TryGetItem(ofEchelon, result)
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Gets the results for each echelon.
    ''' </summary>
    Public ReadOnly Property EchelonResultMaps As ReadOnlyKeyedCollection(Of String, EchelonResultMap)
        Get
            Return New ReadOnlyKeyedCollection(Of String, EchelonResultMap)(Me._echelonResults)
        End Get
    End Property

    ''' <summary>
    ''' The base state is cleared first, then the name. Each result map is reset before the
    ''' collections are emptied, so other holders of those map objects see them cleared too. If a
    ''' collection was adopted from a caller, the caller's own collection object is the one emptied
    ''' here.
    ''' </summary>
    Protected Friend Overrides Sub Clear()
        MyBase.Clear()

        Me._sos = String.Empty

        For Each modelResult As ModelResultMap In Me._modelResults
            modelResult.Clear()
        Next

        For Each ech As EchelonResultMap In Me._echelonResults
            ech.Clear()
        Next

        Me._modelResults.Clear()
        Me._echelonResults.Clear()
    End Sub

    ''' <summary>
    ''' There are three paths. Nothing or an empty input selects the placeholder. A keyed collection
    ''' is adopted by reference. Any other collection is copied into a collection this map owns.
    ''' Example: with the placeholder in place, a List of 2 maps creates a new owned collection
    ''' holding 2. A later List of 3 clears that owned collection and refills it with 3.
    ''' </summary>
    Protected Friend Sub ResetModelResults(modResults As ICollection(Of ModelResultMap))
        If modResults Is Nothing OrElse modResults.Count = 0 Then
            Me._modelResults = EMPTY_MOD_RESULTS
        Else
            ' A keyed collection passed through this ICollection overload is adopted the same way
            ' the keyed overload would adopt it, so it is not copied.
            Dim modResultKeyed = TryCast(modResults, KeyedCollection(Of String, ModelResultMap))

            If modResultKeyed IsNot Nothing Then
                Me._modelResults = modResultKeyed
                Me._ownsModelResults = False
            Else
                ' Here the field may be Nothing (first call from a constructor), the shared
                ' placeholder or a caller's adopted collection. A fresh collection is needed so
                ' neither of those changes; otherwise the collection this map created is reused after clearing.
                If Me._modelResults Is Nothing OrElse Me._modelResults Is EMPTY_MOD_RESULTS OrElse Not Me._ownsModelResults Then
                    Me._modelResults = New ModelResultMapKeyedCollection
                    Me._ownsModelResults = True
                Else
                    Me._modelResults.Clear()
                End If

                For Each modResult As ModelResultMap In modResults
                    Me._modelResults.Add(modResult)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' This overload never copies. A non-empty collection becomes the live store, so the caller's
    ''' later changes to it show through this map.
    ''' </summary>
    Protected Friend Sub ResetModelResults(results As KeyedCollection(Of String, ModelResultMap))
        Me._modelResults = If(results Is Nothing OrElse results.Count = 0, EMPTY_MOD_RESULTS, results)
        Me._ownsModelResults = False
    End Sub

    Protected Friend Sub ResetEchelonResults(modResults As ICollection(Of EchelonResultMap))
        If modResults Is Nothing OrElse modResults.Count = 0 Then
            Me._echelonResults = EMPTY_ECH_RESULTS
        Else
            Dim modResultKeyed = TryCast(modResults, KeyedCollection(Of String, EchelonResultMap))

            If modResultKeyed IsNot Nothing Then
                Me._echelonResults = modResultKeyed
                Me._ownsEchelonResults = False
            Else
                ' This mirrors the model branch. A fresh collection is built unless this map
                ' already owns the current one.
                If Me._echelonResults Is Nothing OrElse Me._echelonResults Is EMPTY_ECH_RESULTS OrElse Not Me._ownsEchelonResults Then
                    Me._echelonResults = New EchelonResultMapKeyedCollection
                    Me._ownsEchelonResults = True
                Else
                    Me._echelonResults.Clear()
                End If

                For Each modResult As EchelonResultMap In modResults
                    Me._echelonResults.Add(modResult)
                Next
            End If
        End If
    End Sub

    Protected Friend Sub ResetEchelonResults(results As KeyedCollection(Of String, EchelonResultMap))
        Me._echelonResults = If(results Is Nothing OrElse results.Count = 0, EMPTY_ECH_RESULTS, results)
        Me._ownsEchelonResults = False
    End Sub

    ''' <summary>
    ''' The base is built first, then the name and both result sets. The fields are still Nothing
    ''' here, so a non-keyed, non-empty input takes the fresh-collection branch.
    ''' </summary>
    Public Sub New(sos As String, resps As ICollection(Of Response), modResults As ICollection(Of ModelResultMap), echResults As ICollection(Of EchelonResultMap), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._sos = sos
        Me.ResetModelResults(modResults)
        Me.ResetEchelonResults(echResults)
    End Sub

    ''' <summary>
    ''' Overload resolution picks the keyed Reset overloads here, so the caller's collections are
    ''' adopted rather than copied.
    ''' </summary>
    Public Sub New(sos As String, resps As KeyedCollection(Of String, Response), modResults As KeyedCollection(Of String, ModelResultMap), echResults As KeyedCollection(Of String, EchelonResultMap), Optional annotations As String = Nothing)
        MyBase.New(resps, annotations)
        Me._sos = sos
        Me.ResetModelResults(modResults)
        Me.ResetEchelonResults(echResults)
    End Sub
End Class
