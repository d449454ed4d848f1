' Compares, saves and loads the helper's evaluator setup, and drives direct evaluators over a
' system-of-systems upgrade. The setup lives in four collections: evaluator parameters, a
' resource-to-assembly-name map, a resource-to-evaluator-type map and the assembly list. Both
' equality checks read these four collections, and Serialize writes them as GUID/string pairs and
' (assembly, evaluator, parameters) tuples. Deserialize fills the assembly list directly but only
' stages the other entries in _resDat, leaving the live maps untouched. CreateModelMap and
' CreateEchelonMap build the upgrade maps handed to evaluators, and PerformEvaluations calls each
' evaluator, validates what it returns and merges the results per owner.
Imports TMO.DirectEvaluationHelper
Imports Common
Imports Common.Collections
Imports Common.Serialization
Imports Common.Util
Imports Common.Tuples
Imports Common.Databinding
Imports Common.Logging
Imports Common.Identified
Imports Common.Reflection
Imports Common.Exceptions
Imports Common.Entities
Imports RENDAVAN
Imports RENDAVAN.SOSResultMap
Imports RENDAVAN.RequestedResponse
Imports RENDAVAN.ResponseFunction


Partial Public Class DirectEvaluationHelper
    Implements ISerializable, System.ComponentModel.INotifyPropertyChanged

#Region "Equality"

    ''' <remarks>DO NOT test equality of log instance, just test the values that need to be serialized/deserialized</remarks>
    Public Overloads Function NonGUIDEquals(other As DirectEvaluationHelper) As Boolean
        ' Reference-identical instances are equal without walking any collection.
        If (other Is Me) Then Return True
        ' Key sets are compared first, so the other._evalParams(kvp.Key) lookup below is reached
        ' only once both dictionaries hold the same keys.
        If (Not Common.Collections.UtilFuncs.KeyOnlyEquality(_evalParams, other._evalParams)) Then Return False
        For Each kvp In _evalParams
            If (Not Common.Collections.UtilFuncs.ItemDictionaryEquality(kvp.Value, other._evalParams(kvp.Key))) Then Return False
        Next

        ' Keys are paired by NonGUIDEquals in a nested linear scan instead of a dictionary lookup,
        ' so keys that differ only by GUID still match. Equal counts plus every key here finding a
        ' partner is what makes the maps equal.
        If _resAssemblyMap.Count <> other._resAssemblyMap.Count Then Return False
        For Each kvp In _resAssemblyMap
            Dim fndIt As Boolean = False
            For Each okvp In other._resAssemblyMap
                If (kvp.Key.NonGUIDEquals(okvp.Key)) Then
                    ' Values are assembly-name strings and are compared by value.
                    If (kvp.Value <> okvp.Value) Then Return False
                    fndIt = True
                    Exit For
                End If
            Next
            If (Not fndIt) Then Return False
        Next


        If _resEvalTypeMap.Count <> other._resEvalTypeMap.Count Then Return False
        For Each kvp In _resEvalTypeMap
            Dim fndIt As Boolean = False
            For Each okvp In other._resEvalTypeMap
                If (kvp.Key.NonGUIDEquals(okvp.Key)) Then
                    ' Evaluator type values are compared by reference, so both maps must hold the
                    ' same instance for a matched key.
                    If (kvp.Value IsNot okvp.Value) Then Return False
                    fndIt = True
                    Exit For
                End If
            Next
            If (Not fndIt) Then Return False
        Next


        ' The assembly lists are compared item by item.
        If Not Common.Collections.UtilFuncs.ItemListEquality(myAssemblies, other.myAssemblies) Then Return False

        Return True
    End Function

    ''' <remarks>DO NOT test equality of log instance, just test the values that need to be serialized/deserialized</remarks>
    Public Shared Operator =(ByVal o1 As DirectEvaluationHelper, ByVal o2 As DirectEvaluationHelper) As Boolean
        ' Unlike NonGUIDEquals, the operator accepts Nothing operands and compares both maps with
        ' dictionary equality, so keys are matched by the dictionaries' own key comparison rather
        ' than by NonGUIDEquals.
        If (o1 Is o2) Then Return True
        If (o1 Is Nothing OrElse o2 Is Nothing) Then Return False
        If (Not Common.Collections.UtilFuncs.KeyOnlyEquality(o1._evalParams, o2._evalParams)) Then Return False
        For Each kvp In o1._evalParams
            If (Not Common.Collections.UtilFuncs.ItemDictionaryEquality(kvp.Value, o2._evalParams(kvp.Key))) Then Return False
        Next

        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(o1._resAssemblyMap, o2._resAssemblyMap) Then Return False
        If Not Common.Collections.UtilFuncs.ItemDictionaryEquality(o1._resEvalTypeMap, o2._resEvalTypeMap) Then Return False
        If Not Common.Collections.UtilFuncs.ItemListEquality(o1.myAssemblies, o2.myAssemblies) Then Return False
        Return True
    End Operator

    Public Shared Operator <>(ByVal o1 As DirectEvaluationHelper, ByVal o2 As DirectEvaluationHelper) As Boolean
        ' Defined as the negation of = so the two operators can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region


