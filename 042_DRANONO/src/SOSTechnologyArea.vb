' Keeps a technology area's list of technology options in step with the system of systems that
' owns those options, and forwards the list's change notifications as area-level events. The
' options live in myTecOpts. It is exposed both as an undo-aware keyed collection and, through
' _baseOptView, as a read-only collection of the base TechnologyOption type. Options are held by
' reference: copying and deserializing record only their GUIDs in _opts2Resolve, and
' ResolveAllReferences must run afterwards to look them up in the SOS and fill the list. When the
' SOS removes an option that this area holds, the area removes it too, using the SOS's undo pack.
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Identified
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing

''' <summary>
''' Generic base for technology areas which are part of a system-of-systems.
''' </summary>
<Util.TypeName("system of systems technology area")>
Public Class SOSTechnologyArea
Inherits TechnologyArea

Implements ISOSEntity

''' <summary>
''' Each list operation (add, remove, move) has four events: a before event whose args carry a
''' readable Context, an After event, a completed event carrying an undo pack, and a Canceled event.
''' The handlers in the SOS Event Handlers region raise them from the matching events of myTecOpts.
''' </summary>
Public Event AddingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyingListEventArgs(Of SOSTechnologyOption))
Public Event AfterAddingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyingListEventArgs(Of SOSTechnologyOption))
Public Event AddedOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
Public Event AddOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyListCanceledEventArgs(Of SOSTechnologyOption))
Public Event RemovingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyingListEventArgs(Of SOSTechnologyOption))
Public Event AfterRemovingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyingListEventArgs(Of SOSTechnologyOption))
Public Event RemovedOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifiedListWithUndoEventArgs(Of SOSTechnologyOption))
Public Event RemoveOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, ModifyListCanceledEventArgs(Of SOSTechnologyOption))
Public Event MovingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, MovingListItemEventArgs(Of SOSTechnologyOption))
Public Event AfterMovingOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, MovingListItemEventArgs(Of SOSTechnologyOption))
Public Event MovedOption As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, MovedListItemWithUndoEventArgs(Of SOSTechnologyOption))
Public Event MoveOptionCanceled As Common.Events.UtilFuncs.EventHandler(Of SOSTechnologyArea, MoveListItemCanceledEventArgs(Of SOSTechnologyOption))

#Region "SOS Mapping"

''' <summary>
''' WithEvents links mySOS_RemovedTechnologyOption to this SOS; setting the field to Nothing
''' detaches that handler.
''' </summary>
Protected WithEvents mySOS As SystemOfSystems

#End Region

#Region "Technology Options"

''' <summary>
''' WithEvents lets the handlers below forward this list's events; the list is the single store of
''' this area's options.
''' </summary>
Private WithEvents myTecOpts As New _
  UIDObservableKeyedBindingListWithUndo(Of _
                                  SOSTechnologyOption)(8, SortType.Default)

''' <summary>
''' View over myTecOpts that presents the same items as TechnologyOption keyed by Guid, so the
''' base-class Options property reflects every change to the list.
''' </summary>
Private ReadOnly _baseOptView As _
  New KeyedCollectionBaseView(Of Guid,
                                  SOSTechnologyOption,
                                  TechnologyOption) _
  (myTecOpts)

