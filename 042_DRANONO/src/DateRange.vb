Imports Common.Exceptions
Imports Common.Util

Imports RENDAVAN

''' <summary>Extends the typical Common.Util.Range class with string parsing/formatting
''' methods and a Duration property.</summary>
<Serializable>
Public Class DateRange
  Inherits Range(Of Date)

#Region " Constants "

  <NonSerialized>
  Public Const DEFAULT_LAYOUT As String = "[{0}, {1}]"
  ''' <summary>
  ''' One millisecond, used both as the gap FixSplit makes and as the tolerance in IsAdjacent, so
  ''' the two stay in step.
  ''' </summary>
  <NonSerialized>
  Public Shared ReadOnly MARGIN As New TimeSpan(0, 0, 0, 0, 1)

#End Region

#Region " Construction "

  Public Sub New()
  End Sub


  Public Sub New(sd As Date, ed As Date)
    MyBase.New(sd, ed, False)
  End Sub

  Public Sub New(lower As Date, upper As Date, normal As Boolean)
    MyBase.New(lower, upper, normal)
  End Sub


  Public Sub New(copy As Pair(Of Date, Date))
    MyBase.New(copy)
  End Sub


  Public Sub New(copy As DatePair)
    Me.New(copy.StartDate, copy.EndDate)
  End Sub


  Public Sub New(copy As DateRange)
    MyBase.New(copy)
  End Sub


  Public Shared Function CreateFromPair(fromPair As Pair(Of Date, Date)) As DateRange
    Return New DateRange(fromPair.First, fromPair.Second, False)
  End Function


  Public Shared Function CreateFromRange(fromRng As Range(Of Date)) As DateRange
    Return New DateRange(fromRng.Lower, fromRng.Upper, True)
  End Function


  Public Function CopyFromPair(fromPair As Pair(Of Date, Date)) As DateRange
    SetLowerAndUpper(fromPair.First, fromPair.Second, False) : Return Me
  End Function


  Public Function CopyFromRange(fromRng As DateRange) As DateRange
    MyBase.CopyFromRange(Of Date)(fromRng) : Return Me
  End Function


  Public Function CopyFromRange(fromRng As DatePair) As DateRange
    SetLowerAndUpper(fromRng.StartDate, fromRng.EndDate, False) : Return Me
  End Function

#End Region

