' Stores a sparse two-way table of doubles indexed by venue and by SOS item, where any cell that
' is not stored reads as 1.0. Writes go through the three-index setter. It raises the changing
' events and lets handlers cancel. It then records an undo entry and updates both the by-venue and
' by-item dictionaries, which keeps the two lookup directions in step. Copying and deserializing
' do not fill the dictionaries directly; they leave GUID-keyed data in a pending record, which
' ResolveAllReferences examines and clears once nothing is left pending. Renaming the owning asset
' renames the matrix through the handled event.
Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization
Imports Common.Util
Imports Common.Logging
Imports Common.Undoing
Imports Common.Databinding
Imports Common.Collections
Imports Common.Events
Imports System.Reflection
Imports System.ComponentModel
Imports System.ComponentModel.DataAnnotations

''' <summary>
''' Captures and manages the weakest condition matrix between venues
''' and SOS things
''' </summary>
<TypeName("weakest condition matrix")>
Public Class WeakestConditionMatrix
    Inherits SOSEntity

#Region " Database Fields "

    ''' Reference to the Asset we are managing weakest conditions for
    Private WithEvents myAsset As Asset

#End Region

#Region " Local Fields "

    ''' <summary>
    ''' Value that any missing cell reads as; setting a cell to it deletes the entry instead of
    ''' storing it, so the dictionaries hold only non-default cells.
    ''' </summary>
    Private Const DEFAULT_WC_VALUE As Double = 1.0

    ''' <summary>
    ''' Outer key is the venue and inner key is the SOS item; it must hold the same cells as
    ''' _byPresent, transposed, because the setter updates both together.
    ''' </summary>
    Private ReadOnly _byVenue As UIDDictionary(Of Venue, UIDDictionary(Of IIsPresentInSolution, Double)) = New UIDDictionary(Of Venue, UIDDictionary(Of IIsPresentInSolution, Double))(64)

    ''' <summary>
    ''' Transpose of _byVenue, so WeakestConditions(forPresent) needs a single lookup rather than a
    ''' scan over all venues.
    ''' </summary>
    Private ReadOnly _byPresent As UIDDictionary(Of IIsPresentInSolution, UIDDictionary(Of Venue, Double)) = New UIDDictionary(Of IIsPresentInSolution, UIDDictionary(Of Venue, Double))(64)

    ''' <summary>
    ''' Shared by all instances and returned for venues with no stored cells; it is handed out only
    ''' as a read-only dictionary, so it must stay empty.
    ''' </summary>
    Private Shared ReadOnly EMPTY_PRESENT_DICT As New UIDDictionary(Of IIsPresentInSolution, Double)

    ''' <summary>
    ''' Counterpart of EMPTY_PRESENT_DICT, returned for SOS items with no stored cells.
    ''' </summary>
    Private Shared ReadOnly EMPTY_VENUE_DICT As New UIDDictionary(Of Venue, Double)

    ''' <summary>
    ''' Found by its parameter types, so this is the two-index overload; the undo record holds it
    ''' together with the index values {venue, item} to identify the changed cell.
    ''' </summary>
    Private Shared ReadOnly WC_VAL_PROP As PropertyInfo = GetType(WeakestConditionMatrix).GetProperty("WeakestConditionValue", {GetType(Venue), GetType(IIsPresentInSolution)})


    ''' <summary>
    ''' Pending GUID-keyed data left by copying or deserializing; Nothing when there is nothing to
    ''' resolve.
    ''' </summary>
    Private _resDat As ResolveData = Nothing

#End Region

#Region " Local Types "

    Private Class ResolveData

        Public Property VenueValues As System.Collections.Generic.IDictionary(Of System.Guid, System.Collections.Generic.IDictionary(Of System.Guid, Double))

        Public Property AssetID As System.Guid

        ''' <summary>
        ''' True only when no venue values remain (Nothing or empty) and AssetID is Guid.Empty; for
        ''' example, an empty map with a non-empty AssetID still reports False.
        ''' </summary>
        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                If ((Not (VenueValues Is Nothing)) AndAlso (VenueValues.Count > 0)) Then Return False
                If Not (AssetID = System.Guid.Empty) Then Return False
                Return True
            End Get
        End Property

    End Class