''' <summary>
''' GUIDs of options still to be looked up in the SOS; filled by the copy constructor and
''' Deserialize, then consumed and reset to Nothing by ResolveAllReferences. Nothing means no lookup
''' is pending.
''' </summary>
Private _opts2Resolve As ICollection(Of Guid) = Nothing

#End Region

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSTechnologyArea)(Me, "Name")
        End Get
    End Property


    Public ReadOnly Property SystemOfSystems _
    As SystemOfSystems _
    Implements _
    ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property


    ''' <summary>
    ''' Undo-aware access to the options for callers working with the SOS-specific type; Options
    ''' below is the read-only, base-typed form of the same list.
    ''' </summary>
    Public ReadOnly Property SOSOptions() _
    As IKeyedCollectionWithUndo(Of _
                                Guid,
                                SOSTechnologyOption)
Get
            Return myTecOpts
        End Get
    End Property

    Public Overrides ReadOnly Property Options() _
    As IReadOnlyKeyedCollection(Of _
                                Guid,
                                TechnologyOption)
        Get
            Return _baseOptView
        End Get
    End Property

    ''' <summary>
    ''' The copy gets this area's SOS. Its option list stays empty until ResolveAllReferences runs
    ''' on it, because the copy constructor only records option GUIDs.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Common.Entities.IEntity

        Return New SOSTechnologyArea(Me,
                                     copyUID)
    End Function

    ''' <summary>
    ''' Copies this area into forSOS; the copy's options are later resolved from
    ''' forSOS.TechnologyOptions after each GUID goes through forSOS.ResolveID, so forSOS must hold
    ''' the matching options.
    ''' </summary>
    Public Overridable Overloads Function Clone(forSOS As SystemOfSystems,
                                      Optional copyUid As Boolean = False) _
    As ISOSEntity _
    Implements ISOSEntity.Clone

        Return New SOSTechnologyArea(Me,
                                     forSOS,
                                     copyUid)
    End Function

    ''' <inheritdocs/>
    Public Overrides Sub ResolveAllReferences()
        ' Base references are resolved first, then the pending option GUIDs.
        MyBase.ResolveAllReferences()

        If _opts2Resolve Is Nothing Then Exit Sub
        ' An empty pending list is discarded, so later calls exit at the Nothing check.
        If _opts2Resolve.Count = 0 Then
            _opts2Resolve = Nothing
            Exit Sub
        End If

        Dim opt As SOSTechnologyOption
        For Each optID As Guid In _opts2Resolve
            opt = Nothing
            ' Each GUID is first passed through mySOS.ResolveID, then looked up in
            ' mySOS.TechnologyOptions; the found option is added to myTecOpts in the order the
            ' GUIDs were stored.
            ResolveReference(mySOS.TechnologyOptions,
                             mySOS.ResolveID(optID),
                             opt, Me)
            myTecOpts.Add(opt)
        Next

        ' Clearing the pending set makes a second call a no-op instead of adding the same options
        ' again.
        _opts2Resolve = Nothing
    End Sub

''' <inheritdocs/>
Public Overrides Sub ClearAllData()
MyBase.ClearAllData()
' Events are suspended around the clear so the removal handlers, which raise events and build undo
' records, do not run for each option.
myTecOpts.SuspendEvents()
myTecOpts.Clear()
myTecOpts.ResumeEvents()
End Sub

    ''' <inheritdocs/>
    Public Overrides Sub Detach()
        ' Nulling the WithEvents field first unhooks the SOS removal handler before the base
        ' detaches.
        mySOS = Nothing
        MyBase.Detach()
    End Sub

#Region "Base Equality and HashCodes"

