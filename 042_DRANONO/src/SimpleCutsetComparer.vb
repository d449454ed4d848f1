' Orders and compares simple cutsets by term GUID, then by term count; the instance members hand
' off to shared versions that can be used without an instance.
Imports Common.Identified

Public Class SimpleCutsetComparer
  Implements IComparer(Of SimpleCutset)
  Implements IEqualityComparer(Of SimpleCutset)

  Public Function Compare(x As SimpleCutset, y As SimpleCutset) As Integer Implements IComparer(Of SimpleCutset).Compare
    ' If either side has no term, the pair counts as a tie, so a termless cutset sorts equal to
    ' every other.
    If x.Term Is Nothing OrElse y.Term Is Nothing Then Return 0
    Dim c = x.Term.GUID.CompareTo(y.Term.GUID)

    If c <> 0 Then Return c
    ' With the same GUID, the lower count sorts first; counts 1 and 2 give a negative result.
    Return x.TermCount.CompareTo(y.TermCount)

  End Function

  Public Overloads Function Equals(x As SimpleCutset, y As SimpleCutset) As Boolean Implements IEqualityComparer(Of SimpleCutset).Equals
    Return SharedEquals(x, y)
  End Function
  Public Shared Function SharedEquals(x As SimpleCutset, y As SimpleCutset) As Boolean
    ' Two termless cutsets are equal only when their counts match.
    If x.TermCount <> y.TermCount Then Return False
    If x.Term Is Nothing AndAlso y.Term Is Nothing Then Return True
    If x.Term Is Nothing OrElse y.Term Is Nothing Then Return False

    Return x.Term.GUIDEquals(y.Term)
  End Function

  Public Overloads Function GetHashCode(obj As SimpleCutset) As Integer Implements IEqualityComparer(Of SimpleCutset).GetHashCode
    Return SharedGetHashCode(obj)
  End Function
  Public Shared Function SharedGetHashCode(obj As SimpleCutset) As Integer
    Return obj.GetHashCode()
  End Function
End Class
