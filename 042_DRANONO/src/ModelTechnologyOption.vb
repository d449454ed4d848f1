Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Undoing
Imports Common.Exceptions

''' <summary>
''' Represents a programmatic option to achieve a technological system penetration with 
''' associated suboption profiles that modify the basic option.
''' </summary>
''' <remarks>
''' A model technology option is based upon solving a model to determine how it 
''' can best be implemented to achieve the goals of the modeling study.  It is 
''' programmatic in that the implementation decisions are based upon the results of 
''' a model solution and therefore must be repeated if the model is changed in a 
''' way that may impact the ideal solution for this technology.
''' </remarks>
<TypeNameAttribute("model technology option")>
Public Class ModelTechnologyOption : Inherits TechnologyOption : Implements IModelEntity


#Region " COLLECTION PROPERTIES "

#Region " SUBOPTION COLLECTION "

#Region " EVENTS "

  ''' <summary>
  ''' Raised just before a new suboption is added to this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifyingListEventArgs(Of T)" /> for more details.</param>
  Public Event AddingSuboption As EventHandler(Of ModelTechnologyOption, ModifyingListEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised just after a new suboption is added to this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifyingListEventArgs(Of T)" /> for more details.</param>
  Public Event AfterAddingSuboption As EventHandler(Of ModelTechnologyOption, ModifyingListEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when a new suboption is added to this technology option.
  ''' </summary>
  ''' <param name="sender">The technology option for which an suboption was added.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifiedListWithUndoEventArgs(Of T)" /> for more details.</param>
  Public Event AddedSuboption As EventHandler(Of ModelTechnologyOption, ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when a request to add a suboption to this technology option is canceled.
  ''' </summary>
  ''' <param name="sender">The technology option for which an suboption addition was 
  ''' canceled.</param>
  ''' <param name="args">The arguments that were raised with the event.
  ''' <see cref="ModifyListCanceledEventArgs(Of T)" /> for more details.</param>
  Public Event AddSuboptionCanceled As EventHandler(Of ModelTechnologyOption, ModifyListCanceledEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised just before a suboption is removed from this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifyingListEventArgs(Of T)" /> for more details.</param>
  Public Event RemovingSuboption As EventHandler(Of ModelTechnologyOption, ModifyingListEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised just after a suboption is removed from this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifyingListEventArgs(Of T)" /> for more details.</param>
  Public Event AfterRemovingSuboption As EventHandler(Of ModelTechnologyOption, ModifyingListEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when a suboption is removed from this technology option.
  ''' </summary>
  ''' <param name="sender">The technology option for which an suboption was removed.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="ModifiedListWithUndoEventArgs(Of T)" /> for more details.</param>
  Public Event RemovedSuboption As EventHandler(Of ModelTechnologyOption, ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when a request to remove an suboption from this technology option is canceled.
  ''' </summary>
  ''' <param name="sender">The technology option for which an suboption removal 
  ''' request was canceled.</param>
  ''' <param name="args">The arguments that were raised with the event.
  ''' <see cref="ModifyListCanceledEventArgs(Of T)" /> for more details.</param>
  Public Event RemoveSuboptionCanceled As EventHandler(Of ModelTechnologyOption, ModifyListCanceledEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised before an suboption's position is moved within this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="MovingListItemEventArgs(Of T)" /> for more details.</param>
  Public Event MovingSuboption As EventHandler(Of ModelTechnologyOption, MovingListItemEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised after an suboption's position is moved within this technology option.
  ''' </summary>
  ''' <param name="sender">This technology option instance.</param>
  ''' <param name="args">The arguments that are raised with the event.
  ''' <see cref="MovingListItemEventArgs(Of T)" /> for more details.</param>
  Public Event AfterMovingSuboption As EventHandler(Of ModelTechnologyOption, MovingListItemEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when an suboption's position has been moved within this technology option.
  ''' </summary>
  ''' <param name="sender">The technology option in which the suboption was reordered.</param>
  ''' <param name="args">The arguments that were raised with the event.  
  ''' <see cref="MovedListItemWithUndoEventArgs(Of T)" /> for more details.</param>
  Public Event MovedSuboption As EventHandler(Of ModelTechnologyOption, MovedListItemWithUndoEventArgs(Of ModelTechnologySuboption))

  ''' <summary>
  ''' Raised when a suboption move request is canceled.
  ''' </summary>
  ''' <param name="sender">The technology option for which the suboption move 
  ''' request was canceled.</param>
  ''' <param name="args">The arguments that were raised with the event.
  ''' <see cref="MoveListItemCanceledEventArgs(Of T)" /> for more details.</param>
  Public Event MoveSuboptionCanceled As EventHandler(Of ModelTechnologyOption, MoveListItemCanceledEventArgs(Of ModelTechnologySuboption))

#End Region  ' EVENTS

#Region " CONTAINMENT HANDLING "

  ''' <summary>
  ''' Get or (protected) set a reference to the model that created and owns this instance.
  ''' </summary>
  Protected WithEvents myModel As Model

  ''' <summary>
  ''' Get or (protected) set a reference to the system of systems of the owning model.
  ''' </summary>
  Protected WithEvents mySOS As SystemOfSystems

  ''' <summary>
  ''' Get a reference to the model that owns this instance.
  ''' </summary>
  Public ReadOnly Property Model() As Model Implements IModelEntity.Model
    Get
      Return myModel
    End Get
  End Property

  ''' <summary>
  ''' Get a reference to the system of systems of the owning model.
  ''' </summary>
  Public ReadOnly Property SystemOfSystems() As SystemOfSystems Implements IModelEntity.SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

#End Region  ' CONTAINMENT HANDLING

#Region " MEMBER VARIABLES "

  ''' <summary>
  ''' A collection of substitution values that define this technology option.
  ''' </summary>
  Private WithEvents mySubopts As UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboption)

  ''' <summary>
  ''' The current collection of selected suboptions for this technology option.
  ''' </summary>
  Private ReadOnly _selSubopts As UIDKeyedCollection(Of ModelTechnologySuboption)

  ''' <summary>
  ''' A guid identifier for the (hidden) maintain baseline suboption.
  ''' </summary>
  Private _mbtSuboptID As Guid

  ''' <summary>
  ''' Maps TechnologySuboption interface onto ModelTechnologySuboption items for GetBaseCollection.
  ''' </summary>
  Private ReadOnly _baseSuboptView As KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)
  ''' <summary>
  ''' Maps TechnologySuboption interface onto ModelTechnologySuboption selected items for GetBaseSelectedCollection.
  ''' </summary>
  Private ReadOnly _baseSelSuboptView As KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)

  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property Suboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      ' The view wraps mySubopts and is created once per instance in the constructor. Callers
      ' see suboptions typed as TechnologySuboption.
      Return _baseSuboptView
    End Get
  End Property
  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Public Overloads Overrides ReadOnly Property SelectedSuboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      Return _baseSelSuboptView
    End Get
  End Property


#End Region

#End Region  ' SUBOPTION COLLECTION

#End Region  ' COLLECTION PROPERTIES

#Region " MEMBER VARIABLES "

  ''' <summary>
  ''' Used to flag removal of the baseline suboption for a cleared option (if any)
  ''' on the undo stack.
  ''' </summary>
  ''' <remarks>
  ''' Allows for moving the baseline suboption of return removal of any substitutions 
  ''' that have occured if the option is cleared during a deserialization of a 
  ''' scenario where the suboption order was changed in the file in a way that would
  ''' result in the baseline suboption being removed or moved after an undesirable 
  ''' number of other subsutions had already been removed.
  ''' </remarks>
  Protected Shared REMOVED_SUBOPT_TAG As New Object

#End Region  ' MEMBER VARIABLES

#Region " PROPERTIES "

  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of ModelTechnologyOption)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' Provide access to the model suboptions for this model technology option.
  ''' </summary>
  ''' <value>
  ''' Non-editable.  Call UpdateAllSubopts() to generate the contents for this 
  ''' property.
  ''' </value>
  ''' <remarks>
  ''' Intent is to make an internal editable version by 
  ''' using the Entities.UtilFuncs.CloneEntities methods to create 
  ''' subtituion clones.
  ''' </remarks>
  Public ReadOnly Property ModelSuboptions() As IKeyedCollectionWithUndo(Of Guid, ModelTechnologySuboption)
    Get
      ' This returns the undoable list itself. Adds, removals and moves made through it raise
      ' the handlers below, including the vetoes.
      Return mySubopts
    End Get
  End Property

  ''' <summary>
  ''' Get a reference to the complete list of selected suboptions for this 
  ''' technology option.
  ''' </summary>
  Public ReadOnly Property SelectedModelSuboptions() As IReadOnlyKeyedCollection(Of Guid, ModelTechnologySuboption)
    Get
      Return _selSubopts
    End Get
  End Property

  ''' <summary>
  ''' Get the current instance of the hidden baseline suboption that is used to 
  ''' maintain baseline suboptions.
  ''' </summary>
  Public ReadOnly Property MaintainBaselineSuboption() As ModelTechnologySuboption
    Get
      ' TryGetItem leaves val as Nothing when the ID is not in the list. This happens after
      ' ClearAllData, after a failed load, or when no baseline exists.
      Dim val As ModelTechnologySuboption = Nothing
      mySubopts.TryGetItem(_mbtSuboptID, val)
      Return val
    End Get
  End Property

  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Public Overrides ReadOnly Property BaselineSuboption() As TechnologySuboption
    Get
      Return MaintainBaselineSuboption
    End Get
  End Property

  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Friend Overrides ReadOnly Property BaselineSuboptionID() As Guid
    Get
      Return _mbtSuboptID
    End Get
  End Property

#End Region  ' PROPERTIES

#Region " METHODS "

  ''' <summary>
  ''' See base class property comments.
  ''' </summary>
  Public Overrides Function Clone( _
      Optional ByVal copyUID As Boolean = False _
  ) As IEntity
    ' copyUID defaults to False here, so a plain clone receives new identifiers and stays in the
    ' source's model.
    Return New ModelTechnologyOption(Me, copyUID)
  End Function

  ''' <summary>
  ''' Specialized override to allow resolution to other objects within this same 
  ''' model.
  ''' </summary>
  ''' <param name="forModel">The model to which to add the clone.</param>
  ''' <param name="copyUID">TRUE to have this clone assume the same unique identifier
  ''' as its source entity.</param>
  ''' <returns>The newly created clone.</returns>
  ''' <remarks>
  ''' Addresses issue of baseline suboption resolution to the model entity.
  ''' </remarks>
  Public Overridable Overloads Function Clone( _
      ByVal forModel As Model, _
      Optional ByVal copyUID As Boolean = False _
  ) As IModelEntity Implements IModelEntity.Clone
    ' The forModel overload builds the clone against the given model. References then resolve
    ' within that model rather than the source's.
    Return New ModelTechnologyOption(Me, forModel, copyUID)
  End Function

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Sub ResolveAllReferences()
    Call MyBase.ResolveAllReferences()

    ' Suboptions are resolved after the base option's references. Each one is reached through
    ' mySubopts, including the baseline.
    For Each ent As ModelTechnologySuboption In Me.mySubopts
      ent.ResolveAllReferences()
    Next

  End Sub

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()
    ' Entities are detached before the list is emptied, while events are suspended. No removal
    ' events, vetoes or undo packs are produced for a clear. The baseline ID is reset last, so
    ' it no longer refers to a removed item.
    mySubopts.SuspendEvents()
    For Each subOpt As ModelTechnologySuboption In mySubopts
      RemoveHandler subOpt.ChangingStringID, AddressOf subOpt_ChangingStringID
      RemoveHandler subOpt.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged
    Next
    Call Common.Entities.UtilFuncs.DetachEntities(mySubopts)
    mySubopts.Clear()
    _selSubopts.Clear()
    mySubopts.ResumeEvents()
    _mbtSuboptID = Guid.Empty
  End Sub

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Sub Detach()
    ' The model links are dropped before the base class detaches. Model and SystemOfSystems
    ' return Nothing afterwards.
    myModel = Nothing
    mySOS = Nothing
    MyBase.Detach()
  End Sub

  ''' <summary>
  ''' Reassigns the maintain baseline suboption to the given suboption.
  ''' </summary>
  ''' <param name="toSubopt">The new baseline suboption, or Nothing for none.</param>
  Protected Sub ResetBaselineSuboption(ByVal toSubopt As ModelTechnologySuboption)
    ' Nothing stores Guid.Empty, the same value ClearAllData leaves behind.
    _mbtSuboptID = If(toSubopt Is Nothing, Guid.Empty, toSubopt.GUID)
  End Sub

#Region " EQUALITY & COMPARISON MEMBERS "

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If (obj Is Me) Then Return True
    Dim that As ModelTechnologyOption = TryCast(obj, ModelTechnologyOption)
    ' Equality for Object is value equality through the = operator, not identity. Two distinct
    ' options with equal contents compare equal.
    Return (that IsNot Nothing) AndAlso (Me = that)
  End Function
  ''' <summary>
  ''' Compares this entity for equality with another at the deep level.
  ''' </summary>
  ''' <returns>True if this is equal to other instance contents of one that is not 
  ''' the same instance.</returns>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If (other Is Me) Then Return True
    Dim that As ModelTechnologyOption = TryCast(other, ModelTechnologyOption)
    If (that Is Nothing) Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    ' Comparing counts first is a quick reject before the item-by-item comparison. The
    ' comparison uses idMap and passes True to ItemListEquality.
    If Me.mySubopts.Count <> that.mySubopts.Count Then Return False
    If Not Common.Entities.UtilFuncs.ItemListEquality(Of ModelTechnologySuboption, ModelTechnologySuboption)(mySubopts, that.mySubopts, idMap, True) Then Return False
    Return True
  End Function

  ''' <summary>
  ''' Compares this identified instance for equality with another of the same type, 
  ''' aside from unique identifier at the deep level.
  ''' </summary>
  ''' <param name="other">The other instance to which this one is to be compared.
  ''' </param>
  ''' <returns>True if this is value equal to the other thing, aside from their unique 
  ''' identifiers.</returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If (other Is Me) Then Return True
    Dim that As ModelTechnologyOption = TryCast(other, ModelTechnologyOption)
    If (that Is Nothing) Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    ' Suboptions are compared with NonGUIDComparer, so their unique identifiers are ignored just
    ' as they are for this option.
    If Me.mySubopts.Count <> that.mySubopts.Count Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of ModelTechnologySuboption, ModelTechnologySuboption)(mySubopts, that.mySubopts, IUniquelyIdentified.NonGUIDComparer(Of ModelTechnologySuboption).INSTANCE) Then Return False
    Return True
  End Function

  ''' <summary>
  ''' For comparison of two ModelTechnologyOption objects that are not reference the same instance.  Since this compares on value and not 
  ''' identifier, these may not be different objects however.
  ''' </summary>
  ''' <param name="o1">The first instance.</param>
  ''' <param name="o2">The second instance.</param>
  ''' <returns>True if this is equal to other instance contents of one that is not 
  ''' the same instance.</returns>
  Public Overloads Shared Operator =(ByVal o1 As ModelTechnologyOption, ByVal o2 As ModelTechnologyOption) As Boolean
    ' The identity check returns True when both are the same instance or both are Nothing.
    If (o1 Is o2) Then Return True
    ' The base TechnologyOption values must match before the suboption lists are compared. The
    ' lists are compared with no GUID map.
    If Not (CType(o1, TechnologyOption) = CType(o2, TechnologyOption)) Then Return False
    If o1.mySubopts.Count <> o2.mySubopts.Count Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(Of ModelTechnologySuboption, ModelTechnologySuboption)(o1.mySubopts, o2.mySubopts, Nothing) Then Return False
    Return True
  End Operator
  ''' <summary>
  ''' For comparison of two Option objects that are not reference the same instance.  
  ''' Since this compares on value and not identifier, these may not be different 
  ''' objects however.
  ''' </summary>
  Public Overloads Shared Operator <>(ByVal o1 As ModelTechnologyOption, ByVal o2 As ModelTechnologyOption) As Boolean
    Return Not (o1 = o2)
  End Operator

#End Region  ' EQUALITY & COMPARISON MEMBERS

#End Region  ' METHODS

#Region " SERIALIZATION "

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Function Serialize( _
                ByVal typeTag As Object, _
                ByVal into As IOutputArchiveNode, _
                ByVal forAppVersion As Version, _
                Optional ByVal errLog As Log = Nothing _
            ) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    Call Common.Entities.UtilFuncs.SerializeEntities(Of ModelTechnologySuboption)(into, mySubopts, typeTag, errLog)

    ' The baseline ID is written by name after the suboptions. Deserialize extracts it by that
    ' name, so write order does not matter for reading.
    into.AddGuid("MaintainBaselineSuboptID", _mbtSuboptID)
    Return errLog
  End Function

  ''' <summary>
  ''' See base class method comments.
  ''' </summary>
  Public Overrides Function Deserialize( _
                ByVal typeTag As Object, _
                ByVal from As IInputArchiveNode, _
                ByVal forAppVersion As Version, _
                Optional ByVal errLog As Log = Nothing _
            ) As Log
    ' TryCast gives Nothing when the owning model does not implement ITimeframeProvider. In that
    ' case the children are deserialized with no outer timeframe provider.
    Dim myMod As ITimeframeProvider = TryCast(Me.myModel, ITimeframeProvider)
    Return Me.Deserialize(typeTag, from, forAppVersion, myMod, errLog)
  End Function

  ''' <summary>
  ''' Deserializes from the given archive node, overwriting the contents of this.
  ''' </summary>
  ''' <param name="typeTag">Identifies the type name of the information.</param>
  ''' <param name="from">The archive from which to extract the data.</param>
  ''' <param name="forAppVersion">The version of the software for which the input
  ''' was formed.</param>
  ''' <param name="outerTimeProvider">The timeframe provider for containing outer 
  ''' object.</param>
  ''' <param name="errLog">An error log to which to report problems with the input.
  ''' It will be created if necessary, but regardless, will be returned as the 
  ''' function's result.  Default = Nothing</param>
  ''' <returns>The given or created log instance with any errors in conversion noted
  ''' on it.</returns>
  ''' <remarks>
  ''' Checks that the deserialized option refers to an existing baseline suboption.
  ''' </remarks>
  Public Overloads Function Deserialize( _
                ByVal typeTag As Object, _
                ByVal from As IInputArchiveNode, _
                ByVal forAppVersion As Version, _
                ByVal outerTimeProvider As ITimeframeProvider, _
                Optional ByVal errLog As Log = Nothing _
            ) As Log
    ' Clearing first empties the list, including the baseline made by the constructor, and
    ' resets the baseline ID. Children from the archive therefore replace the contents rather
    ' than join them. The clear runs with list events suspended, so the baseline-removal veto in
    ' me_RemovingSuboption is not raised here.
    Call Me.ClearAllData()
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    ' Gather list of typed children
    Dim mtsoChildren As Common.Collections.IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(ModelTechnologySuboption), False)
    ' The baseline ID is read before any child is added. After the loop,
    ' MaintainBaselineSuboption can then resolve it against the loaded children. ClearAllData
    ' has just set it to Guid.Empty, so the value comes only from the archive.
    _mbtSuboptID = Common.Serialization.UtilFuncs.ExtractGuid(from, "MaintainBaselineSuboptID", StringID)
    ' Parse typed children
    For Each child As IInputArchiveNode In mtsoChildren
      Dim mbtResult As Pair(Of ModelTechnologySuboption, Log) = _
          child.Deserialize(Of ModelTechnologySuboption)(typeTag, errLog, Me, _
                                                         outerTimeProvider)
      ' Each add goes through the list events. me_AddingSuboption can veto a child whose name
      ' duplicates one already loaded. The AddedItem handler hooks the rename and selection
      ' handlers. The log in mbtResult.Second is not used; errors are gathered through errLog,
      ' which was passed in.
      Me.mySubopts.Add(mbtResult.First)
    Next

    ' If no loaded child has the recorded ID, the error is logged and the method returns early.
    ' The option is left with no baseline suboption, and the selection check below is skipped. A
    ' missing ID field ends up here as well.
    If (Me.MaintainBaselineSuboption Is Nothing) Then
      errLog.AddEntry(LogCategories.Error, _
          "The deserialized input for " & GetTypeAndIDString() & _
          " has an invalid reference to the baseline suboption.  A suboption with " & _
          "GUID " & _mbtSuboptID.ToString() & " does not exist.")
      Return errLog
    End If

    ' The baseline must always be selected. When the flag is set here, subOpt_IsSelectedChanged,
    ' hooked on add, puts the item into _selSubopts. The InputError entry records that the
    ' archive was corrected.
    If Not Me.MaintainBaselineSuboption.IsSelected Then
      Me.MaintainBaselineSuboption.IsSelected = True
      errLog.AddEntry(LogCategories.Error, "The baseline suboption for " & _
          GetTypeAndIDString() & " was marked as not selected.  This is not allowed " & _
          "and so the flag has been changed to selected.")
    End If

    Return errLog
  End Function

#End Region  ' SERIALIZATION

#Region " EVENT HANDLERS "

#Region " SUBOPTION-BASED EVENTS "

  ''' <summary>
  ''' Response to  suboption-based adding event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AddingItem(ByVal sender As Object, _
                                   ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                   Handles mySubopts.AddingItem
    ' The context text is built only when the event has a handler. me_AddingSuboption is one,
    ' through Handles Me.AddingSuboption. The name-uniqueness rule therefore depends on the list
    ' raising AddingItem, and it does not apply while list events are suspended.
    If AddingSuboptionEvent IsNot Nothing Then
      args.Context = "Addition of " & args.Item.GetTypeAndIDString() &
          " to " & Me.GetTypeAndIDString() & "."
      RaiseEvent AddingSuboption(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption-based after adding event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AfterAddingItem(ByVal sender As Object, _
                                        ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                        Handles mySubopts.AfterAddingItem
    RaiseEvent AfterAddingSuboption(Me, args)
  End Sub

  ''' <summary>
  ''' Response to  suboption adding event.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AddedItem(ByVal sender As Object, _
                                  ByVal args As ModifiedListEventArgs(Of ModelTechnologySuboption)) _
                                  Handles mySubopts.AddedItem
    ' Per-item handlers make this option enforce unique names and track selection for its own
    ' suboptions. They are detached in mySubopts_RemovedItem, so a removed suboption is no
    ' longer checked by this option.
    AddHandler args.Item.ChangingStringID, AddressOf subOpt_ChangingStringID
    AddHandler args.Item.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged
    Me.RaisePropertyChanged("Suboptions")
    Dim subUP As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of ModelTechnologySuboption)(mySubopts, _
        AddedSuboptionEvent, args, Me, "")
    ' CreateUndoableListInsert may return Nothing. In that case AddedSuboption is not raised, so
    ' me_AddedTechnologySuboption does not run and a selected item is not added to _selSubopts.
    ' The selected list stays in step only when an undo pack is made.
    If (subUP IsNot Nothing) Then
      RaiseEvent AddedSuboption(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)(args, subUP))
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption adding canceled event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AddItemCanceled(ByVal sender As Object, _
                                        ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboption)) _
                                        Handles mySubopts.AddItemCanceled
    RaiseEvent AddSuboptionCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Response to  suboption-based removing event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_RemovingItem(ByVal sender As Object, _
                                     ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                     Handles mySubopts.RemovingItem
    ' The baseline-removal veto in me_RemovingSuboption runs only through this event. The
    ' baseline is protected only while the list raises RemovingItem.
    If RemovingSuboptionEvent IsNot Nothing Then
      args.Context = "Removal of " & args.Item.GetTypeAndIDString() &
          " from " & Me.GetTypeAndIDString() & "."
      RaiseEvent RemovingSuboption(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption-based after removing event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AfterRemovingItem(ByVal sender As Object, _
                                          ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                          Handles mySubopts.AfterRemovingItem
    RaiseEvent AfterRemovingSuboption(Me, args)
  End Sub

  ''' <summary>
  ''' Response to  suboption removing event.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_RemovedItem(ByVal sender As Object, _
                                    ByVal args As ModifiedListEventArgs(Of ModelTechnologySuboption)) _
                                    Handles mySubopts.RemovedItem
    RemoveHandler args.Item.ChangingStringID, AddressOf subOpt_ChangingStringID
    RemoveHandler args.Item.ChangedIsSelected, AddressOf subOpt_IsSelectedChanged
    Me.RaisePropertyChanged("Suboptions")
    Dim subUP As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ModelTechnologySuboption)(mySubopts, _
        RemovedSuboptionEvent, args, Me, "")
    ' As with insertion, RemovedSuboption and the _selSubopts removal in
    ' me_RemovedTechnologyOption depend on a non-Nothing undo pack. Storing the pack under
    ' REMOVED_SUBOPT_TAG lets the latest suboption removal be looked up by that tag.
    If (subUP IsNot Nothing) Then
      ' The pack is recorded on the undo manager under the shared tag before the event is
      ' raised, so handlers of RemovedSuboption can already find it.
      Me.UndoManager.LastUndoPack(REMOVED_SUBOPT_TAG) = subUP
      RaiseEvent RemovedSuboption(Me, New ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)(args, subUP))
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption removing canceled event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_RemoveItemCanceled(ByVal sender As Object, _
                                           ByVal args As ModifyListCanceledEventArgs(Of ModelTechnologySuboption)) _
                                           Handles mySubopts.RemoveItemCanceled
    RaiseEvent RemoveSuboptionCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Response to  suboption-based moving event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_MovingItem(ByVal sender As Object, _
                                   ByVal args As MovingListItemEventArgs(Of ModelTechnologySuboption)) _
                                   Handles mySubopts.MovingItem
    If MovingSuboptionEvent IsNot Nothing Then
      args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)
      RaiseEvent MovingSuboption(Me, args)
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption-based after moved event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_AfterMovingItem(ByVal sender As Object, _
                                        ByVal args As MovingListItemEventArgs(Of ModelTechnologySuboption)) _
                                        Handles mySubopts.AfterMovingItem
    RaiseEvent AfterMovingSuboption(Me, args)
  End Sub

  ''' <summary>
  ''' Response to  suboption moved event.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_MovedItem(ByVal sender As Object, _
                                  ByVal args As MovedListItemEventArgs(Of ModelTechnologySuboption)) _
                                  Handles mySubopts.MovedItem
    Me.RaisePropertyChanged("Suboptions")
    ' The move undo pack is built only when MovedSuboption has a listener. Without one, no undo
    ' pack exists for the move.
    If (MovedSuboptionEvent IsNot Nothing) Then
      Dim subUP As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ModelTechnologySuboption)(Me, mySubopts, args)
      RaiseEvent MovedSuboption(Me, New MovedListItemWithUndoEventArgs(Of ModelTechnologySuboption)(args, subUP))
    End If
  End Sub

  ''' <summary>
  ''' Response to  suboption move canceled event on list.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="args"></param>
  Private Sub mySubopts_MoveItemCanceled(ByVal sender As Object, _
                                         ByVal args As MoveListItemCanceledEventArgs(Of ModelTechnologySuboption)) _
                                         Handles mySubopts.MoveItemCanceled
    RaiseEvent MoveSuboptionCanceled(Me, args)
  End Sub

  ''' <summary>
  ''' Creates a new suboption with a temporary unique name when the list requests one.
  ''' </summary>
  ''' <param name="forList">The list requesting the new item.</param>
  ''' <param name="item">Receives the newly created suboption.</param>
  Private Sub mySubopts_CreateNewItem(ByVal forList As Object, _
                                      ByRef item As ModelTechnologySuboption) _
                                      Handles mySubopts.CreateNewItem
    ' The temporary name is generated against mySubopts, starting from "Suboption" and 1. A
    ' list-created item therefore passes the uniqueness check in me_AddingSuboption.
    item = New ModelTechnologySuboption(Me, myModel, _
        Common.Identified.UtilFuncs.GenerateTempName(Of ModelTechnologySuboption)("Suboption", 1, mySubopts, False, False))
  End Sub

#End Region  ' SUBOPTION-BASED EVENTS

  ''' <summary>
  ''' Adds a newly added suboption to the selected list if it is selected.
  ''' </summary>
  Private Sub me_AddedTechnologySuboption(ByVal sender As ModelTechnologyOption, _
                                          ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)) _
                                          Handles Me.AddedSuboption
    ' Only selected items are tracked. A later change of the flag is handled by
    ' subOpt_IsSelectedChanged.
    If args.Item.IsSelected Then _selSubopts.Add(args.Item)
  End Sub

  ''' <summary>
  ''' Removes a removed suboption from the selected list if it was selected.
  ''' </summary>
  Private Sub me_RemovedTechnologyOption(ByVal sender As ModelTechnologyOption, _
                                         ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption)) _
                                         Handles Me.RemovedSuboption
    ' Removal from _selSubopts happens only if the item was still selected when it was removed.
    If args.Item.IsSelected Then _selSubopts.Remove(args.Item)
  End Sub

  ''' <summary>
  ''' Prevents removal of the baseline suboption.
  ''' </summary>
  Private Sub me_RemovingSuboption(ByVal who As ModelTechnologyOption, _
                                   ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                   Handles Me.RemovingSuboption
    ' The baseline is recognised by GUID alone. After ClearAllData or
    ' ResetBaselineSuboption(Nothing), _mbtSuboptID no longer names any loaded suboption, and no
    ' item is protected.
    If args.Item.GUID = _mbtSuboptID Then
      args.CancelWithReason("The baseline technology must be represented as a suboption even if it is nothing and can never be reapplied.", LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Prevents addition of a suboption whose name is already used in this option.
  ''' </summary>
  Private Sub me_AddingSuboption(ByVal who As ModelTechnologyOption, _
                                 ByVal args As ModifyingListEventArgs(Of ModelTechnologySuboption)) _
                                 Handles Me.AddingSuboption
    ' The uniqueness check compares the new item's name with every item already in mySubopts. A
    ' canceled add raises AddSuboptionCanceled instead of AddedSuboption.
    Dim isUnique As Boolean = Common.Identified.UtilFuncs.CheckIDUniqueness(Of ModelTechnologySuboption)(args.Item, mySubopts)
    If Not isUnique Then
      args.CancelWithReason("Cannot add " & args.Item.GetTypeAndIDString() & " to " & Me.GetTypeAndIDString() & _
          ".  A suboption by that name already exists in the option.", LogCategories.Error)
    End If
  End Sub

  ''' <summary>
  ''' Response to suboption name changing events.
  ''' </summary>
  ''' <param name="who">An entity of type ModelTechnologySuboption</param>
  ''' <param name="args">The event arguments.</param>
  Private Sub subOpt_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
    Dim subOpt As ModelTechnologySuboption = TryCast(who, ModelTechnologySuboption)
    ' Only ModelTechnologySuboption items are hooked to this handler in mySubopts_AddedItem. Any
    ' other sender type is treated as an application error and throws.
    If (subOpt Is Nothing) Then Throw New ApplicationError("A name change event for an entity of type " & who.GetType.Name & _
            " was received by the method for processing those of type ModelTechnologySuboption.")
    ' The suboption being renamed is passed in so it does not clash with its own current name.
    ' Any other suboption in this option with the new name cancels the rename.
    If Not Common.Identified.UtilFuncs.CheckIDUniqueness(Of ModelTechnologySuboption)(args.NewValue, who, mySubopts) Then args.CancelWithReason("Technology suboption names must be unique within the scope of a technology option and one with the name """ & args.NewValue & """ already exists in " & Me.GetTypeAndIDString() & ".", LogCategories.Error)
  End Sub

  ''' <summary>
  ''' Respond to changes to the IsSelected flag.
  ''' </summary>
  ''' <param name="sender">The suboption whose selection flag is changed.</param>
  ''' <param name="args">The change details.</param>
  ''' <remarks>
  ''' Used to properly update the list of selected substitutions when the 
  ''' substitution's usage is chaged.
  ''' </remarks>
  Private Sub subOpt_IsSelectedChanged(ByVal sender As TechnologySuboption, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean))
    If (args.NewValue = False) Then
      ' Removal is by GUID. A deselected item that was never in the selected set therefore needs
      ' no special handling here.
      _selSubopts.Remove(sender.GUID)
    Else
      _selSubopts.Add(CType(sender, ModelTechnologySuboption))
    End If
  End Sub

#End Region ' EVENT HANDLERS

#Region " CONSTRUCTOR "

  ''' <summary>
  ''' Default constructor effectively disallowed through property restrictions.
  ''' </summary>
  ''' <param name="model">The model to which this option belongs.</param>
  ''' <history>
  ''' Changed method of adding baseline suboption to not update profile
  ''' multipliers.
  ''' </history>
  Public Sub New(ByVal model As Model)
    Call Me.New(model, String.Empty)
  End Sub

  ''' <summary>
  ''' Use this constructor for all but the most specialized circumstances.
  ''' </summary>
  ''' <param name="model">The model to which this option belongs.</param>
  ''' <param name="name">The (unique) name of this Option.</param>
  ''' <history>
  ''' Changed method of adding baseline suboption to not update profile
  ''' multipliers.
  ''' </history>
  Public Sub New(ByVal model As Model, ByVal name As String)
    MyBase.New(model, name, False)
    ' An unsorted list keeps suboptions in insertion and move order. That order is what
    ' Serialize writes and what the move events report.
    Me.mySubopts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboption)(8, SortType.Default)
    Me._selSubopts = New UIDKeyedCollection(Of ModelTechnologySuboption)()
    _baseSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(mySubopts)
    _baseSelSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(_selSubopts)
    myModel = model
    ' model must not be Nothing; its SystemOfSystems is read straight away. The same holds for
    ' every constructor here.
    mySOS = myModel.SystemOfSystems

    'Create a suboption for maintaining the baseline
    Dim mbtSubopt As New ModelTechnologySuboption(Me, myModel, "Maintain Baseline")
    _mbtSuboptID = mbtSubopt.GUID
    mySubopts.Add(mbtSubopt)
  End Sub
  
  ''' <summary>
  ''' This constructor creates no baseline suboption. _mbtSuboptID stays Guid.Empty until
  ''' ResetBaselineSuboption or Deserialize sets it, and MaintainBaselineSuboption returns Nothing
  ''' until then.
  ''' </summary>
  Protected Sub New(ByVal model As Model, ByVal name As String, ByVal noBaselineSubopt As Boolean)
    MyBase.New(model, name, False)
    Me.mySubopts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboption)(8, SortType.Default)
    Me._selSubopts = New UIDKeyedCollection(Of ModelTechnologySuboption)()
    _baseSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(mySubopts)
    _baseSelSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(_selSubopts)
    myModel = model
    mySOS = myModel.SystemOfSystems
  End Sub
  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy">The ModelTechnologyOption instance to copy.</param>
  ''' <param name="forModel">The model to which this option belongs.</param>
  ''' <param name="copyUID">True to copy the unique identifier from the copied 
  ''' instance.</param>
  Public Sub New(ByVal copy As ModelTechnologyOption, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, forModel, copyUID)
    Me.mySubopts = New UIDObservableKeyedBindingListWithUndo(Of ModelTechnologySuboption)(8, SortType.Default)
    Me._selSubopts = New UIDKeyedCollection(Of ModelTechnologySuboption)()
    _baseSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(mySubopts)
    _baseSelSuboptView = New KeyedCollectionBaseView(Of Guid, ModelTechnologySuboption, TechnologySuboption)(_selSubopts)
    myModel = forModel
    mySOS = myModel.SystemOfSystems
    ' No baseline is created here. This option's baseline ID comes only from DuplicateAll, which
    ' is given the source's baseline ID together with this field.
    Me.DuplicateAll(Of ModelTechnologySuboption)(copy.mySubopts, mySubopts, copyUID, copy._mbtSuboptID, _mbtSuboptID)
  End Sub

  ''' <summary>
  ''' Copy constructor.
  ''' </summary>
  ''' <param name="copy">The ModelTechnologyOption instance to copy.</param>
  ''' <param name="copyUID">True to copy the unique identifier from the copied 
  ''' instance.</param>
  ''' <remarks>
  ''' Assumes that the new ModelTechnologyOption object will find itself contained
  ''' in the same model as the source object.
  ''' </remarks>
  Public Sub New(ByVal copy As ModelTechnologyOption, Optional ByVal copyUID As Boolean = False)
    ' This overload takes the source's own model. It defaults copyUID to False, whereas the
    ' overload taking forModel defaults it to True.
    Me.New(copy, copy.Model, copyUID)
  End Sub

#End Region  ' CONSTRUCTOR

End Class  ' ModelTechnologyOption