''' <summary>
''' Only another SOSTechnologyArea can be equal; the comparison itself is left to the = operator.
''' </summary>
Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim tec As SOSTechnologyArea = TryCast(obj, SOSTechnologyArea)
        If tec Is Nothing Then Return False
        Return Me = tec
    End Function

''' <summary>
''' Checks base data, then option count as a cheap early exit, then the option lists item by item
''' with idMap passed to the item comparison.
''' </summary>
Public Overrides Function Equals(other As Common.Entities.IEntity,
						 idMap As GUIDMapManager) As Boolean

If other Is Me Then Return True
Dim o2 As SOSTechnologyArea = TryCast(other, SOSTechnologyArea)
If o2 Is Nothing Then Return False
If Not MyBase.Equals(other, idMap) Then Return False
If myTecOpts.Count <> o2.myTecOpts.Count Then Return False

If Not Common.Entities.UtilFuncs.ItemListEquality(Of SOSTechnologyOption,
					   SOSTechnologyOption)(myTecOpts,
									   o2.myTecOpts,
                                                   idMap,
                                                   True) Then Return False

        Return True
    End Function

''' <summary>
''' Same order of checks as the idMap overload, but using the GUID-free comparisons of the base and
''' of the option lists.
''' </summary>
Public Overrides Function NonGUIDEquals(other _
								As _
									Common.Identified.IUniquelyIdentified) _
As _
Boolean

If other Is Me Then Return True
Dim o2 As SOSTechnologyArea = TryCast(other, SOSTechnologyArea)
If o2 Is Nothing Then Return False
If Not MyBase.NonGUIDEquals(other) Then Return False

If myTecOpts.Count <> o2.myTecOpts.Count Then Return False
If Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSTechnologyOption,
					   SOSTechnologyOption)(myTecOpts,
											o2.myTecOpts) _
Then Return False

Return True
End Function

Overloads Shared Operator =(o1 As SOSTechnologyArea,
					o2 As SOSTechnologyArea) As Boolean
' The reference check also covers both operands being Nothing.
If o1 Is o2 Then Return True

' The casts select the TechnologyArea operator for the inherited data. The option lists are then
' compared with no ID map. For example, two areas with matching base data that hold 2 and 3
' options are unequal at the count check.
If Not (CType(o1, TechnologyArea) = CType(o2, TechnologyArea)) _
Then _
Return False

If o1.myTecOpts.Count <> o2.myTecOpts.Count Then Return False
If Not Common.Collections.UtilFuncs.ItemListEquality(Of SOSTechnologyOption,
					   SOSTechnologyOption)(o1.myTecOpts,
											o2.myTecOpts,
											Nothing) _
Then Return False
Return True
End Operator

Overloads Shared Operator <>(o1 As SOSTechnologyArea,
					 o2 As SOSTechnologyArea) As Boolean

Return Not (o1 = o2)
End Operator

#End Region

#Region "Serialization"

''' <inheritdoc/>
Public Overrides Function Serialize(typeTag As Object,
							into As IOutputArchiveNode,
							forAppVersion As Version,
							Optional _
							errLog As Log = Nothing) As Log

' Base data is written first. The options are stored only as their UIDs under the Options name,
' and only when there is at least one, so an area with no options writes no entry.
errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of SOSTechnologyOption)(myTecOpts) Then _
into.AddObject(NameOf(Options), _
			   Common.Identified.UtilFuncs.ExtractUIDs(Of SOSTechnologyOption)(myTecOpts, True))

Return errLog
End Function

