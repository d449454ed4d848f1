' Keeps, for a site entity that can fail, a map from each hazard to the fragility curve that
' applies to it, and turns that map's add and remove events into the entity's own events. Curves
' read from an archive or taken from a copied entity are first held in a staging map keyed by
' hazard GUID. They are moved into the live dictionary only when ResolveAllReferences finds each
' hazard among the power utility's design basis threats. After a curve is added, the entity
' listens for its hazard's unit changes. It also watches every design basis threat so that a curve
' is dropped when its hazard is removed. Changing the site moves these threat handlers to the new
' power utility.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing

Public MustInherit Class UnreliableFragileSiteEntity : Inherits UnreliableSiteEntity : Implements IFragile

#Region "Events"

    ''' <inheritdoc/>
    Public Event AddingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.AddingFragilityCurve

    ''' <inheritdoc/>
    Public Event AfterAddingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.AfterAddingFragilityCurve

    ''' <inheritdoc/>
    Public Event AddedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.AddedFragilityCurve

    ''' <inheritdoc/>
    Public Event AddFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.AddFragilityCurveCanceled

    ''' <inheritdoc/>
    Public Event RemovingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.RemovingFragilityCurve

    ''' <inheritdoc/>
    Public Event AfterRemovingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.AfterRemovingFragilityCurve

    ''' <inheritdoc/>
    Public Event RemovedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.RemovedFragilityCurve

    ''' <inheritdoc/>
    Public Event RemoveFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) _
        Implements IFragile.RemoveFragilityCurveCanceled

    Public Event ChangingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))

    Public Event AfterChangingFragilityCurve As EventHandler(Of IFragile, ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve))

    Public Event ChangedFragilityCurve As EventHandler(Of IFragile, ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve))

    Public Event ChangeFragilityCurveCanceled As EventHandler(Of IFragile, ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve))

#End Region

#Region "Constants"

    ''' <summary>
    ''' Serves both as the archive tag for the curve map and as the property name raised when the
    ''' map changes.
    ''' </summary>
    Private Const FRAG_CURVES_TAG As String = "FragilityCurves"

#End Region