#Region " Properties "

  ''' <summary>Returns the duration of the range.</summary>
  Public ReadOnly Property Duration As TimeSpan
    Get
      Return Upper - Lower
    End Get
  End Property

#End Region

#Region " Methods "

  ''' <summary>Returns True if the two DateRanges are adjacent.</summary>
  Public Function IsAdjacent(r As DateRange) As Boolean
    ' Adjacent means a gap greater than zero and at most MARGIN, in either order; ranges that
    ' touch or overlap are not adjacent. This matches the gap FixSplit leaves between pieces.
    Return ((Upper < r.Lower) AndAlso (r.Lower - Upper <= MARGIN)) OrElse ((r.Upper < Lower) AndAlso (Lower - r.Upper <= MARGIN))
  End Function


  ''' <summary>I've modified this function to work better with Dates.  In particular,
  ''' ensures that no result ranges overlap.</summary>
  Public Overloads Function Split(at As Date) As DateRange()
    Return FixSplit(MyBase.Split(at))
  End Function


  ''' <summary>Returns the combined starting and ending date.</summary>
  Public Overrides Function ToString() As String
    ' The short date format drops the time of day, so parsing this text back loses it, including
    ' the MARGIN that FixSplit took off.
    Return ToString("d", "d", DEFAULT_LAYOUT)
  End Function


  ''' <summary>Overload for single date format.</summary>
  Public Overloads Function ToString(dtFormat As String) As String
    Return ToString(dtFormat, dtFormat, DEFAULT_LAYOUT)
  End Function


  ''' <summary>Outputs the range as [LDT, UDT].</summary>
  Public Overloads Function ToString(ldtFormat As String, udtFormat As String) As String
    Return ToString(ldtFormat, udtFormat, DEFAULT_LAYOUT)
  End Function


  ''' <summary>Outputs a DateRange according to the provided layout string.</summary>
  Public Overloads Function ToString(ldtFormat As String, udtFormat As String, layout As String) As String
    Return String.Format(layout, Lower.ToString(ldtFormat), Upper.ToString(udtFormat))
  End Function


  ''' <summary>Parses the given string and constructs a DateRange out of it.</summary>
  Public Shared Function Parse(from As String) As DateRange
    ' Expects the DEFAULT_LAYOUT shape of one opening character, a comma and one closing
    ' character. Without a comma IndexOf returns -1 and Substring throws; a date text holding a
    ' comma splits in the wrong place.
    Dim comma = from.IndexOf(","c)
    Dim ldt = from.Substring(1, comma - 1)
    ' For "[a, b]" the length is 6 and the comma is at 2, so this takes 2 characters from index
    ' 3, giving " b"; Date.Parse accepts the leading space.
    Dim udt = from.Substring(comma + 1, from.Length - comma - 2)

    Return New DateRange(Date.Parse(ldt), Date.Parse(udt), False)
  End Function


  ''' <summary>Overridden to fix collisions.</summary>
  Public Overloads Function SplitCreate(at As Date) As DateRange()
    Return FixSplit(MyBase.SplitCreate(at))
  End Function


  ''' <summary>Overridden to fix collisions.</summary>
  Public Overloads Function SplitCreate(r As DateRange) As DateRange()
    Return SplitCreate(CType(r, Range(Of Date)))
  End Function


  ''' <summary>
  ''' Splits the span from the least to the greatest of this range's and <paramref name="r"/>'s
  ''' bounds at each of those bounds (fixed so that the pieces do not collide).
  ''' </summary>
  Public Overloads Function SplitCreate(r As Range(Of Date)) As DateRange()
    Return FixSplit(SplitAtAll(New Date() {Lower, Upper, r.Lower, r.Upper}))
  End Function


  ''' <summary>Overridden to fix collisions.</summary>
  Public Overloads Function Split(r As DateRange) As DateRange()
    Return Split(CType(r, Range(Of Date)))
  End Function


  ''' <summary>
  ''' Splits this range at those bounds of <paramref name="r"/> that lie inside it (fixed so that
  ''' the pieces do not collide).
  ''' </summary>
  Public Overloads Function Split(r As Range(Of Date)) As DateRange()
    Dim pts As New List(Of Date) From {Lower, Upper}
    If Contains(r.Lower) Then pts.Add(r.Lower)
    If Contains(r.Upper) Then pts.Add(r.Upper)
    Return FixSplit(SplitAtAll(pts))
  End Function


  ''' <summary>The ranges between consecutive distinct points of <paramref name="pts"/>, in order (this range when there is only one point).</summary>
  Private Function SplitAtAll(pts As IEnumerable(Of Date)) As Range(Of Date)()
    Dim sorted As List(Of Date) = pts.Distinct().OrderBy(Function(d) d).ToList()
    If sorted.Count < 2 Then Return New Range(Of Date)() {Me}
    Dim res(sorted.Count - 2) As Range(Of Date)
    For i As Integer = 0 To sorted.Count - 2
      res(i) = New Range(Of Date)(sorted(i), sorted(i + 1))
    Next
    Return res
  End Function


  ''' <summary>True if <paramref name="r"/> lies wholly within this range.</summary>
  Public Overloads Function Contains(r As Range(Of Date)) As Boolean
    Return Lower <= r.Lower AndAlso r.Upper <= Upper
  End Function


  ''' <summary>True if the lower bound of <paramref name="r"/> lies in this range.</summary>
  Public Function OverlapsLow(r As Range(Of Date)) As Boolean
    Return Contains(r.Lower)
  End Function


  ''' <summary>True if the lower bound of this range lies in <paramref name="r"/>.</summary>
  Public Function OverlapsHigh(r As Range(Of Date)) As Boolean
    Return r.Contains(Lower)
  End Function


  ''' <summary>True if this range and <paramref name="r"/> share any point.</summary>
  Public Function Intersects(r As Range(Of Date)) As Boolean
    Return OverlapsLow(r) OrElse OverlapsHigh(r)
  End Function


  ''' <summary>Fixes date ranges returned from the base Split function such that
  ''' they don't overlap.</summary>
  Protected Function FixSplit([base] As Range(Of Date)()) As DateRange()
    ' Splits create the following ranges... [lower, at), [at, ...)
    ' We convert these into... [lower, at - margin), [at, ...) so that there are
    '                          no collisions most of the time
    Dim result As DateRange() = New DateRange([base].Length - 1) {}
    Dim idx As Integer = 0
    For Each r In [base]
      ' Every piece but the last loses MARGIN at its upper end. Example: [0:00, 5:00) and
      ' [5:00, 9:00) become [0:00, 4:59:59.999] and [5:00, 9:00].
      result(idx) = New DateRange(r.Lower, If(idx < [base].Length - 1, r.Upper - MARGIN, r.Upper), True)
      idx += 1
    Next
    Return result
  End Function

#End Region
End Class
