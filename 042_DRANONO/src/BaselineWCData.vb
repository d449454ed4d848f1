Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Data structure that contains all the essential context information about weakest condition default values for an entire 
''' model.
''' </summary>
<TypeName("weakest condition baseline data")>
Public Class BaselineWCData
   Inherits SOSEntity

#Region "Events"

   ''' <summary>
   ''' Triggered whenever its being changed through calls to SetWCBaselineValue
   ''' </summary>
   Public Event ChangingWCBaselineValue As EventHandler(Of BaselineWCData, ChangingWCBaselineEventArgs)

   ''' <summary>
   ''' Triggered immediately after ChangingWCBaselineValue completes.
   ''' </summary>
   Public Event AfterChangingWCBaselineValue As EventHandler(Of BaselineWCData, ChangingWCBaselineEventArgs)

   ''' <summary>
   ''' Triggered after changing a single WC value
   ''' </summary>
   Public Event ChangedWCBaselineValue As EventHandler(Of BaselineWCData, ChangedWCBaselineEventArgs)

   ''' <summary>
   ''' Triggered when a WC baseline value change is canceled
   ''' </summary>
   Public Event ChangeWCBaselineValueCanceled As EventHandler(Of BaselineWCData, ChangeWCBaselineCanceledEventArgs)

   Public Event ChangingProjection2DValue As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event AfterChangingProjection2DValue As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event ChangedProjection2DValue As EventHandler(Of BaselineWCData, ModifiedDependentValueWithUndoEventArgs(Of Venue, Double))
   Public Event ChangeProjection2DValueCanceled As EventHandler(Of BaselineWCData, ModifyDependentValueCanceledEventArgs(Of Venue, Double))

   Public Event ChangingRFG000Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event AfterChangingRFG000Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event ChangedRFG000Value As EventHandler(Of BaselineWCData, ModifiedDependentValueWithUndoEventArgs(Of Venue, Double))
   Public Event ChangeRFG000ValueCanceled As EventHandler(Of BaselineWCData, ModifyDependentValueCanceledEventArgs(Of Venue, Double))

   Public Event ChangingRFG025Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event AfterChangingRFG025Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event ChangedRFG025Value As EventHandler(Of BaselineWCData, ModifiedDependentValueWithUndoEventArgs(Of Venue, Double))
   Public Event ChangeRFG025ValueCanceled As EventHandler(Of BaselineWCData, ModifyDependentValueCanceledEventArgs(Of Venue, Double))

   Public Event ChangingRFG045Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event AfterChangingRFG045Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event ChangedRFG045Value As EventHandler(Of BaselineWCData, ModifiedDependentValueWithUndoEventArgs(Of Venue, Double))
   Public Event ChangeRFG045ValueCanceled As EventHandler(Of BaselineWCData, ModifyDependentValueCanceledEventArgs(Of Venue, Double))


   Public Event ChangingRFG075Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event AfterChangingRFG075Value As EventHandler(Of BaselineWCData, ModifyingDependentValueEventArgs(Of Venue, Double))
   Public Event ChangedRFG075Value As EventHandler(Of BaselineWCData, ModifiedDependentValueWithUndoEventArgs(Of Venue, Double))
   Public Event ChangeRFG075ValueCanceled As EventHandler(Of BaselineWCData, ModifyDependentValueCanceledEventArgs(Of Venue, Double))

#End Region

