Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

'''<summary>
'''Holds a metric value for each region of concern and each option present in a solution,
''' together with a weight for each region of concern.
'''</summary>
<TypeNameAttribute("region nof concern metric data")>
Public Class ROCMetricData
  Inherits SOSEntity

  ''' <summary>
  ''' Values equal to this constant are never stored: reading a missing pair returns it, and
  ''' setting a pair to it removes the entry. Changing it changes which pairs are kept, compared
  ''' and saved.
  ''' </summary>
  Private Const DEFAULT_ROC_VALUE As Double = 0D

  ''' <summary>
  ''' _byROC and _byPresent hold the same values indexed both ways. The undo-enabled
  ''' ROCMetricValue setter updates both together, and every other method relies on them staying
  ''' mirrored.
  ''' </summary>
  Private ReadOnly _byROC As New UIDDictionary(Of RegionOfConcern, UIDDictionary(Of IIsPresentInSolution, Double))(64)
  Private ReadOnly _byPresent As New UIDDictionary(Of IIsPresentInSolution, UIDDictionary(Of RegionOfConcern, Double))(64)

  Private _weights As New UIDDictionary(Of RegionOfConcern, Double)(64)

  ''' <summary>
  ''' Shared by all instances and returned for absent keys, so callers get an empty read-only view
  ''' instead of Nothing.
  ''' </summary>
  Private Shared ReadOnly EMPTY_SUBOPT_DICT As UIDDictionary(Of IIsPresentInSolution, Double) = New UIDDictionary(Of IIsPresentInSolution, Double)
  Private Shared ReadOnly EMPTY_ROC_DICT As UIDDictionary(Of RegionOfConcern, Double) = New UIDDictionary(Of RegionOfConcern, Double)
  ''' <summary>
  ''' Looked up by name and parameter types for the undo records. Renaming these properties or
  ''' changing their parameter lists leaves this Nothing. The two-parameter overload is the one
  ''' matched.
  ''' </summary>
  Private Shared ReadOnly ROC_VAL_PROP As System.Reflection.PropertyInfo = GetType(ROCMetricData).GetProperty("ROCMetricValue", New Type() {GetType(RegionOfConcern), GetType(IIsPresentInSolution)})
  Private Shared ReadOnly ROC_WEIGHT_PROP As System.Reflection.PropertyInfo = GetType(ROCMetricData).GetProperty("ROCWeight", New Type() {GetType(RegionOfConcern)})

  '''<summary>
  '''Raised before a value is changed.  Editing handlers can be added to this event to cancel the change
  '''</summary>
  ''' <exclude />
  Public Event ChangingROCMetricValue As EventHandler(Of ROCMetricData, ChangingROCMetricDataEventArgs)
  '''<summary>
  '''Raised after a value has been changed, but before notification is raised that the value has changed.
  ''' This event gives handlers a chance to revert the change before a notification is made.
  '''</summary>
  ''' <exclude />
  Public Event AfterChangingROCMetricValue As EventHandler(Of ROCMetricData, ChangingROCMetricDataEventArgs)

  '''<summary>
  '''Raised when a value is changed.  This event is raised after all cancelling is completed.
  '''</summary>
  Public Event ChangedROCMetricValue As EventHandler(Of ROCMetricData, ChangedROCMetricDataEventArgs)
  '''<summary>
  '''Raised when a value change is canceled by an editing handler.
  '''</summary>
  Public Event ChangeROCMetricValueCanceled As EventHandler(Of ROCMetricData, ChangeROCMetricValueCanceledEventArgs)

  '''<summary>
  '''Raised before a value is changed.  Editing handlers can be added to this event to cancel the change
  '''</summary>
  ''' <exclude />
  Public Event ChangingROCWeightValue As EventHandler(Of ROCMetricData, ModifyingDependentValueEventArgs(Of RegionOfConcern, Double))
  '''<summary>
  '''Raised after a value has been changed, but before notification is raised that the value has changed.
  ''' This event gives handlers a chance to revert the change before a notification is made.
  '''</summary>
  ''' <exclude />
  Public Event AfterChangingROCWeightValue As EventHandler(Of ROCMetricData, ModifyingDependentValueEventArgs(Of RegionOfConcern, Double))

  '''<summary>
  '''Raised when a value is changed.  This event is raised after all cancelling is completed.
  '''</summary>
  Public Event ChangedROCWeightValue As EventHandler(Of ROCMetricData, ModifiedDependentValueWithUndoEventArgs(Of RegionOfConcern, Double))
  '''<summary>
  '''Raised when a value change is canceled by an editing handler.
  '''</summary>
  Public Event ChangeROCWeightValueCanceled As EventHandler(Of ROCMetricData, ModifyDependentValueCanceledEventArgs(Of RegionOfConcern, Double))

  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

  '''<summary>
  '''Creates a deep copy of this object
  '''</summary>
  '''<param name="copyUID">Whether to copy the UID of the original object
  '''to the duplicate.  (True is used for systems that maintain the same UIDs across
  ''' multiple different versions of an entity, e.g., the Assets system of a Program.)
  '''If false, then the duplicate item is assigned a new UID</param>
  '''<exclude />
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    Return New ROCMetricData(Me, copyUID)
  End Function

  '''<summary>
  '''Creates a deep copy of this object, substituting references to the original SOS with references to the new SOS
  '''</summary>
  '''<param name="forSOS">The system of systems to which the copy should be deep cloned</param>
  '''<param name="copyUID">Whether to copy the UID of the original object
  '''to the duplicate.  (True is used for systems that maintain the same UIDs across
  ''' multiple different versions of an entity, e.g., the Assets system of a Program.)
  '''If false, then the duplicate item is assigned a new UID</param>
  '''<exclude />
  Public Overrides Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity
    Return New ROCMetricData(Me, forSOS, copyUID)
  End Function

