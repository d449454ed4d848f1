Imports MDT.TMO.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Serialization.UtilFuncs
Imports Common.Units
Imports Common.Util
Imports Common.Util.PropertyChangedBase
Imports Common.Util.UtilFuncs
Imports System.ComponentModel
Imports Common.Undoing
Imports Common.Databinding.UtilFuncs
Imports System.Reflection
Imports Common.Identified

Public MustInherit Class SpecifiedUnreliableFragileSiteEntity(Of SpecT As Specification)
   Inherits UnreliableFragileSiteEntity
   Implements ISpecified(Of SpecT), ISpecifiedBase


#Region "Events"

   '''<summary>
   ''' Raised when a specification is about to be added to the database.
   '''</summary>
   Public Shadows Event AddingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyingListEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AddingSpecification

   '''<summary>
   ''' Raised just after a specification has been succesfully added to the database.
   '''</summary>
   Public Shadows Event AfterAddingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyingListEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AfterAddingSpecification

   '''<summary>
   ''' Raised just after a specification has elected not to be added to the database.
   '''</summary>
   Public Shadows Event AddedSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifiedListWithUndoEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AddedSpecification

   '''<summary>
   ''' Raised just after an add operation on the specifications database has been canceled.
   '''</summary>
   Public Shadows Event AddSpecificationCanceled(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyListCanceledEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AddSpecificationCanceled

   '''<summary>
   ''' Raised when a specification is about to be removed from the database.
   '''</summary>
   Public Shadows Event RemovingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyingListEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).RemovingSpecification

   '''<summary>
   ''' Raised just after a specification has been succesfully removed from the database.
   '''</summary>
   Public Shadows Event AfterRemovingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyingListEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AfterRemovingSpecification

   '''<summary>
   ''' Raised just after a specification has elected not to be removed from the database.
   '''</summary>
   Public Shadows Event RemovedSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifiedListWithUndoEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).RemovedSpecification

   '''<summary>
   ''' Raised just after a remove operation on the specifications database has been canceled.
   '''</summary>
   Public Shadows Event RemoveSpecificationCanceled(ByVal sender As ISpecified(Of SpecT), ByVal args As ModifyListCanceledEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).RemoveSpecificationCanceled

   '''<summary>
   ''' Raised just before a specification changes its sequence in the specifications database.
   '''</summary>
   Public Shadows Event MovingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As MovingListItemEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).MovingSpecification

   '''<summary>
   ''' Raised just after a specification has changed its sequence in the specifications database.
   '''</summary>
   Public Shadows Event AfterMovingSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As MovingListItemEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AfterMovingSpecification

   '''<summary>
   ''' Raised just after a specification has elected not to change its sequence in the specifications database.
   '''</summary>
   Public Shadows Event MovedSpecification(ByVal sender As ISpecified(Of SpecT), ByVal args As MovedListItemWithUndoEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).MovedSpecification

   '''<summary>
   ''' Raised just after a move operation on the specifications database has been canceled.
   '''</summary>
   Public Shadows Event MoveSpecificationCanceled(ByVal sender As ISpecified(Of SpecT), ByVal args As MoveListItemCanceledEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).MoveSpecificationCanceled

   '''<summary>
   ''' Raised when the baseline specification is about to change.
   '''</summary>
   Public Shadows Event ChangingBaselineSpecification(sender As ISpecified(Of SpecT), e As ModifyingValueEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).ChangingBaselineSpecification

   '''<summary>
   ''' Raised just after the baseline specification has changed.
   '''</summary>
   Public Shadows Event AfterChangingBaselineSpecification(sender As ISpecified(Of SpecT), e As ModifyingValueEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).AfterChangingBaselineSpecification

   '''<summary>
   ''' Raised just after the baseline specification has not changed.
   '''</summary>
   Public Shadows Event ChangedBaselineSpecification(sender As ISpecified(Of SpecT), e As ModifiedValueWithUndoEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).ChangedBaselineSpecification

   '''<summary>
   ''' Raised just after the baseline specification has not changed.
   '''</summary>
   Public Shadows Event ChangeBaselineSpecificationCanceled(sender As ISpecified(Of SpecT), e As ModifyValueCanceledEventArgs(Of SpecT)) _
      Implements ISpecified(Of SpecT).ChangeBaselineSpecificationCanceled


   '''<summary>
   ''' Raised when the retrofit cost of the alternative is about to change.
   '''</summary>
   Public Shadows Event ChangingRetrofitCost(sender As ISpecifiedBase, e As ModifyingValueEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangingRetrofitCost

   '''<summary>
   ''' Raised just after the retrofit cost of the alternative has changed.
   '''</summary>
   Public Shadows Event AfterChangingRetrofitCost(sender As ISpecifiedBase, e As ModifyingValueEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.AfterChangingRetrofitCost

   '''<summary>
   ''' Raised just after the retrofit cost of the alternative has not changed.
   '''</summary>
   Public Shadows Event ChangedRetrofitCost(sender As ISpecifiedBase, e As ModifiedValueWithUndoEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangedRetrofitCost

   '''<summary>
   ''' Raised just after the retrofit cost of the alternative has not changed.
   '''</summary>
   Public Shadows Event ChangeRetrofitCostCanceled(sender As ISpecifiedBase, e As ModifyValueCanceledEventArgs(Of Decimal)) _
      Implements ISpecifiedBase.ChangeRetrofitCostCanceled

#End Region'Events

#Region "Logging"

   ''' <summary>
   ''' These values are the Integer keys under which the shared constructor registers each prototype
   ''' in LOGENTMGR. Every value needs a prototype assigned there.
   ''' </summary>
   Private Enum ERRS
      MAY_NOT_FAIL
      NO_SPECS
      NO_BASELINE_SPEC
      NULL_ONLY_SPEC
      UNRESOLVED_BASE_SPEC
      UNRESOLVED_SPECS
      NEGATIVE_RETROFIT_COST
   End Enum

   ''' <summary>
   ''' Compresses all LogEntry entries in errLog that come from any sub-object into 1 LogEntry.
   ''' SpecifiedUnreliableFragileSiteEntity-level issues compressed are:<br></br>
   ''' <list type="Number">
   ''' <item>Missing failure modes (warning)</item>
   ''' <item>Baseline spec not assigned (error)</item>
   ''' <item>No specifications assigned (error)</item>
   ''' <item>Only null specification assigned (informational)</item>
   ''' </list>
   ''' </summary>
   ''' <param name="errLog">The Log to compress entries in.</param>
   ''' <param name="entTypeName">A String that represents the name for these types of SiteEntities.  Empty if not provided.</param>
   Public Shared Shadows Sub CompressLogEntries(ByVal errLog As Log, Optional ByVal entTypeName As String = "specified entities",
                                                    Optional ByVal threshold As Integer = 10)
      ' The base-class entries are compressed first. Only the four bulk prototypes of this class
      ' are compressed. The unresolved-reference and negative-cost entries stay one per entity,
      ' having no bulk text.
      UnreliableFragileSiteEntity.CompressLogEntries(errLog, entTypeName, threshold)
      errLog.CompressMessagesInLogThreshold(MayNotFailPrototype.Tag.ToString(), threshold, entTypeName)
      errLog.CompressMessagesInLogThreshold(NoBaselineSpecPrototype.Tag.ToString(), threshold, entTypeName)
      errLog.CompressMessagesInLogThreshold(NoAllowableSpecsPrototype.Tag.ToString(), threshold, entTypeName)
      errLog.CompressMessagesInLogThreshold(NullSpecOnlyPrototype.Tag.ToString, threshold, entTypeName)
   End Sub

   '''<summary>
   ''' LogEntryManager for this class.
   '''</summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)), False)

   ''' <summary>
   ''' All four prototype fields are set in the shared constructor, before any instance exists.
   ''' </summary>
   Private Shared ReadOnly Property MayNotFailPrototype() As LogEntryPrototype
      Get
         Return _MayNotFailPrototype
      End Get
   End Property
   Private Shared _MayNotFailPrototype As LogEntryPrototype

   Private Shared ReadOnly Property NoAllowableSpecsPrototype() As LogEntryPrototype
      Get
         Return _NoAllowableSpecsPrototype
      End Get
   End Property
   Private Shared _NoAllowableSpecsPrototype As LogEntryPrototype

   Private Shared ReadOnly Property NoBaselineSpecPrototype() As LogEntryPrototype
      Get
         Return _NoBaselineSpecPrototype
      End Get
   End Property
   Private Shared _NoBaselineSpecPrototype As LogEntryPrototype

   Private Shared ReadOnly Property NullSpecOnlyPrototype() As LogEntryPrototype
      Get
         Return _NullSpecOnlyPrototype
      End Get
   End Property
   Private Shared _NullSpecOnlyPrototype As LogEntryPrototype

#End Region 'Logging

#Region "Abstract Members"

   Public MustOverride Function GetChosenSpecification(ByVal fromSR As SiteRealization) As SpecT Implements ISpecified(Of SpecT).GetChosenSpecification

   Public MustOverride ReadOnly Property NullSpecification As Specification _
      Implements ISpecifiedBase.NullSpecification

   Public MustOverride ReadOnly Property AllSpecifications As IEnumerable(Of Specification) _
      Implements ISpecifiedBase.AllSpecifications

   Public MustOverride Function MakeTechnologyOption() As ModelTechnologyOption Implements IOptionalEntity.MakeTechnologyOption

#End Region 'Abstract Members

#Region "Load from ModelDataSet"

   ''' <summary>
   ''' Load the data from DataSet entry 
   ''' </summary>
   ''' <param name="pe">The DataSet entry to load from.</param>
   Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry,
                                            Optional ByVal sr As SiteRealization = Nothing)
      MyBase.LoadPropertyEntries(pe, sr)
      ' Base properties are loaded before the specification properties.
      LoadSpecificationPropertyEntries(pe, sr)
      Return
   End Sub

   Public Overridable Sub LoadSpecificationPropertyEntries(ByVal pe As PropertyEntry,
                                                           ByVal sr As SiteRealization) Implements ISpecifiedBase.LoadSpecificationPropertyEntries
      UtilFuncs.LoadSpecificationPropertyEntries(Of SpecT)(Me, pe, sr)
   End Sub


#End Region 'Load from ModelDataSet

#Region "Load alternatives from Model"

   Public ReadOnly Property BaseSpecifications As IReadOnlyKeyedCollection(Of System.Guid, Specification) _
  Implements ISpecifiedBase.BaseSpecifications
      Get
         ' Each call wraps the current mySpecs in a new KeyedCollectionBaseView typed as the base
         ' Specification.
         Return New KeyedCollectionBaseView(Of Guid, SpecT, Specification)(mySpecs)
      End Get
   End Property

   Public ReadOnly Property BaseBaselineSpecification As Specification _
  Implements ISpecifiedBase.BaseBaselineSpecification
      Get
         Return BaselineSpecification
      End Get
   End Property

#End Region 'Load alternatives from Model

#Region "Add to Log"

   ''' <summary>
   ''' Adds notifications of invalid configurations to the Log.
   ''' Invalid configurations have:
   ''' <list type="Number">
   ''' <item>failure modes missing</item>
   ''' <item>baseline spec missing</item>
   ''' <item>no specs assigned</item>
   ''' <item>only null spec assigned - just for information</item>
   ''' </list><br></br>
   ''' </summary>
   ''' <param name="into">Log to add notifications to.</param>
   Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)

      into.AddRange(LOGENTMGR.AllPrototypes)
      Return
   End Sub

#End Region 'Add to Log

#Region "Register Log Entries"

   Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
      UnreliableFragileSiteEntity.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(Of String)(reg)
      Return
   End Sub

#End Region  'Register Log Entries

#Region "Properties"

   Public ReadOnly Property IsNull As Boolean _
      Implements INullable.IsNull
      Get
         ' IsFixed is tested first, so Specifications(0) is only evaluated when exactly one
         ' specification is assigned.
         Return IsFixed AndAlso Specifications(0).IsNull
      End Get
   End Property

   Public ReadOnly Property IsFixed As Boolean  Implements ISpecifiedBase.IsFixed
      Get
         Return Specifications.Count = 1
      End Get
   End Property

   Public ReadOnly Property CanBeNull As Boolean Implements INullable.CanBeNull
      Get
         Return Specifications.ContainsKey(System.Guid.Empty) 'don't call GetSpecification here because we don't want to log real site entities during ToString calls.
      End Get
   End Property

   Public ReadOnly Property NullStatus As INullable.NullStatusEnum _
      Implements INullable.NullStatus
      Get
         ' IsNull is tested before CanBeNull so that an entity fixed to its null specification
         ' reports IsNull even when CanBeNull also holds.
         If IsNull Then Return INullable.NullStatusEnum.IsNull
         If CanBeNull Then Return INullable.NullStatusEnum.CanBeNull
         Return INullable.NullStatusEnum.CannotBeNull
      End Get
   End Property


   Public Overrides ReadOnly Property MTBF As Double
      Get
         ' The reliability pair is recomputed from all allowable specifications on every access.
         ' MTBF takes the first value and MTTR takes the second, so reading both computes it
         ' twice.
         Return UtilFuncs.ComputeSpecifiedReliability(Me, Specifications).First
      End Get
   End Property

   Public Overrides ReadOnly Property MTTR As Double
      Get
         Return UtilFuncs.ComputeSpecifiedReliability(Me, Specifications).Second
      End Get
   End Property

#Region "Spec Property"

   '''<summary>Backer for Retrofit Cost</summary>
   Private _retrofitCost As Decimal

   Public Shadows Property RetrofitCost As Decimal _
      Implements ISpecifiedBase.RetrofitCost
      Get
         Return _retrofitCost
      End Get
      Set(value As Decimal)
         ' Without an explicit pack the change still goes through the undo manager and its events,
         ' using a fresh unnamed UndoPack.
         RetrofitCost(New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>
   ''' Sets the value of this alternative's retrofit cost.
   ''' </summary>
   ''' <param name="undos">The undo pack to add undos to</param>
   Public Shadows WriteOnly Property RetrofitCost(ByVal undos As IUndoPack) As Decimal _
      Implements ISpecifiedBase.RetrofitCost
      Set(value As Decimal)
         ' An unchanged value returns early, so no events are raised and no undo is recorded.
         If value <> RetrofitCost Then
            ' ResetRetrofitCost is passed as the reset callback. It writes the backing field
            ' directly, so it neither re-enters this setter nor raises events.
            UndoManager.ExecuteUndoablePropertyChange(Of ISpecifiedBase, Decimal)(Me, StringID, RETROFIT_COST_TAG, _retrofitCost, value,
               AddressOf ResetRetrofitCost,
               ChangingRetrofitCostEvent,
               AfterChangingRetrofitCostEvent,
               ChangedRetrofitCostEvent,
               ChangeRetrofitCostCanceledEvent,
               AddressOf RaisePropertyChanged,
               RETROFIT_COST_PROP,
               "Retrofit Cost",
               Common.Undoing.UtilFuncs.BuildChangeDescription("retrofit cost", TypeName, RetrofitCost, value),
               undos, Nothing, True)
         End If
         Return
      End Set
   End Property

   ''' <summary>
   ''' Gets a String describing the Retrofit Cost property
   ''' </summary>
   ''' <value>A String describing this property</value>
   Public Shared ReadOnly Property RetrofitCostDescription() As String
      Get
         Return GetDisplayValue(GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)), RETROFIT_COST_TAG)
      End Get
   End Property
   ''' <summary>
   ''' Type.EmptyTypes selects the parameterless RetrofitCost. The name is overloaded by the
   ''' write-only indexed property, so GetProperty by name alone would throw
   ''' AmbiguousMatchException.
   ''' </summary>
   Private Shared ReadOnly RETROFIT_COST_PROP As PropertyInfo = GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)).GetProperty(RETROFIT_COST_TAG, Type.EmptyTypes)

