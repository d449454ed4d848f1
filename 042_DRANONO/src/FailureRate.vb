Imports System.ComponentModel.DataAnnotations
Imports Common.Collections

''' <summary>
''' Pairs a rate with its units. Equals and GetHashCode need the same Rate and the same Units.
''' The =, &lt;, &gt; operators and CompareTo first convert the right side into the left side's
''' units. So 1 per hour = 1000000 per million hours, yet the two are not Equals.
''' </summary>
<Serializable>
Public Structure FailureRate
    Implements IEquatable(Of FailureRate)
    Implements IComparable(Of FailureRate)


#Region "Closed Types"

    ''' <summary>A failure rate is expressed in terms of a period of time.  These enumerators
    ''' characterize the units.  We don't currently support things like "failures / day" or
    ''' "failures / month," since those are not very useful adjectives without more detail.  For
    ''' example, 1 failure / day could mean 1 failure / 24 hours or 1 failure / 30 days.  If the
    ''' mis-inferred value is off by a factor of 2, the modeling error is large.</summary>
    Public Enum UnitsEnum As Byte
        ''' <summary>
        ''' CONVERSIONS is indexed by these values 0 to 3. Members must keep the same order as
        ''' the table rows and columns, and a new member needs a new row and column.
        ''' </summary>
        <Display(Name:="Failures / Hour")> FailuresPerHour
        <Display(Name:="Failures / Million Hours")> FailuresPerMillionHours
        <Display(Name:="Failures / Year")> FailuresPerYear
        <Display(Name:="Failures / Week")> FailuresPerWeek
    End Enum

#End Region


#Region "Conversions"

    ''' <summary>
    ''' With the default amount of 1 this returns the bare factor. From FailuresPerWeek into
    ''' FailuresPerYear it gives 52.142857 per year.
    ''' </summary>
    Public Shared Function Convert(from As UnitsEnum, into As UnitsEnum, Optional amount As Double = 1) As FailureRate
        If from = into Then Return New FailureRate(amount, into)
        Return New FailureRate(
            amount * CONVERSIONS(from)(into),
            into
        )
    End Function


    Public Function Convert(into As UnitsEnum) As FailureRate
        If _Units = into Then Return Me
        Return New FailureRate(
            InUnits(into),
            into
        )
    End Function

    Public Shared Function Convert(from As FailureRate, into As UnitsEnum) As FailureRate
        If from._Units = into Then Return from
        Return New FailureRate(
            from.Rate * CONVERSIONS(from._Units)(into),
            into
        )
    End Function