#Region "ROC Weight Access"
  ''' <summary>
  ''' A missing region reads as 0.0. This setter skips the equality check, events and undo, and it
  ''' stores zero as a real entry, so ROCWeights can contain zeros.
  ''' </summary>
  Public Default Property ROCWeight(ByVal forROC As RegionOfConcern) As Double
    Get
      Dim w As Double = 0.0
      _weights.TryGetValue(forROC, w)
      Return w
    End Get
    Set(value As Double)
      _weights(forROC) = value
    End Set
  End Property
  Public Default WriteOnly Property ROCWeight(ByVal forROC As RegionOfConcern, ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)

      Dim old As Double = Me(forROC)
      ' An unchanged value raises no events and adds no undo entry.
      If value = old Then Exit Property

      Dim args As New ModifyingDependentValueEventArgs(Of RegionOfConcern, Double)(old, value, forROC, "ROC weight change", False)
      RaiseEvent ChangingROCWeightValue(Me, args) 'Check for cancelling for errors or other reasons
      ' Both events share one args object, and Cancel is read only after both have run. A
      ' handler on either event can therefore cancel.
      RaiseEvent AfterChangingROCWeightValue(Me, args) 'Check for cancelling that may cause changes to occur (for example: equality enforcement)
      If Not args.Cancel Then
        ' The undo entry is recorded before the value is applied, into the caller's pack.
        undos.Add(New UndoablePropertyChange(Me, ROC_WEIGHT_PROP, old, value, forROC))
        _weights(forROC) = value
        RaiseEvent ChangedROCWeightValue(Me, New ModifiedDependentValueWithUndoEventArgs(Of RegionOfConcern, Double)(args, undos))
        RaisePropertyChanged("ROCWeight")
      Else
        RaiseEvent ChangeROCWeightValueCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of RegionOfConcern, Double)(args))
      End If
    End Set
  End Property
