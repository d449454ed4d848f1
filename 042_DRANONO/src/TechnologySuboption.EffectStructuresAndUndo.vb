' Holds, for one TechnologySuboption, the per-entity effect data and the undo records that change
' it. EffectMatrix keeps implementation, sustainment and salvage effects as sorted lists keyed
' first by implementation date and then by effect date, each with its own default. EffectMap
' keeps, per implementation date, a DateRangeMap of effects over date ranges and falls back to a
' single default on any miss. The Impl subclasses add the setters and Clone, which replace whole
' per-date entries. The undo classes replay or reverse a change on the suboption through reflected
' indexed properties and removal delegates, passing the entity (and date) as index arguments.
Option Explicit On
Option Strict On


Imports JobsEffT = System.Single
Imports OwnedMissionDemandT = System.UInt64
Imports CapabilityT = System.SByte
Imports EnduranceT = System.Single
Imports ReserveMissionDemandT = System.UInt64
Imports WeightT = System.Single

Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Partial Public MustInherit Class TechnologySuboption
    Inherits Common.Entities.Entity
    Implements IIsPresentInSolution
    Implements IOwned

#Region "Effects Data Structures"


    ''' <summary>
    ''' Maps used to represent logical matrices when:
    ''' <paramref name="EntityT"/> is always present with the same number of years, i.e., is not an 
    '''  <see cref="IIsPresentInSolution"/>, and
    ''' <paramref name="EffectT"/> doesn't change over the life of the <paramref name="EntityT"/>, e.g., is a 
    '''  <see cref="WeightT"/> or a
    ''' the effects are time-dependent in two ways: implementation date and effect date.
    ''' </summary>
    ''' <remarks>
    ''' Use of these types, even as base classes, should only occur within the context of the owning/containing 
    ''' <see cref="TechnologySuboption"/>, as these provide the methods that enable undoing.
    ''' DO NOT MODIFY THE MAPS IN A DIFFERENT MANNER!!!
    ''' </remarks>
    ''' <typeparam name="EntityT"><inheritdoc/></typeparam>
    ''' <typeparam name="EffectT"><inheritdoc/></typeparam>
    Partial Public MustInherit Class EffectMatrix(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits EffectDataStructure(Of EntityT)
        Implements IEquatable(Of EffectMatrix(Of EntityT, EffectT))


#Region "Fields"






#End Region 'Fields

#Region "Equality"

        ''' <summary>
        ''' Nothing is never equal; otherwise the class's = operator decides, so this overload and
        ''' the operator always agree.
        ''' </summary>
        Public Overloads Function Equals(other As EffectMatrix(Of EntityT, EffectT)) As Boolean Implements IEquatable(Of EffectMatrix(Of EntityT, EffectT)).Equals
            Return (other IsNot Nothing) AndAlso (Me = other)
        End Function


        ''' <summary>
        ''' Defined as the negation of =, so the two operators cannot disagree.
        ''' </summary>
        Public Shared Operator <>(em1 As EffectMatrix(Of EntityT, EffectT), em2 As EffectMatrix(Of EntityT, EffectT)) As Boolean
            Return Not (em1 = em2)
        End Operator


