' Maintains an abstract entity's map from each hazard to its one fragility curve, held in an
' observable, undoable dictionary. The dictionary's add and remove notifications are relayed as
' this entity's own events, with a property-change notice and an undo pack added. Verification
' reports curves whose hazard is missing or null, and the lack of any curve when the site uses
' hazards. Serialization writes the map with hazard identifiers. Deserialize only stashes a
' GUID-keyed map in _resDat, so ResolveAllReferences must run afterwards to look the hazards up
' among the power utility's failure modes and fill the dictionary.
Imports Common.Collections
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Identified
Imports Common.Databinding
Imports Common.Events

<Common.Util.TypeName("fragile")>
Public MustInherit Class Fragile
    Inherits Entity
    Implements IFragile

    ''' <summary>
    ''' Shared per-type log manager; its keys are the ERRS values, whose message prototypes are
    ''' registered in the shared constructor.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Fragile), False)

    ''' <summary>
    ''' Each Adding/AfterAdding/Added/Canceled event in this group is raised only by the handlers
    ''' for the matching event of myFragCurves.
    ''' </summary>
    Public Event AddingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.AddingFragilityCurve
    Public Event AfterAddingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.AfterAddingFragilityCurve
    Public Event AddedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.AddedFragilityCurve
    Public Event AddFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.AddFragilityCurveCanceled

    Public Event RemovingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.RemovingFragilityCurve
    Public Event AfterRemovingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.AfterRemovingFragilityCurve
    Public Event RemovedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.RemovedFragilityCurve
    Public Event RemoveFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Implements IFragile.RemoveFragilityCurveCanceled

    Public Event ChangingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    Public Event AfterChangingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))
    Public Event ChangedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))
    Public Event ChangeFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve))

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Reverse lookup by reference identity over every entry; returns Nothing if the curve is not
    ''' in the map, and the first hazard enumerated if the same instance is stored under two
    ''' hazards.
    ''' </summary>
    Public Function FindHazard(ByVal forFC As FragilityCurve) As Hazard Implements IFragile.FindHazard
        For Each fcPair In FragilityCurves
            If fcPair.Value Is forFC Then Return fcPair.Key
        Next
        Return Nothing
    End Function

#Region " FRAG CURVES "

    Private Const FRAG_CURVES_TAG As String = "FragilityCurves"

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below bind to it; keys are compared with
    ''' UniquelyIdentifiedComparer, set in both constructors.
    ''' </summary>
    Private WithEvents myFragCurves As ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)

    ''' <summary>
    ''' Returns the live dictionary, so callers that add or remove through it go through the same
    ''' relayed events and undo handling.
    ''' </summary>
    Public ReadOnly Property FragilityCurves As IDictionaryWithUndo(Of Hazard, FragilityCurve) Implements IFragile.FragilityCurves
        Get
            Return myFragCurves
        End Get
    End Property

    ''' <summary>
    ''' The getter yields Nothing when the hazard has no curve, because TryGetValue leaves fc unset
    ''' on a miss.
    ''' </summary>
    Public Property FragilityCurve(ByVal haz As Hazard) As FragilityCurve Implements IFragile.FragilityCurve
        Get
            Dim fc As FragilityCurve = Nothing
            myFragCurves.TryGetValue(haz, fc)
            Return fc
        End Get
        Set(ByVal value As FragilityCurve)
            ' The old and new curve IDs, or "None" when absent, only build the undo pack's
            ' description; haz itself must not be Nothing because its ID string is read here.
            Dim oldFC As FragilityCurve = FragilityCurve(haz)
            Dim oldID As String = If(oldFC Is Nothing, "None", oldFC.StringID)
            Dim newID As String = If(value Is Nothing, "None", value.StringID)
            Dim undos As New UndoPack($"Change of fragility curve for {haz.GetTypeAndIDString()} in {GetTypeAndIDString()} from {oldID} to {newID}.")
            FragilityCurve(haz, undos) = value
        End Set
    End Property

    ''' <summary>
    ''' Writes through the dictionary's indexer with the supplied pack, so a caller can collect
    ''' several curve changes into one undoable step.
    ''' </summary>
    Public WriteOnly Property FragilityCurve(haz As Hazard, undos As IUndoPack) As FragilityCurve Implements IFragile.FragilityCurve
        Set(value As FragilityCurve)
            myFragCurves.Item(haz, undos) = value
        End Set
    End Property

