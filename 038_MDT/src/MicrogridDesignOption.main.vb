Imports MDT.ComponentSpecificationCollections
Imports MDT.MicrogridDesignOption.FixedPieces
Imports Common
Imports Common.Collections
Imports Common.Util
Imports Common.Databinding
Imports Common.Structures
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing
Imports System.Text

Partial Public Class MicrogridDesignOption
	Inherits MicrogridEntity

	Partial Public Class FixedPieces

		''' <summary>Gets the total cost of installing every piece in this modification
		''' Warning: This is a linear-time algorithm O(n) - measures every item included here so use sparingly.</summary>
		Public ReadOnly Property FixedCost() As Decimal
			Get
				' Unlike ComputePurchaseCost, this makes no null check, so every dictionary
				' must exist.
				Return ComputeTotalCapitalCost(Me.Transformers) +
					   ComputeTotalCapitalLineCost(Me.Lines) +
					   ComputeTotalCapitalCost(Me.Switches) +
					   ComputeTotalCapitalCost(Me.DieselTanks) +
					   ComputeTotalCapitalCost(Me.PropaneTanks)
			End Get
		End Property

		''' <summary>Accumulates all fragile elements modified in this set of changes</summary>
		''' <returns>Reference to into if that is not null, a new collection otherwise (that contains the
		''' stuff you want)</returns>
		Public Function GatherAllFragileElements(Optional into As ICollection(Of IFragile) = Nothing) _
		As IEnumerable(Of IFragile)
			' Passing an existing collection lets several options add to one result; otherwise
			' a new list is returned.
			If into Is Nothing Then
				into = New List(Of IFragile)(64)
			End If
			MDT.GatherAllFragileElements(into, Lines.Keys, Switches.Keys, Transformers.Keys)
			Return into
		End Function

		''' <summary>Determines quickly if this set of changes has any fragility anywhere in the set</summary>
		Public ReadOnly Property HasAnyFragility() As Boolean
			Get
				Return MDT.HasAnyFragility(Lines.Keys, Switches.Keys, Transformers.Keys)
			End Get
		End Property

		''' <summary>Accumulates all failure-modes that could affect any element modified in this set of changes</summary>
		''' <returns>Reference to into if that is not null, a new collection otherwise (that contains the
		''' stuff you want)</returns>
		Public Function GatherAllFailureElements(
			Optional into As ICollection(Of IUnreliable(Of FailureMode)) = Nothing) _
		As IEnumerable(Of IUnreliable(Of FailureMode))
			If into Is Nothing Then _
				into = New List(Of IUnreliable(Of FailureMode))(64)
			' All three kinds are added in turn to the same collection.
			MDT.GatherAllFailureElements(Of Line)(into, Lines.Keys)
			MDT.GatherAllFailureElements(Of Switch)(into, Switches.Keys)
			MDT.GatherAllFailureElements(Of Transformer)(into, Transformers.Keys)
			Return into
		End Function

		''' <summary>Determines quickly if this set of changes has any failuremodes anywhere in the set</summary>
		Public ReadOnly Property HasAnyFailureModes() As Boolean
			Get
				' Stops at the first kind that reports failure modes.
				If MDT.HasAnyFailureModes(Lines.Keys) Then Return True
				If MDT.HasAnyFailureModes(Switches.Keys) Then Return True
				If MDT.HasAnyFailureModes(Transformers.Keys) Then Return True
				Return False
			End Get
		End Property

		''' <summary>Resets all line names to the default value overriding any modifications</summary>
		''' <param name="undos">Allows undo to occur (omit to not allow undo but COULD BE VERY VERY BAD)</param>
		''' <remarks>Assumes at least partial ownership authority to change names as if names are being changed by undo 
		''' then undo must own the activity</remarks>
		Public Sub ResetAllLineNames(Optional undos As IUndoPack = Nothing)
			' Returns before any undo pack is made when there are no lines.
			If Lines Is Nothing OrElse Lines.Count = 0 Then Exit Sub
			' Without a caller's pack a new one is created here, so the setter always receives
			' a pack.
			If undos Is Nothing Then undos = New UndoPack("Reset all line names to default in design option")
			For Each ln In Lines.Keys
				ln.StringID(undos) = ln.DefaultName
			Next
		End Sub

		''' <summary>Tests that this is an option that does nothing, false otherwise</summary>
		Public ReadOnly Property IsEmpty As Boolean
			Get
				Return (Me Is EMPTY) OrElse
					   AllNullOrEmpty(Me.Transformers.Keys, Me.Lines.Keys, Me.Nodes, Me.ThermalLoads,
									  Me.Switches.Keys, Me.Insertions,
									  Me.DieselTanks.Keys, Me.PropaneTanks.Keys)
			End Get
		End Property

		''' <summary>Shows this set of changes in the most stringified text that it can usually be expected 
		''' to be read by a human.</summary>
		''' <param name="bufWdth">IGNORED: Since this is guaranteed to result in a single line per change,
		''' it is ignored given the implementation of this function 
		''' and new lines are not appended for you.</param>
		''' <returns>An expanded readable display about the message, this is the generic "to-string" method
		''' for the change list as it can be serialized to a parsable format using 
		''' the appropriate method.</returns>
		Public Overridable Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100,
											  Optional outTxt As StringBuilder = Nothing,
											  Optional writeSingularHeaders As Boolean = False,
											  Optional inHTML As Boolean = True) As StringBuilder
			If outTxt Is Nothing Then outTxt = New StringBuilder(1024)
			Dim tabs As String = Util.UtilFuncs.HTML.Tab(inHTML, leadTabs)
			Dim moreTabs As String = tabs & Util.UtilFuncs.HTML.Tab(inHTML, 1)

			If Me.Nodes.Count > 0 Then AppendTextItems(Me.Nodes, outTxt, tabs, "Nodes", writeSingularHeaders, inHTML)
			If Me.ThermalLoads.Count > 0 Then _
				 AppendTextItems(Me.ThermalLoads, outTxt, tabs, "Thermal Loads:", writeSingularHeaders, inHTML)

			If Lines.Count > 0 Then AppendTextItems(Me.Lines, outTxt, tabs, "Lines:", writeSingularHeaders, inHTML)
			If Not IsNullOrEmpty(Me.Insertions) Then
				' A header for a single insertion is written only when writeSingularHeaders is
				' set, as for the other groups.
				If Me.Insertions.Count > 1 OrElse writeSingularHeaders Then _
					 outTxt.Append(tabs).Append("Node Insertions:").Append(Util.UtilFuncs.HTML.Newline(inHTML))
				For Each inserted In Me.Insertions
					outTxt.Append(moreTabs).Append(EachWordUpper(inserted.Node.StringID)).Append(" into ").Append(inserted.Line.StringID).Append(Util.UtilFuncs.HTML.Newline(
																											  inHTML))
				Next
				outTxt.AppendLine()
			End If

			If Switches.Count > 0 Then AppendTextItems(Me.Switches, outTxt, tabs, "Switches:", writeSingularHeaders, inHTML)
			If Transformers.Count > 0 Then _
				   AppendTextItems(Me.Transformers, outTxt, tabs, "Transformers:", writeSingularHeaders, inHTML)

			If DieselTanks.Count > 0 Then _
				  AppendTextItems(Me.DieselTanks, outTxt, tabs, "Diesel Tanks:", writeSingularHeaders, inHTML)
			If PropaneTanks.Count > 0 Then _
				  AppendTextItems(Me.PropaneTanks, outTxt, tabs, "Propane Tanks:", writeSingularHeaders, inHTML)

			Return outTxt
		End Function

		''' <summary>Well once installed there is no turning back</summary>
		''' <param name="into">The parent microgrid to install the generation, transformer, and switch additions to and
		''' to remove existing elements from if needed.</param>
		Public Sub Install(into As MicrogridRealization)
			' Each kind is passed with a setter and a remover so that the shared Install can
			' add or drop entries in the realization.
			MicrogridDesignOption.Install(Me.Transformers, Sub(t, s)
														into.RemoveTransformer(t)
														into.AddTransformer(t, s)
													End Sub, Sub(t) into.RemoveTransformer(t))
			MicrogridDesignOption.Install(Me.DieselTanks, Sub(t, s)
														into.RemoveDieselTank(t)
														into.AddDieselTank(t, s)
													End Sub, Sub(t) into.RemoveDieselTank(t))
			MicrogridDesignOption.Install(Me.PropaneTanks, Sub(t, s)
														into.RemovePropaneTank(t)
														into.AddPropaneTank(t, s)
													End Sub, Sub(t) into.RemovePropaneTank(t))

			For Each lNode In ThermalLoads
				into.AddThermalLoad(lNode)
			Next
			MicrogridDesignOption.Install(Me.Lines, Sub(t, s)
														into.RemoveLine(t)
														into.AddLine(t, s)
													End Sub, Sub(t) into.RemoveLine(t))
			MicrogridDesignOption.Install(Me.Switches, Sub(t, s)
														into.RemoveSwitch(t)
														into.AddSwitch(t, s)
													End Sub, Sub(t) into.RemoveSwitch(t))

			For Each n In Nodes
				into.AddNode(n)
			Next

			' Insertions run after lines and nodes are installed, so a line added by this
			' option can be split and the inserted node is already present.
			If Not Insertions Is Nothing Then
				For Each ins In Insertions
					Dim line = ins.Line, node As IMicrogridNode = ins.Node
					' The specification is read before RemoveLine, while the line is still in
					' the realization, and is then given to both halves.
					Dim origSpec = into.LineSpecification(line)
					into.RemoveLine(line)
					Dim l1 = DirectCast(line.Clone(True), Line), l2 = DirectCast(line.Clone(False), Line)
					l1.ResolveAllReferences() : l2.ResolveAllReferences()
					' The suffixes keep the two halves apart, since both clones start with the
					' original's name.
					l1.StringID &= " (A)" : l2.StringID &= " (B)"
					' Order matters: l1 is a fresh clone still holding the full length, so l2
					' must take the remainder before l1 is cut. A 100-long line broken at 30
					' gives A = 30 and B = 70. A break point past the end, such as 120, gives
					' A = 120 and B = 0.
					l2.Length = Math.Max(l1.Length - ins.BreakPoint, 0)
					l1.Length = ins.BreakPoint
					' The node becomes the far end of A and the near end of B, joining the
					' halves through it.
					l1.SecondNode = node : l2.FirstNode = node
					into.AddLine(l1, origSpec)
					into.AddLine(l2, origSpec)
				Next
			End If
		End Sub

		''' <summary>Well once installed there is no turning back</summary>
		''' <param name="into">The parent microgrid to install the generation, transformer, and switch additions to and
		''' to remove existing elements from if needed.</param>
		Public Sub Install(into As Microgrid)
			MicrogridDesignOption.Install(Me.Transformers, into.Transformers)
			MicrogridDesignOption.Install(Me.DieselTanks, into.DieselTanks)
			MicrogridDesignOption.Install(Me.PropaneTanks, into.PropaneTanks)

			MicrogridDesignOption.Install(Me.Lines, into.Lines)
			MicrogridDesignOption.Install(Me.Switches, into.Switches)

			For Each lNode In ThermalLoads
				into.ThermalLoads.Add(lNode)
			Next
			For Each n In Nodes
				into.Nodes.Add(n)
			Next

			If Not Insertions Is Nothing Then
				For Each ins In Insertions
					Dim line = ins.Line, node As IMicrogridNode = ins.Node
					' Capture the specifications before the line leaves the grid; both halves
					' are then cleared and refilled from this one source.
					Dim origSpecs = line.Specifications
					into.Lines.Remove(line)
					Dim l1 = DirectCast(line.Clone(True), Line), l2 = DirectCast(line.Clone(False), Line)
					l1.ResolveAllReferences() : l2.ResolveAllReferences()
					l1.StringID &= " (A)" : l2.StringID &= " (B)"
					' Same split as the realization overload: compute B from the uncut clone
					' first, then cut A to the break point. Length 100 at 30 gives A = 30, B =
					' 70.
					l2.Length = Math.Max(l1.Length - ins.BreakPoint, 0)
					l1.Length = ins.BreakPoint
					l1.SecondNode = node : l2.FirstNode = node
					'Copy the specs to the new line
					l1.Specifications.Clear()
					l2.Specifications.Clear()
					Common.Collections.UtilFuncs.CopyTo(origSpecs, l1.Specifications)
					Common.Collections.UtilFuncs.CopyTo(origSpecs, l2.Specifications)
					'Copy done
					into.Lines.Add(l1)
					into.Lines.Add(l2)
				Next
			End If
		End Sub

		Private Shared Sub AppendTextItems(Of EntT As IEntity)(ents As IEnumerable(Of EntT),
															   outTxt As StringBuilder, tabs As String,
															   itemType As String,
															   Optional writeSingularHeaders As Boolean = True,
															   Optional inHTML As Boolean = True)
			If ents.Count > 1 OrElse writeSingularHeaders Then
				outTxt.Append(tabs).Append(itemType).Append(Util.UtilFuncs.HTML.Newline(inHTML))
				tabs &= Util.UtilFuncs.HTML.Tab(inHTML)
			End If
			For Each ent In ents
				outTxt.Append(tabs).Append(EachWordUpper(ent.GetTypeAndIDString())).Append(Util.UtilFuncs.HTML.Newline(inHTML))
			Next
			outTxt.Append(Util.UtilFuncs.HTML.Newline(inHTML))
		End Sub

		''' <summary>Appends a Type header to outTxt if desired, then each entity with its specification</summary>
		''' <param name="ents">The list of entities being appended to this display</param>
		''' <param name="tabs">The spacing to add before every line of text</param>
		''' <param name="itemType">The type of entity being displayed</param>
		Private Shared Sub AppendTextItems(Of SpecT As Specification, EntT As IEntity)(
																				   ents _
																					As _
																					IReadOnlyDictionary(Of EntT, 
																						SpecT),
																				   outTxt As StringBuilder,
																				   tabs As String,
																				   itemType As String,
																				   Optional writeSingularHeaders _
																					As Boolean = True,
																				   Optional inHTML As Boolean = True)
			' Nothing is written for a null or empty dictionary, not even a newline.
			If IsNullOrEmpty(ents) Then Exit Sub
			' The header appears only for more than one item or when asked, and items under a
			' header are indented one more tab.
			If ents.Count > 1 OrElse writeSingularHeaders Then
				outTxt.Append(tabs).Append(itemType).Append(Util.UtilFuncs.HTML.Newline(inHTML))
				tabs &= Util.UtilFuncs.HTML.Tab(inHTML)
			End If
			' With several items the header already names the type, so only the ID is shown. A
			' lone item with no header gets its type and ID, for example one switch printed as
			' its type and ID, then " -> " and its spec.
			Dim shortName As Boolean = ents.Count > 1
			For Each kvp In ents
				Dim desc As String = EachWordUpper(If(shortName, kvp.Key.StringID, kvp.Key.GetTypeAndIDString()))
				outTxt.Append(tabs).Append(desc).Append(" -> ").Append(kvp.Value.ToString()).Append(Util.UtilFuncs.HTML.Newline(
																							  inHTML))
			Next
			outTxt.Append(Util.UtilFuncs.HTML.Newline(inHTML))
		End Sub

		Public Function ComputePurchaseCost() As Decimal
			Dim ret As Decimal = 0.0
			ret += ComputeCapitalCost(Me.Transformers)
			ret += ComputeCapitalCost(Me.Switches)
			ret += ComputeCapitalCost(Me.DieselTanks)
			ret += ComputeCapitalCost(Me.PropaneTanks)
			' Each piece of the sum skips a null dictionary, so a partly filled option still
			' totals.
			If Me.Lines IsNot Nothing Then _
				ret += ComputeTotalCapitalLineCost(Me.Lines)
			Return ret
		End Function

		Private Shared Function ComputeCapitalCost(Of EntityT As {Entity, ISpecified(Of SpecT)}, SpecT As Specification)(
			   specDict As Dictionary(Of EntityT, SpecT)) As Decimal
			' A null dictionary counts as zero cost.
			If specDict IsNot Nothing Then Return ComputeTotalCapitalCost(specDict)
			Return 0.0D
		End Function

		''' <summary>Computes the volume of this potential addition to a microgrid in m^3</summary>
		Private Shared Function ComputeVolume(Of EntityT, SpecT As Specification)(
			   specDict As Dictionary(Of EntityT, SpecT)) As Double
			If specDict IsNot Nothing Then
				Return specDict.Sum(Function(v) v.Value.Volume)
			Else
				Return 0.0
			End If
		End Function

		''' <summary>Computes the weight of this potential addition to a microgrid in tonnes</summary>
		Private Shared Function ComputeWeight(Of EntityT, SpecT As Specification)(
			   specDict As Dictionary(Of EntityT, SpecT)) As Double
			If specDict IsNot Nothing Then
				Return specDict.Sum(Function(v) v.Value.Weight)
			Else
				Return 0.0
			End If
		End Function

		''' <summary>Computes the volume of this potential addition to a microgrid in m^3</summary>
		Public Function ComputeVolume() As Double
			Dim vol As Double = 0.0
			vol += ComputeVolume(Me.Transformers)
			vol += ComputeVolume(Me.Switches)
			vol += ComputeVolume(Me.DieselTanks)
			vol += ComputeVolume(Me.PropaneTanks)
			If Me.Lines IsNot Nothing Then
				For Each kvp In Me.Lines
					' A line spec's volume is per unit of line length, so it is scaled by the
					' length: 0.02 per unit over 150 units adds 3.0.
					vol += kvp.Value.Volume * kvp.Key.Length
				Next
			End If

			Return vol
		End Function

		''' <summary>Computes the weight of this potential addition to a microgrid in tonnes</summary>
		Public Function ComputeWeight() As Double
			Dim tonnes As Double = 0.0
			tonnes += ComputeWeight(Me.Transformers)
			tonnes += ComputeWeight(Me.Switches)
			tonnes += ComputeWeight(Me.DieselTanks)
			tonnes += ComputeWeight(Me.PropaneTanks)
			If Me.Lines IsNot Nothing Then
				For Each kvp In Me.Lines
					' Line weight is per unit of length in the same way: 0.5 per unit over 40
					' units adds 20 tonnes.
					tonnes += kvp.Value.Weight * kvp.Key.Length
				Next
			End If

			Return tonnes
		End Function

		Public Overrides Function Equals(obj As Object) As Boolean
			If obj Is Me Then Return True
			Dim o As FixedPieces = TryCast(obj, FixedPieces)
			' Any other type, or Nothing, compares unequal; matching instances go to the =
			' operator.
			Return (o IsNot Nothing) AndAlso Me = o
		End Function

		Private Shared Function DictCompare(Of KeyT As {Class, IUniquelyIdentified}, T As {Class, IUniquelyIdentified})(
			   d1 As IReadOnlyDictionary(Of KeyT, T), d2 As IReadOnlyDictionary(Of KeyT, T),
			   keyComp As IEqualityComparer(Of KeyT)) As Boolean
			' Returns True when every key of d1 has a matching key in d2 that maps to the very
			' same value instance. Keys found only in d2 do not change the result, and an
			' empty d1 always gives True. Each d1 key scans all of d2.
			For Each kv1 In d1
				Dim found As Boolean = False
				For Each kv2 In d2
					If keyComp.Equals(kv1.Key, kv2.Key) Then
						If kv1.Value IsNot kv2.Value Then Return False
						found = True : Exit For
					End If
				Next
				If Not found Then Return False
			Next
			Return True
		End Function

		Private Shared Function DictCompare(Of KeyT As {Class, Entities.IEntity}, T As {Class, Entities.IEntity})(
			   d1 As IReadOnlyDictionary(Of KeyT, T), d2 As IReadOnlyDictionary(Of KeyT, T),
			   idMap As GUIDMapManager) As Boolean
			' Same rule as the comparer overload, but keys are matched through the GUID map
			' instead of a comparer.
			For Each kv1 In d1
				Dim found As Boolean = False
				For Each kv2 In d2
					If kv1.Key.Equals(kv2.Key, idMap) Then
						If kv1.Value IsNot kv2.Value Then Return False
						found = True : Exit For
					End If
				Next
				If Not found Then Return False
			Next
			Return True
		End Function

	End Class

End Class