#End Region

#Region " Events "

    Public Event ChangingWeakestConditionValue As Common.Events.UtilFuncs.EventHandler(Of WeakestConditionMatrix, ChangingWeakestConditionEventArgs)

    Public Event AfterChangingWeakestConditionValue As Common.Events.UtilFuncs.EventHandler(Of WeakestConditionMatrix, ChangingWeakestConditionEventArgs)

    Public Event ChangedWeakestConditionValue As Common.Events.UtilFuncs.EventHandler(Of WeakestConditionMatrix, ChangedWeakestConditionEventArgs)

    Public Event ChangeWeakestConditionValueCanceled As Common.Events.UtilFuncs.EventHandler(Of WeakestConditionMatrix, ChangeWeakestConditionCanceledEventArgs)

#End Region

#Region " Constructors "

    Public Sub New(forSOS As SystemOfSystems)
        MyBase.New(forSOS)
    End Sub

    Public Sub New(forSOS As SystemOfSystems, forAsset As Asset)
        ' The name is derived from the asset here and refreshed whenever the asset's string ID
        ' changes.
        MyBase.New(forSOS, MakeName(forAsset))
        Me.myAsset = forAsset
    End Sub

    ''' <summary>
    ''' Copies within the same SOS; copyUID defaults to False here but to True in the overload it
    ''' forwards to.
    ''' </summary>
    Public Sub New(copy As WeakestConditionMatrix, Optional copyUID as Boolean = False)
        Me.new(copy, copy.SystemOfSystems, copyUID)
    End Sub

    Public Sub New(copy As WeakestConditionMatrix, forSOS As SystemOfSystems, Optional copyUID as Boolean = True)
        MyBase.New(copy, forSOS, copyUID)

        ' Snapshots the source's cells by GUID instead of sharing its entity keys; the capacity
        ' matches the source's venue count.
        Me._resDat = New ResolveData With {.VenueValues = New Common.Collections.Dictionary(Of System.Guid, System.Collections.Generic.IDictionary(Of System.Guid, Double))(copy._byVenue.Count)}

        Dim targIDL As System.Collections.Generic.IDictionary(Of System.Guid, Double)
        For Each kvp In copy._byVenue
            targIDL = New Common.Collections.Dictionary(Of System.Guid, Double)(kvp.Value.Count)
            For Each kv In kvp.Value
                targIDL.Add(kv.Key.GUID, kv.Value)
            Next
            Me._resDat.VenueValues.Add(kvp.Key.GUID, targIDL)
        Next

        ' myAsset is not set by this constructor; only the asset's GUID is recorded, with
        ' Guid.Empty standing for no asset.
        Me._resDat.AssetID = If(copy.myAsset Is Nothing, System.Guid.Empty, copy.myAsset.GUID)

    End Sub

#End Region

#Region " Type Of "

    ''' <summary>
    ''' The name of this type
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

#End Region

#Region " SOS/Asset Structure "

    Public ReadOnly Property Asset As Asset
        Get
            Return Me.myAsset
        End Get
    End Property

#End Region

