' Lists every realization of this design option by counting through per-position digit maximums.
' The results are cached under a lock, with one cache for the full list and one for the list
' without taboo entries. The file also checks the option's component lists, compares options with
' and without GUID mapping, and writes and reads the components, taboo names and color.
' Deserialize only stores pump IDs in _resDat, so ResolveAllReferences must run next to turn them
' into pump objects. VerifyAllReferencesResolved then drops all taboo marks if that resolution
' logged errors.
Imports MDT.ExpressionServices
Imports System.Drawing
Imports Common.DataManagement
Imports System.Runtime.InteropServices
Imports System.Threading
Imports Common.Collections
Imports Common.Databinding
Imports Common.DataManagement.Settings
Imports Common.Entities
Imports Common.Events
Imports Common.ExpressionParsing
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Windows.Forms
Imports DRANONO

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity
    Implements IOptionalEntity, IComplexOption

#Region "Events"



#End Region

#Region "Private Constants"

#End Region

#Region "Private Variables"

    'use two cached lists to avoid cache clearing contention between threads

#End Region

#Region "Properties"

#Region "Entities"

#End Region

#End Region

#Region "Methods"

#Region "Enumerators"

#Region "Realizations"

    ''' <summary>
    ''' Enumerates realizations.
    ''' </summary>
    ''' <param name="ignoreTaboo"></param>
    ''' <returns>The enumeration.</returns>
    Public Function EnumerateFull( _
            Optional ignoreTaboo As Boolean = True) _
            As IReadOnlyList(Of WaterNetworkDesignOptionRealization)
        ' Holds the result of the path that builds a new list; the cached early returns inside the
        ' Try still pass through Finally, which releases the lock.
        Dim tReal As IReadOnlyList(Of WaterNetworkDesignOptionRealization)
        Dim locked As Boolean
        Try
            ' Enter sets locked only once the lock is held, so Finally releases it only when this
            ' call acquired it.
            _enumLock.Enter(locked)

            ' The two flags use separate caches: ignoreTaboo True reuses the full list, and False
            ' reuses the list with taboo realizations left out.
            If ignoreTaboo Then
                If _cachedReals IsNot Nothing Then
                    Return _cachedReals
                End If
            ElseIf _cachedNonTabooReals IsNot Nothing Then
                Return _cachedNonTabooReals
            End If

            ' Each entry is the highest digit for one position; every realization is one
            ' combination of digits, each between zero and its position's maximum.
            Dim maxs As IList(Of Integer) = GetMaxValueList()
            Dim gotBlank As Boolean = False

            ' With no maximums there is nothing to count, so the work goes to
            ' LoadRealizationsNoMaxs.
            If maxs.IsNullOrEmpty Then
                Return LoadRealizationsNoMaxs(ignoreTaboo, maxs, gotBlank)
            Else
                ' Sets the list's capacity from the expected count; taboo filtering can leave it
                ' less than full.
                Dim totSizeInt As Integer = EnumeratedSize '(the expected # of realizations)
                Dim newReals As List(Of WaterNetworkDesignOptionRealization) = _
                    New List(Of WaterNetworkDesignOptionRealization)(totSizeInt)

                ' The counter starts at all zeros, which is the first combination produced.
                Dim digits As New List(Of Integer)(maxs.Count)
                'set up the beginning point 
                For i As Integer = 0 To maxs.Count - 1
                    digits.Add(0)
                Next i

                Dim realInd As Integer = 0
                ' Works like an odometer whose last position turns fastest. For maxs {1,2}, the
                ' inner loop makes realizations 0 to 2 with digits {0,0..2}. The carry then raises
                ' digits(0) to 1, and the next pass makes 3 to 5. The second carry runs past
                ' position 0 and ends the loop after (1+1)*(2+1) = 6 combinations.
                Do While (digits(0) <= maxs(0))
                    Dim pos As Integer = digits.Count - 1
                    For newDigit As Integer = 0 To maxs(pos)
                        digits(pos) = newDigit
                        ' realInd counts every combination, including skipped taboo ones, so a
                        ' name stays tied to the same digit combination whether or not filtering
                        ' is on.
                        Dim realName As String = Me.StringID & " Realization " & realInd

                        ' Taboo realizations are looked up by the hash code of their name.
                        If ignoreTaboo OrElse Not myTabooReals.ContainsKey(realName.GetHashCode()) Then
                            Dim nextReal As WaterNetworkDesignOptionRealization = MakeRealization(digits, realName)
                            newReals.Add(nextReal)
                            ' Records whether any combination produced an empty realization, which
                            ' decides below whether a separate blank one is added.
                            gotBlank = gotBlank OrElse nextReal.IsEmpty
                        End If
                        realInd += 1
                    Next

                    ' Carry step: each position already at its maximum goes back to zero and the
                    ' carry moves one place left.
                    Do While digits(pos) >= maxs(pos)
                        digits(pos) = 0
                        pos -= 1
                        ' A carry past position 0 means every combination has been produced.
                        If pos < 0 Then
                            Exit Do
                        End If
                    Loop
                    If pos < 0 Then
                        Exit Do
                    End If
                    ' Raises the first position that had room; all positions to its right are
                    ' zero, so the next inner loop starts a new run.
                    digits(pos) += 1
                Loop

                Dim emptyRealName As String = Me.EmptyRealizationName
                ' When no combination was empty, a named empty realization is put at index 0,
                ' unless it is taboo and taboo entries are being left out.
                If Not gotBlank AndAlso (ignoreTaboo OrElse _
                        Not myTabooReals.ContainsKey(emptyRealName.GetHashCode())) Then
                    'the blank case is equivalent to all zeros
                    newReals.Insert(0, New WaterNetworkDesignOptionRealization(Me, emptyRealName))
                End If

                ' Passes the new list to AssignIf along with both cache fields; the early returns
                ' above reuse a list only once the matching field is set.
                AssignIf(ignoreTaboo, _cachedReals, _cachedNonTabooReals, newReals)

                tReal = newReals
            End If
        Finally
            If locked Then
                _enumLock.Exit()
            End If
        End Try

        Return tReal
    End Function


    ''' <summary>
    ''' Enumerates realizations.
    ''' </summary>
    ''' <param name="ignoreTaboo"></param>
    ''' <returns>The enumeration.</returns>
    Public Function Enumerate( _
            Optional ignoreTaboo As Boolean = True) _
            As IReadOnlyList(Of IComplexOptionRealization) _
            Implements IComplexOption.Enumerate
        ' Gives interface callers the same enumeration with IComplexOptionRealization items,
        ' sharing EnumerateFull's lock and caches.
        Return New ListBaseView(Of WaterNetworkDesignOptionRealization, _
                IComplexOptionRealization)(EnumerateFull(ignoreTaboo))
    End Function

    Public Sub ApplyTabooFilter(tester As IRealizationTabooFilter, Optional keepCurrentTaboo As Boolean = True)
        ' All taboo changes made by one filter pass are collected in a single sequential undo
        ' pack, so they can be undone together.
        Dim totPack As New TabooFilterUndoPack(Me, _
            "Apply """ & tester.Description & """ filter to all realizations of " & GetTypeAndIDString(), _
            ICompoundUndoable.BehaviorType.Sequential)
        ' With keepCurrentTaboo True, only realizations that are not yet taboo are tested, so
        ' existing taboo marks stay. With False, every realization is tested and the filter can
        ' clear marks. ToList takes a copy before IsTaboo is set.
        For Each current As IComplexOptionRealization In Me.Enumerate(Not keepCurrentTaboo).ToList()
            Me.IsTaboo(current, totPack) = tester(current)
        Next
    End Sub

    ''' <summary>
    ''' Each Check method verifies one component list and adds any problems to errLog.
    ''' </summary>
    Public Overridable Function CheckPipes(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPipes, errLog)
    End Function
    Public Overridable Function CheckPumps(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPumps, errLog)
    End Function
    Public Overridable Function CheckReservoirs(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myReservoirs, errLog)
    End Function
    Public Overridable Function CheckTanks(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myTanks, errLog)
    End Function
    Public Overridable Function CheckValves(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myValves, errLog)
    End Function
    Public Overridable Function CheckJunctions(Optional errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myJunctions, errLog)
    End Function

    Public Overridable Function CheckForEmptyOption(Optional errLog As Log = Nothing) As Log _
            Implements IComplexOption.CheckForEmptyOption
        ValidateLog(errLog)
        If Me.IsEmpty Then
            ' Adds an entry only when the option is empty; the message names this option and the
            ' water network that holds it.
            LOGENTMGR.AddEntryIf(ERRS.EMPTY_OPTION, errLog, Me, Driver.LogEntryRegistry, _
                FirstCharUpper(GetTypeAndIDString()), FirstCharUpper(Me.myWaterNet.GetTypeAndIDString()))
        End If
        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

        ' The base check runs first. The returned logs from the checks below are discarded, so
        ' their entries reach the caller only through this errLog object.
        errLog = MyBase.VerifyUsability(errLog)

        CheckPipes(errLog)
        CheckReservoirs(errLog)
        CheckTanks(errLog)
        CheckValves(errLog)
        CheckPumps(errLog)
        CheckJunctions(errLog)

        CheckHasRealizations(errLog)
        CheckForEmptyOption(errLog)

        Return errLog
    End Function

    Public ReadOnly Property FixedParts As FixedPieces
        Get
            ' Built by GenerateFixedPieces on first access and reused while the field holds a
            ' value.
            If _fixedPieces Is Nothing Then
                _fixedPieces = GenerateFixedPieces()
            End If
            Return _fixedPieces
        End Get
    End Property

    Public ReadOnly Property EmptyRealizationName As String Implements IComplexOption.EmptyRealizationName
        Get
            ' Name of the blank realization. EnumerateFull inserts it at index 0 and checks it
            ' against the taboo set.
            Return StringID & " Empty Realization"
        End Get
    End Property

#End Region

#End Region

#Region "Housekeeping"

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        End If
        Dim other As WaterNetworkDesignOption = TryCast(obj, WaterNetworkDesignOption)

        ' After the reference and type checks, value equality is left to the = operator.
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overloads Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        End If

        Dim otherWaterON As WaterNetworkDesignOption = TryCast(other, WaterNetworkDesignOption)

        If otherWaterON Is Nothing Then
            Return False
        End If

        ' Compares base data, color, each component list through the GUID map, and the taboo set;
        ' any one mismatch gives False.
        Return MyBase.Equals(otherWaterON, idMap) AndAlso _
                _color = otherWaterON._color AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myPipes, [myPipes], idMap, True) AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myPumps, [myPumps], idMap, True) AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myValves, [myValves], idMap, True) AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myJunctions, myJunctions, idMap, True) AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myReservoirs, [myReservoirs], idMap, True) AndAlso _
                Common.Entities.UtilFuncs.ItemListEquality(otherWaterON.myTanks, myTanks, idMap, True) AndAlso _
                Common.Collections.UtilFuncs.ItemListEquality([myTabooReals], otherWaterON.myTabooReals)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        End If

        Dim otherWON As WaterNetworkDesignOption = TryCast(other, WaterNetworkDesignOption)

        If otherWON Is Nothing Then
            Return False
        End If

        ' Same fields as the GUID-mapped comparison, but components are compared with
        ' NonGUIDComparer, so their GUIDs are ignored.
        Return MyBase.NonGUIDEquals(otherWON) AndAlso _
            _color = otherWON._color AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myPipes, [myPipes], IUniquelyIdentified.NonGUIDComparer(Of WaterPipe).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myPumps, [myPumps], IUniquelyIdentified.NonGUIDComparer(Of WaterPump).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myJunctions, [myJunctions], IUniquelyIdentified.NonGUIDComparer(Of WaterJunction).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myValves, [myValves], IUniquelyIdentified.NonGUIDComparer(Of WaterValve).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myReservoirs, [myReservoirs], IUniquelyIdentified.NonGUIDComparer(Of WaterReservoir).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality(otherWON.myTanks, [myTanks], IUniquelyIdentified.NonGUIDComparer(Of WaterStorageTank).INSTANCE) AndAlso _
            Common.Collections.UtilFuncs.ItemListEquality([myTabooReals], otherWON.myTabooReals)
    End Function

    Public Shared Operator =(o1 As WaterNetworkDesignOption, _
                             o2 As WaterNetworkDesignOption) _
            As Boolean
        ' Is covers the same instance and both Nothing.
        If o1 Is o2 Then
            Return True
        ElseIf Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then
            Return False
        Else
            ' Once the Entity parts match, color, the component lists (compared without GUIDs) and
            ' the taboo set must also match.
            Return o1._color = o2._color AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myPipes, o1.myPipes, IUniquelyIdentified.NonGUIDComparer(Of WaterPipe).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myPumps, o1.myPumps, IUniquelyIdentified.NonGUIDComparer(Of WaterPump).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myJunctions, [o1].myJunctions, IUniquelyIdentified.NonGUIDComparer(Of WaterJunction).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myValves, o1.myValves, IUniquelyIdentified.NonGUIDComparer(Of WaterValve).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myReservoirs, o1.myReservoirs, IUniquelyIdentified.NonGUIDComparer(Of WaterReservoir).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o2.myTanks, [o1].myTanks, IUniquelyIdentified.NonGUIDComparer(Of WaterStorageTank).INSTANCE) AndAlso
                Common.Collections.UtilFuncs.ItemListEquality(o1.myTabooReals, [o2].[myTabooReals])
        End If
    End Operator

    Public Shared Operator <>(o1 As WaterNetworkDesignOption, _
                               o2 As WaterNetworkDesignOption) _
            As Boolean
        Return Not o1 = o2
    End Operator

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, _
            Optional errLog As Log = Nothing) As Log

        ' Order written: base data, pipes, pumps, valves, junctions, reservoirs, tanks, taboo
        ' names, color. Deserialize reads the component lists in the same order.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        Common.Entities.UtilFuncs.SerializeEntities(into, myPipes, typeTag, errLog)

        'serialize the pumps
        Common.Entities.UtilFuncs.SerializeEntities(into, myPumps, typeTag, errLog)

        Common.Entities.UtilFuncs.SerializeEntities(into, myValves, typeTag, errLog)

        Common.Entities.UtilFuncs.SerializeEntities(into, myJunctions, typeTag, errLog)

        Common.Entities.UtilFuncs.SerializeEntities(into, [myReservoirs], typeTag, errLog)

        Common.Entities.UtilFuncs.SerializeEntities(into, myTanks, typeTag, errLog)

        ' Taboo names are written only when the set exists, so the reader must accept the tag
        ' being absent.
        If myTabooReals IsNot Nothing Then
            Dim tabooList As New List(Of String)(DirectCast(myTabooReals, IList(Of String)))
            into.AddObject(TABOO_TAGS_TAG, tabooList)
        End If

        ' Color is stored as one ARGB integer; Color.Empty gives 0.
        into.AddInt32(COLOR_TAG, _color.ToArgb())

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, _
             Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, DirectCast(myPipes, ICollection(Of WaterPipe)), False, myWaterNet)

        'deserialize the pumps
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, DirectCast(myPumps, ICollection(Of WaterPump)), False, myWaterNet)

        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, DirectCast(myValves, ICollection(Of WaterValve)), True, myWaterNet)

        Common.Entities.UtilFuncs.DeserializeEntities(Of WaterJunction)(typeTag, from, errLog, _
                            DirectCast(myJunctions, ICollection(Of WaterJunction)), _
                            False, myWaterNet)

        Common.Entities.UtilFuncs.DeserializeEntities(Of WaterReservoir)(typeTag, from, errLog, _
                            DirectCast([myReservoirs], ICollection(Of WaterReservoir)), _
                            False, myWaterNet)

        Common.Entities.UtilFuncs.DeserializeEntities(Of WaterStorageTank)(typeTag, from, errLog, _
                            DirectCast(myTanks, ICollection(Of WaterStorageTank)), _
                            False, myWaterNet)

        ' A missing taboo tag yields Nothing and leaves the taboo set unchanged.
        Dim tabooReals As IEnumerable(Of String) = ExtractObject(Of IEnumerable(Of String))(from, TABOO_TAGS_TAG, Nothing, errLog, Me.StringID, "No Unselected Realizations")

        Dim colorInt As Integer = ExtractInt32(from, COLOR_TAG, 0, errLog, Me.StringID)
        ' Zero is read back as Color.Empty, so an empty color survives a save and load. Any color
        ' whose ARGB value is 0 also comes back as Empty.
        _color = If(colorInt = 0, Color.Empty, Color.FromArgb(colorInt))

        If tabooReals IsNot Nothing Then
            For Each tabooReal As String In tabooReals
                myTabooReals.Add(tabooReal)
            Next
        End If

        ' Only pump IDs are kept here; ResolveAllReferences later finds the matching pump objects
        ' among the site's microgrid busses.
        _resDat = New ResolveData() With {.PumpIDs = ExtractIDList(from, PUMP_IDS_TAG, "", , "No Pumps")}

        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()

        MyBase.ResolveAllReferences()

        ' Taboo clearing is marked suspended while the component lists are rebuilt. The earlier
        ' value is restored at the end, so an outer suspension stays in force.
        Dim origSuspend As Boolean = _tabooClearSuspended
        _tabooClearSuspended = True


        If _resDat IsNot Nothing AndAlso _resDat.PumpIDs IsNot Nothing Then
            Dim pumpsResolved As List(Of Guid) = New List(Of Guid)(_resDat.PumpIDs.Count)

            ' Each saved pump ID is searched across every bus of every microgrid. ResolveID
            ' converts it to the bus's own ID, and the first bus whose load sections hold it
            ' supplies the pump, which is given this option's water network.
            For Each id As Guid In _resDat.PumpIDs
                Dim curElec As ILoadSection = Nothing
                Dim found As Boolean = False
                For Each mg In Me.Site.Microgrids
                    For Each b In mg.Busses

                        Dim adjID As Guid = b.ResolveID(id)

                        If b.LoadSections.TryGetItem(adjID, curElec) Then
                            myPumps.Add(DirectCast(curElec, WaterPump))
                            myPumps.Last().WaterNetwork = Me.WaterNetwork
                            pumpsResolved.Add(id)
                            found = True
                            Exit For
                        End If
                    Next
                    If found Then
                        Exit For
                    End If
                Next

            Next

            ' Resolved IDs are removed only after the loop, since the list is being enumerated
            ' inside it; IDs that were not found stay in _resDat.PumpIDs.
            For Each id In pumpsResolved
                _resDat.PumpIDs.Remove(id)
            Next

        End If


        ' References inside all six component lists are resolved once pumps have been added.
        Common.Entities.UtilFuncs.ResolveAllReferences( _
            myPumps, _
            myPipes, _
            myValves, _
            myTanks, _
            [myReservoirs], _
            myJunctions)

        _tabooClearSuspended = origSuspend

    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        ' Counting entries first shows whether this component check, apart from the base check,
        ' logged any failures.
        Dim numErrsOnEnter As Integer = errLog.Count
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, _
            myPipes, _
            myValves, _
            myTanks, _
            [myReservoirs], _
            myJunctions, _
            myPumps)
        ' If any component failed to resolve, all taboo marks are logged as cleared and then
        ' removed.
        If errLog.Count <> numErrsOnEnter AndAlso myTabooReals.Count > 0 Then
            LOGENTMGR.AddEntryIf(ERRS.RESOLVE_FAIL_CLEARING_REALS, errLog, Driver.LogEntryRegistry, _
                    FirstCharUpper(Me.GetTypeAndIDString()), FirstCharUpper(Me.myWaterNet.GetTypeAndIDString()))
            myTabooReals.Clear()
        End If
        Return errLog
    End Function

    Public Sub ClearStoreSpecificationCaches()
        ' Covers pipes, pumps, valves and tanks only; junctions and reservoirs are not passed.
        UtilFuncs.ClearStoreSpecificationCaches( _
            [myPipes], _
            [myPumps], _
            [myValves], _
            [myTanks])
    End Sub

    Public Function GatherUnresolvedSpecifications( _
            Optional specList As IList(Of UnresolvedSpecInfo) = Nothing) _
            As IReadOnlyList(Of UnresolvedSpecInfo)
        ' Callers can pass their own list to collect entries from several options; otherwise a new
        ' list is made.
        If specList Is Nothing Then
            specList = New List(Of UnresolvedSpecInfo)(24)
        End If
        UtilFuncs.GatherUnresolvedSpecifications( _
            specList, _
            [myPumps], _
            [myPipes], _
            [myValves], _
            [myTanks])
        Return specList
    End Function
#End Region

#Region "Entity handling"

    Protected Sub InvalidatePreviousRealizations(args As UndoPackEventArgs, reason As InvalidateRealizationsEventArgs.ReasonEnum)
        ' Passes the undo pack arguments and the reason on to listeners of
        ' PreviousRealizationsInvalidated.
        RaiseEvent PreviousRealizationsInvalidated(Me, New InvalidateRealizationsEventArgs(args, reason))
    End Sub

#Region "Component Traversal"
#Region "Pipes"

    ''' <summary>
    ''' Specification additions and removals on a pipe are sent to OnStructureChanged.
    ''' RemovePipeHandlers must detach the same method, or the pipe keeps calling this option.
    ''' </summary>
    Protected Overridable Sub AddPipeHandlers(p As WaterPipe)
        AddHandler p.AddedSpecification, AddressOf OnStructureChanged
        AddHandler p.RemovedSpecification, AddressOf OnStructureChanged

    End Sub

    Protected Overridable Sub RemovePipeHandlers(p As WaterPipe)
        RemoveHandler p.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler p.RemovedSpecification, AddressOf OnStructureChanged
    End Sub
#End Region

#Region "Valves"

    ''' <summary>
    ''' Same handler pairing as for pipes: both valve specification events go to OnStructureChanged,
    ''' and RemoveValveHandlers detaches them.
    ''' </summary>
    Protected Overridable Sub AddValveHandlers(v As WaterValve)
        AddHandler v.AddedSpecification, AddressOf OnStructureChanged
        AddHandler v.RemovedSpecification, AddressOf OnStructureChanged
    End Sub

    Protected Overridable Sub RemoveValveHandlers(v As WaterValve)
        RemoveHandler v.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler v.RemovedSpecification, AddressOf OnStructureChanged
    End Sub

#End Region

#Region "Tanks"

    ''' <summary>
    ''' Same handler pairing for storage tanks; RemoveTankHandlers detaches both events.
    ''' </summary>
    Protected Overridable Sub AddTankHandlers(t As WaterStorageTank)
        AddHandler t.AddedSpecification, AddressOf OnStructureChanged
        AddHandler t.RemovedSpecification, AddressOf OnStructureChanged

    End Sub

    Protected Overridable Sub RemoveTankHandlers(t As WaterStorageTank)
        RemoveHandler t.AddedSpecification, AddressOf OnStructureChanged
        RemoveHandler t.RemovedSpecification, AddressOf OnStructureChanged
    End Sub

#End Region

#End Region 'Component Traversal 

#End Region

#End Region

End Class
