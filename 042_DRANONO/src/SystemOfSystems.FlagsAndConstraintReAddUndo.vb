' Undoes the removal of a constraint from a system of systems by putting it back into the master
' constraint list and into each categorised list it was in. The undo object stores the item's
' index in each list, with -1 meaning it was not in that list. Undo first runs the base undo on
' the master list. It then inserts the item into each categorised list that has an index. Last, it
' restores the cost or probability constraint ID.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Time
Imports Common.Undoing
Imports Common.Util


Partial Public Class SystemOfSystems
    Inherits _
        StructureNode

    Implements _
        ITimeframeProvider, System.IDisposable

#Region "Fields and Properties"
    Private Enum Bools As Byte
        USE_SUBOPTION_DEPENDENCIES = 0
        USE_TECHNOLOGY_OPTIONS = 1
        USE_TECHNOLOGY_VARIABLES = 2
        USE_TECHNOLOGY_AREAS = 3
    End Enum
    Private Enum ERRS As Integer
        NO_MODELS
        NEC_MANY_SUBOPTS_OF_OPT
        OBV_ALL_SUBOPTS_OF_OPT
        NO_RESP_FUNCS
    End Enum
#End Region

#Region "Constraint Re-add Undo Backing Class"
    Partial Private Class ConReAddUndo
        Inherits CheckedUndoableListRemove(Of SOSConstraint)

        ''' <summary>
        ''' The AddedConstraint handler is detached only during the base undo, so the system of
        ''' systems does not handle the restore as a new addition. It is re-attached before the
        ''' early return, so it stays wired even when the base undo reports false. On false, the
        ''' categorised lists are left untouched.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            RemoveHandler _sos.AddedConstraint, AddressOf _sos.me_AddedConstraint
            Dim c As Boolean = MyBase.Undo
            AddHandler _sos.AddedConstraint, AddressOf _sos.me_AddedConstraint
            OnUndo(c)
            If Not c Then Return c

            ExecInsert(Of SOSConstraint)(_sos.myPreDefCons, _preDefLoc, AddressOf _sos.myPreDefCons_AddingItem)
            ExecInsert(Of SOSConstraint)(_sos.myUserDefCons, _userDefLoc, AddressOf _sos.myUserDefCons_AddingItem)
            ExecInsert(Of SOSConstraint)(_sos.myEffCons, _effLoc, AddressOf _sos.myEffCons_AddingItem)
            ExecInsert(Of SOSConstraint)(_sos.myNonEffCons, _nonEffLoc, AddressOf _sos.myNonEffCons_AddingItem)

            ' Points the system of systems back at the restored item when it is the cost or
            ' probability constraint.
            If TypeOf (Me.Item) Is SOSCostConstraint Then
                _sos._costConID = Me.Item.GUID
            ElseIf TypeOf (Me.Item) Is SOSProbabilityConstraint Then
                _sos._probConID = Me.Item.GUID
            End If

            Return c
        End Function

        ''' <summary>
        ''' An index of -1 skips that list. Otherwise the item goes in at that index, so index 2
        ''' shifts later items up one. The list's AddingItem handler is removed for the insert and
        ''' then restored.
        ''' </summary>
        Private Sub ExecInsert(Of ConT As SOSConstraint)(ByVal list As ObservableKeyedBindingList(Of System.Guid, ConT), _
                                                        ByVal loc As Integer, _
                                                        ByVal hMeth As Common.Events.UtilFuncs.EventHandler(Of Object, ModifyingListEventArgs(Of ConT)))
            If loc > -1 Then
                RemoveHandler list.AddingItem, hMeth
                list.Insert(loc, CType(Me.Item, ConT))
                AddHandler list.AddingItem, hMeth
            End If
        End Sub

        ''' <summary>
        ''' The base always works on sos.myCons at masterLoc.
        ''' </summary>
        Public Sub New(ByVal sos As SystemOfSystems, ByVal item As SOSConstraint, ByVal masterLoc As Integer, _
                       Optional ByVal desc As String = "", Optional ByVal effLoc As Integer = -1, _
                       Optional ByVal nonEffLoc As Integer = -1, Optional ByVal preDefLoc As Integer = -1, _
                       Optional ByVal userDefLoc As Integer = -1, Optional ByVal contribLoc As Integer = -1, _
                       Optional ByVal nonContribLoc As Integer = -1)
            MyBase.New(sos.myCons, item, masterLoc, desc)
            _sos = sos
            _effLoc = effLoc
            _nonEffLoc = nonEffLoc
            _preDefLoc = preDefLoc
            _userDefLoc = userDefLoc
            _contribLoc = contribLoc
            _nonContribLoc = nonContribLoc
        End Sub
    End Class
#End Region

End Class