#End Region


    ''' <summary>
    ''' other is converted into this value's units before comparing, so 1 per hour compares
    ''' equal to 8760 per year.
    ''' </summary>
    Public Function CompareTo(other As FailureRate) As Integer Implements IComparable(Of FailureRate).CompareTo
        Return Rate.CompareTo(other.Rate * CONVERSIONS(other.Units)(Units))
    End Function

    ''' <summary>
    ''' The enum member name is tried first, with case ignored when ignoreCase is set. Display
    ''' names come next; they are compared with = and do not use ignoreCase. Enum.Parse also
    ''' accepts a numeric string.
    ''' </summary>
    Public Shared Function UnitsFromString(unitStr As String, Optional ignoreCase As Boolean = True) As UnitsEnum
        If String.IsNullOrEmpty(unitStr) Then Throw New ArgumentNullException("String argument to UnitsFromString cannot be null or empty.")
        Try
            'Try for a simple enumval parse (for the unit's enum name):
            Return CType([Enum].Parse(GetType(UnitsEnum), unitStr, ignoreCase), UnitsEnum)
        Catch eae As ArgumentException
            'try against the display names:
            For Each objVal As Object In [Enum].GetValues(GetType(UnitsEnum))
                Dim val As UnitsEnum = CType(objVal, UnitsEnum)
                Dim displayName As String = Common.Util.UtilFuncs.GetEnumDisplayValue(val, "Name")
                If displayName = unitStr Then
                    Return val
                End If
            Next
            Throw New ArgumentException("String argument """ & unitStr & """ does not identify a valid failure rate unit according to the supplied mapping.")
        End Try
    End Function

    ''' <summary>
    ''' Format is "&lt;number&gt; &lt;units&gt;". Everything before the first space is the
    ''' number and the rest is the units. "3.5 Failures / Year" gives 3.5 per year. Double.Parse
    ''' uses the current culture.
    ''' </summary>
    Public Shared Function Parse(str As String, Optional ignoreCase As Boolean = True) As FailureRate
        If str Is Nothing Then Throw New ArgumentNullException("The ""str"" argument to FailureRate.Parse cannot be a null string.")
        str = str.Trim()
        If str.Length = 0 Then Throw New ArgumentException("The ""str"" argument to FailureRate.Parse cannot be all whitespace or an empty string.")
        Dim firstSpace = str.IndexOf(" "c)
        If firstSpace = -1 Then Throw New ArgumentException("The ""str"" argument to FailureRate.Parse """ & str & """ cannot be broken into separate value and unit strings.  Note that the value segment can have no spaces.")
        Dim valStr As String = str.Substring(0, firstSpace).Trim()
        Dim val As Double = Double.Parse(valStr)
        Dim unitStr As String = str.Substring(firstSpace + 1).Trim()
        Return New FailureRate(val, UnitsFromString(unitStr, ignoreCase))
    End Function

    ''' <summary>
    ''' Same format as Parse, but returns False instead of throwing. into is assigned only on
    ''' success.
    ''' </summary>
    Public Shared Function TryParse(str As String, ByRef into As FailureRate, Optional ignoreCase As Boolean = True) As Boolean
        If str Is Nothing Then Return False
        str = str.Trim()
        If str.Length = 0 Then Return False
        Dim firstSpace = str.IndexOf(" "c)
        If firstSpace = -1 Then Return False
        Dim valStr As String = str.Substring(0, firstSpace).Trim()
        Dim val As Double = 0
        If Not Double.TryParse(valStr, val) Then Return False
        ' Any exception from the unit lookup becomes False.
        Try
            Dim unitStr As String = str.Substring(firstSpace + 1).Trim()
            into = New FailureRate(val, UnitsFromString(unitStr, ignoreCase))
        Catch
            Return False
        End Try
        Return True
    End Function

#Region "Instancing"

    ''' <summary>The value of the failure rate measurement (in the associated units).</summary>
    Public Property Rate As Double

    ''' <summary>The units in which the failure rate is expressed.</summary>
    Public Property Units As UnitsEnum


    ''' <remarks>
    ''' If set to a new value, the Rate will be converted to the new units immediately.
    ''' </remarks>
    <System.Text.Json.Serialization.JsonIgnore>
    Public WriteOnly Property UnitsScaled As UnitsEnum
        Set(value As UnitsEnum)
            ' Rate must be converted before Units changes, because InUnits reads the current
            ' Units. 2 per hour set to FailuresPerYear becomes 17520 per year.
            If value <> Units Then
                Rate = InUnits(value)
                Units = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Retrieve the rate value in the given units.
    ''' </summary>
    ''' <remarks>
    ''' This function does not change the rate or unit internal representation.
    ''' </remarks>
    Public Function InUnits(targetUnits As UnitsEnum) As Double
        If targetUnits = Me.Units Then Return Rate
        ' The row is the current units and the column the target. 2 per week into per hour is
        ' 2 * 0.005952 = 0.0119 per hour.
        Return Rate * CONVERSIONS(Me.Units)(targetUnits)
    End Function

    ''' <summary>
    ''' Exact match of both fields with no unit conversion, unlike the = operator.
    ''' </summary>
    Public Overloads Function Equals(other As FailureRate) As Boolean Implements System.IEquatable(Of DRANONO.FailureRate).Equals
        Return Me.Rate = other.Rate AndAlso Me.Units = other.Units
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same two fields that Equals compares.
        Return Common.Util.UtilFuncs.HashCombine(Rate, Units)
    End Function

    Public Overrides Function ToString() As String
        Return Rate & " " & Common.Util.UtilFuncs.GetEnumDisplayValue(Units, "Name")
    End Function

    Public Overloads Function ToString(format As String) As String
        Return Rate.ToString(format) & " " & Common.Util.UtilFuncs.GetEnumDisplayValue(Units, "Name")
    End Function

#End Region


#Region "Operators"

    ''' <summary>
    ''' The returned resulting rate is expressed in terms of fr1's units.
    ''' </summary>
    Public Shared Operator *(fr1 As FailureRate, fr2 As FailureRate) As FailureRate
        ' fr2 is converted into fr1's units first, so 2 per hour * 8760 per year is about 2 *
        ' 1 per hour.
        Return New FailureRate(
            fr1.Rate * (fr2.Rate * CONVERSIONS(fr2.Units)(fr1.Units)),
            fr1.Units
        )
    End Operator

    Public Shared Operator *(fr As FailureRate, d As Double) As FailureRate
        Return New FailureRate(fr.Rate * d, fr.Units)
    End Operator

    Public Shared Operator *(d As Double, fr As FailureRate) As FailureRate
        Return New FailureRate(fr.Rate * d, fr.Units)
    End Operator

    ''' <summary>
    ''' The returned resulting rate is expressed in terms of fr1's units.
    ''' </summary>
    Public Shared Operator +(fr1 As FailureRate, fr2 As FailureRate) As FailureRate
        Return New FailureRate(
            fr1.Rate + (fr2.Rate * CONVERSIONS(fr2.Units)(fr1.Units)),
            fr1.Units
        )
    End Operator

    ''' <summary>
    ''' The returned resulting rate is expressed in terms of fr1's units.
    ''' </summary>
    Public Shared Operator /(fr1 As FailureRate, fr2 As FailureRate) As FailureRate
        ' A zero fr2 gives Infinity or NaN under Double division, not an exception.
        Return New FailureRate(
            fr1.Rate / (fr2.Rate * CONVERSIONS(fr2.Units)(fr1.Units)),
            fr1.Units
        )
    End Operator

    Public Shared Operator /(fr As FailureRate, d As Double) As FailureRate
        Return New FailureRate(fr.Rate / d, fr.Units)
    End Operator

    Public Shared Operator =(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        ' Exact Double comparison after converting fr2, with no tolerance.
        Return fr1.Rate = fr2.InUnits(fr1.Units)
    End Operator

    Public Shared Operator <>(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        ' Built on =, so it converts units, unlike Not Equals.
        Return Not (fr1 = fr2)
    End Operator

    Public Shared Operator <(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        Return fr1.Rate < fr2.InUnits(fr1.Units)
    End Operator

    Public Shared Operator >(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        Return fr1.Rate > fr2.InUnits(fr1.Units)
    End Operator

    Public Shared Operator <=(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        Return fr1.Rate <= fr2.InUnits(fr1.Units)
    End Operator

    Public Shared Operator >=(fr1 As FailureRate, fr2 As FailureRate) As Boolean
        Return fr1.Rate >= fr2.InUnits(fr1.Units)
    End Operator

#End Region


#Region "Utils"

    ''' <summary>
    ''' With no map the enum member name is used. A map must hold an entry for the current
    ''' units.
    ''' </summary>
    Private Function PrettiedUnits(prettyUnits As IReadOnlyDictionary(Of UnitsEnum, String)) As String
        If prettyUnits Is Nothing Then
            Return _Units.ToString()
        Else
            Return prettyUnits(_Units)
        End If
    End Function

#End Region


#Region "Constructor Helpers"

    ''' <summary>
    ''' Row is the from units and column the into units, both in UnitsEnum order. A year is
    ''' taken as 8760 hours (365 days) and a week as 168 hours. So a year is 52.142857 weeks,
    ''' not 52.
    ''' </summary>
    Private Shared Function CreateConversions() As List(Of List(Of Double))
        Dim conversions As New List(Of List(Of Double))([Enum].GetValues(GetType(UnitsEnum)).Length)
        conversions.Add(New List(Of Double)(4) From {
            1,            ' per hour
            1000000,      ' per milion hours
            8760,         ' per year
            168           ' per week
        })
        conversions.Add(New List(Of Double)(4) From {
            0.000001,     ' per hour
            1,            ' per milion hours
            0.00876,      ' per year
            0.000168      ' per week
        })
        conversions.Add(New List(Of Double)(4) From {
            0.00011415525114155251, ' per hour
            114.15525114155251,     ' per milion hours
            1,                      ' per year
            0.01917808219178082      ' per week
        })
        conversions.Add(New List(Of Double)(4) From {
            0.005952380952380952,   ' per hour
            5952.380952380952,      ' per milion hours
            52.142857142857146,     ' per year
            1                       ' per week
        })
        Return conversions
    End Function

    <NonSerialized>
    Private Shared ReadOnly CONVERSIONS As List(Of List(Of Double)) = CreateConversions()

#End Region


#Region "Constructor"

    ''' <summary>
    ''' Note that the failure rate is initially set to "0", which mitigates the need for a
    ''' separate "NA"-like unset flag.
    ''' </summary>
    Public Sub New(frUnits As UnitsEnum)
        Rate = 0
        Units = frUnits
    End Sub

    Public Sub New(copy As FailureRate)
        Rate = copy.Rate
        Units = copy.Units
    End Sub

    ''' <summary>
    ''' Units default to FailuresPerHour.
    ''' </summary>
    Public Sub New(frRate As Double)
        Me.Rate = frRate
        Me.Units = UnitsEnum.FailuresPerHour
    End Sub

    Public Sub New(frRate As Double, frUnits As UnitsEnum)
        Me.Rate = frRate
        Me.Units = frUnits
    End Sub

#End Region


End Structure
