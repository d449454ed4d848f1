Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions
Imports Common.Util.UtilFuncs
Imports Common.Events
Imports Common.Entities

Partial Public MustInherit Class TechnologySuboption
    Inherits Entity

#Region " Members "

    ' keys on year, value is probability of use (at time of option selection) in the applicable year

    ' Constraint-keyed modification data

#End Region 'Members

#Region " Properties & Events "

#Region " Property Info static constructors"

#End Region 'Property Info static constructors'

#End Region 'Properties & Events

#Region " Shared Methods "

    Public Shared Operator =(ByVal o1 As TechnologySuboption, ByVal o2 As TechnologySuboption) As Boolean
        ' Reference identity also covers both operands being the same instance, so the field
        ' comparisons are skipped.
        If o1 Is o2 Then Return True

        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False

        ' The cheap count and flag checks run first so the per-item comparisons below only run
        ' for candidates of the same shape.
        If Not (o1._useProbs.Count = o2._useProbs.Count AndAlso
                o1._implProbs.Count = o2._implProbs.Count AndAlso
                o1._conMods.Count = o2._conMods.Count) OrElse
            Not o1._selected = o2._selected Then
            Return False
        End If

        ' Matching key sets here guarantee the loop below fails only on a differing matrix,
        ' not a missing constraint.
        If Not KeyOnlyEquality(o1._conMods, o2._conMods) Then Return False
        If Not ItemDictionaryEquality(o1._useProbs, o2._useProbs) Then Return False
        If Not ItemDictionaryEquality(o1._implProbs, o2._implProbs) Then Return False

        ' The lookup uses the matrix's own constraint GUID rather than the o1 dictionary key,
        ' which relies on each _conMods key equalling its matrix's Entity.GUID.
        For Each opt1ConMods As EffectMatrix(Of Constraint, Double) In o1._conMods.Values
            Dim con As Guid = opt1ConMods.Entity.GUID
            Dim match As EffectMatrix(Of Constraint, Double) = Nothing

            If Not o2._conMods.TryGetValue(con, match) Then
                Return False
            ElseIf match <> opt1ConMods Then
                Return False
            End If
        Next

        Return True

    End Operator

    Public Shared Operator <>(ByVal o1 As TechnologySuboption, ByVal o2 As TechnologySuboption) As Boolean

        ' This is defined as the negation of =, so the two operators can never disagree.
        Return Not o1 = o2

    End Operator

#End Region 'Shared Methods

#Region " Constructors "

#End Region 'Constructors

#Region " Methods "

