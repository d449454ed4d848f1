Imports System.Linq
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Data
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Parsing
Imports Common.Serialization
Imports Common.Structures
Imports Common.Undoing
Imports Common.Units
Imports Common.Util

''' <summary>
''' Represents an entity that can be part of a service configuration but not all operations required of it are deterministic.
''' </summary>
''' <typeparam name="SpecT">The type of specification used this this asset, if any.</typeparam>
Public MustInherit Class SpecifiedUnreliableSiteEntity(Of SpecT As Specification)
    Inherits UnreliableSiteEntity
    Implements ISpecified(Of SpecT), ISpecifiedBase

#Region " Events "

#Region " ISpecified Members "

    ''' <summary>
    ''' Event raised when a specification is being added to the baseline technology.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology to which specification is being added</item>
    ''' <item>EVENT ARGS: <see cref="ModifyingListEventArgs"></see> ONLY MODIFY THROUGH ACCESSORS OR PROPERTY CHANGE FUNCTIONS.</item>
    ''' <item>EVENT DATA: <see cref="ModifyingCollectionEventArgs">items being added to the design.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AddingSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AddingSpecification

    ''' <summary>
    ''' Event raised after a specification is added to a baseline technology or the addition was aborted.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology to which specification is added</item>
    ''' <item>EVENT ARGS: <see cref="ModifyingListEventArgs">State of the baseline technology's design list.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifyingListEventArgs">items being added to the baseline technology's design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AfterAddingSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AfterAddingSpecification

    ''' <summary>
    ''' Event raised when a specification was added to the baseline technology.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology to which specification is added</item>
    ''' <item>EVENT ARGS: <see cref="ModifiedListWithUndoEventArgs">State of the baseline technology's design list.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifiedListWithUndoEventArgs">items added to the baseline technology's design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AddedSpecification As EventHandler(Of ISpecified(Of SpecT), ModifiedListWithUndoEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AddedSpecification

    ''' <summary>
    ''' Event raised when a specification addition was cancelled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: utility to which specification addition was cancelled</item>
    ''' <item>EVENT ARGS: <see cref="ModifyListCanceledEventArgs"></see></item>
    ''' <item>EVENT DATA: <see cref="ModifyListCanceledEventArgs">item whose addition was canceled.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AddSpecificationCanceled As EventHandler(Of ISpecified(Of SpecT), ModifyListCanceledEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AddSpecificationCanceled

    ''' <summary>
    ''' Event raised when a specification is being removed from the baseline technology.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology from which specification is being removed</item>
    ''' <item>EVENT ARGS: <see cref="ModifyingListEventArgs">State of the baseline technology's specifications list.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifyingListEventArgs">item being removed from the baseline technology's specifications list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event RemovingSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).RemovingSpecification

    ''' <summary>
    ''' Event raised after a specification is or attempted to be removed from the baseline technology.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology from which specification is removed.</item>
    ''' <item>EVENT ARGS: <see cref="ModifyingListEventArgs">State of the baseline technology's specifications list.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifyingListEventArgs">item being removed from the baseline technology's specifications list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AfterRemovingSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingListEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AfterRemovingSpecification

    ''' <summary>
    ''' Event raised when a specification was removed from the specifications collection.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: baseline technology from which specification is removed</item>
    ''' <item>EVENT ARGS: <see cref="ModifiedListWithUndoEventArgs">State of the baseline technology's design list.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifiedListWithUndoEventArgs">items removed from the baseline technology's design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event RemovedSpecification As EventHandler(Of ISpecified(Of SpecT), ModifiedListWithUndoEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).RemovedSpecification

    ''' <summary>
    ''' Event raised when a specification removal was cancelled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: utility from which specification removal was cancelled</item>
    ''' <item>EVENT ARGS: <see cref="ModifyListCanceledEventArgs">design that was being removed.</see></item>
    ''' <item>EVENT DATA: <see cref="ModifyListCanceledEventArgs">item whose removal was canceled.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event RemoveSpecificationCanceled As EventHandler(Of ISpecified(Of SpecT), ModifyListCanceledEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).RemoveSpecificationCanceled

    ''' <summary>
    ''' Event raised when a specification is being moved within the design list.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology design being moved.</item>
    ''' <item>EVENT ARGS: <see cref="MovingListItemEventArgs">State of the baseline technology design list.</see></item>
    ''' <item>EVENT DATA: <see cref="MovingListItemEventArgs">items being moved within the design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event MovingSpecification As EventHandler(Of ISpecified(Of SpecT), MovingListItemEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).MovingSpecification

    ''' <summary>
    ''' Event raised after an attempted specification move.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology design being moved.</item>
    ''' <item>EVENT ARGS: <see cref="MovingListItemEventArgs">State of the baseline technology's design list.</see></item>
    ''' <item>EVENT DATA: <see cref="MovingListItemEventArgs">specifications being moved within the design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AfterMovingSpecification As EventHandler(Of ISpecified(Of SpecT), MovingListItemEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AfterMovingSpecification

    ''' <summary>
    ''' Event raised when a specification was moved within the baseline technology's design list.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: Baseline technology of whose design list was modified.</item>
    ''' <item>EVENT ARGS: <see cref="MovedListItemWithUndoEventArgs">State of the baseline technology's design list.</see></item>
    ''' <item>EVENT DATA: <see cref="MovedListItemWithUndoEventArgs">items that were moved within the baseline technology's design list.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event MovedSpecification As EventHandler(Of ISpecified(Of SpecT), MovedListItemWithUndoEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).MovedSpecification

    ''' <summary>
    ''' Event raised when a specification move was cancelled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: utility for which design move was cancelled.</item>
    ''' <item>EVENT ARGS: <see cref="MoveListItemCanceledEventArgs">specification that was being moved.</see></item>
    ''' <item>EVENT DATA: <see cref="MoveListItemCanceledEventArgs">specifications whose move was canceled.</see></item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event MoveSpecificationCanceled As EventHandler(Of ISpecified(Of SpecT), MoveListItemCanceledEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).MoveSpecificationCanceled

    ''' <summary>
    ''' Event raised when the value of baseline specification is being changed.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">object with the baseline specification being changed</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyingValueEventArgs(Of SpecT)">baseline specification being replaced</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangingBaselineSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingValueEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).ChangingBaselineSpecification

    ''' <summary>
    ''' Event raised after the value of the baseline specification is set or after an initiated change was canceled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">object with the baseline specification being changed</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyingValueEventArgs(Of SpecT)">baseline specification being replaced</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AfterChangingBaselineSpecification As EventHandler(Of ISpecified(Of SpecT), ModifyingValueEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).AfterChangingBaselineSpecification

    ''' <summary>
    ''' Event raised after the value of baseline specification is changed.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">object whose baseline specification has been changed</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifiedValueWithUndoEventArgs(Of SpecT)">original specification being replaced and an undo action to revert the change</see>.  MODIFY AT OWN RISK.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangedBaselineSpecification As EventHandler(Of ISpecified(Of SpecT), ModifiedValueWithUndoEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).ChangedBaselineSpecification

    ''' <summary>
    ''' Event raised when a change of the baseline specification was canceled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">object whose baseline specification change was canceled</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyValueCanceledEventArgs(Of SpecT)">value object whose change was canceled and why</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangeBaselineSpecificationCanceled As EventHandler(Of ISpecified(Of SpecT), ModifyValueCanceledEventArgs(Of SpecT)) _
        Implements ISpecified(Of SpecT).ChangeBaselineSpecificationCanceled

#End Region

#Region " ISpecifiedBase Members "

    ''' <summary>
    ''' Event raised when the value of the retrofit cost is being changed.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)"></see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyingValueEventArgs(Of ValueT)">The value being replaced and the value it would be replaced with</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangingRetrofitCost As EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) _
    Implements ISpecifiedBase.ChangingRetrofitCost

    ''' <summary>
    ''' Event raised after the value of the retrofit cost is being changed.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)"></see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyingValueEventArgs(Of ValueT)">The value being replaced and the value it would be replaced with</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event AfterChangingRetrofitCost As EventHandler(Of ISpecifiedBase, ModifyingValueEventArgs(Of Decimal)) _
        Implements ISpecifiedBase.AfterChangingRetrofitCost

    ''' <summary>
    ''' Event raised after the value of the retrofit cost is changed.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">whose retrofit cost is changed</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifiedValueWithUndoEventArgs(Of ValueT)">The original value and an undo action to revert the change</see>.  MODIFY AT OWN RISK.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangedRetrofitCost As EventHandler(Of ISpecifiedBase, ModifiedValueWithUndoEventArgs(Of Decimal)) _
        Implements ISpecifiedBase.ChangedRetrofitCost

    ''' <summary>
    ''' Event raised after a change of the retrofit cost is canceled.
    ''' </summary>
    ''' <remarks>
    ''' <list type="bullet">
    ''' <item>SENDER: <see cref="SpecifiedUnreliableSiteEntity(Of SpecT)">whose retrofit cost change was canceled</see></item>
    ''' <item>EVENT ARGS: <see cref="ModifyValueCanceledEventArgs(Of ValueT)">value was being replaced and why it was canceled</see>.  THESE VALUES SHOULD NOT BE CHANGED.</item>
    ''' </list>
    ''' </remarks>
    Public Shadows Event ChangeRetrofitCostCanceled As EventHandler(Of ISpecifiedBase, ModifyValueCanceledEventArgs(Of Decimal)) _
        Implements ISpecifiedBase.ChangeRetrofitCostCanceled

#End Region

#End Region

#Region " Logging "

    ''' <summary>
    ''' Members take the implicit values 0 to 6. These values are the integer keys of the
    ''' prototypes and of the registered entries, so reordering or inserting members changes
    ''' those keys.
    ''' </summary>
    Private Enum ERRS As Integer
        MAY_NOT_FAIL
        NO_SPECS
        NO_BASELINE_SPEC
        NULL_ONLY_SPEC
        UNRESOLVED_BASE_SPEC
        UNRESOLVED_SPECS
        NEGATIVE_RETROFIT_COST
    End Enum

    ''' <summary>
    ''' There is one manager per closed generic type, because shared fields exist once per
    ''' SpecT.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableSiteEntity(Of SpecT)), False)

    Public Overrides Sub GetEntryPrototypes(ByVal [into] As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes([into])
        [into].AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Base entries are registered before this type's own.
        Unreliable(Of FailureMode).RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

    ''' <summary>
    ''' In every message {0} is this asset's type and name, {1} the owner string, and {2}, where
    ''' present, the unresolved ID or the listing of IDs.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_SPECS) = MakePrototype(LogCategories.Error, _
                                                           "{0} of {1} does not have any allowable specifications.", _
                                                           "A specified asset must have at least 1 allowable specification assigned.  If the choice of asset is a decision variable, then there should be multiple specifications assigned." & _
                                                           Environment.NewLine & Environment.NewLine & _
                                                           "If it is your intention for this asset to be excluded from grid configurations, assign only the null specification to it.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.")
        LOGENTMGR.Prototype(ERRS.NO_BASELINE_SPEC) = MakePrototype(LogCategories.Error, _
                                                           "{0} of {1} does not have an assigned baseline specification.", _
                                                           "A specified asset must have a baseline specification even if it is the null specification.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.")
        LOGENTMGR.Prototype(ERRS.NULL_ONLY_SPEC) = MakePrototype(LogCategories.Information, _
                                           "{0} of {1} has only the null specification assigned.", _
                                           "This message is generated when the only specification allowed for a specified asset is the null specification.  It indicates that there is in fact no asset here at all.  This is only an informative message to make sure that this is intended.  This makes sense as a selection for cases where you wish to perform a one-off or what-if analysis that does not include a particular asset.", _
                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.")
        LOGENTMGR.Prototype(ERRS.MAY_NOT_FAIL) = MakePrototype(LogCategories.WARNING, _
                                                           "{0} of {1} does not have any assigned failure modes and may not inherit any from some specifications.", _
                                                           "An asset that has no failure modes is only unreliable if all possible specifications for it have some.  If any assigned specifications are without failure modes, then there will be configurations for which the asset cannot fail." & _
                                                           Environment.NewLine & Environment.NewLine & _
                                                           "If this is your intent for this asset, then you can safely ignore this message.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.")
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_BASE_SPEC) = MakePrototype(LogCategories.Information, _
                                                           "{0} of {1} was unable to resolve the baseline specification using the current specification database.  The ID not found is {2}.", _
                                                           "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.", _
                                                           "The unique identifier of the specification that cannot be found.")
        LOGENTMGR.Prototype(ERRS.UNRESOLVED_SPECS) = MakePrototype(LogCategories.Information, _
                                                           "{0} of {1} was unable to resolve all design specifications using the current specification database.  The ID(s) not found are {2}.", _
                                                           "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.", _
                                                           "The unique identifier(s) of the specification(s) that cannot be found.")
        LOGENTMGR.Prototype(ERRS.NEGATIVE_RETROFIT_COST) = MakePrototype(LogCategories.Information, _
                                                           "{0} of {1} has a negative retrofit cost.", _
                                                           "A negative retrofit cost will in effect result in a net payment for keeping the baseline technology.  If this is the intent, then you can safely ignore this message.", _
                                                           "The type and name of this asset.", "The type and name of the owner(s) of this asset.")

        ' Runs only after every prototype has been set.
        LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableSiteEntity(Of SpecT)))
    End Sub

#End Region

#Region " Construction "

    ''' <summary>
    ''' Initializes the asset without a site and with an empty name.
    ''' </summary>
    Public Sub New()
        ' Leaves Site unset. The usability and reference checks read Site and cannot run on
        ' such an asset until a site is assigned.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes the asset by specifing its site and sets its name to an empty string.
    ''' </summary>
    ''' <param name="s">The site to which this asset belongs.</param>
    Public Sub New(ByVal s As Site)
        Me.New(s, String.Empty)
    End Sub

    ''' <summary>
    ''' Initializes the asset specifying both its site and its name.
    ''' </summary>
    ''' <param name="s">The site to which this asset belongs.</param>
    ''' <param name="name">The name to be given to this asset.</param>
    Public Sub New(ByVal s As Site, ByVal name As String)
        MyBase.New(s, name)
    End Sub

    ''' <summary>
    ''' Initializes the asset as a (deep) copy of a specified asset and assigns it to the specified site.
    ''' </summary>
    ''' <param name="copy">The asset from whose values the new asset will be initialized.</param>
    ''' <param name="copyUID">True to copy the identifier of <paramref name="copy" /> or False to assign a new one.</param>
    Public Sub New(ByVal copy As SpecifiedUnreliableSiteEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
        Me.New(copy, copy.Site, copyUID)
    End Sub

    ''' <summary>
    ''' Initializes the asset as a (deep) copy of a specified asset.
    ''' </summary>
    ''' <param name="copy">The asset from whose values the new asset will be initialized.</param>
    ''' <param name="s">The site to which the new asset will be assigned.</param>
    ''' <param name="copyUID">True to copy the identifier of 
    ''' <paramref name="copy" /> or False to assign a new one.</param>
    Public Sub New(ByVal copy As SpecifiedUnreliableSiteEntity(Of SpecT), ByVal s As Site, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, s, copyUID)

        'CopyTo handles copying any listed entries
        copy.mySpecs.CopyTo(mySpecs)
        ' The fields are set directly, so the copy raises no change events and records no undo
        ' for its baseline or cost. The baseline is the same object as in copy, not a
        ' duplicate.
        Me._baselineSpec = copy._baselineSpec
        Me._retrofitCost = copy._retrofitCost

    End Sub

#End Region

#Region " Equality "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim other As SpecifiedUnreliableSiteEntity(Of SpecT) = TryCast(obj, SpecifiedUnreliableSiteEntity(Of SpecT))
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        ' idMap is not applied to the specifications, because CheckRawEquals compares them by
        ' reference.
        Return CheckRawEquals(Me, CObj(other))
    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        ' Even when GUIDs are ignored, the specifications must be the very same objects.
        Return CheckRawEquals(Me, CObj(other))
    End Function

    Public Shared Operator =(ByVal o1 As SpecifiedUnreliableSiteEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableSiteEntity(Of SpecT)) As Boolean
        ' Also returns True when both operands are Nothing.
        If o1 Is o2 Then Return True
        ' The casts make the base type's operator run here. Comparing as this type would call
        ' this operator again and recurse.
        If Not (DirectCast(o1, Unreliable(Of FailureMode)) = DirectCast(o2, Unreliable(Of FailureMode))) Then Return False
        Return CheckRawEquals(o1, o2)
    End Operator

    Public Shared Operator <>(ByVal o1 As SpecifiedUnreliableSiteEntity(Of SpecT), ByVal o2 As SpecifiedUnreliableSiteEntity(Of SpecT)) As Boolean
        Return Not (o1 = o2)
    End Operator

    Private Shared Function CheckRawEquals(ByVal lhs As SpecifiedUnreliableSiteEntity(Of SpecT), ByVal other As Object) As Boolean
        Dim rhs As SpecifiedUnreliableSiteEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableSiteEntity(Of SpecT))
        If rhs Is Nothing Then Return False
        Return CheckRawEquals(lhs, rhs)
    End Function

    Private Shared Function CheckRawEquals(ByVal lhs As SpecifiedUnreliableSiteEntity(Of SpecT), ByVal rhs As SpecifiedUnreliableSiteEntity(Of SpecT)) As Boolean
        ' The baseline and the allowed specs are compared by reference. Two assets whose specs
        ' are equal but are distinct objects are therefore unequal. The retrofit cost is
        ' compared exactly as a Decimal.
        If lhs._retrofitCost <> rhs._retrofitCost OrElse lhs._baselineSpec IsNot rhs._baselineSpec Then Return False
        Return Common.Collections.UtilFuncs.ItemListEquality(Of SpecT, SpecT)(lhs.mySpecs, rhs.mySpecs, ReferenceEqualityComparer(Of SpecT).INSTANCE)
    End Function

#End Region

#Region " ISerializable Members "

    ''' <summary>
    ''' Holds what Deserialize read until specification references are linked to the master
    ''' list: the pending IDs and the full copies saved with the asset.
    ''' </summary>
    Private Class ResolveData

        Public Property SpecIDs As System.Collections.Generic.ICollection(Of Guid)
        Public Property BaseSpecID As Guid
        Public Property StoredSpecs As ICollection(Of SpecT)
        ''' <summary>
        ''' Filled only by ResolveSpecificationReferences.
        ''' </summary>
        Public Property DifferentSpecs As List(Of SpecT) = New List(Of SpecT)(4)

        ''' <summary>
        ''' Linear search over the stored copies. Returns Nothing when no copy has the ID.
        ''' </summary>
        Public Function FindStoredSpec(ByVal withID As Guid) As SpecT
            For Each copy As SpecT In StoredSpecs
                If copy.GUID = withID Then Return copy
            Next
            Return Nothing
        End Function

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' Requires the baseline ID to be cleared and no spec IDs to remain. A SpecIDs
                ' of Nothing counts as empty.
                Return BaseSpecID = Guid.Empty AndAlso _
                       IsNullOrEmpty(SpecIDs) AndAlso _
                       AllNullOrEmpty(StoredSpecs, DifferentSpecs)
            End Get
        End Property

    End Class

    Private _resDat As ResolveData = Nothing

    Private Const SPEC_IDS_TAG As String = "SpecIDs"

    Private Const BASE_SPEC_ID_TAG As String = "BaselineSpecID"

    Private Const RETROFIT_COST_TAG As String = "RetrofitCost"

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless BaselineSpecification and skips the overload
    ''' indexed by an undo pack. The name is a string literal, so renaming the property breaks
    ''' this lookup.
    ''' </summary>
    Private Shared ReadOnly BASELINE_SPEC_PROP As PropertyInfo = GetType(SpecifiedUnreliableSiteEntity(Of SpecT)).GetProperty("BaselineSpecification", Type.EmptyTypes)

    ''' <summary>
    ''' The tag doubles as the property name for this reflection lookup. Type.EmptyTypes picks
    ''' the parameterless RetrofitCost rather than the overload indexed by an undo pack.
    ''' Renaming the property or RETROFIT_COST_TAG makes GetProperty return Nothing. The tag is
    ''' also the archive key, so changing it makes saved costs read back as 0.
    ''' </summary>
    Private Shared ReadOnly RETROFIT_COST_PROP As PropertyInfo = GetType(SpecifiedUnreliableSiteEntity(Of SpecT)).GetProperty(RETROFIT_COST_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Shared by every asset of this closed generic type, with one set per SpecT. During a save
    ''' it lets only the first asset that references a specification write that specification in
    ''' full. The set persists between calls, so it must be cleared through
    ''' ClearStoreSpecificationCaches before each save. Otherwise every GUID from the previous
    ''' save is still present and no specification bodies are written.
    ''' </summary>
    Private Shared STORE_SPEC_IDS As HashSet(Of Guid) = New HashSet(Of Guid)(24)

    ''' <summary>
    ''' Returns True only the first time a GUID is seen since the last clear, and records that
    ''' GUID. Nothing always gives False, so a missing baseline is never written as a child.
    ''' </summary>
    Private Shared Function TestSpecSerialize(ByVal spec As SpecT) As Boolean
        If spec Is Nothing Then Return False
        Dim retVal As Boolean = Not STORE_SPEC_IDS.Contains(spec.GUID)
        If retVal Then STORE_SPEC_IDS.Add(spec.GUID)
        Return retVal
    End Function

    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The baseline is written before the allowed list, so its GUID is already marked. If
        ' it is also an allowed spec, SerializeEntities skips it and it is not written twice.
        ' The child is keyed by the GUID string.
        If TestSpecSerialize(BaselineSpecification) Then into.AddChild(BaselineSpecification, typeTag, BaselineSpecification.GUID.ToString, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of SpecT)(into, Specifications, typeTag, errLog, Function(ByVal spec As SpecT) TestSpecSerialize(spec))

        ' The ID list is left out when there are no allowed specs. Deserialize then gets
        ' Nothing for SpecIDs, and every later reader checks for that.
        If Not IsNullOrEmpty(mySpecs) Then into.AddObject(SPEC_IDS_TAG, ExtractUIDs(mySpecs, True))

        ' Guid.Empty means no baseline here. On load Guid.Empty is also the key of the null
        ' specification. An asset saved without a baseline therefore resolves to the null spec
        ' when the master list holds it.
        into.AddGuid(BASE_SPEC_ID_TAG, If(_baselineSpec IsNot Nothing, _baselineSpec.GUID, Guid.Empty))
        into.AddDecimal(RETROFIT_COST_TAG, _retrofitCost)

        Return errLog
    End Function

    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The full specification copies written by Serialize are kept only for comparison and
        ' reporting. The asset is only ever linked to master list entries found by ID, never
        ' to these copies.
        Dim specs As List(Of SpecT) = New List(Of SpecT)(12)
        Common.Entities.UtilFuncs.DeserializeEntities(Of SpecT)(typeTag, from, errLog, specs, False)

        ' References cannot be linked yet, because the master specification list may not be
        ' loaded. The IDs wait in _resDat until ResolveSpecificationReferences runs. SpecIDs
        ' is Nothing when no list was saved.
        Me._resDat = New ResolveData With {.SpecIDs = DRANONO.UtilFuncs.ExtractIDList(from, SPEC_IDS_TAG, Me.StringID, Nothing, "No Specifications Assigned"), _
                                           .BaseSpecID = from.ExtractGuid(BASE_SPEC_ID_TAG, Guid.Empty, errLog, StringID, ""), _
                                           .StoredSpecs = specs}
        Me._retrofitCost = from.ExtractDecimal(RETROFIT_COST_TAG, 0, errLog, StringID, "$0")

        Return errLog
    End Function

    ''' <summary>
    ''' Must run after Deserialize, and after the master list holds every specification. Once
    ''' resolution is complete _resDat is Nothing, so further calls do nothing.
    ''' </summary>
    Public Sub ResolveSpecificationReferences(ByVal masterList As IKeyedCollection(Of Guid, SpecT)) Implements ISpecified(Of SpecT).ResolveSpecificationReferences
        If _resDat Is Nothing Then Return

        ' TryGetItem writes straight into the field, so neither the undo system nor the change
        ' events see this assignment.
        If masterList.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then
            _resDat.BaseSpecID = Guid.Empty 'If resolution was successful we are done with it.
        Else
            ' BaseSpecID keeps the unresolved ID. VerifyAllReferencesResolved and
            ' GatherUnresolvedSpecifications can then still report it.
            masterList.TryGetItem(Guid.Empty, _baselineSpec) 'This doesn't need to succeed as the NULL spec must have been previously resolved for this to exist
        End If

        With _resDat
            UtilFuncs.ResolveEntities(Of SpecT, System.Collections.Generic.ICollection(Of Guid))(.SpecIDs, masterList, Me.mySpecs, Nothing)
            For Each masterCopy As SpecT In .StoredSpecs
                Dim destCopy As SpecT = Nothing
                ' Records only stored copies that exist in the master list but differ from it
                ' apart from the GUID. Stored copies that are absent from the master list are
                ' not recorded here.
                If masterList.TryGetItem(masterCopy.GUID, destCopy) AndAlso Not masterCopy.NonGUIDEquals(destCopy) Then .DifferentSpecs.Add(masterCopy)
            Next

            ' Resolve data is dropped only when no spec ID is pending, the baseline ID has
            ' been cleared and no differing stored copy was recorded.
            If IsNullOrEmpty(.SpecIDs) AndAlso .BaseSpecID = Guid.Empty AndAlso .DifferentSpecs.Count = 0 Then _resDat = Nothing
        End With
    End Sub

    Public MustOverride ReadOnly Property AllSpecifications As IEnumerable(Of Specification) Implements ISpecifiedBase.AllSpecifications

    Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
        Return VerifyAllReferencesResolved(MyBase.Site.GetTypeAndIDString.FirstCharUpper, errLog)
    End Function

    Public Overridable Sub ClearStoreSpecificationCaches() Implements ISpecifiedBase.ClearStoreSpecificationCaches
        STORE_SPEC_IDS.Clear()
    End Sub

    Public Overridable Function GatherUnresolvedSpecifications(Optional ByVal specList As IList(Of UnresolvedSpecInfo) = Nothing) As IReadOnlyList(Of UnresolvedSpecInfo) Implements ISpecifiedBase.GatherUnresolvedSpecifications
        ' Clearing the shared serialization marker set is a side effect of this call, so the
        ' next save writes every specification in full.
        STORE_SPEC_IDS.Clear()
        If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)

        ' When nothing is pending, returns the caller's list unchanged, or a new empty list.
        If (Me._resDat Is Nothing) OrElse (Me._resDat.IsFullyResolved) Then Return specList

        If Me._resDat.SpecIDs IsNot Nothing AndAlso Me._resDat.StoredSpecs IsNot Nothing Then
            ' Pending IDs with no stored copy are skipped, since there is no specification
            ' object to report for them. VerifyAllReferencesResolved still logs those IDs.
            For Each specID As Guid In Me._resDat.SpecIDs
                Dim spec As SpecT = Me._resDat.FindStoredSpec(specID)
                If spec IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, spec, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
            Next
        End If

        If Me._resDat.DifferentSpecs IsNot Nothing Then
            For Each spec As SpecT In Me._resDat.DifferentSpecs
                specList.Add(New UnresolvedSpecInfo(Me, spec, UnresolvedSpecInfo.IssueEnum.Different, Nothing))
            Next
        End If

        ' A non-empty BaseSpecID means the baseline did not resolve. It is reported as missing
        ' only if a stored copy of it was saved.
        If Me._resDat.BaseSpecID <> Guid.Empty Then
            Dim spec As SpecT = Me._resDat.FindStoredSpec(Me._resDat.BaseSpecID)
            If spec IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, spec, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
        End If

        Return specList
    End Function

#End Region

#Region " Specification Management "

#Region " IReliableSiteEntity Members "

    ''' <summary>
    ''' Overriden here to delegate to <see cref="Specifications">The set of allowable specifications for this asset.</see>
    ''' </summary>
    Public Overrides ReadOnly Property MTBF As Double
        Get
            ' Recomputed from all allowed specs on every read. MTBF and MTTR are the two
            ' halves of the same computed pair, so reading both computes the pair twice.
            Return ComputeSpecifiedReliability(Of SpecifiedUnreliableSiteEntity(Of SpecT), SpecT)(Me, Specifications).First
        End Get
    End Property

    ''' <summary>
    ''' Overriden here to delegate to <see cref="Specifications">The set of allowable specifications for this asset.</see>
    ''' </summary>
    Public Overrides ReadOnly Property MTTR As Double
        Get
            Return ComputeSpecifiedReliability(Of SpecifiedUnreliableSiteEntity(Of SpecT), SpecT)(Me, Specifications).Second
        End Get
    End Property

    ''' <summary>
    ''' Only the allowed specs are consulted. The baseline is not passed separately.
    ''' </summary>
    Protected Overrides Function HasOrInheritsFailureModes() As Boolean
        Return Unreliable(Of FailureMode).FindIfHasOrInheritsFailureModes(Of SpecT)(Me, mySpecs)
    End Function

#End Region

#Region " ISpecifiedBase Members "

    ''' <summary>
    ''' Gets the net change in fixed costs (annual, conservatively accounting for technology-level variances)
    ''' using this retrofit.
    ''' </summary>
    Public Property RetrofitCost As Decimal Implements ISpecifiedBase.RetrofitCost
        Get
            Return _retrofitCost
        End Get
        Set(value As Decimal)
            ' Each plain set gets its own new undo pack. Use the indexed overload to group
            ' several changes into one undo step.
            RetrofitCost(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the retrofit cost, recording the change in the specified undo pack.
    ''' </summary>
    Public WriteOnly Property RetrofitCost(ByVal undos As IUndoPack) As Decimal Implements ISpecifiedBase.RetrofitCost
        Set(value As Decimal)
            ' Setting the current value raises no events and records no undo.
            If value <> RetrofitCost Then
                MyBase.UndoManager.ExecuteUndoablePropertyChange(Of ISpecifiedBase, Decimal)(Me, Me.StringID, RETROFIT_COST_TAG, _retrofitCost, value, AddressOf ResetRetrofitCost, ChangingRetrofitCostEvent, AfterChangingRetrofitCostEvent, ChangedRetrofitCostEvent, ChangeRetrofitCostCanceledEvent, AddressOf MyBase.RaisePropertyChanged, RETROFIT_COST_PROP, "Retrofit Cost", Common.Undoing.UtilFuncs.BuildChangeDescription("retrofit cost", MyBase.TypeName, RetrofitCost, value), undos, Nothing, True)
            End If
        End Set
    End Property

    Private _retrofitCost As Decimal = 0

    Public Shared ReadOnly Property RetrofitCostDescription As String
        Get
            ' The display text is looked up under the same tag that serves as the property
            ' name.
            Return GetDisplayValue(GetType(SpecifiedUnreliableSiteEntity(Of SpecT)), RETROFIT_COST_TAG)
        End Get
    End Property

#End Region

#Region " ISpecified(Of SpecT) Members "

    ''' <summary>
    ''' The baseline specification for the technology.
    ''' </summary>
    Public Property BaselineSpecification As SpecT Implements ISpecified(Of SpecT).BaselineSpecification
        Get
            Return Me._baselineSpec
        End Get
        Set(value As SpecT)
            BaselineSpecification(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the baseline specification, recording the change in the specified undo pack.
    ''' </summary>
    Public WriteOnly Property BaselineSpecification(ByVal undos As IUndoPack) As SpecT Implements ISpecified(Of SpecT).BaselineSpecification
        Set(value As SpecT)
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SpecifiedUnreliableSiteEntity(Of SpecT), ISpecified(Of SpecT), SpecT)(Me, Me, "BaselineSpecification", _baselineSpec, value, AddressOf ResetBaselineSpec, ChangingBaselineSpecificationEvent, AfterChangingBaselineSpecificationEvent, ChangedBaselineSpecificationEvent, ChangeBaselineSpecificationCanceledEvent, AddressOf MyBase.RaisePropertyChanged, BASELINE_SPEC_PROP, "baseline spec change", Common.Entities.UtilFuncs.BuildChangeDescription("Baseline Specification", Me, _baselineSpec, value), undos, Nothing, True)
        End Set
    End Property

    Private _baselineSpec As SpecT

    Public Shared ReadOnly Property BaselineSpecificationDescription As String
        Get
            Return GetDisplayValue(GetType(SpecifiedUnreliableSiteEntity(Of SpecT)), NameOf(BaselineSpecification))
        End Get
    End Property

    ''' <summary>
    ''' The specifications allowed for this asset.
    ''' </summary>
    Public ReadOnly Property Specifications As IKeyedCollectionWithUndo(Of Guid, SpecT) Implements ISpecified(Of SpecT).Specifications
        Get
            Return Me.mySpecs
        End Get
    End Property

    Public Shared ReadOnly Property SpecificationsDescription As String
        Get
            Return GetDisplayValue(GetType(SpecifiedUnreliableSiteEntity(Of SpecT)), NameOf(Specifications))
        End Get
    End Property

#Region " ISpecified(Of Specification) Members "

    Public ReadOnly Property BaseSpecifications As IReadOnlyKeyedCollection(Of Guid, Specification) Implements ISpecifiedBase.BaseSpecifications
        Get
            Return New KeyedCollectionBaseView(Of Guid, SpecT, Specification)(mySpecs)
        End Get
    End Property

    Public ReadOnly Property BaseBaselineSpecification As Specification Implements ISpecifiedBase.BaseBaselineSpecification
        Get
            Return Me.BaselineSpecification
        End Get
    End Property

    Public MustOverride ReadOnly Property NullSpecification As Specification Implements ISpecifiedBase.NullSpecification

#Region " INullable Members "

    Public ReadOnly Property IsNull As Boolean _
        Implements INullable.IsNull
        Get
            ' AndAlso short-circuits, so index 0 is read only when exactly one spec exists. An
            ' empty list gives False.
            Return IsFixed AndAlso Me.Specifications(0).IsNull
        End Get
    End Property

    ''' <summary>
    ''' Returns whether the asset has exactly one specification assigned to it (this includes the null specification).
    ''' </summary>
    Public ReadOnly Property IsFixed As Boolean _
  Implements ISpecifiedBase.IsFixed
        Get
            Return Specifications.Count = 1
        End Get
    End Property

    Public ReadOnly Property CanBeNull As Boolean _
        Implements INullable.CanBeNull
        Get
            ' The null specification is keyed by Guid.Empty.
            Return Specifications.ContainsKey(Guid.Empty)
        End Get
    End Property

    Public ReadOnly Property NullStatus As INullable.NullStatusEnum _
        Implements INullable.NullStatus
        Get
            ' IsNull is tested first, because a null-only asset also satisfies CanBeNull.
            If IsNull Then Return INullable.NullStatusEnum.IsNull
            If CanBeNull Then Return INullable.NullStatusEnum.CanBeNull
            Return INullable.NullStatusEnum.CannotBeNull
        End Get
    End Property

#End Region

    Public MustOverride Function GetChosenSpecification(fromSR As SiteRealization) As SpecT Implements ISpecified(Of SpecT).GetChosenSpecification

    Public MustOverride Function MakeTechnologyOption() As ModelTechnologyOption Implements IOptionalEntity.MakeTechnologyOption

    ''' <summary>
    ''' Fills <paramref name="pe"/> with the entries for the all allowed specifications as children entries.
    ''' </summary>
    ''' <param name="pe">The entry in which to place the specification entries.</param>
    ''' <param name="sr">The site realization from which to collect the keyword data.</param>
    Public Overridable Sub LoadSpecificationPropertyEntries(ByVal pe As PropertyEntry, ByVal sr As SiteRealization) Implements ISpecifiedBase.LoadSpecificationPropertyEntries
        UtilFuncs.LoadSpecificationPropertyEntries(Of SpecT)(Me, pe, sr)
    End Sub

    Private Sub mySpecs_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SpecT)) Handles mySpecs.AddingItem
        ' The context is built only when there are subscribers. With no handlers, args.Context
        ' is left as received.
        If AddingSpecificationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeAdditionContext(Of SpecifiedUnreliableSiteEntity(Of SpecT), SpecT)(Me, args) 'CENTRALIZED CONTEXT CREATION
            RaiseEvent AddingSpecification(Me, args)
        End If
    End Sub

    Private Sub mySpecs_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SpecT)) Handles mySpecs.AfterAddingItem
        RaiseEvent AfterAddingSpecification(Me, args)
    End Sub

    Private Sub mySpecs_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SpecT)) Handles mySpecs.AddedItem
        MyBase.RaisePropertyChanged(NameOf(Specifications))

        ' Each allowed spec's property changes are forwarded as this asset's own. The removal
        ' handler detaches the same delegate, so the two must stay paired. Otherwise removed
        ' specs keep notifying this asset.
        AddHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of SpecT)(Me.mySpecs, AddedSpecificationEvent, args, Me, "")
        ' When no undo pack is produced, AddedSpecification is not raised, although the
        ' property change above already was.
        If undo Is Nothing Then Return
        RaiseEvent AddedSpecification(Me, New ModifiedListWithUndoEventArgs(Of SpecT)(args, undo))
    End Sub

    Private Sub mySpecs_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SpecT)) Handles mySpecs.AddItemCanceled
        RaiseEvent AddSpecificationCanceled(Me, args)
    End Sub

    Private Sub mySpecs_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SpecT)) Handles mySpecs.RemovingItem
        If RemovingSpecificationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeRemovalContext(Of SpecifiedUnreliableSiteEntity(Of SpecT), SpecT)(Me, args) 'CENTRALIZED CONTEXT CREATION
            RaiseEvent RemovingSpecification(Me, args)
        End If
    End Sub

    Private Sub mySpecs_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of SpecT)) Handles mySpecs.AfterRemovingItem
        RaiseEvent AfterRemovingSpecification(Me, args)
    End Sub

    Private Sub mySpecs_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of SpecT)) Handles mySpecs.RemovedItem
        MyBase.RaisePropertyChanged(NameOf(Specifications))
        RemoveHandler args.Item.PropertyChanged, AddressOf MyBase.ForwardPropertyChangedEvent
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of SpecT)(Me.mySpecs, RemovedSpecificationEvent, args, Me, "")
        ' When no undo pack is produced, RemovedSpecification is not raised, although the
        ' property change above already was.
        If undo Is Nothing Then Return
        RaiseEvent RemovedSpecification(Me, New ModifiedListWithUndoEventArgs(Of SpecT)(args, undo))
    End Sub

    Private Sub mySpecs_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of SpecT)) Handles mySpecs.RemoveItemCanceled
        RaiseEvent RemoveSpecificationCanceled(Me, args)
    End Sub

    Private Sub mySpecs_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SpecT)) Handles mySpecs.MovingItem
        If MovingSpecificationEvent IsNot Nothing Then
            args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of SpecT)(Me, args) 'CENTRALIZED CONTEXT CREATION
            RaiseEvent MovingSpecification(Me, args)
        End If
    End Sub

    Private Sub mySpecs_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of SpecT)) Handles mySpecs.AfterMovingItem
        RaiseEvent AfterMovingSpecification(Me, args)
    End Sub

    Private Sub mySpecs_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of SpecT)) Handles mySpecs.MovedItem
        MyBase.RaisePropertyChanged(NameOf(Specifications))
        ' With no subscribers, no move undo is built at all.
        If MovedSpecificationEvent Is Nothing Then Return
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of SpecT)(Me, Me.mySpecs, args)
        RaiseEvent MovedSpecification(Me, New MovedListItemWithUndoEventArgs(Of SpecT)(args, undo))
    End Sub

    Private Sub mySpecs_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of SpecT)) Handles mySpecs.MoveItemCanceled
        RaiseEvent MoveSpecificationCanceled(Me, args)
    End Sub

    Private Sub mySpecs_CreateNewItem(ByVal forList As Object, ByRef item As SpecT) Handles mySpecs.CreateNewItem
        ' Any request for a new item through the binding list throws. Specifications must be
        ' created elsewhere and added by reference.
        Throw New ApplicationError("Asset specifications cannot be created by the asset class.  The asset class can only reference existing specifications.")
    End Sub