#Region "Constants"

   ''' <summary>
   ''' Weakest condition value that never restricts the system
   ''' </summary>
   Private Const DEFAULT_WC_VALUE As Double = 1.0

   ''' <summary>
   ''' Default baseline values for projection 2d
   ''' </summary>
   Private Const DEFAULT_2D_VALUE As Double = 1.0
   ''' <summary>
   ''' Default baseline values for rfg, SOS's don't really have 000, 025, 045, 075 directives,
   ''' SOS's have 100% requirement.
   ''' </summary>
   Private Const DEFAULT_RFG_VALUE As Double = 1.0
   ''' <summary>
   ''' Static empty byasset dict (currently for undefined roc key in DefaultWC)
   ''' </summary>
   Private Shared ReadOnly EMPTY_ASSET_DICT As UIDDictionary(Of Asset, Double) = New UIDDictionary(Of Asset, Double)()

   ''' <summary>
   ''' Static empty byvenue dict
   ''' </summary>
   Private Shared ReadOnly EMPTY_VENUE_DICT As UIDDictionary(Of Venue, Double) = New UIDDictionary(Of Venue, Double)()

   ''' <summary>
   ''' Property info cache of default value property for RevertProperty
   ''' </summary>
   Private Shared ReadOnly WC_VAL_PROP As System.Reflection.PropertyInfo = GetType(BaselineWCData).GetProperty("BaselineValue", {GetType(Venue), GetType(Asset)})

#End Region 'Constants

#Region "Fields"

#Region "Undoing Properties"
   ''' <summary>
   ''' Stores the list of venue projection values
   ''' </summary>
   Private WithEvents my2DProjVals As New ObservableDictionaryWithUndo(Of Venue, Double)(UniquelyIdentifiedComparer(Of Venue).INSTANCE)
   ''' <summary>
   ''' Stores rfg000 values by venue
   ''' </summary>
   Private WithEvents myRFG000Vals As New ObservableDictionaryWithUndo(Of Venue, Double)(UniquelyIdentifiedComparer(Of Venue).INSTANCE)
   ''' <summary>
   ''' Stores rfg025 values by venue
   ''' </summary>
   Private WithEvents myRFG025Vals As New ObservableDictionaryWithUndo(Of Venue, Double)(UniquelyIdentifiedComparer(Of Venue).INSTANCE)
   ''' <summary>
   ''' Stores rfg045 values by venue
   ''' </summary>
   Private WithEvents myRFG045Vals As New ObservableDictionaryWithUndo(Of Venue, Double)(UniquelyIdentifiedComparer(Of Venue).INSTANCE)
   ''' <summary>
   ''' Stores rfg075 values by venue
   ''' </summary>
   Private WithEvents myRFG075Vals As New ObservableDictionaryWithUndo(Of Venue, Double)(UniquelyIdentifiedComparer(Of Venue).INSTANCE)

   ''' <summary>
   ''' Stores the sum of the 0 rfg's
   ''' </summary>
   Private _sumOf000Vals As Double? = Nothing
   ''' <summary>
   ''' Stores the sum of the 25 rfg's
   ''' </summary>
   Private _sumOf025Vals As Double? = Nothing
   ''' <summary>
   ''' Stores the sum of the 45 rfg's
   ''' </summary>
   Private _sumOf045Vals As Double? = Nothing
   ''' <summary>
   ''' Stores the sum of the 75 rfg's
   ''' </summary>
   Private _sumOf075Vals As Double? = Nothing

