Imports Common.Collections
Imports Common.Identified

''' <summary>Sorting helper for <see cref="CompoundCutset"/> objects.</summary>
Public NotInheritable Class CompoundCutsetComparerHelper

   'NOTE: CompoundCutset needs both parts of the typed-code vs name-based addition
   ' So we provide all 3 subroutines here to make sure this sorting and equality
   ' comparison is consistent between the two sets of routines!
   Public Shared Function Compare(x As CompoundCutset, y As CompoundCutset) As Integer
      ' Cutsets order first by number of distinct terms, then term by term in enumeration order by
      ' GUID and per-term count.
      Dim tct As Integer = x.Terms.Count.CompareTo(y.Terms.Count)
      If tct <> 0 Then Return tct

      If x.Terms.Count = 0 Then Return 0

      ' Equal term counts keep both enumerators in step, so y's enumerator can advance alongside
      ' the For Each over x.
      Dim ye = CType(y.Terms, IEnumerable(Of IEquationTerm)).GetEnumerator()  'Works because termcounts are the same!
      ye.MoveNext()

      For Each te In x.Terms
         Dim iuid = te.GUID.CompareTo(ye.Current.GUID)
         If iuid <> 0 Then
            Return iuid
         End If

         ' The GUIDs already match here, so te names the same term in both cutsets.
         Dim ict = x.TermCount(te).CompareTo(y.TermCount(te))
         If ict <> 0 Then
            Return ict
         End If

         ye.MoveNext()  'Should be in sync with x
      Next

      Return 0  'If reach here, all the ids, counts and orders are equal!
   End Function
   Public Shared Function Equals(x As CompoundCutset, y As CompoundCutset) As Boolean
      If Object.ReferenceEquals(x, y) Then Return True
      If Not x.Terms.Count = y.Terms.Count Then Return False
      ' Matches on term identity first, then on per-term counts.
      If Not ItemListEquality(x.Terms, y.Terms, UniquelyIdentifiedComparer(Of IEquationTerm).INSTANCE) Then Return False
      For Each te In x.Terms
         If x.TermCount(te) <> y.TermCount(te) Then Return False
      Next
      Return True
   End Function
   Public Shared Function GetHashCode(obj As CompoundCutset) As Integer
      ' The hash comes from the BasicStringAndUniquelyIdentified base.
      Return CType(obj, BasicStringAndUniquelyIdentified).GetHashCode
   End Function


#Region "Private constructor to disable construction"
   Private Sub New()
   End Sub
#End Region

End Class