#End Region

    ''' <summary>
    ''' A list of allowable specifications for this asset.
    ''' </summary>
    Private WithEvents mySpecs As UIDObservableKeyedBindingListWithUndo(Of SpecT) = New UIDObservableKeyedBindingListWithUndo(Of SpecT)(8)

#End Region

#End Region

#Region " Usability Verification Methods "

    ''' <summary>
    ''' The owner string comes from Site, so Site must be set. Reading it from Nothing throws a
    ''' NullReferenceException.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckHasBaselineSpecification(errLog)
        CheckRetrofitCost(errLog)
        Return CheckHasSpecifications(errLog)
    End Function

    Public Overridable Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckRetrofitCost
        Return CheckRetrofitCost(Site.GetTypeAndIDString.FirstCharUpper, errLog)
    End Function

    Public Overridable Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasSpecifications
        Return CheckHasSpecifications(Site.GetTypeAndIDString.FirstCharUpper, errLog)
    End Function

    Public Overridable Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasBaselineSpecification
        Return CheckHasBaselineSpecification(Site.GetTypeAndIDString.FirstCharUpper, errLog)
    End Function

    Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
        Return CheckHasFailureModes(Site.GetTypeAndIDString.FirstCharUpper, errLog)
    End Function

#End Region

#Region " Private helpers "

    Protected Function CheckRetrofitCost(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' A negative cost is allowed. It only adds a confirmation entry.
        If _retrofitCost < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_RETROFIT_COST, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr)
        Return errLog
    End Function

    Protected Function CheckHasSpecifications(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' NO_SPECS and NULL_ONLY_SPEC cannot both fire, since IsNull requires exactly one
        ' spec.
        If Specifications.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_SPECS, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr)
        If IsNull Then LOGENTMGR.AddEntryIf(ERRS.NULL_ONLY_SPEC, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr)
        Return errLog
    End Function

    Protected Function CheckHasBaselineSpecification(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If BaselineSpecification Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_BASELINE_SPEC, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr)
        Return errLog
    End Function

    Protected Overloads Function CheckHasFailureModes(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' The whole check is skipped when reliability is turned off in the global settings.
        If Not Driver.INSTANCE.PRMSettings.UseReliability Then Return errLog
        If Not Me.HasOrInheritsFailureModes Then LOGENTMGR.AddEntryIf(ERRS.MAY_NOT_FAIL, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr)
        Return errLog
    End Function

    Protected Overloads Function VerifyAllReferencesResolved(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        If _resDat Is Nothing Then Return errLog
        ' A pending baseline ID and pending spec IDs are reported as separate entries. After
        ' full resolution _resDat is Nothing and nothing is logged here.
        If _resDat.BaseSpecID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_BASE_SPEC, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr, _resDat.BaseSpecID.ToString)
        If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.SpecIDs.Count > 0 Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_SPECS, errLog, Me, Driver.LogEntryRegistry, Me.GetTypeAndIDString.FirstCharUpper, ownerStr, _resDat.SpecIDs.MakeListing(True, 1))
        Return errLog
    End Function

    ''' <summary>
    ''' Sets net change in fixed costs (annual, conservatively accounting for technology-level variances) using this retrofit.
    ''' </summary>
    ''' <param name="toVal"></param>
    ''' <remarks>Supports undo system</remarks>
    Protected Sub ResetRetrofitCost(ByVal toVal As Decimal)
        ' Writes the field only and raises no events. It is passed to the undo manager as the
        ' setter for this property.
        _retrofitCost = toVal
    End Sub

    ''' <summary>
    ''' Resets the <see cref="BaselineSpecification">baseline specification</see> of this asset to the specified value.
    ''' </summary>
    ''' <param name="toVal">The value to which the baseline specification is set.</param>
    Protected Sub ResetBaselineSpec(ByVal toVal As SpecT)
        ' Writes the field only and raises no events. It is passed to the undo manager as the
        ' setter for this property.
        _baselineSpec = toVal
    End Sub

#End Region

End Class