#End Region

#Region " LOADING "
    Public Overridable Sub LoadFragilePropertyEntries(pe As PropertyEntry) Implements IFragile.LoadFragilePropertyEntries
        UtilFuncs.LoadFragilePropertyEntries(Me, pe)
    End Sub
#End Region

#Region " VERIFYING "

    ''' <summary>
    ''' Keys into LOGENTMGR for the two messages this class can log.
    ''' </summary>
    Private Enum ERRS
        NO_FRAG_CURVES
        UNASSIGNED_FRAG_CURVE
    End Enum

    Public Overridable Function CheckHasFragilityCurves(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Don't worry about fragility curves if the user has opted not to use hazards/threats at this site
        If Not Driver.INSTANCE.Site.HasAnyHazards Then Return errLog

        ' Warning only; an entity with no curves is valid but will not break directly from a
        ' hazard.
        If myFragCurves.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_FRAG_CURVES, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function

    ''' <summary>
    ''' Two independent checks go into the same log: whether the curve is keyed by a real hazard,
    ''' then the curve's own usability with this entity's ID as context. fc must not be Nothing.
    ''' </summary>
    Public Overridable Function CheckFragilityCurve(ByVal fc As FragilityCurve, Optional ByVal errLog As Log = Nothing) As Log Implements IFragile.CheckFragilityCurve
        ValidateLog(errLog)

        Dim haz As Hazard = FindHazard(fc)
        ' A NullHazard key arises when ResolveAllReferences could not find a hazard GUID, so such
        ' curves are reported here as unassigned.
        If haz Is Nothing OrElse haz.IsNull Then
            LOGENTMGR.AddEntryIf(ERRS.UNASSIGNED_FRAG_CURVE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), fc.GetTypeAndIDString())
        End If

        fc.VerifyUsability(GetTypeAndIDString(), errLog)

        Return errLog
    End Function

    Public Overridable Function CheckFragilityCurves(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim hazs As IKeyedCollectionWithUndo(Of Guid, DesignBasisThreat) = Driver.INSTANCE.Site.PowerUtility.FailureModes
        ' Each curve is checked in turn, all into the one log.
        For Each fcPair In myFragCurves
            CheckFragilityCurve(fcPair.Value, errLog)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Base checks run first, then per-curve checks, then the presence check, each adding to the
    ''' same log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckFragilityCurves(errLog)
        CheckHasFragilityCurves(errLog)

        Return errLog
    End Function

#End Region

#Region " EQUALITY "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim that As Fragile = TryCast(obj, Fragile)
        ' Delegates to the = operator, so the object and operator comparisons agree.
        Return (that IsNot Nothing) AndAlso Me = that
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim that As Fragile = TryCast(other, Fragile)
        If that Is Nothing Then Return False
        ' Base equality uses the ID map; the curve dictionaries are then compared with the
        ' helper's default comparison.
        If Not MyBase.Equals(other, idMap) Then Return False
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(myFragCurves, that.myFragCurves, Nothing)
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim that As Fragile = TryCast(other, Fragile)
        If that Is Nothing Then Return False
        ' Different curve counts settle the result before the per-item comparison.
        If myFragCurves.Count <> that.myFragCurves.Count Then Return False
        ' Curves are compared with a comparer that skips GUIDs, so copies made with new
        ' identifiers can still match.
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(myFragCurves, that.myFragCurves, IUniquelyIdentified.NonGUIDComparer(Of FragilityCurve).INSTANCE)
    End Function


    Public Shared Operator =(ByVal o1 As Fragile, ByVal o2 As Fragile) As Boolean
        ' Covers the same instance and both operands being Nothing.
        If o1 Is o2 Then Return True
        ' Entity-level fields are compared first; the dictionaries only when those match.
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(o1.myFragCurves, o2.myFragCurves, Nothing)
    End Operator
    Public Shared Operator <>(ByVal o1 As Fragile, ByVal o2 As Fragile) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region " SERIALIZATION "

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The tag is written only when there is at least one curve; an entity without curves has
        ' no FRAG_CURVES_TAG node.
        If Not Common.Collections.UtilFuncs.IsNullOrEmpty(myFragCurves) Then
            ' The read side expects this node to hold a map from hazard GUID to curve.
            into.AddObject(FRAG_CURVES_TAG, Common.Identified.UtilFuncs.ExtractUIDs(myFragCurves))
        End If
        Return errLog
    End Function

