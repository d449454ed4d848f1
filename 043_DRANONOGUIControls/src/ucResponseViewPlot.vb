' A plot control base that keeps an undo-aware, keyed list of response functions plus a current
' response set, and re-raises each list change (adding, removing, moving and their cancel and
' after stages) as its own event with itself as sender. Adding or removing a function, setting
' ResponseSet, or loading only sets NeedIdleRefresh; RefreshContents then calls RebuildChart.
' RebuildChart, ResetTitles and SupportsMultipleResponseFunctions throw here, so a derived control
' must override all three. Each added function's ID and units change events are routed to
' ResetTitles until the function leaves the list or the control is disposed. Add and remove
' handlers record their changes in undo packs, and a control that supports one function drops all
' others into the same pack on each add.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports Common.Entities
Imports Common.Events
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Undoing
Imports DRANONO.Time
Imports DRANONO.GUI.Controls.ucResponseViewPlot
Imports Common.Identified

''' <summary>
''' Derived plot controls supply the chart drawing and titles; this class supplies list management,
''' undo recording and refresh scheduling.
''' </summary>
Public Class ucResponseViewPlot
    Inherits ucViewManaged


#Region " Shared types, constants, variables, and methods "


#End Region


#Region " Shared and instance constructors and destructors "


    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    ''' <summary>
    ''' This handler is attached through Handles Me, so it runs whenever the add handler below
    ''' raises AddedResponseFunction, after any other functions have been removed.
    ''' </summary>
    Private Sub ucResponseViewPlot_AddedResponseFunction(ByVal sender As ucResponseViewPlot, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ResponseFunction)) Handles Me.AddedResponseFunction
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' Runs whenever the remove handler below raises RemovedResponseFunction, scheduling a redraw
    ''' rather than rebuilding at once.
    ''' </summary>
    Private Sub ucResponseViewPlot_RemovedResponseFunction(ByVal sender As ucResponseViewPlot, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of ResponseFunction)) Handles Me.RemovedResponseFunction
        NeedIdleRefresh = True
    End Sub

#End Region

#Region " Events that consumers can sink "

    Public Event AddingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyingListEventArgs(Of ResponseFunction))
    Public Event AfterAddingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyingListEventArgs(Of ResponseFunction))
    Public Event AddedResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifiedListWithUndoEventArgs(Of ResponseFunction))
    Public Event AddResponseFunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyListCanceledEventArgs(Of ResponseFunction))
    Public Event RemovingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyingListEventArgs(Of ResponseFunction))
    Public Event AfterRemovingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyingListEventArgs(Of ResponseFunction))
    Public Event RemovedResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifiedListWithUndoEventArgs(Of ResponseFunction))
    Public Event RemoveResponseFunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, ModifyListCanceledEventArgs(Of ResponseFunction))
    Public Event MovingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, MovingListItemEventArgs(Of ResponseFunction))
    Public Event AfterMovingResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, MovingListItemEventArgs(Of ResponseFunction))
    Public Event MovedResponseFunction As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, MovedListItemWithUndoEventArgs(Of ResponseFunction))
    Public Event MoveResponseFunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of ucResponseViewPlot, MoveListItemCanceledEventArgs(Of ResponseFunction))

#End Region

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive the list's events; the reference is set to
    ''' Nothing in OnDisposed after the per-item handlers are detached.
    ''' </summary>
    Protected WithEvents myRespFuncs As New UIDObservableKeyedBindingListWithUndo(Of ResponseFunction)(0, Common.Collections.SortType.Default)
    Protected _currRespSet As ResponseSet
    ''' <summary>
    ''' Starts True, so the first Redraw = True assignment is a no-op and does not rebuild.
    ''' </summary>
    Private _redraw As Boolean = True

#Region " UltraPanel events "

    ''' <summary>
    ''' Called by RefreshContents and by the Redraw setter; the base version throws, so a derived
    ''' control must override it.
    ''' </summary>
    Public Overridable Sub RebuildChart()
        Throw New ApplicationError("Control type """ & Me.GetType().Name & """ has not overridden the RebuildChart method which is required by the ucResponseViewPlot base class.")
    End Sub
#End Region

#Region " Properties:  consumers can test, set, get, or reset "

#Region " Indexers "

    ''' <summary>
    ''' Setting the current value does nothing. Setting True with rebuild left at its default
    ''' rebuilds at once, so Redraw(False) = True only stores the flag, and setting False never
    ''' rebuilds.
    ''' </summary>
    <Browsable(False)>
    Public Property Redraw(Optional ByVal rebuild As Boolean = True) As Boolean
        Get
            Return _redraw
        End Get
        Set(value As Boolean)
            If _redraw = value Then Exit Property
            _redraw = value
            If rebuild AndAlso value Then RebuildChart()
        End Set
    End Property

#End Region

