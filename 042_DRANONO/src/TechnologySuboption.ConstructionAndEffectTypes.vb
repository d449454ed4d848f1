' Defines how a technology suboption is built and how its effect data is shaped. The shared
' constructor registers log-message prototypes for the validation errors a suboption can raise.
' Instance constructors bind the suboption to its owning option and to inner and outer timeframe
' providers, then either create empty probability and constraint-modifier stores or copy them from
' another suboption. Nested classes model an effect held by an entity and a suboption.
' Modification stores static, default and per-date effects. EffectMatrix stores implementation,
' sustainment and salvage effects in two-level tables keyed first by implementation date, then by
' the date of use, and falls back to default effects for missing cells.
#Region "Imports"
Imports System.Reflection
Imports Common.Entities
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Identified
Imports Common.Undoing
#End Region ' Imports

Partial Public MustInherit Class TechnologySuboption
	Inherits Entity
	Implements IIsPresentInSolution
       Implements IOwned

#Region "Fields"

       ''' <summary>
       ''' These PropertyInfo lookups for indexed properties run once per type, matching each
       ''' property by its name and exact parameter types; GetProperty returns Nothing if no
       ''' property has that name and signature.
       ''' </summary>
       Private Shared ReadOnly CON_IMPL_VAL_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintImplementationValueModifier", {GetType(Constraint), GetType(Date), GetType(Date)})
       Private Shared ReadOnly CON_SUST_VAL_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintSustainmentValueModifier", {GetType(Constraint), GetType(Date), GetType(Date)})
       Private Shared ReadOnly CON_SALV_VAL_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintSalvageValueModifier", {GetType(Constraint), GetType(Date), GetType(Date)})
       ''' <summary>
       ''' These overloads differ from the three above only by the trailing IUndoPack parameter, so
       ''' each needs its own lookup to pick the right indexer.
       ''' </summary>
       Private Shared ReadOnly CON_IMPL_VAL_PROP_WITH_UNDO As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintImplementationValueModifier", {GetType(Constraint), GetType(Date), GetType(Date), GetType(IUndoPack)})
       Private Shared ReadOnly CON_SUST_VAL_PROP_WITH_UNDO As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintSustainmentValueModifier", {GetType(Constraint), GetType(Date), GetType(Date), GetType(IUndoPack)})
       Private Shared ReadOnly CON_SALV_VAL_PROP_WITH_UNDO As PropertyInfo = GetType(TechnologySuboption).GetProperty("ConstraintSalvageValueModifier", {GetType(Constraint), GetType(Date), GetType(Date), GetType(IUndoPack)})
       Private Shared ReadOnly EFF_CON_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("EffectsConstraint", {GetType(Constraint)})
       Private Shared ReadOnly USABLE_PROB_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("UsabilityProbability", {GetType(Date)})
	Private Shared ReadOnly IMPL_PROB_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("ImplementabilityProbability", {GetType(Date)})
       ''' <summary>
       ''' Type.EmptyTypes selects the parameterless IsSelected property rather than any indexed
       ''' overload of the same name.
       ''' </summary>
       Private Shared ReadOnly SELECTED_PROP As PropertyInfo = GetType(TechnologySuboption).GetProperty("IsSelected", Type.EmptyTypes)
	''' <summary>
	''' A single shared list instance, so every caller that receives it gets the same object rather
	''' than a fresh empty list.
	''' </summary>
	Protected Shared ReadOnly EMPTY_SUBOPT_LIST As New UIDObservableKeyedBindingListWithUndo(Of TechnologySuboption)(8, SortType.Default)

	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(TechnologySuboption), False)
	''' <summary>
	''' Starts from DEF_FORBIDDEN_STRINGID_CHARS and adds line feed, carriage return, vertical tab,
	''' null and form feed; building a new List first leaves the base array itself unchanged.
	''' </summary>
	Protected Shared ReadOnly FORBIDDEND_SID_CHARS() As Char = (New List(Of Char)(DEF_FORBIDDEN_STRINGID_CHARS) From {ControlChars.Lf, ControlChars.Cr, ControlChars.VerticalTab, ControlChars.NullChar, ControlChars.FormFeed}).ToArray()

#Region "Serialized Fields"

#End Region ' Serialized Fields

#Region "Recreatable Fields"

	Private _outerProviderChangeInProgress As Boolean = False

#End Region ' Recreatable Fields

	''' <summary>
	''' Suboptions start out selected; the copy constructor carries this flag over from the source.
	''' </summary>
	Private _selected As Boolean = True