''' <inheritdoc/>
Public Overrides Function Deserialize(typeTag As Object,
							  from As IInputArchiveNode,
							  forAppVersion As Version,
							  Optional _
							  errLog As Log = Nothing) As Log

errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

' A missing Options entry yields the empty List default. The GUIDs are only stored here; the
' options themselves are fetched from the SOS in ResolveAllReferences.
_opts2Resolve = _
Common.Serialization.UtilFuncs.ExtractObject(Of _
				  ICollection( _
				  Of Guid))(from,
							NameOf(Options),
							New List(Of Guid),
							Nothing, _
							StringID,
							"No Options")

Return errLog
End Function

#End Region

#Region "SOS Event Handlers"
Private Sub myTecOpts_AddingItem(sender As Object,
						 args As ModifyingListEventArgs(Of  _
						 SOSTechnologyOption)) _
Handles myTecOpts.AddingItem

' With no subscribers, the context string is not built.
If AddingOptionEvent Is Nothing Then Exit Sub
args.Context = "Addition of " + args.Item.GetTypeAndIDString() + _
		   " to " + _
		   GetTypeAndIDString() + "."
RaiseEvent AddingOption(Me, args)
End Sub

Private Sub myTecOpts_AfterAddingItem(sender As Object,
							  args _
							  As _
								  ModifyingListEventArgs( _
								  Of  _
								  SOSTechnologyOption)) _
Handles myTecOpts.AfterAddingItem

RaiseEvent AfterAddingOption(Me, args)
End Sub

Private Sub myTecOpts_AddedItem(sender As Object,
						args As _
							ModifiedListEventArgs (Of  _
							SOSTechnologyOption)) _
Handles myTecOpts.AddedItem
' The property change fires for every add, while AddedOption is raised only when an undo pack was
' created.
MyBase.RaisePropertyChanged(NameOf(Options))
Dim up = Common.Entities.UtilFuncs.CreateUndoableListInsert(Of SOSTechnologyOption)(myTecOpts,
                                 AddedOptionEvent,
                                 args,
                                 Me,
                                 "")
If up IsNot Nothing Then _
RaiseEvent AddedOption(Me,
New ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)(args, up))
End Sub

Private Sub myTecOpts_AddItemCanceled(sender As Object,
							  args As  _
								  ModifyListCanceledEventArgs(Of  _
								  SOSTechnologyOption)) _
Handles myTecOpts.AddItemCanceled

RaiseEvent AddOptionCanceled(Me, args)
End Sub

Private Sub myTecOpts_RemovingItem(sender As Object,
						   args As  _
							   ModifyingListEventArgs(Of  _
							   SOSTechnologyOption)) _
Handles myTecOpts.RemovingItem

' Same early exit as for adding: no subscribers means no context string.
If RemovingOptionEvent Is Nothing Then Exit Sub
args.Context = "Removal of " + args.Item.GetTypeAndIDString() + _
		   " from " + GetTypeAndIDString() + "."
RaiseEvent RemovingOption(Me, args)
End Sub

Private Sub myTecOpts_AfterRemovingItem(sender As Object,
								args _
								As _
									ModifyingListEventArgs( _
									Of  _
									SOSTechnologyOption)) _
Handles myTecOpts.AfterRemovingItem

RaiseEvent AfterRemovingOption(Me, args)
End Sub

Private Sub myTecOpts_RemovedItem(sender As Object,
						  args As  _
							  ModifiedListEventArgs(Of  _
							  SOSTechnologyOption)) _
Handles myTecOpts.RemovedItem
' As with adds, the property change is unconditional and RemovedOption needs a non-null undo pack.
MyBase.RaisePropertyChanged(NameOf(Options))
Dim up = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of SOSTechnologyOption)(myTecOpts,
                                        RemovedOptionEvent,
                                        args,
                                        Me,
                                        "")
If up IsNot Nothing Then _
RaiseEvent RemovedOption(Me,
New ModifiedListWithUndoEventArgs(Of SOSTechnologyOption)(args, up))
End Sub

Private Sub myTecOpts_RemoveItemCanceled(sender As Object,
								 args As  _
									 ModifyListCanceledEventArgs(Of  _
									 SOSTechnologyOption)) _
Handles myTecOpts.RemoveItemCanceled

RaiseEvent RemoveOptionCanceled(Me,
							args)
End Sub

Private Sub myTecOpts_MovingItem(sender As Object,
						 args As  _
							 MovingListItemEventArgs(Of  _
							 SOSTechnologyOption)) _
Handles myTecOpts.MovingItem

' Skips building the move context when nobody listens.
If MovingOptionEvent Is Nothing Then Exit Sub
args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of  _
								 SOSTechnologyOption)(Me,
												args)
RaiseEvent MovingOption(Me, args)
End Sub

Private Sub myTecOpts_AfterMovingItem(sender As Object,
							  args _
							  As _
								  MovingListItemEventArgs(Of  _
								  SOSTechnologyOption)) _
Handles myTecOpts.AfterMovingItem

RaiseEvent AfterMovingOption(Me, args)
End Sub

Private Sub myTecOpts_MovedItem(sender As Object,
						args As  _
							MovedListItemEventArgs(Of  _
							SOSTechnologyOption)) _
Handles myTecOpts.MovedItem
' The same Options name raised for adds and removes is raised for reorders.
MyBase.RaisePropertyChanged(NameOf(Options))
' Without subscribers, the undo pack for the move is not built.
If MovedOptionEvent Is Nothing Then Exit Sub

Dim up As IUndoPack = _
	Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of  _
										 SOSTechnologyOption)(Me,
                                                                 myTecOpts,
                                                                 args)
RaiseEvent MovedOption(Me,
				   New  _
					   MovedListItemWithUndoEventArgs(Of  _
													  SOSTechnologyOption)(args,
																		up))
End Sub

Private Sub myTecOpts_MoveItemCanceled(sender As Object,
							   args As  _
								   MoveListItemCanceledEventArgs(Of  _
								   SOSTechnologyOption)) _
Handles myTecOpts.MoveItemCanceled

RaiseEvent MoveOptionCanceled(Me, args)
End Sub

Private Sub myTecOpts_CreateNewItem(forList As Object,
							ByRef item As SOSTechnologyOption) _
Handles myTecOpts.CreateNewItem
' Options belong to the SOS, so this list must never create one itself; callers add existing SOS
' options instead.
Throw New ApplicationError("A technology area cannot create new " &
"technology options via its collection.")
End Sub

Private Sub mySOS_RemovedTechnologyOption(sender As  _
SystemOfSystems,
								  args As  _
								  ModifiedListWithUndoEventArgs _
(Of SOSTechnologyOption)) Handles mySOS.RemovedTechnologyOption

' Only options held by this area are removed. Passing args.UndoPack records this removal in the
' same undo pack as the SOS removal that triggered it.
If Not myTecOpts.Contains(args.Item) Then Exit Sub
myTecOpts.Remove(args.Item, args.UndoPack)
End Sub
#End Region

Public Sub New(sos As SystemOfSystems)

' Delegates with an empty name.
MyClass.New(sos, String.Empty)
End Sub

''' <summary>
''' Standard constructor.
''' </summary>
''' <param name="sos">System of systems containing this entity.</param>
''' <param name="name">Name of the area.</param>
Public Sub New(sos As SystemOfSystems,
	   name As String)

