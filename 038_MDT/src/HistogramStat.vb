Imports Common.Util
Imports Common.Units.Managed

''' <summary>
''' A structure that stores histogram data, including the bin values and the
''' associated data values.
''' </summary>
<Serializable()>
Public Class HistogramStat

    ''' <summary>
    ''' List representing the histogram, in the form of a list of pairs of
    ''' (binVal,datVal).
    ''' </summary>
    Private ReadOnly _data As List(Of Pair(Of [Double], [Double]))

    Public Overridable Sub ConvertBinValues(ByVal fromUnit As Unit, ByVal toUnit As Unit, Optional ByVal decPrec As Integer = -1)
        For Each entry In _data
            ' Bins are not re-sorted afterwards, so the conversion must preserve their order.
            entry.First = UtilFuncs.ConvertValue(entry.First, fromUnit, toUnit, decPrec)
        Next
    End Sub

    Public Overridable Sub ConvertDataValues(ByVal fromUnit As Unit, ByVal toUnit As Unit, Optional ByVal decPrec As Integer = -1)
        For Each entry In _data
            entry.Second = UtilFuncs.ConvertValue(entry.Second, fromUnit, toUnit, decPrec)
        Next
    End Sub

    Public Overridable Sub ConvertAllValues(ByVal fromBinUnit As Unit, ByVal toBinUnit As Unit, ByVal fromDatUnit As Unit, ByVal toDatUnit As Unit, Optional ByVal binDecPrec As Integer = -1, Optional ByVal datDecPrec As Integer = -1)
        For Each entry In _data
            entry.First = UtilFuncs.ConvertValue(entry.First, fromBinUnit, toBinUnit, binDecPrec)
            entry.Second = UtilFuncs.ConvertValue(entry.Second, fromDatUnit, toDatUnit, datDecPrec)
        Next
    End Sub

    ''' <summary>
    ''' Retrieves the internal data list as an unmodifiable list.  If modification
    ''' is necessary, use the AddDataPoint() method.
    ''' </summary>
    ''' <value>An unmodifiable List of Pairs that contain the bin value followed by the
    ''' data value for that bin.</value>
    Public ReadOnly Property Data() As IReadOnlyList(Of Pair(Of Double, Double))
        Get
            ' Returns the internal list itself, not a copy, so later additions show through.
            Return Me._data
        End Get
    End Property

    ''' <summary>
    ''' Adds a data point to the histogram.  Note that the data point is added, and
    ''' the array of data points is then resorted if needed.
    ''' </summary>
    ''' <param name="binVal">The bin value associated with the data point.</param>
    ''' <param name="datVal">The data value associated with the data point.</param>
    Public Sub AddDataPoint(ByVal binVal As [Double], ByVal datVal As [Double])
        Dim count As Integer = _data.Count
        ' Relies on the list being sorted by bin value, so the last entry holds the largest bin.
        ' On an empty list Double.MinValue means no sort is run.
        Dim curMax As Double = If(count = 0, Double.MinValue, _data(count - 1).First)
        Me.AddLastNoSort(binVal, datVal)
        ' A bin equal to the current maximum keeps the order, so the sort only runs for strictly
        ' smaller bins.
        If (binVal < curMax) Then
            _data.Sort(PairFirstComparer(Of [Double], [Double]).INSTANCE_A)
        End If
    End Sub

    ''' <summary>
    ''' Adds a data point to the end of the histogram.  WARNING:  This method does not
    ''' verify that the data point is in sorted order!
    ''' </summary>
    Public Sub AddLastNoSort(ByVal binVal As [Double], ByVal datVal As [Double])
        ' Callers must append in ascending bin order, since AddDataPoint only compares against the
        ' last entry.
        _data.Add(Common.Util.UtilFuncs.MakePair(Of [Double], [Double])(binVal, datVal))
    End Sub

    ''' <summary>
    ''' Computes and returns the sum of the stat values for the histogram.
    ''' </summary>
    Public Function ComputeValueSum() As [Double]
        ' An empty histogram sums to zero.
        Return _data.Sum(Function(item) item.Second)
    End Function

    Public Sub ReserveBins(ByVal binCt As Integer)
        ' Capacity only grows here. A smaller request is ignored.
        If (_data.Capacity < binCt) Then
            _data.Capacity = binCt
        End If
    End Sub

#Region "Constructors"

    ''' <summary>
    ''' Creates a new HistogramStat object with an empty stat list.
    ''' </summary>
    Public Sub New()
        _data = New List(Of Pair(Of [Double], [Double]))(20)
    End Sub

    ''' <summary>
    ''' Copy constructor.
    ''' </summary>
    ''' <param name="copy">The HistogramStat to copy.</param>
    Public Sub New(ByVal copy As HistogramStat)
        ' The new list's later additions don't affect the source histogram.
        _data = New List(Of Pair(Of [Double], [Double]))(copy._data)
    End Sub


#End Region

End Class
