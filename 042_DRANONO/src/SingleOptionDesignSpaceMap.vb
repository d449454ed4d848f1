' Builds a discrete design space from a list of technology options. For each single-update option
' it works out which (suboption, date) pairs are possible, then stores them either as a variable
' with indexed choices or, when exactly one pair remains, as a constant. The constructor only
' allocates the maps, and MapAllChoices fills them, so until it runs every option reads as
' unmapped. Variables get consecutive indices kept in a forward list and a reverse dictionary.
' Each variable's choices sit in a deque, with a nested reverse map from suboption and date back
' to choice index. Lookups for unmapped options report -1, Nothing or Date.MaxValue.
Imports System.IO
Imports System.Numerics
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Util
Imports ChoiceId = System.Int32
Imports VarId = System.Int32

Public Class SingleOptionDesignSpaceMap

	Public Property TimeframeProvider As ITimeframeProvider

	''' <summary>
	''' Choices of each variable option, in choice-index order. Its key count is the number of
	''' variables.
	''' </summary>
	Private ReadOnly _optVarVals As Dictionary(Of TechnologyOption, Deque(Of Pair(Of TechnologySuboption, Date)))

	''' <summary>
	''' Maps a variable index to its option. The position in the list equals the index handed out
	''' when the option was mapped.
	''' </summary>
	Private ReadOnly _varOptMap As List(Of TechnologyOption)

	Private ReadOnly _revVarOptMap As Dictionary(Of TechnologyOption, VarId)

	''' <summary>
	''' Options left with exactly one possible (suboption, date). These take no variable index and
	''' no entry in _revChoiceMap.
	''' </summary>
	Private ReadOnly _optVarConsts As Dictionary(Of TechnologyOption, Pair(Of TechnologySuboption, Date))

	''' <summary>
	''' For each variable option, maps suboption to implementation date to choice index. It is the
	''' inverse of the deque positions in _optVarVals.
	''' </summary>
	Private ReadOnly _revChoiceMap As Dictionary(Of TechnologyOption, Dictionary(Of TechnologySuboption, Dictionary(Of Date, ChoiceId)))

	Public Property Options As IReadOnlyList(Of TechnologyOption)

	Public ReadOnly Property IsEmpty As Boolean
		Get
			Return Me._optVarVals.Count = 0
		End Get
	End Property

	Public ReadOnly Property NumVariables As Integer
		Get
			Return Me._optVarVals.Count
		End Get
	End Property

	Public ReadOnly Property NumConstants As Integer
		Get
			Return Me._optVarConsts.Count
		End Get
	End Property


	''' <summary>
	''' Returns -1 both for options never mapped and for options mapped as constants.
	''' </summary>
	Default Public ReadOnly Property OptionVariable(tecOpt As TechnologyOption) As Integer
		Get
			Dim varIndex As Integer = -1
			If Not Me._revVarOptMap.TryGetValue(tecOpt, varIndex) Then Return -1

			Return varIndex
		End Get
	End Property

	Public ReadOnly Property SuboptConstant(tecOpt As TechnologyOption) As Pair(Of TechnologySuboption, Date)
		Get
			' Starts as a default Pair, so a missing option yields one whose First is Nothing.
			' IsConstant relies on that.
			Dim constant As New Pair(Of TechnologySuboption, Date)()
			Me._optVarConsts.TryGetValue(tecOpt, constant)
			Return constant
		End Get
	End Property


	Public ReadOnly Property IsConstant(tecOpt As TechnologyOption) As Boolean
		Get
			Return Me.SuboptConstant(tecOpt).First IsNot Nothing
		End Get
	End Property

	''' <summary>
	''' Each of the three nested lookups returns -1 on a miss. Constants have no entry in
	''' _revChoiceMap, so they also give -1.
	''' </summary>
	Public Function GetOptionChoiceIndex(tecOpt As TechnologyOption, subOpt As TechnologySuboption, implDt As Date) As ChoiceId
		Dim subOptChoices As Dictionary(Of TechnologySuboption, Dictionary(Of Date, Integer)) = Nothing
		If Not Me._revChoiceMap.TryGetValue(tecOpt, subOptChoices) Then Return -1
		Dim timeChoices As Dictionary(Of Date, Integer) = Nothing
		If Not subOptChoices.TryGetValue(subOpt, timeChoices) Then Return -1
		Dim cid As Integer = 0
		If Not timeChoices.TryGetValue(implDt, cid) Then Return -1
		Return cid
	End Function

	Public Function TryRetrieveOptionChoice(tecOpt As TechnologyOption, cIndex As Integer, ByRef subOpt As TechnologySuboption, ByRef implDate As Date) As Boolean
		' The outputs are reset before any check, so every False return leaves (Nothing,
		' Date.MaxValue).
		subOpt = Nothing
		implDate = Date.MaxValue
		If cIndex < 0 Then Return False
		Dim choiceHeap As Deque(Of Pair(Of TechnologySuboption, Date)) = Nothing
		If Not Me._optVarVals.TryGetValue(tecOpt, choiceHeap) OrElse cIndex >= choiceHeap.Count Then Return False
		Dim choice As Pair(Of TechnologySuboption, Date) = choiceHeap(cIndex)
		subOpt = choice.First
		implDate = choice.Second
		Return True
	End Function

	Public Function TryRetrieveOptionConstant(tecOpt As TechnologyOption, ByRef subOpt As TechnologySuboption, ByRef implDate As Date) As Boolean
		subOpt = Nothing
		implDate = Date.MaxValue
		Dim choice As New Pair(Of TechnologySuboption, Date)()
		If Not Me._optVarConsts.TryGetValue(tecOpt, choice) Then Return False
		subOpt = choice.First
		implDate = choice.Second
		Return True
	End Function


	Public Function GetOptionVariableIndex(tecOpt As TechnologyOption) As VarId
		Return Me(tecOpt)
	End Function

	Public Function GetOptionChoice(tecOpt As TechnologyOption, cIndex As ChoiceId) As Pair(Of TechnologySuboption, Date)
		Return Me.OptionChoice(tecOpt, cIndex)
	End Function

	''' <summary>
	''' Tries the source that matches the sign of the index first, then falls back to the other. A
	''' failed fallback resets the pair, so a total miss yields (Nothing, Date.MaxValue). For a
	''' constant option, cIndex = -1 returns the constant directly, and cIndex = 2 finds no variable
	''' choice and then also returns the constant.
	''' </summary>
	Public ReadOnly Property OptionChoice(tecOpt As TechnologyOption, cIndex As ChoiceId) As Pair(Of TechnologySuboption, Date)
		Get
			Dim choice As New Pair(Of TechnologySuboption, Date)()
			If cIndex >= 0 Then
				If Me.TryRetrieveOptionChoice(tecOpt, cIndex, choice.First, choice.Second) Then Return choice
				Me.TryRetrieveOptionConstant(tecOpt, choice.First, choice.Second)
			Else
				If Me.TryRetrieveOptionConstant(tecOpt, choice.First, choice.Second) Then Return choice
				Me.TryRetrieveOptionChoice(tecOpt, cIndex, choice.First, choice.Second)
			End If

			Return choice
		End Get
	End Property

	''' <summary>
	''' Indices at or beyond the variable count give -1.
	''' </summary>
	Public Function TotalOptionChoiceIndices(varIndex As VarId) As Integer
		If varIndex >= Me._optVarVals.Count Then Return -1
		Return Me.TotalOptionChoiceIndices(Me._varOptMap(varIndex))
	End Function

	''' <summary>
	''' Constants report 0 choices, unmapped options report -1, and variables report their deque
	''' length.
	''' </summary>
	Public Function TotalOptionChoiceIndices(tecOpt As TechnologyOption) As Integer
		If Me._optVarConsts.ContainsKey(tecOpt) Then Return 0
		Dim optChoices As Deque(Of Pair(Of TechnologySuboption, Date)) = Nothing
		If Not Me._optVarVals.TryGetValue(tecOpt, optChoices) Then Return -1
		Return optChoices.Count
	End Function


	Public Function GetOption(forVarIndex As VarId) As TechnologyOption
		If forVarIndex >= Me._optVarVals.Count Then Return Nothing
		Return Me._varOptMap(forVarIndex)
	End Function


	''' <summary>
	''' With no variables, the size is 1 if any constant exists and 0 if nothing was mapped.
	''' Otherwise it is the product of the choice counts; for example, variables with 3, 4 and 2
	''' choices give 24. BigInteger keeps large products exact, and any exception in the loop is
	''' reported as -1.
	''' </summary>
	Public Function ComputeSizeOfSearchSpace() As BigInteger
		If Me._optVarVals.Count = 0 Then Return If(Me._optVarConsts.Count = 0, 0, 1)
		Try
			Dim total As BigInteger = 1
			For Each kvp As KeyValuePair(Of TechnologyOption, Deque(Of Pair(Of TechnologySuboption, Date))) In Me._optVarVals
				total *= kvp.Value.Count
			Next
			Return total
		Catch ex As Exception
			Return -1
		End Try
	End Function

	Public Function Summarize() As String
		Dim sw As New StringWriter()
		Me.Summarize(sw)
		Return sw.ToString()
	End Function

	''' <summary>
	''' Writes the counts with plural agreement ("1 design variable", "2 design variables") and the
	''' space size in scientific "E" notation. It then lists each variable's levels and each
	''' constant, and returns the same writer so calls can be chained.
	''' </summary>
	Public Function Summarize(into As TextWriter) As TextWriter
		Dim nVars As Integer = Me.NumVariables
		Dim nConsts As Integer = Me.NumConstants

		into.Write(nVars)
		into.Write(" design variable")
		If nVars <> 1 Then into.Write("s"c)
		into.WriteLine(" (x)")

		into.Write(nConsts)
		into.Write(" design constant")
		If nConsts <> 1 Then into.Write("s"c)
		into.WriteLine(" (c)")

		Dim sspaceSz As BigInteger = Me.ComputeSizeOfSearchSpace()
		into.Write("Size of Design Space: ")
		into.Write(sspaceSz.ToString("E"))
		into.WriteLine()

		' The x<n> labels count variables in the enumeration order of _optVarVals, and L<k> is the
		' choice index within that variable's deque.
		Dim optVarIdx As Integer = 0
		For Each tecOptChs As KeyValuePair(Of TechnologyOption, Deque(Of Pair(Of TechnologySuboption, Date))) In Me._optVarVals

			'level = (subopt, impl_date)
			Dim tecOpt As TechnologyOption = tecOptChs.Key
			Dim optionLevelCount As Integer = tecOptChs.Value.Count

			'Option "name" (type):
			'	x<n> - k levels (L)
			'		L0 = scn @ date
			into.Write(tecOpt.GetTypeAndIDString("Option ""{1}"""))
			into.WriteLine(":")
			into.Write(vbTab)
			into.Write("x")
			into.Write(optVarIdx)
			into.Write(" - ")
			into.Write(optionLevelCount)
			into.WriteLine(" levels (L)")
			For optChIndex As Integer = 0 To tecOptChs.Value.Count - 1
				Dim choice As Pair(Of TechnologySuboption, Date) = tecOptChs.Value(optChIndex)
				into.Write(vbTab)
				into.Write(vbTab)
				into.Write("L"c)
				into.Write(optChIndex)
				into.Write(" = ")
				into.Write(choice.First.GetTypeAndIDString(False, "Suboption ""{1}"""))
				into.Write(" @ ")
				into.WriteLine(choice.Second.ToShortDateString())
			Next

			optVarIdx += 1
		Next

		Dim optConstIdx As Integer = 0
		For Each tecOptChs As KeyValuePair(Of TechnologyOption, Pair(Of TechnologySuboption, Date)) In Me._optVarConsts

			'Option "name" (type):
			'	c<n> - scn
			Dim tecOpt As TechnologyOption = tecOptChs.Key
			into.Write(tecOpt.GetTypeAndIDString("Option ""{1}"""))
			into.WriteLine(":")
			into.Write(vbTab)
			into.Write("c"c)
			into.Write(optConstIdx)
			into.Write(" - ")
			into.Write(tecOptChs.Value.First.GetTypeAndIDString(False, "Suboption ""{1}"""))
			into.Write(" @ ")
			into.WriteLine(tecOptChs.Value.Second.ToShortDateString())

			optConstIdx += 1
		Next

		Return into
	End Function 'Summarize

	''' <summary>
	''' Only options flagged IsSingleUpdate are mapped; the rest appear neither as variables nor as
	''' constants. The timeframe is enumerated once and shared by every call.
	''' </summary>
	Public Sub MapAllChoices()
		Dim tfEnumerator As IReadOnlySortedIndexSet(Of Date) = Me.TimeframeProvider.EnumerateTimeframe()

		For Each tecOpt As TechnologyOption In Me.Options
			If tecOpt.IsSingleUpdate Then Me.MapSingleChangeVariable(tecOpt, tfEnumerator)
		Next
	End Sub

	''' <summary>
	''' Turns one option into a variable or a constant. It finds the last date the baseline
	''' suboption is usable, keeps the other selected suboptions that stay usable from the next step
	''' to the end of the dates, then walks backwards collecting each date at which a kept suboption
	''' is usable and implementable. Throws ApplicationError if the baseline is missing or not
	''' selected.
	''' </summary>
	Protected Sub MapSingleChangeVariable(tecOpt As TechnologyOption, Optional dates As IReadOnlySortedIndexSet(Of Date) = Nothing)
		Dim tfp As ITimeframeProvider = Me.TimeframeProvider
		If dates Is Nothing Then dates = tfp.EnumerateTimeframe()

		Dim suboptions As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption) = tecOpt.SelectedSuboptions
		Dim baseline As TechnologySuboption = tecOpt.BaselineSuboption
		If baseline Is Nothing Then Throw New ApplicationError($"{FirstCharUpper(tecOpt.GetTypeAndIDString())} does not have a baseline suboption when mapping single change option in single option design space map.")
		If Not baseline.IsSelected Then Throw New ApplicationError($"{FirstCharUpper(tecOpt.GetTypeAndIDString())} has a non-selected baseline suboption when mapping single change option in single option design space map.")

		' The default assumes the baseline stays usable to the end, so it starts one step before
		' EndDate. The first date with zero usability moves it to the step before that date; if
		' usability first drops to 0 at dates(5), baseImplDt becomes the date one step earlier,
		' normally dates(4).
		Dim baseImplDt As Date = tfp.IncrementDate(tfp.EndDate, -1)
		For Each dt As Date In dates
			Dim implProb As Double = baseline.UsabilityProbability(dt)
			If implProb = 0D Then
				baseImplDt = tfp.IncrementDate(dt, -1)
				Exit For
			End If
		Next

		' In that example optEndDateIdx is 5, the first date at which the baseline is no longer
		' usable.
		Dim baseIdx As Integer = dates.IndexOf(baseImplDt)
		Dim optEndDateIdx As Integer = baseIdx + 1
		' True when no zero-usability date moved baseImplDt. In that case keeping the baseline is
		' added as a choice further down.
		Dim optExistsForever As Boolean = (baseImplDt = tfp.IncrementDate(tfp.EndDate, -1))

		Dim optSuboptions As New UIDHashSet(Of TechnologySuboption)(suboptions)
		optSuboptions.Remove(baseline)
		' A replacement suboption must be usable at every date from optEndDateIdx to the last
		' date. A single zero anywhere in that tail drops it.
		If Not optExistsForever Then
			For Each suboption As TechnologySuboption In suboptions
				For dIdx As Integer = optEndDateIdx To dates.Count - 1
					Dim usableProb As Double = suboption.UsabilityProbability(dates(dIdx))
					If usableProb = 0 Then
						optSuboptions.Remove(suboption)
					End If
				Next
			Next
		End If

		' baseIdx + 1 can reach dates.Count when baseImplDt is the last listed date, so this keeps
		' the backwards walk inside the list.
		optEndDateIdx = Math.Min(optEndDateIdx, dates.Count - 1)
		' The capacity is only an estimate: one slot per kept suboption per step, plus one slot
		' for the baseline.
		Dim optHeap As New Deque(Of Pair(Of TechnologySuboption, Date))(optSuboptions.Count * optEndDateIdx + If(optExistsForever, 1, 0))

		' Walking backwards with PushFront leaves the deque in ascending date order. A suboption
		' found unusable at a date is removed, so it is offered neither at that date nor at any
		' earlier one. Removals are collected first because the set is being enumerated.
		For i As Integer = optEndDateIdx To 0 Step -1
			If optSuboptions.Count = 0 Then Exit For

			Dim dt As Date = dates(i)
			Dim unusableOpts As New List(Of TechnologySuboption)(optSuboptions.Count)
			For Each subopt As TechnologySuboption In optSuboptions
				If subopt.UsabilityProbability(dt) = 0 Then
					unusableOpts.Add(subopt)
				Else
					' A suboption that is usable but has zero implementability is skipped for this
					' date only and is still tried at earlier dates.
					If subopt.ImplementabilityProbability(dt) > 0D Then optHeap.PushFront(New Pair(Of TechnologySuboption, Date)(subopt, dt))
				End If
			Next
			For Each unusableSubopt As TechnologySuboption In unusableOpts
				optSuboptions.Remove(unusableSubopt)
			Next
		Next

		' The baseline at the first date becomes choice 0, ahead of every replacement choice.
		If optExistsForever Then optHeap.PushFront(New Pair(Of TechnologySuboption, Date)(baseline, dates(0)))
		' Exactly one possible pair makes the option a constant. Any other count creates a
		' variable.
		If optHeap.Count = 1 Then
			Me._optVarConsts.Add(tecOpt, optHeap(0))
		Else
			Me._optVarVals.Add(tecOpt, optHeap)
			' The new variable's index is the list length before the add, so indices run 0, 1, 2
			' in mapping order.
			Me._revVarOptMap.Add(tecOpt, Me._varOptMap.Count)
			Me._varOptMap.Add(tecOpt)

			' Builds the inverse lookup used by GetOptionChoiceIndex. Each (suboption, date) pair
			' is pushed at most once, so Add never meets a duplicate date.
			Dim optChoicesToId As New UIDDictionary(Of TechnologySuboption, Dictionary(Of Date, Integer))(tecOpt.SelectedSuboptions.Count)
			For choiceIdx As Integer = 0 To optHeap.Count - 1
				Dim choice As Pair(Of TechnologySuboption, Date) = optHeap(choiceIdx)
				Dim timeChoiceMap As Dictionary(Of Date, Integer) = Nothing
				If Not optChoicesToId.TryGetValue(choice.First, timeChoiceMap) Then
					timeChoiceMap = New Dictionary(Of Date, Integer)(dates.Count)
					optChoicesToId.Add(choice.First, timeChoiceMap)
				End If
				timeChoiceMap.Add(choice.Second, choiceIdx)
			Next
			Me._revChoiceMap.Add(tecOpt, optChoicesToId)
		End If


	End Sub

	''' <summary>
	''' Only allocates empty maps sized to the option count. Nothing is mapped until MapAllChoices
	''' runs.
	''' </summary>
	Public Sub New(provider As ITimeframeProvider, tecOpts As IReadOnlyList(Of TechnologyOption))
		Me.TimeframeProvider = provider
		Me.Options = tecOpts
		Me._varOptMap = New List(Of TechnologyOption)(tecOpts.Count)
		Me._revVarOptMap = New UIDDictionary(Of TechnologyOption, Integer)(tecOpts.Count)
		Me._optVarConsts = New UIDDictionary(Of TechnologyOption, Pair(Of TechnologySuboption, Date))(tecOpts.Count)
		Me._optVarVals = New UIDDictionary(Of TechnologyOption, Deque(Of Pair(Of TechnologySuboption, Date)))(tecOpts.Count)
		Me._revChoiceMap = New UIDDictionary(Of TechnologyOption, Dictionary(Of TechnologySuboption, Dictionary(Of Date, ChoiceId)))(tecOpts.Count)
	End Sub
End Class