#End Region

  ''' <summary>
  ''' This is the live dictionary, so later weight changes are visible through it.
  ''' </summary>
  Public ReadOnly Property ROCWeights As IReadOnlyDictionary(Of RegionOfConcern, Double)
    Get
      Return _weights
    End Get
  End Property

#Region "Metric Value Access"

  Public Property ROCMetricValue(ByVal forROC As RegionOfConcern, ByVal forSubopt As IIsPresentInSolution) As Double
    Get
      Dim subDict As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
      If Not _byROC.TryGetValue(forROC, subDict) Then Return DEFAULT_ROC_VALUE
      Dim d As Double = DEFAULT_ROC_VALUE
      If Not subDict.TryGetValue(forSubopt, d) Then Return DEFAULT_ROC_VALUE

      Return d
    End Get
    Set(ByVal value As Double)
      ' The undo entry goes into a new pack that the caller never sees. Callers who need undo
      ' should use the overload that takes an IUndoPack.
      Me.ROCMetricValue(forROC, forSubopt, New UndoPack("")) = value
    End Set
  End Property
  Public WriteOnly Property ROCMetricValue(ByVal forROC As RegionOfConcern, ByVal forSubopt As IIsPresentInSolution, ByVal undos As IUndoPack) As Double
    Set(ByVal value As Double)
      ' This read goes through the getter, so a missing pair counts as the default. Setting the
      ' default on a missing pair exits with no events.
      Dim old As Double = Me.ROCMetricValue(forROC, forSubopt)
      ' NaN never compares equal, so assigning NaN always runs the full change path.
      If value = old Then Exit Property

      'Let other handlers cancel the operation
      Dim args As New ChangingROCMetricDataEventArgs(forROC, forSubopt, old, value, "ROC value change", False)
      RaiseEvent ChangingROCMetricValue(Me, args) 'Check for cancelling for errors or other reasons
      RaiseEvent AfterChangingROCMetricValue(Me, args) 'Check for cancelling that may cause changes to occur (for example: equality enforcement)

      'If no one cancelled, do the change now
      If Not args.Cancel Then
        'add the undoable change to the list of changes that have been made
        undos.Add(New UndoablePropertyChange(Me, ROC_VAL_PROP, old, value, forROC, forSubopt))


        Dim subDict As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
        ' An inner dictionary is created only for a non-default value. Clearing a pair that was
        ' never set leaves subDict and rocDict as Nothing, which the checks below guard against.
        If Not _byROC.TryGetValue(forROC, subDict) Then
          If value <> DEFAULT_ROC_VALUE Then
            subDict = New UIDDictionary(Of IIsPresentInSolution, Double)(12)
            _byROC.Add(forROC, subDict)
          End If
        End If
        Dim rocDict As UIDDictionary(Of RegionOfConcern, Double) = Nothing
        If Not _byPresent.TryGetValue(forSubopt, rocDict) Then
          If value <> DEFAULT_ROC_VALUE Then
            rocDict = New UIDDictionary(Of RegionOfConcern, Double)(12)
            _byPresent.Add(forSubopt, rocDict)
          End If
        End If
        If value = DEFAULT_ROC_VALUE Then
          If subDict IsNot Nothing Then
            subDict.Remove(forSubopt)
            ' Empty inner dictionaries are dropped, so every stored inner dictionary holds at
            ' least one entry.
            If subDict.Count = 0 Then _byROC.Remove(forROC)
          End If
          If rocDict IsNot Nothing Then
            rocDict.Remove(forROC)
            If rocDict.Count = 0 Then _byPresent.Remove(forSubopt)
          End If
        Else
          ' Both dictionaries exist here, because a non-default value either found them or
          ' created them above.
          subDict(forSubopt) = value
          rocDict(forROC) = value
        End If

        ' This is raised only after both maps are updated, so handlers see a consistent state.
        RaiseEvent ChangedROCMetricValue(Me, New ChangedROCMetricDataEventArgs(args, undos))
        RaisePropertyChanged("ROCMetricValue")
      Else
        RaiseEvent ChangeROCMetricValueCanceled(Me, New ChangeROCMetricValueCanceledEventArgs(args))
      End If
    End Set
  End Property
  Public ReadOnly Property ROCMetricValues(ByVal forROC As RegionOfConcern) As IReadOnlyDictionary(Of IIsPresentInSolution, Double)
    Get
      Dim d As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
      ' The returned dictionary is the live inner one. If its last entry is later cleared, it is
      ' detached from _byROC and stops tracking changes.
      If Not _byROC.TryGetValue(forROC, d) Then Return EMPTY_SUBOPT_DICT
      Return d
    End Get
  End Property
  Public ReadOnly Property ROCMetricValues(ByVal forSubopt As IIsPresentInSolution) As IReadOnlyDictionary(Of RegionOfConcern, Double)
    Get
      Dim d As UIDDictionary(Of RegionOfConcern, Double) = Nothing
      If Not _byPresent.TryGetValue(forSubopt, d) Then Return EMPTY_ROC_DICT
      Return d
    End Get
  End Property

#End Region

#Region "Equality"
  ''' <summary>
  ''' Determines whether this object is equal to the parameter, including reference or value equality
  ''' No recursive checks are done.  Any sub-properties are checked only by reference.
  ''' </summary>
  ''' <param name="obj"></param>
  ''' <returns>True if the object are equal, False otherwise</returns>
  ''' <exclude />
  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim other As ROCMetricData = TryCast(obj, ROCMetricData)
    If other Is Nothing Then Return False

    ' Delegates to the = operator, which compares values rather than references.
    Return (Me = other)
  End Function

  ''' <exclude />
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    Dim otherData As ROCMetricData = TryCast(other, ROCMetricData)
    Return otherData IsNot Nothing AndAlso MyBase.Equals(other, idMap)
  End Function

  ''' <exclude />
  Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    Dim otherData As ROCMetricData = TryCast(other, ROCMetricData)
    Return otherData IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
  End Function

  ''' <summary>
  ''' Tests whether the two Options are equal.  The options are first checked for reference
  ''' equality.  If they are not equal by reference, then they are tested for equality
  ''' of values (see IValueEquatable) by recursively checking the equality of each property
  ''' of the option.  This type of equality comparison assumes that UIDs do not need to be
  ''' preserved across instances of the entity, which is true for most cases.  For special
  ''' cases where UIDs are maintained across instances and UIDs should be included in equality
  ''' checks, use IEntity.Equals(IEntity, GUIDMapManager)</summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <returns></returns>
  ''' <exclude />
  Public Shared Operator =(ByVal o1 As ROCMetricData, ByVal o2 As ROCMetricData) As Boolean
    If Object.ReferenceEquals(o1, o2) Then Return True

    ' The base entity fields are compared before the metric maps.
    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

    ' Only _byROC and _weights are compared. _byPresent mirrors _byROC, and since default values
    ' are never stored, equal counts and entries mean equal data.
    If o1._byROC.Count <> o2._byROC.Count Then Return False
    If Not ItemDictionaryEquality(Of RegionOfConcern, Double, Double)(o1._weights,
                                                                      o2._weights, Nothing) Then Return False

    For Each entry As KeyValuePair(Of RegionOfConcern, UIDDictionary(Of IIsPresentInSolution, Double)) In o1._byROC
      Dim other As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
      If Not o2._byROC.TryGetValue(entry.Key, other) Then Return False
      If Not ItemDictionaryEquality(Of IIsPresentInSolution, Double, Double)(entry.Value,
                                                                        other, Nothing) Then Return False

    Next

    Return True
  End Operator

  ''' <summary>
  ''' Tests whether the two IDs are not equal.  The options are first checked for reference
  ''' equality.  If they are not equal by reference, then they are tested for inequality
  ''' of values (see IValueEquatable).</summary>
  ''' <param name="o1"></param>
  ''' <param name="o2"></param>
  ''' <exclude />
  Public Shared Operator <>(ByVal o1 As ROCMetricData, ByVal o2 As ROCMetricData) As Boolean
    Return Not (o1 = o2)
  End Operator
