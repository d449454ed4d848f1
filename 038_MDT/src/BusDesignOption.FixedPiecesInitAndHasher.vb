' Filters specification dictionaries for FixedPieces, builds its shared empty instance, and
' supplies an integer-list comparer so hashed collections can key on list contents.
Imports MDT.BusDesignOptionUtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Identified
Imports Common.Serialization
Imports Common.Util.UtilFuncs

Imports DMS = MDT.DataManagement.ServerSideUtils


Partial Public Class BusDesignOption
    Inherits BusEntity

    Partial Public Class FixedPieces

        Private Shared Function GetItems(Of ItemT As IUniquelyIdentified, SpecT As Specification)(ByVal fromDict As IReadOnlyDictionary(Of ItemT, SpecT),
                                                                                                 ByVal nonNullOnly As Boolean) As IReadOnlyDictionary(Of ItemT, SpecT)
            ' When nonNullOnly is false, the caller gets fromDict itself, not a filtered copy.
            If nonNullOnly Then
                ' The source count serves as capacity because filtering only removes entries.
                Dim resultUID As New UIDDictionary(Of ItemT, SpecT)(fromDict.Count)

                For Each kvp As KeyValuePair(Of ItemT, SpecT) In fromDict
                    If Not kvp.Value.IsNull Then resultUID.Add(kvp.Key, kvp.Value)
                Next

                Return resultUID
            Else
                Return fromDict
            End If
        End Function

        ''' <summary>
        ''' EMPTY gets an empty LoadSections collection, so callers can iterate it without a null
        ''' check.
        ''' </summary>
        Shared Sub New()
            EMPTY = New FixedPieces()
            EMPTY.LoadSections = New UIDKeyedCollection(Of ILoadSection)()
        End Sub
    End Class

    Private Enum ERRS
        DUPLICATE_BUS_NAME
        UNOWNED
    End Enum

    Private Class MyListHasher : Implements IEqualityComparer(Of IList(Of Integer))

        Public Overloads Function Equals(x As IList(Of Integer), y As IList(Of Integer)) As Boolean Implements IEqualityComparer(Of IList(Of Integer)).Equals
            Return ItemListEquality(x, y, Nothing)
        End Function

        Public Overloads Function GetHashCode(obj As IList(Of Integer)) As Integer Implements IEqualityComparer(Of IList(Of Integer)).GetHashCode
            ' Null and empty lists both hash to -1.
            If IsNullOrEmpty(obj) Then Return -1

            ' Seeding with the first element makes a one-item list hash to its value, so [7] gives
            ' 7. Each later item is folded in with HashCombine, so item order affects the result.
            Dim result As Integer = obj(0)

            For i As Integer = 1 To obj.Count - 1
                result = HashCombine(result, obj(i))
            Next

            Return result
        End Function

    End Class

End Class
