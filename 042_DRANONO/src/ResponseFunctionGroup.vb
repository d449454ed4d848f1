Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Serialization
Imports Common.Identified
Imports Common.Undoing
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Util

Imports DRANONO.UtilFuncs

''' <summary>
''' Represents an arbitrary group of response functions to check.
''' </summary>
<TypeName("response function group")>
Public Class ResponseFunctionGroup : Inherits Entity

#Region "Fields"

   ''' <summary>
   ''' Associates logging types with this class.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

   ''' <summary>
   ''' Keeps track of response functions to resolve if the response function
   ''' group was obtained by deserialization
   ''' </summary>
   Private _resData As ResolveData = Nothing

#End Region

#Region "Events"

   Public Event AddingResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifyingListEventArgs(Of ResponseFunction))
   Public Event AfterAddingResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifyingListEventArgs(Of ResponseFunction))
   Public Event AddedResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifiedListWithUndoEventArgs(Of ResponseFunction))
   Public Event AddResponseFunctionCanceled As EventHandler(Of ResponseFunctionGroup, ModifyListCanceledEventArgs(Of ResponseFunction))
   Public Event RemovingResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifyingListEventArgs(Of ResponseFunction))
   Public Event AfterRemovingResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifyingListEventArgs(Of ResponseFunction))
   Public Event RemovedResponseFunction As EventHandler(Of ResponseFunctionGroup, ModifiedListWithUndoEventArgs(Of ResponseFunction))
   Public Event RemoveResponseFunctionCanceled As EventHandler(Of ResponseFunctionGroup, ModifyListCanceledEventArgs(Of ResponseFunction))
   Public Event MovingResponseFunction As EventHandler(Of ResponseFunctionGroup, MovingListItemEventArgs(Of ResponseFunction))
   Public Event AfterMovingResponseFunction As EventHandler(Of ResponseFunctionGroup, MovingListItemEventArgs(Of ResponseFunction))
   Public Event MovedResponseFunction As EventHandler(Of ResponseFunctionGroup, MovedListItemWithUndoEventArgs(Of ResponseFunction))
   Public Event MoveResponseFunctionCanceled As EventHandler(Of ResponseFunctionGroup, MoveListItemCanceledEventArgs(Of ResponseFunction))

#End Region

#Region "Properties"

   ''' <summary>
   ''' Holds the list of response functions checked as a whole
   ''' </summary>
   Private WithEvents myRespFuncs As UIDObservableKeyedBindingListWithUndo(Of ResponseFunction) = New UIDObservableKeyedBindingListWithUndo(Of ResponseFunction)(8, SortType.Default)

   ''' <inheritDoc />
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' Gets the list of response functions in this object.
   ''' </summary>
   Public ReadOnly Property ResponseFunctions As IKeyedCollectionWithUndo(Of Guid, ResponseFunction)
      Get
         Return myRespFuncs
      End Get
   End Property

#End Region

