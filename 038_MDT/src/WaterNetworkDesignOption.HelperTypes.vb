' Helper types for a water-network design option. BusOptionMap keeps one bus design option per
' bus, and TabooList keys taboo strings by hash. TabooRealizationUndoer clears the option's taboo
' realization tags when it is built and can restore them as an undo step. ComplexOptionUndoPack
' runs its steps' undo and redo with the network's pipe names frozen.
Imports Common.Undoing
Imports Common.Databinding

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity
    Implements IComplexOption

    ''' <summary>
    ''' Each BusDesignOption is keyed by its Bus and kept in ascending order by the
    ''' uniquely-identified comparer.
    ''' </summary>
    Private Class BusOptionMap
        Inherits ObservableKeyedBindingListWithUndo(Of Bus, BusDesignOption)

        Protected Overrides Function GetKeyForItem(ByVal item As BusDesignOption) As Bus
            Return item.Bus
        End Function

        Public Sub New()
            MyBase.New(Common.Identified.UniquelyIdentifiedComparer(Of Bus).INSTANCE, 8, Common.Collections.SortType.Ascending)
        End Sub
    End Class

    Private Class TabooList
        Inherits ObservableKeyedBindingListWithUndo(Of Integer, String)

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Equal strings always give the same key, so a tag is looked up by its hash code.
        ''' </summary>
        Protected Overrides Function GetKeyForItem(ByVal item As String) As Integer
            Return item.GetHashCode()
        End Function
    End Class

    Private Class TabooRealizationUndoer
        Inherits BasicUndoableImpl

        Private ReadOnly _mdo As WaterNetworkDesignOption
        Private ReadOnly _taboos As Common.Collections.IReadOnlyCollection(Of String)

        Public Overrides Function Redo() As Boolean
            ' While disabled, only the base success bookkeeping runs and the taboo tags are left
            ' untouched.
            If Disabled Then
                Return MyBase.OnSuccessfulRedo()
            Else
                MyBase.VerifyCanRedo()
                Dim success As Boolean = True
                UntabooAll()
                Return success AndAlso MyBase.OnSuccessfulRedo()
            End If
        End Function

        Public Overrides Function Undo() As Boolean
            If Disabled Then
                Return MyBase.OnSuccessfulUndo()
            Else
                MyBase.VerifyCanUndo()
                Dim success As Boolean = True
                Dim nullUndos As New NullUndoPack("", True)
                For Each tag As String In _taboos
                    ' Writes go through a NullUndoPack rather than a recording pack, so restoring
                    ' taboos is not added as a further undo step.
                    _mdo.IsTaboo(tag, CType(nullUndos, IUndoPack)) = True
                Next
                Return success AndAlso MyBase.OnSuccessfulUndo()
            End If
        End Function

        Private Sub UntabooAll()
            Dim nullUndos As New NullUndoPack("", True)
            For Each tag As String In _taboos
                _mdo.IsTaboo(tag, CType(nullUndos, IUndoPack)) = False
            Next
        End Sub

        Public Sub New(ByVal mdo As WaterNetworkDesignOption)
            MyBase.New("")
            _mdo = mdo
            ' The tags are gathered into a new list before UntabooAll runs, so the set cleared
            ' here is exactly the set Undo marks taboo again.
            _taboos = New Common.Collections.List(Of String)(CType(mdo.TabooRealizationTags, Common.Collections.IList(Of String)))
            ' Building the undoer performs the first clear, and Redo repeats that same clear.
            UntabooAll()
        End Sub
    End Class

    ''' <summary> The ComplexOptionUndoPack suppresses changes to pipes while any bus or pipe is added or removed. </summary>
    Public Class ComplexOptionUndoPack
        Inherits UndoPack

        Public ReadOnly Property WaterNetwork As WaterNetwork

        Public Overrides Function Undo() As Boolean
            Return [Do](Function() MyBase.Undo())
        End Function

        Public Overrides Function Redo() As Boolean
            Return [Do](Function() MyBase.Redo())
        End Function

        Private Function [Do](ByVal f As Func(Of Boolean)) As Boolean
            ' suppresses changes to pipe names that can be caused by tank/pump removals.
            Dim oldFreeze As Boolean = Me.WaterNetwork.FreezePipeNames
            ' The previous value is saved and restored in Finally, so a nested call or an
            ' exception from f leaves the outer freeze state as it was.
            Me.WaterNetwork.FreezePipeNames = True
            Try
                Return f()
            Finally
                Me.WaterNetwork.FreezePipeNames = oldFreeze
            End Try
        End Function

        Public Sub New(ByVal wn As WaterNetwork, Optional ByVal desc As String = "", Optional ByVal behav As ICompoundUndoable.BehaviorType = Nothing)
            MyBase.New(desc, behav)
            WaterNetwork = wn
        End Sub
    End Class

    Private Enum ERRS
        NO_REALIZATIONS
        ONLY_1_REALIZATION
        EMPTY_OPTION
        RESOLVE_FAIL_CLEARING_REALS
    End Enum

End Class
