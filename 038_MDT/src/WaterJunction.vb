Imports System.Text.Json.Serialization.Metadata
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

Partial Public Class WaterJunction
    Inherits WaterNodeEntity
    Implements ILoadContainer
    Implements IElevated
    Implements IGridComponent

    ''' <param name="csvData">A 2-D enumerable of enumerables representing the 
    ''' junction's demand time series data, in the order in which it was
    ''' found in the data file.  The first dimenstion corresponds to 
    ''' specific `WaterDemand`s; the second dimension gives the value for 
    ''' each demand for a specific timestep.</param> 
    Public Sub PopulateDataFromList(ByVal csvData As IList(Of IList(Of Double)))  Implements ILoadContainer.PopulateDataFromList

        ' Only pairs present on both sides are filled. Extra CSV columns are ignored, and demands
        ' beyond the CSV keep their current series.
        For im = 0 To Math.Min(myDemands.Count, csvData.Count) - 1
            'this curve represents, e.g., everything in col "1" in the parsed CSV data file.
            Dim ilist = myDemands(im).LoadDataList ' ew.  datalist of which tc in the junction
            Dim oneCsvCol = csvData.Item(im)
            'these actions trim off the extra junk that comes with reading in the junction and time stamps of the demand file.
            While ilist.Count < oneCsvCol.Count
                oneCsvCol.RemoveAt(oneCsvCol.Count - 1)
            End While

            ' This works on a copy of the existing series so the values beyond the CSV column
            ' survive. Example: with 48 stored values and a 24-value column, entries 0-23 become
            ' the CSV values and 24-47 stay as they were.
            Dim ol As New Common.Collections.List(Of Double)(ilist)
            'blow away all the stuff up through the length of the array with just the fresh vals from the little script.
            ol.RemoveRange(0, oneCsvCol.Count) ' remove the default data
            ol.InsertRange(0, oneCsvCol)

            myDemands(im).LoadDataList = New Common.Databinding.ObservableBindingListWithUndo(Of Double)(ol)
            ' The series is sized to numTimePeriods in days, the same sizing
            ' me_CausesDataListResize applies when interval or period settings change.
            myDemands(im).LoadDataList = myDemands(im).ResizeDataList(numTimePeriods(TimeAccumulation.Units.DAYS))
        Next

    End Sub

    ''' <summary>
    ''' Clones this instance.
    ''' </summary>
    ''' <returns>WaterJunctionComp.</returns>
    Public Overrides Function Clone(ByVal Optional copyUID As Boolean = False) As Entities.IEntity
        ' With the default copyUID False, the clone does not keep this junction's UID.
        Return New WaterJunction(Me, copyUID)
    End Function

    Public Overrides Function Clone(ByVal forWN As WaterNetwork, ByVal Optional copyUID As Boolean = False) As IWaterEntity
        Return New WaterJunction(Me, forWN, copyUID)
    End Function

    ''' <summary>
    ''' The possible control attributes assignable to a `WaterJunction`.
    ''' </summary>
    Public Overrides ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute)
        Get
            Return ATTRIBUTES
        End Get
    End Property

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Overloads Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Overridable Function CheckDemandNotesForToDos(ByVal Optional toDoLog As Log = Nothing, ByVal Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myDemands, toDoLog, ignoreCase)
    End Function

    '''<inheritdoc/>
    Public Overrides Function CheckNotesForToDos(ByVal Optional toDoLog As Log = Nothing, ByVal Optional ignoreCase As Boolean = True) As Log
        ' The base notes are checked first, and the demand findings are added to the same log that
        ' is returned.
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

        CheckDemandNotesForToDos(toDoLog, ignoreCase)

        Return toDoLog
    End Function

    ''' <summary>
    ''' This only validates the log and never adds an entry, so having no load configurations is not
    ''' reported here.
    ''' </summary>
    Public Overridable Function CheckHasLoadConfigurations(ByVal Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckHasLoadConfigurations
        ValidateLog(errLog)

        'junctions technically don't need to have them anymore, but it's required for an MT system to be usable

        Return errLog
    End Function

    Public Overridable Function CheckHasDemandsForMission(ByVal Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' The entry names both this junction and its water network, so myWaterNet must be set
        ' before this check runs.
        If Me.myDemands.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_DEMANDS_MISSION, errLog, Me, Driver.LogEntryRegistry,
                                                            FirstCharUpper(Me.GetTypeAndIDString),
                                                            Me.myWaterNet.GetTypeAndIDString)

        Return errLog
    End Function

    Public Overridable Function CheckLoadConfigurations(ByVal Optional errLog As Log = Nothing) As Log Implements ILoadContainer.CheckLoadConfigurations
        Return Common.Entities.UtilFuncs.VerifyEntities(myDemands, ValidateLog(errLog))
    End Function

    ''' <summary>
    ''' This is True when there are no demands at all, because nothing fails the loop.
    ''' </summary>
    Public ReadOnly Property HasEffectivelyZeroDemand As Boolean
        Get
            For Each wd As WaterDemand In Me.myDemands
                If Not wd.HasEffectivelyZeroDemand Then Return False
            Next

            Return True
        End Get
    End Property

    Public Overridable Function CheckHasEffectiveDemand(ByVal Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' This early return keeps the vacuous True of HasEffectivelyZeroDemand from reporting a
        ' junction that simply has no demands.
        If Me.myDemands.Count = 0 Then ' must have no demands...
            Return errLog
        ElseIf Me.HasEffectivelyZeroDemand Then
            LOGENTMGR.AddEntryIf(ERRS.EFFECTIVELY_ZERO_DEMAND, errLog, Me, Driver.LogEntryRegistry,
                                        FirstCharUpper(Me.GetTypeAndIDString),
                                        FirstCharUpper(Me.Site.GetTypeAndIDString))
        End If

        Return errLog
    End Function

    ''' <inheritdoc/>
    Public Overrides Function VerifyUsability(ByVal Optional errLog As Log = Nothing) As Log
        ' The base checks run first, and every later check appends to the same log. Only the last
        ' call's result is returned, so errLog must come back from the base non-null.
        errLog = MyBase.VerifyUsability(errLog)

        CheckStartDay(errLog)
        CheckInterval(errLog)
        CheckIntervalUnits(errLog)
        CheckPeriod(errLog)
        CheckPeriodUnits(errLog)

        CheckHasLoadConfigurations(errLog)
        CheckHasEffectiveDemand(errLog)

        CheckElevation(errLog)
        CheckEmitterCoefficient(errLog)
        ' Each demand is verified last, and its log becomes the result.
        Return CheckLoadConfigurations(errLog)
    End Function

    ''' <summary>
    ''' Installs this water entity to the specified WaterNetwork.
    ''' </summary>
    ''' <param name="into">The WaterNetwork to install this into.</param>
    ''' <param name="undos">An optional parameter supplying an UndoPack into which to place undo/redo information.</param>
    Public Overrides Sub Install(ByVal into As WaterNetwork, ByVal Optional undos As IUndoPack = Nothing)

    End Sub

    ''' <summary>
    ''' Installs this water entity to the specified Site.
    ''' </summary>
    ''' <param name="into">The Site to install this into.</param>
    ''' <param name="undos">An optional parameter supplying an UndoPack into which to place undo/redo information.</param>
    Public Overrides Sub Install(ByVal into As Site, ByVal Optional undos As IUndoPack = Nothing)

    End Sub

#Region "Water entity interface"
    ''' <summary>
    ''' '(See Components.IWNTROverrideRequester.WNTRTypeName)
    ''' </summary>
    Public Overrides ReadOnly Property WNTRTypeName As String
        Get
            Return "Junct"
        End Get
    End Property

#End Region

#Region "Loads and demands management"

    ''' <summary>
    ''' Start day is not part of the comparison, so data sets with different start days still count
    ''' as in sync.
    ''' </summary>
    Public Function TestSynchronicity(ByVal stlc As StoredTimePeriodDataSet) As Boolean Implements ILoadContainer.TestSynchronicity

        Return stlc.Interval = Me.Interval AndAlso stlc.IntervalUnits = Me.IntervalUnits AndAlso
            stlc.Period = Me.Period AndAlso stlc.PeriodUnits = Me.PeriodUnits

    End Function

#End Region

#Region "ILoadContainer interface"
    ''' <summary>
    ''' All valid options for period units of an IRegularPeriodData. (See Common.IRegularPeriodData)
    ''' </summary>
    Public ReadOnly Property AllowedPeriodUnits As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedPeriodUnits
        Get
            Return ALLOWED_PERIOD_UNITS
        End Get
    End Property

    ''' <summary>
    ''' All valid options for interval units of an IRegularPeriodData. (See Common.IRegularPeriodData)
    ''' </summary>
    Public ReadOnly Property AllowedIntervalUnits As IEnumerable(Of TimeAccumulation.Units) Implements ILoadContainer.AllowedIntervalUnits
        Get
            Return ALLOWED_INTERVAL_UNITS
        End Get
    End Property
#End Region

    ''' <summary>
    ''' '(See Components.Containment.IJunction.GatherAllStoredLoadPaths)
    ''' </summary>
    Public Function GatherAllStoredLoadPaths(ByVal Optional into As Common.Collections.HashSet(Of String) = Nothing) As Common.Collections.HashSet(Of String) Implements ILoadContainer.GatherAllStoredLoadPaths
        ' A caller-supplied set is extended rather than replaced. Being a set, it holds a path
        ' only once even when several data sets share one file.
        If into Is Nothing Then into = New HashSet(Of String)(3)

        For Each slc As LoadDataWithTier In LoadDataSets
            If slc.StoredConfiguration IsNot Nothing Then into.Add(slc.StoredConfiguration.FilePath)
            ' can have no StoredConfig if it is a manually set-up configuration.
        Next

        Return into
    End Function

#Region "Equality and cloning"

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim wj = TryCast(obj, WaterJunction)

        ' This defers to the = operator, so both forms compare the same fields.
        Return wj IsNot Nothing AndAlso Me = wj
    End Function

    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' Base fields are compared with the GUID map first, and the junction fields only when
        ' those match.
        If Not MyBase.Equals(other, idMap) Then Return False

        Dim wj = TryCast(other, WaterJunction)

        ' These seven fields plus the demand list are also compared in NonGUIDEquals and operator
        ' =. A new field must be added to all three.
        Return wj IsNot Nothing AndAlso Common.Collections.UtilFuncs.ItemListEquality(wj.myDemands, Me.myDemands) AndAlso
            wj._interval = Me._interval AndAlso
            wj._intervalUnits = Me._intervalUnits AndAlso
            wj._period = Me._period AndAlso
            wj._periodUnits = Me._periodUnits AndAlso
            wj._startDay = Me._startDay AndAlso
            wj._elevation = Me._elevation AndAlso
            wj._emitterCoeff = Me._emitterCoeff

    End Function

    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim wj = TryCast(other, WaterJunction)

        Return wj IsNot Nothing AndAlso Common.Collections.UtilFuncs.ItemListEquality(wj.myDemands, Me.myDemands) AndAlso
            wj._interval = Me._interval AndAlso
            wj._intervalUnits = Me._intervalUnits AndAlso
            wj._period = Me._period AndAlso
            wj._periodUnits = Me._periodUnits AndAlso
            wj._startDay = Me._startDay AndAlso
            wj._elevation = Me._elevation AndAlso
            wj._emitterCoeff = Me._emitterCoeff

    End Function

    Public Overloads Shared Operator =(ByVal o1 As WaterJunction, ByVal o2 As WaterJunction) As Boolean

        ' This also covers both operands being Nothing.
        If o1 Is o2 Then Return True
        ' The Site-level comparison runs before the junction fields.
        If CType(o1, SiteNodeEntity) <> CType(o2, SiteNodeEntity) Then Return False

        Return Common.Collections.UtilFuncs.ItemListEquality(o1.myDemands, o2.myDemands) AndAlso
            o1._interval = o2._interval AndAlso
            o1._intervalUnits = o2._intervalUnits AndAlso
            o1._period = o2._period AndAlso
            o1._periodUnits = o2._periodUnits AndAlso
            o1._startDay = o2._startDay AndAlso
            o1._elevation = o2._elevation AndAlso
            o1._emitterCoeff = o2._emitterCoeff

    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As WaterJunction, ByVal o2 As WaterJunction) As Boolean

        Return Not (o1 = o2)

    End Operator
#End Region

#Region "Serialization"
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
             ByVal forAppVersion As Version, ByVal Optional errLog As Log = Nothing) As Log

        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Each field is written under its own tag. Deserialize must read the same tags with
        ' matching types: Int32 for interval and period, Byte for units and start day, Double for
        ' elevation and emitter coefficient.
        into.AddInt32(INTERVAL_TAG, _interval)
        into.AddByte(INT_UNITS_TAG, CByte(_intervalUnits))
        into.AddDouble(ELEV_TAG, _elevation)
        into.AddInt32(PERIOD_TAG, _period)
        into.AddByte(PER_UNITS_TAG, CByte(_periodUnits))
        into.AddByte(START_DAY_TAG, CByte(_startDay))
        into.AddDouble(EMIT_COEFF_TAG, _emitterCoeff)

        Common.Entities.UtilFuncs.SerializeEntities(into, myDemands, typeTag, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' '(See Common.Serialization.IJsonSerializable.Deserialize)
    ''' </summary>
    ''' <param name="typeTag"></param>
    ''' <param name="from"></param>
    ''' <param name="errLog"></param>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
             ByVal forAppVersion As Version, ByVal Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _interval = ExtractInt32(from, INTERVAL_TAG, DEF_INTERVAL, errLog, stringID)
        ' A missing start day falls back to Monday, the field's default.
        _startDay = CType(ExtractByte(from, START_DAY_TAG, CByte(DayTypeEnum.Monday), errLog, stringID, GetEnumDisplayValue(DayTypeEnum.Monday)), DayTypeEnum)
        _intervalUnits = CType(ExtractByte(from, INT_UNITS_TAG, CByte(DEF_INT_UNITS), errLog, stringID), TimeAccumulation.Units)
        _period = ExtractInt32(from, PERIOD_TAG, DEF_PERIOD, errLog, stringID)
        _periodUnits = CType(ExtractByte(from, PER_UNITS_TAG, CByte(DEF_PER_UNITS), errLog, stringID), TimeAccumulation.Units)
        ' A missing elevation or emitter coefficient reads as 0.
        _elevation = ExtractDouble(from, ELEV_TAG, 0, errLog, stringID)
        _emitterCoeff = ExtractDouble(from, EMIT_COEFF_TAG, 0, errLog, stringID)

        ' Demands must be loaded before the legacy block below, because that block looks up one
        ' series per loaded demand.
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myDemands, False, Me)

        If forAppVersion <= New Version(1, 1, 968, 0) Then
            Dim initData As New List(Of IList(Of Double))(myDemands.Count)
            For Each tlc In myDemands
                Dim csvData = ExtractObject(Of List(Of Double))(from, tlc.GUID.ToString, New List(Of Double), errLog, stringID, "Empty List")
                initData.Add(csvData)
            Next
            PopulateDataFromList(initData)
        End If

        Return errLog
    End Function
#End Region

#Region "Cross-referencing"
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        Common.Entities.UtilFuncs.ResolveAllReferences(myDemands)
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(ByVal Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(myDemands, errLog)

        Return errLog
    End Function

#End Region

#Region "Internal access to certain properties under normally tricky conditions"
    ''' <summary>
    ''' '(See Containment.IJunction.ResetEmitterCoefficient)
    ''' </summary>
    ''' <param name="emitCoeff"></param>
    Protected Sub ResetEmitterCoefficient(ByVal emitCoeff As Double)
        ' This assigns the field directly and raises no change event or undo entry of its own.
        _emitterCoeff = emitCoeff
    End Sub

    ''' <summary>
    ''' '(See Common.IElevated.ResetElevation)
    ''' </summary>
    ''' <param name="newElev"></param>
    Protected Sub ResetElevation(newElev As Double)
        _elevation = newElev
    End Sub

    Protected Sub ResetStartDay(ByVal toVal As DayTypeEnum)
        _startDay = toVal
    End Sub
#End Region


End Class
