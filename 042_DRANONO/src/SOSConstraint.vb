Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Defines a system of systems constraint.
''' </summary>
<TypeNameAttribute("system of systems constraint")>
Public Class SOSConstraint
  Inherits Constraint
  Implements ISOSEntity

#Region " Events "

  ''' <summary>
  ''' Signals this constraint is about to add a model constraint to the contributing model constraint list.
  ''' </summary>
  Public Event AddingContributingModelConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals this constraint has added a model constraint to the contributing model constraint list.
  ''' </summary>
  Public Event AfterAddingContributingModelConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals a contributing model constraint was added to this constraint.
  ''' </summary>
  Public Event AddedContributingModelConstraint As EventHandler(Of SOSConstraint, ModifiedListWithUndoEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals that the addition of a contributing model constraint from this constraint was cancelled.
  ''' </summary>
  Public Event AddContributingModelConstraintCanceled As EventHandler(Of SOSConstraint, ModifyListCanceledEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals this constraint is about to remove a model constraint from the contributing model constraint list.
  ''' </summary>
  Public Event RemovingContributingModelConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals this constraint has removed a model constraint from the contributing model constraint list.
  ''' </summary>
  Public Event AfterRemovingContributingModelConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals a contributing model constraint was removed from this constraint.
  ''' </summary>
  Public Event RemovedContributingModelConstraint As EventHandler(Of SOSConstraint, ModifiedListWithUndoEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals that the removal of a contributing model constraint was cancelled.
  ''' </summary>
  Public Event RemoveContributingModelConstraintCanceled As EventHandler(Of SOSConstraint, ModifyListCanceledEventArgs(Of ModelConstraint))
  ''' <summary>
  ''' Signals this constraint is about to add an echelon constraint to the contributing echelon constraint list.
  ''' </summary>
  Public Event AddingContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals this constraint has added a echelon constraint to the contributing echelon constraint list.
  ''' </summary>
  Public Event AfterAddingContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals a contributing echelon constraint was added to this constraint.
  ''' </summary>
  Public Event AddedContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifiedListWithUndoEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals that the addition of a contributing echelon constraint from this constraint was cancelled.
  ''' </summary>
  Public Event AddContributingEchelonConstraintCanceled As EventHandler(Of SOSConstraint, ModifyListCanceledEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals this constraint is about to remove a echelon constraint from the contributing echelon constraint list.
  ''' </summary>
  Public Event RemovingContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals this constraint has removed a echelon constraint from the contributing echelon constraint list.
  ''' </summary>
  Public Event AfterRemovingContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifyingListEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals a contributing echelon constraint was removed from this constraint.
  ''' </summary>
  Public Event RemovedContributingEchelonConstraint As EventHandler(Of SOSConstraint, ModifiedListWithUndoEventArgs(Of EchelonConstraint))
  ''' <summary>
  ''' Signals that the removal of a contributing echelon constraint was cancelled.
  ''' </summary>
  Public Event RemoveContributingEchelonConstraintCanceled As EventHandler(Of SOSConstraint, ModifyListCanceledEventArgs(Of EchelonConstraint))

#End Region 'Events

#Region " Logging "

  ''' <summary>
  ''' Enum values are the keys of this class's log entries in LOGENTMGR.
  ''' </summary>
  Private Enum ERRS As Integer
    NO_CONTRIBUTORS = 0
  End Enum

  Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

#End Region 'Logging

#Region " Properties "

  ''' <summary>
  ''' WithEvents lets removal of a model or subechelon from the system of systems prune matching
  ''' contributors.
  ''' </summary>
  Protected WithEvents mySOS As SystemOfSystems 'The system of system to which this constraint belongs

  Private WithEvents myContribModCons As UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)

  Private WithEvents myContribEchCons As UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)

#End Region 'Properties

