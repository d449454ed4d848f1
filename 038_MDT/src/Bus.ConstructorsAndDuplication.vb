' Builds Bus objects, either empty or as a deep copy of another bus, each owning ten undo-aware
' keyed lists of attached equipment and loads. Both instance constructors create those lists,
' reset the name-validation flag, the cache and the resolve data, tie the collections together,
' and end by building one combined asset view with MakeAllAssets. The copy constructor clones
' every item from the source with name checking suspended, records source-to-clone GUID mappings
' in IDMapManager when new UIDs are issued, and sets water-pump load sections aside in ResolveData
' instead of cloning them. The shared constructor registers the negative-priority log message.
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.MathT
Imports Common.Tuples
Imports Common.Units
Imports Common.Identified
Imports Common.Events
Imports Common.Util
Imports Common.Exceptions
Imports Common.Serialization
Imports Common.Logging
Imports Common.Undoing

Partial Public Class Bus
    Inherits Node

#Region "Constants"
    ''' <summary>
    ''' Log entries are keyed by integer, and the ERRS values below serve as those keys.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(Bus), False)

#Region "Reflection"
    ''' <summary>
    ''' Looks up the property named by PRIORITY_TAG that takes no index arguments; the result is
    ''' Nothing if Bus has no such property.
    ''' </summary>
    Private Shared ReadOnly PRIORITY_PROP As Global.System.Reflection.PropertyInfo = GetType(Bus).GetProperty(PRIORITY_TAG, Type.EmptyTypes)

#End Region 'Reflection
#End Region 'Constants

#Region "Errors and Logging"

    Private Enum ERRS As Integer
        PRIORITY_LT_0
    End Enum

#End Region

#Region "Fields"

#End Region 'Fields

