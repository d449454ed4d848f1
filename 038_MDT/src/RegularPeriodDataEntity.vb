Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

'''<summary>
'''Inherited implementation of the <see cref="IRegularPeriodData"/> interface.
'''</summary>
Public MustInherit Class RegularPeriodDataEntity
  Inherits Entity
  Implements IRegularPeriodData

#Region "Local Types"

  Private Enum ERRS
    NEGATIVE_LOAD_VALUES
  End Enum

#End Region

#Region "Events"

  ''' <inheritdoc/>
  ''' <remarks>This event conflicts with the <see cref="Entities.Entity"/>"ChangedEvent" event since this is an encapsulated event reference.  <see cref="ChangedLoadDataListEvent"/> will be called for each property change that is intended to cause the model to be regenerated. However, it does not signify the time to redraw the model.  Use <see cref="ChangedEvent"/> in conjunction with hidden properties instead.</remarks>
  Public Event ChangedLoadDataList(sender As IRegularPeriodData, args As ModifiedValueWithUndoEventArgs(Of IListWithUndo(Of Double))) Implements IRegularPeriodData.ChangedLoadDataList
  ''' <inheritdoc/>
  Public Event AfterChangingLoadDataList(sender As IRegularPeriodData, args As ModifyingValueEventArgs(Of IListWithUndo(Of Double))) Implements IRegularPeriodData.AfterChangingLoadDataList
  ''' <inheritdoc/>
  Public Event ChangeLoadDataListCanceled(sender As IRegularPeriodData, args As ModifyValueCanceledEventArgs(Of IListWithUndo(Of Double))) Implements IRegularPeriodData.ChangeLoadDataListCanceled
  ''' <inheritdoc/>
  Public Event ChangingLoadDataList(sender As IRegularPeriodData, args As ModifyingValueEventArgs(Of IListWithUndo(Of Double))) Implements IRegularPeriodData.ChangingLoadDataList

  ''' <inheritdoc/>
  Public Event ChangingLoadDataListItem(sender As IRegularPeriodData, args As ModifyingListValueEventArgs(Of Double)) Implements IRegularPeriodData.ChangingLoadDataListItem
  ''' <inheritdoc/>
  Public Event AfterChangingLoadDataListItem(sender As IRegularPeriodData, args As ModifyingListValueEventArgs(Of Double)) Implements IRegularPeriodData.AfterChangingLoadDataListItem
  ''' <inheritdoc/>
  Public Event ChangedLoadDataListItem(sender As IRegularPeriodData, args As ModifiedListValueWithUndoEventArgs(Of Double)) Implements IRegularPeriodData.ChangedLoadDataListItem
  ''' <inheritdoc/>
  Public Event ChangeLoadDataListItemCanceled(sender As IRegularPeriodData, args As ModifyListValueCanceledEventArgs(Of Double)) Implements IRegularPeriodData.ChangeLoadDataListItemCanceled


#End Region