#Region " DBIO "
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Empty or null probability lists are left out of the archive, while IsSelected and
        ' the constraint effects are always written.
        If Not IsNullOrEmpty(_useProbs) Then
            into.AddObject("UsabilityProbs", _useProbs)
        End If

        If Not IsNullOrEmpty(_implProbs) Then
            into.AddObject("ImplementabilityProbs", _implProbs)
        End If

        into.AddBoolean("IsSelected", IsSelected)

        WriteDblMatrix(into, _conMods, "ConstraintEffects", errLog)

        Return errLog

    End Function 'Serialize

    Public Overrides Function Deserialize(ByVal typeTag As Object,
                                          ByVal from As IInputArchiveNode,
                                          ByVal forAppVersion As Version,
                                          Optional ByVal errLog As Logging.Log = Nothing) As Logging.Log
        ' This must run before the reads, because ReadDblMatrix only adds into _conMods, and
        ' Dictionary.Add throws ArgumentException on a GUID already present.
        Call ClearAllData()

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The probability lists get no error log, so an absent entry silently becomes an empty
        ' list. Since Serialize skips empty lists, an empty list and a missing one both read
        ' back as empty, never Nothing.
        _useProbs = ExtractObject(from, "UsabilityProbs", New SortedList(Of Date, Double), Nothing, StringID, "")
        _implProbs = ExtractObject(from, "ImplementabilityProbs", New SortedList(Of Date, Double), Nothing, StringID, "")

        ' IsSelected is always written, so the default of True applies only to archives
        ' without the entry.
        _selected = ExtractBoolean(from, "IsSelected", True, errLog, StringID, "")

        ReadDblMatrix(from, "ConstraintEffects", _conMods, errLog)

        Return errLog

    End Function 'Deserialize

    Protected Sub ReadDblMod(Of EntityT As {Identified.IStringAndUniquelyIdentified})(
                                ByVal reader As Serialization.IInputArchiveNode,
                                ByVal entryName As String,
                                ByVal into As Collections.Dictionary(Of Guid, Modification(Of EntityT, Double)),
                                ByVal errLog As Logging.Log)
        Dim modData As ICollection(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double))) =
            ExtractObject(Of ICollection(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double))))(
                reader, entryName, New LinkedList(Of Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double))),
                Nothing, StringID, "an empty list")

        ' A missing or empty entry leaves into unchanged.
        If IsNullOrEmpty(modData) Then Exit Sub

        For Each mdTup As Tuple(Of Guid, Double, Double, IReadOnlyDictionary(Of Date, Double)) In modData
            ' Second and Third go to the constructor, and Fourth supplies the date-keyed
            ' dynamic effects set one by one afterwards.
            Dim newMod As New ModificationImpl(Of EntityT, Double)(Nothing, Me, mdTup.Second, mdTup.Third)

            For Each effmapTup As KeyValuePair(Of Date, Double) In mdTup.Fourth
                newMod.DynamicEffects(effmapTup.Key) = effmapTup.Value
            Next

            into.Add(mdTup.First, newMod)
        Next

    End Sub

    Protected Sub ReadDblMap(Of EntityT As {Identified.IStringAndUniquelyIdentified})(
                                ByVal reader As Serialization.IInputArchiveNode,
                                ByVal entryName As String,
                                ByVal into As Collections.Dictionary(Of Guid, EffectMap(Of EntityT, Double)),
                                ByVal errLog As Logging.Log)
        Dim mapData As ICollection(Of Tuple(Of Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double)))) =
            ExtractObject(Of ICollection(Of Tuple(Of Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double)))))(
                reader, entryName, New LinkedList(Of Tuple(Of Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double)))),
                Nothing, StringID, "an empty list")

        ' A missing or empty entry leaves into unchanged.
        If IsNullOrEmpty(mapData) Then Exit Sub

        For Each mdTup As Tuple(Of Guid, Double, Dictionary(Of Date, IReadOnlyDateRangeMap(Of Double))) In mapData
            ' Each Third entry sets a date-range effect map under its date key.
            Dim newMap As New EffectMapImpl(Of EntityT, Double)(Nothing, Me, mdTup.Second)

            For Each effmapTup As KeyValuePair(Of Date, IReadOnlyDateRangeMap(Of Double)) In mdTup.Third
                newMap.SetEffects(effmapTup.Key, effmapTup.Value)
            Next

            into.Add(mdTup.First, newMap)
        Next

    End Sub

    Protected Sub ReadDblMatrix(Of EntityT As {Identified.IStringAndUniquelyIdentified})(
                            ByVal reader As Serialization.IInputArchiveNode,
                            ByVal entryName As String,
                            ByVal into As Collections.Dictionary(Of Guid, EffectMatrix(Of EntityT, Double)),
                            ByVal errLog As Logging.Log)
        Dim mtxData As ICollection(Of Tuple(Of Guid, Double, Double, Double,
                                                IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)))) =
            ExtractObject(Of ICollection(Of Tuple(Of Guid, Double, Double, Double,
                                                     IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                     IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                     IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)))))(
                          reader, entryName,
                          New LinkedList(Of Tuple(Of Guid, Double, Double, Double,
                                                      IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                      IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                      IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))))(),
                          Nothing, StringID, "an empty list")

        If IsNullOrEmpty(mtxData) Then Exit Sub

        For Each mtxTup As Tuple(Of Guid, Double, Double, Double,
                                    IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                    IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                    IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))) In mtxData
            ' Second to Fourth of the tuple feed the constructor, and Fifth, Sixth and Seventh
            ' hold the implementation, sustainment and salvage effects, in that order.
            Dim newOptImplEff As New EffectMatrixImpl(Of EntityT, Double)(Nothing, Me,
                                                                            mtxTup.Second, mtxTup.Third, mtxTup.Fourth, 20)
            newOptImplEff.SetImplementationEffects(mtxTup.Fifth)
            newOptImplEff.SetSustainmentEffects(mtxTup.Sixth)
            newOptImplEff.SetSalvageEffects(mtxTup.Seventh)
            ' The tuple's First is the dictionary key, and a GUID repeated in the archive
            ' throws on Add.
            into.Add(mtxTup.First, newOptImplEff)
        Next

    End Sub

    ''' <summary>
    ''' Writes the effect matrices of <paramref name="mods"/> under <paramref name="entryName"/> in the
    ''' form <see cref="ReadDblMatrix"/> reads: per entity, its GUID, the three defaults and the
    ''' implementation, sustainment and salvage tables.
    ''' </summary>
    Protected Sub WriteDblMatrix(Of EntityT As {Identified.IStringAndUniquelyIdentified})(
                            ByVal into As Serialization.IOutputArchiveNode,
                            ByVal mods As Collections.Dictionary(Of Guid, EffectMatrix(Of EntityT, Double)),
                            ByVal entryName As String,
                            ByVal errLog As Logging.Log)
        Dim mtxData As New LinkedList(Of Tuple(Of Guid, Double, Double, Double,
                                                  IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                  IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                                  IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))))()
        If mods IsNot Nothing Then
            For Each kvp In mods
                Dim m As EffectMatrixImpl(Of EntityT, Double) = DirectCast(kvp.Value, EffectMatrixImpl(Of EntityT, Double))
                mtxData.AddLast(New Tuple(Of Guid, Double, Double, Double,
                                             IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                             IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)),
                                             IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double)))(
                                kvp.Key, m.DefaultImplementationEffect, m.DefaultSustainmentEffect, m.DefaultSalvageEffect,
                                CopyDblTable(m.ImplementationEffects), CopyDblTable(m.SustainmentEffects), CopyDblTable(m.SalvageEffects)))
            Next
        End If
        into.AddObject(entryName, mtxData)
    End Sub

    Private Shared Function CopyDblTable(table As IReadOnlyDictionary(Of Date, SortedList(Of Date, Double))) As IReadOnlyDictionary(Of Date, IReadOnlyDictionary(Of Date, Double))
        Dim res As New Collections.Dictionary(Of Date, IReadOnlyDictionary(Of Date, Double))(table.Count)
        For Each row In table
            res.Add(row.Key, New SortedList(Of Date, Double)(row.Value.AsReadOnlyDictionary()))
        Next
        Return res
    End Function

    ''' <summary>
    ''' Points each effect structure of <paramref name="mods"/> at its entity in <paramref name="master"/>,
    ''' found by its key mapped through <paramref name="guidTransform"/> (when given); an entry whose
    ''' key maps to another GUID is filed under that GUID.
    ''' </summary>
    Protected Sub ResolveEntities(Of EntityT As {Identified.IStringAndUniquelyIdentified}, MasterT As EntityT)(
                            ByVal master As IReadOnlyKeyedCollection(Of Guid, MasterT),
                            ByVal mods As Collections.Dictionary(Of Guid, EffectMatrix(Of EntityT, Double)),
                            Optional ByVal guidTransform As Converter(Of Guid, Guid) = Nothing)
        If mods Is Nothing OrElse master Is Nothing Then Exit Sub
        For Each key As Guid In mods.Keys.ToList()
            Dim id As Guid = If(guidTransform Is Nothing, key, guidTransform(key))
            Dim ent As MasterT = Nothing
            If Not master.TryGetItem(id, ent) Then Continue For
            Dim m As EffectMatrix(Of EntityT, Double) = mods(key)
            m.Entity = ent
            If id <> key Then
                mods.Remove(key)
                mods(id) = m
            End If
        Next
    End Sub