#End Region'Spec Property

#Region "Baseline Spec Property"

   '''<summary>Backer for Baseline Specification</summary>
   Private _baselineSpec As SpecT

   '''<summary>
   ''' Gets or sets the baseline Specification.
   ''' </summary>
   <ValueRequired("baseline specification of the site entity")>
   Public Shadows Property BaselineSpecification As SpecT _
      Implements ISpecified(Of SpecT).BaselineSpecification
      Get
         Return _baselineSpec
      End Get
      Set(ByVal value As SpecT)
         BaselineSpecification(New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>
   ''' Sets the value of this spec
   ''' </summary>
   ''' <param name="undos">The undo pack to use</param>
   Public Shadows WriteOnly Property BaselineSpecification(ByVal undos As IUndoPack) As SpecT _
      Implements ISpecified(Of SpecT).BaselineSpecification
      Set(ByVal value As SpecT)
         ' Unlike RetrofitCost there is no early return for an unchanged value. Every assignment
         ' goes to the undo manager.
         UndoManager.ExecuteUndoablePropertyChange(Of SpecifiedUnreliableFragileSiteEntity(Of SpecT),
            ISpecified(Of SpecT), SpecT)(Me, Me, "BaselineSpecification", _baselineSpec, value, AddressOf ResetBaselineSpec,
               ChangingBaselineSpecificationEvent,
               AfterChangingBaselineSpecificationEvent,
               ChangedBaselineSpecificationEvent,
               ChangeBaselineSpecificationCanceledEvent,
               AddressOf RaisePropertyChanged, BASELINE_SPEC_PROP,
               "baseline spec change",
               BuildChangeDescription("Baseline Specification", Me, _baselineSpec, value),
               undos, Nothing, True)
      End Set
   End Property

   ''' <summary>
   ''' Gets a String describing the Baseline Specification property
   ''' </summary>
   ''' <value>A String describing this property</value>
   Public Shared ReadOnly Property BaselineSpecificationDescription() As String
      Get
         Return GetDisplayValue(GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)), "BaselineSpecification")
      End Get
   End Property
   ''' <summary>
   ''' Type.EmptyTypes is needed here too, because BaselineSpecification also has an indexed
   ''' write-only overload.
   ''' </summary>
   Private Shared ReadOnly BASELINE_SPEC_PROP As PropertyInfo = GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)).GetProperty("BaselineSpecification", Type.EmptyTypes)

#End Region 'Baseline Spec Property

#Region "Allowable Designs Collection"

   Public ReadOnly Property Specifications As IKeyedCollectionWithUndo(Of System.Guid, SpecT) _
      Implements ISpecified(Of SpecT).Specifications
      Get
         Return mySpecs
      End Get
   End Property
   Private WithEvents mySpecs As UIDObservableKeyedBindingListWithUndo(Of SpecT)

   Public Shared ReadOnly Property SpecificationsDescription As String
      Get
         Return GetDisplayValue(GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)), "Specifications")
      End Get
   End Property

#End Region 'Allowable Designs Collection

#End Region  'Properties

#Region "Check Usability"

   ''' <summary>
   ''' Checks this Alternative's properties.
   ''' </summary>
   ''' <param name="errLog">Log to register problems with.</param>
   ''' <returns>The Log passed in if not Nothing or a new Log with 
   ''' any problems in a parameter or internal property.</returns>
   ''' <remarks>
   ''' Checks:
   ''' <list type="Number">
   ''' <item>Retrofit cost >= 0</item>
   ''' </list><br></br>
   ''' </remarks>
   Public Overridable Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckRetrofitCost
      ' Site must be set, because the owner string is taken from it.
      Return CheckRetrofitCost(Site.GetTypeAndIDString.FirstCharUpper, errLog)
   End Function  'CheckRetrofitCost
   Protected Function CheckRetrofitCost(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
      errLog.ValidateLog()

      ' Zero is accepted. Only a strictly negative cost is logged, and then only as information.
      If RetrofitCost < 0 Then LOGENTMGR.AddEntryIf(ERRS.NEGATIVE_RETROFIT_COST, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString.FirstCharUpper, ownerStr)

      Return errLog
   End Function  'CheckRetrofitCost

   ''' <summary>
   ''' Checks this Alternative's properties.
   ''' </summary>
   ''' <param name="errLog">Log to register problems with.</param>
   ''' <returns>The Log passed in if not Nothing or a new Log with 
   ''' any problems in a parameter or internal property.</returns>
   ''' <remarks>
   ''' Checks:
   ''' <list type="Number">
   ''' <item>At least 1 design</item>
   ''' </list><br></br>
   ''' </remarks>
   Public Overridable Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasSpecifications
      Return CheckHasSpecifications(Site.GetTypeAndIDString.FirstCharUpper, errLog)
   End Function  'CheckHasSpecifications
   Protected Function CheckHasSpecifications(ByVal ownerStr As String, Optional ByVal errLog As Log = Nothing) As Log
      errLog.ValidateLog()

      If Specifications.Count = 0 Then _
         LOGENTMGR.AddEntryIf(ERRS.NO_SPECS, errLog,
                              Me, Driver.LogEntryRegistry,
                              GetTypeAndIDString.FirstCharUpper, ownerStr)
      ' IsNull implies exactly one specification, so at most one of these two entries is added.
      ' The null-only entry is informational, not an error.
      If IsNull Then LOGENTMGR.AddEntryIf(ERRS.NULL_ONLY_SPEC,
                                          errLog, Me, Driver.LogEntryRegistry,
                                          GetTypeAndIDString.FirstCharUpper, ownerStr)

      Return errLog
   End Function  'CheckHasSpecifications

   ''' <summary>
   ''' Checks this SpecifiedUnreliableFragileSiteEntity's properties.
   ''' </summary>
   ''' <param name="errLog">Log to register problems with.</param>
   ''' <returns>The Log passed in if not Nothing or a new Log with 
   ''' any problems in a parameter or internal property.</returns>
   ''' <remarks>
   ''' Checks:
   ''' <list type="Number">
   ''' <item>Has a BaselineSpecification</item>
   ''' </list><br></br>
   ''' </remarks>
   Public Overridable Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log Implements ISpecifiedBase.CheckHasBaselineSpecification
      Return CheckHasBaselineSpecification(Site.GetTypeAndIDString.FirstCharUpper, errLog)
   End Function  'CheckHasBaselineSpecification

   Protected Function CheckHasBaselineSpecification(ByVal ownerStr As String,
                                                    Optional ByVal errLog As Log = Nothing) As Log
      errLog.ValidateLog()

      If BaselineSpecification Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NO_BASELINE_SPEC,
                                                                    errLog,
                                                                    Me,
                                                                    Driver.LogEntryRegistry,
                                                                    GetTypeAndIDString.FirstCharUpper,
                                                                    ownerStr)

      Return errLog
   End Function  'CheckHasBaselineSpecification


#End Region  'Check Usability

#Region "Failure Modes Overrides"

   ''' <summary>
   ''' Checks whether this Entity has or inherits a FailureMode.
   ''' </summary>
   ''' <param name="errLog">Log to register incomparabilities with.</param>
   ''' <returns>The Log passed in if not Nothing or a new Log with 
   ''' any incomparabilities.</returns>
   Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
      Return CheckHasFailureModes(Site.GetTypeAndIDString.FirstCharUpper, errLog)
   End Function  'CheckHasFailureModes
   Protected Overloads Function CheckHasFailureModes(ByVal ownerStr As String,
                                                     Optional ByVal errLog As Log = Nothing) As Log
      errLog.ValidateLog()

      ' When reliability is switched off, no failure-mode warning is ever logged.
      If Not Driver.INSTANCE.PRMSettings.UseReliability Then Return errLog
      If Not HasOrInheritsFailureModes() Then _
         LOGENTMGR.AddEntryIf(ERRS.MAY_NOT_FAIL, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString.FirstCharUpper, ownerStr)

      Return errLog
   End Function

#End Region   'Failure Modes Overrides

#Region "Verify Usability Interface Implementation"

   ''' <summary>
   ''' The return values of the first two checks are discarded. Their entries land in the log only
   ''' because errLog is the same object returned by MyBase.VerifyUsability.
   ''' </summary>
   Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyUsability(errLog)
      CheckHasBaselineSpecification(errLog)
      CheckRetrofitCost(errLog)
      Return CheckHasSpecifications(errLog)
   End Function

#End Region

#Region "Equality"

#Region "Equals"

   ''' <summary>
   ''' Checks for object equality. 2 objects are equal if all members are ref equal
   ''' and all sub entities are deep equal.
   ''' </summary>
   ''' <param name="obj"></param>
   ''' <returns></returns>
   ''' <remarks>Must override Object.Equals</remarks>
   Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim entOther As SpecifiedUnreliableFragileSiteEntity(Of SpecT) = TryCast(obj, SpecifiedUnreliableFragileSiteEntity(Of SpecT))
      If entOther Is Nothing Then Return False

      ' Delegates to the = operator below, so both forms apply the same rules.
      Return Me = entOther
   End Function  'Equals

   Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      If Not MyBase.Equals(other, idMap) Then Return False

      Dim entOther As SpecifiedUnreliableFragileSiteEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableFragileSiteEntity(Of SpecT))
      If entOther Is Nothing Then Return False

      ' Retrofit cost is compared by value. The baseline and every allowable specification are
      ' compared by reference, and idMap is not used for them. Two entities holding equal but
      ' distinct specification objects are therefore unequal.
      Return _
         _retrofitCost = entOther._retrofitCost AndAlso
         _baselineSpec Is entOther._baselineSpec AndAlso
         ItemListEquality(mySpecs, entOther.mySpecs, ReferenceEqualityComparer(Of SpecT).INSTANCE)
   End Function  'Equals

   Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      If Not MyBase.NonGUIDEquals(other) Then Return False

      Dim cOther As SpecifiedUnreliableFragileSiteEntity(Of SpecT) = TryCast(other, SpecifiedUnreliableFragileSiteEntity(Of SpecT))
      If cOther Is Nothing Then Return False

      Return _
         _retrofitCost = cOther._retrofitCost AndAlso
         _baselineSpec Is cOther._baselineSpec AndAlso
         ItemListEquality(mySpecs, cOther.mySpecs, ReferenceEqualityComparer(Of SpecT).INSTANCE)
   End Function