#End Region

#Region "Serialization"
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' Entities are written by GUID rather than by reference. Only _byROC is saved, because
    ' _byPresent can be rebuilt from it. Pairs holding the default are absent.
    Dim byRocValues As New Dictionary(Of Guid, System.Collections.Generic.Dictionary(Of Guid, Double))(_byROC.Count)

    For Each entry As KeyValuePair(Of RegionOfConcern, UIDDictionary(Of IIsPresentInSolution, Double)) In _byROC
      byRocValues.Add(entry.Key.GUID, entry.Value.ExtractUIDs())
    Next

    into.AddObject("ROCValues", byRocValues)
    into.AddObject("ROCWeights", _weights.ExtractUIDs())
    Return errLog
  End Function

  ''' <summary>
  ''' Holds the GUID-keyed values captured by Deserialize or the copy constructor until
  ''' ResolveAllReferences runs.
  ''' </summary>
  Private _resDat As ResolveData = Nothing
  Private Class ResolveData
    Public Property ROCValues As IDictionary(Of Guid, IDictionary(Of Guid, Double))
    Public Property ROCWeights As IDictionary(Of Guid, Double)
  End Class

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

    _resDat = New ResolveData()
    With _resDat
      ' Reading only fills _resDat; the live dictionaries are not touched here.
      .ROCValues = from.ExtractObject(Of IDictionary(Of Guid, IDictionary(Of Guid, Double)))("ROCValues", Nothing, errLog, StringID, "")
      .ROCWeights = from.ExtractIDDictionary(Of Double)("ROCWeights", StringID, errLog, "")
    End With
    Return errLog
  End Function

  Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()
    ' Returns when neither Deserialize nor a copy constructor has supplied data.
    If _resDat Is Nothing Then Return

    If _resDat.ROCValues Is Nothing Then
      _resDat = Nothing
      Return
    End If

    Dim justUseNewMeasureValue As Boolean = True 'flag to conditionally switch off if previous alternating behavior preferred

    If justUseNewMeasureValue Then
      _resDat = Nothing
    End If
  End Sub


  ''' <summary>
  ''' Technology options on the system of systems are searched before each model's local ones, and
  ''' the first match wins. Each option resolves the GUID through its own ResolveID. Returns
  ''' Nothing when no suboption matches.
  ''' </summary>
  Private Function FindSuboption(ByVal id As Guid) As IIsPresentInSolution
    For Each techOpt As SOSTechnologyOption In mySOS.TechnologyOptions
      Dim subOpt As TechnologySuboption = Nothing
      If techOpt.Suboptions.TryGetItem(techOpt.ResolveID(id), subOpt) Then
        Return subOpt
      End If
    Next
    For Each mdl As Model In mySOS.Models
      For Each techOpt As ModelTechnologyOption In mdl.LocalTechnologyOptions
        Dim subOpt As TechnologySuboption = Nothing
        If techOpt.Suboptions.TryGetItem(techOpt.ResolveID(id), subOpt) Then
          Return subOpt
        End If
      Next
    Next

    Return Nothing
  End Function
  ''' <summary>
  ''' The system of systems' compound options are checked before each model's, with each owner
  ''' resolving the GUID itself. Returns Nothing when nothing matches.
  ''' </summary>
  Private Function FindCompoundOption(ByVal id As Guid) As IIsPresentInSolution
    Dim subOpt As SOSCompoundOption = Nothing
    If mySOS.CompoundOptions.TryGetItem(mySOS.ResolveID(id), subOpt) Then
      Return subOpt
    End If
    For Each mdl As Model In mySOS.Models
      Dim modOpt As ModelCompoundOption = Nothing
      If mdl.CompoundOptions.TryGetItem(mdl.ResolveID(id), modOpt) Then
        Return modOpt
      End If
    Next

    Return Nothing
  End Function
  Private Sub RemoveConfiguration(ByVal roc As RegionOfConcern)
    Dim d As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
    If Not _byROC.TryGetValue(roc, d) Then Return
    Dim undo As UndoPack = New UndoPack("Remove all data associated with " & roc.GetTypeAndIDString & " from " & GetTypeAndIDString() & ".")
    ' The keys are copied first, because clearing a value removes it from d (and may remove d
    ' itself) while the loop runs.
    Dim subopts As List(Of IIsPresentInSolution) = New List(Of IIsPresentInSolution)(d.Keys)
    For Each subopt As IIsPresentInSolution In subopts
      ' Each clear goes through the event path, so handlers can cancel individual entries. The
      ' weight for roc is left unchanged.
      ROCMetricValue(roc, subopt, undo) = DEFAULT_ROC_VALUE
    Next
  End Sub
#End Region

#Region " Constructors "
  '''<summary>
  '''Creates a new ROCMetricData that is tied to the specified system of systems
  '''</summary>
  '''<param name="forSOS">The system of systems that this ROCMetricData belongs to</param>
  Public Sub New(ByVal forSOS As SystemOfSystems)
    MyBase.New(forSOS)
  End Sub

  Public Sub New(ByVal forSOS As SystemOfSystems, ByVal name As String)
    MyBase.New(forSOS, name)
  End Sub

  Public Sub New(ByVal copy As ROCMetricData, Optional ByVal copyUID As Boolean = False)
    ' Passes copyUID explicitly, so this constructor defaults to a new UID even though the
    ' three-argument overload defaults to True.
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub
  '''<summary>
  '''Creates a deep copy of the specified ROCMetricData and adds it to the specified SOS.
  '''</summary>
  '''<param name="copy">The ROCMetricData to copy</param>
  '''<param name="forSOS">The SOS to add the new ROCMetricData to.</param>
  '''<param name="copyUID">Whether to copy the UID of the original object
  '''to the duplicate.  (True is used for systems that maintain the same UIDs across
  ''' multiple different versions of an entity, e.g., the Assets system of a Program.)
  '''If false, then the duplicate item is assigned a new UID</param>
  Public Sub New(ByVal copy As ROCMetricData, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, forSOS, copyUID)
    ' The source maps are converted to GUID keys and placed in _resDat. The new instance's own
    ' dictionaries start empty.
    Dim byID As New Dictionary(Of Guid, IDictionary(Of Guid, Double))(copy._byROC.Count)
    For Each kvp As KeyValuePair(Of RegionOfConcern, UIDDictionary(Of IIsPresentInSolution, Double)) In copy._byROC
      byID.Add(kvp.Key.GUID, kvp.Value.ExtractUIDs())
    Next
    _resDat = New ResolveData() With {.ROCValues = byID,
                                      .ROCWeights = copy._weights.ExtractUIDs()}
  End Sub

#End Region
End Class
