' Keeps a sparse table of Double values indexed by a Configuration and an IIsPresentInSolution
' object, as an abstract entity base, plus the event arguments that describe a pending change to
' one cell. The table is held twice, once keyed by configuration and once keyed by the other
' object, so either side can be listed directly. Both copies are changed only inside the
' three-argument DistributionValue setter. That setter raises cancelable events, records an undo
' step and keeps the two maps in step. Serialization and the copy constructors turn the
' configuration-keyed map into nested GUID maps and hold them in ResolveData.
Imports Common.Collections
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Events
Imports Common.Entities
Imports Common.Util
Imports Common.Logging

Imports UID = System.Guid

<TypeName("distribution data set")>
Public MustInherit Class DistributionDataSet
    Inherits SOSEntity

    ''' <summary>
    ''' Per setter call, ChangingDistributionValue and AfterChangingDistributionValue fire first
    ''' with the same args, so a handler can set Cancel. Then either ChangedDistributionValue or
    ''' ChangeDistributionValueCanceled fires.
    ''' </summary>
    Public Event ChangingDistributionValue As Common.Events.UtilFuncs.EventHandler(Of DistributionDataSet, ChangingDistributionEventArgs)
    Public Event AfterChangingDistributionValue As Common.Events.UtilFuncs.EventHandler(Of DistributionDataSet, ChangingDistributionEventArgs)
    Public Event ChangedDistributionValue As Common.Events.UtilFuncs.EventHandler(Of DistributionDataSet, ChangedDistributionEventArgs)
    Public Event ChangeDistributionValueCanceled As Common.Events.UtilFuncs.EventHandler(Of DistributionDataSet, ChangeDistributionCanceledEventArgs)

    ''' <summary>
    ''' Cells holding this value are not stored, and reading a missing cell returns it, so "absent"
    ''' and "0.0" mean the same thing.
    ''' </summary>
    Private Const DEFAULT_DIST_VALUE As Double = 0.0

    ''' <summary>
    ''' Configuration to (object to value), mirrored exactly by _byPresent. Neither map keeps an
    ''' empty inner dictionary or a 0.0 entry.
    ''' </summary>
    Private ReadOnly _byConfig As New UIDDictionary(Of Configuration, UIDDictionary(Of IIsPresentInSolution, Double))(64)
    Private ReadOnly _byPresent As New UIDDictionary(Of IIsPresentInSolution, UIDDictionary(Of Configuration, Double))(64)
    Private _resDat As ResolveData = Nothing

    ''' <summary>
    ''' Shared empty results for Distributions when a key has no entries, so no dictionary is
    ''' allocated per lookup.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SUBOPT_DICT As New UIDDictionary(Of IIsPresentInSolution, Double)()
    Private Shared ReadOnly EMPTY_CONFIG_DICT As New UIDDictionary(Of Configuration, Double)()
    ''' <summary>
    ''' Reflection handle on the two-index DistributionValue property, passed to each undo record
    ''' together with the two index arguments.
    ''' </summary>
    Private Shared ReadOnly DIST_VAL_PROP As Reflection.PropertyInfo =
        GetType(DistributionDataSet).GetProperty("DistributionValue", New Type() {GetType(Configuration), GetType(IIsPresentInSolution)})

    ''' <summary>
    ''' True only while the configuration has at least one nonzero cell, because the setter removes
    ''' a configuration's inner dictionary once it empties.
    ''' </summary>
    Default Public ReadOnly Property HasDataFor(config As Configuration) As Boolean
        Get
            Return _byConfig.ContainsKey(config)
        End Get
    End Property

    Public Property DistributionValue(forConfig As Configuration, forSubopt As IIsPresentInSolution) As Double
        Get
            Dim c As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
            ' A missing configuration or a missing object both read as 0.0.
            If Not _byConfig.TryGetValue(forConfig, c) Then
                Return DEFAULT_DIST_VALUE
            Else
                Dim d As Double = 0.0
                If Not c.TryGetValue(forSubopt, d) Then
                    Return DEFAULT_DIST_VALUE
                Else
                    Return d
                End If
            End If
        End Get
        Set(value As Double)
            ' Each call gets its own fresh UndoPack, so an undo step made here is not collected
            ' into any caller's pack.
            DistributionValue(forConfig, forSubopt, New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property DistributionValue(forConfig As Configuration, forSubopt As IIsPresentInSolution, undos As IUndoPack) As Double
        Set(value As Double)
            Dim currVal As Double = DistributionValue(forConfig, forSubopt)
            ' Writing the current value is a no-op: no events fire and no undo step is recorded.
            If value = currVal Then Return

            Dim args As New ChangingDistributionEventArgs(forConfig, forSubopt, currVal, value, " distribution value change", False)
            RaiseEvent ChangingDistributionValue(Me, args)
            RaiseEvent AfterChangingDistributionValue(Me, args)

            ' Cancel is checked only after both "changing" events have run, so either handler can
            ' veto the write.
            If Not args.Cancel Then
                ' The undo record is added before the maps change and holds the old and new values
                ' with both index objects.
                undos.Add(New UndoablePropertyChange(Me, DIST_VAL_PROP, currVal, value, New Object() {forConfig, forSubopt}))

                Dim bySubopt As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
                ' A missing inner dictionary is created only for a nonzero value. Writing 0.0 into
                ' an absent cell creates nothing.
                If Not _byConfig.TryGetValue(forConfig, bySubopt) Then
                    If value <> DEFAULT_DIST_VALUE Then
                        bySubopt = New UIDDictionary(Of IIsPresentInSolution, Double)(12)
                        _byConfig.Add(forConfig, bySubopt)
                    End If
                End If

                Dim byConf As UIDDictionary(Of Configuration, Double) = Nothing
                If Not _byPresent.TryGetValue(forSubopt, byConf) Then
                    If value <> DEFAULT_DIST_VALUE Then
                        byConf = New UIDDictionary(Of Configuration, Double)(12)
                        _byPresent.Add(forSubopt, byConf)
                    End If
                End If

                ' Example: on an empty set, writing 2.5 to (C1, S1) gives _byConfig {C1: {S1:
                ' 2.5}} and _byPresent {S1: {C1: 2.5}}. Writing 0.0 back removes both entries, and
                ' because each inner dictionary is then empty, C1 and S1 are removed from the
                ' outer maps as well.
                If value = DEFAULT_DIST_VALUE Then
                    If bySubopt IsNot Nothing Then
                        bySubopt.Remove(forSubopt)
                        If bySubopt.Count = 0 Then _byConfig.Remove(forConfig)
                    End If
                    If byConf IsNot Nothing Then
                        byConf.Remove(forConfig)
                        If byConf.Count = 0 Then _byPresent.Remove(forSubopt)
                    End If
                Else
                    ' Both inner dictionaries are non-null here, because the branches above create
                    ' them whenever the value is nonzero.
                    bySubopt(forSubopt) = value
                    byConf(forConfig) = value
                End If

                RaiseEvent ChangedDistributionValue(Me, New ChangedDistributionEventArgs(args, undos))
                RaisePropertyChanged("DistributionValue")
            Else
                RaiseEvent ChangeDistributionValueCanceled(Me, New ChangeDistributionCanceledEventArgs(args))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored inner dictionary itself, typed read-only, so later writes through the
    ''' setter show up in a reference the caller already holds.
    ''' </summary>
    Public ReadOnly Property Distributions(forConfig As Configuration) As Common.Collections.IReadOnlyDictionary(Of IIsPresentInSolution, Double)
        Get
            Dim c As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
            If Not _byConfig.TryGetValue(forConfig, c) Then
                Return EMPTY_SUBOPT_DICT
            Else
                Return c
            End If
        End Get
    End Property

    Public ReadOnly Property Distributions(forPresent As IIsPresentInSolution) As Common.Collections.IReadOnlyDictionary(Of Configuration, Double)
        Get
            Dim c As UIDDictionary(Of Configuration, Double) = Nothing
            If Not _byPresent.TryGetValue(forPresent, c) Then
                Return EMPTY_CONFIG_DICT
            Else
                Return c
            End If
        End Get
    End Property

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim other As DistributionDataSet = TryCast(obj, DistributionDataSet)
            ' Uses the = operator, which compares base entity state and the stored values.
            Return other IsNot Nothing AndAlso Me = other
        End If
    End Function

    ''' <summary>
    ''' Checks only that the other object is a DistributionDataSet and then defers to the base
    ''' comparison. The stored values play no part here.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim o As DistributionDataSet = TryCast(other, DistributionDataSet)
            Return o IsNot Nothing AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim o As DistributionDataSet = TryCast(other, DistributionDataSet)
            Return o IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    Public Shared Operator =(o1 As DistributionDataSet, o2 As DistributionDataSet) As Boolean
        If o1 Is o2 Then
            Return True
        ElseIf Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then
            Return False
        ElseIf o1._byConfig.Count <> o2._byConfig.Count Then
            Return False
        Else
            For Each kvp As KeyValuePair(Of Configuration, UIDDictionary(Of IIsPresentInSolution, Double)) In o1._byConfig
                Dim otherDict As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
                If Not o2._byConfig.TryGetValue(kvp.Key, otherDict) Then Return False
                If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(Of IIsPresentInSolution, Double, Double)(kvp.Value, otherDict, Nothing) Then Return False
            Next
            Return True
        End If
    End Operator

    Public Shared Operator <>(o1 As DistributionDataSet, o2 As DistributionDataSet) As Boolean
        Return Not (o1 = o2)
    End Operator

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the configuration-keyed map is written. Each key becomes its GUID, and each inner
        ' dictionary becomes a GUID-to-value dictionary through ExtractUIDs.
        Dim values As New Common.Collections.Dictionary(Of UID, IDictionary(Of UID, Double))(_byConfig.Count)
        For Each kvp As KeyValuePair(Of Configuration, UIDDictionary(Of IIsPresentInSolution, Double)) In _byConfig
            values.Add(kvp.Key.GUID, Common.Identified.UtilFuncs.ExtractUIDs(Of IIsPresentInSolution, Double)(kvp.Value))
        Next
        into.AddObject("DistributionValues", values)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The values read back are GUID maps rather than objects, so they are kept in _resDat
        ' instead of being placed into _byConfig or _byPresent.
        _resDat = New ResolveData() With {
            .DistributionValues = Common.Serialization.UtilFuncs.ExtractObject(Of System.Collections.Generic.Dictionary(Of UID, IDictionary(Of UID, Double)))(from, "DistributionValues", Nothing, errLog, StringID, "")
        }

        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If _resDat Is Nothing Then Return

        If _resDat.DistributionValues Is Nothing Then
            _resDat = Nothing
        Else
            Dim allResolved As Boolean = True
            If allResolved Then _resDat = Nothing
        End If
    End Sub

    Private Function FindSuboption(id As UID) As IIsPresentInSolution
        Dim subopt As TechnologySuboption
        For Each techOpt As SOSTechnologyOption In mySOS.TechnologyOptions
            subopt = Nothing
            If techOpt.Suboptions.TryGetItem(techOpt.ResolveID(id), subopt) Then Return subopt
        Next

        For Each m As Model In mySOS.Models
            For Each techOpt As ModelTechnologyOption In m.LocalTechnologyOptions
                Dim modelSubopt As TechnologySuboption = Nothing
                If techOpt.Suboptions.TryGetItem(techOpt.ResolveID(id), modelSubopt) Then Return modelSubopt
            Next
        Next

        Return Nothing
    End Function

    Private Function FindCompoundOption(id As UID) As IIsPresentInSolution
        Dim sosOpt As SOSCompoundOption = Nothing
        If mySOS.CompoundOptions.TryGetItem(mySOS.ResolveID(id), sosOpt) Then
            Return sosOpt
        Else
            For Each m As Model In mySOS.Models
                Dim modelOpt As ModelCompoundOption = Nothing
                If m.CompoundOptions.TryGetItem(m.ResolveID(id), modelOpt) Then Return modelOpt
            Next
            Return Nothing
        End If
    End Function

    Private Sub RemoveConfiguration(config As Configuration)
        Dim bySubopt As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
        If Not _byConfig.TryGetValue(config, bySubopt) Then Return

        Dim undos As New UndoPack("Remove all data associated with " & config.GetTypeAndIDString() & " from " & GetTypeAndIDString() & ".")
        Dim subopts As New Common.Collections.List(Of IIsPresentInSolution)(bySubopt.Keys)
        For Each subopt As IIsPresentInSolution In subopts
            DistributionValue(config, subopt, undos) = DEFAULT_DIST_VALUE
        Next
    End Sub

    Public Sub New(forSOS As SystemOfSystems)
        MyBase.New(forSOS)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, name As String)
        MyBase.New(forSOS, name)
    End Sub

    Public Sub New(copy As DistributionDataSet, Optional copyUID As Boolean = False)
        Me.New(copy, copy.SystemOfSystems, copyUID)
    End Sub

    ''' <summary>
    ''' forSOS may differ from the source's system. This overload copies the UID by default, while
    ''' the two-argument overload does not.
    ''' </summary>
    Public Sub New(copy As DistributionDataSet, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        MyBase.New(copy, forSOS, copyUID)

        ' The source's values are copied as GUID maps into _resDat, in the same shape Deserialize
        ' produces, instead of sharing the source's object-keyed dictionaries.
        _resDat = New ResolveData() With {
            .DistributionValues = New Common.Collections.Dictionary(Of UID, IDictionary(Of UID, Double))(copy._byConfig.Count)
        }
        For Each kvp As KeyValuePair(Of Configuration, UIDDictionary(Of IIsPresentInSolution, Double)) In copy._byConfig
            _resDat.DistributionValues.Add(kvp.Key.GUID, Common.Identified.UtilFuncs.ExtractUIDs(Of IIsPresentInSolution, Double)(kvp.Value))
        Next
    End Sub

    ''' <summary>
    ''' Pending data in the serialized shape: configuration GUID to (object GUID to value).
    ''' </summary>
    Private Class ResolveData
        Public Property DistributionValues As System.Collections.Generic.Dictionary(Of UID, IDictionary(Of UID, Double))
    End Class
End Class

''' <summary>
''' Change arguments that add the configuration and object of the affected cell to the old value,
''' new value, context text and initial cancel flag held by the base class.
''' </summary>
Public Class ChangingDistributionEventArgs
    Inherits ModifyingValueEventArgs(Of Double)

    Public ReadOnly Property Configuration As Configuration
    Public ReadOnly Property Suboption As IIsPresentInSolution

    Public Sub New(c As Configuration, o As IIsPresentInSolution, currVal As Double, newVal As Double,
                   Optional context As String = "", Optional initCanceled As Boolean = False)
        MyBase.New(currVal, newVal, context, initCanceled)

        _Configuration = c
        _Suboption = o
    End Sub

    ''' <summary>
    ''' The same as the first constructor, but it also passes a Log to the base class.
    ''' </summary>
    Public Sub New(c As Configuration, o As IIsPresentInSolution, l As Log, currVal As Double, newVal As Double,
                   Optional context As String = "", Optional initCanceled As Boolean = False)
        MyBase.New(l, currVal, newVal, context, initCanceled)

        _Configuration = c
        _Suboption = o
    End Sub

    ''' <summary>
    ''' Copies the base state and both cell keys from an existing instance.
    ''' </summary>
    Public Sub New(copy As ChangingDistributionEventArgs)
        MyBase.New(copy)

        _Configuration = copy.Configuration
        _Suboption = copy.Suboption
    End Sub
End Class