#End Region

   ''' <summary>
   ''' Stores all values by venue
   ''' </summary>
   Private ReadOnly _byVenue As New UIDDictionary(Of Venue, UIDDictionary(Of Asset, Double))(64)
   ''' <summary>
   ''' Stores all venues by roc
   ''' </summary>
   Private ReadOnly _byAsset As New UIDDictionary(Of Asset, UIDDictionary(Of Venue, Double))(64)

   ''' <summary>
   ''' Resolve data used for late resolution
   ''' </summary>
   Private _resDat As ResolveData = Nothing

#End Region

#Region "Constructors"

   Public Sub New(forSOS As SystemOfSystems)
      MyBase.New(forSOS)
   End Sub

   Public Sub New(forSOS As SystemOfSystems, name As String)
      MyBase.New(forSOS, name)
   End Sub

   ''' <summary>
   ''' Copies into the source's own system of systems and, unless told otherwise, does not keep
   ''' its UID.
   ''' </summary>
   Public Sub New(copy As BaselineWCData, Optional copyUID As Boolean = False)
      Me.New(copy, copy.SystemOfSystems, copyUID)
   End Sub

   ''' <summary>
   ''' Values are not written into the dictionaries here. They are held by GUID in _resDat until
   ''' references are resolved against forSOS. This overload copies the UID by default, while the
   ''' single-argument overload does not.
   ''' </summary>
   Public Sub New(copy As BaselineWCData, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
      MyBase.New(copy, forSOS, copyUID)
      With Me
         ._resDat = New ResolveData() With {
            .VenueValues = New Dictionary(Of Guid, Dictionary(Of Guid, Double))(copy._byVenue.Count),
            .Projection2DValues = copy.my2DProjVals.ExtractUIDs(),
            .RFG000Values = copy.myRFG000Vals.ExtractUIDs(),
            .RFG025Values = copy.myRFG025Vals.ExtractUIDs(),
            .RFG045Values = copy.myRFG045Vals.ExtractUIDs(),
            .RFG075Values = copy.myRFG075Vals.ExtractUIDs()
         }
      End With

      ' Each venue's inner asset map is reduced to GUID keys, the same shape that Serialize
      ' writes.
      For Each venKVP In copy._byVenue
         _resDat.VenueValues.Add(venKVP.Key.GUID, venKVP.Value.ExtractUIDs())
      Next
   End Sub

#End Region 'Constructors

#Region "Properties"

   ''' <summary>
   ''' Convenience property when calling base.GetTypeAndIDString
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return Common.Util.UtilFuncs.GetTypeName(Of BaselineWCData)(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' By default the clone gets its own UID and belongs to the same system of systems.
   ''' </summary>
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      Return New BaselineWCData(Me, copyUID)
   End Function

   ''' <summary>
   ''' Stores the value for the given venue
   ''' </summary>
   Default Public Property Projection2DValue(v As Venue) As Double
      Get
         ' A missing venue reads as DEFAULT_2D_VALUE, and reading never adds an entry.
         Dim val As Double = 0
         If Not my2DProjVals.TryGetValue(v, val) Then
            Return DEFAULT_2D_VALUE
         End If

         Return val
      End Get
      Set(value As Double)
         ' Unlike BaselineValue, this stores a value even when it equals the default.
         my2DProjVals(v) = value
      End Set
   End Property
   ''' <summary>
   ''' Sets 2dprojection val, adds to undopack
   ''' </summary>
   Default Public WriteOnly Property Projection2DValue(v As Venue, undos As IUndoPack) As Double
      Set(value As Double)
         ' This overload records the change into the caller's undo pack.
         my2DProjVals.Item(v, undos) = value
      End Set
   End Property
   ''' <summary>
   ''' Duplicate for specific 0 rfg
   ''' </summary>
   Public Property RFG0Value(v As Venue) As Double
      Get
         Dim val As Double = 0
         ' A missing venue reads as DEFAULT_RFG_VALUE, and reading never adds an entry.
         If Not myRFG000Vals.TryGetValue(v, val) Then
            Return DEFAULT_RFG_VALUE
         End If

         Return val
      End Get
      Set(value As Double)
         myRFG000Vals(v) = value
      End Set
   End Property
   ''' <summary>
   ''' Duplicate for sets that take undopacks
   ''' </summary>
   Public WriteOnly Property RFG0Value(v As Venue, undos As IUndoPack) As Double
      Set(value As Double)
         ' This overload records the change into the caller's undo pack.
         myRFG000Vals.Item(v, undos) = value
      End Set
   End Property
   ''' <summary>
   ''' Duplicate for the sum of all 000's
   ''' </summary>
   Public ReadOnly Property RFG0Sum() As Double
      Get
         Return SumValues(myRFG000Vals)
      End Get
   End Property

   ''' <summary>
   ''' Duplicate for specific 25 rfg
   ''' </summary>
   Public Property RFG025Value(v As Venue) As Double
      Get
         Dim val As Double = 0
         If Not myRFG025Vals.TryGetValue(v, val) Then
            Return DEFAULT_RFG_VALUE
         End If

         Return val
      End Get
      Set(value As Double)
         myRFG025Vals(v) = value
      End Set
   End Property
   ''' <summary>
   ''' Duplicate for sets that take undopacks
   ''' </summary>
   Public WriteOnly Property RFG025Value(v As Venue, undos As IUndoPack) As Double
      Set(value As Double)
         myRFG025Vals.Item(v, undos) = value
      End Set
   End Property


   Public ReadOnly Property RFG025Sum() As Double
      Get
         Return SumValues(myRFG025Vals)
      End Get
   End Property

   ''' <summary>
   ''' Duplicate for specific 45 rfg
   ''' </summary>
   Public Property RFG045Value(v As Venue) As Double
      Get
         Dim val As Double = 0
         If Not myRFG045Vals.TryGetValue(v, val) Then
            Return DEFAULT_RFG_VALUE
         End If

         Return val
      End Get
      Set(value As Double)
         myRFG045Vals(v) = value
      End Set
   End Property
   ''' <summary>
   ''' Duplicate for sets that take undopacks
   ''' </summary>
   Public WriteOnly Property RFG045Value(v As Venue, undos As IUndoPack) As Double
      Set(value As Double)
         myRFG045Vals.Item(v, undos) = value
      End Set
   End Property

   Public ReadOnly Property RFG045Sum() As Double
      Get
         Return SumValues(myRFG045Vals)
      End Get
   End Property


   ''' <summary>
   ''' Duplicate for specific 75 rfg
   ''' </summary>
   Public Property RFG075Value(v As Venue) As Double
      Get
         Dim val As Double = 0
         If Not myRFG075Vals.TryGetValue(v, val) Then
            Return DEFAULT_RFG_VALUE
         End If

         Return val
      End Get
      Set(value As Double)
         myRFG075Vals(v) = value
      End Set
   End Property

   ''' <summary>
   ''' Duplicate for sets that take undopacks
   ''' </summary>
   Public WriteOnly Property RFG075Value(v As Venue, undos As IUndoPack) As Double
      Set(value As Double)
         myRFG075Vals.Item(v, undos) = value
      End Set
   End Property

   Public ReadOnly Property RFG075Sum() As Double
      Get
         Return SumValues(myRFG075Vals)
      End Get
   End Property

   ''' <summary>
   ''' Sums the stored values of the given venue map
   ''' </summary>
   Private Shared Function SumValues(vals As ObservableDictionaryWithUndo(Of Venue, Double)) As Double
      Dim total As Double = 0
      For Each kvp In vals
         total += kvp.Value
      Next
      Return total
   End Function

#End Region 'Properties

#Region "Functions"

   Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
      Return New BaselineWCData(Me, forSOS, copyUID)
   End Function

   ''' <summary>
   ''' Gets the default weakest condition value of the given asset for the given venue. 1:0 means fully operational (DEFAULT_WC_VALUE is 1.0)
   ''' </summary>
   ''' <remarks>Reads as the value of the BaselineWCData object for the given venue and asset GET generic venue/asset value</remarks>
   Public Property BaselineValue(forVenue As Venue, forAsset As Asset) As Double
      Get
         Dim byAsset As UIDDictionary(Of Asset, Double) = Nothing
         ' Lookup takes two levels. If either the venue or the asset is missing, the default
         ' 1.0 is returned.
         If Not _byVenue.TryGetValue(forVenue, byAsset) Then
            Return DEFAULT_WC_VALUE
         End If

         Dim val As Double = 0
         If Not byAsset.TryGetValue(forAsset, val) Then
            Return DEFAULT_WC_VALUE
         End If
         Return val
      End Get
      Set(ByVal value As Double)
         ' Each plain set records into its own new, unnamed UndoPack, so changes made this way
         ' are not grouped with any others.
         BaselineValue(forVenue, forAsset, New UndoPack("")) = value
      End Set
   End Property

   ''' <summary>
   ''' Sets the given weakest condition value of the given asset for the given venue. 1:0 means fully operational (DEFAULT_WC_VALUE is 1.0)
   ''' </summary>
   ''' <remarks>Reads as the value of the BaselineWCData object for the given venue and asset SET generic venue/asset value</remarks>
   Public WriteOnly Property BaselineValue(forVenue As Venue, forAsset As Asset, undos As IUndoPack) As Double
      Set(value As Double)
         'Check pre-existing value
         Dim preVal As Double = Me.BaselineValue(forVenue, forAsset)
         ' Writing the value already in effect does nothing: no events and no undo entry. Since
         ' missing pairs read as 1.0, setting 1.0 on an unstored pair is also a no-op.
         If value = preVal Then
            Return
         End If

         Dim changing As New ChangingWCBaselineEventArgs(forVenue, forAsset, preVal, value, "Weakest condition default value change", False)

         ' Both the changing and after-changing events run before Cancel is checked, so a
         ' handler of either one can still veto the change.
         RaiseEvent ChangingWCBaselineValue(Me, changing)
         RaiseEvent AfterChangingWCBaselineValue(Me, changing)

         ' A cancelled change returns before anything is added to the undo pack or written to
         ' either index.
         If changing.Cancel Then
            RaiseEvent ChangeWCBaselineValueCanceled(Me, New ChangeWCBaselineCanceledEventArgs(changing))
            Return
         End If

         ' WC_VAL_PROP is the BaselineValue overload indexed by (Venue, Asset), so the index
         ' arguments recorded here must stay in venue, asset order. The entry is added before
         ' the dictionaries change and only after the change has passed cancellation.
         undos.Add(New UndoablePropertyChange(Me, WC_VAL_PROP, preVal, value, forVenue, forAsset))

         'Do the change
         Dim byAsset As UIDDictionary(Of Asset, Double) = Nothing
         ' Inner dictionaries are created only for a value other than the default. Setting 1.0
         ' on a pair that was never stored leaves byAsset and byVenue as Nothing, and the
         ' removal branch below allows for that.
         If Not _byVenue.TryGetValue(forVenue, byAsset) Then
            If value <> DEFAULT_WC_VALUE Then
               byAsset = New UIDDictionary(Of Asset, Double)(12)
               _byVenue.Add(forVenue, byAsset)
            End If
         End If
         Dim byVenue As UIDDictionary(Of Venue, Double) = Nothing
         If Not _byAsset.TryGetValue(forAsset, byVenue) Then
            If value <> DEFAULT_WC_VALUE Then
               byVenue = New UIDDictionary(Of Venue, Double)(12)
               _byAsset.Add(forAsset, byVenue)
            End If
         End If

         ' A default value is never stored. Clearing a pair removes it from both indexes, and
         ' an inner dictionary left empty is dropped, so a missing venue or asset key means all
         ' its values are 1.0. After every accepted change, each venue/asset pair is in both
         ' _byVenue and _byAsset or in neither.
         If value = DEFAULT_WC_VALUE Then
            If byAsset IsNot Nothing Then
               byAsset.Remove(forAsset)
               If byAsset.Count = 0 Then
                  _byVenue.Remove(forVenue)
               End If
            End If

            If byVenue IsNot Nothing Then
               byVenue.Remove(forVenue)
               If byVenue.Count = 0 Then
                  _byAsset.Remove(forAsset)
               End If
            End If
         Else
            ' Both inner dictionaries are non-null here, because they were found or created
            ' above whenever the value differs from the default.
            byAsset(forAsset) = value
            byVenue(forVenue) = value
         End If

         RaiseEvent ChangedWCBaselineValue(Me, New ChangedWCBaselineEventArgs(changing, undos))

         ' Listeners are notified under the name "WCBaselineValue", not the property's own
         ' name, once per accepted change.
         MyBase.RaisePropertyChanged("WCBaselineValue")
      End Set
   End Property

   ''' <summary>
   ''' Gets all the weakest condition baselines for the given venue
   ''' mapped by the relevant roc
   ''' </summary>
   Public ReadOnly Property WCBaselines(forVenue As Venue) As IReadOnlyDictionary(Of Asset, Double)
      Get
         Dim byAsset As UIDDictionary(Of Asset, Double) = Nothing
         If Not _byVenue.TryGetValue(forVenue, byAsset) Then
            ' Unknown venues get one shared, empty instance. A known venue returns the live
            ' inner dictionary, so later changes show through it, and it stops being referenced
            ' here once it empties.
            Return EMPTY_ASSET_DICT
         End If
         Return byAsset
      End Get
   End Property

   ''' <summary>
   ''' Gets all weakest condition baselines for the given asset
   ''' mapped by the relevant venue
   ''' </summary>
   Public ReadOnly Property WCBaselines(forAsset As Asset) As IReadOnlyDictionary(Of Venue, Double)
      Get
         Dim byVenue As UIDDictionary(Of Venue, Double) = Nothing
         If Not _byAsset.TryGetValue(forAsset, byVenue) Then
            ' Unknown assets get the shared empty venue map. A known asset returns its live
            ' inner dictionary.
            Return EMPTY_VENUE_DICT
         End If
         Return byVenue
      End Get
   End Property

#Region "Object Overrides"

   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then
         Return True
      End If
      Dim asBase = TryCast(obj, BaselineWCData)
      If asBase Is Nothing Then
         Return False
      End If
      ' Equality is decided by the Entity comparison alone, so the stored baseline, projection
      ' and RFG values do not affect it.
      Return Me = asBase
   End Function

   Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then
         Return True
      End If

      Dim asT As BaselineWCData = TryCast(other, BaselineWCData)
      ' Another BaselineWCData is required, and the rest of the comparison is done by the base
      ' class with the GUID map.
      Return asT IsNot Nothing AndAlso MyBase.Equals(other, idMap)
   End Function

   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then
         Return True
      End If

      Dim asT As BaselineWCData = TryCast(other, BaselineWCData)
      ' Same type check as Equals, with the base comparison ignoring GUIDs.
      Return asT IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
   End Function

   Public Overloads Shared Operator =(o1 As BaselineWCData, o2 As BaselineWCData) As Boolean
      If o1 Is o2 Then
         Return True
      End If

      ' The casts select the Entity operator rather than calling this one recursively.
      If Not CType(o1, Entity) = CType(o2, Entity) Then
         Return False
      End If

      Return True
   End Operator

   Public Overloads Shared Operator <>(o1 As BaselineWCData, o2 As BaselineWCData) As Boolean
      Return Not (o1 = o2)
   End Operator

#End Region 'Object Overrides

#Region "Serialization/Deserialization"

   Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      'Stores all values by venue
      Dim buildVenues As New Dictionary(Of Guid, Dictionary(Of Guid, Double))(_byVenue.Count)
      ' Only the venue-keyed index is written. The asset-keyed index holds the same pairs and
      ' is not saved separately.
      For Each venKVP In _byVenue
         buildVenues.Add(venKVP.Key.GUID, venKVP.Value.ExtractUIDs())
      Next

      ' These archive keys must match the ones read in Deserialize.
      into.AddObject("VenueValues", buildVenues)
      into.AddObject("2DProjectionValues", my2DProjVals.ExtractUIDs())
      into.AddObject("RFG000Values", myRFG000Vals.ExtractUIDs())
      into.AddObject("RFG025Values", myRFG025Vals.ExtractUIDs())
      into.AddObject("RFG045Values", myRFG045Vals.ExtractUIDs())
      into.AddObject("RFG075Values", myRFG075Vals.ExtractUIDs())
      Return errLog
   End Function

   Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
      With Me
         ' Only _resDat is filled here and the stored dictionaries are left as they are. A
         ' missing "VenueValues" entry yields Nothing, which ResolveAllReferences treats as
         ' nothing to resolve.
         Dim tmpRes As New ResolveData() With {
            .VenueValues = from.ExtractObject(Of Dictionary(Of Guid, Dictionary(Of Guid, Double)))("VenueValues", Nothing, errLog, StringID, ""),
            .Projection2DValues = from.ExtractIDDictionary(Of Double)("2DProjectionValues", StringID, errLog, ""),
            .RFG000Values = from.ExtractIDDictionary(Of Double)("RFG000Values", StringID, errLog, ""),
            .RFG025Values = from.ExtractIDDictionary(Of Double)("RFG025Values", StringID, errLog, ""),
            .RFG045Values = from.ExtractIDDictionary(Of Double)("RFG045Values", StringID, errLog, ""),
            .RFG075Values = from.ExtractIDDictionary(Of Double)("RFG075Values", StringID, errLog, "")
         }

         ._resDat = tmpRes
      End With

      Return errLog
   End Function

   Public Overrides Sub ResolveAllReferences()
      MyBase.ResolveAllReferences()
      If _resDat Is Nothing Then
         Return
      End If

      ' With no venue map, the pending projection and RFG maps are discarded as well.
      If _resDat.VenueValues Is Nothing Then
         _resDat = Nothing
         Return
      End If

      ' The pending data is released only when every map is null or empty.
      If _resDat.IsFullyResolved Then
         _resDat = Nothing
         Return
      End If
   End Sub

   Private Sub ResolveVenueDictValues(ByRef toRes As Dictionary(Of Guid, Double), into As ObservableDictionaryWithUndo(Of Venue, Double))

   End Sub
#End Region

   Private Sub RemoveVenue(v As Venue)
      Dim byAsset As UIDDictionary(Of Asset, Double) = Nothing
      ' A venue with no stored values has nothing to reset.
      If Not _byVenue.TryGetValue(v, byAsset) Then
         Return
      End If
      Dim up As UndoPack = New UndoPack("Remove all data associated with " & v.GetTypeAndIDString & " from " & GetTypeAndIDString() & ".")
      'Remove its defaults
      For Each roc In New List(Of Asset)(byAsset.Keys)
         BaselineValue(v, roc, up) = DEFAULT_WC_VALUE
      Next
   End Sub

   Private Sub RemoveROC(roc As Asset)
      Dim byVenue As UIDDictionary(Of Venue, Double) = Nothing
      ' An asset with no stored values has nothing to reset.
      If Not _byAsset.TryGetValue(roc, byVenue) Then
         Return
      End If
      Dim up As UndoPack = New UndoPack("Remove all data associated with " & roc.GetTypeAndIDString & " from " & GetTypeAndIDString() & ".")
      'Remove its defaults
      For Each v In New List(Of Venue)(byVenue.Keys)
         BaselineValue(v, roc, up) = DEFAULT_WC_VALUE
      Next
   End Sub

#End Region 'Functions

   ''' <summary>
   ''' Holds loaded or copied values until they are resolved
   ''' </summary>
   Private Class ResolveData
      Public Property VenueValues As IDictionary(Of Guid, Dictionary(Of Guid, Double))
      Public Projection2DValues As IDictionary(Of Guid, Double)
      Public RFG000Values As IDictionary(Of Guid, Double)
      Public RFG025Values As IDictionary(Of Guid, Double)
      Public RFG045Values As IDictionary(Of Guid, Double)
      Public RFG075Values As IDictionary(Of Guid, Double)

      Public ReadOnly Property IsFullyResolved As Boolean
         Get
            ' True when nothing remains to be resolved. Each map counts as done when it is
            ' either null or empty.
            Return VenueValues.IsNullOrEmpty() AndAlso
               Projection2DValues.IsNullOrEmpty() AndAlso
               RFG000Values.IsNullOrEmpty() AndAlso
               RFG025Values.IsNullOrEmpty() AndAlso
               RFG045Values.IsNullOrEmpty() AndAlso
               RFG075Values.IsNullOrEmpty()
         End Get
      End Property
   End Class
End Class