#Region "Resource Data"

#Region "Serialization"

    Public Event Deserializing As ISerializable.DeserializingEventHandler Implements ISerializable.Deserializing
    Public Event Serializing As ISerializable.SerializingEventHandler Implements ISerializable.Serializing

    Public Overridable Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Serialize
        ValidateLog(errLog)

        ' Raised before any entry is added, so handlers see the archive node without this object's
        ' entries.
        RaiseEvent Serializing(Me, New SerializeEventArgs(into, typeTag, forAppVersion, errLog))

        Dim assmResMap As List(Of Pair(Of Guid, String))
        Dim resAssemblyNames As List(Of Pair(Of Guid, String))
        Dim parameterList As List(Of Tuple(Of String, String, IDictionary(Of String, String)))

        ' Each entry is written only when non-empty, and Deserialize supplies an empty default for
        ' every missing key, so an omitted entry reads back as an empty collection.
        If Not IsNullOrEmpty(myAssemblies) Then
            into.AddObject("AssemblyNames", New List(Of String)(myAssemblies))
        End If

        ' Keys are reduced to their GUID. The key objects themselves are not written, which is why
        ' loading can only stage these pairs in _resDat.
        assmResMap = New List(Of Pair(Of Guid, String))(_resAssemblyMap.Count)
        For Each res In _resAssemblyMap
            assmResMap.Add(New Pair(Of Guid, String)(res.Key.GUID, res.Value))
        Next

        If Not IsNullOrEmpty(assmResMap) Then
            into.AddObject("AssemblyMappings", assmResMap)
        End If

        ' Evaluator types are persisted by name only.
        resAssemblyNames = New List(Of Pair(Of Guid, String))(_resEvalTypeMap.Count)
        For Each resEval In _resEvalTypeMap
            resAssemblyNames.Add(New Pair(Of Guid, String)(resEval.Key.GUID, resEval.Value.Name))
        Next

        If Not IsNullOrEmpty(resAssemblyNames) Then
            into.AddObject("EvaluatorTypeMappings", resAssemblyNames)
        End If

        ' One tuple is written per assembly whose evaluator types contain the evaluator's name.
        ' For example, evaluator "X" found in assemblies A and B gives (A,"X",params) and
        ' (B,"X",params). An evaluator found in no listed assembly has its parameters left out,
        ' and an assembly with no type collection is skipped.
        parameterList = New List(Of Tuple(Of String, String, IDictionary(Of String, String)))(_evalParams.Count)
        For Each evlParams In _evalParams
            For Each assmName In myAssemblies
                Dim assmEvlTypes As IReadOnlyKeyedCollection(Of String, Type) = EvaluatorTypes(assmName)
                If (assmEvlTypes IsNot Nothing AndAlso assmEvlTypes.ContainsKey(evlParams.Key.Name)) Then
                    parameterList.Add(New Tuple(Of String, String, IDictionary(Of String, String))(assmName, evlParams.Key.Name, evlParams.Value))
                End If
            Next
        Next

        If Not IsNullOrEmpty(parameterList) Then
            into.AddObject("EvaluatorParams", parameterList)
        End If

        Return errLog
    End Function

    Public Overridable Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log Implements ISerializable.Deserialize
        ValidateLog(errLog)

        ' Raised before myAssemblies is cleared, so handlers still see the previous assembly list.
        RaiseEvent Deserializing(Me, New DeserializeEventArgs(from, typeTag, forAppVersion, errLog))

        ' The assembly list is replaced, not merged. A missing "AssemblyNames" entry leaves it
        ' empty.
        myAssemblies.Clear()
        Dim assmList As IEnumerable(Of String) = ExtractObject(Of IEnumerable(Of String))(from, "AssemblyNames", New List(Of String)(0), Nothing, "Direct Evaluator", "")
        CopyTo(assmList, myAssemblies)

        ' Deserialization responses each assembly may be able to handle.
        _resDat = New ResolveData With {
            .[EvalParams2Resolve] = ExtractObject(Of System.Collections.Generic.ICollection(Of Tuple(Of String, String, IDictionary(Of String, String))))(from, "EvaluatorParams", New List(Of Tuple(Of String, String, IDictionary(Of String, String)))(), Nothing, "Evaluator Params", "No Parameters for any Evaluators"),
            .[AssmMap2Resolve] = ExtractObject(Of System.Collections.Generic.ICollection(Of Pair(Of Guid, String)))(from, "AssemblyMappings", New List(Of Pair(Of Guid, String))(0), Nothing, "Direct Evaluator", "No Mappings"),
            .[EvtMap2Resolve] = ExtractObject(Of System.Collections.Generic.ICollection(Of Pair(Of Guid, String)))(from, "EvaluatorTypeMappings", New List(Of Pair(Of Guid, String))(0), Nothing, "Direct Evaluator", "No Evaluator Types")
        }

        ' _evalParams, _resAssemblyMap and _resEvalTypeMap are not changed here. The archive data
        ' sits in the new _resDat, which replaces any earlier staged data.
        Return errLog
    End Function

