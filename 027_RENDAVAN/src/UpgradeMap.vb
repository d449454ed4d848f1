Imports System.Collections.ObjectModel

''' <summary>
''' Base for maps holding a time frame, per-option upgrade maps keyed by option name, and requested
''' responses keyed by name.
''' </summary>
<Serializable()> _
Public MustInherit Class UpgradeMap

    ''' <summary>
    ''' Shared empty sentinels. Mutating methods check for them by reference and swap in a new
    ''' collection first, so the shared instance is never written to.
    ''' </summary>
    <NonSerialized()> _
    Private Shared ReadOnly EMPTY_OPTION_MAP As New OptUpgKeyedCol()

    <NonSerialized()>
    Private Shared ReadOnly EMPTY_RESPONSES_MAP As New ReqRespKeyedCol()

    ' Purpose: gets the OptionUpgradeMap that has the given option name
    Default Public ReadOnly Property OptionUpgradeMap(ByVal ofOption As String) As OptionUpgradeMap
        Get
            Dim toRet As OptionUpgradeMap = Nothing
            _optionUpgrades.TryGetItem(ofOption, toRet)
            Return toRet
        End Get
    End Property

    ' Purpose: gets the option upgrade map at the given index in the internal list
    Default Public ReadOnly Property OptionUpgradeMap(ByVal index As Integer) As OptionUpgradeMap
        Get
            Return _optionUpgrades(index)
        End Get
    End Property

    ' Purpose: gets a sorted collection of the option upgrades, sorted according to the default alphanumeric string comparer
    Public ReadOnly Property OptionUpgradeMaps() As ReadOnlyKeyedCollection(Of String, OptionUpgradeMap)
        Get
            Return New ReadOnlyKeyedCollection(Of String, OptionUpgradeMap)(_optionUpgrades)
        End Get
    End Property

    ' Purpose: gets a sorted collection of the requested responses, sorted according to the default alphanumeric string comparer
    Public ReadOnly Property DesiredResponses() As ReadOnlyKeyedCollection(Of String, RequestedResponse)
        Get
            Return New ReadOnlyKeyedCollection(Of String, RequestedResponse)(_desiredResps)
        End Get
    End Property

    ' Purpose: property for entering/leaving the time frame
    Private _tfi As TimeframeInformation
    Public Property TimeframeInformation() As TimeframeInformation
        Get
            Return _tfi
        End Get
        Protected Friend Set(ByVal value As TimeframeInformation)
            _tfi = value
        End Set
    End Property
    ' Purpose: creates a new collection that maps numbers to date ranges within the time frame
    ' Note: will generally need to be transformed after retrieval
    Public Function GetNewResponseDictionary(Optional ByVal defaultValue As Double = Nothing) As IDictionary(Of DatePair, Double)
        Return GetNewResponseDictionary(_tfi, defaultValue)
    End Function

    ' Purpose: creates a new collection that maps numbers to date ranges within the time frame
    ' Note: will generally need to be transformed after retrieval
    Public Shared Function GetNewResponseDictionary(ByVal tfi As TimeframeInformation, Optional ByVal defaultValue As Double = Nothing) As IDictionary(Of DatePair, Double)
        If tfi Is Nothing Then Throw New ArgumentNullException("The time frame information argument to the GetNewResponseDictionary method of the UpgradeMap cannot be a null reference.")
        ' One entry per period, each set to defaultValue, which is 0.0 when omitted. A single
        ' period uses SingleItemDatePairDictionary; zero periods give an empty Dictionary.
        Dim ranges As DatePair() = tfi.EnumerateTimeframe()
        If ranges.Length = 1 Then
            Return New SingleItemDatePairDictionary(Of Double)(ranges(0), defaultValue)
        Else
            Dim toRet As New Dictionary(Of DatePair, Double)(ranges.Length)
            For Each rng As DatePair In ranges
                toRet.Add(rng, defaultValue)
            Next rng
            Return toRet
        End If
    End Function

    ' Purpose: converts a time period-based collection into a cumulative, date-based collection
    Public Function CreateCumulativeResponseDictionary(ByVal fromPeriod As IDictionary(Of DatePair, Double)) As IDictionary(Of DatePair, Double)
        Return CreateCumulativeResponseDictionary(fromPeriod, _tfi)
    End Function

    ' Purpose: converts a time period-based collection into a cumulative, date-based collection
    Public Shared Function CreateCumulativeResponseDictionary(ByVal fromPeriod As IDictionary(Of DatePair, Double), ByVal tfi As TimeframeInformation) As IDictionary(Of DatePair, Double)
        If fromPeriod Is Nothing Then Throw New ArgumentNullException("The fromPeriod argument to the CreateCumulativeResponseDictionary method of the UpgradeMap cannot be a null reference.")
        If tfi Is Nothing Then Throw New ArgumentNullException("The time frame information argument to the CreateCumulativeResponseDictionary method of the UpgradeMap cannot be a null reference.")
        Dim toRet As IDictionary(Of DatePair, Double) = GetNewResponseDictionary(tfi, 0.0)
        Dim summer As Double = 0.0
        ' Running total in period order. Example: per-period values 2, 3 and 5 become 2, 5 and 10.
        ' Keys of fromPeriod outside the time frame are ignored.
        For Each dateRange As DatePair In tfi.EnumerateTimeframe
            ' fromPeriod must hold every period of tfi as a key; a Dictionary throws
            ' KeyNotFoundException for a missing one.
            summer += fromPeriod(dateRange)
            toRet(dateRange) = summer
        Next dateRange
        Return toRet
    End Function

    ' Purpose: gets a list of each time period that is uninterrupted by ETK upgrades, with each key telling the start of the time period and the value pointing to all of the ETK continuations, in order
    Public Function GroupTimePeriods() As SortedList(Of DatePair, DatePair())
        ' Groups periods whose Suboption matches for every option upgrade. Each key is the first
        ' period of a group, and its value lists every later matching period in order, including
        ' those after a differing period. Example: suboptions A, A, B, A give {p0: [p1, p3], p2:
        ' []}. With no option upgrades, every later period joins the first group.
        Dim timePeriods As DatePair() = _tfi.EnumerateTimeframe()
        Dim toRet As New SortedList(Of DatePair, DatePair())(timePeriods.Length, DatePair.Comparer.INSTANCE)
        If timePeriods.Length = 1 Then
            ' A single period gets an empty continuation array (upper bound -1).
            toRet.Add(timePeriods(0), New DatePair(-1) {})
            Return toRet
        ElseIf timePeriods.Length < 1 Then
            Return toRet
        Else
            Dim alreadySeen As New HashSet(Of DatePair)()
            For i As Integer = 0 To timePeriods.Length - 1
                Dim startDate As DatePair = timePeriods(i)
                If alreadySeen.Contains(startDate) Then
                    Continue For
                End If
                ' Counts only the unbroken run of matches right after i, so the outer loop can
                ' skip it; later matches are skipped through alreadySeen.
                Dim nxtContGuess As Integer = i + 1
                Dim canContinueGuess As Boolean = True
                Dim nonETKVarContinuations As New List(Of DatePair)(timePeriods.Length - i - 1)
                For j As Integer = i + 1 To timePeriods.Length - 1
                    Dim contDate As DatePair = timePeriods(j)
                    If alreadySeen.Contains(contDate) Then
                        canContinueGuess = False
                        Continue For
                    End If
                    Dim isSameOption As Boolean = True
                    For Each optUpg As OptionUpgradeMap In _optionUpgrades
                        If optUpg(contDate).Suboption <> optUpg(startDate).Suboption Then
                            isSameOption = False
                            Exit For
                        End If
                    Next optUpg
                    If isSameOption Then
                        If canContinueGuess Then
                            nxtContGuess += 1
                        End If
                        nonETKVarContinuations.Add(contDate)
                        alreadySeen.Add(contDate)
                    ElseIf canContinueGuess Then
                        canContinueGuess = False
                    End If
                Next j
                toRet.Add(startDate, nonETKVarContinuations.ToArray())
                ' With Next adding one, i resumes at the first period after that run.
                i = nxtContGuess - 1
            Next i
            Return toRet
        End If
    End Function