#Region "Attributes"

  ' Collections of items that will be later resolved into actual references in the
  ' RUR phase
  Private _modConToResolve As ICollection(Of Pair(Of System.Guid, System.Guid))
  ''' <summary>
  ''' These pending GUID pairs are Nothing once resolved.
  ''' </summary>
  Private _echConToResolve As ICollection(Of Pair(Of System.Guid, System.Guid))

  ''' <summary>
  ''' Each entry maps an owner to the number of contributing constraints taken from it. An owner
  ''' is present only while its count is above zero.
  ''' </summary>
  Private ReadOnly _listenedToModels As UIDDictionary(Of Model, Integer)
  Private ReadOnly _listenedToEchelons As UIDDictionary(Of Echelon, Integer)

#End Region 'Attributes

#Region " Methods "


#Region "Getters And Setters"

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName(Of SOSConstraint)(Me, "Name")
    End Get
  End Property

  Public ReadOnly Property SystemOfSystems() As SystemOfSystems Implements ISOSEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  Public ReadOnly Property ContributingModelConstraints() As IKeyedCollectionWithUndo(Of Guid, ModelConstraint)
    Get
      Return myContribModCons
    End Get
  End Property

  Public ReadOnly Property ContributingEchelonConstraints() As IKeyedCollectionWithUndo(Of Guid, EchelonConstraint)
    Get
      Return myContribEchCons
    End Get
  End Property

#End Region 'Getters And Setters


  ''' <summary>
  ''' Checks if the calculation configuration for this constraint is valid.
  ''' </summary>
  ''' <param name="errLog">An optional parameter specifying the log to which errors will be logged. If not specified,
  ''' a temporary log will be created.</param>
  ''' <returns>If a log is specified, that log is returned.  If no log was specified, null (Nothing) is returned.  If no log was specified and no
  ''' issues were encountered nothing will be returned.</returns>
  Public Overridable Overloads Function CheckContributingConstraints(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' An unselected constraint is not checked and the log is returned unchanged.
    If Not IsSelected Then Return errLog

    ' The warning is logged only when both contributor lists are empty. Either kind alone is
    ' enough.
    If ContributingModelConstraints.Count = 0 AndAlso ContributingEchelonConstraints.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_CONTRIBUTORS, errLog, Me, TMODriver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), mySOS.GetTypeAndIDString)

    Return errLog
  End Function

  Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' Used to notify the static logging registry of all of the log entries that can be produced by system of system primitives
  ''' </summary>
  ''' <param name="reg">The registry to which the log entries will be added</param>
  Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    ' Base constraint entries are registered before this class's entries.
    Constraint.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response
    ' Without a configuration there is nothing to evaluate, so Nothing is returned rather than
    ' an empty response.
    If config Is Nothing Then Return Nothing

    ' The base evaluation supplies this constraint's own direct response. Contributor responses
    ' are then added into it in place, so a constraint can be direct, contributed, or both.
    Dim sosResp As Response = MyBase.Evaluate(Of SOSTechnologyOption, SOSTechnologySuboption)(config.GetUpgradeMaps, CALCULATION_COMPONENTS.ALL)

    Dim provider As ITimeframeProvider = TimeframeProvider

    'Accumulate model constraint responses
    For Each modCon As ModelConstraint In myContribModCons
      If Not modCon.IsSelected Then Continue For
      Dim conModel As Model = modCon.Model
      ' An unselected model means its constraints cannot count, even if the constraint itself is
      ' flagged selected.
      If Not conModel.IsSelected Then Continue For 'If the model is not selected then, by definition its constraints cannot be selected

      ' Each model constraint response is merged with the number of copies of its model in the
      ' system of systems. For example, a model present 3 times adds its constraint's response
      ' with a count of 3.
      Dim copies As Integer = mySOS(conModel)

      Dim config_model As ModelUpgradeConfiguration = config(conModel)
      ' A response already stored in the configuration is reused. Otherwise the model constraint
      ' is evaluated with installation on, so later callers find it stored.
      Dim modConResp As Response = config_model.Response(modCon)
      If modConResp Is Nothing Then
        modConResp = modCon.Evaluate(config_model, True)
      End If

      Response.MergeInPlaceByAdd(sosResp, modConResp, provider, copies)

    Next

    'Accumulate echelon constraint responses
    For Each echCon As EchelonConstraint In myContribEchCons
      If Not echCon.IsSelected Then Continue For
      Dim conEchelon As Echelon = echCon.Echelon

      Dim ech_config As EchelonResponseSet = config.EchelonResponses(conEchelon)
      Dim echConResp As Response = ech_config.Response(echCon)
      ' As with model constraints, a stored echelon response is reused before evaluating. A
      ' fresh evaluation is installed into the configuration.
      If echConResp Is Nothing Then
        echConResp = echCon.Evaluate(config, True)
      End If

      ' An echelon is counted once, so its constraint responses are merged with a count of 1.
      Response.MergeInPlaceByAdd(sosResp, echConResp, provider, 1)
    Next

    ' When installation is off, the sum is only returned and the configuration is left
    ' unchanged.
    If installResp Then config.Response(Me) = sosResp

    Return sosResp
  End Function


  ''' <summary>
  ''' Verify that this measure is usable with the specified connections.
  ''' </summary>
  ''' <param name="errLog">An optional parameter specifying the log to which errors will be logged. If not specified,
  ''' a temporary log will be created.</param>
  ''' <returns>If a log is specified, that log is returned.  If no log was specified, null (Nothing) is returned.  If no log was specified and no
  ''' issues were encountered nothing will be returned.</returns>
  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' Contributor checks are logged first, then base usability checks go into the same log.
    CheckContributingConstraints(errLog)

    Return MyBase.VerifyUsability(errLog)
  End Function

  ''' <summary>
  ''' Creates a copy of this constraint owned by the specified system of systems.  The new object is completely distinct
  ''' from the original.
  ''' </summary>
  ''' <param name="forSOS">The new system of system owner of the new constraint</param>
  ''' <param name="copyUID">Flag specifying whether the unique identifier of this system of systems constraint should be assigned
  ''' to the clone.</param>
  ''' <returns>The new constraint with the specified system of system as its owner</returns>
  Public Overridable Overloads Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
    Return New SOSConstraint(Me, forSOS, copyUID)
  End Function
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New SOSConstraint(Me, copyUID)
  End Function

  Public Overrides Sub Detach()
    ' Clearing the WithEvents owner also stops the model and subechelon removal handlers from
    ' firing for this constraint.
    mySOS = Nothing
    MyBase.Detach()
  End Sub

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As SOSConstraint = TryCast(obj, SOSConstraint)
    If other Is Nothing Then Return False
    Return Me = other
  End Function

  Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim o_sos As SOSConstraint = TryCast(other, SOSConstraint)
    If o_sos Is Nothing Then Return False
    ' Count differences are checked first as a cheap exit before the base and per-item
    ' comparisons.
    If myContribModCons.Count <> o_sos.myContribModCons.Count OrElse
      myContribEchCons.Count <> o_sos.myContribEchCons.Count Then
      Return False
    End If

    If Not MyBase.Equals(other, idMap) Then Return False

    ' Contributors are compared through the GUID map, so constraints in separate copies with
    ' different GUIDs can still match.
    If Not IDListEquality(Of ModelConstraint, ModelConstraint)(myContribModCons, o_sos.myContribModCons, idMap) Then Return False
    If Not IDListEquality(Of EchelonConstraint, EchelonConstraint)(myContribEchCons, o_sos.myContribEchCons, idMap) Then Return False

    Return True
  End Function

  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim o_sos As SOSConstraint = TryCast(other, SOSConstraint)
    If o_sos Is Nothing Then Return False
    If myContribModCons.Count <> o_sos.myContribModCons.Count OrElse
      myContribEchCons.Count <> o_sos.myContribEchCons.Count Then
      Return False
    End If

    If Not MyBase.NonGUIDEquals(other) Then Return False

    ' Contributors are compared by content only, ignoring their GUIDs.
    If Not ItemListEquality(Of ModelConstraint, ModelConstraint)(myContribModCons, o_sos.myContribModCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE) Then Return False
    If Not ItemListEquality(Of EchelonConstraint, EchelonConstraint)(myContribEchCons, o_sos.myContribEchCons, IUniquelyIdentified.NonGUIDComparer(Of EchelonConstraint).INSTANCE) Then Return False

    Return True
  End Function

  Public Shared Operator =(ByVal o1 As SOSConstraint, ByVal o2 As SOSConstraint) As Boolean
    ' This also covers both operands being Nothing.
    If o1 Is o2 Then Return True
    If Not CType(o1, Constraint) = CType(o2, Constraint) Then Return False
    If o1.myContribEchCons.Count <> o2.myContribEchCons.Count OrElse
      o1.myContribModCons.Count <> o2.myContribModCons.Count Then
      Return False
    End If

    ' The operator compares contributors by GUID only, not by their content.
    If Not KeyOnlyEquality(Of System.Guid, ModelConstraint, ModelConstraint)(o1.myContribModCons, o2.myContribModCons, Function(mod_con) GuidExtractor(mod_con)) Then Return False
    If Not KeyOnlyEquality(Of System.Guid, EchelonConstraint, EchelonConstraint)(o1.myContribEchCons, o2.myContribEchCons, Function(ech_con) GuidExtractor(ech_con)) Then Return False

    Return True
  End Operator

  Public Shared Operator <>(ByVal o1 As SOSConstraint, ByVal o2 As SOSConstraint) As Boolean
    Return Not o1 = o2
  End Operator

  ''' <summary>
  ''' Serializes this object to the specified node
  ''' </summary>
  ''' <param name="typeTag">The tag for the type of this object.</param>
  ''' <param name="into">The node to which this object should be serialized.</param>
  ''' <param name="forAppVersion">The version of the application. This can be used to adjust for model changes.</param>
  ''' <param name="errLog">An optional parameter that specifies the errorLog.  If an error log is specified the process 
  ''' should log errors and continue best effort processing.  If no error log is specified then the process should throw
  ''' an ApplicationError or a derivative.</param>
  ''' <returns>The provided error log or, if no log was provided, a new log containing any errors encountered.  If no errors are
  ''' added then this method should not return anything (e.g. nothing, or an empty log).  If no log was provided and no errors are
  ''' encountered then this method should not return anything (e.g. nothing, or an empty log).</returns>
  Public Overrides Function Serialize(ByVal typeTag As Object,
                                      ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

    ' An empty list writes no entry. Deserialize then falls back to an empty collection.
    If Not IsNullOrEmpty(myContribModCons) Then
      Dim allIDs As New LinkedList(Of Pair(Of Guid, Guid))
      For Each modCon As ModelConstraint In myContribModCons
        ' Pairs are (owner GUID, constraint GUID). Deserialize and ResolveAllReferences read
        ' them in that order.
        allIDs.AddLast(MakePair(modCon.Model.GUID, modCon.GUID))
      Next
      into.AddObject("ContribModConIDs", allIDs)
    End If

    If Not IsNullOrEmpty(myContribEchCons) Then
      Dim allIDs As New LinkedList(Of Pair(Of Guid, Guid))
      For Each echCon As EchelonConstraint In myContribEchCons
        allIDs.AddLast(MakePair(echCon.Echelon.GUID, echCon.GUID))
      Next
      into.AddObject("ContribEchConIDs", allIDs)
    End If

    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
  End Function

  Public Overrides Function Deserialize(ByVal typeTag As Object,
                              ByVal from As IInputArchiveNode,
                              ByVal forAppVersion As System.Version, Optional ByVal errLog As Log = Nothing) As Log

    ' Contributor IDs are extracted before the base deserialization, into the same log.
    ValidateLog(errLog)

    ' A missing entry yields an empty collection rather than Nothing. The pairs stay pending
    ' until ResolveAllReferences.
    _modConToResolve = ExtractObject(from, "ContribModConIDs", CType(New List(Of Pair(Of System.Guid, System.Guid))(0), ICollection(Of Pair(Of System.Guid, System.Guid))), Nothing, StringID, "No Contributing Model Constraints")
    _echConToResolve = ExtractObject(from, "ContribEchConIDs", CType(New List(Of Pair(Of System.Guid, System.Guid))(0), ICollection(Of Pair(Of System.Guid, System.Guid))), Nothing, StringID, "No Contributing Echelon Constraints")

    Return MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
  End Function

  Public Overrides Sub ResolveAllReferences()
    If _modConToResolve IsNot Nothing Then
      For Each idPair As Pair(Of System.Guid, System.Guid) In _modConToResolve

        Dim mdl As Model = Nothing
        ' The stored owner GUID is mapped through ResolveID before lookup, so pairs recorded
        ' against another system of systems or a file still resolve.
        ResolveReference(mySOS.Models, mySOS.ResolveID(idPair.First), mdl, Me)

        Dim constr As ModelConstraint = Nothing
        ' The constraint GUID is resolved within its own model's collection. That is why both
        ' GUIDs are stored as a pair.
        If Not ResolveReference(mdl.Constraints, mdl.ResolveID(idPair.Second), constr, Me) Then Continue For

        ' Adding raises the list events, which attach the model listeners and update the
        ' reference count.
        myContribModCons.Add(constr)
      Next

      ' Clearing the pending pairs keeps a second call from adding the same contributors again.
      _modConToResolve = Nothing
    End If

    If _echConToResolve IsNot Nothing Then
      For Each idPair As Pair(Of System.Guid, System.Guid) In _echConToResolve

        Dim ech As Echelon = Nothing
        ' Echelon contributors, like model contributors, are resolved without any selection check.
        ResolveReference(mySOS.Subechelons, mySOS.ResolveID(idPair.First), ech, Me)

        Dim con As EchelonConstraint = Nothing
        If Not ResolveReference(ech.Constraints, ech.ResolveID(idPair.Second), con, Me) Then Continue For

        myContribEchCons.Add(con)
      Next

      _echConToResolve = Nothing
    End If

    MyBase.ResolveAllReferences()
  End Sub

#Region " Contributing List Handlers "

  Private Sub myContribModCons_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AddingItem
    ' With no subscribers the context string is not built and nothing is raised.
    If AddingContributingModelConstraintEvent Is Nothing Then Return
    args.Context = "Addition of contributing " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString & "."
    RaiseEvent AddingContributingModelConstraint(Me, args)
  End Sub

  Private Sub myContribModCons_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AfterAddingItem
    RaiseEvent AfterAddingContributingModelConstraint(Me, args)
  End Sub

  Private Sub myContribModCons_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ModelConstraint)) Handles myContribModCons.AddedItem
    ' The Added event is raised only when an undo pack was created. The listener bookkeeping
    ' below depends on that event.
    Dim undoPack As IUndoPack = CreateUndoableListInsert(Of ModelConstraint)(myContribModCons, AddedContributingModelConstraintEvent, args, Me, "contributing")
    If undoPack IsNot Nothing Then
      RaiseEvent AddedContributingModelConstraint(Me, New ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
    End If
  End Sub

  Private Sub myContribModCons_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myContribModCons.AddItemCanceled
    RaiseEvent AddContributingModelConstraintCanceled(Me, args)
  End Sub

  Private Sub myContribModCons_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.RemovingItem
    If RemovingContributingModelConstraintEvent Is Nothing Then Return
    args.Context = "Removal of contributing " & args.Item.GetTypeAndIDString & " from " & GetTypeAndIDString & "."
    RaiseEvent RemovingContributingModelConstraint(Me, args)
  End Sub

  Private Sub myContribModCons_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ModelConstraint)) Handles myContribModCons.AfterRemovingItem
    RaiseEvent AfterRemovingContributingModelConstraint(Me, args)
  End Sub

  Private Sub myContribModCons_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ModelConstraint)) Handles myContribModCons.RemovedItem
    ' The Removed event and the listener count decrement occur only when this returns an undo
    ' pack.
    Dim undoPack As IUndoPack = CreateCheckedUndoableListRemove(Of ModelConstraint)(myContribModCons, RemovedContributingModelConstraintEvent, args, Me, "contributing")
    If undoPack IsNot Nothing Then
      RaiseEvent RemovedContributingModelConstraint(Me, New ModifiedListWithUndoEventArgs(Of ModelConstraint)(args, undoPack))
    End If
  End Sub

  Private Sub myContribModCons_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ModelConstraint)) Handles myContribModCons.RemoveItemCanceled
    RaiseEvent RemoveContributingModelConstraintCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Contributors must already exist in and belong to the system of systems. The list may only
  ''' reference them, never create them.
  ''' </summary>
  Private Sub myContribModCons_CreateNewItem(ByVal forList As Object, ByRef item As ModelConstraint) Handles myContribModCons.CreateNewItem
    Throw New ApplicationError("Model constraints cannot be created by system of systems constraints.  System of systems constraints can only reference those existing in and belonging to the system of systems.")
  End Sub

  Private Sub myContribEchCons_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddingItem
    If AddingContributingEchelonConstraintEvent Is Nothing Then Return
    args.Context = "Addition of contributing " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString & "."
    RaiseEvent AddingContributingEchelonConstraint(Me, args)
  End Sub

  Private Sub myContribEchCons_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AfterAddingItem
    RaiseEvent AfterAddingContributingEchelonConstraint(Me, args)
  End Sub

  Private Sub myContribEchCons_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddedItem
    Dim undoPack As IUndoPack = CreateUndoableListInsert(Of EchelonConstraint)(myContribEchCons, AddedContributingEchelonConstraintEvent, args, Me, "contributing")
    If undoPack IsNot Nothing Then
      RaiseEvent AddedContributingEchelonConstraint(Me, New ModifiedListWithUndoEventArgs(Of EchelonConstraint)(args, undoPack))
    End If
  End Sub

  Private Sub myContribEchCons_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AddItemCanceled
    RaiseEvent AddContributingEchelonConstraintCanceled(Me, args)
  End Sub

  Private Sub myContribEchCons_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemovingItem
    If RemovingContributingEchelonConstraintEvent Is Nothing Then Return
    args.Context = "Removal of contributing " & args.Item.GetTypeAndIDString & " from " & GetTypeAndIDString & "."
    RaiseEvent RemovingContributingEchelonConstraint(Me, args)
  End Sub

  Private Sub myContribEchCons_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.AfterRemovingItem
    RaiseEvent AfterRemovingContributingEchelonConstraint(Me, args)
  End Sub

  Private Sub myContribEchCons_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemovedItem
    Dim undoPack As IUndoPack = CreateCheckedUndoableListRemove(Of EchelonConstraint)(myContribEchCons, RemovedContributingEchelonConstraintEvent, args, Me, "contributing")
    If undoPack IsNot Nothing Then
      RaiseEvent RemovedContributingEchelonConstraint(Me, New ModifiedListWithUndoEventArgs(Of EchelonConstraint)(args, undoPack))
    End If
  End Sub

  Private Sub myContribEchCons_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of EchelonConstraint)) Handles myContribEchCons.RemoveItemCanceled
    RaiseEvent RemoveContributingEchelonConstraintCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Echelon constraints, likewise, can only be referenced, never created through this list.
  ''' </summary>
  Private Sub myContribEchCons_CreateNewItem(ByVal forList As Object, ByRef item As EchelonConstraint) Handles myContribEchCons.CreateNewItem
    Throw New ApplicationError("Echelon constraints cannot be created by system of system constraints.  System of system constraints can only reference those already existing the system of system.")
  End Sub

