' Extends the bus design option with four jobs: enumerating every combination of its choices as
' realizations, validating and scanning the notes of its ten equipment collections, comparing
' options in three strengths of equality, and archiving them. The ten collections are load
' sections, diesel, natural gas, propane, solar, wind and hydro generators, batteries, inverters
' and UPSs. Most methods call the base class first and then walk these collections. They thread
' one Log through the calls, so findings from every collection gather in a single log. Reference
' resolution and its verification use the same pattern: the base class first, then each
' collection.
Imports System.Numerics
Imports MDT.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Identified

Partial Public Class BusDesignOption
    Inherits BusEntity

    ''' <summary> Gets an enumeration of every realization of this option. 
    ''' Caller is responsible for ensuring the return value does not exceed the maximum allowable RAM.
    ''' </summary>
    Public Function Enumerate() As IList(Of BusDesignOptionRealization)
        Dim theAnswer As IList(Of BusDesignOptionRealization)
        ' One entry per dimension of the option; each value is used as the exclusive upper bound
        ' of that dimension's index during enumeration.
        Dim maxValueList As IList(Of Integer) = GetMaxValueList()
        ' The size is held as a BigInteger, so it is tested against the cap below before any
        ' narrowing to Integer.
        Dim bigCount As BigInteger = ComputeEnumeratedSize(maxValueList)
        ' Options with more than 1000 realizations yield Nothing rather than a list, so callers
        ' must check for Nothing before using the result.
        If bigCount > 1000 Then
            theAnswer = Nothing
        Else
            ' The narrowing cannot overflow because the value is at most 1000 here; it only sets
            ' the list's initial capacity.
            Dim count As Integer = CType(bigCount, Integer)
            Dim theRealizations As New List(Of BusDesignOptionRealization)(count)
            ' Odometer of current indices, one digit per dimension, all starting at 0; the last
            ' digit turns fastest.
            Dim currentIndices As New List(Of Integer)(maxValueList.Count)
            For i = 0 To maxValueList.Count - 1
                currentIndices.Add(0)
            Next i
            Dim RealizationCount As Integer = 0
            ' Runs until the carry walks off the leftmost digit. If any dimension has zero
            ' choices, the loop never starts and the result is an empty list.
            While currentIndices(0) < maxValueList(0) AndAlso Not maxValueList.Contains(0)
                ' Digit being advanced; each pass starts at the last dimension.
                Dim schlimazl As Integer = currentIndices.Count - 1
                ' Emits one realization for every value of the last index while the earlier
                ' indices stay fixed.
                For j = 0 To maxValueList(schlimazl) - 1
                    currentIndices(schlimazl) = j
                    ' Names number realizations from 0 in creation order, appended to this
                    ' option's StringID as " Realization 0", " Realization 1" and so on. The same
                    ' currentIndices list instance is passed on every call and keeps changing
                    ' afterward.
                    theRealizations.Add(MakeRealization(currentIndices, StringID & " Realization " & theRealizations.Count))
                    RealizationCount += 1
                Next j
                ' Carry: each trailing index already at its maximum is reset to 0, and the digit
                ' to its left becomes the one to advance. For maxValueList {2, 3}, the first pass
                ' emits [0,0] [0,1] [0,2], resets the last digit and advances to [1,0]. The second
                ' pass emits [1,0] [1,1] [1,2], and then both digits reset, giving 6 realizations.
                While currentIndices((schlimazl)) >= maxValueList(schlimazl) - 1
                    currentIndices(schlimazl) = 0
                    schlimazl -= 1
                    If schlimazl < 0 Then
                        Exit While
                    End If
                End While
                ' The carry ran past the first dimension, so every combination has been emitted.
                If schlimazl < 0 Then
                    Exit While
                End If
                ' Advance the first digit that is not at its maximum; the digits to its right were
                ' already reset to 0.
                currentIndices(schlimazl) += 1
            End While
            theAnswer = theRealizations
        End If
        Return theAnswer
    End Function

    ''' <summary>Gets the parent MicrogridDesignOption (if any) containing this BusDesignOption.</summary>

    Public ReadOnly Property MicrogridDesignOption As MicrogridDesignOption
        Get
            ' Linear scan that returns the first design option whose BusOptions contains this
            ' instance, or Nothing when none does.
            For Each result In Microgrid.DesignOptions
                If result.BusOptions.Contains(Me) Then
                    Return result
                End If
            Next result
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Each Check method validates one equipment collection through VerifyEntities and passes
    ''' errLog on, so findings from all collections can share one log.
    ''' </summary>
    Public Overridable Function CheckLoadSections(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myLoadSects, errLog)
    End Function
    Public Overridable Function CheckDieselGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myDGens, errLog)
    End Function
    Public Overridable Function CheckNaturalGasGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myNGGens, errLog)
    End Function
    Public Overridable Function CheckPropaneGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myPGens, errLog)
    End Function
    Public Overridable Function CheckSolarGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(mySGens, errLog)
    End Function
    Public Overridable Function CheckWindGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myWGens, errLog)
    End Function
    Public Overridable Function CheckHydroGenerators(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myHGens, errLog)
    End Function
    Public Overridable Function CheckBatteries(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myBats, errLog)
    End Function
    Public Overridable Function CheckInverters(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myInverters, errLog)
    End Function
    Public Overridable Function CheckUninterruptiblePowerSupplies(Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Entities.UtilFuncs.VerifyEntities(myUPSs, errLog)
    End Function

    ''' <summary>
    ''' Base checks run first, and their returned log is handed to every collection check. The
    ''' collection checks' return values are dropped, so only what they record into that log
    ''' survives.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)
        CheckLoadSections(errLog)
        CheckDieselGenerators(errLog)
        CheckNaturalGasGenerators(errLog)
        CheckPropaneGenerators(errLog)
        CheckSolarGenerators(errLog)
        CheckWindGenerators(errLog)
        CheckHydroGenerators(errLog)
        CheckBatteries(errLog)
        CheckInverters(errLog)
        CheckUninterruptiblePowerSupplies(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Scans only this option's own notes through CheckEntityNotesForToDos; the CheckNotesForToDos
    ''' override below does not call it.
    ''' </summary>
    Public Overridable Function CheckDesignOptionNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = CheckEntityNotesForToDos(toDoLog, ignoreCase)
        Return theAnswer
    End Function
    ''' <summary>
    ''' Each per-collection notes scanner passes one collection and the ignoreCase flag to the
    ''' shared CheckNotesForToDos helper and returns that helper's log.
    ''' </summary>
    Public Overridable Function CheckLoadSectionNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myLoadSects, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckDieselGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myDGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckNaturalGasGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myNGGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckPropaneGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myPGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckSolarGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(mySGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckWindGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myWGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckHydroGeneratorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myHGens, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckBatteryNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myBats, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckInverterNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myInverters, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overridable Function CheckUninteruptiblePowerSuppliesNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Dim theAnswer As Log = Common.Entities.UtilFuncs.CheckNotesForToDos(myUPSs, toDoLog, ignoreCase)
        Return theAnswer
    End Function
    Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        toDoLog = CheckLoadSectionNotesForToDos(toDoLog, ignoreCase)
        CheckDieselGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckNaturalGasGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckPropaneGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckWindGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckHydroGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckSolarGeneratorNotesForToDos(toDoLog, ignoreCase)
        CheckBatteryNotesForToDos(toDoLog, ignoreCase)
        CheckInverterNotesForToDos(toDoLog, ignoreCase)
        CheckUninteruptiblePowerSuppliesNotesForToDos(toDoLog, ignoreCase)
        ' The base class's own notes scan runs last, and its result is what the caller receives.
        Return MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>Convenience method, avoiding a pesky null (or Nothing) value.</summary>
    ''' <returns>The configured FixedPieces instance.</returns>
    Public ReadOnly Property FixedParts As FixedPieces
        Get
            ' Generated lazily on first access and cached in _fixedPieces; later calls return the
            ' cached instance for as long as the field is not Nothing.
            If _fixedPieces Is Nothing Then
                _fixedPieces = GenerateFixedPieces()
            End If
            Return _fixedPieces
        End Get
    End Property

    ''' <summary>
    ''' Uses the = operator rather than the idMap-based overload, so any object that is not a
    ''' BusDesignOption is never equal.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim asBDO = TryCast(obj, BusDesignOption)
        Return asBDO IsNot Nothing AndAlso Me = asBDO
    End Function

    ''' <summary>
    ''' Comparison using a GUID map: base equality first, then each of the ten collections through
    ''' ItemListEquality with the idMap and the flag True. OrElse stops at the first mismatch and
    ''' returns False.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim asBDO = TryCast(other, BusDesignOption)
        If asBDO Is Nothing OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myBats, Me.myBats, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myDGens, Me.myDGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myPGens, Me.myPGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myNGGens, Me.myNGGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myHGens, Me.myHGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.mySGens, Me.mySGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myWGens, Me.myWGens, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myInverters, Me.myInverters, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myUPSs, Me.myUPSs, idMap, True) OrElse
            Not Common.Entities.UtilFuncs.ItemListEquality(asBDO.myLoadSects, Me.myLoadSects, idMap, True) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Equality that leaves GUIDs out: after the base check, each collection is compared with the
    ''' comparer that NGC(Of T) returns for its element type.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim asBDO = TryCast(other, BusDesignOption)
        If asBDO Is Nothing OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myBats, Me.myBats, NGC(Of Battery)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myDGens, Me.myDGens, NGC(Of DieselGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myPGens, Me.myPGens, NGC(Of PropaneGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myNGGens, Me.myNGGens, NGC(Of NaturalGasGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myHGens, Me.myHGens, NGC(Of HydroGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.mySGens, Me.mySGens, NGC(Of SolarGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myWGens, Me.myWGens, NGC(Of WindGenerator)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myInverters, Me.myInverters, NGC(Of Inverter)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myUPSs, Me.myUPSs, NGC(Of UninterruptiblePowerSupply)()) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(asBDO.myLoadSects, Me.myLoadSects, NGC(Of ILoadSection)()) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Reference-identical operands, including two Nothing values, are equal at once. Otherwise the
    ''' Entity part is compared first, then the ten collections with a Nothing comparer.
    ''' </summary>
    Public Shared Operator =(o1 As BusDesignOption, o2 As BusDesignOption) As Boolean
        If o1 Is o2 Then Return True
        If Not CType(o1, Entity) = CType(o2, Entity) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myBats, o2.myBats, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myDGens, o2.myDGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myPGens, o2.myPGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myNGGens, o2.myNGGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myHGens, o2.myHGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.mySGens, o2.mySGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myWGens, o2.myWGens, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myInverters, o2.myInverters, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myUPSs, o2.myUPSs, Nothing) OrElse
            Not Common.Collections.UtilFuncs.ItemListEquality(o1.myLoadSects, o2.myLoadSects, Nothing) Then Return False
        Return True
    End Operator

    ''' <summary>
    ''' Defined as the exact negation of the = operator.
    ''' </summary>
    Public Shared Operator <>(o1 As BusDesignOption, o2 As BusDesignOption) As Boolean
        Return Not o1 = o2
    End Operator

    ''' <summary>
    ''' Writes the base data into the node first, then the bus only when MyBusIsMine, then the ten
    ''' collections in a fixed order.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, ByVal into As Serialization.IOutputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        If MyBusIsMine Then
            ' The bus child is keyed by its GUID string.
            into.AddChild(myBus, typeTag, myBus.GUID.ToString, errLog)
        End If
        Common.Entities.UtilFuncs.SerializeEntities(into, myLoadSects, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myDGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myPGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myNGGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, mySGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myWGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myHGens, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myBats, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myInverters, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(into, myUPSs, typeTag, errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Reads the base data, then at most one Bus child, then the ten collections, deserializing
    ''' entities in the context of myMicrogrid.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, ByVal from As Serialization.IInputArchiveNode, ByVal forAppVersion As System.Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        Dim temp As IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(Bus), False)
        ' More than one Bus child throws ApplicationError. With none, myBus keeps whatever value
        ' it already had.
        If temp.Count > 1 Then
            Throw New Common.Exceptions.ApplicationError("A BusDesignOption can only have 0 or 1 busses serialized in its node." &
                                            "  Found " & temp.Count & ".")
        ElseIf temp.Count > 0 Then
            ' Takes the first entity produced from the single Bus node.
            myBus = temp.First.Deserialize(Of Bus)(typeTag, errLog, myMicrogrid).First
        End If
        ' Each collection is filled from the matching child nodes of the same input node.
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myLoadSects, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myDGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myPGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myNGGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myWGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myHGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, mySGens, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myBats, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myInverters, False, myMicrogrid)
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myUPSs, False, myMicrogrid)
        Return errLog
    End Function

    ''' <summary>
    ''' Base references resolve first, then those inside every one of the ten collections.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()
        Common.Entities.UtilFuncs.ResolveAllReferences(myLoadSects, myDGens, myNGGens, mySGens, myWGens, myHGens, myBats, myInverters, myUPSs, myPGens)
    End Sub

    ''' <summary>
    ''' Mirrors ResolveAllReferences, base first and then all ten collections, reporting into the
    ''' same log.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, myLoadSects, myDGens, myNGGens, mySGens, myWGens, myHGens, myBats, myInverters, myUPSs, myPGens)
        Return errLog
    End Function

    ''' <summary>
    ''' Clears cached store specifications for the nine equipment lists, leaving out load sections.
    ''' The bus is cleared only when it is one of the microgrid's busses.
    ''' </summary>
    Public Sub ClearStoreSpecificationCaches()
        UtilFuncs.ClearStoreSpecificationCaches(myDGens, myNGGens, mySGens, myWGens, myHGens, myBats, myInverters, myUPSs, myPGens)
        If Bus IsNot Nothing AndAlso myMicrogrid.Busses.Contains(Bus) Then Bus.ClearStoreSpecificationCaches()
    End Sub

End Class