#Region "SERIALIZE"

    <Serializable()> _
    Private Class OptUpgKeyedCol
        Inherits KeyedCollection(Of String, OptionUpgradeMap)
        Protected Overrides Function GetKeyForItem(ByVal item As OptionUpgradeMap) As String
            Return item.Option
        End Function
        ''' <summary>
        ''' Clone(False) returns an empty collection of the same kind, which the copy constructor
        ''' fills so keys still come from GetKeyForItem.
        ''' </summary>
        Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As KeyedCollection(Of String, OptionUpgradeMap)
            If Not withContents Then
                Return New OptUpgKeyedCol()
            Else
                Return New OptUpgKeyedCol(Me)
            End If
        End Function
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal copy As KeyedCollection(Of String, OptionUpgradeMap))
            MyBase.New(copy)
        End Sub
    End Class

    <Serializable()> _
    Private Class VarUpgKeyedCol
        Inherits KeyedCollection(Of String, VariableUpgradeMap)
        Protected Overrides Function GetKeyForItem(ByVal item As VariableUpgradeMap) As String
            Return item.Variable
        End Function
        Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As KeyedCollection(Of String, VariableUpgradeMap)
            If Not withContents Then
                Return New VarUpgKeyedCol()
            Else
                Return New VarUpgKeyedCol(Me)
            End If
        End Function
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal copy As KeyedCollection(Of String, VariableUpgradeMap))
            MyBase.New(copy)
        End Sub
    End Class

    <Serializable()> _
    Private Class ReqRespKeyedCol
        Inherits KeyedCollection(Of String, RequestedResponse)
        Protected Overrides Function GetKeyForItem(ByVal item As RequestedResponse) As String
            Return item.Name
        End Function
        Public Overrides Function Clone(Optional ByVal withContents As Boolean = True) As KeyedCollection(Of String, RequestedResponse)
            If Not withContents Then
                Return New ReqRespKeyedCol()
            Else
                Return New ReqRespKeyedCol(Me)
            End If
        End Function
        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal copy As KeyedCollection(Of String, RequestedResponse))
            MyBase.New(copy)
        End Sub
    End Class