#Region " DESERIALIZATION "
    ''' <summary>
    ''' Pending GUID-keyed curves between Deserialize and ResolveAllReferences; Nothing once nothing
    ''' is left to resolve.
    ''' </summary>
    Private _resDat As ResolveData
    Private Class ResolveData
        Public Property HazFragMap As System.Collections.Generic.IDictionary(Of Guid, FragilityCurve)
    End Class

    ''' <summary>
    ''' Leaves myFragCurves untouched, because the hazards may not be loaded yet; they are attached
    ''' in ResolveAllReferences.
    ''' </summary>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _resDat = New ResolveData() With {
            .HazFragMap = ExtractObject(Of System.Collections.Generic.IDictionary(Of Guid, FragilityCurve))(from, FRAG_CURVES_TAG, Nothing, Nothing, Me.GUID.ToString(), "")
        }

        Return errLog
    End Function

    ''' <summary>
    ''' Turns the stashed GUID-to-curve map into hazard keys. It needs the site's power utility and
    ''' its failure modes loaded first.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        ' Nothing was deserialized, or a previous call has already consumed the data.
        If _resDat Is Nothing Then Return
        If Common.Collections.UtilFuncs.IsNullOrEmpty(_resDat.HazFragMap) Then
            ' All references were resolved but this doesn't mean all fc references were resolved, since fcMap could
            ' have been trivially empty, indicating there were no fc references to resolve.  So, a null _resDat does
            ' not imply VerifyAllReferencesResolved() is true.
            _resDat = Nothing
            Return
        End If

        Dim inDBTs As IKeyedCollectionWithUndo(Of Guid, DesignBasisThreat) = Driver.INSTANCE.Site.PowerUtility.FailureModes
        Dim processedGUIDs As New List(Of Guid)(_resDat.HazFragMap.Count)
        For Each dbtHazGUIDFCPair In _resDat.HazFragMap
            ' Searches every failure mode's hazards by GUID. An unknown GUID becomes a NullHazard
            ' so the curve is kept and later reported by CheckFragilityCurve.
            Dim haz As Hazard = FindHazard(dbtHazGUIDFCPair.Key, inDBTs)
            If haz Is Nothing Then haz = New NullHazard()
            ' Since the hazard is available, the probability type can be set now.
            dbtHazGUIDFCPair.Value.ProbabilityGenerator.Units = haz.Units
            ' Added through the dictionary, so the usual add events, undo handling and unit
            ' handlers apply as for an interactive add.
            myFragCurves.Add(haz, dbtHazGUIDFCPair.Value)
            processedGUIDs.Add(dbtHazGUIDFCPair.Key)
        Next

        ' Keys are removed after the loop because removing them while enumerating the same
        ' dictionary would break the enumeration.
        For Each processedGUID In processedGUIDs
            _resDat.HazFragMap.Remove(processedGUID)
        Next

        ' Every entry is recorded in processedGUIDs, so the map is empty here and _resDat is
        ' cleared.
        If _resDat.HazFragMap.Count = 0 Then _resDat = Nothing
    End Sub


    ''' <summary>
    ''' Only prepares the log; it adds no entries, whether or not _resDat still holds data.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Nested linear search across all threats' hazards; returns the first match or Nothing.
    ''' </summary>
    Private Shared Function FindHazard(ByVal withGUID As Guid, ByVal inDBTs As IEnumerable(Of DesignBasisThreat)) As Hazard
        For Each dbt In inDBTs
            For Each haz In dbt.Hazards
                If haz.GUID = withGUID Then Return haz
            Next
        Next
        Return Nothing
    End Function

