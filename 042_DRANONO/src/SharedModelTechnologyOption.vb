' Mirrors a system-of-systems technology option (the parent) as a model-level option whose name,
' selection, single-update flag, notes and suboptions follow the parent. Change events from the
' parent are copied onto this option. Its own change events are handled by guards that throw or
' cancel direct edits. Every internal update wraps itself in
' SuspendModificationChecks/ResumeModificationChecks so those guards stay quiet. _sos2Shared maps
' each parent suboption to its mirror. After a load or a cross-model copy only the parent GUID is
' known; ResolveAllReferences must then run to set the parent and rebuild that map.
Imports TMO.RegressionTester
Imports Common
Imports Common.Entities
Imports Common.Model
Imports Common.Undoing
Imports Common.Util
Imports Common.Logging
Imports Common.Serialization
Imports Common.Events
Imports Common.Exceptions
Imports Common.Databinding
Imports Common.Identified

<TypeName("shared model technology option")>
Public Class SharedModelTechnologyOption
  Inherits ModelTechnologyOption

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SharedModelTechnologyOption)(Me, "Name")
    End Get
  End Property
  ''' <summary>
  ''' Declared WithEvents, so any assignment to this field, in a constructor or through
  ''' ResolveReference, moves the Handles myParent.* handlers below onto the new parent.
  ''' </summary>
  Private WithEvents myParent As SOSTechnologyOption
  ''' <summary>
  ''' Parent suboption to mirroring suboption. It is filled by AddSuboptionFor and
  ''' ResolveAllReferences and pruned by myParent_RemovedSuboption. Every constructor starts it
  ''' empty.
  ''' </summary>
  Private ReadOnly _sos2Shared As UIDDictionary(Of SOSTechnologySuboption, SharedModelTechnologySuboption)
  Public ReadOnly Property Parent As SOSTechnologyOption
    Get
      Return myParent
    End Get
  End Property
  ''' <summary>
  ''' Returns Nothing when no mirror is mapped, for example before ResolveAllReferences has run on a
  ''' loaded or copied option, or after the parent suboption was removed.
  ''' </summary>
  Public Function GetSharedTechnologySubption(ofParent As SOSTechnologySuboption) As SharedModelTechnologySuboption
    Dim val As SharedModelTechnologySuboption = Nothing
    _sos2Shared.TryGetValue(ofParent, val)
    Return val
  End Function

  ''' <summary>
  ''' Parent GUID set by Deserialize or by the cross-model copy constructor; it becomes myParent
  ''' only in ResolveAllReferences.
  ''' </summary>
  Private _parentID As Guid
  Public Overloads Overrides Sub ResolveAllReferences()
    ' The parent is resolved first, then the base resolves its own references, and only then is
    ' the map rebuilt from each suboption's Parent. Each suboption is cast to
    ' SharedModelTechnologySuboption. Indexer assignment overwrites, so two suboptions with the
    ' same Parent leave only the later one mapped.
    ResolveReference(Me.mySOS.TechnologyOptions, Me.mySOS.ResolveID(_parentID), myParent, Me)
    MyBase.ResolveAllReferences()
    For Each sop As SharedModelTechnologySuboption In Me.Suboptions
      _sos2Shared(sop.Parent) = sop
    Next
  End Sub

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New SharedModelTechnologyOption(Me, copyUID)
  End Function
  Public Overrides Function Clone(ByVal forModel As Model, Optional copyUID As Boolean = False) As IModelEntity
    Return New SharedModelTechnologyOption(Me, forModel, copyUID)
  End Function

  ''' <summary>
  ''' The parent GUID is written ahead of the base content; myParent must be set here, as a Nothing
  ''' parent cannot yield a GUID.
  ''' </summary>
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    into.AddGuid("ParentID", myParent.GUID)
    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
  End Function
  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    ' Only the GUID is kept, because the parent may not be loaded yet. The base load then runs
    ' with the guards detached, so restoring the name, selection and suboptions is not cancelled
    ' or turned into an exception.
    Me._parentID = from.ExtractGuid("ParentID", Me.StringID)
    SuspendModificationChecks()
    errLog = Me.Deserialize(typeTag, from, forAppVersion, Me.mySOS, errLog)
    ResumeModificationChecks()
    Return errLog
  End Function

  ''' <summary>
  ''' Detaches the guard handlers that the Handles Me.* clauses attached. Calls must be paired
  ''' one-to-one with ResumeModificationChecks and not nested: each resume adds a subscription, so
  ''' two resumes after one suspend would make each guard fire twice.
  ''' </summary>
  Private Sub SuspendModificationChecks()
    RemoveHandler RemovingSuboption, AddressOf Me.me_RemovingSuboption
    RemoveHandler AfterRemovingSuboption, AddressOf Me.me_AfterRemovingSuboption
    RemoveHandler AddingSuboption, AddressOf Me.me_AddingSuboption
    RemoveHandler AfterAddingSuboption, AddressOf Me.me_AfterAddingSuboption

    RemoveHandler Me.ChangingStringID, AddressOf Me.me_ChangingStringID
    RemoveHandler Me.AfterChangingStringID, AddressOf Me.me_AfterChangingStringID

    RemoveHandler Me.ChangingIsSelected, AddressOf Me.me_ChangingIsSelected
    RemoveHandler Me.AfterChangingIsSelected, AddressOf Me.me_AfterChangingIsSelected
    RemoveHandler Me.ChangingIsSingleUpdate, AddressOf Me.me_ChangingIsSingleUpdate
    RemoveHandler Me.AfterChangingIsSingleUpdate, AddressOf Me.me_AfterChangingIsSingleUpdate
  End Sub
  Private Sub ResumeModificationChecks()
    AddHandler RemovingSuboption, AddressOf Me.me_RemovingSuboption
    AddHandler AfterRemovingSuboption, AddressOf Me.me_AfterRemovingSuboption
    AddHandler AddingSuboption, AddressOf Me.me_AddingSuboption
    AddHandler AfterAddingSuboption, AddressOf Me.me_AfterAddingSuboption

    AddHandler Me.ChangingStringID, AddressOf Me.me_ChangingStringID
    AddHandler Me.AfterChangingStringID, AddressOf Me.me_AfterChangingStringID

    AddHandler Me.ChangingIsSelected, AddressOf Me.me_ChangingIsSelected
    AddHandler Me.AfterChangingIsSelected, AddressOf Me.me_AfterChangingIsSelected
    AddHandler Me.ChangingIsSingleUpdate, AddressOf Me.me_ChangingIsSingleUpdate
    AddHandler Me.AfterChangingIsSingleUpdate, AddressOf Me.me_AfterChangingIsSingleUpdate
  End Sub


  ''' <summary>
  ''' Does not suspend the guards itself, so callers must. Success is judged by the count. For
  ''' example, 3 before and 4 after means the add happened and the mirror is mapped; 3 both times
  ''' leaves it unmapped, which myParent_AddedSuboption reports by throwing.
  ''' </summary>
  Private Sub AddSuboptionFor(sosSubOpt As SOSTechnologySuboption)
    Dim shSO As New SharedModelTechnologySuboption(Me, sosSubOpt)
    Dim ct = Suboptions.Count
    Me.ModelSuboptions.Add(shSO)
    If Suboptions.Count <> ct Then
      _sos2Shared(sosSubOpt) = shSO
    End If
    ' A parent baseline suboption makes its mirror this option's baseline.
    If sosSubOpt.IsBaselineSuboption Then ResetBaselineSuboption(shSO)
  End Sub
  ''' <summary>
  ''' Suspends once around the whole loop, because AddSuboptionFor leaves the guards attached.
  ''' </summary>
  Private Sub AddAllSuboptions()
    SuspendModificationChecks()
    For Each subOpt As SOSTechnologySuboption In myParent.SOSSuboptions
      AddSuboptionFor(subOpt)
    Next
    ResumeModificationChecks()
  End Sub
  '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
  ' Handle changes to the values of the Parent option
  '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
  Private Sub myParent_ChangedIsSelected(sender As TechnologyOption, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myParent.ChangedIsSelected
    ' Suspending is required: me_ChangingIsSelected would cancel turning selection on if it ran
    ' while the parent's change is being copied.
    SuspendModificationChecks()
    Me.IsSelected = args.NewValue
    ResumeModificationChecks()
  End Sub

  Private Sub myParent_ChangedIsSingleUpdate(sender As TechnologyOption, args As ModifiedValueWithUndoEventArgs(Of Boolean)) Handles myParent.ChangedIsSingleUpdate
    ' me_ChangingIsSingleUpdate cancels every change, so the copy only works with the guards
    ' detached.
    SuspendModificationChecks()
    Me.IsSingleUpdate = args.NewValue
    ResumeModificationChecks()
  End Sub

  Private Sub myParent_ChangedStringID(who As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myParent.ChangedStringID
    ' me_ChangingStringID cancels every rename, so the parent's new name can only be applied with
    ' the guards detached.
    SuspendModificationChecks()
    Me.StringID = args.NewValue
    ResumeModificationChecks()
  End Sub

  Private Sub myParent_ChangedNotes(who As IEntity, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myParent.ChangedNotes
    ' Notes are not guarded. They follow the parent only while they still match the parent's old
    ' text. Parent "A" to "B" with these notes at "A" gives "B"; notes edited locally to "X" stay
    ' "X".
    If Me.Notes = args.OldValue Then
      Me.Notes = who.Notes
    End If
  End Sub

  Private Sub myParent_RemovedSuboption(who As SOSTechnologyOption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles myParent.RemovedSuboption
    SuspendModificationChecks()
    ' A parent suboption with no mirror is ignored, with the guards restored before leaving.
    Dim shSubOpt As SharedModelTechnologySuboption = GetSharedTechnologySubption(args.Item)
    If shSubOpt Is Nothing Then
      ResumeModificationChecks()
      Exit Sub
    End If

    ' On success, the map entry is dropped. An undo entry is then added to the parent's undo pack;
    ' it wraps the last pack tagged REMOVED_SUBOPT_TAG and this mirror.
    If Me.ModelSuboptions.Remove(shSubOpt) Then
      _sos2Shared.Remove(args.Item)
      args.UndoPack.Add(New UndoRemoveSubopt(Me.UndoManager.LastUndoPack(REMOVED_SUBOPT_TAG), Me, shSubOpt))
    Else
      Throw New ApplicationError("Failed to remove " & shSubOpt.GetTypeAndIDString() & " from " & Me.GetTypeAndIDString() & " after it was removed from the parent " & myParent.GetTypeAndIDString())
    End If
    ResumeModificationChecks()
  End Sub
  Private Sub myParent_AddedSuboption(who As SOSTechnologyOption, args As ModifiedListWithUndoEventArgs(Of SOSTechnologySuboption)) Handles myParent.AddedSuboption
    SuspendModificationChecks()
    ' The map lookup confirms that AddSuboptionFor really added and mapped the mirror; the guards
    ' are resumed before throwing so they stay attached.
    AddSuboptionFor(args.Item)
    If GetSharedTechnologySubption(args.Item) Is Nothing Then
      ResumeModificationChecks()
      Throw New ApplicationError("Failed to add " & args.Item.GetTypeAndIDString() & " to " & Me.GetTypeAndIDString() & " after it was added to the parent " & myParent.GetTypeAndIDString())
    End If
    ResumeModificationChecks()
  End Sub

  '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
  ' Handle changes to the values of the option
  '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~
  Private Sub me_AddingSuboption(who As ModelTechnologyOption, args As ModifyingListEventArgs(Of ModelTechnologySuboption)) Handles Me.AddingSuboption
    ' Any suboption added from outside is refused by exception; internal adds never reach here
    ' because they run with this handler detached.
    Throw New ApplicationError("An attempt was made to add a new suboption """ & args.Item.StringID & """ to shared option """ & StringID & """ of " & Owner.GetTypeAndIDString() & """.  Suboptions can only be added to shared options when shared suboptions are added to the system of systems level options.")
  End Sub
  Private Sub me_AfterAddingSuboption(who As ModelTechnologyOption, args As ModifyingListEventArgs(Of ModelTechnologySuboption)) Handles Me.AfterAddingSuboption
    ' Second guard after the add: it throws only if no earlier handler already cancelled the
    ' operation.
    If args.Cancel Then Exit Sub
    Throw New ApplicationError("An attempt was made to add a new suboption """ & args.Item.StringID & """ to shared option """ & StringID & """ of " & Owner.GetTypeAndIDString() & ".  Suboptions can only be added to shared options when shared suboptions are added to the system of systems level options.")
  End Sub
  Private Sub me_RemovingSuboption(who As ModelTechnologyOption, args As ModifyingListEventArgs(Of ModelTechnologySuboption)) Handles Me.RemovingSuboption
    ' Direct removals are refused by exception; removals mirroring the parent run with this
    ' handler detached.
    Throw New ApplicationError("An attempt was made to remove a " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & " of " & Owner.GetTypeAndIDString() & ".  Suboptions can only be added to shared options when shared suboptions are added to the system of systems level options.")
  End Sub
  Private Sub me_AfterRemovingSuboption(who As ModelTechnologyOption, args As ModifyingListEventArgs(Of ModelTechnologySuboption)) Handles Me.AfterRemovingSuboption
    ' Throws after the removal unless an earlier handler cancelled it.
    If args.Cancel Then Exit Sub
    Throw New ApplicationError("An attempt was made to remove a " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & " of " & Owner.GetTypeAndIDString() & ".  Suboptions can only be added to shared options when shared suboptions are added to the system of systems level options.")
  End Sub

  Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
    ' Renames are cancelled with an error-category reason rather than an exception; the name only
    ' changes via myParent_ChangedStringID.
    args.CancelWithReason("The name of a shared model technology option cannot be changed directly because it is kept the same as the systems of systems technology option that it represents.  To effect it you must therefore change the name of the parent option at the system of systems.", LogCategories.Error)
  End Sub
  Private Sub me_AfterChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.AfterChangingStringID
    If args.Cancel Then Exit Sub
    args.CancelWithReason("The name of a shared model technology option cannot be changed directly because it is kept the same as the systems of systems technology option that it represents.  To effect it you must therefore change the name of the parent option at the system of systems.", LogCategories.Error)
  End Sub

  Private Sub me_ChangingIsSelected(who As TechnologyOption, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingIsSelected
    ' Only turning selection on while the parent is unselected is cancelled. With the parent
    ' False, a new value True is cancelled; deselecting, or selecting when the parent is True,
    ' goes through.
    If Not Parent.IsSelected AndAlso args.NewValue Then args.CancelWithReason("The selection state of a shared model technology option cannot be changed directly because it is kept the same as the system of systems technology option that it represents.  To effect them you must therefore change the values of the parent option at the system of systems.", LogCategories.Error)
  End Sub
  Private Sub me_AfterChangingIsSelected(who As TechnologyOption, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.AfterChangingIsSelected
    ' Repeats the selection rule after the change, skipping values already cancelled.
    If args.Cancel OrElse Parent.IsSelected OrElse Not args.NewValue Then Exit Sub
    args.CancelWithReason("The selection state of a shared model technology option cannot be changed directly because it is kept the same as the system of systems technology option that it represents.  To effect them you must therefore change the values of the parent option at the system of systems.", LogCategories.Error)
  End Sub

  Private Sub me_ChangingIsSingleUpdate(who As TechnologyOption, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.ChangingIsSingleUpdate
      ' Every direct change of the single-update flag is cancelled.
      args.CancelWithReason("The single update state of a shared model technology option cannot be changed directly because it is kept the same as the system of systems technology option that it represents.  To effect them you must therefore change the values of the parent option at the system of systems.", LogCategories.Error)
  End Sub
  Private Sub me_AfterChangingIsSingleUpdate(who As TechnologyOption, args As ModifyingValueEventArgs(Of Boolean)) Handles Me.AfterChangingIsSingleUpdate
      ' Post-change guard; it cancels unless an earlier handler already did.
      If args.Cancel Then Exit Sub
      args.CancelWithReason("The single update state of a shared model technology option cannot be changed directly because it is kept the same as the system of systems technology option that it represents.  To effect them you must therefore change the values of the parent option at the system of systems.", LogCategories.Error)
  End Sub


  ''' <summary>
  ''' Undo record for a mirror removed alongside its parent suboption. It holds the undo pack tagged
  ''' for that removal and replays it as a whole.
  ''' </summary>
  Private Class UndoRemoveSubopt : Inherits BasicUndoableImpl
    Private _allOps As IUndoPack
    Private _tecOpt As SharedModelTechnologyOption
    Private _subOpt As SharedModelTechnologySuboption

    Public Overrides Function Redo() As Boolean
      VerifyCanRedo()
      ' A failed pack redo returns False without marking this record redone.
      If Not _allOps.Redo() Then Return False
      Return OnSuccessfulRedo()
    End Function
    Public Overrides Function Undo() As Boolean
      VerifyCanUndo()
      ' With the guards detached, any mirror still mapped for the removed suboption's parent is
      ' taken out first, then the whole pack is undone; otherwise me_RemovingSuboption would
      ' throw.
      _tecOpt.SuspendModificationChecks()
      Dim sub_opt As SharedModelTechnologySuboption = _tecOpt.GetSharedTechnologySubption(_subOpt.Parent)
      If sub_opt IsNot Nothing Then
        _tecOpt.ModelSuboptions.Remove(sub_opt)
      End If
      _allOps.Undo()
      _tecOpt.ResumeModificationChecks()
      Return OnSuccessfulUndo()
    End Function
    Public Sub New(allOps As IUndoPack, tecOpt As SharedModelTechnologyOption, subOpt As SharedModelTechnologySuboption)
      MyBase.New("")
      _allOps = allOps
      _tecOpt = tecOpt
      _subOpt = subOpt
    End Sub
  End Class

#Region "Constructors"
  ''' <summary>
  ''' Create a generic shared model technology option that is unbound for use in a deserialize
  ''' </summary>
  ''' <param name="model">The model that owns this option</param>
  Public Sub New(model As Model)
    ' Unbound constructor for loading. The empty name, missing parent and empty map are filled by
    ' Deserialize and then ResolveAllReferences.
    MyBase.New(model, String.Empty)
    _sos2Shared = New UIDDictionary(Of SOSTechnologySuboption, SharedModelTechnologySuboption)()

  End Sub

  ''' <summary>
  ''' Create a  shared model technology option not to be used in a deserialize
  ''' </summary>
  ''' <param name="model">The model that owns this option</param>
  ''' <param name="parent">The parent of this option</param>
  Public Sub New(model As Model, parent As SOSTechnologyOption)
    ' Name comes from the parent. Assigning myParent hooks the parent handlers. The values are
    ' copied with the guards detached, because the single-update guard cancels any change.
    MyBase.New(model, parent.StringID, True)
    _sos2Shared = New UIDDictionary(Of SOSTechnologySuboption, SharedModelTechnologySuboption)()
    Me.myParent = parent
    SuspendModificationChecks()
    Me.Notes = myParent.Notes
    Me.IsSingleUpdate = parent.IsSingleUpdate
    Me.IsSelected = parent.IsSelected
    ResumeModificationChecks()

    ' Called after resuming because AddAllSuboptions does its own suspend/resume pair.
    AddAllSuboptions()
  End Sub

  ''' <summary>
  ''' Copy for another model: values come from the source's parent, but myParent stays unset. Only
  ''' its GUID is kept so ResolveAllReferences can find the matching parent for the target model.
  ''' </summary>
  Public Sub New(copy As SharedModelTechnologyOption, forModel As Model, Optional copyUID As Boolean = True)
    MyBase.New(copy, forModel, copyUID)
    _sos2Shared = New UIDDictionary(Of SOSTechnologySuboption, SharedModelTechnologySuboption)()

    SuspendModificationChecks()
    Me.Notes = copy.myParent.Notes
    Me.IsSingleUpdate = copy.myParent.IsSingleUpdate
    Me.IsSelected = copy.myParent.IsSelected
    ResumeModificationChecks()

    _parentID = copy.myParent.GUID
  End Sub

  Public Sub New(copy As SharedModelTechnologyOption, Optional copyUID As Boolean = False)
    ' Same-model clone: it shares the source's parent directly. The map stays empty until
    ' ResolveAllReferences, so lookups return Nothing before then.
    MyBase.New(copy, copy.myModel, copyUID)
    _sos2Shared = New UIDDictionary(Of SOSTechnologySuboption, SharedModelTechnologySuboption)()

    myParent = copy.myParent
    ' Notes are not guarded, so no suspend is needed here.
    Me.Notes = myParent.Notes
  End Sub

#End Region
End Class