#Region " Standard "

    ''' <summary>
    ''' Exposes the internal list through its interface, so additions and removals made by consumers
    ''' pass through the myRespFuncs handlers below.
    ''' </summary>
    <Browsable(False)>
    Public Overridable ReadOnly Property ResponseFunctions() As IKeyedCollectionWithUndo(Of Guid, ResponseFunction)
        Get
            Return myRespFuncs
        End Get
    End Property

    <Browsable(False)>
    Public Property ResponseSet() As ResponseSet
        Get
            Return _currRespSet
        End Get
        Set(ByVal value As ResponseSet)
            ' The comparison is by reference: assigning the same instance again does not schedule
            ' a refresh.
            If value Is _currRespSet Then Exit Property
            _currRespSet = value
            ' The chart is rebuilt later, on idle, rather than on each assignment.
            NeedIdleRefresh = True
        End Set
    End Property

#End Region

#Region " Derived "

    ''' <summary>
    ''' Read on every addition to the list, so a derived control that does not override it fails
    ''' inside the add handler.
    ''' </summary>
    Public Overridable ReadOnly Property SupportsMultipleResponseFunctions() As Boolean
        Get
            Throw New ApplicationError("Control type """ & Me.GetType().Name & """ has not overridden the SupportsMultipleResponseFunctions method which is required by the ucResponseViewPlot base class.")
        End Get
    End Property

#End Region

#End Region

#Region " Methods:  consumers can invoke "

    ''' <summary>
    ''' Calls RebuildChart without checking the Redraw flag.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        RebuildChart()
    End Sub

#End Region

#Region " Event handlers "


    Protected Overrides Sub OnLoad(e As EventArgs)

        MyBase.OnLoad(e)
        ' Schedules the first chart build once the base load has run.
        NeedIdleRefresh = True
    End Sub
    ''' <summary>
    ''' Base disposal runs first; afterwards the handlers are detached so that functions still in
    ''' the list hold no delegates to this control.
    ''' </summary>
    Protected Overrides Sub OnDisposed(ByVal e As System.EventArgs)

        MyBase.OnDisposed(e)
        For Each respFunc As ResponseFunction In myRespFuncs
            RemoveHandler respFunc.ChangedStringID, AddressOf respFunc_ChangedStringID
            RemoveHandler respFunc.ChangedUnits, AddressOf respFunc_ChangedUnits
        Next respFunc
        myRespFuncs = Nothing
    End Sub


#End Region

#Region " Private methods "

    ''' <summary>
    ''' Called whenever a function in the list changes its string ID or units; the base version
    ''' throws.
    ''' </summary>
    Protected Overridable Sub ResetTitles()
        Throw New ApplicationError("Control type """ & Me.GetType().Name & """ has not overridden the ResetTitles method which is required by the ucResponseViewPlot base class.")
    End Sub

    Private Sub myRespFuncs_AddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ResponseFunction)) Handles myRespFuncs.AddingItem
        ' The context string is set before forwarding so that subscribers see the plot-specific
        ' description.
        args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to response viewer plot."
        RaiseEvent AddingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_AfterAddingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ResponseFunction)) Handles myRespFuncs.AfterAddingItem
        RaiseEvent AfterAddingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_AddedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ResponseFunction)) Handles myRespFuncs.AddedItem
        ' These subscriptions are paired with the RemoveHandler calls in the removed handler and
        ' in OnDisposed.
        AddHandler args.Item.ChangedStringID, AddressOf respFunc_ChangedStringID
        AddHandler args.Item.ChangedUnits, AddressOf respFunc_ChangedUnits

        ' Reusing the list's last undo pack joins this insert to an operation already in progress;
        ' a new pack is made only when none exists.
        Dim undo As IUndoPack = myRespFuncs.LastUndoPack
        If undo Is Nothing Then undo = New UndoPack("Add " & args.Item.GetTypeAndIDString() & " to response viewer plot.")

        ' The insert is recorded before any removals, so the pack replays in the order the changes
        ' happened.
        undo.Add(New UndoableListInsert(Of ResponseFunction)(myRespFuncs, args.Item, args.Index, "Add " & args.Item.GetTypeAndIDString() & " to response viewer plot."))

        ' For a single-function control, every other function is removed through the same undo
        ' pack, so undoing the add also restores them.
        If Not SupportsMultipleResponseFunctions Then
            If myRespFuncs.Count > 1 Then
                ' Other items are gathered first because removing them while enumerating
                ' myRespFuncs would change the collection being iterated. Example: list holds A,
                ' then B is added; toDel becomes [A], and A is removed, leaving only B.
                Dim toDel As New Common.Collections.List(Of ResponseFunction)(myRespFuncs.Count)
                For Each respFunc As ResponseFunction In myRespFuncs
                    If respFunc Is args.Item Then Continue For
                    toDel.Add(respFunc)
                Next respFunc
                For Each respFunc As ResponseFunction In toDel
                    myRespFuncs.Remove(respFunc, undo)
                Next respFunc
            End If
        End If

        ' The wrapped args carry the undo pack that now holds the insert and any removals.
        RaiseEvent AddedResponseFunction(Me, New ModifiedListWithUndoEventArgs(Of ResponseFunction)(args, undo))
    End Sub

    Private Sub myRespFuncs_AddItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ResponseFunction)) Handles myRespFuncs.AddItemCanceled
        RaiseEvent AddResponseFunctionCanceled(Me, args)
    End Sub

    Private Sub myRespFuncs_RemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ResponseFunction)) Handles myRespFuncs.RemovingItem
        ' With no subscribers, the context string is not built.
        If RemovingResponseFunctionEvent Is Nothing Then Exit Sub

        args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from response viewer plot."

        RaiseEvent RemovingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_AfterRemovingItem(ByVal sender As Object, ByVal args As Common.Events.ModifyingListEventArgs(Of ResponseFunction)) Handles myRespFuncs.AfterRemovingItem
        RaiseEvent AfterRemovingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_RemovedItem(ByVal sender As Object, ByVal args As Common.Events.ModifiedListEventArgs(Of ResponseFunction)) Handles myRespFuncs.RemovedItem
        RemoveHandler args.Item.ChangedStringID, AddressOf respFunc_ChangedStringID
        RemoveHandler args.Item.ChangedUnits, AddressOf respFunc_ChangedUnits

        ' As with additions, an existing undo pack is reused so that removals made inside a larger
        ' operation, such as the single-function cleanup above, join that operation's pack.
        Dim undo As IUndoPack = myRespFuncs.LastUndoPack
        If undo Is Nothing Then
            If RemovedResponseFunctionEvent Is Nothing Then Exit Sub
            undo = New UndoPack("Remove " & args.Item.GetTypeAndIDString() & " from response viewer plot.")
        End If
        ' Records the removal with its original index so an undo can reinsert the function at the
        ' same position.
        undo.Add(New CheckedUndoableListRemove(Of ResponseFunction)(myRespFuncs, args.Item, args.Index, "Remove " & args.Item.GetTypeAndIDString() & " from response viewer plot."))

        RaiseEvent RemovedResponseFunction(Me, New ModifiedListWithUndoEventArgs(Of ResponseFunction)(args, undo))
    End Sub

    Private Sub myRespFuncs_RemoveItemCanceled(ByVal sender As Object, ByVal args As Common.Events.ModifyListCanceledEventArgs(Of ResponseFunction)) Handles myRespFuncs.RemoveItemCanceled
        RaiseEvent RemoveResponseFunctionCanceled(Me, args)
    End Sub

    Private Sub myRespFuncs_MovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of ResponseFunction)) Handles myRespFuncs.MovingItem
        ' With no subscribers, no context string is built; it names both the old and the new
        ' index.
        If MovingResponseFunctionEvent Is Nothing Then Exit Sub
        args.Context = "Move of " & args.Item.GetTypeAndIDString() & " in response viewer plot from index " & args.Index & " to " & args.NewIndex & "."
        RaiseEvent MovingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_AfterMovingItem(ByVal sender As Object, ByVal args As Common.Databinding.MovingListItemEventArgs(Of ResponseFunction)) Handles myRespFuncs.AfterMovingItem
        RaiseEvent AfterMovingResponseFunction(Me, args)
    End Sub

    Private Sub myRespFuncs_MovedItem(ByVal sender As Object, ByVal args As Common.Databinding.MovedListItemEventArgs(Of ResponseFunction)) Handles myRespFuncs.MovedItem
        ' The move undo is built only when someone subscribes, from the list and the move
        ' arguments.
        If MovedResponseFunctionEvent Is Nothing Then Exit Sub
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove("viewer plot from index ", Me.myRespFuncs, args)

        RaiseEvent MovedResponseFunction(Me, New Common.Databinding.MovedListItemWithUndoEventArgs(Of ResponseFunction)(args, undo))
    End Sub

    Private Sub myRespFuncs_MoveItemCanceled(ByVal sender As Object, ByVal args As Common.Databinding.MoveListItemCanceledEventArgs(Of ResponseFunction)) Handles myRespFuncs.MoveItemCanceled
        RaiseEvent MoveResponseFunctionCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Throwing here stops the list from creating new response functions itself; only existing
    ''' functions can be added to a plot.
    ''' </summary>
    Private Sub myRespFuncs_CreateNewItem(ByVal forList As Object, ByRef item As ResponseFunction) Handles myRespFuncs.CreateNewItem
        Throw New ApplicationError("Response functions cannot be created by response function viewer plots.  Response function viewer plots can only reference those already in existence.")
    End Sub

    ''' <summary>
    ''' A change to any listed function's ID makes the derived control rebuild its titles.
    ''' </summary>
    Private Sub respFunc_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String))
        ResetTitles()
    End Sub


    ''' <summary>
    ''' Units changes also change the titles, so they take the same path as ID changes.
    ''' </summary>
    Private Sub respFunc_ChangedUnits(ByVal sender As ResponseFunction, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String))
        ResetTitles()
    End Sub

#End Region

End Class