#End Region 'Equals

#Region "=="

   Public Shared Shadows Operator =(ByVal o1 As SpecifiedUnreliableFragileSiteEntity(Of SpecT),
                                    ByVal o2 As SpecifiedUnreliableFragileSiteEntity(Of SpecT)) As Boolean
      If o1 Is o2 Then Return True
      ' Equality of the inherited part is checked first, through the base-class operator.
      If CType(o1, UnreliableFragileSiteEntity) = CType(o2, UnreliableFragileSiteEntity) _
         AndAlso o1._retrofitCost = o2._retrofitCost _
         AndAlso o1._baselineSpec Is o2._baselineSpec _
         AndAlso ItemListEquality(o1.mySpecs, o2.mySpecs, ReferenceEqualityComparer(Of SpecT).INSTANCE) Then Return True
      Return False
   End Operator  '=

#End Region '=

#Region "!="

   Public Shared Shadows Operator <>(ByVal o1 As SpecifiedUnreliableFragileSiteEntity(Of SpecT),
                                     ByVal o2 As SpecifiedUnreliableFragileSiteEntity(Of SpecT)) As Boolean
      Return Not (o1 = o2)
   End Operator

#End Region '!=

#End Region 'Equality

#Region "Serialization"

#Region "Serialize"

   Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version,
                                       Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      ' The baseline is offered first. If it is also among the allowable specifications, the call
      ' at 685 finds its GUID already stored and skips it, so its body is written once.
      If TestSpecSerialize(BaselineSpecification) Then into.AddChild(BaselineSpecification, typeTag, BaselineSpecification.GUID.ToString, errLog)

      SerializeEntities(into, Specifications, typeTag, errLog, Function(spec) TestSpecSerialize(spec))

      ' The ID lists are written even when the bodies were skipped as duplicates, so the
      ' references can always be rebuilt. The tag is omitted for an empty collection, and
      ' Deserialize then reads the default of Nothing.
      If Not IsNullOrEmpty(mySpecs) Then into.AddObject(SPEC_IDS_TAG, ExtractUIDs(mySpecs, True))
      ' With no baseline, Guid.Empty is written. On reading, that value is looked up like any
      ' other ID, and it never counts as an unresolved baseline.
      into.AddGuid(BASE_SPEC_ID_TAG, If(_baselineSpec IsNot Nothing, _baselineSpec.GUID, Guid.Empty))

      into.AddDecimal(RETROFIT_COST_TAG, _retrofitCost)

      Return errLog
   End Function  'Serialize

   ''' <summary>
   ''' HashSet.Add returns False for a GUID it already holds. So this is True only the first time a
   ''' given specification is met since the cache was last cleared, and each body is written at most
   ''' once per pass. Nothing yields False and leaves the set untouched.
   ''' </summary>
   Private Shared Function TestSpecSerialize(ByVal spec As SpecT) As Boolean
      If spec Is Nothing Then Return False

      ' True only the first time a spec is met, so each spec is stored once per save.
      If STORE_SPEC_IDS.Contains(spec.GUID) Then Return False
      STORE_SPEC_IDS.Add(spec.GUID)
      Return True
   End Function

#Region "Tag Names"

   Private Const SPEC_IDS_TAG As String = "SpecIDs"
   Private Const BASE_SPEC_ID_TAG As String = "BaselineSpecID"
   Private Const RETROFIT_COST_TAG As String = "RetrofitCost"

#End Region
#End Region 'Serialize

#Region "Deserialize"

   Public Overrides Function Deserialize(ByVal typeTag As Object,
                                         ByVal from As IInputArchiveNode, ByVal forAppVersion As Version,
                                         Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' This list receives the specification bodies stored in the archive. They become
      ' ResolveData.StoredSpecs.
      Dim designsRead As List(Of SpecT) = New List(Of SpecT)(12)
      DeserializeEntities(typeTag, from, errLog, designsRead, False)

      ' A missing SpecIDs tag yields Nothing, which matches Serialize omitting it for an empty
      ' collection. A missing baseline ID yields Guid.Empty.
      _resDat = New ResolveData() With {.SpecIDs = ExtractIDList(from, SPEC_IDS_TAG, StringID, Nothing, "No Specifications Assigned"),
                                        .BaseSpecID = ExtractGuid(from, BASE_SPEC_ID_TAG, Guid.Empty, errLog, StringID, ""),
                                        .StoredSpecs = designsRead}

      ' A missing retrofit cost reads as zero.
      _retrofitCost = from.ExtractDecimal(RETROFIT_COST_TAG, Decimal.Zero, errLog, StringID, "$0")

      Return errLog
   End Function  'Deserialize

#End Region 'Deserialize

#End Region 'Serialization

#Region "Reference Resolution"

   ''' <summary>
   ''' Shared by every entity of this closed generic type, not one per instance. It holds the GUIDs
   ''' of specification bodies already written during the current serialization pass. It is only
   ''' emptied by ClearStoreSpecificationCaches, which GatherUnresolvedSpecifications also calls.
   ''' </summary>
   Private Shared ReadOnly STORE_SPEC_IDS As HashSet(Of Guid) = New HashSet(Of Guid)(24)

   Public Sub ResolveSpecificationReferences(ByVal masterList As IKeyedCollection(Of Guid, SpecT)) _
      Implements ISpecified(Of SpecT).ResolveSpecificationReferences
      If _resDat IsNot Nothing Then
         ' On success the ID is cleared to mark the baseline resolved. On failure BaseSpecID keeps
         ' the ID that could not be found, so VerifyAllReferencesResolved still reports it even if
         ' the fallback below assigns a baseline.
         If masterList.TryGetItem(_resDat.BaseSpecID, _baselineSpec) Then
            _resDat.BaseSpecID = Guid.Empty
         Else
            ' This fallback only tries the entry keyed by Guid.Empty in the master list. Its
            ' result is not checked.
            masterList.TryGetItem(Guid.Empty, _baselineSpec)
         End If
         With _resDat
            ' Whatever IDs remain in SpecIDs after this call are what VerifyAllReferencesResolved
            ' and GatherUnresolvedSpecifications report as unresolved.
            UtilFuncs.ResolveEntities(Of SpecT, System.Collections.Generic.ICollection(Of Guid))(.SpecIDs, masterList, mySpecs, Nothing)
         End With

         ' Stored copies read from the archive are compared field by field, ignoring GUID, with
         ' the master entry of the same GUID. Only those that differ are recorded, keyed by the
         ' stored copy. A stored copy with no master entry is not recorded here.
         For Each specStored As SpecT In _resDat.StoredSpecs
            Dim specAvail As SpecT = Nothing
            If masterList.TryGetItem(specStored.GUID, specAvail) Then _
               If Not specStored.NonGUIDEquals(specAvail) Then _
                  _resDat.DifferentSpecs.Add(specStored, specAvail.Difference(specStored, Nothing))
         Next specStored

         ' _resDat is dropped only when the baseline ID is cleared, no spec IDs remain, no stored
         ' copies were read and no differences were found. Otherwise it stays for reporting.
         If _resDat.IsFullyResolved Then _resDat = Nothing
      End If
   End Sub

   ''' <summary>
   ''' Checks that the alternative's references to other objects are resolved.
   ''' </summary>
   ''' <param name="errLog">Log to report any issues to.</param>
   ''' <returns>Log with 
   ''' any problems in a parameter or internal property.</returns>
   Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
      Return VerifyAllReferencesResolved(Site.GetTypeAndIDString.FirstCharUpper, errLog)
   End Function  'VerifyAllReferencesResolved
   Protected Overloads Function VerifyAllReferencesResolved(ByVal ownerStr As String,
                                                            Optional ByVal errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyAllReferencesResolved(errLog)
      ' Nothing means either that the references resolved fully or that this entity was never
      ' deserialized. Either way there is nothing to report.
      If _resDat Is Nothing Then Return errLog

      ' Argument {2} of the UNRESOLVED_BASE_SPEC prototype is the baseline ID that was not found.
      If _resDat.BaseSpecID <> Guid.Empty Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_BASE_SPEC,
                                                                    errLog, Me, Driver.LogEntryRegistry,
                                                                    GetTypeAndIDString.FirstCharUpper, ownerStr,
                                                                    _resDat.BaseSpecID.ToString)
      If _resDat.SpecIDs IsNot Nothing AndAlso _resDat.SpecIDs.Count > 0 Then LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_SPECS,
                                                                                errLog, Me, Driver.LogEntryRegistry,
                                                                                GetTypeAndIDString.FirstCharUpper, ownerStr,
                                                                                MakeListing(_resDat.SpecIDs, True, 1))

      Return errLog
   End Function

   Public Overridable Sub ClearStoreSpecificationCaches() Implements ISpecified(Of SpecT).ClearStoreSpecificationCaches
      STORE_SPEC_IDS.Clear()
      Return
   End Sub

   Public Overridable Function GatherUnresolvedSpecifications(Optional specList As IList(Of UnresolvedSpecInfo) = Nothing) _
    As IReadOnlyList(Of UnresolvedSpecInfo) Implements ISpecifiedBase.GatherUnresolvedSpecifications
      ' This empties the shared serialization cache as a side effect. Any specification bodies
      ' already marked as written will be written again by a later Serialize.
      ClearStoreSpecificationCaches()
      If specList Is Nothing Then specList = New List(Of UnresolvedSpecInfo)(24)
      If _resDat Is Nothing OrElse _resDat.IsFullyResolved Then Return specList


      ' A missing ID is reported here only when a stored copy with that GUID exists. IDs without a
      ' stored copy appear only in the log written by VerifyAllReferencesResolved.
      If _resDat.SpecIDs IsNot Nothing AndAlso Not IsNullOrEmpty(_resDat.StoredSpecs) Then
         For Each id As Guid In _resDat.SpecIDs
            Dim spec As SpecT = _resDat.FindStoredSpec(id)
            If spec IsNot Nothing Then _
               specList.Add(
                      New UnresolvedSpecInfo(
                             Me, spec,
                             UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
         Next
      End If
      If _resDat.DifferentSpecs IsNot Nothing Then
         For Each kvp As KeyValuePair(Of SpecT, IDictionary(Of String, Pair(Of Object, Object))) _
             In _resDat.DifferentSpecs
            specList.Add(New UnresolvedSpecInfo(Me, kvp.Key, UnresolvedSpecInfo.IssueEnum.Different, kvp.Value))
         Next
      End If

      ' The same rule applies to the baseline: an unresolved baseline ID with no stored copy adds
      ' nothing to the list.
      If _resDat.BaseSpecID <> Guid.Empty Then
         Dim spec As SpecT = _resDat.FindStoredSpec(_resDat.BaseSpecID)
         If spec IsNot Nothing Then specList.Add(New UnresolvedSpecInfo(Me, spec, UnresolvedSpecInfo.IssueEnum.Missing, Nothing))
      End If

      Return specList
   End Function

#Region "ResolveData Class"

   ''' <summary>
   ''' Holds what Deserialize read until ResolveSpecificationReferences can match the IDs against
   ''' the master specification list.
   ''' </summary>
   Private Class ResolveData
      Public Property SpecIDs As System.Collections.Generic.ICollection(Of Guid)
      Public Property BaseSpecID As Guid
      Public Property StoredSpecs As ICollection(Of SpecT)
      Public Property DifferentSpecs As Dictionary(Of SpecT, IDictionary(Of String, Pair(Of Object, Object)))

      Public Sub New()
         ' Keys are compared with UniquelyIdentifiedComparer, not the specifications' default
         ' equality.
         DifferentSpecs = New Dictionary(Of SpecT, IDictionary(Of String, Pair(Of Object, Object)))(4, UniquelyIdentifiedComparer(Of SpecT).INSTANCE)
      End Sub

      ''' <summary>
      ''' This is a linear search over the stored copies and returns Nothing when no GUID matches.
      ''' StoredSpecs must be non-Nothing, which Deserialize always ensures.
      ''' </summary>
      Public Function FindStoredSpec(ByVal withID As Guid) As SpecT
         For Each spec As SpecT In StoredSpecs
            If spec.GUID = withID Then Return spec
         Next
         Return Nothing
      End Function

      Public ReadOnly Property IsFullyResolved() As Boolean
         Get
            Return BaseSpecID = Guid.Empty AndAlso IsNullOrEmpty(SpecIDs) AndAlso IsNullOrEmpty(StoredSpecs) AndAlso IsNullOrEmpty(DifferentSpecs)
         End Get
      End Property
   End Class  'ResolveData

   Private _resDat As ResolveData

#End Region 'ResolveData Class

#End Region 'Reference Resolution

#Region "Constructors"

   ''' <summary>
   ''' Placeholders follow the arguments passed to AddEntryIf: {0} is this entity's type and ID, {1}
   ''' is the owner string, and {2}, where present, is the unresolved ID or ID list.
   ''' </summary>
   Shared Sub New()
      _NoAllowableSpecsPrototype = MakePrototypeWithBulk(LogCategories.Error,
                                                         "{0} of {1} does not have any allowable specifications.",
                                                         "A specified asset must have at least 1 allowable specification assigned.  If the choice of asset is a decision variable, then there should be multiple specifications assigned." &
                                                         Environment.NewLine & Environment.NewLine &
                                                         "If it is your intention for this asset to be excluded from grid configurations, assign only the null specification to it.",
                                                         "{0} {1} have no allowable specifications.",
                                                         New String() {"The type and name of this asset.",
                                                                       "The type and name of the owner(s) of this asset."})
      LOGENTMGR.Prototype(ERRS.NO_SPECS) = NoAllowableSpecsPrototype

      _NoBaselineSpecPrototype = MakePrototypeWithBulk(LogCategories.Error,
                                                       "{0} of {1} does not have an assigned baseline specification.",
                                                       "A specified asset must have a baseline specification even if it is the null specification.",
                                                       "{0} specified entities have no baseline specification assigned.",
                                                       New String() {"The type and name of this asset.",
                                                                     "The type and name of the owner(s) of this asset."})
      LOGENTMGR.Prototype(ERRS.NO_BASELINE_SPEC) = NoBaselineSpecPrototype

      _NullSpecOnlyPrototype = MakePrototypeWithBulk(LogCategories.Information,
                                                     "{0} of {1} has only the null specification assigned.",
                                                     "This message is generated when the only specification allowed for a specified asset is the null specification.  It indicates that there is in fact no asset here at all.  This is only an informative message to make sure that this is intended.  This makes sense as a selection for cases where you wish to perform a one-off or what-if analysis that does not include a particular asset.",
                                                     "{0} specified entities have only the null specification assigned.",
                                                     New String() {"The type and name of this asset.",
                                                                   "The type and name of the owner(s) of this asset."})
      LOGENTMGR.Prototype(ERRS.NULL_ONLY_SPEC) = NullSpecOnlyPrototype

      _MayNotFailPrototype = MakePrototypeWithBulk(LogCategories.Warning,
                                                   "{0} of {1} does not have any assigned failure modes and may not inherit any from some specifications.",
                                                   "An asset that has no failure modes is only unreliable if all possible specifications for it have some.  If any assigned specifications are without failure modes, then there will be configurations for which the asset cannot fail." &
                                                   Environment.NewLine & Environment.NewLine &
                                                   "If this is your intent for this asset, then you can safely ignore this message.",
                                                   "{0} entities do not have any failure modes assigned and may not inherit any from some specifications.",
                                                   New String() {"The type and name of this asset.",
                                                                 "The type and name of the owner(s) of this asset."})
      LOGENTMGR.Prototype(ERRS.MAY_NOT_FAIL) = MayNotFailPrototype

      LOGENTMGR.Prototype(ERRS.UNRESOLVED_BASE_SPEC) = MakePrototype(LogCategories.Information,
                                                                     "{0} of {1} was unable to resolve the baseline specification using the current specification database.  The ID not found is {2}.",
                                                                     "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.",
                                                                     New String() {"The type and name of this asset.",
                                                                                   "The type and name of the owner(s) of this asset.",
                                                                                   "The unique identifier of the specification that cannot be found."})
      LOGENTMGR.Prototype(ERRS.UNRESOLVED_SPECS) = MakePrototype(LogCategories.Information,
                                                                 "{0} of {1} was unable to resolve all design specifications using the current specification database.  The ID(s) not found are {2}.",
                                                                 "This issue occurs when changes are made to the specifications database such that a previously used specification is no longer found.  Unfortunately, beyond the unique identifier, no other information about the missing specification is available.  It is recommended that you re-assess the options for this asset and create any needed specifications anew.",
                                                                 New String() {"The type and name of this asset.",
                                                                               "The type and name of the owner(s) of this asset.",
                                                                               "The unique identifier(s) of the specification(s) that cannot be found."})
      LOGENTMGR.Prototype(ERRS.NEGATIVE_RETROFIT_COST) = MakePrototype(LogCategories.Information,
                                                                       "{0} of {1} has a negative retrofit cost.",
                                                                       "A negative retrofit cost will in effect result in a net payment for keeping the baseline technology.  If this is the intent, then you can safely ignore this message.",
                                                                       New String() {"The type and name of this asset.",
                                                                                     "The type and name of the owner(s) of this asset."})

      ' This runs after every ERRS value has been given a prototype.
      LOGENTMGR.AssertEntityType(GetType(SpecifiedUnreliableFragileSiteEntity(Of SpecT)))
   End Sub

   ''' <summary>
   ''' Standard Constructor
   ''' </summary>
   Public Sub New()
      _retrofitCost = New Decimal
      ' mySpecs must exist before TieAllCollections wires it to this entity. It is kept sorted in
      ' ascending order.
      mySpecs = New UIDObservableKeyedBindingListWithUndo(Of SpecT)(8, SortType.ASCENDING)
      _resDat = Nothing

      TieAllCollections()

      Return
   End Sub

   '''<summary>Minimal Constructor.  Constructs a SpecifiedUnreliableFragileSiteEntity with the given 
   ''' host and blank name.</summary>
   '''<param name="s">Site to put this SpecifiedUnreliableFragileSiteEntity on.</param>
   Public Sub New(ByVal s As Site)
      MyClass.New(s, String.Empty)
   End Sub 'New

   '''<summary>Normal Constructor.  Constructs a SpecifiedUnreliableFragileSiteEntity with the 
   ''' given Site and name.</summary>
   '''<param name="s">Site to put this SpecifiedUnreliableFragileSiteEntity on.</param>
   '''<param name="name">Name for the SpecifiedUnreliableFragileSiteEntity.</param>
   Public Sub New(ByVal s As Site, ByVal name As String)
      MyBase.New(s, name)
      _retrofitCost = New Decimal
      mySpecs = New UIDObservableKeyedBindingListWithUndo(Of SpecT)(8, SortType.ASCENDING)
      _resDat = Nothing

      TieAllCollections()

      Return
   End Sub 'New

   '''<summary>Copy Constructor.  Constructs an SpecifiedUnreliableFragileSiteEntity that is a deep copy of the argument.  
   ''' Everything is duplicated except the unique identifier.</summary>
   Public Sub New(ByVal copy As SpecifiedUnreliableFragileSiteEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
      MyClass.New(copy, copy.Site, copyUID)
      Return
   End Sub

   Public Sub New(ByVal copy As SpecifiedUnreliableFragileSiteEntity(Of SpecT), ByVal s As Site,
                  Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, s, copyUID)
      ' The cost is cleared and then overwritten at 969 from the copy.
      _retrofitCost = New Decimal
      mySpecs = New UIDObservableKeyedBindingListWithUndo(Of SpecT)(8, SortType.ASCENDING)
      _resDat = Nothing

      TieAllCollections()

      ' The baseline and cost are written straight to the backing fields, so copying raises no
      ' change events and records no undo.
      CopyTo(copy.mySpecs, mySpecs)
      _baselineSpec = copy._baselineSpec
      _retrofitCost = copy._retrofitCost
      Return
   End Sub 'New

#End Region 'Constructors

#Region "Handlers"

   Private Sub me_AddedSpecification(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of SpecT)) _
         Handles Me.AddedSpecification
      ' Property changes of each added specification are forwarded from this entity. The handler
      ' at 985 detaches it on removal, so a removed specification stops being forwarded.
      AddHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent
      Return
   End Sub

   Private Sub me_RemovedSpecification(ByVal sender As Object, ByVal args As ModifiedListWithUndoEventArgs(Of SpecT)) _
         Handles Me.RemovedSpecification
      RemoveHandler args.Item.PropertyChanged, AddressOf ForwardPropertyChangedEvent
      Return
   End Sub

#End Region   'Handlers

#Region "Helper"

   ''' <summary>
   ''' Passed to the collection tie as its item factory. It always throws, so the collection can
   ''' only reference specifications that already exist.
   ''' </summary>
   Private Function OnCreateNewSpec() As SpecT
      Throw New ApplicationError("Asset specifications cannot be created by the asset class.  The asset class can only reference existing specifications.")
   End Function

   Private Sub TieAllCollections()
      Common.Entities.UtilFuncs.TieObservableCollectionOfEntityWithUndo(Of Guid, SpecifiedUnreliableFragileSiteEntity(Of SpecT), SpecT)(Me, mySpecs,
                                                                                               "Specifications",
                                                                                               "Specification",
                                                                                               Function() OnCreateNewSpec())
      Return
   End Sub

   ''' <summary>
   ''' Failure modes are looked for on this entity and across all its allowable specifications.
   ''' </summary>
   Protected Overrides Function HasOrInheritsFailureModes() As Boolean
      Return Unreliable(Of FailureMode).FindIfHasOrInheritsFailureModes(Of SpecT)(Me, mySpecs)
   End Function

   ''' <summary>
   ''' Assigns the field without events or undo; it is the callback given to the undo manager.
   ''' </summary>
   Protected Sub ResetRetrofitCost(ByVal toVal As Decimal)
      _retrofitCost = toVal
      Return
   End Sub

   Protected Sub ResetBaselineSpec(ByVal toVal As SpecT)
      _baselineSpec = toVal
      Return
   End Sub

#End Region 'Helper

End Class 'SpecifiedUnreliableFragileSiteEntity
