' Supports MicrogridDesignOption with equality checks for its fixed design pieces, keyed undoable
' lists for bus options and taboo tags, and undo objects used when option realizations change.
' FixedPieces can be compared three ways: under a GUID map, with non-GUID comparers, or with
' default equality. TabooRealizationUndoer and ComplexOptionUndoPack wrap undo and redo around
' state on the design option or its microgrid. InvalidateRealizationsEventArgs passes an undo
' pack's event data along with the reason realizations were invalidated.
Option Infer On
Imports Common.Logging
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util.ExtensionMethods
Imports Common.Collections
Imports Common.Numerics
Imports Common.Entities
Imports Common.Data
Imports Common.Identified
Imports System.Xml.Serialization
Imports Common.Serialization
Imports Common.Time
Imports Common.Util
Imports Common.DataManagement
Imports Common.Exceptions
Imports Common.Databinding
Imports Common.Distributions
Imports Common.DistributionSystemAnalysis
Imports System.ComponentModel

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

    Partial Public Class FixedPieces

        ''' <summary>
        ''' Shared instance with empty Nodes, ThermalLoads and Insertions collections; the other
        ''' members are not set here.
        ''' </summary>
        Public Shared ReadOnly EMPTY As New FixedPieces With {.Nodes = New UIDKeyedCollection(Of Node)(), _
                                                              .ThermalLoads = New UIDKeyedCollection(Of ThermalLoad)(), _
                                                              .Insertions = New Common.Collections.List(Of MicrogridDesignOptionNodeInsertion)()}

        ''' <summary>
        ''' Compares all eight collections, passing idMap so entities with different GUIDs can still
        ''' match. AndAlso stops at the first collection that differs.
        ''' </summary>
        Public Overloads Function Equals(ByVal other As FixedPieces, ByVal idMap As GUIDMapManager) As Boolean
            If other Is Me Then Return True
            Return (DictCompare(other.Lines, Lines, idMap) _
                AndAlso Common.Entities.UtilFuncs.ItemListEquality(other.Nodes, Nodes, idMap, True) _
                AndAlso DictCompare(other.Switches, Switches, idMap) _
                AndAlso DictCompare(other.Transformers, Transformers, idMap) _
                AndAlso Common.Entities.UtilFuncs.ItemListEquality(other.ThermalLoads, ThermalLoads, idMap, True) _
                AndAlso DictCompare(other.DieselTanks, DieselTanks, idMap) _
                AndAlso DictCompare(other.PropaneTanks, PropaneTanks, idMap) _
                AndAlso Common.Entities.UtilFuncs.ItemListEquality(other.Insertions, Insertions, idMap, True))
        End Function

        ''' <summary>
        ''' Checks the same eight collections as Equals, but each one uses its type's
        ''' NonGUIDComparer instead of an id map.
        ''' </summary>
        Public Overloads Function NonGUIDEquals(ByVal other As FixedPieces) As Boolean
            If other Is Me Then Return True
            Return (DictCompare(other.Lines, Lines, IUniquelyIdentified.NonGUIDComparer(Of Line).INSTANCE) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(other.Nodes, Nodes, IUniquelyIdentified.NonGUIDComparer(Of Node).INSTANCE) _
                AndAlso DictCompare(other.Switches, Switches, IUniquelyIdentified.NonGUIDComparer(Of Switch).INSTANCE) _
                AndAlso DictCompare(other.Transformers, Transformers, IUniquelyIdentified.NonGUIDComparer(Of Transformer).INSTANCE) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(other.ThermalLoads, ThermalLoads, IUniquelyIdentified.NonGUIDComparer(Of ThermalLoad).INSTANCE) _
                AndAlso DictCompare(other.DieselTanks, DieselTanks, IUniquelyIdentified.NonGUIDComparer(Of DieselTank).INSTANCE) _
                AndAlso DictCompare(other.PropaneTanks, PropaneTanks, IUniquelyIdentified.NonGUIDComparer(Of PropaneTank).INSTANCE) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(other.Insertions, Insertions, IUniquelyIdentified.NonGUIDComparer(Of MicrogridDesignOptionNodeInsertion).INSTANCE))
        End Function

        ''' <summary>
        ''' Reference-equal operands, including two Nothing values, return True at once. Otherwise
        ''' dictionaries use the default comparer of their value type, and the three lists get
        ''' Nothing as their comparer.
        ''' </summary>
        Public Shared Operator =(ByVal o1 As FixedPieces, ByVal o2 As FixedPieces) As Boolean
            If o1 Is o2 Then Return True
            Return (DictCompare(o2.Lines, o1.Lines, EqualityComparer(Of Line).Default) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(o2.Nodes, o1.Nodes, Nothing) _
                AndAlso DictCompare(o2.Switches, o1.Switches, EqualityComparer(Of Switch).Default) _
                AndAlso DictCompare(o2.Transformers, o1.Transformers, EqualityComparer(Of Transformer).Default) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(o2.ThermalLoads, o1.ThermalLoads, Nothing) _
                AndAlso DictCompare(o2.DieselTanks, o1.DieselTanks, EqualityComparer(Of DieselTank).Default) _
                AndAlso DictCompare(o2.PropaneTanks, o1.PropaneTanks, EqualityComparer(Of PropaneTank).Default) _
                AndAlso Common.Collections.UtilFuncs.ItemListEquality(o2.Insertions, o1.Insertions, Nothing))
        End Operator
        ''' <summary>
        ''' Defined as the exact negation of =, so the two operators always agree.
        ''' </summary>
        Public Shared Operator <>(ByVal o1 As FixedPieces, ByVal o2 As FixedPieces) As Boolean
            Return Not (o1 = o2)
        End Operator
    End Class

    ''' <summary>
    ''' Keeps one BusDesignOption per Bus; GetKeyForItem takes the key from item.Bus.
    ''' </summary>
    Private Class BusOptionMap : Inherits ObservableKeyedBindingListWithUndo(Of Bus, BusDesignOption)

        Protected Overrides Function GetKeyForItem(ByVal item As BusDesignOption) As Bus
            Return item.Bus
        End Function

        Public Sub New()
            ' Bus keys are matched with UniquelyIdentifiedComparer instead of default equality.
            MyBase.New(UniquelyIdentifiedComparer(Of Bus).INSTANCE)
        End Sub
    End Class

    ''' <summary>
    ''' Keyed by each tag string's hash code, so lookups go by that integer rather than by the text.
    ''' </summary>
    Private Class TabooList : Inherits ObservableKeyedBindingListWithUndo(Of Integer, String)
        Protected Overrides Function GetKeyForItem(item As String) As Integer
            Return item.GetHashCode()
        End Function
    End Class

    Private Class TabooRealizationUndoer : Inherits BasicUndoableImpl

        Private ReadOnly _mdo As MicrogridDesignOption
        ''' <summary>
        ''' Copy of the design option's taboo tags made at construction. Undo restores exactly this
        ''' set, whatever happens to the live collection later.
        ''' </summary>
        Private ReadOnly _taboos As Common.Collections.IReadOnlyCollection(Of String)

        Public Overrides Function Redo() As Boolean
            ' When disabled, reports success without changing any taboo flags.
            If Disabled Then Return OnSuccessfulRedo()
            VerifyCanRedo()
            Dim success As Integer = 1

            UntabooAll()

            Return (success <> 0) AndAlso OnSuccessfulRedo()
        End Function

        Public Overrides Function Undo() As Boolean
            If Disabled Then Return OnSuccessfulUndo()
            VerifyCanUndo()
            Dim success As Boolean = True
            ' Each change is sent to a fresh NullUndoPack, not to an outer pack, so this undoer
            ' holds the only undo record of the change.
            Dim up As IUndoPack = New NullUndoPack()

            For Each taboo As String In _taboos
                _mdo.IsTaboo(taboo, up) = True
            Next

            Return success AndAlso OnSuccessfulUndo()
        End Function

        Private Sub UntabooAll()
            Dim up As IUndoPack = New NullUndoPack()
            For Each taboo As String In _taboos
                _mdo.IsTaboo(taboo, up) = False
            Next
        End Sub

        Public Sub New(ByVal mdo As MicrogridDesignOption)
            ' Constructing the undoer also carries out the action: the snapshot is taken first,
            ' then every tag in it is cleared.
            MyBase.New("")
            _mdo = mdo
            _taboos = New Common.Collections.List(Of String)(mdo.TabooRealizationTags)
            UntabooAll()
        End Sub
    End Class

    Class ComplexOptionUndoPack
        Inherits UndoPack
        Public ReadOnly Property Microgrid As Microgrid

        Public Overrides Function Undo() As Boolean
            Return [Do](Function() MyBase.Undo())
        End Function

        Public Overrides Function Redo() As Boolean
            Return [Do](Function() MyBase.Redo())
        End Function

        ''' <summary>
        ''' Sets FreezeLineNames to True while the base undo or redo replays. The Finally block puts
        ''' back the saved value, even on an exception, so nested packs also restore the flag
        ''' correctly.
        ''' </summary>
        Private Function [Do](ByVal f As Func(Of Boolean)) As Boolean
            Dim freeze = Microgrid.FreezeLineNames
            Microgrid.FreezeLineNames = True
            Try
                Return f.Invoke()
            Finally
                Microgrid.FreezeLineNames = freeze
            End Try
        End Function

        Public Sub New(ByVal mg As Microgrid, Optional ByVal desc As String = "", Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential)
            MyBase.New(desc, behav)
            _Microgrid = mg
        End Sub
    End Class

    Private Enum ERRS As Integer
        NO_REALIZATIONS
        ONLY_1_REALIZATION
        EMPTY_OPTION
        RESOLVE_FAIL_CLEARING_REALS
        UNOWNED
    End Enum
End Class

''' <summary>
''' Event data for invalidated realizations: it copies the undo pack event arguments and adds a
''' Reason.
''' </summary>
Public Class InvalidateRealizationsEventArgs
    Inherits Common.Events.UndoPackEventArgs

    Public ReadOnly Property Reason As ReasonEnum

    Public Sub New(ByVal args As Common.Events.UndoPackEventArgs, ByVal theReason As ReasonEnum)
        MyBase.New(args)
        _Reason = theReason
    End Sub

    Public Enum ReasonEnum As Integer
        TabooAdded
        TabooRemoved
        OptionNameChanged
        OptionStructureChanged
    End Enum
End Class