#End Region 'Equality


        ''' <summary>
        ''' Creates a new, empty <see cref="EffectMatrix(Of EntityT)"/>.
        ''' </summary>
        ''' <param name="entity"></param>
        ''' <param name="subOpt"></param>
        ''' <param name="defImplEff"></param>
        ''' <param name="defSusEff"></param>
        ''' <param name="defSalEff"></param>
        ''' <param name="numTimeIntervals"></param>
        Protected Sub New(ByVal entity As EntityT, subOpt As TechnologySuboption, ByVal defImplEff As EffectT,
                          ByVal defSusEff As EffectT, ByVal defSalEff As EffectT, Optional ByVal numTimeIntervals As Integer = 20)
            ' Each outer list is keyed by implementation date and holds an inner list keyed by
            ' effect date. numTimeIntervals only presizes the outer lists, e.g. 20 reserves 20
            ' slots that grow if more implementation dates are added.
            MyBase.New(entity, subOpt)
            _susEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(numTimeIntervals)
            _salEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(numTimeIntervals)
            _implEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(numTimeIntervals)
            ' The three defaults are stored as given. The copy constructor below copies them.
            _defImplEff = defImplEff
            _defSusEff = defSusEff
            _defSalEff = defSalEff
        End Sub


        ''' <summary>
        ''' Copies one level deep: every inner sorted list is rebuilt from a read-only view of the
        ''' source's, so adding or removing entries in the copy leaves the source alone. The effect
        ''' values themselves are assigned, so reference-type effects are shared between the two.
        ''' </summary>
        Protected Sub New(ByVal copy As EffectMatrix(Of EntityT, EffectT), Optional ByVal copyEntity As Boolean = True)
            MyBase.New(copy, copyEntity)
            _defImplEff = copy._defImplEff
            _defSusEff = copy._defSusEff
            _defSalEff = copy._defSalEff
            'copy the sustainments
            _susEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(copy._susEffs.Count)
            For Each keyValPair In copy._susEffs
                _susEffs.Add(keyValPair.Key, New SortedList(Of Date, EffectT)(keyValPair.Value.AsReadOnlyDictionary()))
            Next keyValPair
            'copy the salvages
            If copy._salEffs Is Nothing Then
                ' When the source has no salvage list, an empty one is assigned to the source
                ' itself before copying, so both the source and the copy end up with an empty
                ' salvage list.
                copy._salEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))
            End If
            _salEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(copy._salEffs.Count)
            For Each keyValPair In copy._salEffs
                _salEffs.Add(keyValPair.Key, New SortedList(Of Date, EffectT)(keyValPair.Value.AsReadOnlyDictionary()))
            Next keyValPair
            'copy the implementations
            _implEffs = New SortedList(Of Date, SortedList(Of Date, EffectT))(copy._implEffs.Count)
            For Each keyValPair In copy._implEffs
                _implEffs.Add(keyValPair.Key, New SortedList(Of Date, EffectT)(keyValPair.Value.AsReadOnlyDictionary()))
            Next keyValPair
        End Sub


    End Class


    ''' <summary>
    ''' Implements the <see cref="EffectMatrix(Of EntityT, EffectT)"/> abstract functions for inheritance.
    ''' </summary>
    ''' <typeparam name="EntityT"><inheritdoc/></typeparam>
    ''' <typeparam name="EffectT"><inheritdoc/></typeparam>
    Partial Protected Class EffectMatrixImpl(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits EffectMatrix(Of EntityT, EffectT)

#Region "Setters"

        ''' <summary>
        ''' Only the stored default changes; entries already held for specific dates are not
        ''' touched.
        ''' </summary>
        Public Sub SetDefaultImplementationEffect(ByVal defEff As EffectT)
            _defImplEff = defEff
        End Sub


        Public Sub SetDefaultSustainmentEffect(ByVal defEff As EffectT)
            _defSusEff = defEff
        End Sub


        Public Sub SetDefaultSalvageEffect(ByVal defEff As EffectT)
            _defSalEff = defEff
        End Sub


        ''' <summary>
        ''' Replaces everything stored for one implementation date. Nothing or an empty dictionary
        ''' removes that date outright, so no empty inner list is kept. Otherwise a fresh list sized
        ''' to the input is installed and each pair is routed through SetImplementationEffect.
        ''' Example: if 2020 held {2023: z} and toEffs is {2021: x, 2022: y}, afterwards 2020 holds
        ''' only x and y.
        ''' </summary>
        Public Sub SetImplementationEffects(ByVal implDt As Date, ByVal toEffs As IReadOnlyDictionary(Of Date, EffectT))
            If (toEffs Is Nothing) OrElse (toEffs.Count = 0) Then
                _implEffs.Remove(implDt)
                Return
            End If
            _implEffs(implDt) = New SortedList(Of Date, EffectT)(toEffs.Count)
            For Each kvp As KeyValuePair(Of Date, EffectT) In toEffs
                SetImplementationEffect(implDt, kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Clears first, so implementation dates not in toEffs disappear; Nothing leaves the
        ''' structure empty. Each entry goes through the single-date overload, so an entry with an
        ''' empty inner dictionary is dropped rather than stored.
        ''' </summary>
        Public Sub SetImplementationEffects(ByVal toEffs As IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, EffectT)))
            _implEffs.Clear()
            If (toEffs Is Nothing) Then
                Return
            End If
            For Each kvp As KeyValuePair(Of Date, IReadOnlyDictionary(Of Date, EffectT)) In toEffs
                SetImplementationEffects(kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Returns the live outer list rather than a copy; changing the inner SortedLists obtained
        ''' here alters this matrix without going through the setters.
        ''' </summary>
        Public ReadOnly Property ImplementationEffects As IReadOnlySortedDictionary(Of Date, SortedList(Of Date, EffectT))
            Get
                Return _implEffs
            End Get
        End Property


        ''' <summary>
        ''' Same replace-or-remove rule as SetImplementationEffects, applied to the sustainment
        ''' list; each pair is routed through SetSustainmentEffect.
        ''' </summary>
        Public Sub SetSustainmentEffects(ByVal implDate As Date, ByVal toEffs As IReadOnlyDictionary(Of Date, EffectT))
            If (toEffs Is Nothing) OrElse (toEffs.Count = 0) Then
                _susEffs.Remove(implDate)
                Return
            End If
            _susEffs(implDate) = New SortedList(Of Date, EffectT)(toEffs.Count)
            For Each kvp As KeyValuePair(Of Date, EffectT) In toEffs
                SetSustainmentEffect(implDate, kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Clears all sustainment dates, then rebuilds from toEffs through the single-date
        ''' overload; Nothing leaves the list empty.
        ''' </summary>
        Public Sub SetSustainmentEffects(ByVal toEffs As IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, EffectT)))
            _susEffs.Clear()
            If (toEffs Is Nothing) Then
                Return
            End If
            For Each kvp As KeyValuePair(Of Date, IReadOnlyDictionary(Of Date, EffectT)) In toEffs
                SetSustainmentEffects(kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Live sustainment list, exposed through a read-only interface only at the outer level.
        ''' </summary>
        Public ReadOnly Property SustainmentEffects As IReadOnlySortedDictionary(Of Date, SortedList(Of Date, EffectT))
            Get
                Return _susEffs
            End Get
        End Property


        ''' <summary>
        ''' Same replace-or-remove rule for salvage effects; each pair is routed through
        ''' SetSalvageEffect.
        ''' </summary>
        Public Sub SetSalvageEffects(ByVal implDate As Date, ByVal toEffs As IReadOnlyDictionary(Of Date, EffectT))
            If (toEffs Is Nothing) OrElse (toEffs.Count = 0) Then
                _salEffs.Remove(implDate)
                Return
            End If
            _salEffs(implDate) = New SortedList(Of Date, EffectT)(toEffs.Count)
            For Each kvp As KeyValuePair(Of Date, EffectT) In toEffs
                SetSalvageEffect(implDate, kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Clears all salvage dates, then rebuilds from toEffs; Nothing leaves the list empty.
        ''' </summary>
        Public Sub SetSalvageEffects(ByVal toEffs As IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, EffectT)))
            _salEffs.Clear()
            If (toEffs Is Nothing) Then
                Return
            End If
            For Each kvp As KeyValuePair(Of Date, IReadOnlyDictionary(Of Date, EffectT)) In toEffs
                SetSalvageEffects(kvp.Key, kvp.Value)
            Next kvp
        End Sub


        ''' <summary>
        ''' Live salvage list; inner lists reached through it can still be edited directly.
        ''' </summary>
        Public ReadOnly Property SalvageEffects As IReadOnlySortedDictionary(Of Date, SortedList(Of Date, EffectT))
            Get
                Return _salEffs
            End Get
        End Property

#End Region ' Setters


        ''' <summary>
        ''' Goes through the copy constructor, so the clone has its own inner lists and keeps or
        ''' drops the entity according to copyEntity.
        ''' </summary>
        Public Overrides Function Clone(Optional copyEntity As Boolean = True) As EffectMatrix(Of EntityT, EffectT)
            Return New EffectMatrixImpl(Of EntityT, EffectT)(Me, copyEntity)
        End Function


        ''' <summary>
        ''' Creates a new, empty <see cref="EffectMatrix(Of EntityT, EffectT)"/>.
        ''' </summary>
        Public Sub New(ByVal entity As EntityT, subOpt As TechnologySuboption, ByVal defImplEff As EffectT,
                       ByVal defSusEff As EffectT, ByVal defSalEff As EffectT, Optional ByVal numTimeIntervals As Integer = 20)
            MyBase.New(entity, subOpt, defImplEff, defSusEff, defSalEff, numTimeIntervals)
        End Sub


        Public Sub New(ByVal copy As EffectMatrix(Of EntityT, EffectT), Optional ByVal copyEntity As Boolean = True)
            MyBase.New(copy, copyEntity)
        End Sub

    End Class


    Partial Public MustInherit Class EffectMap(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits EffectDataStructure(Of EntityT)
        Implements IEquatable(Of EffectMap(Of EntityT, EffectT))

#Region "Fields"

        ''' <summary>
        ''' One shared, empty map per closed generic type, returned whenever an implementation date
        ''' has no entries, so callers never receive Nothing.
        ''' </summary>
        Public Shared ReadOnly EMPTY_MOD_DICT As IReadOnlyDateRangeMap(Of EffectT) = New DateRangeMap(Of EffectT)(True)


        ''' <summary>
        ''' Returned by Effect whenever no stored range covers the requested date.
        ''' </summary>
        Protected _defEff As EffectT

#End Region 'Fields


        Public MustOverride Function Clone(Optional copyEntity As Boolean = True) As EffectMap(Of EntityT, EffectT)

#Region "Properties"

        ''' <summary>
        ''' Returns the stored map for this exact implementation date, or the shared empty map; it
        ''' never returns Nothing.
        ''' </summary>
        Default Public ReadOnly Property Effects(ByVal implDt As Date) As IReadOnlyDateRangeMap(Of EffectT)
            Get
                Dim mods As DateRangeMap(Of EffectT) = Nothing
                If Not _mods.TryGetValue(implDt, mods) Then
                    Return EMPTY_MOD_DICT
                Else
                    Return mods
                End If
            End Get
        End Property


        Public ReadOnly Property DefaultEffect As EffectT
            Get
                Return _defEff
            End Get
        End Property


        ''' <summary>
        ''' Two-step lookup: the implementation date must match a key exactly, then a zero-length
        ''' range at atDate probes the range map. Either miss yields _defEff. Example: if the 2020
        ''' entry maps [2021, 2023] to 0.5, then Effect(2020, mid-2022) is 0.5, while Effect(2020,
        ''' 2025) and Effect(2019, mid-2022) both return the default.
        ''' </summary>
        Public ReadOnly Property Effect(ByVal implDt As Date, ByVal atDate As Date) As EffectT
            Get
                Dim mods As DateRangeMap(Of EffectT) = Nothing
                If Not _mods.TryGetValue(implDt, mods) Then
                    Return _defEff
                Else
                    Dim eff As EffectT
                    eff = Nothing
                    If Not mods.TryGetValue(New DateRange(atDate, atDate, True), eff) Then
                        Return _defEff
                    Else
                        Return eff
                    End If
                End If
            End Get
        End Property

#End Region 'Properties

#Region "Equality"

        ''' <summary>
        ''' Any object that is not an EffectMap casts to Nothing, which the typed overload reports
        ''' as unequal.
        ''' </summary>
        Public Overrides Function Equals(other As Object) As Boolean
            Return Equals(TryCast(other, EffectMap(Of EntityT, EffectT)))
        End Function


        Public Overloads Function Equals(other As EffectMap(Of EntityT, EffectT)) As Boolean Implements IEquatable(Of EffectMap(Of EntityT, EffectT)).Equals
            Return (other IsNot Nothing) AndAlso (Me = other)
        End Function


        Public Shared Operator <>(o1 As EffectMap(Of EntityT, EffectT), o2 As EffectMap(Of EntityT, EffectT)) As Boolean
            Return Not (o1 = o2)
        End Operator

#End Region 'Equality


        ''' <summary>
        ''' Clamps toFix into the span from implDt to the provider's end date minus
        ''' DateRange.MARGIN. A date before implementation moves up to implDt, and one past the end
        ''' moves back to end minus margin. Because Min is applied last, an implDt later than that
        ''' bound still yields end minus margin.
        ''' </summary>
        Protected Function FixDate(ByVal implDt As Date, ByVal toFix As Date) As Date
            toFix = Common.Numeric.MathExt.Max(toFix, implDt)
            Return Common.Numeric.MathExt.Min(toFix, Suboption.myInnerTimeProvider.EndDate - DateRange.MARGIN)
        End Function


        ''' <summary>
        ''' Clamps both bounds with the same rule, so a range that lies entirely before implDt
        ''' collapses to the single point implDt.
        ''' </summary>
        Protected Function FixDates(ByVal implDt As Date, ByVal dr As DateRange) As DateRange
            Return New DateRange(FixDate(implDt, dr.Lower), FixDate(implDt, dr.Upper), True)
        End Function

#Region "Constructors"

        ''' <summary>
        ''' Starts with no per-date entries, so every lookup returns defEff until SetEffects adds
        ''' entries.
        ''' </summary>
        Protected Sub New(ByVal entity As EntityT, subOpt As TechnologySuboption, defEff As EffectT)
            MyBase.New(entity, subOpt)
            _defEff = defEff
            _mods = New Common.Collections.Dictionary(Of Date, DateRangeMap(Of EffectT))
        End Sub


        ''' <summary>
        ''' Each DateRangeMap is rebuilt through its copy-style constructor, so the per-date maps in
        ''' the copy are distinct objects from the source's.
        ''' </summary>
        Protected Sub New(ByVal copy As EffectMap(Of EntityT, EffectT), Optional ByVal copyEntity As Boolean = True)
            MyBase.New(copy, copyEntity)
            _defEff = copy._defEff
            _mods = New Common.Collections.Dictionary(Of Date, DateRangeMap(Of EffectT))(copy._mods.Count)
            For Each keyValPair In copy._mods
                _mods.Add(keyValPair.Key, New DateRangeMap(Of EffectT)(keyValPair.Value))
            Next keyValPair
        End Sub

#End Region 'Constructors

    End Class


    ''' <summary>
    ''' Inherits all of the <see cref="EffectMap(Of EntityT, EffectT)"/> functionality.
    ''' This is an internal class and all use within the context of <see cref="TechnologySuboption"/> should 
    ''' be typed as the interface and not the abstract class to ensure that <see cref="OwnedMission"/>s are 
    ''' always kept up to date and the corresponding functionality can be undone.
    ''' DO NOT MODIFY THE MAP IN A DIFFERENT MANNER!!!
    ''' </summary>
    ''' <typeparam name="EntityT"><inheritdoc/></typeparam>
    ''' <typeparam name="EffectT"><inheritdoc/></typeparam>
    Partial Protected Class EffectMapImpl(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits EffectMap(Of EntityT, EffectT)

#Region "Properties"

        ''' <summary>
        ''' Exposes the live dictionary. The setter swaps in the given instance without copying it,
        ''' so the caller and this map share it from then on.
        ''' </summary>
        Public Property AllEffects As Common.Collections.Dictionary(Of Date, DateRangeMap(Of EffectT))
            Get
                Return _mods
            End Get
            Set(value As Common.Collections.Dictionary(Of Date, DateRangeMap(Of EffectT)))
                _mods = value
            End Set
        End Property

#End Region 'Properties

#Region "Setters"

        ''' <summary>
        ''' A general method for setting a default value
        ''' </summary>
        ''' <param name="eff"></param>
        Public Sub SetDefaultEffect(eff As EffectT)
            ' A new default changes Effect for every uncovered date and changes which values
            ' SetEffects skips from then on. Stored entries that now equal the default are kept.
            _defEff = eff
        End Sub


        ''' <summary>
        ''' A general method for setting effects that return modifications as output.
        ''' </summary>
        ''' <param name="implDate">implementation date for the modifications</param>
        ''' <param name="toEffs">new effects for the implementation date</param>
        Public Sub SetEffects(implDate As Date, toEffs As IReadOnlyDictionary(Of DateRange, EffectT))
            ' Nothing or an empty dictionary removes the implementation date. Otherwise a new
            ' range map replaces the old one, and entries equal to the default are skipped because
            ' lookups would return the default anyway. Example: with default 1.0, input
            ' {[2021-2022]: 1.0, [2023-2024]: 0.8} stores only the second range. If every value
            ' equals the default, an empty map is still left under implDate.
            If (toEffs Is Nothing) OrElse (toEffs.Count = 0) Then
                _mods.Remove(implDate)
                Return
            End If
            _mods(implDate) = New DateRangeMap(Of EffectT)(True)
            For Each dateModPair In toEffs
                If (dateModPair.Value.Equals(_defEff)) Then
                    Continue For
                End If
                ' Stores by range key into the map just created for this date, so nothing from a
                ' previous call for the same date survives.
                _mods(implDate)(dateModPair.Key) = dateModPair.Value
            Next dateModPair
        End Sub


        ''' <summary>
        ''' This setter doesn't modify this <see cref="EffectMap(Of EntityT, EffectT)"/>, but rather the DateRangeMap
        ''' corresponding to this <see cref="IStringAndUniquelyIdentified"/>'s associated <see cref="EffectT"/>s over a 
        ''' range of dates for this <see cref="EntityT"/>'s implementation date (<paramref name="implDt"/>).
        ''' </summary>
        ''' <param name="implDt"></param>
        ''' <value></value>
        ''' <returns></returns>
        Default Public Overloads WriteOnly Property Effects(implDt As Date) As DateRangeMap(Of EffectT)
            Set(value As DateRangeMap(Of EffectT))
                ' Forwards to SetEffects, so the given map is copied entry by entry, with
                ' default-valued entries skipped. Later changes to the caller's map do not reach
                ' this one.
                SetEffects(implDt, CType(value, IReadOnlyDictionary(Of DateRange, EffectT)))
            End Set
        End Property

#End Region 'Setters


        Public Overrides Function Clone(Optional copyEntity As Boolean = True) As EffectMap(Of EntityT, EffectT)
            Return New EffectMapImpl(Of EntityT, EffectT)(Me, copyEntity)
        End Function

#Region "Constructors"

        Public Sub New(ByVal entity As EntityT, subOpt As TechnologySuboption, defEff As EffectT)
            MyBase.New(entity, subOpt, defEff)
        End Sub


        ''' <summary>
        ''' Private, so outside code can make copies only through Clone.
        ''' </summary>
        Private Sub New(ByVal copy As EffectMap(Of EntityT, EffectT), Optional ByVal copyEntity As Boolean = True)
            MyBase.New(copy, copyEntity)
        End Sub

#End Region 'Constructors

    End Class


    ''' <summary>
    ''' Compares effect structures through their GUID-map-aware Equals overload, using the id map
    ''' supplied at construction. Hashing uses the plain GetHashCode, so structures this comparer
    ''' treats as equal must also hash alike for hashed collections to match them.
    ''' </summary>
    Protected Class EffectStructureIDComparer(Of EntityT As IEntity, EDST As EffectDataStructure(Of EntityT))
        Implements System.Collections.Generic.IEqualityComparer(Of EDST)

        Private ReadOnly _idMap As GUIDMapManager


        Public Overloads Function Equals(x As EDST, y As EDST) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of EDST).Equals
            Return x.Equals(y, _idMap)
        End Function


        Public Overloads Function GetHashCode(obj As EDST) As Integer Implements System.Collections.Generic.IEqualityComparer(Of EDST).GetHashCode
            Return obj.GetHashCode()
        End Function


        Public Sub New(ByVal idMap As GUIDMapManager)
            _idMap = idMap
        End Sub

    End Class


    ''' <summary>
    ''' Compares through NonGUIDEquals, so identifiers are left out of the comparison; hashing again
    ''' uses the plain GetHashCode.
    ''' </summary>
    Protected Class EffectStructureNonIDComparer(Of EntityT As IEntity, EDST As EffectDataStructure(Of EntityT))
        Implements System.Collections.Generic.IEqualityComparer(Of EDST)

        Public Overloads Function Equals(x As EDST, y As EDST) As Boolean Implements System.Collections.Generic.IEqualityComparer(Of EDST).Equals
            Return x.NonGUIDEquals(y)
        End Function


        Public Overloads Function GetHashCode(obj As EDST) As Integer Implements System.Collections.Generic.IEqualityComparer(Of EDST).GetHashCode
            Return obj.GetHashCode()
        End Function

    End Class


    ''' <summary>
    ''' Abstract view of one entity's effects: a static effect, a default dynamic effect and dated
    ''' dynamic effects that can be read, set by date or removed. Entity and Suboption are fixed at
    ''' construction.
    ''' </summary>
    Public MustInherit Class EffectModifier(Of EntityT As IStringAndUniquelyIdentified, EffectT)

        Public MustOverride Function RemoveDynamicEffect(ByVal d As Date) As Boolean


        Public MustOverride Property StaticEffect As EffectT


        Public MustOverride Property DefaultDynamicEffect As EffectT


        ''' <summary>
        ''' Indexed by date, so each date carries at most one dynamic effect.
        ''' </summary>
        Default Public MustOverride Property DynamicEffect(ByVal d As Date) As EffectT


        Public MustOverride ReadOnly Property DynamicEffects As IReadOnlyDictionary(Of Date, EffectT)


        Public ReadOnly Property Entity As EntityT


        Public ReadOnly Property Suboption As TechnologySuboption


        ''' <summary>
        ''' Both properties are read-only auto-properties, so they can be assigned only here.
        ''' </summary>
        Protected Sub New(ByVal subOpt As TechnologySuboption, ByVal ent As EntityT)
            Suboption = subOpt
            Entity = ent
        End Sub

    End Class

#End Region 'Effects Data Structures

#Region "Undoable Effects"


    ''' <summary>
    ''' Classes inheriting from this must define their own public constructors with parameters (<paramref name="who"/>, 
    ''' <paramref name="ent"/>, [<paramref name="desc"/>]).
    ''' </summary>
    ''' <typeparam name="EntityT">the type of <see cref="IStringAndUniquelyIdentified"/> for which the property changes.</typeparam>
    ''' <typeparam name="EffectT">he type of the effect data structure</typeparam>
    Protected MustInherit Class UndoableEffectBase(Of EntityT, EffectT)
        Inherits BasicUndoableImpl

#Region "Fields"


        ''' <summary>
        ''' Target object for the reflected property calls and delegates in the subclasses' Redo and
        ''' Undo.
        ''' </summary>
        Protected _subOpt As TechnologySuboption


        ''' <summary>
        ''' Passed as the first index argument to the reflected properties and as the first argument
        ''' to the removal delegates.
        ''' </summary>
        Protected _entity As EntityT

#End Region 'Fields

#Region "Constructor"


        ''' <summary>
        ''' desc is handed to the base as the record's description; the subclasses keep the who and
        ''' ent parameters in this order.
        ''' </summary>
        Protected Sub New(ByVal who As TechnologySuboption, ByVal ent As EntityT, Optional ByVal desc As String = "")
            MyBase.New(desc)
            _subOpt = who
            _entity = ent
        End Sub

#End Region 'Constructor

    End Class


    ''' <summary>
    ''' Property-change record whose Redo reports success without writing any property; everything
    ''' else comes from UndoablePropertyChange.
    ''' </summary>
    Protected Class UndoableProbabilityRemoval
        Inherits UndoablePropertyChange

#Region "Redo"

        ''' <summary>
        ''' Neither calls VerifyCanRedo nor sets the property; it only records the redo as
        ''' successful.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            Return OnSuccessfulRedo()
        End Function

#End Region 'Redo

#Region "Constructor"


        Public Sub New(ByVal who As Object, ByVal propInfo As System.Reflection.PropertyInfo, ByVal oldVal As Object, ByVal newVal As Object, _
                       ByVal ParamArray args() As Object)
            MyBase.New(who, propInfo, oldVal, newVal, args)
        End Sub

#End Region 'Constructor

    End Class


    ''' <summary>
    ''' An undoable addition of a dynamic effect that requires a specific function to 
    ''' </summary>
    Protected Class UndoableDynamicEffectAddition(Of EntityT, EffectT)
        Inherits UndoableEffectBase(Of EntityT, EffectT)

#Region "Fields"


        ''' <summary>
        ''' Value written back through _dynSetter when the addition is replayed.
        ''' </summary>
        Protected _effect As EffectT


        ''' <summary>
        ''' Second index argument for _dynSetter and second argument for _removeFunc.
        ''' </summary>
        Protected _date As Date


        ''' <summary>
        ''' Takes the entity and date and returns whether the removal succeeded; undoing an addition
        ''' depends on that result.
        ''' </summary>
        Protected _removeFunc As BinaryFunction(Of Boolean, EntityT, Date)


        ''' <summary>
        ''' Indexed property on the suboption taking (entity, date); the index array built in Redo
        ''' and Undo must match that parameter order.
        ''' </summary>
        Protected _dynSetter As System.Reflection.PropertyInfo

#End Region 'Fields

#Region "Redo"

        ''' <summary>
        ''' Re-applies the addition by setting the indexed property on _subOpt with the index array
        ''' {entity, date}.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            VerifyCanRedo()

            Dim ps(1) As Object
            ps(0) = _entity
            ps(1) = _date
            _dynSetter.SetValue(_subOpt, _effect, ps)
            Return OnSuccessfulRedo()
        End Function

#End Region 'Redo

#Region "Undo"

        ''' <summary>
        ''' With AndAlso, OnSuccessfulUndo runs only when the removal delegate returns True; a
        ''' failed removal returns False and the record is not marked undone.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            VerifyCanUndo()

            Return _removeFunc(_entity, _date) AndAlso OnSuccessfulUndo()
        End Function

#End Region 'Undo

#Region "Constructor"


        Public Sub New(ByVal subOpt As TechnologySuboption, _
                       ByVal entity As EntityT, _
                       ByVal dynSetter As System.Reflection.PropertyInfo, _
                       ByVal effect As EffectT, _
                       ByVal d As Date, ByVal removeFunc As BinaryFunction(Of Boolean, EntityT, Date), _
                       Optional ByVal name As String = "")
            MyBase.New(subOpt, entity, name)
            _effect = effect
            _date = d
            _removeFunc = removeFunc
            _dynSetter = dynSetter
        End Sub

#End Region 'Constructor

    End Class


    ''' <summary>
    ''' Uses the same fields as an addition record with the roles swapped: Redo removes and Undo
    ''' sets the effect back.
    ''' </summary>
    Protected Class UndoableDynamicEffectRemoval(Of EntityT, EffectT)
        Inherits UndoableDynamicEffectAddition(Of EntityT, EffectT)

#Region "Redo"

        ''' <summary>
        ''' The delegate's result is discarded, so the redo is marked successful even if nothing was
        ''' removed.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            VerifyCanRedo()

            _removeFunc(_entity, _date)
            Return OnSuccessfulRedo()
        End Function

#End Region 'Redo

#Region "Undo"

        ''' <summary>
        ''' Restores the removed effect through the indexed setter with {entity, date}, the same
        ''' call an addition record makes in Redo.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            VerifyCanUndo()

            Dim ps(1) As Object
            ps(0) = _entity
            ps(1) = _date
            _dynSetter.SetValue(_subOpt, _effect, ps)
            Return OnSuccessfulUndo()
        End Function

#End Region 'Undo

#Region "Constructor"


        Public Sub New(ByVal subOpt As TechnologySuboption, _
                       ByVal entity As EntityT, _
                       ByVal dynSetter As System.Reflection.PropertyInfo, _
                       ByVal effect As EffectT, _
                       ByVal d As Date, ByVal removeFunc As BinaryFunction(Of Boolean, EntityT, Date), _
                       Optional ByVal name As String = "")
            MyBase.New(subOpt, entity, dynSetter, effect, d, removeFunc, name)
        End Sub

#End Region 'Constructor

    End Class


    ''' <summary>
    ''' Records removal of an entity's whole modification. Undo restores the captured static,
    ''' default and dynamic effects. Redo calls the removal delegate only if the presence property
    ''' still reads True.
    ''' </summary>
    Protected Class UndoableEffectModificationRemoval(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits UndoableEffectBase(Of EntityT, EffectT)

#Region "Fields"


        ''' <summary>
        ''' Snapshot taken when the record was built; Undo writes these values back.
        ''' </summary>
        Private ReadOnly _allEffects As Modification(Of EntityT, EffectT)


        Private ReadOnly _statSetter As System.Reflection.PropertyInfo


        Private ReadOnly _defDynSetter As System.Reflection.PropertyInfo


        Private ReadOnly _removeFunc As UnaryFunction(Of Boolean, EntityT)


        ''' <summary>
        ''' Boolean property indexed by entity: read in Redo to test whether the entity still has
        ''' effects, and set to True in Undo.
        ''' </summary>
        Private ReadOnly _effTestProp As System.Reflection.PropertyInfo


        Protected _dynSetter As System.Reflection.PropertyInfo

#End Region 'Fields

#Region "Redo"

        ''' <summary>
        ''' When the presence property already reads False there is nothing to remove, and the redo
        ''' counts as successful. Otherwise success requires the removal delegate to return True.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            VerifyCanRedo()

            If Not CType(_effTestProp.GetValue(_subOpt, New Object() {_entity}), Boolean) Then
                Return OnSuccessfulRedo()
            End If
            Return _removeFunc(_entity) AndAlso OnSuccessfulRedo()
        End Function

#End Region 'Redo

#Region "Undo"

        ''' <summary>
        ''' The presence flag is set to True before any value is written back, and then the static
        ''' effect, the default dynamic effect and each dated dynamic effect are set in that order.
        ''' params2 is reused: slot 0 keeps the entity, and slot 1 is overwritten with each date
        ''' before its SetValue call. A snapshot with two dynamic dates therefore makes two such
        ''' calls.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            VerifyCanUndo()

            Dim params1(0) As Object
            params1(0) = _entity
            Dim params2(1) As Object
            params2(0) = _entity
            _effTestProp.SetValue(_subOpt, True, New Object() {_entity})
            _statSetter.SetValue(_subOpt, _allEffects.StaticEffect, params1)
            _defDynSetter.SetValue(_subOpt, _allEffects.DefaultEffect, params1)
            For Each kvp As KeyValuePair(Of Date, EffectT) In _allEffects.DynamicEffects
                params2(1) = kvp.Key
                _dynSetter.SetValue(_subOpt, kvp.Value, params2)
            Next kvp

            Return OnSuccessfulUndo()
        End Function

#End Region 'Undo

#Region "Constructor"


        Public Sub New(ByVal who As TechnologySuboption, ByVal ent As EntityT, _
                       ByVal allEffects As Modification(Of EntityT, EffectT), _
                       ByVal statSetter As System.Reflection.PropertyInfo, _
                       ByVal defDynSetter As System.Reflection.PropertyInfo, _
                       ByVal dynSetter As System.Reflection.PropertyInfo, _
                       ByVal removeFunc As UnaryFunction(Of Boolean, EntityT), _
                       ByVal effTestProp As System.Reflection.PropertyInfo, _
                       Optional ByVal desc As String = "")
            MyBase.New(who, ent, desc)
            _statSetter = statSetter
            _defDynSetter = defDynSetter
            _allEffects = allEffects
            _removeFunc = removeFunc
            _effTestProp = effTestProp
            _dynSetter = dynSetter
        End Sub

#End Region 'Constructor

    End Class


    Partial Protected Class UndoableEffectMapRemoval(Of EntityT As IStringAndUniquelyIdentified, EffectT)
        Inherits UndoableEffectBase(Of EntityT, EffectT)

#Region "Fields"




#End Region 'Fields

#Region "Redo"

        ''' <summary>
        ''' Clears the presence flag and then reads it back. If it still reads True, the setter did
        ''' not take the change, so False is returned and the redo is not marked successful.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            VerifyCanRedo()

            _effTestProp.SetValue(_subOpt, False, New Object() {_entity})
            If CType(_effTestProp.GetValue(_subOpt, New Object() {_entity}), Boolean) Then
                Return False
            End If
            Return OnSuccessfulRedo()
        End Function

#End Region 'Redo

    End Class


#End Region 'Undoable Effects

End Class