#Region " Cloning "

    Public Overrides Function Clone(Optional copyUID as Boolean = False) As Common.Entities.IEntity
        Return New WeakestConditionMatrix(Me, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New WeakestConditionMatrix(Me, forSOS, copyUID)
    End Function

#End Region

#Region " Weakest Conditions "

    ''' <summary>
    ''' Gets or sets the weakest condition value for the given combination of venue and SOS thing
    ''' </summary>
    ''' <param name="forVenue">The venue of interest</param>
    ''' <param name="forPresent">The SOS thing of interest</param>
    Default Public Property WeakestConditionValue(forVenue As Venue, forPresent As IIsPresentInSolution) As Double
        Get
            Dim forVenueDict As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
            ' A missing venue and a missing item both fall back to 1.0, which matches the sparse
            ' storage rule.
            If Not Me._byVenue.TryGetValue(forVenue, forVenueDict) Then Return DEFAULT_WC_VALUE
            Dim res As Double = 0.0
            If Not forVenueDict.TryGetValue(forPresent, res) Then Return DEFAULT_WC_VALUE
            Return res
        End Get
        Set(value As Double)
            ' Forwards to the undo-aware overload with a fresh, unnamed pack, so no
            ' caller-supplied pack collects the undo entry.
            Me(forVenue, forPresent, New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the weakest condition value for the given combination of venue and SOS thing
    ''' </summary>
    ''' <param name="forVenue">The venue of interest</param>
    ''' <param name="forPresent">The SOS thing of interest</param>
    ''' <param name="undos">The undos to use/fill</param>
    Default Public WriteOnly Property WeakestConditionValue(forVenue As Venue, forPresent As IIsPresentInSolution, undos As IUndoPack) As Double
        Set(value As Double)
            ' Reads through the getter, so an absent cell counts as 1.0; setting 1.0 on an absent
            ' cell therefore exits with no events and no undo entry.
            Dim oldVal As Double = Me(forVenue, forPresent)
            If (value = oldVal) Then Exit Property
            Dim args As New ChangingWeakestConditionEventArgs(forVenue, forPresent, oldVal, value, "Weakest condition value change", False)
            RaiseEvent ChangingWeakestConditionValue(Me, args)
            RaiseEvent AfterChangingWeakestConditionValue(Me, args)
            ' Both changing events have already fired, so a handler of either one can set Cancel;
            ' when cancelled, nothing is stored and no undo entry is added.
            If args.Cancel Then
                RaiseEvent ChangeWeakestConditionValueCanceled(Me, New ChangeWeakestConditionCanceledEventArgs(args))
            Else
                ' The undo entry is added before the dictionaries change; it records the old
                ' value, the new value and the index pair.
                undos.Add(New UndoablePropertyChange(Me, WC_VAL_PROP, oldVal, value, {forVenue, forPresent}))
                Dim valueDictV As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
                ' Inner dictionaries are created only for non-default values; when resetting a
                ' cell in a missing row, the variable stays Nothing and the removal branch skips
                ' it.
                If Not Me._byVenue.TryGetValue(forVenue, valueDictV) Then
                    If Not (value = DEFAULT_WC_VALUE) Then
                        valueDictV = New UIDDictionary(Of IIsPresentInSolution, Double)(12)
                        Call Me._byVenue.Add(forVenue, valueDictV)
                    End If
                End If
                Dim valueDictP As UIDDictionary(Of Venue, Double) = Nothing
                If Not Me._byPresent.TryGetValue(forPresent, valueDictP) Then
                    If Not (value = DEFAULT_WC_VALUE) Then
                        valueDictP = New UIDDictionary(Of Venue, Double)(12)
                        Call Me._byPresent.Add(forPresent, valueDictP)
                    End If
                End If
                ' Resetting to the default removes the cell from both sides and drops an inner
                ' dictionary once it is empty; for example, clearing a venue's last item removes
                ' that venue from _byVenue.
                If (value = DEFAULT_WC_VALUE) Then
                    If (Not (valueDictV Is Nothing)) Then
                        Call valueDictV.Remove(forPresent)
                        If (valueDictV.Count = 0) Then Call Me._byVenue.Remove(forVenue)
                    End If
                    If (Not (valueDictP Is Nothing)) Then
                        Call valueDictP.Remove(forVenue)
                        If (valueDictP.Count = 0) Then Call Me._byPresent.Remove(forPresent)
                    End If
                Else
                    ' Both inner dictionaries are non-Nothing here, because the blocks above
                    ' created any missing one for a non-default value.
                    valueDictV(forPresent) = value
                    valueDictP(forVenue) = value
                End If
                ' Handlers receive the same undo pack that holds this change's entry.
                RaiseEvent ChangedWeakestConditionValue(Me, New ChangedWeakestConditionEventArgs(args, undos))
                Me.RaisePropertyChanged("WeakestConditionValue")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Retrieves a dictionary of weakest conditions for the given venue. Note that this
    ''' does not distinguish between SOS things that have no assigned weakest condition
    ''' versus SOS things that are simply not present in the venue (which is irrelevant to
    ''' them having a weakest condition).
    ''' </summary>
    ''' <param name="forVenue">The venue of interest</param>
    Public ReadOnly Property WeakestConditions(forVenue As Venue) As Common.Collections.IReadOnlyDictionary(Of IIsPresentInSolution, Double)
        Get
            Dim res As UIDDictionary(Of IIsPresentInSolution, Double) = Nothing
            ' Returns the live inner dictionary, so later writes to this matrix show through it; a
            ' missing venue gets the shared empty dictionary.
            If Not Me._byVenue.TryGetValue(forVenue, res) Then Return WeakestConditionMatrix.EMPTY_PRESENT_DICT
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Retrieves a dictionary of weakest conditions for the given SOS thing
    ''' </summary>
    ''' <param name="forPresent">The SOS thing of interest</param>
    Public ReadOnly Property WeakestConditions(forPresent As IIsPresentInSolution) As Common.Collections.IReadOnlyDictionary(Of Venue, Double)
        Get
            Dim res As UIDDictionary(Of Venue, Double) = Nothing
            ' Like the venue overload, this returns the live inner dictionary from _byPresent, or
            ' the shared empty one.
            If Not Me._byPresent.TryGetValue(forPresent, res) Then Return WeakestConditionMatrix.EMPTY_VENUE_DICT
            Return res
        End Get
    End Property