#End Region


#Region " INotifyPropertyChanged "

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
    ''' <summary>
    ''' Lets other parts of the class report a changed property by name.
    ''' </summary>
    Protected Sub RaisePropertyChanged(ByVal propName As String)
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propName))
    End Sub

#End Region

#End Region

#Region " Creation of UpgradeMaps to feed to Direct Evaluators "

    ''' <summary>
    ''' Builds the upgrade map for one model. Each technology option's date-range map is sampled at
    ''' every timeframe range of the model, giving the suboption chosen per period.
    ''' </summary>
    Protected Function CreateModelMap(ByVal modConfig As ModelUpgradeConfiguration, ByVal responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))) As RENDAVAN.ModelUpgradeMap
        Dim optheir As IReadOnlyDictionary(Of ModelTechnologyOption, IReadOnlyDateRangeMap(Of ModelTechnologySuboption)) = modConfig.GetUpgradeMaps
        Dim mod2Upgrade As Model = modConfig.Model
        Dim OptDicInstnc As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap) = Nothing
        Dim sosID As String = mod2Upgrade.GetTypeAndIDString("{0} - {1}")
        ' The option collection is created only when the configuration has options. With none, it
        ' stays Nothing, the loop below never runs, and ModelUpgradeMap receives Nothing for it.
        If optheir.Count > 0 Then
            'This is truly an upgrade
            OptDicInstnc = New OptUpgKeyedCol
        End If

        ' A single-interval model uses the single-item dictionary. Otherwise a SortedList ordered
        ' by DatePair.Comparer is sized to the number of ranges.
        Dim singInt As Boolean = mod2Upgrade.NumTimeIntervals = 1

        Dim assmTimeFrameRange As IReadOnlySortedIndexSet(Of DateRange) = mod2Upgrade.EnumerateTimeframeRanges
        For Each optmaper In optheir
            Dim suboptmaper As IDictionary(Of RENDAVAN.DatePair, RENDAVAN.SuboptionChoice) = Nothing

            If singInt Then
                suboptmaper = New RENDAVAN.SingleItemDatePairDictionary(Of RENDAVAN.SuboptionChoice)
            Else
                suboptmaper = New SortedList(Of RENDAVAN.DatePair, RENDAVAN.SuboptionChoice)(assmTimeFrameRange.Count, RENDAVAN.DatePair.Comparer.INSTANCE)
            End If

            'Even though for when deal with one assumed interval the "upgrade" is always to the baseline suboption, build the technology option selections and support max of 1 since Direct evaluators must be able to process TMO models.  This may change in the future when models change
            For Each suboptv In assmTimeFrameRange
                ' Each timeframe range becomes a DatePair key, and the option's date-range map is
                ' indexed by that range. For example, ranges r1 and r2 where the map gives S1 then
                ' S2 produce {r1→S1, r2→S2}.
                Dim periodKey As RENDAVAN.DatePair = New RENDAVAN.DatePair(suboptv.Lower, suboptv.Upper)
                Dim assmsub As ModelTechnologySuboption = optmaper.Value(suboptv)
                suboptmaper.Add(periodKey, New SuboptionChoice(assmsub.StringID, periodKey))
            Next

            ' Each option map carries the option ID, its baseline suboption ID and the per-period
            ' choices.
            OptDicInstnc.Add(New OptionUpgradeMap(optmaper.Key.StringID, optmaper.Key.BaselineSuboption.StringID, suboptmaper))

        Next

        ' Only the responses requested for this model are attached.
        Dim reqExpectedResponses As RENDAVAN.KeyedCollection(Of String, RENDAVAN.RequestedResponse) = GetDesiredResponses(responses, mod2Upgrade)

        ' The model is identified by its type and ID joined as "{0} - {1}".
        Return New ModelUpgradeMap(sosID, GetTimeframeInfo(Of Model)(mod2Upgrade), OptDicInstnc, reqExpectedResponses)
    End Function

    ''' <summary>
    ''' Echelon maps carry no option choices, only the echelon's full path as ID, its timeframe
    ''' information and the responses requested for it.
    ''' </summary>
    Protected Function CreateEchelonMap(ByVal echConfig As EchelonResponseSet, ByVal responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))) As RENDAVAN.EchelonUpgradeMap
        Dim eitor As Echelon = echConfig.Echelon
        Dim eleID As String = eitor.FullPath

        Dim reqExpectedResponses As RENDAVAN.KeyedCollection(Of String, RENDAVAN.RequestedResponse) = GetDesiredResponses(responses, eitor)

        Return New EchelonUpgradeMap(eleID, GetTimeframeInfo(eitor), reqExpectedResponses)
    End Function

#End Region


#Region " Direct Evaluators "

    ''' <summary>
    ''' Runs every direct evaluator and collects the results into one EvalResp. Returned responses
    ''' are checked against what each response function requires, SOS-level and model-level results
    ''' are merged per owner, and any upgrade maps an evaluator injects are recorded. Any mismatch
    ''' throws, so one failing evaluator aborts the whole call.
    ''' </summary>
    Protected Overridable Function PerformEvaluations(ByVal responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)), ByVal sosData As RENDAVAN.SOSUpgradeMap) As EvalResp
        Dim evlres As New EvalResp()

        ' Requested response names are grouped by evaluator instance, and each group is handled
        ' independently.
        Dim brokenDwnEvalLst As Dictionary(Of ITMODirectEvaluator, List(Of String)) = GatherResponses(responses)

        For Each ientrd In brokenDwnEvalLst
            ' Receives the upgrade maps the evaluator injects, which are turned into injections at
            ' the end of this iteration.
            Dim resultsGot As List(Of RENDAVAN.SOSUpgradeMap) = New List(Of RENDAVAN.SOSUpgradeMap)(3) 'should be larger in future but for now a 1 deep egine, 1 main system, 1 col per echelon
            Dim result As RENDAVAN.SOSResultMap = Nothing
            ' The assembly resolver listens only while Evaluate runs. Finally unregisters it even
            ' when the evaluator throws.
            _assmResolver.RegisterListener()
            Try
                result = ientrd.Key.Evaluate(ientrd.Value, sosData, resultsGot)
            Finally
                _assmResolver.UnregisterListener()
            End Try

            ' Holds the names actually returned, used after both result loops to find requested
            ' responses that were not delivered.
            Dim resFound As New HashSet(Of String)(ientrd.Value.Count)
            ' A null result aborts evaluation, and the message lists every response name that had
            ' been requested from this evaluator.
            If (result Is Nothing) Then Throw New NullReferenceException("Direct evaluator """ & CObj(ientrd.Key).GetType.AssemblyQualifiedName & """ returned a null result when asked to evaluate " & PluralizeIf("response", ientrd.Value.Count, False, True) & ": " & Environment.NewLine & Environment.NewLine & vbTab & String.Join("," & Environment.NewLine & vbTab, ientrd.Value.ToArray) & Environment.NewLine & Environment.NewLine & "As a result, the design cannot be fully evaluated.")

            Dim evr As UIDDictionary(Of ResponseFunction, Response) = New UIDDictionary(Of ResponseFunction, Response)(result.Responses.Count)
            Dim pSOS As SystemOfSystems = Nothing
            For Each resp In result.Responses
                ' Maps the returned response back to its owner, name and response function. A name
                ' that matches nothing throws.
                Dim func As Tuple(Of IUniquelyIdentified, String, ResponseFunction) = FindResponseEntry(resp, responses)
                If func Is Nothing Then Throw New Exception("Unable to match returned response name """ & resp.ResponseFunction & """ to any response function.  Please be sure that the names used in your direct evaluator exactly match those provided in the list of strings sent to the ITMODirectEvaluator.Evaluate function.")

                Dim resFunc As ResponseFunction = func.Third
                ' Each flag set on the response function must be backed by returned data. A single
                ' value of negative infinity counts as not returned.
                If (resFunc.UsePeriodResponses AndAlso (resp.PerPeriodValues Is Nothing OrElse resp.PerPeriodValues.Count = 0)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires per period responses and none were returned from the direct evaluator for it.")
                If (resFunc.UseCumulativeResponses AndAlso (resp.CumulativeValues Is Nothing OrElse resp.CumulativeValues.Count = 0)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires per cumulative responses and none were returned from the direct evaluator for it.")
                If (resFunc.UseSingleValueResponse AndAlso Double.IsNegativeInfinity(resp.SingleValue)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires a single value response and one was not  returned from the direct evaluator for it as indicated by the value of " & Double.NegativeInfinity.ToString() & " in the returned response.")
                ' The first response owned by a SystemOfSystems decides which system these
                ' SOS-level responses belong to.
                If (pSOS Is Nothing) Then pSOS = TryCast(func.First, SystemOfSystems)

                resFound.Add(func.Second)
                evr.Add(func.Third, New Response(resp))
            Next

            ' SOS-level responses are added only when some owner was a SystemOfSystems. A second
            ' result for the same system merges into the existing entry.
            If Not pSOS Is Nothing Then
                Dim existEvlData As EvaluationResponse = Nothing
                If Not evlres.TryGetItem(pSOS, existEvlData) Then
                    existEvlData = New EvaluationResponse(pSOS, evr, result.Annotations)
                    evlres.Add(existEvlData)
                Else
                    existEvlData.MergeIn(evr, result.Annotations)
                End If
            End If

            ' Model result maps get the same validation as SOS-level responses, keyed by the first
            ' response owner that is a Model.
            For Each mdlRes In result.ModelResultMaps
                Dim mdlResp As UIDDictionary(Of ResponseFunction, Response) = New UIDDictionary(Of ResponseFunction, Response)(mdlRes.Responses.Count)
                Dim mod2Eval As Model = Nothing
                For Each resp In mdlRes.Responses
                    Dim func As Tuple(Of IUniquelyIdentified, String, ResponseFunction) = FindResponseEntry(resp, responses)
                    If func Is Nothing Then Throw New Exception("Unable to match returned response name """ & resp.ResponseFunction & """ to any response function.  Please be sure that the names used in your direct evaluator exactly match those provided in the list of strings sent to the ITMODirectEvaluator.Evaluate function.")

                    Dim resFunc As ResponseFunction = func.Third
                    If (resFunc.UsePeriodResponses AndAlso (resp.PerPeriodValues Is Nothing OrElse resp.PerPeriodValues.Count = 0)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires per period responses and none were returned from the direct evaluator for it.")
                    If (resFunc.UseCumulativeResponses AndAlso (resp.CumulativeValues Is Nothing OrElse resp.CumulativeValues.Count = 0)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires per cumulative responses and none were returned from the direct evaluator for it.")
                    If (resFunc.UseSingleValueResponse AndAlso Double.IsNegativeInfinity(resp.SingleValue)) Then Throw New Exception(FirstCharUpper(resFunc.GetTypeAndIDString) & " requires a single value response and one was not  returned from the direct evaluator for it as indicated by the value of " & Double.NegativeInfinity.ToString() & " in the returned response.")
                    If (mod2Eval Is Nothing) Then mod2Eval = TryCast(func.First, Model)

                    resFound.Add(func.Second)
                    mdlResp.Add(func.Third, New Response(resp))
                Next

                If Not mod2Eval Is Nothing Then
                    Dim existEvlData As EvaluationResponse = Nothing
                    If Not evlres.TryGetItem(mod2Eval, existEvlData) Then
                        existEvlData = New EvaluationResponse(mod2Eval, mdlResp, mdlRes.Annotations)
                        evlres.Add(existEvlData)
                    Else
                        existEvlData.MergeIn(mdlResp, mdlRes.Annotations)
                    End If

                    ' pSOS is overwritten by each matched model's system of systems, so the last
                    ' model decides which system the injections below attach to.
                    pSOS = mod2Eval.SystemOfSystems
                End If
            Next

            ' The intersection keeps only requested names. For example, requested {a,b,c} and
            ' returned {a,c,d} give {a,c}; the count 2 is below 3, so "b" is reported missing with
            ' the single-name message.
            resFound = New HashSet(Of String)(resFound.Intersect(ientrd.Value))
            If (resFound.Count < ientrd.Value.Count) Then
                Dim lstOfMissed As List(Of String) = New List(Of String)(ientrd.Value.Count - resFound.Count)
                For Each lstrs In ientrd.Value
                    If Not resFound.Contains(lstrs) Then lstOfMissed.Add(lstrs)
                Next

                If lstOfMissed.Count = 1 Then
                    Throw New Exception("A Response for response function """ & lstOfMissed.First & """ was not returned by evaluator class """ & CObj(ientrd.Key).GetType().FullName & """.  Please either change the TMO input to use the correct evaluator or change the specified evaluator to compute and return the missing response.")
                Else
                    ' Several missing names are joined with a comma and a line break each.
                    Dim rsInErr As String = lstOfMissed(0)
                    For mrl As Integer = 1 To lstOfMissed.Count - 1
                        rsInErr &= "," & Environment.NewLine & lstOfMissed(mrl)
                    Next
                    Throw New Exception("Responses for the following response functions " & " were not returned by evaluator class """ & CObj(ientrd.Key).GetType().FullName & """" & Environment.NewLine & Environment.NewLine & rsInErr & "Please either change the TMO input to use the correct evaluator or change the specified evaluator to compute and return the missing responses.")
                End If
            End If

            ' Each injected map is flagged as an injection before it is converted against pSOS and
            ' added.
            For Each injevlupg In resultsGot
                injevlupg.IsAnInjection = True
                evlres.AddInjection(BuildSOSUpgradeConfig(injevlupg, pSOS))
            Next injevlupg
        Next

        Return evlres
    End Function

#End Region

End Class