#Region "Logging"

    '****FIELDS****'
    Private Enum ERRS As Integer
        ''' <summary>
        ''' Warning raised when the site has hazards but this entity maps none of them to a curve.
        ''' </summary>
        NO_FRAG_CURVES
        ''' <summary>
        ''' Error raised when a curve's hazard cannot be found or is a NullHazard placeholder.
        ''' </summary>
        UNASSIGNED_FRAG_CURVE
    End Enum

    ''' <summary>
    ''' The prototypes for both codes are set up in the shared constructor before any entry is
    ''' added.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(UnreliableFragileSiteEntity), False)

    ''' <summary>
    ''' Kept separately because CompressLogEntries needs this prototype's tag to group repeated
    ''' warnings.
    ''' </summary>
    Private Shared _NoFragCurvesPrototype As LogEntryPrototype

#Region "Properties"

    '****PROPERTIES****'
    Private Shared ReadOnly Property NoFragCurvesPrototype() As LogEntryPrototype
        Get
            Return _NoFragCurvesPrototype
        End Get
    End Property

#End Region

#End Region

#Region "Properties"

    '****PROPERTIES****'
    Protected WithEvents myApp As Driver

    Protected WithEvents myPowerUtil As PowerUtility

    ''' <summary>
    ''' Declared WithEvents, so the handlers in the event handler region are wired to whichever
    ''' dictionary is currently assigned here.
    ''' </summary>
    Private WithEvents myFragCurves As ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)

#End Region

    ''' <inheritdoc/>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        ' The base entries are loaded first, then the fragility entries are added on top of them.
        MyBase.LoadPropertyEntries(pe, sr)
        LoadFragilePropertyEntries(pe)
    End Sub

    ''' <inheritdoc cref="IFragile.FindHazard(FragilityCurve)"/>
    Public Function FindHazard(forFC As FragilityCurve) As Hazard _
        Implements IFragile.FindHazard
        ' This is a linear search that compares curves by reference, so an equal but separate
        ' curve is not found. When several keys hold the same curve, the first one enumerated is
        ' returned.
        For Each pair As KeyValuePair(Of Hazard, FragilityCurve) In FragilityCurves
            If pair.Value Is forFC Then Return pair.Key
        Next
        ' Nothing means the curve is not in this entity's map, and CheckFragilityCurve reports
        ' that as an unassigned curve.
        Return Nothing
    End Function

    ''' <inheritdoc cref="IFragile.FragilityCurves"/>
    Public ReadOnly Property FragilityCurves() As IDictionaryWithUndo(Of Hazard, FragilityCurve) _
        Implements IFragile.FragilityCurves
        Get
            Return myFragCurves
        End Get
    End Property

    ''' <inheritdoc cref="IFragile.FragilityCurve(Hazard)"/>
    Default Public Property FragilityCurve(haz As Hazard) As FragilityCurve _
        Implements IFragile.FragilityCurve
        Get
            ' TryGetValue leaves toReturn as Nothing when the hazard has no curve, so a missing
            ' hazard gives Nothing instead of throwing.
            Dim toReturn As FragilityCurve = Nothing
            myFragCurves.TryGetValue(haz, toReturn)
            Return toReturn
        End Get
        Set
            ' The current value is read first so the undo description can name both the old and
            ' the new curve. A missing one is shown as "None".
            Dim preVal As FragilityCurve = Me.FragilityCurve(haz)
            Dim oldStr As String = If(preVal Is Nothing, "None", preVal.StringID),
                newStr As String = If(Value Is Nothing, "None", Value.StringID)
            Dim upack As New UndoPack("Change of fragility curve for " & haz.GetTypeAndIDString() & " in " & GetTypeAndIDString() & " from " & oldStr & " to " & newStr & ".")
            ' All changes go through the overload that takes an undo pack, so this setter is only
            ' a wrapper that builds a description.
            Me.FragilityCurve(haz, upack) = Value
        End Set
    End Property
    ''' <inheritdoc cref="IFragile.FragilityCurve(Hazard, IUndoPack)"/>
    Default Public WriteOnly Property FragilityCurve(haz As Hazard, undos As IUndoPack) As FragilityCurve _
        Implements IFragile.FragilityCurve
        Set
            ' The dictionary records the change in the given undo pack, so callers that batch
            ' several changes can pass one shared pack.
            myFragCurves.Item(haz, undos) = Value
        End Set
    End Property