#End Region 'DBIO

    ''' <summary>
    ''' Sets the is selected property without raising any events.
    ''' </summary>
    ''' <param name="toVal">The new value for the is selected flag.</param>
    ''' <remarks></remarks>
    Protected Sub ResetIsSelected(toVal As Boolean)

        ' The field is written directly, so no property-changed or selection handlers see this
        ' change.
        _selected = toVal

    End Sub

    Protected Overridable Function CheckEffectsResponseFunction(ByVal respFunc As ResponseFunction, ByVal hasEffects As Boolean,
                                                     Optional ByVal errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        ' The entry is logged only when the response function actually evaluates and there are
        ' effects for it to act on.
        If respFunc.EvaluationMode = ResponseFunction.EvaluationModeEnum.Internal OrElse
            Not hasEffects Then Return errLog

        LOGENTMGR.AddEntryIf(ERRS.EFFECTS_IGNORED_EXTERNAL_EVAL, errLog, TMODriver.LogEntryRegistry, FirstCharUpper(GetTypeAndIDString), respFunc.GetTypeAndIDString)

        Return errLog

    End Function

    Protected Sub TestDateValue(ByVal d As Date)

        ' Only the end of the inner time frame is checked here, and a date equal to EndDate
        ' passes.
        If d > myInnerTimeProvider.EndDate Then _
            Throw New ArgumentException("A data request was made of " & GetTypeAndIDString() &
                                        " for a date value of """ & d.ToShortDateString &
                                        " which is beyond the end of its time frame as defined by the inner time" &
                                        " frame provider """ & myInnerTimeProvider.StringID & """.")

        ' The outer provider decides validity for every date, including ones already within
        ' the inner end date.
        If Not myOuterTimeProvider.IsValidDate(d) Then _
                Throw New ArgumentException("A data request was made of " & GetTypeAndIDString() &
                                            " for a date value of """ & d.ToShortDateString &
                                            " which is not a valid one according to the outer time" &
                                            " frame provider """ & myOuterTimeProvider.StringID & """.")

    End Sub

    'does nothing, like cast, but just to make code prettier
    Protected Shared Function AsModImpl(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(ByVal m As Modification(Of EntityT, EffectT)) As ModificationImpl(Of EntityT, EffectT)
        ' CType on these reference types throws InvalidCastException when the runtime object
        ' is not the Impl type, and Nothing passes through as Nothing.
        Return CType(m, ModificationImpl(Of EntityT, EffectT))
    End Function
    Protected Shared Function AsMapImpl(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(ByVal em As EffectMap(Of EntityT, EffectT)) As EffectMapImpl(Of EntityT, EffectT)
        Return CType(em, EffectMapImpl(Of EntityT, EffectT))
    End Function
    Protected Shared Function AsMatrixImpl(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(ByVal em As EffectMatrix(Of EntityT, EffectT)) As EffectMatrixImpl(Of EntityT, EffectT)
        Return CType(em, EffectMatrixImpl(Of EntityT, EffectT))
    End Function

#Region " Effect Methods "

    ''' <summary>
    ''' Does a deep copy of data required by subclasses on cloning.
    ''' </summary>
    ''' <typeparam name="EntityT">The entity type of the associated Entity that is affected.</typeparam>
    ''' <typeparam name="EffectT">The data type of the effect properties of the Modifications.</typeparam>
    ''' <param name="from">The dictionary containing the Modifications to be cloned.</param>
    ''' <param name="into">The dictionary to clone into.</param>
    ''' <param name="copyEntity">Whether or not to copy the associated entity.</param>
    Protected Shared Sub DeepCopy(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(
                                ByVal from As IReadOnlyDictionary(Of Guid, Modification(Of EntityT, EffectT)),
                                ByRef into As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
                                ByVal copyEntity As Boolean)

        ' into is replaced, not filled, so the caller's previous dictionary is never modified.
        ' The capacity is preset to the source count, and the keys are kept as they are.
        into = New Dictionary(Of Guid, Modification(Of EntityT, EffectT))(from.Count)

        For Each kvPair As KeyValuePair(Of Guid, Modification(Of EntityT, EffectT)) In from
            into.Add(kvPair.Key, kvPair.Value.Clone(copyEntity))
        Next

    End Sub

    ''' <summary>
    ''' Does a deep copy of data required by subclasses on cloning.
    ''' </summary>
    ''' <typeparam name="EntityT">The entity type of the associated Entity that is affected.</typeparam>
    ''' <typeparam name="EffectT">The data type of the effect properties of the effect maps.</typeparam>
    ''' <param name="from">The dictionary containing the effect maps to be cloned.</param>
    ''' <param name="into">The dictionary to clone into.</param>
    ''' <param name="copyEntity">Whether or not to copy the associated entity.</param>
    Protected Shared Sub DeepCopy(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(
                                ByVal from As IReadOnlyDictionary(Of Guid, EffectMap(Of EntityT, EffectT)),
                                ByRef into As Dictionary(Of Guid, EffectMap(Of EntityT, EffectT)),
                                ByVal copyEntity As Boolean)

        ' into is replaced, not filled, so the caller's previous dictionary is never modified,
        ' and the keys are kept as they are.
        into = New Dictionary(Of Guid, EffectMap(Of EntityT, EffectT))(from.Count)

        For Each kvPair As KeyValuePair(Of Guid, EffectMap(Of EntityT, EffectT)) In from
            into.Add(kvPair.Key, kvPair.Value.Clone(copyEntity))
        Next

    End Sub

    ''' <summary>
    ''' Does a deep copy of data required by subclasses on cloning.
    ''' </summary>
    ''' <typeparam name="EntityT">The entity type of the associated Entity that is affected.</typeparam>
    ''' <typeparam name="EffectT">The data type of the effect properties of the effect matrices.</typeparam>
    ''' <param name="from">The dictionary containing the effect matrices to be cloned.</param>
    ''' <param name="into">The dictionary to clone into.</param>
    ''' <param name="copyEntity">Whether or not to copy the associated entity.</param>
    Protected Shared Sub DeepCopy(Of EntityT As {Identified.IStringAndUniquelyIdentified}, EffectT)(
                                    ByVal from As IReadOnlyDictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
                                    ByRef into As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
                                    ByVal copyEntity As Boolean)

        ' into is replaced, not filled, so the caller's previous dictionary is never modified,
        ' and the keys are kept as they are.
        into = New Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT))(from.Count)

        For Each kvPair As KeyValuePair(Of Guid, EffectMatrix(Of EntityT, EffectT)) In from
            into.Add(kvPair.Key, kvPair.Value.Clone(copyEntity))
        Next

    End Sub

    Protected Sub OnConstraintRemoved(ByVal con As Constraint, ByVal undos As IUndoPack)
        ' Nothing happens and no event fires when the removed constraint has no effects on
        ' this suboption.
        If _conMods.ContainsKey(con.GUID) Then
            ' There is no before-remove or cancel event here, and only the removed event is
            ' raised.
            RemoveMatrixEffects(Of TechnologySuboption, Constraint, Double)(Me, _conMods, con, Nothing, RemovedConstraintEffectsEvent, Nothing,
                            AddressOf RemoveConstraintEffects, CON_IMPL_VAL_PROP, CON_SUST_VAL_PROP,
                            CON_SALV_VAL_PROP, EFF_CON_PROP, undos, "ConstraintEffects", "")
        End If
    End Sub

    Protected Sub ResolveConEffectEntities(Of EntityT As Constraint)(ByVal master As IReadOnlyKeyedCollection(Of Guid, EntityT),
                                                         Optional ByVal guidTransform As Converter(Of Guid, Guid) = Nothing)
        ' guidTransform is optional and is passed through as given.
        Me.ResolveEntities(master, _conMods, guidTransform)
    End Sub

    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()
    End Sub

    Public Overridable Function CheckSuboptNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log
        ' This calls the base entity check, not CheckNotesForToDos, so overrides of
        ' CheckNotesForToDos are not reached from here.
        Return MyBase.CheckEntityNotesForToDos(toDoLog, ignoreCase)

    End Function

    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Logging.Log

        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Return toDoLog

    End Function

    ''' <summary>
    ''' Does basic validation, event firing, and undo generation for removing one of Modifications
    ''' from the map.
    ''' </summary>
    ''' <typeparam name="SuboptT">The option subtype raising this event.</typeparam>
    ''' <typeparam name="EntityT">The type of entity being removed.</typeparam>
    ''' <typeparam name="EffectT">The type of effect being removed.</typeparam>
    ''' <param name="who">Option subtype reference for event invocation and undos.</param>
    ''' <param name="cont">All Modifications.</param>
    ''' <param name="toRemove">Entity to remove from <paramref name="cont"/>.</param>
    ''' <param name="removingEvt">Optional before-remove event to invoke.</param>
    ''' <param name="removedEvt">Optional after-remove event to invoke.</param>
    ''' <param name="removeCanceledEvt">Optional remove-canceled event to invoke.</param>
    ''' <param name="statProp">Static <see cref="PropertyInfo"/> for undoing static effect changes.</param>
    ''' <param name="defDynProp">Static <see cref="PropertyInfo"/> for undoing default effect changes.</param>
    ''' <param name="dynProp">Static <see cref="PropertyInfo"/> for undoing dynamic effect changes.</param>
    ''' <param name="removeFunc">Function to perform referential removal of <paramref name="toRemove"/> from within
    '''               an off-type entity's cont.</param>
    ''' <param name="effTestProp">Property defining how to test the <typeparamref name="EntityT"/> represented in effects
    '''                      that use this type of Modification as being equal to <paramref name="toRemove"/></param>
    ''' <param name="undos">Optional undos to add to.</param>
    ''' <returns><c>True</c> if the removal was successful.</returns>
    ''' <remarks></remarks>
    Protected Shared Function RemoveModificationEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
                                    ByVal who As SuboptT,
                                    ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), ByVal toRemove As EntityT,
                                    ByVal removingEvt As Common.Events.UtilFuncs.EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                                    ByVal removedEvt As Common.Events.UtilFuncs.EventHandler(Of SuboptT, RemovedModificationEventArgs(Of EntityT, EffectT)),
                                    ByVal removeCanceledEvt As Common.Events.UtilFuncs.EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                                    ByVal statProp As PropertyInfo, ByVal defDynProp As PropertyInfo, ByVal dynProp As PropertyInfo,
                                    ByVal removeFunc As UnaryFunction(Of Boolean, EntityT), ByVal effTestProp As PropertyInfo,
                                    Optional ByVal undos As IUndoPack = Nothing,
                                    Optional ByVal context As String = "Effects removal", Optional ByVal propName As String = "") _
                                    As Boolean

        Dim tArg As New SingleValueCancelEventArgs(Of EntityT)(toRemove, context, False)

        Dim removeUndo As Modification(Of EntityT, EffectT)

        If Not removingEvt Is Nothing Then removingEvt(who, tArg)
        ' A removing handler can set Cancel on tArg, and cont is left untouched in that case.
        If tArg.Cancel Then
            If Not removeCanceledEvt Is Nothing Then removeCanceledEvt(who, tArg)
            Return False
        Else
            Try
                ' The entry is read before it is removed so the undo and the removed event can
                ' still carry it. A GUID missing from cont throws KeyNotFoundException here,
                ' which the Catch turns into a False return.
                removeUndo = cont(toRemove.GUID)
                cont.Remove(toRemove.GUID)

                ' generate undos only if no event fired or the event has undos OR if undos explicitly provided
                Dim genUndos As Boolean = ((undos Is Nothing) And (Not removedEvt Is Nothing)) Or (Not undos Is Nothing)
                Dim needsUndos As Boolean = genUndos And undos Is Nothing

                If needsUndos Then undos = New UndoPack("")
                If genUndos Then undos.Add(New UndoableEffectModificationRemoval(Of EntityT, EffectT)(
                                                    who, toRemove, removeUndo, statProp, defDynProp, dynProp,
                                                    removeFunc, effTestProp,
                                                    "Remove effects on " & toRemove.GetTypeAndIDString & " from " & who.GetTypeAndIDString(True)))

                If Not removedEvt Is Nothing Then removedEvt(who, New RemovedModificationEventArgs(Of EntityT, EffectT)(removeUndo, undos))

            Catch ex As Exception
                'remove needs to deal with dependent entities

                If Not removeCanceledEvt Is Nothing Then
                    ' The cancel reason is only set when a canceled handler exists to receive
                    ' it.
                    tArg.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
                    removeCanceledEvt(who, tArg)
                End If
                Return False
            End Try

            ' The property-changed notice is raised only after a removal that succeeded.
            If Not String.IsNullOrEmpty(propName) Then Call who.RaisePropertyChanged(propName)
            Return True
        End If

    End Function

#End Region 'Effect Methods

#End Region 'Methods

End Class 'TechnologySuboption