#End Region 'Contributing List Handlers

#Region " Reference Resolution Handlers "

  Private Sub mySOS_RemovedOwnedModel(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) _
      Handles mySOS.RemovedOwnedModel
    ' Matches are gathered first because removing from the contributing list while enumerating
    ' it would invalidate the enumeration.
    Dim remContri As New LinkedList(Of ModelConstraint)
    For Each contri As ModelConstraint In myContribModCons
      If contri.Model Is args.Item Then remContri.AddLast(contri)
    Next
    For Each contri As ModelConstraint In remContri
      ' Passing the owner's undo pack makes these removals undo together with the model removal.
      myContribModCons.Remove(contri, args.UndoPack)
    Next
  End Sub

  Private Sub mySOS_RemovedSubechelon(ByVal who As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) _
      Handles mySOS.RemovedSubechelon
    Dim remContri As New LinkedList(Of EchelonConstraint)
    For Each contri As EchelonConstraint In myContribEchCons
      If contri.Echelon Is args.Item Then remContri.AddLast(contri)
    Next
    For Each contri As EchelonConstraint In remContri
      ' Removals share the subechelon removal's undo pack, so undoing that also restores these
      ' contributors.
      myContribEchCons.Remove(contri, args.UndoPack)
    Next
  End Sub

  Private Sub model_RemovedConstraint(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
    ' The handler is attached per model and fires for every constraint that model removes. Only
    ' those in the contributing list are removed here.
    If Not myContribModCons.ContainsKey(args.Item.GUID) Then Return

    myContribModCons.Remove(args.Item, args.UndoPack)
  End Sub

  Private Sub echelon_RemovedConstraint(ByVal who As Echelon, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
    ' Same guard as for models: only contributing echelon constraints are removed.
    If Not myContribEchCons.ContainsKey(args.Item.GUID) Then Return
    myContribEchCons.Remove(args.Item, args.UndoPack)
  End Sub

  Private Sub me_RemovedContributingModelConstraint(ByVal who As SOSConstraint, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) _
      Handles Me.RemovedContributingModelConstraint
    Dim mod_i As Model = args.Item.Model
    ' The count per model equals the number of contributing constraints taken from that model.
    ' For example, two contributors from one model give a count of 2. Removing one leaves 1 and
    ' keeps the handler. Removing the second reaches 0, which detaches the handler and drops the
    ' entry.
    Me._listenedToModels(mod_i) -= 1
    If Me._listenedToModels(mod_i) = 0 Then Me.RemoveModelListeners(mod_i)
  End Sub

  Private Sub me_AddedContributingModelConstraint(ByVal who As SOSConstraint, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint)) _
      Handles Me.AddedContributingModelConstraint
    Dim mod_i As Model = args.Item.Model
    ' The first contributor from a model attaches the handler and sets the count to 1. Later
    ' ones only increment, so the handler is never attached twice.
    If Not _listenedToModels.ContainsKey(mod_i) Then
      AddModelListeners(mod_i)
    Else
      _listenedToModels(mod_i) += 1
    End If
  End Sub

  Private Sub RemoveModelListeners(ByVal m As Model)
    ' RemoveHandler must name the same method that AddModelListeners attached, or the handler
    ' stays attached.
    RemoveHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
    For Each modCon As ModelConstraint In m.Constraints
      RemoveModelConstraintListeners(modCon)
    Next
    _listenedToModels.Remove(m)
  End Sub

  Private Sub AddModelListeners(ByVal m As Model)
    AddHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
    For Each modCon As ModelConstraint In m.Constraints
      AddModelConstraintListeners(modCon)
    Next
    _listenedToModels(m) = 1
  End Sub

  Private Sub AddModelConstraintListeners(ByVal modCon As ModelConstraint)
  End Sub

  Private Sub RemoveModelConstraintListeners(ByVal modCon As ModelConstraint)
  End Sub

  Private Sub modCon_ChangedIsSelected(ByVal sender As ResponseFunction, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean))
  End Sub


  Private Sub me_RemovedContributingEchelonConstraint(ByVal who As SOSConstraint, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
      Handles Me.RemovedContributingEchelonConstraint
    Dim ech_i As Echelon = args.Item.Echelon
    ' Same reference counting as for models, keyed by the owning echelon.
    Me._listenedToEchelons(ech_i) -= 1
    If Me._listenedToEchelons(ech_i) = 0 Then Me.RemoveEchelonListeners(ech_i)
  End Sub

  Private Sub me_AddedContributingEchelonConstraint(ByVal who As SOSConstraint, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint)) _
      Handles Me.AddedContributingEchelonConstraint
    Dim ech_i As Echelon = args.Item.Echelon
    If Not _listenedToEchelons.ContainsKey(ech_i) Then
      AddEchelonListeners(ech_i)
    Else
      _listenedToEchelons(ech_i) += 1
    End If
  End Sub

  Private Sub RemoveEchelonListeners(ByVal ech As Echelon)
    RemoveHandler ech.RemovedConstraint, AddressOf Me.echelon_RemovedConstraint
    _listenedToEchelons.Remove(ech)
  End Sub

  Private Sub AddEchelonListeners(ByVal ech As Echelon)
    AddHandler ech.RemovedConstraint, AddressOf Me.echelon_RemovedConstraint
    _listenedToEchelons(ech) = 1
  End Sub