#Region "Public Methods"

   ''' <inheritDoc />
   Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   ''' <inheritDoc />
   Public Shared Sub RegisterAllLogEntries([reg] As LogEntryRegistry(Of Integer, String))
      ' Base entries are registered before this class's own entries.
      Entity.RegisterAllLogEntries(Of String)(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

   ''' <inheritDoc />
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      ' Clone defaults to a new unique identifier, while the copy constructor defaults to
      ' keeping it.
      Return New ResponseFunctionGroup(Me, copyUID:=copyUID)
   End Function

   ''' <summary>
   ''' Checks to see if this object has selected response functions associated
   ''' with it.  If at least one member is selected, then no action is taken.
   ''' If no members are selected, a log entry is recorded in errLog.
   ''' </summary>
   ''' <param name="errLog">the log to put verification errors into.</param>
   ''' <returns>the log holding any verification errors.</returns>
   Public Overridable Function CheckHasResponseFunctions(Optional errLog As Log = Nothing) As Log
      ' An errLog of Nothing is handled here, so the returned log is the one to use.
      ValidateLog([errLog])

      'If any response function in this response function group is selected,
      'then no entry is needed
      Dim AreAnyRelevantRespFuncsSelected As Boolean = False
      ' An empty list also counts as having none selected and produces the entry.
      For Each respFunc In myRespFuncs
         If respFunc.IsSelected Then
            AreAnyRelevantRespFuncsSelected = True
            Exit For
         End If
      Next
      ' The type and ID string fills the "{0}" placeholder of the NO_RESPONSE_FUNCTIONS
      ' prototype set up in the shared constructor.
      If Not AreAnyRelevantRespFuncsSelected Then LOGENTMGR.AddEntryIf(ERRS.NO_RESPONSE_FUNCTIONS, [errLog], DRANONODriver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
      Return [errLog]
   End Function

   ''' <summary>
   ''' Resolves references to response functions
   ''' </summary>
   ''' <param name="respFuncs">a set of response functions to use when resolving</param>
   ''' <param name="resolveFunc">a function to convert original response function IDs
   ''' if any items were added to or deleted from the response function list.</param>
   Public Overridable Sub ResolveResponseFunctionReferences(Of RespFuncT As ResponseFunction)(
      respFuncs As IReadOnlyKeyedCollection(Of Guid, RespFuncT),
      Optional resolveFunc As Converter(Of Guid, Guid) = Nothing)

      ' Nothing is linked while no IDs are pending or the lookup set is empty. In that case
      ' _resData is kept, so a later call with a filled set can still resolve the group.
      If Not (_resData IsNot Nothing AndAlso _resData._toResolve IsNot Nothing AndAlso _resData._toResolve.Count > 0) OrElse
         respFuncs.Count = 0 Then Exit Sub

      'Link response function IDs to response functions in the given
      'list, marking where not found
      Dim notFound As LinkedList(Of Guid) = Nothing
      If resolveFunc Is Nothing Then resolveFunc = AddressOf NullConverter

      For Each rSourceID As Guid In _resData._toResolve
         'Try to find the response function by ID.  If found, add it to our list
         Dim rFunc As RespFuncT = Nothing
         Dim newID = resolveFunc.Invoke(rSourceID)
         Dim origIdx As Integer = _resData._origOrder.IndexOf(rSourceID)
         ' The stored order is rewritten to the converted ID, because IDComparer later matches
         ' it against the GUIDs of the linked functions.
         If origIdx >= 0 Then _resData._origOrder(origIdx) = newID
         If respFuncs.TryGetItem(newID, rFunc) Then
            ' Events are suspended so that relinking after loading or copying raises no adding
            ' events and records no undo steps.
            myRespFuncs.SuspendEvents()
            myRespFuncs.Add(rFunc)
            myRespFuncs.ResumeEvents()
         Else

            'If not found, add the ID to the not-found list
            If notFound Is Nothing Then notFound = New LinkedList(Of Guid)
            ' The unconverted source ID is kept, so the next call passes it through resolveFunc
            ' again.
            notFound.AddLast(rSourceID)
         End If
      Next

      'Save ID information for future calls
      _resData._toResolve = notFound

      'If we're done, we're done
      If _resData._toResolve Is Nothing Then
         ' Add appends in resolve order, and functions found on a later call land at the end.
         ' The sort restores the saved order. Clearing _resData afterwards makes later calls
         ' exit at the first check.
         ApplyOriginalOrder()
         _resData = Nothing
      End If

   End Sub

   ''' <inheritDoc />
   Public Overrides Sub ClearAllData()
      MyBase.ClearAllData()
      ' Suspending events keeps clearing from raising removal events or creating undo steps.
      myRespFuncs.SuspendEvents()
      myRespFuncs.Clear()
      myRespFuncs.ResumeEvents()
   End Sub

   ''' <inheritDoc />
   ''' <remarks>This function returns an error if the response function group has
   ''' no response functions set, or if it has no selected response functions.</remarks>
   Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      [errLog] = MyBase.VerifyUsability([errLog])
      CheckHasResponseFunctions([errLog])
      Return [errLog]
   End Function

#Region "Equality"

   ''' <inheritDoc />
   Public Overloads Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim roFuncGrp = TryCast(obj, ResponseFunctionGroup)
      ' This path uses the = operator, which compares members without an ID map.
      Return roFuncGrp IsNot Nothing AndAlso Me = roFuncGrp
   End Function

   ''' <inheritDoc />
   Public Overloads Overrides Function Equals(
      other As IEntity,
      idMap As GUIDMapManager
      ) As Boolean

      If other Is Me Then Return True

      'First check type and name
      If Not MyBase.Equals(other, idMap) Then Return False

      'Then check response functions
      Dim o = TryCast(other, ResponseFunctionGroup)
      If o Is Nothing Then
         Return False
      ElseIf myRespFuncs.Count <> o.myRespFuncs.Count Then
         Return False
      ElseIf Not ItemListEquality(Of ResponseFunction, ResponseFunction)(
         myRespFuncs, o.myRespFuncs, idMap, True
         ) Then
         Return False
      End If

      Return True

   End Function

   ''' <inheritDoc />
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True

      'First check type and name
      If Not MyBase.NonGUIDEquals(other) Then Return False

      'Then check response functions
      Dim o = TryCast(other, ResponseFunctionGroup)
      If o Is Nothing Then
         Return False
      ElseIf myRespFuncs.Count <> o.myRespFuncs.Count Then
         Return False
      ElseIf Not ItemListEquality(Of ResponseFunction, ResponseFunction)(myRespFuncs, o.myRespFuncs,
         IUniquelyIdentified.NonGUIDComparer(Of ResponseFunction).INSTANCE) Then
         Return False
      End If

      Return True

   End Function

   ''' <inheritDoc />
   Public Overloads Shared Operator =(
      o1 As ResponseFunctionGroup,
      o2 As ResponseFunctionGroup
      ) As Boolean

      'First check reference and type and name
      If o1 Is o2 Then Return True
      ' The base comparison covers type and name before the lists are checked.
      If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then Return False

      'Then check response function lists
      If o1.myRespFuncs.Count <> o2.myRespFuncs.Count Then
         Return False
      ElseIf Not ItemListEquality(Of ResponseFunction, ResponseFunction)(
         o1.myRespFuncs, o2.myRespFuncs, CType(Nothing, IEqualityComparer(Of ResponseFunction))) Then
         Return False
      End If

      Return True

   End Operator

   ''' <inheritDoc />
   Public Overloads Shared Operator <>(
      o1 As ResponseFunctionGroup,
      o2 As ResponseFunctionGroup
      ) As Boolean
      ' This is defined through = so the two operators cannot disagree.
      Return Not (o1 = o2)
   End Operator

#End Region

#End Region

#Region "Serialization"

   ''' <inheritDoc />
   Public Overrides Function Serialize(
      typeTag As Object,
      into As IOutputArchiveNode,
      forAppVersion As Version,
      Optional errLog As Log = Nothing) As Log

      'Save response function ID list
      If Not IsNullOrEmpty(myRespFuncs) Then
         ' An empty list writes no "RespFuncIDs" entry at all.
         into.AddObject(
            "RespFuncIDs",
            ExtractUIDs(myRespFuncs, True)
         )
      End If

      'Save info from base class
      Return MyBase.Serialize(typeTag, into, forAppVersion, [errLog])

   End Function

   ''' <inheritDoc />
   Public Overrides Function Deserialize(
      typeTag As Object,
      from As IInputArchiveNode,
      forAppVersion As Version,
      Optional errLog As Log = Nothing) As Log

      'Reset data in object
      ClearAllData()

      'Load info from base class
      [errLog] = MyBase.Deserialize(typeTag, from, forAppVersion, [errLog])

      'Extract ID list for response functions
      _resData = New ResolveData(ExtractIDList(from, "RespFuncIDs", GUID.ToString))

      ' Only IDs are loaded here. The list stays empty until ResolveResponseFunctionReferences
      ' runs.
      Return [errLog]

   End Function

#End Region

#Region "Event Handlers"

   Private Sub myRespFuncs_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.AddingItem

      'Change event args context
      args.Context = "Addition of " & args.Item.GetTypeAndIDString & " to " & GetTypeAndIDString() & "."

      'Fire event to outside
      RaiseEvent AddingResponseFunction(Me, args)
   End Sub
   Private Sub myRespFuncs_AfterAddingItem(sender As Object, args As ModifyingListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.AfterAddingItem

      'Fire event to outside
      RaiseEvent AfterAddingResponseFunction(Me, args)
   End Sub
   Private Sub myRespFuncs_AddedItem(sender As Object, args As ModifiedListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.AddedItem

      'Raise property changed event for encapsulating class
      RaisePropertyChanged("ResponseFunctions")

      'Fire event to outside
      Dim undo = CreateUndoableListInsert(Of ResponseFunction)(myRespFuncs, AddedResponseFunctionEvent, args,
                                                     Me, "")
      ' The added event is raised only when an undo step could be created.
      If undo IsNot Nothing Then
         RaiseEvent AddedResponseFunction(Me,
            New ModifiedListWithUndoEventArgs(Of ResponseFunction)(args, undo))
      End If

   End Sub
   Private Sub myRespFuncs_AddItemCanceled(
      sender As Object,
      args As ModifyListCanceledEventArgs(Of ResponseFunction)
   ) Handles myRespFuncs.AddItemCanceled

      'Fire event to outside
      RaiseEvent AddResponseFunctionCanceled(Me, args)

   End Sub
   ''' <summary>
   ''' With no listener the handler returns early, so Context is then left unchanged. The adding
   ''' handler, by contrast, always sets it.
   ''' </summary>
   Private Sub myRespFuncs_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.RemovingItem

      'If no-one's listening, leave
      If RemovingResponseFunctionEvent Is Nothing Then Exit Sub

      'Change event args context
      args.Context = "Removal of " & args.Item.GetTypeAndIDString & " from " & GetTypeAndIDString() & "."

      'Fire event to outside
      RaiseEvent RemovingResponseFunction(Me, args)

   End Sub
   Private Sub myRespFuncs_AfterRemovingItem(sender As Object, args As ModifyingListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.AfterRemovingItem

      'Fire event to outside
      RaiseEvent AfterRemovingResponseFunction(Me, args)

   End Sub
   Private Sub myRespFuncs_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.RemovedItem

      'Raise property changed event for encapsulating class
      RaisePropertyChanged("ResponseFunctions")

      'Fire event to outside
      Dim undo = CreateCheckedUndoableListRemove(Of ResponseFunction)(myRespFuncs, RemovedResponseFunctionEvent, args,
                                                     Me, "")
      ' The removed event is raised only when the checked remove produced an undo step.
      If undo IsNot Nothing Then
         RaiseEvent RemovedResponseFunction(Me,
            New ModifiedListWithUndoEventArgs(Of ResponseFunction)(args, undo))
      End If

   End Sub
   Private Sub myRespFuncs_RemoveItemCanceled(
      sender As Object,
      args As ModifyListCanceledEventArgs(Of ResponseFunction)
   ) Handles myRespFuncs.RemoveItemCanceled

      'Fire event to outside
      RaiseEvent RemoveResponseFunctionCanceled(Me, args)

   End Sub
   Private Sub myRespFuncs_MovingItem(sender As Object, args As MovingListItemEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.MovingItem

      'If no-one's listening, leave
      If MovingResponseFunctionEvent Is Nothing Then Exit Sub

      'Change event args context
      args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Me, args)

      'Fire event to outside
      RaiseEvent MovingResponseFunction(Me, args)

   End Sub
   Private Sub myRespFuncs_AfterMovingItem(sender As Object, args As MovingListItemEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.AfterMovingItem

      'Fire event to outside
      RaiseEvent AfterMovingResponseFunction(Me, args)

   End Sub
   ''' <summary>
   ''' PropertyChanged is raised even when nobody listens for the moved event, because only the
   ''' outward event is skipped.
   ''' </summary>
   Private Sub myRespFuncs_MovedItem(sender As Object, args As MovedListItemEventArgs(Of ResponseFunction)) _
      Handles myRespFuncs.MovedItem

      'Raise property changed event for encapsulating class
      RaisePropertyChanged("ResponseFunctions")

      'Fire event to outside
      If MovedResponseFunctionEvent Is Nothing Then Exit Sub
      RaiseEvent MovedResponseFunction(Me,
         New MovedListItemWithUndoEventArgs(Of ResponseFunction)(args,
            CreateComplementaryMethodUndoForMove(Of ResponseFunction)(Me, myRespFuncs, args)))

   End Sub
   Private Sub myRespFuncs_MoveItemCanceled(
      sender As Object,
      args As MoveListItemCanceledEventArgs(Of ResponseFunction)
      ) Handles myRespFuncs.MoveItemCanceled

      'Fire event to outside
      RaiseEvent MoveResponseFunctionCanceled(Me, args)

   End Sub
   Private Sub myRespFuncs_CreateNewItem(forList As Object, ByRef item As ResponseFunction) _
      Handles myRespFuncs.CreateNewItem
      ' A group only references functions that already exist, so the list must never create new
      ' items itself.
      Throw New ApplicationError(
         "Response functions cannot be created by response function groups.  Response function " &
         "groups can only reference those already in existence.")
   End Sub

   Private Sub ApplyOriginalOrder()
      ' Nothing is sorted when no order was saved or the saved order is empty.
      If Not (_resData IsNot Nothing AndAlso _resData._origOrder IsNot Nothing) OrElse
         _resData._origOrder.Count = 0 Then Exit Sub
      ' The sort is applied once, as a stable sort. The list itself was created with
      ' the default sort type.
      myRespFuncs.ApplySort(New IDComparer(_resData._origOrder), SortType.Stable, Nothing)
   End Sub

#End Region

#Region "Private Types/Enumerations"

   ''' <summary>Describes errors that can crop up when verifying response function
   ''' groups</summary>
   Private Enum ERRS As Integer

      ''' <summary>Indicates no selected response functions are assigned to the group</summary>
      NO_RESPONSE_FUNCTIONS = 0

   End Enum

   ''' <summary>
   ''' Allows response functions to resolve their dependencies after reading
   ''' from XML
   ''' </summary>
   Private Class ResolveData
      ''' <summary>
      ''' These are the IDs still waiting for a match. It is Nothing once all are linked.
      ''' </summary>
      Public _toResolve As System.Collections.Generic.ICollection(Of Guid)
      ''' <summary>
      ''' This is the saved member order. Entries are replaced by converted IDs as they are
      ''' resolved.
      ''' </summary>
      Public _origOrder As IList(Of Guid)

      Public Sub New(toResolve As System.Collections.Generic.ICollection(Of Guid))
         _toResolve = toResolve
         ' The order list is a separate copy. It is written to while _toResolve is being
         ' enumerated, and writing into the enumerated List itself would invalidate the For
         ' Each.
         _origOrder = New List(Of Guid)(toResolve)
      End Sub
   End Class

   Private Class IDComparer : Implements IComparer(Of ResponseFunction)

      Private _origOrder As IReadOnlyList(Of Guid) = Nothing
      Public Function Compare(x As ResponseFunction, y As ResponseFunction) As Integer _
         Implements IComparer(Of ResponseFunction).Compare
         ' IndexOf gives -1 for a GUID missing from the saved order, so such functions sort
         ' first. Example: order [A, B, C] with list [C, A] gives indices 2 and 0, so the
         ' result is [A, C].
         Return _origOrder.IndexOf(x.GUID).CompareTo(_origOrder.IndexOf(y.GUID))
      End Function
      Public Sub New(l As IReadOnlyList(Of Guid))
         _origOrder = l
      End Sub
   End Class

#End Region

#Region "Constructors & Disposal"

   ''' <summary>
   ''' Sets up the log entry prototypes of this class.
   ''' </summary>
   Shared Sub New()
      ' The shared constructor fills the prototypes before any instance can log
      ' NO_RESPONSE_FUNCTIONS.
      LOGENTMGR = New LogEntryManager(Of Integer)(GetType(ResponseFunctionGroup), False)
      LOGENTMGR.Prototype(ERRS.NO_RESPONSE_FUNCTIONS) = MakePrototype(LogCategories.Error,
         "{0} has no selected response functions assigned to it.",
         "Every response function group should have a least one selected response function assigned to it.  " &
         "To resolve this problem, assign one or more selected response functions to this group or change the " &
         "selection status of an existing member of the group.",
         New String() {"The type and name of the response function group."})
      LOGENTMGR.AssertEntityType(GetType(ResponseFunctionGroup))
   End Sub

   ''' <summary>
   ''' Initializes a new empty instance of the ResponseFunctionGroup
   ''' object.
   ''' </summary>
   Public Sub New()
      Me.New(String.Empty)
   End Sub

   ''' <summary>
   ''' Initializes a new instance of the ResponseFunctionGroup
   ''' object with the given name.
   ''' </summary>
   ''' <param name="name">The name of the response function group.</param>
   Public Sub New(name As String)
      ' Both flags go to the Entity base. Their meaning is defined there.
      MyBase.New(name, True, True)
   End Sub

   ''' <summary>
   ''' Initializes a new instance of the ResponseFunctionGroup
   ''' object as a copy of another response function group object.
   ''' </summary>
   ''' <param name="copy">Response function group from which to copy initial 
   ''' values.</param>
   ''' <param name="copyUID">True (default) if the copy should have the
   ''' same unique identifier as the original, False if the copy should
   ''' be assigned a new unique identifier.</param>
   Public Sub New(copy As ResponseFunctionGroup, Optional copyUID As Boolean = True)
      MyBase.New(copy, copyUID:=copyUID)

      'Set the list of IDs to resolve to the IDs of all response functions
      'that the copied group refers to
      Dim toResolve = New List(Of Guid)(copy.myRespFuncs.Count)
      ' The copy starts with an empty list. Its members are linked only when
      ' ResolveResponseFunctionReferences is called with a set holding these GUIDs.
      For Each funcgrp In copy.myRespFuncs : toResolve.Add(funcgrp.GUID) : Next
      _resData = New ResolveData(toResolve)

   End Sub

#End Region

End Class