#Region "Static"

  ''' <summary>The log entry manager for the log entries of this type.</summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(RegularPeriodDataEntity), False)

  ''' <summary>A <see cref="PropertyInfo"/> for the <see cref="LoadDataList"/> property.</summary>
  Private Shared ReadOnly LOADDATA_PROP As PropertyInfo = GetType(RegularPeriodDataEntity).GetProperty(NameOf(LoadDataList), Type.EmptyTypes)

  '''<summary>All serialization tags used for the main load data that was stored in this object for serialization version 2.0 and below.</summary>
  Public Shared ReadOnly DATA_TAGS As String() = {"Data", "ResourceData", "LoadData"}

  Shared Sub New()
    ' Argument {0} is the type and name of this entity, and {1} is the type and ID of its owner.
    ' This matches the call in CheckForNegativeLoad.
    LOGENTMGR.Prototype(ERRS.NEGATIVE_LOAD_VALUES) = MakePrototype(CType(9, LogCategories), "{0} of {1} has negative load values in it.",
        "Negative load is not permitted in the simulation. If other load sections exist and the result is an overall negative load at any given time, the simulation would crash.  To avoid this, negative loads are not allowed at any level.",
        {"The type and name of this load configuration.", "The load section to which this load configuration belongs."})
    LOGENTMGR.AssertEntityType(GetType(RegularPeriodDataEntity))
  End Sub

#End Region

#Region "Member variables"

  Private WithEvents myLoadData As ObservableBindingListWithUndo(Of Double)

  'Variables for caching the load data's min/mean/max
  Private _lStatCache As Common.Tuples.Tuple(Of Double, Double, Double) = Nothing

  'Owner is a navigational property and therefore not serialized
  Private WithEvents myOwner As ILoadContainer

#End Region

#Region "Properties"

  ''' <inheritdoc/>
  Public ReadOnly Property Owner As ILoadContainer Implements IRegularPeriodData.Owner
    Get
      Return myOwner
    End Get
  End Property

  ''' <inheritdoc/>
  Public Property LoadDataList As IListWithUndo(Of Double) Implements IRegularPeriodData.LoadDataList
    Get
      Return myLoadData
    End Get
    Set(ByVal value As IListWithUndo(Of Double))
      ' A plain assignment still goes through the undoable change path, using a fresh, empty undo
      ' pack.
      LoadDataList(New UndoPack("")) = value
    End Set
  End Property

  ''' <inheritdoc/>
  Public WriteOnly Property LoadDataList(undos As IUndoPack) As IListWithUndo(Of Double) Implements IRegularPeriodData.LoadDataList
    Set(ByVal value As IListWithUndo(Of Double))
      Dim currentData As IListWithUndo(Of Double) = myLoadData
      ' The old list is captured before the change so the undo record can restore it. ResetData is
      ' the step that applies the new value.
      UndoManager.ExecuteUndoablePropertyChange(Of IRegularPeriodData, IListWithUndo(Of Double))(Me, "Regular Data", "LoadData",
                                                         currentData, value, Sub(v) ResetData(v),
                                                         ChangingLoadDataListEvent, AfterChangingLoadDataListEvent,
                                                         ChangedLoadDataListEvent, ChangeLoadDataListCanceledEvent,
                                                         Sub(s) MyBase.RaisePropertyChanged(s), LOADDATA_PROP, "load data change",
                                                         Common.Entities.UtilFuncs.BuildChangeDescription(Of IListWithUndo(Of Double))("Load data", Me,
                                                                           myLoadData, value), undos, Nothing, True)
    End Set
  End Property

  ''' <summary>
  ''' Returns a <see cref="Common.Tuples.Tuple(Of Double, Double, Double)"/> of the minimum, mean and maximum of the actual 
  ''' load values over the entire period. If the period is flagged as a representative period
  ''' these values reflect the max, min and mean of the data * the repeat value * the load factor.
  ''' </summary>
  Public ReadOnly Property LoadValues As Common.Tuples.Tuple(Of Double, Double, Double) Implements IRegularPeriodData.LoadValues
    Get
      ' The stats stay cached until ClearLoadStatCache or ResetData runs. ComputeLoadStats
      ' receives the whole entity, not just the list. That is why changes to the owner's interval
      ' and period clear the cache as well.
      If _lStatCache Is Nothing Then
        _lStatCache = ComputeLoadStats(Me)
      End If
      Return _lStatCache
    End Get
  End Property

#End Region

#Region "IRegularPeriodData Virtual Methods"

  ''' <summary>Checks whether the load data holds negative values and logs an entry if it does.</summary>
  Public Overridable Function CheckForNegativeLoad(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' The first item of LoadValues is the minimum. A single negative value anywhere in the data is
    ' enough to log the entry.
    If LoadValues.First < 0 Then
      LOGENTMGR.AddEntryIf(Of String)(ERRS.NEGATIVE_LOAD_VALUES, errLog, Me, Driver.LogEntryRegistry,
          FirstCharUpper(GetTypeAndIDString()), Common.Entities.UtilFuncs.GetTypeAndIDString(myOwner))
    End If
    Return errLog
  End Function

#End Region

#Region "IRegularPeriodData Method Overrides"

  ''' <inheritdoc/>
  Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <inheritdoc/>
  Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Int32, String))
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
  End Sub

  ''' <inheritdoc/>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The base checks run first; the negative-load check then adds its entry to the same log.
    errLog = MyBase.VerifyUsability(errLog)
    Return CheckForNegativeLoad(errLog)
  End Function

  ''' <inheritdoc/>
  Public Function ResizeDataList(ndp As Integer, Optional defaultVal As Double = 0) As IListWithUndo(Of Double) Implements IRegularPeriodData.ResizeDataList
    If Me.myLoadData Is Nothing Then
      ' With no list yet, a new list of ndp copies of defaultVal is returned but not stored. For
      ' example, ndp 3 with default 0 gives {0, 0, 0}.
      Return New ObservableBindingListWithUndo(Of Double)(Enumerable.Repeat(defaultVal, ndp), 0, SortType.ASCENDING)
    ElseIf myLoadData.Count = ndp Then
      ' The list is returned unchanged when it already has ndp values, and the cache is left
      ' alone.
      Return myLoadData
    Else
      ' A change in count changes the minimum, mean and maximum, so the cache is cleared before
      ' resizing.
      ClearLoadStatCache()
      If myLoadData.Count > ndp Then
        ' Events are suspended while values are trimmed from the end. This way the item handlers
        ' do not run once for each removed value.
        myLoadData.SuspendEvents()
        While myLoadData.Count > ndp
          myLoadData.RemoveAt(myLoadData.Count - 1)
        End While
        myLoadData.ResumeEvents()
      ElseIf myLoadData.Count < ndp Then
        ' New values are appended at the end with defaultVal, again with events suspended.
        myLoadData.SuspendEvents()
        While myLoadData.Count < ndp
          myLoadData.Add(defaultVal)
        End While
        myLoadData.ResumeEvents()
      End If
      Return myLoadData
    End If
  End Function

  ''' <summary>Replaces the leading load values with the values of the given column.</summary>
  Public Overridable Sub PopulateDataFromList(csvData As IList(Of IList(Of Double)), Optional col As Integer = 0)
    If csvData IsNot Nothing AndAlso csvData.Count >= 1 AndAlso col < csvData.Count Then
      ClearLoadStatCache()
      Dim ts As IList(Of Double) = csvData(col)
      ' The column passed in is trimmed in place, so the caller's list loses its surplus values.
      ' The load data is never made longer than it already is.
      While myLoadData.Count < ts.Count
        ts.RemoveAt(ts.Count - 1)
      End While
      Dim loadDataT As List(Of Double) = New List(Of Double)(myLoadData)
      ' The column has been trimmed to at most the current count, so this removal stays in range.
      ' For example, with 8 stored values and a 3-value column, the first 3 values are replaced
      ' and the last 5 are kept. A 10-value column is cut to its first 8 values.
      loadDataT.RemoveRange(0, ts.Count)
      loadDataT.InsertRange(0, ts)
      Me.LoadDataList = New ObservableBindingListWithUndo(Of Double)(loadDataT, 0, SortType.ASCENDING)
    End If
  End Sub

#End Region

#Region "Equality"

  ''' <inheritdoc/>
  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim o As RegularPeriodDataEntity = TryCast(obj, RegularPeriodDataEntity)
    If o Is Nothing Then Return False
    ' This defers to the = operator, which checks entity identity and then the load values.
    Return Me = o
  End Function

  ''' <inheritdoc/>
  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim o As RegularPeriodDataEntity = TryCast(other, RegularPeriodDataEntity)
    If o Is Nothing Then Return False
    If Not MyBase.Equals(other, idMap) Then Return False
    Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myLoadData, o.myLoadData, Nothing)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function NonGUIDEquals([other] As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim o As RegularPeriodDataEntity = TryCast(other, RegularPeriodDataEntity)
    If o Is Nothing Then Return False
    If Not MyBase.NonGUIDEquals(other) Then Return False
    Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(Me.myLoadData, o.myLoadData, Nothing)
  End Function

  ''' <summary>
  ''' Tests the equality of 2 regularly data'd periods.
  ''' </summary>
  ''' <param name="o1">The 1st period to test.</param>
  ''' <param name="o2">The 2nd period to test.</param>
  ''' <returns>True if the periods are equal, false otherwise.</returns>
  Public Shared Overloads Operator =(ByVal o1 As RegularPeriodDataEntity, ByVal o2 As RegularPeriodDataEntity) As Boolean
    ' Identity is compared first; the values are compared only when the identity matches.
    If Not DirectCast(o1, Entity) = DirectCast(o2, Entity) Then Return False 'The identifying information in Entity should be good enough.
    Return Common.Collections.UtilFuncs.ItemListEquality(Of Double, Double)(o1.myLoadData, o2.myLoadData, Nothing)
  End Operator

  ''' <summary>
  ''' Tests the inequality of 2 regularly data'd periods.
  ''' </summary>
  ''' <param name="o1">The 1st period to test.</param>
  ''' <param name="o2">The 2st period to test.</param>
  ''' <returns>True if the identification and non-identification information mismatches at all, false otherwise.</returns>
  Public Shared Overloads Operator <>(ByVal o1 As RegularPeriodDataEntity, ByVal o2 As RegularPeriodDataEntity) As Boolean
    Return Not o1 = o2
  End Operator

#End Region

#Region "Serialization"

  Public Overloads Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' Nothing is written for a null or empty list.
    If Not IsNullOrEmpty(Me.LoadDataList) Then into.AddObject(DATA_TAGS(0), Me.LoadDataList.ToList())
    Return errLog
  End Function

  Public Overloads Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Dim ld As IEnumerable(Of Double) = Nothing
    ' The tags are tried in order and the first one found wins. Serialize writes only the first
    ' tag; the others are read so that older files still load.
    For Each tag As String In DATA_TAGS
      ld = from.ExtractObject(tag, ld, Nothing, "", "")
      If ld IsNot Nothing Then Exit For
    Next
    ' If no tag is present, the result is an empty list. This matches Serialize, which writes
    ' nothing for an empty list, so empty data loads back as empty.
    If ld Is Nothing Then ld = New Generic.List(Of Double)
    ' The field is set directly, so loading raises no change events and records no undo.
    myLoadData = New ObservableBindingListWithUndo(Of Double)(ld, 0, SortType.ASCENDING)
    ClearLoadStatCache()
    Return errLog
  End Function

#End Region

#Region "Non-IRegularPeriodData Methods"

  ''' <summary>
  ''' The stats are recomputed on the next read of LoadValues.
  ''' </summary>
  Protected Sub ClearLoadStatCache()
    _lStatCache = Nothing
  End Sub

  Protected Sub ResetData(val As IListWithUndo(Of Double))
    ' A list that is already observable is kept as it is. Any other list is wrapped in a new
    ' observable list, because the item handlers below need that type. Assigning to a WithEvents
    ' field moves those handlers to the new list.
    Dim newData As ObservableBindingListWithUndo(Of Double) = TryCast(val, ObservableBindingListWithUndo(Of Double))
    myLoadData = If(newData, New ObservableBindingListWithUndo(Of Double)(val, 0, SortType.ASCENDING))
    _lStatCache = Nothing
  End Sub

  Protected Sub ResetOwner(owner As ILoadContainer)
    myOwner = owner
  End Sub

  Private Sub myLoadData_ChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myLoadData.ChangingItem
    ' The context text is built only when something listens to the event.
    If ChangingLoadDataListItemEvent IsNot Nothing Then
      ' The index is zero-based, so 1 is added for the ordinal. Index 0 is reported as the 1st
      ' value.
      args.Context = "Change of " & ToOrdinal(args.Index + 1) & " data value in " & GetTypeAndIDString() &
                     " from " & args.CurrentValue.ToString & " to " & args.NewValue.ToString & "."
      RaiseEvent ChangingLoadDataListItem(Me, args)
    End If
  End Sub

  Private Sub myLoadData_AfterChangingItem(sender As Object, args As ModifyingListValueEventArgs(Of Double)) Handles myLoadData.AfterChangingItem
    RaiseEvent AfterChangingLoadDataListItem(Me, args)
  End Sub

  Private Sub myLoadData_ChangedItem(sender As Object, args As ModifiedListValueEventArgs(Of Double)) Handles myLoadData.ChangedItem
    MyBase.RaisePropertyChanged("LoadData")
    ' An undo record is added and the outer event is raised only when an undo pack is resolved.
    ' The property-changed notification above is raised in every case.
    Dim p As IUndoPack = myLoadData.ResolveUndoPack(ChangedLoadDataListItemEvent)
    If p IsNot Nothing Then
      p.Add(New UndoableListValueChange(Of Double)(myLoadData, args.OldValue, args.NewValue, args.Index,
                                                      "Change of " & ToOrdinal(args.Index + 1) & " data value in " & GetTypeAndIDString() &
                                                      " from " & args.OldValue.ToString & " to " & args.NewValue.ToString & "."))
      RaiseEvent ChangedLoadDataListItem(Me, New ModifiedListValueWithUndoEventArgs(Of Double)(args, p))
    End If
  End Sub

  Private Sub myLoadData_ChangeItemCanceled(sender As Object, args As ModifyListValueCanceledEventArgs(Of Double)) Handles myLoadData.ChangeItemCanceled
    RaiseEvent ChangeLoadDataListItemCanceled(Me, args)
  End Sub

  Private Sub myOwner_ChangingInterval(sender As ILoadContainer, args As ModifyingValueEventArgs(Of Integer)) Handles myOwner.ChangingInterval, myOwner.ChangingPeriod
    ' The owner's interval and period feed the stats, so changing them makes the cached values
    ' stale.
    ClearLoadStatCache()
  End Sub

  Private Sub myOwner_ChangingIntervalUnits(sender As ILoadContainer, args As ModifyingValueEventArgs(Of TimeAccumulation.Units)) Handles myOwner.ChangingIntervalUnits, myOwner.ChangingPeriodUnits
    ClearLoadStatCache()
  End Sub

#End Region

#Region "Constructors"


  '''<summary>Inheritor constructor.</summary>
  '''<param name="owner">Optional owner sector/transformation of this data's regular time periods.</param>
  '''<param name="defaultVal">The default value to fill this time series with.</param>
  Public Sub New(Optional owner As ILoadContainer = Nothing, Optional defaultVal As Double = 0)
    Me.New("", If(owner Is Nothing, 0, owner.NumTimePeriods(TimeAccumulation.Units.HOURS)), defaultVal)
    Me.myOwner = owner
  End Sub

  '''<summary>Constructor with a number of data points.</summary>
  '''<param name="name">The name of this dataset.</param>
  '''<param name="numDPts">The number of data points.</param>
  '''<param name="defaultVal">The default value to fill this time series with.</param>
  Public Sub New(ByVal name As String, Optional ByVal numDPts As Integer = 0, Optional ByVal defaultVal As Double = 0)
    MyBase.New(name, True, True)
    ' Capacity is reserved for numDPts values, and then each slot is filled with defaultVal.
    Dim ld As New ObservableBindingListWithUndo(Of Double)(numDPts, SortType.ASCENDING)
    For i = 0 To numDPts - 1
      ld.Add(defaultVal)
    Next
    Me.myLoadData = ld
    Me.myOwner = Me.Owner
  End Sub

  '''<summary>Inheritor constructor.</summary>
  '''<param name="name">The name of this dataset.</param>
  '''<param name="owner">Optional owner sector/transformation of this data's regular time periods.</param>
  '''<param name="defaultVal">The default value to fill this time series with.</param>
  Public Sub New(ByVal name As String, owner As ILoadContainer, Optional defaultVal As Double = 0)
    ' The data is sized from owner.NumTimePeriods in hours. Because owner is dereferenced here,
    ' this overload needs a non-null owner.
    Me.New(name, owner.NumTimePeriods(TimeAccumulation.Units.HOURS), defaultVal)
    Me.myOwner = owner
  End Sub

  '''<summary>Copy constructor</summary>
  '''<param name="copy">RegularPeriodDataEntity object to copy from.</param>
  '''<param name="copyUID">Whether to copy the reference uids of this object into the new object.</param>
  Public Sub New(copy As RegularPeriodDataEntity, Optional copyUID As Boolean = False)
    Me.New(copy, copy.Owner, copyUID)
  End Sub

  '''<summary>Copy constructor with new owner option</summary>
  '''<param name="copy">Object to copy from.</param>
  '''<param name="forOwner">The owner that the new object will belong to.</param>
  '''<param name="copyUID">Whether to copy the reference uids of this object into the new object.</param>
  Public Sub New(copy As RegularPeriodDataEntity, forOwner As ILoadContainer, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    Me.myOwner = forOwner

    ' The new entity gets its own list instance. This way its WithEvents handlers are attached to
    ' a different list than the source's handlers.
    Me.myLoadData = New ObservableBindingListWithUndo(Of Double)(copy.myLoadData, SortType.ASCENDING)
  End Sub

#End Region

End Class