#Region "Logging"

    ''' <inheritdoc/>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes come first, followed by this class's own two prototypes.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub
    Public Overridable Sub LoadFragilePropertyEntries(pe As PropertyEntry) _
        Implements IFragile.LoadFragilePropertyEntries
        UtilFuncs.LoadFragilePropertyEntries(Me, pe)
    End Sub

    ''' <summary>
    ''' Registers all of the entries used for logging on <see cref="UnreliableFragileSiteEntity"/>.
    ''' </summary>
    ''' <param name="reg">The <see cref="LogEntryRegistry(Of Integer, String)"/> to register to.</param>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Entries for the base reliability type are registered along with this class's own
        ' entries, so one call covers both levels.
        Unreliable(Of FailureMode).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Performs standardized procedures to compress the log entries of unreliable, fragile entities.
    ''' </summary>
    ''' <param name="errLog">The <see cref="Log"/> that entries are being compressed for.</param>
    ''' <param name="entTypeName">The type <see cref="String"/> to declare for the fragile entities with the compressed messages.</param>
    ''' <param name="threshold">The threshold number of added entries to cause the compression of messages.</param>
    Public Shared Sub CompressLogEntries(errLog As Log, Optional entTypeName As String = "unreliable fragile entities", Optional threshold As Integer = 10)
        Unreliable(Of FailureMode).CompressLogEntries(errLog, entTypeName, threshold)
        ' Only the "no fragility curves" warning is grouped here. Once at least threshold such
        ' entries exist, they are merged into one bulk message under entTypeName.
        UtilFuncs.CompressMessagesInLogThreshold(errLog, NoFragCurvesPrototype.Tag.ToString(), threshold, entTypeName)
    End Sub

    ''' <summary>
    ''' Checks whether this entity has any fragility curves when its site has hazards.
    ''' </summary>
    Public Overridable Function CheckHasFragilityCurves(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' An entity on a site with no hazards cannot break from one, so having no curves is not
        ' reported.
        If (Not Site.HasAnyHazards) Then Return errLog

        'If this element does not have an assigned fragility curve, then warning
        If (myFragCurves.Count = 0) Then _
            LOGENTMGR.AddEntryIf(ERRS.NO_FRAG_CURVES, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()))

        Return errLog
    End Function
    ''' <inheritdoc cref="IFragile.CheckFragilityCurve"/>
    Public Overridable Function CheckFragilityCurve(fc As FragilityCurve, Optional errLog As Log = Nothing) As Log _
        Implements IFragile.CheckFragilityCurve
        ValidateLog(errLog)

        ' The curve must be mapped by reference. A curve passed in that this entity does not hold
        ' gives Nothing here and is reported as unassigned.
        Dim h As Hazard = FindHazard(fc)

        ' A NullHazard is put in place during reference resolution when the stored hazard GUID
        ' matched no threat. It counts as unassigned, the same as a missing key.
        If (h Is Nothing OrElse h.IsNull) Then
            LOGENTMGR.AddEntryIf(ERRS.UNASSIGNED_FRAG_CURVE, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString()), fc.GetTypeAndIDString())
        End If
        ' The curve's own checks run even after an unassigned error, so one pass collects every
        ' problem.
        fc.VerifyUsability(GetTypeAndIDString(), errLog)
        Return errLog
    End Function
    ''' <summary>
    ''' Checks each of the fragility curves of this entity.
    ''' </summary>
    Public Overridable Function CheckFragilityCurves(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Each curve is checked in turn, and all entries go into the same log.
        For Each p In myFragCurves
            CheckFragilityCurve(p.Value, errLog)
        Next

        Return errLog
    End Function
    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        ' Per-curve problems are logged before the check for an empty map. Only one of these two
        ' can add entries for a given map: curves exist, or the map is empty.
        CheckFragilityCurves(errLog)
        CheckHasFragilityCurves(errLog)

        Return errLog
    End Function

#End Region

#Region "Equality"

    ''' <inheritdoc/>
    Public Overrides Function Equals(obj As Object) As Boolean
        If (obj Is Me) Then Return True

        Dim other As UnreliableFragileSiteEntity = TryCast(obj, UnreliableFragileSiteEntity)
        ' Structural equality is handed to the = operator after the type check.
        Return other IsNot Nothing AndAlso Me = other
    End Function
    ''' <inheritdoc/>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True

        ' Base identity and state must match before the curve maps are compared.
        If (Not MyBase.Equals(other, idMap)) Then Return False

        Dim p As UnreliableFragileSiteEntity = TryCast(other, UnreliableFragileSiteEntity)
        If (p Is Nothing) Then Return False

        ' The map is compared with the default item comparison. idMap is used only by the base
        ' comparison.
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(myFragCurves, p.myFragCurves, Nothing)
    End Function
    ''' <inheritdoc/>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True

        'Check the non-Identity values of ancestor classes
        If (Not MyBase.NonGUIDEquals(other)) Then Return False

        Dim p As UnreliableFragileSiteEntity = TryCast(other, UnreliableFragileSiteEntity)
        If (p Is Nothing) Then Return False

        ' Counts are compared first so that maps of different sizes fail without comparing any
        ' items.
        If (myFragCurves.Count <> p.myFragCurves.Count) Then Return False

        ' Curves are compared without their GUIDs, so a copy whose curves got new identities can
        ' still compare equal here.
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(myFragCurves, p.myFragCurves, IUniquelyIdentified.NonGUIDComparer(Of FragilityCurve).INSTANCE)
    End Function
    ''' <summary>
    ''' The two sides are equal when they are the same reference, or when both the base reliability
    ''' state and the curve maps match.
    ''' </summary>
    Public Shared Operator =(o1 As UnreliableFragileSiteEntity, o2 As UnreliableFragileSiteEntity) As Boolean
        If (o1 Is o2) Then Return True

        If (Not CType(o1, Unreliable(Of FailureMode)) = CType(o2, Unreliable(Of FailureMode))) Then Return False

        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(o1.myFragCurves, o2.myFragCurves, Nothing)
    End Operator
    Public Shared Operator <>(o1 As UnreliableFragileSiteEntity, o2 As UnreliableFragileSiteEntity) As Boolean
        ' Defined as the exact negation of =.
        Return Not o1 = o2
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Holds curves keyed by hazard GUID until the hazards can be looked up as live objects.
    ''' </summary>
    Private Class ResolveData

        Public Property HazFragMap As System.Collections.Generic.IDictionary(Of Guid, FragilityCurve)

    End Class
    ''' <summary>
    ''' Nothing means there is nothing left to resolve. Deserialize and the copy constructor are the
    ''' only places that set this to a map.
    ''' </summary>
    Private _resDat As ResolveData

    ''' <inheritdoc/>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                        forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' An empty map writes no tag at all, and Deserialize passes defaults for when the tag is
        ' absent.
        If (Not myFragCurves.IsNullOrEmpty()) Then
            ' Hazards are stored by identifier rather than by reference, which is why loading has
            ' to match them up again later.
            Dim hazMap = myFragCurves.ExtractUIDs()
            into.AddObject(FRAG_CURVES_TAG, hazMap)
        End If

        Return errLog
    End Function
    ''' <inheritdoc/>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                          forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' Only the staging data is filled here. The hazards are matched later in
        ' ResolveAllReferences, once the threats they belong to can be searched.
        _resDat = New ResolveData() With {.HazFragMap = ExtractObject(Of System.Collections.Generic.IDictionary(Of Guid, FragilityCurve))(from, FRAG_CURVES_TAG, Nothing, Nothing, Me.GUID.ToString(), "No Fragility Curves")}

        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If (_resDat IsNot Nothing) Then
            ' An empty or missing staging map leaves the live dictionary unchanged and just clears
            ' the staging data.
            If (_resDat.HazFragMap.IsNullOrEmpty()) Then
                _resDat = Nothing
                Exit Sub
            End If

            Dim powUtil As PowerUtility = mySite.PowerUtility,
                haz As Hazard,
                toRemove As New List(Of Guid)(_resDat.HazFragMap.Count)

            For Each p In _resDat.HazFragMap
                ' The GUID is looked up through every design basis threat of the site's power
                ' utility.
                haz = FindHazard(p.Key, powUtil.FailureModes)
                ' An unmatched GUID still keeps its curve, placed under a NullHazard.
                ' CheckFragilityCurve later reports it as unassigned instead of silently losing
                ' it.
                If (haz Is Nothing) Then haz = New NullHazard()
                ' The curve's probability generator takes the units of the matched hazard. It has
                ' no such units if the hazard is a NullHazard.
                If (p.Value?.ProbabilityGenerator IsNot Nothing) Then p.Value.ProbabilityGenerator.Units = haz.Units

                ' The add goes through the observable dictionary, so the adding events fire. These
                ' include the duplicate-hazard check, which can cancel the add.
                myFragCurves.Add(haz, p.Value)
                ' Keys are collected and removed after the loop, because removing them while
                ' enumerating the map would throw.
                toRemove.Add(p.Key)
            Next

            ' Every iteration adds its key to toRemove, so this loop empties the staging map.
            For Each g In toRemove
                _resDat.HazFragMap.Remove(g)
            Next

            ' Clearing the staging data makes a second call do nothing.
            If (_resDat.HazFragMap.Count = 0) Then _resDat = Nothing
        End If
    End Sub

    ''' <inheritdoc/>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' Resolving always consumes the whole staging map, so nothing more is left to report here.
        ValidateLog(errLog)
        Return errLog
    End Function

#End Region

#Region "Event Handlers"

    Private Sub myFragCurves_AddingItem(sender As Object, args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddingItem
        ' The removal context is built only when some handler listens to AddingFragilityCurve.
        If (AddingFragilityCurveEvent Is Nothing) Then Exit Sub

        args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of UnreliableFragileSiteEntity, Hazard, FragilityCurve)(Me, args)
        RaiseEvent AddingFragilityCurve(Me, args)
    End Sub
    Private Sub myFragCurves_AfterAddingItem(sender As Object, args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AfterAddingItem
        RaiseEvent AfterAddingFragilityCurve(Me, args)
    End Sub
    Private Sub myFragCurves_AddedItem(sender As Object, args As ModifiedDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddedItem
        RaisePropertyChanged(FRAG_CURVES_TAG)

        ' The undo pack records the addition so it can be reversed. The Added event is raised only
        ' when a pack comes back.
        Dim upack As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableDictionaryAdd(myFragCurves, AddedFragilityCurveEvent, args, GetTypeAndIDString(), "")
        If (upack IsNot Nothing) Then RaiseEvent AddedFragilityCurve(Me, New ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)(args, upack))
    End Sub
    Private Sub myFragCurves_AddItemCanceled(sender As Object, args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AddItemCanceled
        RaiseEvent AddFragilityCurveCanceled(Me, args)
    End Sub

    Private Sub myFragCurves_RemovingItem(sender As Object, args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemovingItem
        ' As with adding, the context is built only when a listener exists.
        If (RemovingFragilityCurveEvent Is Nothing) Then Exit Sub

        args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of UnreliableFragileSiteEntity, Hazard, FragilityCurve)(Me, args)
        RaiseEvent RemovingFragilityCurve(Me, args)
    End Sub
    Private Sub myFragCurves_AfterRemovingItem(sender As Object, args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.AfterRemovingItem
        RaiseEvent AfterRemovingFragilityCurve(Me, args)
    End Sub
    Private Sub myFragCurves_RemovedItem(sender As Object, args As ModifiedDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemovedItem
        RaisePropertyChanged(FRAG_CURVES_TAG)

        ' This records an undoable removal in the same way as the add path.
        Dim upack As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableDictionaryRemove(myFragCurves, RemovedFragilityCurveEvent, args, GetTypeAndIDString(), "")
        If (upack IsNot Nothing) Then RaiseEvent RemovedFragilityCurve(Me, New ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)(args, upack))
    End Sub
    Private Sub myFragCurves_RemoveItemCanceled(sender As Object, args As ModifyDependentValueCanceledEventArgs(Of Hazard, FragilityCurve)) Handles myFragCurves.RemoveItemCanceled
        RaiseEvent RemoveFragilityCurveCanceled(Me, args)
    End Sub

    Private Sub DuplicateAll(from As IReadOnlyDictionary(Of Hazard, FragilityCurve), into As IDictionary(Of Hazard, FragilityCurve), copyUID As Boolean)
        Dim copy As FragilityCurve
        For Each p As KeyValuePair(Of Hazard, FragilityCurve) In from
            ' Each curve is cloned, and its identity is kept only when copyUID is true.
            copy = DirectCast(p.Value.Clone(copyUID), FragilityCurve)
            into.Add(p.Key, copy)
            IDMapManager.AbsorbFrom(copy)
            ' Without copyUID the clone has a new GUID, which is recorded in the ID map here.
            If (Not copyUID) Then IDMapManager(copy) = copy.GUID
        Next
    End Sub
    Private Sub me_AddingFragilityCurve(sender As IFragile, args As ModifyingDependentValueEventArgs(Of Hazard, FragilityCurve)) Handles Me.AddingFragilityCurve
        Dim existing As FragilityCurve = Nothing
        ' Existing keys are matched using the dictionary's UniquelyIdentifiedComparer of Hazard,
        ' not by reference. For example, if hazard H already maps to curve A, adding curve B for H
        ' is canceled with an error naming A.
        myFragCurves.TryGetValue(args.Dependent, existing)

        If (existing IsNot Nothing) Then
            args.CancelWithReason("A fragile element can have only 1 fragility for any given hazard.  " & FirstCharUpper(GetTypeAndIDString()) & " already has a fragility assigned to " & args.Dependent.GetTypeAndIDString() & "(" & existing.StringID & ")", LogCategories.Error)
            Exit Sub
        End If
    End Sub

    Private Shared Function FindHazard(withGUID As Guid, inDBTs As IEnumerable(Of DesignBasisThreat)) As Hazard
        For Each dbt In inDBTs
            For Each haz In dbt.Hazards
                ' ResolveID maps the stored GUID through the threat's ID translation before
                ' comparing. Threats are searched in order, and the first matching hazard wins.
                If (dbt.ResolveID(withGUID) = haz.GUID) Then Return haz
            Next
        Next
        Return Nothing
    End Function

    Private Sub me_AddedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles Me.AddedFragilityCurve
        ' The hazard's unit changes are tracked only while it has a curve on this entity. The
        ' handler is removed again in me_RemovedFragilityCurve.
        AddHazardHandlers(args.Dependent)
    End Sub
    Private Sub me_RemovedFragilityCurve(sender As IFragile, args As ModifiedDependentValueWithUndoEventArgs(Of Hazard, FragilityCurve)) Handles Me.RemovedFragilityCurve
        RemoveHazardHandlers(args.Dependent)
    End Sub

    Private Sub hazard_ChangedUnits(sender As Hazard, args As ModifiedValueWithUndoEventArgs(Of String))
        Dim fc As FragilityCurve = Nothing

        ' A sender with no curve here is ignored.
        If (myFragCurves.TryGetValue(sender, fc)) Then
            ' Units follow the hazard's new value when the curve has a probability generator.
            If (fc?.ProbabilityGenerator IsNot Nothing) Then fc.ProbabilityGenerator.Units = args.NewValue
        End If
    End Sub
    Private Sub AddHazardHandlers(haz As Hazard)
        ' The same method handler is used for every hazard, so add and remove calls must pair up
        ' to avoid duplicate handlers.
        If (haz Is Nothing) Then Exit Sub

        AddHandler haz.ChangedUnits, AddressOf hazard_ChangedUnits
    End Sub
    Private Sub RemoveHazardHandlers(haz As Hazard)
        If (haz Is Nothing) Then Exit Sub

        RemoveHandler haz.ChangedUnits, AddressOf hazard_ChangedUnits
    End Sub

    Private Sub AddDBTHandlers(dbt As DesignBasisThreat)
        AddHandler dbt.RemovedHazard, AddressOf dbt_RemovedHazard
    End Sub
    Private Sub RemoveDBTHandlers(dbt As DesignBasisThreat)
        RemoveHandler dbt.RemovedHazard, AddressOf dbt_RemovedHazard
    End Sub

    Private Sub dbt_RemovedHazard(sender As DesignBasisThreat, args As ModifiedListWithUndoEventArgs(Of Hazard))
        ' The curve is removed into the threat's undo pack, so undoing the hazard removal can
        ' bring back the curve too.
        myFragCurves.Remove(args.Item, args.UndoPack)
    End Sub

    Private Sub myPowerUtil_AddedFailureMode(sender As IUnreliable(Of DesignBasisThreat), args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) Handles myPowerUtil.AddedFailureMode
        ' The handler is attached to each threat that joins the power utility, so curves stay in
        ' step with hazards of threats added later.
        AddDBTHandlers(args.Item)
    End Sub
    Private Sub myPowerUtil_RemovedFailureMode(sender As IUnreliable(Of DesignBasisThreat), args As ModifiedListWithUndoEventArgs(Of DesignBasisThreat)) Handles myPowerUtil.RemovedFailureMode
        RemoveDBTHandlers(args.Item)
    End Sub

    Private Sub RemoveAllDBTHandlers(fromUtil As PowerUtility)
        If (fromUtil Is Nothing) Then Exit Sub

        For Each dbt In fromUtil.FailureModes
            RemoveDBTHandlers(dbt)
        Next
    End Sub
    Private Sub AddAllDBTHandlers(fromUtil As PowerUtility)
        If (fromUtil Is Nothing) Then Exit Sub

        For Each dbt In fromUtil.FailureModes
            AddDBTHandlers(dbt)
        Next
    End Sub

    Private Sub me_ChangedSite(sender As ISiteEntity, args As ModifiedValueWithUndoEventArgs(Of Site)) Handles MyBase.ChangedSite
        ' Assigning the WithEvents field moves the failure-mode handlers from the old power
        ' utility to the new one. The threat handlers below are moved by hand.
        myPowerUtil = args.NewValue?.PowerUtility

        Dim preUtil As PowerUtility = args.OldValue?.PowerUtility
        ' The old threats' handlers are removed first, so a threat that is still shared does not
        ' end up with two handlers.
        RemoveAllDBTHandlers(preUtil)
        AddAllDBTHandlers(myPowerUtil)
    End Sub

#End Region

#Region "Constructors"

    Shared Sub New()
        ' This prototype has a bulk wording used when CompressLogEntries merges repeated warnings.
        _NoFragCurvesPrototype = MakePrototypeWithBulk(LogCategories.Warning, "{0} does not have any assigned fragility curves.", "A fragile entity that has no fragility curves will not break as a direct result of a hazard.  If this is your intent for this entity, then you can safely ignore this message.", "{0} entities do not have any assigned fragility curves.", New String() {"The type and name of this fragile entity."})
        LOGENTMGR.Prototype(ERRS.NO_FRAG_CURVES) = NoFragCurvesPrototype
        ' This message has two slots: the entity's type and name, then the curve's type and ID.
        LOGENTMGR.Prototype(ERRS.UNASSIGNED_FRAG_CURVE) = MakePrototype(LogCategories.Error, "{0}/{1} has not been assigned to a hazard.", "A fragility curve must be associated with a specific hazard.", New String() {"The type and name of this fragile entity."})
        LOGENTMGR.AssertEntityType(GetType(UnreliableFragileSiteEntity))
    End Sub

    Public Sub New()
        MyBase.New()

        ' The default constructor takes its site from the global driver and sets it directly,
        ' while the other constructors get it from the base class.
        myApp = Driver.INSTANCE
        ' The initial capacity is 4. Hazards are keyed by their unique identity through the
        ' comparer.
        myFragCurves = New ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)(4, UniquelyIdentifiedComparer(Of Hazard).INSTANCE)
        _resDat = Nothing
        mySite = Driver.INSTANCE.Site
        myPowerUtil = mySite.PowerUtility

        ' Threat handlers are attached at construction so hazard removals are followed from the
        ' start.
        AddAllDBTHandlers(myPowerUtil)
    End Sub
    Public Sub New(s As Site)
        Me.New(s, String.Empty)
    End Sub
    Public Sub New(s As Site, name As String)
        MyBase.New(s, name)

        myApp = Driver.INSTANCE
        myFragCurves = New ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)(4, UniquelyIdentifiedComparer(Of Hazard).INSTANCE)
        _resDat = Nothing
        ' The site may be Nothing here, and in that case no threat handlers are attached.
        myPowerUtil = mySite?.PowerUtility

        AddAllDBTHandlers(myPowerUtil)
    End Sub
    Public Sub New(copy As UnreliableFragileSiteEntity, Optional copyUID As Boolean = False)
        ' The copy keeps the source's site.
        Me.New(copy, copy.Site, copyUID)
    End Sub
    Public Sub New(copy As UnreliableFragileSiteEntity, s As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, s, copyUID)

        myApp = Driver.INSTANCE
        myFragCurves = New ObservableDictionaryWithUndo(Of Hazard, FragilityCurve)(4, UniquelyIdentifiedComparer(Of Hazard).INSTANCE)
        _resDat = Nothing
        myPowerUtil = mySite.PowerUtility

        AddAllDBTHandlers(myPowerUtil)
        ' Curves are cloned into the staging map by hazard GUID instead of being added directly.
        ' ResolveAllReferences then matches them against the threats of the new site s, which may
        ' differ from the source's site.
        If (copy.myFragCurves.Count <> 0) Then
            _resDat = New ResolveData() With {.HazFragMap = New Dictionary(Of Guid, FragilityCurve)(copy.myFragCurves.Count)}
            Dim copied As FragilityCurve
            For Each p As KeyValuePair(Of Hazard, FragilityCurve) In copy.myFragCurves
                copied = DirectCast(p.Value.Clone(copyUID), FragilityCurve)
                _resDat.HazFragMap.Add(p.Key.GUID, copied)
                ' The ID map takes in the clone's identifiers, so references to the source curve
                ' can be turned into references to its copy.
                IDMapManager.AbsorbFrom(copied)
                If (Not copyUID) Then IDMapManager(copied) = copied.GUID
            Next
        End If
    End Sub

#End Region

End Class