#Region "Constructors"

    Shared Sub New()
        ' The two placeholders take the bus description and its owner's description, matching the
        ' two argument descriptions in the array.
        LOGENTMGR.Prototype(ERRS.PRIORITY_LT_0) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error,
            "{0} of {1} cannot have a negative priority.",
            "All priority values must be greater than or equal to 0.  Negative values are not allowed.",
            New String() {"The type and name of this bus.", "The type and name of the owner of this bus."})
        LOGENTMGR.AssertEntityType(GetType(Bus))
    End Sub

    Public Sub New()
        ' A bus built this way has no microgrid and an empty name.
        Me.New(Nothing, String.Empty)
    End Sub

    Public Sub New(ByVal mg As Microgrid)
        Me.New(mg, String.Empty)
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal name As String)
        MyBase.New(mg, name)
        ' Every list starts with room for 8 items and is not sorted.
        Me.myLoadSects = New UIDObservableKeyedBindingListWithUndo(Of ILoadSection)(8, Common.Collections.SortType.NotSorted)
        Me.myDGens = New UIDObservableKeyedBindingListWithUndo(Of DieselGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myNGGens = New UIDObservableKeyedBindingListWithUndo(Of NaturalGasGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myPGens = New UIDObservableKeyedBindingListWithUndo(Of PropaneGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myWGens = New UIDObservableKeyedBindingListWithUndo(Of WindGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myHGens = New UIDObservableKeyedBindingListWithUndo(Of HydroGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.mySGens = New UIDObservableKeyedBindingListWithUndo(Of SolarGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myBats = New UIDObservableKeyedBindingListWithUndo(Of Battery)(8, Common.Collections.SortType.NotSorted)
        Me.myInverters = New UIDObservableKeyedBindingListWithUndo(Of Inverter)(8, Common.Collections.SortType.NotSorted)
        Me.myUPSs = New UIDObservableKeyedBindingListWithUndo(Of UninterruptiblePowerSupply)(8, Common.Collections.SortType.NotSorted)
        Me._lStatCache = Nothing
        _validateNames = True
        _resDat = Nothing

        ' This runs only after all ten lists exist. MakeAllAssets comes last so the combined view
        ' wraps the final list instances.
        Me.TieAllCollections()
        Me.MakeAllAssets()
    End Sub

    ''' <summary>
    ''' An Optional Boolean defaulting to Nothing is False, so by default the clones get fresh
    ''' GUIDs. The copy argument must not be Nothing, because its Microgrid is read before
    ''' delegating.
    ''' </summary>
    Public Sub New(ByVal copy As Bus, Optional ByVal copyUID As Boolean = Nothing)
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    Public Sub New(ByVal copy As Bus, ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = Nothing)
        MyBase.New(copy, forMG, copyUID)

        Me.myLoadSects = New UIDObservableKeyedBindingListWithUndo(Of ILoadSection)(8, Common.Collections.SortType.NotSorted)
        Me.myDGens = New UIDObservableKeyedBindingListWithUndo(Of DieselGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myNGGens = New UIDObservableKeyedBindingListWithUndo(Of NaturalGasGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myPGens = New UIDObservableKeyedBindingListWithUndo(Of PropaneGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myWGens = New UIDObservableKeyedBindingListWithUndo(Of WindGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myHGens = New UIDObservableKeyedBindingListWithUndo(Of HydroGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.mySGens = New UIDObservableKeyedBindingListWithUndo(Of SolarGenerator)(8, Common.Collections.SortType.NotSorted)
        Me.myBats = New UIDObservableKeyedBindingListWithUndo(Of Battery)(8, Common.Collections.SortType.NotSorted)
        Me.myInverters = New UIDObservableKeyedBindingListWithUndo(Of Inverter)(8, Common.Collections.SortType.NotSorted)
        Me.myUPSs = New UIDObservableKeyedBindingListWithUndo(Of UninterruptiblePowerSupply)(8, Common.Collections.SortType.NotSorted)
        Me._lStatCache = Nothing

        _validateNames = True
        _resDat = Nothing
        ' The lists must be tied before duplication starts, so the tied collections see each
        ' cloned item as it is added.
        Me.TieAllCollections()

        ' Clones are added while name checking is off. The Finally block turns it back on even if
        ' a clone or an Add throws partway through.
        Me.SuspendNameChecking()
        Try
            Me.DuplicateAllLoads(copy.LoadSections, Me.myLoadSects, copyUID)
            Me.DuplicateAll(copy.DieselGenerators, Me.myDGens, copyUID)
            Me.DuplicateAll(copy.NaturalGasGenerators, Me.myNGGens, copyUID)
            Me.DuplicateAll(copy.PropaneGenerators, Me.myPGens, copyUID)

            ' The bus's own add handlers for solar, wind and hydro generators are detached during
            ' their copy, so me_AddedSolarGenerator and its siblings do not run for the cloned
            ' items. Each is re-attached right after its list is filled.
            RemoveHandler Me.AddedSolarGenerator, AddressOf Me.me_AddedSolarGenerator
            Me.DuplicateAll(copy.SolarGenerators, Me.mySGens, copyUID)
            AddHandler Me.AddedSolarGenerator, AddressOf Me.me_AddedSolarGenerator

            RemoveHandler Me.AddedWindGenerator, AddressOf Me.me_AddedWindGenerator
            Me.DuplicateAll(copy.WindGenerators, Me.myWGens, copyUID)
            AddHandler Me.AddedWindGenerator, AddressOf Me.me_AddedWindGenerator

            RemoveHandler Me.AddedHydroGenerator, AddressOf Me.me_AddedHydroGenerator
            Me.DuplicateAll(copy.HydroGenerators, Me.myHGens, copyUID)
            AddHandler Me.AddedHydroGenerator, AddressOf Me.me_AddedHydroGenerator

            Me.DuplicateAll(copy.Batteries, Me.myBats, copyUID)
            Me.DuplicateAll(copy.Inverters, Me.myInverters, copyUID)
            Me.DuplicateAll(copy.UninterruptiblePowerSupplies, Me.myUPSs, copyUID)
        Finally
            Me.ResumeNameChecking()
        End Try

        ' Priority is copied into the field directly rather than through a property setter.
        Me._priority = copy._priority
        Me.MakeAllAssets()
    End Sub

    ''' <summary>
    ''' Each call replaces _resDat. Load sections flagged as water pumps are not cloned; only their
    ''' source GUIDs are kept in PumpIDs. Every other section is cloned with this bus as owner and
    ''' added to the target list, and its IDs are absorbed into IDMapManager.
    ''' </summary>
    Private Sub DuplicateAllLoads(Of ET As ILoadSection)(ByVal from As IReadOnlyCollection(Of ET), ByVal into As IKeyedCollection(Of Guid, ET), _copyUID As Boolean)
        _resDat = New ResolveData With {.PumpIDs = New List(Of Guid)(from.Count)}
        For Each fromItem As ET In from
            If fromItem.IsWaterPump Then
                _resDat.PumpIDs.Add(fromItem.GUID)
            Else
                Dim toAdd As ET = fromItem.Clone(Me, _copyUID)
                into.Add(toAdd)
                Me.IDMapManager.AbsorbFrom(toAdd)
                ' Only with fresh GUIDs does the source item need a mapping. For example, a source
                ' load with GUID A is cloned as GUID B, and the map then sends A to B so later
                ' lookups can translate old references.
                If Not _copyUID Then Me.IDMapManager(fromItem) = toAdd.GUID
            End If
        Next fromItem
    End Sub

    ''' <summary>
    ''' This is the same clone, add and map sequence as DuplicateAllLoads, without the water-pump
    ''' filter, used for every generator, battery, inverter and UPS list.
    ''' </summary>
    Private Sub DuplicateAll(Of ET As {IEntity, IBusEntity})(ByVal from As IReadOnlyCollection(Of ET), ByVal into As IKeyedCollection(Of Guid, ET), _copyUID As Boolean)
        For Each fromItem As ET In from
            Dim toAdd As ET = fromItem.Clone(Me, _copyUID)
            into.Add(toAdd)
            Me.IDMapManager.AbsorbFrom(toAdd)
            If Not _copyUID Then Me.IDMapManager(fromItem) = toAdd.GUID
        Next fromItem
    End Sub

#End Region 'Constructors

    ''' <summary>
    ''' Holds the source GUIDs of water-pump loads that were left uncloned during duplication.
    ''' </summary>
    Private Class ResolveData
        Public Property PumpIDs As ICollection(Of Guid)
        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' The data counts as resolved when PumpIDs is Nothing or has no entries.
                Return PumpIDs.IsNullOrEmpty
            End Get
        End Property
    End Class

#Region "Functions"

    ''' <summary>
    ''' Wraps a list typed by its item type as a view over IEntity, so lists of different item types
    ''' can be joined into one view.
    ''' </summary>
    Private Function MakeKCBV(Of ItemT As IEntity)(ByVal arg As IKeyedCollection(Of Guid, ItemT)) As KeyedCollectionBaseView(Of Guid, ItemT, IEntity)
        Return New KeyedCollectionBaseView(Of Guid, ItemT, IEntity)(arg)
    End Function

    Private Sub MakeAllAssets()
        ' A single Guid-keyed view across all ten lists. It is rebuilt at the end of each instance
        ' constructor, after the lists have been created.
        Me._allAssets = Common.Collections.UtilFuncs.MakeMultiKeyedCollectionView(Of Guid, IEntity)(
            Me.MakeKCBV(Of ILoadSection)(Me.myLoadSects),
            Me.MakeKCBV(Of DieselGenerator)(Me.myDGens),
            Me.MakeKCBV(Of NaturalGasGenerator)(Me.myNGGens),
            Me.MakeKCBV(Of PropaneGenerator)(Me.myPGens),
            Me.MakeKCBV(Of WindGenerator)(Me.myWGens),
            Me.MakeKCBV(Of HydroGenerator)(Me.myHGens),
            Me.MakeKCBV(Of SolarGenerator)(Me.mySGens),
            Me.MakeKCBV(Of Battery)(Me.myBats),
            Me.MakeKCBV(Of Inverter)(Me.myInverters),
            Me.MakeKCBV(Of UninterruptiblePowerSupply)(Me.myUPSs)
            )
    End Sub

#End Region 'Functions
End Class