' The public constructors pass False as the base's third argument; the protected
' overload passes its noBaselineOpt flag instead.
MyBase.New(sos,
	   name,
	   False)

' Set after the base constructor runs, so the SOS handler is hooked only once the base part
' exists.
mySOS = sos
End Sub

Protected Sub New(sos As SystemOfSystems,
		  name As String,
		  noBaselineOpt As Boolean)

' For subclasses that need to choose the base's third argument, which the public constructors fix
' at False.
MyBase.New(sos,
	   name,
	   noBaselineOpt)

mySOS = sos

End Sub

''' <summary>
    ''' Copy constructor. Entity operates on the parameter-provided SOS instance.
    ''' </summary>
    Public Sub New(copy As SOSTechnologyArea,
		  forSOS As SystemOfSystems,
		  Optional copyUID As Boolean = True)

        MyBase.New(copy,
                    forSOS,
		copyUID)

        mySOS = forSOS

        ' Options are not copied. Only their GUIDs are kept, so they can be resolved against
        ' forSOS, which may differ from the SOS of the copied area. Here copyUID defaults to True,
        ' unlike the other copy constructor and both Clone methods.
        _opts2Resolve =
            New List(Of Guid)(copy.myTecOpts.Count)
        For Each opt As SOSTechnologyOption In copy.myTecOpts
            _opts2Resolve.Add(opt.GUID)
        Next

    End Sub

    Public Sub New(copy As SOSTechnologyArea,
						Optional copyUID As Boolean = False)

        ' Keeps the source's SOS; copyUID defaults to False here.
        Me.New(copy,
		copy.SystemOfSystems,
		copyUID)

    End Sub

End Class