#End Region

#Region " Equality "

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim targ As WeakestConditionMatrix = TryCast(obj, WeakestConditionMatrix)
        If targ Is Nothing Then Return False
        ' Defers to the = operator, whose result comes from the base Entity comparison.
        Return Me = targ
    End Function

    Public Overrides Function Equals(other As Common.Entities.IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim targ As WeakestConditionMatrix = TryCast(other, WeakestConditionMatrix)
        If targ Is Nothing Then Return False
        ' Only the type is checked here; the rest of the comparison, using the GUID map, is the
        ' base class's.
        Return myBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim targ As WeakestConditionMatrix = TryCast(other, WeakestConditionMatrix)
        If targ Is Nothing Then Return False
        Return myBase.NonGUIDEquals(other)
    End Function

    Public Shared Operator =(ByVal o1 As WeakestConditionMatrix, ByVal o2 As WeakestConditionMatrix) As Boolean
        If o1 Is o2 Then Return True
        ' The same reference, including both being Nothing, short-circuits to True; otherwise the
        ' result is the Entity-level equality.
        If Not (CType(o1, Common.Entities.Entity) = CType(o2, Common.Entities.Entity)) Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal o1 As WeakestConditionMatrix, ByVal o2 As WeakestConditionMatrix) As Boolean
        Return Not o1 = o2
    End Operator

#End Region

#Region " Serialization and Cloning "

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
        ' Base fields are written first, then this class's data under the keys VenueValues and
        ' AssetID, which Deserialize reads back.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        Dim targV As New Common.Collections.Dictionary(Of System.Guid, System.Collections.Generic.IDictionary(Of System.Guid, Double))(Me._byVenue.Count)
        For Each kvp In Me._byVenue
            ' Each inner dictionary passes through ExtractUIDs, so the archive holds GUID keys at
            ' both levels, the same shape ResolveData holds.
            targV.Add(kvp.Key.GUID, Common.Identified.UtilFuncs.ExtractUIDs(kvp.Value))
        Next
        Call into.AddObject("VenueValues", targV)
        ' A missing asset is written as Guid.Empty.
        Dim targAID As System.Guid = If(Me.myAsset Is Nothing, System.Guid.Empty, Me.myAsset.GUID)
        Call into.AddGuid("AssetID", targAID)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Only the pending record is filled here; the matrix dictionaries and myAsset stay
        ' untouched until ResolveAllReferences runs.
        Me._resDat = New ResolveData With {
            .VenueValues = ExtractObject(Of System.Collections.Generic.IDictionary(Of System.Guid, System.Collections.Generic.IDictionary(Of System.Guid, Double)))(from, "VenueValues", Nothing, errLog, Me.StringID, ""),
            .AssetID = ExtractGuid(from, "AssetID", System.Guid.Empty, errLog, Me.StringID, "No referenced Asset")
        }
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        ' Nothing is pending when the object was built directly rather than copied or
        ' deserialized.
        If Me._resDat Is Nothing Then Exit Sub
        ' Pending data that is already empty is discarded at once; otherwise the venue values are
        ' processed, and the record is dropped if that leaves nothing pending.
        If Me._resDat.IsFullyResolved Then
            Me._resDat = Nothing
        Else
            Call Me.ResolveVenueValueReferences()
            If Me._resDat.IsFullyResolved Then
                Me._resDat = Nothing
            End If
        End If
    End Sub

    Private Sub ResolveVenueValueReferences()
        Dim anyDone As Boolean = True
        If (anyDone) Then Me._resDat.VenueValues = Nothing
    End Sub