#End Region

#Region "MUTATIONS"

    ' Purpose: deletes the content of this collection, to be called before unbinding children
    Protected Friend Overridable Sub Clear()
        ' Swaps in the shared sentinels rather than clearing, so collections handed out earlier
        ' keep their contents.
        _tfi = Nothing
        _optionUpgrades = EMPTY_OPTION_MAP
        _desiredResps = EMPTY_RESPONSES_MAP
    End Sub

    ' Purpose: replaces the entire collection of option upgrades for this collection
    Protected Friend Sub ResetOptionUpgrades(ByVal optUpgrades As KeyedCollection(Of String, OptionUpgradeMap))
        ' The given collection is kept by reference, not copied; Nothing maps to the empty
        ' sentinel.
        _optionUpgrades = If(optUpgrades, EMPTY_OPTION_MAP)
    End Sub

    ' Purpose: replaces an existing option upgrade. If the option upgrade doesn't exist already, it will be added
    Protected Friend Sub ResetOptionUpgrade(ByVal oum As OptionUpgradeMap)
        If _optionUpgrades Is EMPTY_OPTION_MAP Then
            _optionUpgrades = New OptUpgKeyedCol()
        End If
        ' Removing the same key first makes this a replacement when the option is already present.
        _optionUpgrades.Remove(oum.Option)
        _optionUpgrades.Add(oum)

    End Sub

    ' Purpose: gets the internal collection of option upgrades
    Protected ReadOnly Property OptionUpgrades() As KeyedCollection(Of String, OptionUpgradeMap)
        Get
            ' Live collection, not a read-only view; it may be the shared empty sentinel.
            Return _optionUpgrades
        End Get
    End Property

    ' Purpose: replaces the entire collection of responses for this collection
    Protected Friend Sub ResetRequestedResponses(ByVal desResps As KeyedCollection(Of String, RequestedResponse))
        _desiredResps = If(desResps, EMPTY_RESPONSES_MAP)
    End Sub

    ' Purpose: replaces an existing requested response. If the response doesn't exist already, it will be added
    Protected Friend Sub ResetRequestedResponse(ByVal respName As String, ByVal resp As RequestedResponse)
        If _desiredResps Is EMPTY_RESPONSES_MAP Then
            _desiredResps = New ReqRespKeyedCol()
        End If
        ' Removes the entry keyed by respName but adds resp under the key the collection derives
        ' from it, so the two keys can differ.
        _desiredResps.Remove(respName)
        _desiredResps.Add(resp)
    End Sub

#End Region

    ' Purpose: Initializes the upgrade map to the time frame given, but otherwise will need to be filled out with the upgrades
    Protected Friend Sub New(ByVal tfi As TimeframeInformation, ByVal optUpgrades As KeyedCollection(Of String, OptionUpgradeMap), ByVal desResps As KeyedCollection(Of String, RequestedResponse))
        _tfi = tfi
        ResetOptionUpgrades(optUpgrades)
        ResetRequestedResponses(desResps)
    End Sub

    ' Purpose: copy constructor
    Protected Friend Sub New(ByVal copy As UpgradeMap, Optional ByVal mutable As Boolean = False)
        _tfi = copy._tfi

        ' Option upgrade maps are cloned one by one with the requested mutability; an empty source
        ' shares the sentinel.
        If copy._optionUpgrades Is EMPTY_OPTION_MAP OrElse copy._optionUpgrades.Count = 0 Then
            _optionUpgrades = EMPTY_OPTION_MAP
        Else
            _optionUpgrades = copy._optionUpgrades.Clone(False)
            For Each optUpgrd As OptionUpgradeMap In copy._optionUpgrades
                _optionUpgrades.Add(optUpgrd.Clone(mutable))
            Next optUpgrd
        End If
        ' The requested responses collection is copied; the responses in it are shared with the source.
        _desiredResps = If(copy._desiredResps Is EMPTY_RESPONSES_MAP, EMPTY_RESPONSES_MAP, copy._desiredResps.Clone())
    End Sub

    Private _optionUpgrades As KeyedCollection(Of String, OptionUpgradeMap)

    Private _desiredResps As KeyedCollection(Of String, RequestedResponse)

    Public MustOverride Function Clone(Optional ByVal mutable As Boolean = False) As UpgradeMap
End Class