#End Region ' Fields

#Region "Constructors"

	''' <summary>
	''' Runs once, before any suboption is used, so every error code has a prototype before any
	''' validation logs against it. In each prototype the numbered placeholders in the message line
	''' up, in order, with the descriptions in the trailing array, e.g. {0} is the suboption for
	''' IMPL_PROB_GT_USE_PROB and {1} is the date.
	''' </summary>
	Shared Sub New()
		LOGENTMGR.Prototype(ERRS.PROBABILITY_OUT_OF_RANGE) = MakePrototype(LogCategories.Error, "The {0} probability of {1} at date {2} is not in the range 0 to 1.", "All suboption probabilities, both usability and implementability, must be in the range [0, 1].", {"The type of probability (usability or implementability).", "The type and name of the technology suboption including the option type and name.", "The date at which the offending probability was entered."})
		' The baseline case is only Information because replacing the baseline at once is often
		' what the input means, while the non-baseline case below is a Warning.
		LOGENTMGR.Prototype(ERRS.NO_USABLE_TIMES_BASELINE) = MakePrototype(LogCategories.Information, "{0} has no times at which it is considered a usable technology.  {1} This indicates that this baseline technology must be immediately replaced.", "There are no times during the modeling duration at which the baseline technology can be used.  That means that it must be replaced with some alternate technology immediately.  This is often the intent of the input and thus this method is only presented for informational purposes.", {"The type and name of the technology suboption including the option type and name.", "An indication of the reason for the unusability.  This will either indicate that the modeling duration is 0 or that all usability probabilities are 0"})
		LOGENTMGR.Prototype(ERRS.NO_USABLE_TIMES_NON_BASELINE) = MakePrototype(LogCategories.Warning, "{0} has no times at which it is considered a usable technology.  {1}.", "There are no times during the modeling duration at which this technology can be used.  That means that it has been defined but can never be put on the system.  This is unlikely to be the intent but on occasion, a what-if analysis may include input of this nature.  Therefore, it is allowed.  This message is only a warning.", {"The type and name of the technology suboption including the option type and name.", "An indication of the reason for the unusability.  This will either indicate that the modeling duration is 0 or that all usability probabilities are 0"})
		LOGENTMGR.Prototype(ERRS.IMPL_PROB_GT_USE_PROB) = MakePrototype(LogCategories.Error, "The implementability probability of {0} is less than the usability probability at {1}.", "This is not allowed as it is required that if a technology can be implemented (installed) in a given time period, that it can therefore also be in use in that period.", {"The type and name of the technology suboption including the option type and name.", "The date at which the offending probability was entered."})
		LOGENTMGR.Prototype(ERRS.USE_PROBS_NOT_0_IN_UNUSABLE_TIME) = MakePrototype(LogCategories.Recommendation, "All implementability probabilities up through {0} for non-baseline {1} are 0 and the usability probabilities are not.", "Because it is not the baseline technology and all the previous implementation probabilities are 0, it cannot be in use at this point.  Therefore, the usability probability in this period and all prior should be set to 0 in order that the application can reduce the size of the search space.", {"The date prior to which the use probabilities are zero and should not be.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.EFFECTS_IGNORED_EXTERNAL_EVAL) = MakePrototype(LogCategories.Warning, "{0} effects {1} which is externally evaluated.  Therefore, any specified effects will be ignored.", "The effects entered are not available for use in external evaluation code and therefore this data will have no impact.  It is not a problem to have it here so if you wish to store it here, that's fine and you can ignore this error.", {"The type and name of the technology suboption including the option type and name.", "The response function for which effects are registered but that cannot be used."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_STATIC_MOP_MULT) = MakePrototype(LogCategories.Error, "The static MOP multiplier value for {0} on record in {1} is less than 0.", "The static MOP multiplier for a suboption on a function cannot be negative.", {"The type and name of the function to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_DYNAMIC_MOP_MULT) = MakePrototype(LogCategories.Error, "The default dynamic MOP multiplier value for {0} on record in {1} is less than 0.", "The default dynamic MOP multiplier for a suboption on a function cannot be negative.", {"The type and name of the function to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_MOP_MULT) = MakePrototype(LogCategories.Error, "The MOP multiplier value for {0} on {1} on record in {2} is less than 0.", "The entered dynamic MOP multiplier for a suboption on a function cannot be negative.", {"The type and name of the function to which the multiplier will be applied.", "The date of the problematic multiplier entry.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_STATIC_FR_MULT) = MakePrototype(LogCategories.Error, "The static failure rate multiplier value for {0} on record in {1} is less than 0.", "The static failure rate multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_DYNAMIC_FR_MULT) = MakePrototype(LogCategories.Error, "The default dynamic failure rate multiplier value for {0} on record in {1} is less than 0.", "The default dynamic failure rate multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_FR_MULT) = MakePrototype(LogCategories.Error, "The failure rate multiplier value for {0} on {1} on record in {2} is less than 0.", "The entered dynamic failure rate multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The date of the problematic multiplier entry.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_STATIC_DT_MULT) = MakePrototype(LogCategories.Error, "The static downtime multiplier value for {0} on record in {1} is less than 0.", "The static downtime multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_DYNAMIC_DT_MULT) = MakePrototype(LogCategories.Error, "The default dynamic downtime multiplier value for {0} on record in {1} is less than 0.", "The default dynamic downtime multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The type and name of the technology suboption including the option type and name."})
		LOGENTMGR.Prototype(ERRS.NEGATIVE_DT_MULT) = MakePrototype(LogCategories.Error, "The downtime multiplier value for {0} on {1} on record in {2} is less than 0.", "The entered dynamic downtime multiplier for a suboption on a component cannot be negative.", {"The type and name of the component to which the multiplier will be applied.", "The date of the problematic multiplier entry.", "The type and name of the technology suboption including the option type and name."})
		' Checked after all prototypes are registered, tying this manager to TechnologySuboption.
		LOGENTMGR.AssertEntityType(GetType(TechnologySuboption))
	End Sub

	''' <summary>
	''' Delegates to the named constructor with an empty name, so both paths set up the same stores.
	''' </summary>
	Protected Sub New(forOpt As TechnologyOption, innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider)
		MyClass.New(forOpt, innerTimeProvider, outerTimeProvider, String.Empty)
	End Sub

	''' <summary>
	''' Option and time providers are assigned before NumTimeIntervals is called, since the interval
	''' count may depend on the providers.
	''' </summary>
	Protected Sub New(tecOpt As TechnologyOption, innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider, name As String)
		MyBase.New(name, True, True)

		myOption = tecOpt
		myInnerTimeProvider = innerTimeProvider
		myOuterTimeProvider = outerTimeProvider

		' The probability lists are pre-sized to the number of time intervals, so filling one
		' entry per interval needs no regrowth; both start empty.
		Dim n As Integer = NumTimeIntervals()
		_useProbs = New SortedList(Of Date, Double)(n)
		_implProbs = New SortedList(Of Date, Double)(n)

		' Constraint modifiers are keyed by Guid and start with no entries.
		_conMods = New Dictionary(Of Guid, EffectMatrix(Of Constraint, Double))

	End Sub

	''' <summary>
	''' Copies the source suboption's data but attaches it to the given option and time providers,
	''' so a copy can be moved under a different option. The SortedList constructors copy the
	''' entries into new lists, so later probability edits on either suboption do not show in the
	''' other.
	''' </summary>
	Protected Sub New(copy As TechnologySuboption, forTecOpt As TechnologyOption, innerTimeProvider As ITimeframeProvider, outerTimeProvider As ITimeframeProvider, Optional copyUID As Boolean = True)
		MyBase.New(copy, copyUID)

		myOption = forTecOpt
		myInnerTimeProvider = innerTimeProvider
		myOuterTimeProvider = outerTimeProvider

		Dim n As IDictionary(Of Date, Double) = copy._useProbs
		Dim i As IDictionary(Of Date, Double) = copy._implProbs
		_useProbs = New SortedList(Of Date, Double)(n.AsReadOnlyDictionary())
		_implProbs = New SortedList(Of Date, Double)(i.AsReadOnlyDictionary())
           _selected = copy._selected
		' The constraint-modifier matrices are carried over through DeepCopy instead of sharing
		' the source dictionary.
		DeepCopy(copy._conMods, _conMods, False)

	End Sub

	''' <summary>
	''' Keeps the source's option and time providers. Unlike the four-argument overload, copyUID
	''' defaults to False here, so a plain copy gets a new identity unless asked otherwise.
	''' </summary>
	Protected Sub New(copy As TechnologySuboption, Optional copyUID As Boolean = False)
		MyClass.New(copy, copy.myOption, copy.myInnerTimeProvider, copy.myOuterTimeProvider, copyUID)
	End Sub

#End Region ' Constructors

#Region "EffectDataStructure"

	Partial Public MustInherit Class EffectDataStructure(Of EntityT As IStringAndUniquelyIdentified)
           Implements IEquatable(Of EffectDataStructure(Of EntityT))

		''' <summary>
		''' The entity that this effect applies to, paired with the suboption that produces it.
		''' </summary>
		Public Property Entity As EntityT

		Public Property Suboption As TechnologySuboption

           Public Overrides Function Equals(obj As Object) As Boolean
               ' TryCast yields Nothing for an object of any other type, and the typed overload
               ' then returns False.
               Return Equals(TryCast(obj, EffectDataStructure(Of EntityT)))
           End Function

           Public Overridable Overloads Function Equals(other As EffectDataStructure(Of EntityT)) As Boolean Implements IEquatable(Of EffectDataStructure(Of EntityT)).Equals
               Return other IsNot Nothing AndAlso Me = other
           End Function

           ''' <summary>
           ''' The base check only rejects Nothing; derived classes add their own field comparisons
           ''' on top of it.
           ''' </summary>
           Public Overridable Overloads Function NonGUIDEquals(other As EffectDataStructure(Of EntityT)) As Boolean
               Return other IsNot Nothing
		End Function

           ''' <summary>
           ''' Defined as the negation of equality so the two operators can never disagree.
           ''' </summary>
           Public Shared Operator <>(o1 As EffectDataStructure(Of EntityT), o2 As EffectDataStructure(Of EntityT)) As Boolean
               Return Not o1 = o2
           End Operator

           Protected Sub New(ent As EntityT, subOpt As TechnologySuboption)
               Entity = ent
               Suboption = subOpt
           End Sub

           ''' <summary>
           ''' With copyEntity False the Entity stays at its default value, letting a clone be
           ''' attached to a different entity afterwards.
           ''' </summary>
           Protected Sub New(copy As EffectDataStructure(Of EntityT), Optional copyEntity As Boolean = True)
               Suboption = copy.Suboption
               If copyEntity Then Entity = copy.Entity
           End Sub

	End Class

#End Region ' EffectDataStructure

#Region "Modification"

	''' <summary>
	''' One suboption's effect on one entity: a static value, a default value, and optional values
	''' for specific dates.
	''' </summary>
	Public MustInherit Class Modification(Of EntityT As IStringAndUniquelyIdentified, EffectT)
		Inherits EffectDataStructure(Of EntityT)
		Implements IEquatable(Of Modification(Of EntityT, EffectT))

	    ''' <summary>
	    ''' Clone is abstract here; ModificationImpl supplies it through its copy constructor.
	    ''' </summary>
	    Public MustOverride Function Clone(Optional copyEntity As Boolean = True) As Modification(Of EntityT, EffectT)

           Public Property StaticEffect As EffectT
               Get
                   Return _staticEffect
               End Get
               Set(value As EffectT)
                   _staticEffect = value
               End Set
           End Property
           Private _staticEffect As EffectT

		Public Property DefaultEffect As EffectT
			Get
				Return _defaultEffect
			End Get
			Set(value As EffectT)
                   _defaultEffect = value
			End Set
		End Property
           Private _defaultEffect As EffectT

		''' <summary>
		''' Only an exact date match is returned; any other date gets DefaultEffect, with no
		''' carry-forward. With entries at D1 and D3, asking for D2 returns DefaultEffect, not the
		''' D1 value.
		''' </summary>
		Default Public ReadOnly Property DynamicEffect(ByVal d As Date) As EffectT
			Get
				Dim v As EffectT
				If Not _dynamicEffect.TryGetValue(d, v) Then Return DefaultEffect
				Return v
               End Get
		End Property

		''' <summary>
		''' Returns the live dictionary, not a copy, so callers add, change or remove per-date
		''' effects directly through it.
		''' </summary>
		Public ReadOnly Property DynamicEffects As IDictionary(Of Date, EffectT)
			Get
                   Return _dynamicEffect
			End Get
		End Property
		Private _dynamicEffect As SortedDictionary(Of Date, EffectT)

		Public Overloads Overrides Function Equals(obj As Object) As Boolean
               Return Equals(TryCast(obj, Modification(Of EntityT, EffectT)))
		End Function

           Public Overloads Function Equals(other As Modification(Of EntityT, EffectT)) As Boolean Implements IEquatable(Of Modification(Of EntityT, EffectT)).Equals
               Return other IsNot Nothing AndAlso Me = other
		End Function

		''' <summary>
		''' Checks the type, then the base comparison, then static, default and entry count. Since
		''' counts match and every date in this instance must exist in the other with an equal
		''' value, the two date sets end up identical.
		''' </summary>
		Public Overrides Overloads Function Equals(other As EffectDataStructure(Of EntityT), ByVal idMap As GUIDMapManager) As Boolean
			Dim otherMod As Modification(Of EntityT, EffectT) = TryCast(other, Modification(Of EntityT, EffectT))
			If otherMod Is Nothing Then Return False
			If Not MyBase.Equals(other, idMap) Then Return False
               If StaticEffect.Equals(otherMod.StaticEffect) AndAlso DefaultEffect.Equals(otherMod.DefaultEffect) AndAlso _dynamicEffect.Count = otherMod._dynamicEffect.Count Then
				Dim otherEff As EffectT
				For Each kvp As KeyValuePair(Of Date, EffectT) In _dynamicEffect
                       If Not otherMod._dynamicEffect.TryGetValue(kvp.Key, otherEff) OrElse Not kvp.Value.Equals(otherEff) Then Return False
                   Next
                   Return True
               Else
                   Return False
			End If
		End Function

           ''' <summary>
           ''' Same comparison as above but built on the base NonGUIDEquals, so identifiers are not
           ''' part of the test.
           ''' </summary>
           Public Overrides Function NonGUIDEquals(other As EffectDataStructure(Of EntityT)) As Boolean
               Dim otherMod As Modification(Of EntityT, EffectT) = TryCast(other, Modification(Of EntityT, EffectT))
               If otherMod Is Nothing Then Return False
               If Not MyBase.NonGUIDEquals(other) Then Return False
               If StaticEffect.Equals(otherMod.StaticEffect) AndAlso DefaultEffect.Equals(otherMod.DefaultEffect) AndAlso _dynamicEffect.Count = otherMod._dynamicEffect.Count Then
                   Dim otherEff As EffectT
                   For Each kvp As KeyValuePair(Of Date, EffectT) In _dynamicEffect
                       If Not otherMod._dynamicEffect.TryGetValue(kvp.Key, otherEff) OrElse Not kvp.Value.Equals(otherEff) Then Return False
                   Next
                   Return True
               Else
                   Return False
               End If
           End Function

           ''' <summary>
           ''' Compares the base parts first via the EffectDataStructure operator, then applies the
           ''' same static, default and per-date checks as Equals.
           ''' </summary>
           Public Shared Operator =(o1 As Modification(Of EntityT, EffectT), o2 As Modification(Of EntityT, EffectT)) As Boolean
               If Not DirectCast(o1, EffectDataStructure(Of EntityT)) = DirectCast(o2, EffectDataStructure(Of EntityT)) Then Return False
               If o1.StaticEffect.Equals(o2.StaticEffect) AndAlso o1.DefaultEffect.Equals(o2.DefaultEffect) AndAlso o1._dynamicEffect.Count = o2._dynamicEffect.Count Then
                   Dim otherEff As EffectT
                   For Each kvp As KeyValuePair(Of Date, EffectT) In o1._dynamicEffect
                       If Not o2._dynamicEffect.TryGetValue(kvp.Key, otherEff) OrElse Not kvp.Value.Equals(otherEff) Then Return False
                   Next
                   Return True
               Else
                   Return False
               End If
           End Operator
           Public Shared Operator <>(o1 As Modification(Of EntityT, EffectT), o2 As Modification(Of EntityT, EffectT)) As Boolean
               Return Not o1 = o2
           End Operator

           Protected Sub New(ent As EntityT, subOpt As TechnologySuboption, statEff As EffectT, defEff As EffectT)
               MyBase.New(ent, subOpt)
               _staticEffect = statEff
               _defaultEffect = defEff
               ' Every new modification starts with an empty dated table, so DynamicEffect returns
               ' DefaultEffect for all dates until entries are added.
               _dynamicEffect = New SortedDictionary(Of Date, EffectT)
           End Sub

           Protected Sub New(copy As Modification(Of EntityT, EffectT), Optional copyEntity As Boolean = True)
               MyBase.New(copy, copyEntity)
               _staticEffect = copy._staticEffect
               _defaultEffect = copy._defaultEffect
               ' The dated entries are copied into a separate SortedDictionary, so adding or
               ' removing dates on the clone leaves the source unchanged.
               _dynamicEffect = New SortedDictionary(Of Date, EffectT)(copy._dynamicEffect.AsReadOnlyDictionary())
           End Sub

       End Class

       ''' <summary>
       ''' The concrete Modification used inside the suboption; its only addition is Clone.
       ''' </summary>
       Protected Class ModificationImpl(Of EntityT As IStringAndUniquelyIdentified, EffectT)
           Inherits Modification(Of EntityT, EffectT)

           Public Overrides Function Clone(Optional copyEntity As Boolean = True) As Modification(Of EntityT, EffectT)
               ' Clone goes through the copy constructor, so the dated table is copied and
               ' copyEntity decides whether Entity is carried over.
               Return New ModificationImpl(Of EntityT, EffectT)(Me, copyEntity)
           End Function

           Public Sub New(ent As EntityT, subOpt As TechnologySuboption, statEff As EffectT, defEff As EffectT)
               MyBase.New(ent, subOpt, statEff, defEff)
           End Sub

           Public Sub New(copy As Modification(Of EntityT, EffectT), Optional copyEntity As Boolean = True)
               MyBase.New(copy, copyEntity)
           End Sub

       End Class

#End Region ' Modification

#Region "EffectMatrix"

       Partial Public MustInherit Class EffectMatrix(Of EntityT As IStringAndUniquelyIdentified, EffectT)
		Inherits EffectDataStructure(Of EntityT)
		Implements IEquatable(Of EffectMatrix(Of EntityT, EffectT))

           ''' <summary>
           ''' Shared empty result returned when an implementation date has no row, one instance per
           ''' EffectT.
           ''' </summary>
           Private Shared ReadOnly EMPTY_DEFF_DIC As IReadOnlySortedDictionary(Of Date, EffectT) = New SortedList(Of Date, EffectT)

           Public MustOverride Function Clone(Optional copyEntity As Boolean = True) As EffectMatrix(Of EntityT, EffectT)

           ''' <summary>
           ''' Implementation effects accept any pair of dates, so TestImplDates never throws given
           ''' this rule.
           ''' </summary>
           Default Public ReadOnly Property IsUsableImplementationLocation(implDt As Date, atDt As Date) As Boolean
               Get
                   Return True
               End Get
           End Property

           ''' <summary>
           ''' A sustainment effect may apply on or after the implementation date. With implDt = D,
           ''' atDt = D is usable and atDt = D - 1 is not.
           ''' </summary>
           Public ReadOnly Property IsUsableSustainmentLocation(implDt As Date, atDt As Date) As Boolean
               Get
                   Return atDt >= implDt
               End Get
           End Property

           Public ReadOnly Property IsUsableSalvageLocation(implDt As Date, atDt As Date) As Boolean
               Get
                   Dim myO As TechnologySuboption = Suboption
                   Dim startDt As Date = myO.InnerTimeProvider.StartDate
                   ' AndAlso binds tighter than OrElse, so the condition is (both dates equal the
                   ' inner start date and this is the baseline suboption) OrElse atDt > implDt. A
                   ' salvage on the implementation date itself is usable only for the baseline at
                   ' the start date; otherwise it must be strictly later.
                   Return (atDt = startDt AndAlso implDt = startDt AndAlso myO.IsBaselineSuboption OrElse atDt > implDt)
               End Get
           End Property

           Public ReadOnly Property DefaultImplementationEffect As EffectT
               Get
                   Return _defImplEff
               End Get
           End Property
           ''' <summary>
           ''' The default effects are protected fields, so derived matrices set them directly while
           ''' outside code can only read them.
           ''' </summary>
           Protected _defImplEff As EffectT

           Public ReadOnly Property DefaultSustainmentEffect As EffectT
               Get
                   Return _defSusEff
               End Get
           End Property
           Protected _defSusEff As EffectT

           Public ReadOnly Property DefaultSalvageEffect As EffectT
               Get
                   Return _defSalEff
               End Get
           End Property
           Protected _defSalEff As EffectT

           ''' <summary>
           ''' Each table maps an implementation date to a sorted row of use-date to effect; a
           ''' missing row or cell means the matching default effect applies.
           ''' </summary>
           Protected _susEffs, _salEffs, _implEffs As SortedList(Of Date, SortedList(Of Date, EffectT))

           ''' <summary>
           ''' Returns the stored row itself when present, otherwise the shared empty dictionary,
           ''' never Nothing.
           ''' </summary>
           Public ReadOnly Property SustainmentEffects(implDt As Date) As IReadOnlySortedDictionary(Of Date, EffectT)
               Get
                   Dim sustDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _susEffs.TryGetValue(implDt, sustDic) Then Return EMPTY_DEFF_DIC
                   Return sustDic
               End Get
           End Property

           ''' <summary>
           ''' Validates the date order first, so an out-of-order pair throws even when a default
           ''' would otherwise be returned. If no row exists for implDt, or the row has no cell for
           ''' sustainDate, _defSusEff is returned.
           ''' </summary>
           Public ReadOnly Property SustainmentEffect(implDt As Date, sustainDate As Date) As EffectT
               Get
                   TestSustainDates(implDt, sustainDate)
                   Dim sustDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _susEffs.TryGetValue(implDt, sustDic) Then Return _defSusEff
                   Dim susEff As EffectT = Nothing
                   If Not sustDic.TryGetValue(sustainDate, susEff) Then Return _defSusEff
                   Return susEff
               End Get
           End Property

           Public ReadOnly Property SalvageEffects(implDt As Date) As IReadOnlySortedDictionary(Of Date, EffectT)
               Get
                   Dim salDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _salEffs.TryGetValue(implDt, salDic) Then Return EMPTY_DEFF_DIC
                   Return salDic
               End Get
           End Property

           ''' <summary>
           ''' Same two-step lookup as SustainmentEffect, against the salvage table and salvage
           ''' default, after the salvage date rule is checked.
           ''' </summary>
           Public ReadOnly Property SalvageEffect(implDt As Date, salvageDate As Date) As EffectT
               Get
                   TestSalvageDates(implDt, salvageDate)
                   Dim salDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _salEffs.TryGetValue(implDt, salDic) Then Return _defSalEff
                   Dim salEff As EffectT = Nothing
                   If Not salDic.TryGetValue(salvageDate, salEff) Then Return _defSalEff
                   Return salEff
               End Get
           End Property

           Public ReadOnly Property ImplementationEffects(implDt As Date) As IReadOnlySortedDictionary(Of Date, EffectT)
               Get
                   Dim implDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _implEffs.TryGetValue(implDt, implDic) Then Return EMPTY_DEFF_DIC
                   Return implDic
               End Get
           End Property

           ''' <summary>
           ''' Same lookup against the implementation table; because implementation dates are always
           ''' usable, the check here never fails.
           ''' </summary>
           Public ReadOnly Property ImplementationEffect(implDt As Date, atDate As Date) As EffectT
               Get
                   TestImplDates(implDt, atDate)
                   Dim implDic As SortedList(Of Date, EffectT) = Nothing
                   If Not _implEffs.TryGetValue(implDt, implDic) Then Return _defImplEff
                   Dim implEff As EffectT = Nothing
                   If Not implDic.TryGetValue(atDate, implEff) Then Return _defImplEff
                   Return implEff
               End Get
           End Property

           ''' <summary>
           ''' Throws ArgumentException naming the suboption and both dates when
           ''' IsUsableSustainmentLocation rejects the pair.
           ''' </summary>
           Protected Sub TestSustainDates(implDt As Date, sustainDate As Date)
               If Not IsUsableSustainmentLocation(implDt, sustainDate) Then
                   Throw New ArgumentException("The dates for sustainment effects are out of order for " & Suboption.GetTypeAndIDString(True) & ". The sustainDate (" & sustainDate.ToShortDateString() & ") must be greater than or equal to the implDt (" & implDt.ToShortDateString() & ").")
               End If
           End Sub

           ''' <summary>
           ''' Throws ArgumentException when IsUsableSalvageLocation rejects the pair, which covers
           ''' a salvage date before implementation and a same-day salvage outside the baseline
           ''' start-date case.
           ''' </summary>
           Protected Sub TestSalvageDates(implDt As Date, salvageDate As Date)
               If Not IsUsableSalvageLocation(implDt, salvageDate) Then
                   Throw New ArgumentException("The dates for salvage effects are out of order for " & Suboption.GetTypeAndIDString(True) & ". The salvageDate (" & salvageDate.ToShortDateString() & ") must be greater than the implDt (" & implDt.ToShortDateString() & ").")
               End If
           End Sub

           Protected Sub TestImplDates(implDt As Date, atDate As Date)
               If Not IsUsableImplementationLocation(implDt, atDate) Then
                   Throw New ArgumentException("The dates for implementation effects are unusable for " & Suboption.GetTypeAndIDString(True) & ". The implementation date is " & implDt.ToShortDateString() & " and the use date is " & atDate.ToShortDateString() & ".")
               End If
           End Sub

           ''' <summary>
           ''' A non-matrix argument becomes Nothing through TryCast before it reaches the typed
           ''' comparison.
           ''' </summary>
           Public Overrides Function Equals(obj As Object) As Boolean
               Return Equals(TryCast(obj, EffectMatrix(Of EntityT, EffectT)))
           End Function

       End Class

#End Region ' EffectMatrix

   End Class