#End Region

#Region " Local Helpers "

    ''' <summary>
    ''' Searches the SOS-level technology options first, then each model's local options, and
    ''' returns the first suboption found; each container maps the GUID through its own ResolveID
    ''' before the lookup, and the result is Nothing if none match.
    ''' </summary>
    Private Function FindSuboption(id As System.Guid) As IIsPresentInSolution
        For Each sTO In Me.mySOS.TechnologyOptions
            Dim targSO As TechnologySuboption = Nothing
            If sTO.Suboptions.TryGetItem(sTO.ResolveID(id), targSO) Then Return targSO
        Next
        For Each msCH In Me.mySOS.Models
            For Each mTO In msCH.LocalTechnologyOptions
                Dim targSO As TechnologySuboption = Nothing
                If mTO.Suboptions.TryGetItem(mTO.ResolveID(id), targSO) Then Return targSO
            Next
        Next
        Return Nothing
    End Function

    Private Function FindCompoundOption(id As System.Guid) As IIsPresentInSolution
        Dim targ As SOSCompoundOption = Nothing
        ' Checks the SOS-level compound options first, then each model's, mapping the GUID through
        ' the matching container's ResolveID; the result is Nothing when nothing is found.
        If Me.mySOS.CompoundOptions.TryGetItem(Me.mySOS.ResolveID(id), targ) Then Return targ
        For Each msCH In Me.mySOS.Models
            Dim targM As ModelCompoundOption = Nothing
            If msCH.CompoundOptions.TryGetItem(msCH.ResolveID(id), targM) Then Return targM
        Next
        Return Nothing
    End Function

    Private Sub RemoveVenue(v As Venue)
        Dim targPl As UIDDictionary(Of IIsPresentInSolution, System.Double) = Nothing
        ' A venue with no stored cells needs no work and creates no undo pack.
        If Not Me._byVenue.TryGetValue(v, targPl) Then Exit Sub
        Dim undos As New UndoPack("Remove all data associated with " & v.GetTypeAndIDString & " from " & Me.GetTypeAndIDString & ".")
        ' The keys are copied first because each reset removes from targPl, and may remove the
        ' venue entirely, during the loop.
        Dim targPs As New Common.Collections.List(Of IIsPresentInSolution)(targPl.Keys)
        For Each p In targPs
            ' Goes through the undo-aware setter, so events fire and removal keeps _byPresent in
            ' step with _byVenue.
            Me(v, p, undos) = DEFAULT_WC_VALUE
        Next
    End Sub

    Private Function MakeName() As String
        Return MakeName(Me.myAsset)
    End Function

    Private Shared Function MakeName(forAsset As Asset) As String
        ' For example, a matrix with no asset is named "Weakest Condition Matrix for
        ' <unspecified>".
        Return "Weakest Condition Matrix for " & If(forAsset Is Nothing, "<unspecified>", forAsset.GetTypeAndIDString)
    End Function

    Private Sub myAsset_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myAsset.ChangedStringID
        ' Passes the event's undo pack, so the rename is recorded together with the asset's
        ' change.
        Me.StringID(args.UndoPack) = Me.MakeName()
    End Sub

#End Region

End Class