#End Region 'Reference Resolution Handlers

#End Region 'Methods

#Region " Constructors "

  Shared Sub New()
    ' Log prototypes are registered once per type, before any instance can log a
    ' missing-contributors warning.
    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(SOSConstraint), False)
    LOGENTMGR.Prototype(ERRS.NO_CONTRIBUTORS) = MakePrototype(LogCategories.WARNING,
      "{0} of {1} is not contributed to by any model or sub-echelon constraints.",
      "SOS constraints can be calculated directly, calculated by contributions from model and echelon constraints, or a combination thereof.  This indicates that there are no contributing model or echelon constraints for this SOS constraint.  If this is intended, this message can be safely ignored.",
      New String() {"The type and name of the constraint.", "The system of systems to which this constraint belongs."})
    ' Ties the registered entries to this entity type.
    LOGENTMGR.AssertEntityType(GetType(SOSConstraint))
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the TMO.SOSConstraint class.
  ''' </summary>
  ''' <param name="sos">The system of systems to which this constraint will belong</param>
  Public Sub New(ByVal sos As SystemOfSystems)
    ' The name and units both default to empty.
    Me.New(sos, String.Empty, "")
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the TMO.SOSConstraint class.
  ''' </summary>
  ''' <param name="sos">The system of systems to which this constraint will belong.</param>
  ''' <param name="name">Then name of this constraint</param>
  Public Sub New(ByVal sos As SystemOfSystems,
                 ByVal name As String, Optional ByVal units As String = "", Optional ByVal improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
                 Optional ByVal usePeriodResps As Boolean = True, Optional ByVal useCumulativeResps As Boolean = True,
                 Optional ByVal useSingleValResps As Boolean = False,
                 Optional ByVal evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    MyBase.New(sos, sos, name, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)

    ' Both lists start with capacity 8 and are kept in ascending order.
    Me.myContribModCons = New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)(8, SortType.Default)
    Me.myContribEchCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)(8, SortType.Default)

    Me._listenedToModels = New UIDDictionary(Of Model, Integer)
    Me._listenedToEchelons = New UIDDictionary(Of Echelon, Integer)

    ' Assigning the WithEvents field attaches the model and subechelon removal handlers from
    ' this point on.
    Me.mySOS = sos

    ' Default response data is installed only after the owner and lists exist.
    InstallAllDefaultResponseData()
  End Sub

  ''' <summary>
  ''' Initializes a new instance of the TMO.SOSConstraint class. This new instance is a deep copy of the specified instance
  ''' except that the new instance belongs to the specified SOS and that the same unique identifiers are used.
  ''' </summary>
  ''' <param name="copy">The object to be copied.</param>
  ''' <param name="forSOS">The owner of this new instance.</param>
  ''' <param name="copyUID">Flag specifying whether the same GUIDs for the copy should be used for this object.</param>
  Public Sub New(ByVal copy As SOSConstraint, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)

    ' Contributors are not copied as references. Their GUID pairs are queued and resolved later
    ' against forSOS, so the copy points at constraints owned by forSOS. Until
    ' ResolveAllReferences runs, the copy's contributing lists are empty.
    MyBase.New(copy, forSOS, forSOS, copyUID)

    Me.myContribModCons = New UIDObservableKeyedBindingListWithUndo(Of ModelConstraint)(8, SortType.Default)
    Me.myContribEchCons = New UIDObservableKeyedBindingListWithUndo(Of EchelonConstraint)(8, SortType.Default)

    Me._listenedToModels = New UIDDictionary(Of Model, Integer)
    Me._listenedToEchelons = New UIDDictionary(Of Echelon, Integer)

    Me.mySOS = forSOS

    'Get the constraints
    _modConToResolve = New LinkedList(Of Pair(Of System.Guid, System.Guid))
    For Each contribModCon As ModelConstraint In copy.myContribModCons
      ' Pair order is (owner GUID, constraint GUID), matching what ResolveAllReferences reads as
      ' First and Second.
      Me._modConToResolve.Add(MakePair(contribModCon.Model.GUID, contribModCon.GUID))
    Next

    _echConToResolve = New LinkedList(Of Pair(Of System.Guid, System.Guid))
    For Each contribEchCon As EchelonConstraint In copy.myContribEchCons
      Me._echConToResolve.Add(MakePair(contribEchCon.Echelon.GUID, contribEchCon.GUID))
    Next

  End Sub

  ''' <summary>
  ''' Initializes a new instance of the TMO.SOSConstraint class. This new instance is a deep copy of the specified instance.
  ''' </summary>
  ''' <param name="copy">The instance to be copied</param>
  ''' <param name="copyUID">Flag specifying whether the same GUID for the copy should be used for this object.</param>
  Public Sub New(ByVal copy As SOSConstraint, Optional ByVal copyUID As Boolean = False)
    ' Copies within the same system of systems. Unlike the constructor above, the GUID is not
    ' kept unless requested.
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub

#End Region 'Constructors

End Class 'SOSConstraint