#End Region

#End Region

#Region " HELPERS "

    Private Sub myFragCurves_AddingItem(ByVal sender As Object, ByVal args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddingItem
        ' The addition context is built, and the event raised, only when AddingFragilityCurve has
        ' subscribers.
        If AddingFragilityCurveEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of Fragile, Hazard, FragilityCurve)(Me, args)
            RaiseEvent AddingFragilityCurve(Me, args)
        End If
    End Sub

    Private Sub myFragCurves_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AfterAddingItem
        RaiseEvent AfterAddingFragilityCurve(Me, args)
    End Sub

    Private Sub myFragCurves_AddedItem(ByVal sender As Object, ByVal args As ModifiedDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddedItem
        ' The property change is announced before the undo pack is made.
        RaisePropertyChanged(FRAG_CURVES_TAG)
        Dim undos As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableDictionaryAdd(Of Hazard, FragilityCurve)(myFragCurves, AddedFragilityCurveEvent, args, GetTypeAndIDString(), "")
        ' AddedFragilityCurve, and so the attaching of hazard unit handlers, happens only when the
        ' helper returns an undo pack.
        If undos IsNot Nothing Then RaiseEvent AddedFragilityCurve(Me, New ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)(args, undos))
    End Sub

    Private Sub myFragCurves_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddItemCanceled
        RaiseEvent AddFragilityCurveCanceled(Me, args)
    End Sub

    Private Sub myFragCurves_RemovingItem(ByVal sender As Object, ByVal args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemovingItem
        ' Same subscriber-gated pattern as additions, using a removal context.
        If RemovingFragilityCurveEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of Fragile, Hazard, FragilityCurve)(Me, args)
            RaiseEvent RemovingFragilityCurve(Me, args)
        End If
    End Sub

    Private Sub myFragCurves_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AfterRemovingItem
        RaiseEvent AfterRemovingFragilityCurve(Me, args)
    End Sub

    Private Sub myFragCurves_RemovedItem(ByVal sender As Object, ByVal args As ModifiedDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemovedItem
        RaisePropertyChanged(FRAG_CURVES_TAG)
        ' Mirrors the add case; RemovedFragilityCurve, which detaches the unit handler, fires only
        ' when a pack is returned.
        Dim undos As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableDictionaryRemove(Of Hazard, FragilityCurve)(myFragCurves, RemovedFragilityCurveEvent, args, GetTypeAndIDString(), "")
        If undos IsNot Nothing Then RaiseEvent RemovedFragilityCurve(Me, New ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)(args, undos))
    End Sub

    Private Sub myFragCurves_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemoveItemCanceled
        RaiseEvent RemoveFragilityCurveCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Keeps one curve per hazard. E.g. if hazard H already has curve A, adding B for H is
    ''' cancelled with an error-category reason naming A.
    ''' </summary>
    Private Sub me_AddingFragilityCurve(ByVal sender As IFragile, ByVal args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles Me.AddingFragilityCurve
        Dim fc As FragilityCurve = Nothing
        myFragCurves.TryGetValue(args.Dependent, fc)
        If fc IsNot Nothing Then args.CancelWithReason("A fragile element can have only 1 fragility for any given hazard.  " + FirstCharUpper(GetTypeAndIDString()) + " already has a fragility assigned to " + args.Dependent.GetTypeAndIDString() + "(" + fc.StringID + ")", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Clones every curve but reuses the same hazard instances as keys. Each clone's identifiers
    ''' are taken into IDMapManager, and when UIDs are not copied the clone's new GUID is recorded
    ''' as well.
    ''' </summary>
    Private Sub DuplicateAll(ByVal from As IReadOnlyDictionary(Of Hazard, FragilityCurve), ByVal into As IDictionary(Of Hazard, FragilityCurve), ByVal copyUID As Boolean)
        For Each haz_fc_pair In from
            Dim fcCopy As FragilityCurve = DirectCast(haz_fc_pair.Value.Clone(copyUID), FragilityCurve)
            into.Add(haz_fc_pair.Key, fcCopy)
            IDMapManager.AbsorbFrom(fcCopy)
            If Not copyUID Then IDMapManager(fcCopy) = fcCopy.GUID
        Next
    End Sub

    ''' <summary>
    ''' Pairs with the removal handler below so a hazard holds a unit handler only while it keys a
    ''' curve.
    ''' </summary>
    Private Sub me_AddedFragilityCurve(ByVal sender As IFragile, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles Me.AddedFragilityCurve
        AddHazardHandlers(args.Dependent)
    End Sub

    Private Sub me_RemovedFragilityCurve(ByVal sender As IFragile, ByVal args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles Me.RemovedFragilityCurve
        RemoveHazardHandlers(args.Dependent)
    End Sub

    ''' <summary>
    ''' Keeps a curve's probability units equal to its hazard's units; a hazard no longer in the map
    ''' is ignored.
    ''' </summary>
    Private Sub hazard_ChangedUnits(ByVal sender As Hazard, ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        Dim fc As FragilityCurve = Nothing
        If myFragCurves.TryGetValue(sender, fc) Then
            fc.ProbabilityGenerator.Units = args.NewValue
        End If
    End Sub

    Private Sub AddHazardHandlers(ByVal haz As Hazard)
        ' Nothing keys are skipped; NullHazard keys still get a handler.
        If haz IsNot Nothing Then AddHandler haz.ChangedUnits, AddressOf hazard_ChangedUnits
    End Sub

    Private Sub RemoveHazardHandlers(ByVal haz As Hazard)
        If haz IsNot Nothing Then RemoveHandler haz.ChangedUnits, AddressOf hazard_ChangedUnits
    End Sub

#End Region

#Region " SHARED "

    ''' <summary>
    ''' Registers both message prototypes before any instance can log. {0} receives the entity's
    ''' type and ID, and {1} the curve's, as passed in CheckFragilityCurve.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_FRAG_CURVES) = MakePrototype(LogCategories.WARNING,
                                                                 "{0} does not have any assigned fragility curves.",
                                                                 "A fragile entity that has no fragility curves will not break as a direct result of a hazard.",
                                                                 New String() {"If this is your intent for this entity, then you can safely ignore this message.",
                                                                               "The type and name of this fragile entity."})
        LOGENTMGR.Prototype(ERRS.UNASSIGNED_FRAG_CURVE) = MakePrototype(LogCategories.Error,
                                                                        "{0}/{1} has not been assigned to a hazard.",
                                                                        "A fragility curve must be associated with a specific hazard.",
                                                                        New String() {"The type and name of this fragile entity."})
        LOGENTMGR.AssertEntityType(GetType(Fragile))
    End Sub

#End Region

#Region " CTOR(s) "

    ''' <summary>
    ''' The dictionary starts with room for four hazards; no deserialized data is pending.
    ''' </summary>
    Public Sub New(Optional ByVal name As String = "")
        MyBase.New(name, True, True)

        myFragCurves = New ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)(4,
                                                                                   UniquelyIdentifiedComparer(Of Hazard).INSTANCE)
        _resDat = Nothing
    End Sub

    ''' <summary>
    ''' Copies base state, then clones the source's curves into a new dictionary; any unresolved
    ''' deserialization data of the source is not carried over.
    ''' </summary>
    Public Sub New(ByVal copy As Fragile, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        myFragCurves = New ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)(4,
                                                                                   UniquelyIdentifiedComparer(Of Hazard).INSTANCE)
        _resDat = Nothing
        DuplicateAll(copy.FragilityCurves, myFragCurves, copyUID)
    End Sub

#End Region

End Class
