Imports MDT.Common.Numeric
Imports MDT.Common.Collections
Imports MDT.Common.Databinding
Imports MDT.Common.Events
Imports MDT.Common.Exceptions
Imports MDT.Common.Identified
Imports MDT.Common.Logging
Imports MDT.Common.Serialization
Imports MDT.Common.Util

Partial Public Class BusDesignOption
    Inherits BusEntity

    ''' <summary>
    ''' Shadows hides any LOGENTMGR of the base type, so this class logs with the prototypes set
    ''' in the shared constructor below.
    ''' </summary>
    Private Shared Shadows ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(BusDesignOption), False)

    Shared Sub New()
        ' Placeholders {0} to {2} match, in order, the three argument descriptions, so a
        ' caller logging this entry must supply all three values.
        LOGENTMGR.Prototype(ERRS.DUPLICATE_BUS_NAME) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} cannot be used as the name for {1} because it duplicates the name of a bus defined in {2}.", "Busses, including those defined in design options, must have names that are unique to all other busses or potential busses.  The provided name duplicates an existing name already defined.", New String() {"The provided, unacceptable name.", "The type and name of the bus being renamed.", "The type and name of the entity owning a bus that is already using the supplied name."})
        LOGENTMGR.Prototype(ERRS.UNOWNED) = Common.Logging.UtilFuncs.MakePrototype(LogCategories.Error, "{0} is not part of a microgrid design option.", "This can happen when a bus design option is created but not explicitly added to a microgrid design option.", New String() {"The type and name of the this bus design option."})
        LOGENTMGR.AssertEntityType(GetType(BusDesignOption))
    End Sub

    Public Sub New(ByVal forMG As Microgrid)
        MyBase.New(forMG, True, True)
        TieAllCollections()
    End Sub

    Public Sub New(ByVal forBus As Bus)
        MyClass.New(forBus, String.Empty)
    End Sub

    Public Sub New(ByVal forBus As Bus, ByVal name As String)
        MyBase.New(forBus, name, True, True)
        TieAllCollections()
    End Sub

    Public Sub New(ByVal copy As BusDesignOption, Optional copyUID As Boolean = False)
        ' This overload keeps the copy on the source's own bus. Use the overload below to
        ' attach it to another bus.
        MyClass.New(copy, copy.Bus, copyUID)
    End Sub

    Public Sub New(copy As BusDesignOption, forBus as Bus, Optional copyUID As Boolean = False)
        MyBase.New(copy, forBus, copyUID)
        ' The collections are tied before the DuplicateAll calls below fill them, so every
        ' copied item lands in an already tied list.
        TieAllCollections()
        ' A bus is cloned only when the copied option's microgrid does not list it by GUID. A
        ' bus that microgrid already holds is not cloned here.
        If copy.Bus IsNot Nothing AndAlso Not copy.Microgrid.Busses.ContainsKey(copy.Bus.GUID) Then
            'There was a bus defined which is not defined in the microgrid of the copy.  So clone it.
            ''' Note 10/28/2015: The following line may seem odd.  There are several ways to get a copy 
            ''' of the Bus conacted to this BusDesignOption.  The Bus property calls the Microgrid object and
            ''' tells it to find the Bus using this.Guid.  However, as of this writing the Bus property has
            ''' side effects that explicitly clear the ComplexBusOption before going to the microgrid for the
            ''' Bus.  Since it's not knowable WHY that was done, we cannot safely remove it.  Therefore we
            ''' want to avoid going through the Bus property.  Therefore, we grab the current field value in
            ''' the current Bus field.  If it doesn't match our current backreference in ComplexBusOption, then
            ''' we know we got a stale reference due to cloning and should only then call Bus.Clone() to get
            ''' a fresh copy of the Bus.  This should be enough fresh objects to ensure the clone is complete
            ''' and only shares the Microgrid object with the original.
            Dim b As Bus = myBus
            ' The clone replaces myBus only when the bus now in that field does not point back at
            ' this new option. Otherwise the bus in the field is kept.
            If b.ComplexBusOption IsNot Me Then myBus = CType(copy.Bus.Clone(myMicrogrid, copyUID), Bus)
        End If
        ' Each equipment list of copy is duplicated into the matching list of this option, in
        ' this fixed order, with copyUID passed through unchanged.
        Me.DuplicateAll(copy.LoadSections, myLoadSects, copyUID)
        Me.DuplicateAll(copy.DieselGenerators, myDGens, copyUID)
        Me.DuplicateAll(copy.NaturalGasGenerators, myNGGens, copyUID)
        Me.DuplicateAll(copy.PropaneGenerators, myPGens, copyUID)
        Me.DuplicateAll(copy.SolarGenerators, mySGens, copyUID)
        Me.DuplicateAll(copy.WindGenerators, myWGens, copyUID)
        Me.DuplicateAll(copy.HydroGenerators, myHGens, copyUID)
        Me.DuplicateAll(copy.Batteries, myBats, copyUID)
        Me.DuplicateAll(copy.Inverters, myInverters, copyUID)
        Me.DuplicateAll(copy.UninterruptiblePowerSupplies, myUPSs, copyUID)
    End Sub


#Region "Equipment Collections"

    Private WithEvents myLoadSects As New UIDObservableKeyedBindingListWithUndo(Of ILoadSection)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myDGens As New UIDObservableKeyedBindingListWithUndo(Of DieselGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myNGGens As New UIDObservableKeyedBindingListWithUndo(Of NaturalGasGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myPGens As New UIDObservableKeyedBindingListWithUndo(Of PropaneGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myWGens As New UIDObservableKeyedBindingListWithUndo(Of WindGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myHGens As New UIDObservableKeyedBindingListWithUndo(Of HydroGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents mySGens As New UIDObservableKeyedBindingListWithUndo(Of SolarGenerator)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myBats As New UIDObservableKeyedBindingListWithUndo(Of Battery)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myInverters As New UIDObservableKeyedBindingListWithUndo(Of Inverter)(8, Common.Collections.SortType.Ascending)
    Private WithEvents myUPSs As New UIDObservableKeyedBindingListWithUndo(Of UninterruptiblePowerSupply)(8, Common.Collections.SortType.Ascending)

#End Region
#Region "Cache"

    ''' <summary>
    ''' Cached realizations are keyed by integer lists, which are hashed through MyListHasher.
    ''' </summary>
    Private _realCache As New Common.Collections.Dictionary(Of Common.Collections.IList(Of Integer), BusDesignOptionRealization)(1000, New MyListHasher)

#End Region

End Class
