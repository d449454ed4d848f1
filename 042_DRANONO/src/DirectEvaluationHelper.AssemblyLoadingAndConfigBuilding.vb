Imports System.IO
Imports System.Reflection

Imports Common.Collections
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Util
Imports Common.Tuples
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Events

Imports RENDAVAN

Partial Public Class DirectEvaluationHelper
    Implements ISerializable
    Implements System.ComponentModel.INotifyPropertyChanged

#Region "Event Forwarding Members"

    ''' <summary>
    ''' Handles the <see cref="IListWithUndo(Of String).AddingItem" /> and <see cref="IList(Of String).Insert" /> events of the <see cref="myAssemblies"/> list
    ''' and forwards the cancel to <see cref="AddingAssemblyEvent" />.
    ''' </summary>
    ''' <param name="sender">The object triggering the event.</param>
    ''' <param name="args">Data for the event.</param>
    Private Sub myAssemblies_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myAssemblies.AddingItem

        ' With no listeners, return before building the context text. The text is only shown
        ' to whoever may cancel the addition.
        If AddingAssemblyEvent Is Nothing Then Return
        args.Context = "Addition of evaluation assembly """ & args.Item & """ to Direct Evaluator"
        RaiseEvent AddingAssembly(Me, args)

    End Sub 'OnAddingAssemblies

    ''' <summary>
    ''' Handles <see cref="IListWithUndo(Of String).AfterAddingItem" /> events from the <see cref="myAssemblies" /> list and forwards through
    ''' <see cref="AfterAddingAssemblyEvent" />.
    ''' </summary>
    ''' <param name="sender">Object that triggered the event.</param>
    ''' <param name="args">Data for the event.</param>
    Private Sub myAssemblies_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myAssemblies.AfterAddingItem

        RaiseEvent AfterAddingAssembly(Me, args)

    End Sub

    ''' <summary>
    ''' Called when an <see cref="IListWithUndo(Of String).AddedItem" /> or <see cref="IList(Of String).Insert" /> event is trigger by <see cref="myAssemblies" />.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="args">The data for the event.</param>
    Private Sub myAssemblies_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of String)) Handles myAssemblies.AddedItem


        ' Raised before the undo handling so that bindings refresh even when the method
        ' returns early below.
        Me.RaisePropertyChanged("Assemblies")

        ' When no undo pack can be resolved, the insert is neither recorded for undo nor
        ' reported through AddedAssemblyEvent. The property change above has already been
        ' raised by then.
        Dim pack As IUndoPack = Common.Databinding.UtilFuncs.ResolveUndoPack(Of String)(myAssemblies, AddedAssemblyEvent)

        If pack Is Nothing Then Return
        pack.Add(New UndoableListInsert(Of String)(myAssemblies, args.Item, args.Index, "Add evaluation assembly to Direct Evaluator."))

        RaiseEvent AddedAssembly(Me, New ModifiedListWithUndoEventArgs(Of String)(args, pack))

    End Sub 'OnAddedAssemblies

    ''' <summary>
    ''' Handles the <see cref="IListWithUndo(Of String).AddItemCanceled" /> event from the <see cref="myAssemblies" /> list and
    ''' forwards the event through <see cref="AddAssemblyCanceledEvent" />.
    ''' </summary>
    ''' <param name="sender">Object that triggered the event.</param>
    ''' <param name="args">Data for the event.</param>
    Private Sub myAssemblies_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myAssemblies.AddItemCanceled

        RaiseEvent AddAssemblyCanceled(Me, args)

    End Sub 'OnAddAssemblyCanceled

    ''' <summary>
    ''' Called when a <see cref="IListWithUndo(Of String).RemovingItem" /> event is triggered by <see cref="myAssemblies" />.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="args">The data for the event.</param>
    Private Sub myAssemblies_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myAssemblies.RemovingItem

        ' With no listeners, return before building the context text. The text is only shown
        ' to whoever may cancel the removal.
        If RemovingAssemblyEvent Is Nothing Then Return
        args.Context = "Removal of evaluation assembly """ & args.Item & """ from Direct Evaluator."
        RaiseEvent RemovingAssembly(Me, args)

    End Sub 'OnRemovingAssemblies

    ''' <summary>
    ''' Handles <see cref="IListWithUndo(Of String).AfterRemovingItem" /> events from the <see cref="myAssemblies" /> list and forwards through
    ''' <see cref="AfterRemovingAssemblyEvent" />.
    ''' </summary>
    ''' <param name="sender">Object that triggered the event.</param>
    ''' <param name="args">Data for the event.</param>
    Private Sub myAssemblies_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of String)) Handles myAssemblies.AfterRemovingItem

        RaiseEvent AfterRemovingAssembly(Me, args)

    End Sub

    ''' <summary>
    ''' Called when a <see cref="IListWithUndo(Of String ).RemovedItem" /> or <see cref="IList(Of String ).RemoveAt" /> event is triggered by <see cref="myAssemblies" />.
    ''' </summary>
    ''' <param name="sender">The object that raised the event.</param>
    ''' <param name="args">The data for the event.</param>
    Private Sub myAssemblies_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of String)) Handles myAssemblies.RemovedItem

        Me.RaisePropertyChanged("Assemblies")
        Dim pack As IUndoPack = myAssemblies.LastUndoPack

        ' Reuse the list's last undo pack only while it is still Unlocked. Otherwise a fresh
        ' Unlocked pack is created and nested inside the existing pack, if there is one, so
        ' the removal is recorded without changing a pack that is already closed. With no
        ' usable pack and no RemovedAssemblyEvent listeners, nothing is recorded and nothing
        ' is raised.
        If pack Is Nothing OrElse pack.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
            If RemovedAssemblyEvent Is Nothing Then Return
            Dim newPack As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
            If pack IsNot Nothing Then pack.Add(newPack)
            pack = newPack
        End If
        pack.Add(New CheckedUndoableListRemove(Of String)(myAssemblies, args.Item, args.Index, "Remove assembly " & args.Item & " from direct evaluator."))

        RaiseEvent RemovedAssembly(Me, New ModifiedListWithUndoEventArgs(Of String)(args, pack))

    End Sub 'OnRemovedAssemblies

    ''' <summary>
    ''' Handles the <see cref="IListWithUndo(Of String).RemoveItemCanceled" /> event from the <see cref="myAssemblies" /> list and
    ''' forwards the event through <see cref="RemoveAssemblyCanceledEvent" />.
    ''' </summary>
    ''' <param name="sender">Object that triggered the event.</param>
    ''' <param name="args">Data for the event.</param>
    Private Sub myAssemblies_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of String)) Handles myAssemblies.RemoveItemCanceled

        RaiseEvent RemoveAssemblyCanceled(Me, args)

    End Sub 'OnRemoveAssemblyCanceled

    ''' <summary>
    ''' Handles the <see cref="IUpdatableBindingList(Of String).CreateNewItem" /> event for the <see cref="myAssemblies" /> list.
    ''' </summary>
    ''' <param name="forList">The list the item is being created for.</param>
    ''' <param name="item">Receives the created item.</param>
    Private Sub myAssemblies_CreateNewItem(ByVal forList As Object, ByRef item As String) Handles myAssemblies.CreateNewItem

        ' New rows start as an empty string rather than Nothing, so list code that reads the
        ' name never receives a null entry.
        item = String.Empty

    End Sub

#End Region '/event forwarding members

    ''' <summary>
    ''' Resolves and caches in three steps. A response function maps to an assembly: the first
    ''' entry of myAssemblies at the time of its first request. The assembly maps to its first
    ''' evaluator type. The type maps to a single instance. All response functions that resolve
    ''' to the same type share that one instance. Later changes to myAssemblies do not remap a
    ''' response function that is already cached.
    ''' </summary>
    Protected Function GetEvaluator(ByVal respFunc As ResponseFunction) As ITMODirectEvaluator
        SyncLock Me._evaluators
            Dim assmName As String = Nothing
            Dim evalType As Type = Nothing
            If Not Me._resEvalTypeMap.TryGetValue(respFunc, evalType) Then
                If Not Me._resAssemblyMap.TryGetValue(respFunc, assmName) Then
                    ' An empty assembly list returns Nothing and caches nothing, so a later
                    ' call can still succeed once assemblies are added.
                    If Me.myAssemblies.Count = 0 Then Return Nothing
                    assmName = Me.myAssemblies(0)
                    Me._resAssemblyMap.Add(respFunc, assmName)
                End If
                Dim typeCol As IKeyedCollection(Of String, Type) = Nothing
                ' The assembly choice is already cached at this point, but the type is not. A
                ' response function whose assembly is not loaded yet, or has no evaluator
                ' types, keeps that assembly and gets Nothing until _evaluators holds types
                ' for it.
                If Not Me._evaluators.TryGetValue(assmName, typeCol) OrElse typeCol.Count = 0 Then Return Nothing
                evalType = typeCol(0)
                Me._resEvalTypeMap.Add(respFunc, evalType)
            End If
            Dim tmoEval As ITMODirectEvaluator = Nothing
            If Me._evalInstances.TryGetValue(evalType, tmoEval) Then Return tmoEval
            ' When the type came from _resEvalTypeMap, assmName is still Nothing. It is looked
            ' up here so the resolver hint below names the right assembly.
            If assmName Is Nothing Then Me._resAssemblyMap.TryGetValue(respFunc, assmName)
            Try
                Try
                    Dim tmoConstr As ConstructorInfo = Me.GetParameterConstructor(evalType)
                    ' The resolver is given the plug-in assembly name and listens only while
                    ' the constructor runs. The Finally block clears and unregisters it even
                    ' when construction throws.
                    Me._assmResolver.Hint = assmName
                    Me._assmResolver.RegisterListener()
                    If tmoConstr IsNot Nothing Then
                        ' A constructor that takes a parameter is preferred. It receives the
                        ' object returned by this helper's default indexer for the type. The
                        ' parameterless constructor is used only when no such constructor
                        ' exists.
                        tmoEval = DirectCast(tmoConstr.Invoke(New Object() {Me(evalType)}), ITMODirectEvaluator)
                    Else
                        tmoConstr = Me.GetDefaultConstructor(evalType)
                        If tmoConstr Is Nothing Then Throw New ApplicationError("Type """ & evalType.Name & """ does not appear to have a suitable constructor for use as a direct evaluator.")
                        tmoEval = DirectCast(tmoConstr.Invoke(New Object() {}), ITMODirectEvaluator)
                    End If
                    If tmoEval Is Nothing Then Throw New ApplicationError("Unable to construct an instance of """ & evalType.FullName & """.  This should not be possible at this point.  Prior checks are intended to be sufficient to ensure that construction is possible.")
                    ' Cached only after successful construction, so a failed type is tried
                    ' again on the next request.
                    Me._evalInstances.Add(evalType, tmoEval)
                Catch ex As TargetInvocationException
                    Dim stackTrace As String = String.Empty
                    If ex.InnerException IsNot Nothing Then stackTrace = ex.InnerException.StackTrace
                    Throw New Exception("The following exception was caught while attempting to construct an instance of class type """ & evalType.AssemblyQualifiedName & """ " & ex.GetType().Name & ": " & ExtractFullMessage(ex, True, False) & If(String.IsNullOrEmpty(stackTrace), "", Environment.NewLine) & stackTrace & ".")
                Catch ex As Exception
                    Throw New Exception("The following exception was caught while attempting to instantiate an instance of class type """ & evalType.AssemblyQualifiedName & """ " & ex.GetType().Name & ": " & ExtractFullMessage(ex, True, False) & ".")
                End Try
            Finally
                Me._assmResolver.Hint = String.Empty
                Me._assmResolver.UnregisterListener()
            End Try
            Return tmoEval
        End SyncLock
    End Function

    ''' <summary>
    ''' Returns the first item, in the dictionary's enumeration order, whose response set
    ''' contains the function name of forResp. If several items define that name, the earliest
    ''' one wins. Returns Nothing when none does.
    ''' </summary>
    Protected Shared Function FindResponseEntry(ByVal forResp As RENDAVAN.Response, inResps As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))) As Tuple(Of IUniquelyIdentified, String, ResponseFunction)
        Dim respFunc As String = forResp.ResponseFunction
        For Each kvp As KeyValuePair(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)) In inResps
            Dim resp As ResponseFunction = Nothing
            If kvp.Value.TryGetValue(respFunc, resp) Then
                Return New Tuple(Of IUniquelyIdentified, String, ResponseFunction)(kvp.Key, respFunc, resp)
            End If
        Next
        Return Nothing
    End Function

#Region "DI Helper Functions"

    ''' <summary>
    ''' Loads all possible evaluators from the given <paramref name="assmName"/> and returns a <see cref="IKeyedCollection(Of String, Type)" />
    ''' of the found evaluators.
    ''' </summary>
    ''' <param name="assmName">The name of the assembly from which evalutors should be loaded.</param>
    ''' <returns>An <see cref="IKeyedCollection(Of String, Type)" /> containing zero or more evaluators that were found in <paramref name="assmName"/>.
    ''' The keys are the string representations of the <see cref="Type.GetType().FullName" /> of the evaluator classes, and the values are the
    ''' corresponding <see cref="Type" />.
    ''' </returns>
    ''' <remarks>This function must be robust in the face of loading arbitrary assemblies that may or may not be valid.  Thus, any exceptions must be
    ''' caught and handled so that an empty collection is returned.
    ''' This should <!--not-->acquire locks nor modify <see cref="_evaluators" />.  If it is the intent to modify that collection, acquire locks and
    ''' add those types to it on the return of this function.  This is because it is expected that this function may be executed concurrently by
    ''' evaluators as they are discovering their abilities; while we handle this by not executing the lookup multiple times for a given assembly,
    ''' this function itself does not directly modify the global state, which could lead to undefined behavior if allowed.</remarks>
    Protected Overridable Function LoadEvaluatorClasses(assmName As String) As Common.Collections.IKeyedCollection(Of String, Type)

        Dim OnExists As Common.Util.UtilFuncs.UnaryFunction(Of String, Type) = AddressOf GetTypeName
        ' Entries are keyed by the string that GetTypeName yields for each type.
        Dim retCol As New DelegateKeyedCollection(Of String, Type)(OnExists)
        Me._assmResolver.Hint = assmName
        Me._assmResolver.RegisterListener()
        Dim assm As Assembly = Nothing
        Try
            assm = LoadAssembly(assmName) 'need to load the local assembly directly to derive the evaluation types contained in that assembly ONLY
        Finally
            Me._assmResolver.UnregisterListener()
            Me._assmResolver.Hint = String.Empty
        End Try
        If assm Is Nothing Then Return retCol
        ' Only exported, non-abstract types that implement ITMODirectEvaluator are collected.
        ' An assembly without any yields an empty collection.
        For Each t In assm.GetExportedTypes
            If IsA(t, GetType(ITMODirectEvaluator), False) AndAlso Not t.IsAbstract Then retCol.Add(t)
        Next
        Return retCol

    End Function

    ''' <summary>
    ''' Reads the file into memory and loads it from bytes, so the loaded assembly is not tied
    ''' to the file on disk. A symbols file with the same base name is loaded alongside it when
    ''' present. Any failure on this path falls back to LoadFrom, whose own exceptions are not
    ''' caught here.
    ''' </summary>
    Protected Overridable Function LoadAssembly(assmName As String) As Assembly
        Dim retVal As Assembly = Nothing
        Try
            Dim bytes As Byte() = Nothing, pdbBytes As Byte() = Nothing
            ' The symbols file sits next to the assembly, e.g. "Plugins\Eval.dll" becomes
            ' "Plugins\Eval.pdb".
            Dim pdbName As String = IO.Path.ChangeExtension(assmName, "pdb")
            Using fs As New FileStream(assmName, FileMode.Open)
                Using ms As New MemoryStream()
                    Dim buff As Byte() = New Byte(1024) {}
                    Dim numRead As Integer = 0
                    ' Copies until Read returns 0. The final Write of zero bytes adds nothing.
                    Do
                        numRead = fs.Read(buff, 0, 1024)
                        ms.Write(buff, 0, numRead)
                    Loop While numRead > 0
                    bytes = ms.ToArray()
                End Using
            End Using
            If File.Exists(pdbName) Then
                Using fs As New FileStream(pdbName, FileMode.Open)
                    Using ms As New MemoryStream()
                        Dim buff As Byte() = New Byte(1024) {}
                        Dim numRead As Integer = 0
                        Do
                            numRead = fs.Read(buff, 0, 1024)
                            ms.Write(buff, 0, numRead)
                        Loop While numRead > 0
                        pdbBytes = ms.ToArray()
                    End Using
                End Using
            End If

            If pdbBytes IsNot Nothing Then
                retVal = System.Reflection.Assembly.Load(bytes, pdbBytes)
            Else
                retVal = System.Reflection.Assembly.Load(bytes)
            End If
        Catch
            retVal = Nothing
        End Try

        ' Also reached when loading from bytes returned Nothing without throwing. A missing or
        ' invalid file throws from here to the caller.
        If retVal Is Nothing Then retVal = System.Reflection.Assembly.LoadFrom(assmName)
        Return retVal
    End Function

    ''' <summary>
    '''      <para>
    '''           Gets the timeframe information for the given
    '''           <see cref="Echelon" /> .
    '''      </para>
    ''' </summary>
    ''' <param name="ofEch">
    '''      <para>
    '''           The <see cref="Echelon" /> for which to obtain the
    '''           <see cref="TimeframeInformation" /> .
    '''      </para>
    ''' </param>
    ''' <returns>
    '''      <para>
    '''           <see cref="TimeframeInformation" /> for the <see cref="Echelon" /> .
    '''      </para>
    ''' </returns>
    Protected Function GetTimeframeInfo(ByVal ofEch As Echelon) As RENDAVAN.TimeframeInformation
        ' Every echelon uses its SystemOfSystems's timeframe, so all echelons of one SOS share
        ' a single cached entry.
        Return GetTimeframeInfo(ofEch.SystemOfSystems)
    End Function

    ''' <summary>
    '''      <para>
    '''           Gets the timeframe information for the given <paramref name="provider" />.
    '''      </para>
    ''' </summary>
    ''' <typeparam name="ProviderT"></typeparam>
    ''' <param name="provider">
    '''      <para>
    '''           The <see cref="ITimeframeProvider" /> (and identified item)
    '''           for which to obtain the <see cref="TimeframeInformation" /> .
    '''      </para>
    ''' </param>
    ''' <returns>
    '''      <para>
    '''           <see cref="TimeframeInformation" /> for the given provider.
    '''      </para>
    ''' </returns>
    Protected Function GetTimeframeInfo(Of ProviderT As {ITimeframeProvider, IUniquelyIdentified})(provider As ProviderT) As RENDAVAN.TimeframeInformation
        ' Built once per provider and then reused. Later changes to the provider's start date,
        ' interval count or units are not reflected in the cached value.
        SyncLock _tiCache
            Dim ti As RENDAVAN.TimeframeInformation = Nothing
            If Not _tiCache.TryGetValue(provider, ti) Then
                Dim tu As RENDAVAN.TimeframeInformation.Units = provider.TimeUnits
                ti = New TimeframeInformation(provider.StartDate, provider.NumTimeIntervals, tu)
                _tiCache.Add(provider, ti)
            End If
            Return ti
        End SyncLock
    End Function

    ''' <summary>
    '''      <para>
    '''           Helper function to return the collection of desired
    '''           responses for the given item from a given collection of
    '''           responses.
    '''      </para>
    ''' </summary>
    ''' <param name="responses">
    '''      <para>
    '''           The <see cref="IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction))" /> containing the desired responses object.
    '''      </para>
    ''' </param>
    ''' <param name="forItem">
    '''      <para>
    '''           The <see cref="IUniquelyIdentified" /> item whose responses
    '''           should be returned.
    '''      </para>
    ''' </param>
    ''' <returns>
    '''           May return <see langword="Nothing" /> .
    ''' </returns>
    Protected Function GetDesiredResponses(ByVal responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)), ByVal forItem As IUniquelyIdentified) As RENDAVAN.KeyedCollection(Of String, RENDAVAN.RequestedResponse)
        ' Cached per item on first request, including a Nothing result. Later calls for the
        ' same item return the cached value whatever responses they pass.
        SyncLock _desRespCache
            Dim retval As RENDAVAN.KeyedCollection(Of String, RENDAVAN.RequestedResponse) = Nothing
            If Not _desRespCache.TryGetValue(forItem, retval) Then
                Dim respSet As IReadOnlyDictionary(Of String, ResponseFunction) = Nothing
                If responses.TryGetValue(forItem, respSet) Then
                    ' An empty response set leaves retval as Nothing, and the loop then runs
                    ' zero times. Callers receive Nothing rather than an empty collection.
                    If respSet.Count > 0 Then retval = New ReqRespKeyedCol()
                    For Each kvp In respSet
                        retval.Add(New RENDAVAN.RequestedResponse(kvp.Key, kvp.Value.UseSingleValueResponse, kvp.Value.UseCumulativeResponses, kvp.Value.UsePeriodResponses))
                    Next kvp
                End If
                _desRespCache.Add(forItem, retval)
            End If
            Return retval
        End SyncLock
    End Function

#End Region '/DI Helper Functions

#Region "DI Object Translation Functions"

    ''' <summary>
    ''' Translates the given <paramref name="from" /> DI object into it's corresponding <see cref="SOSUpgradeConfiguration"/> in ACRES
    ''' for the given <see cref="SystemOfSystems" /> <paramref name="forSOS"/>.
    ''' </summary>
    ''' <param name="from">The <see cref="RENDAVAN.SOSUpgradeMap" /> to use to initialize the new <see cref="SOSUpgradeConfiguration" />.</param>
    ''' <param name="forSOS">The <see cref="SystemOfSystems" /> that the returned <see cref="SOSUpgradeConfiguration" /> applies to.</param>
    ''' <returns>A <see cref="SOSUpgradeConfiguration" /> that represents the given <paramref name="from" /> SOS upgrade into ACRES data
    ''' associated to the given <paramref name="forSOS" />.</returns>
    ''' <remarks>This will not verify that all upgrades and the like set by <paramref name="from" /> are within limits, so a check on the domain
    ''' algorithm must be done after that to ensure constraints are obeyed.</remarks>
    Protected Function BuildSOSUpgradeConfig(from As RENDAVAN.SOSUpgradeMap, forSOS As SystemOfSystems) As SOSUpgradeConfiguration
        ' Every option, suboption, echelon and model name is looked up with throwing enabled,
        ' so a name not present in forSOS aborts the whole translation.
        Dim retVal As New SOSUpgradeConfiguration(forSOS)
        For Each oum As RENDAVAN.OptionUpgradeMap In from.OptionUpgradeMaps
            Dim opt As SOSTechnologyOption = FindEntityByName(Of SOSTechnologyOption)(forSOS.SelectedTechnologyOptions, oum.Option, True)
            Dim upMap As New DateRangeMap(Of SOSTechnologySuboption)(oum.SuboptionChoices.Count, True)
            For Each sc As RENDAVAN.SuboptionChoice In oum.SuboptionChoices.Values
                Dim subopt As SOSTechnologySuboption = FindEntityByName(Of SOSTechnologySuboption)(opt.SOSSuboptions, sc.Suboption, True)
                upMap.Add(New DateRange(sc.DateRange), subopt)
            Next
            retVal.AddUpgrade(opt, upMap)
        Next
        For Each eum In from.EchelonUpgradeMaps
            Dim ech As EchelonResponseSet = BuildEchelonResponseSet(eum, forSOS)
            ' Keyed by the echelon that was found, so two maps naming the same echelon leave
            ' only the last one.
            retVal.EchelonResponse(ech.Echelon) = ech
        Next
        For Each mum In from.ModelUpgradeMaps
            ' BuildModelUpgradeConfig reads retVal.SharedUpgrades, so this loop stays after
            ' the option loop above.
            Dim muc As ModelUpgradeConfiguration = BuildModelUpgradeConfig(mum, retVal)
            retVal(muc.Model) = muc
        Next

        ' Injected plans are remembered against the configuration built from them.
        ' GetUpgradeMap can then hand back the original DI object instead of rebuilding one.
        If from.IsAnInjection Then
            Dim taken As Boolean = False
            Try
                ' The taken flag makes Finally release the lock only if Enter actually
                ' acquired it.
                _imLock.Enter(taken)
                _injectionMap.Add(retVal, from)
            Finally
                If taken Then _imLock.Exit()
            End Try
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Translates the given <paramref name="from" /> DI object into the corresponding <see cref="EchelonResponseSet" /> in ACRES in the given
    ''' <see cref="SystemOfSystems" /> <paramref name="forSOS" />.
    ''' </summary>
    ''' <param name="from">The <see cref="EchelonUpgradeMap" /> representing the <see cref="Echelon" /> and responses to express.</param>
    ''' <param name="forSOS">The <see cref="SystemOfSystems" /> that contains the appropriate responses.</param>
    ''' <returns>An <see cref="EchelonResponseSet" /> representing the given <see cref="Echelon" />'s data that includes the desired responses.</returns>
    Protected Function BuildEchelonResponseSet(from As RENDAVAN.EchelonUpgradeMap, forSOS As SystemOfSystems) As EchelonResponseSet
        ' Only the echelon is carried over. The EchelonResponseSet starts from the echelon
        ' alone.
        Dim ech As Echelon = FindEchelonByPath(forSOS, from.Echelon, True)
        Return New EchelonResponseSet(ech)
    End Function

    ''' <summary>
    ''' Translates the given <paramref name="from"/> DI object into it's corresponding <see cref="ModelUpgradeConfiguration" /> in ACRES
    ''' using the given <paramref name="sosConfig"/> as the parent <see cref="SOSUpgradeConfiguration" />.
    ''' </summary>
    ''' <param name="from">The <see cref="ModelUpgradeMap" /> to use to initialize the new <see cref="ModelUpgradeConfiguration" />.</param>
    ''' <param name="sosConfig">The <see cref="SOSUpgradeConfiguration" /> containing the <see cref="ModelUpgradeConfiguration" /></param>
    ''' <returns>A <see cref="ModelUpgradeConfiguration" /> that represents the given <paramref name="from" /> model configuration data.</returns>
    ''' <remarks>This will not check that the given <paramref name="from" /> DI object is defensible in the current state of the system, so these
    ''' checks must be made on the returned <see cref="ModelUpgradeConfiguration" />.</remarks>
    Protected Function BuildModelUpgradeConfig(from As RENDAVAN.ModelUpgradeMap, sosConfig As SOSUpgradeConfiguration) As ModelUpgradeConfiguration
        ' Models are matched by their type-and-ID text in the "{0} - {1}" format.
        Dim m As Model = FindEntityByTypeAndName(Of Model)(sosConfig.SystemOfSystems.Models, from.Model, "{0} - {1}", True)
        Dim shConfig As SharedUpgradeConfiguration = sosConfig.SharedUpgrades
        Dim retVal As New ModelUpgradeConfiguration(m, shConfig)
        For Each oum As RENDAVAN.OptionUpgradeMap In from.OptionUpgradeMaps
            Dim opt As ModelTechnologyOption = FindEntityByName(Of ModelTechnologyOption)(m.SelectedLocalTechnologyOptions, oum.Option, True)
            Dim upMap As New DateRangeMap(Of ModelTechnologySuboption)(oum.SuboptionChoices.Count, True)
            For Each sc As RENDAVAN.SuboptionChoice In oum.SuboptionChoices.Values
                Dim subopt As ModelTechnologySuboption = FindEntityByName(Of ModelTechnologySuboption)(opt.ModelSuboptions, sc.Suboption, True)
                upMap.Add(New DateRange(sc.DateRange), subopt)
            Next
            retVal.AddUpgrade(opt, upMap)
        Next
        ' Shared options are not read from the DI map. Their schedule is copied from the SOS
        ' shared configuration, with each SOS suboption swapped for the model's matching
        ' shared suboption.
        For Each sopt As SharedModelTechnologyOption In m.SelectedSharedTechnologyOptions
            Dim subMap As IReadOnlyDateRangeMap(Of SOSTechnologySuboption) = shConfig.GetUpgradeMap(sopt.Parent)
            Dim upMap As New DateRangeMap(Of ModelTechnologySuboption)(subMap.Count, True)
            For Each slope In subMap
                upMap.AddLastNoConflict(slope.Key, m.GetSharedTechnologySuboption(slope.Value), False)
            Next
            retVal.AddUpgrade(sopt, upMap)
        Next
        Return retVal
    End Function

#End Region '/DI Object Translation Functions

#Region "ACRES Object Translation Functions"

    ''' <summary>
    ''' Translates the given ACRES <paramref name="responses" /> to an equivalent DI <see cref="RENDAVAN.SOSUpgradeMap" />.
    ''' </summary>
    ''' <param name="responses">All responses that are constant for all evaluations.</param>
    ''' <param name="upgConfig">The <see cref="SOSUpgradeConfiguration" /> to translate.</param>
    ''' <param name="evalNum">The number of the evaluation to be performed.</param>
    ''' <returns>A <see cref="RENDAVAN.SOSUpgradeMap" /> that represents the given <paramref name="upgConfig" /> and
    ''' <paramref name="responses" />.</returns>
    Private Function GetUpgradeMap(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)), upgConfig As SOSUpgradeConfiguration, evalNum As Integer) As RENDAVAN.SOSUpgradeMap
        Dim upgMap As RENDAVAN.SOSUpgradeMap = Nothing
        Dim found As Boolean = False
        Dim taken As Boolean = False
        Try
            _imLock.Enter(taken)
            ' The lookup uses the configuration object itself as the key. Only configurations
            ' that BuildSOSUpgradeConfig built from an injection are found.
            found = _injectionMap.TryGetValue(upgConfig, upgMap)
        Finally
            If taken Then _imLock.Exit()
        End Try

        If found Then '/an injection
            Dim dIUpgMap As SOSUpgradeMap = TryCast(upgMap, SOSUpgradeMap)
            ' The same injected object is returned on every call and its evaluation number is
            ' overwritten each time. Only the most recent number remains on it.
            If dIUpgMap IsNot Nothing Then dIUpgMap.EvaluationNumber = evalNum
            Return upgMap
        Else
            Return BuildUpgradeMap(responses, upgConfig, evalNum)
        End If
    End Function

    ''' <summary>
    ''' Translates the given ACRES <paramref name="responses" /> and <paramref name="upgConfig" /> into an equivalent DI <see cref="SOSUpgradeMap" />.
    ''' </summary>
    ''' <param name="responses">All responses that are constant for all evaluations.</param>
    ''' <param name="upgConfig">The <see cref="SOSUpgradeConfiguration" /> to translate.</param>
    ''' <param name="evalNum">The number of the evaluation to be performed.</param>
    ''' <returns>A <see cref="SOSUpgradeMap" /> that represents the given <paramref name="upgConfig" /> and 
    ''' <paramref name="responses" />.</returns>
    Private Function BuildUpgradeMap(responses As IReadOnlyDictionary(Of IUniquelyIdentified, IReadOnlyDictionary(Of String, ResponseFunction)), upgConfig As SOSUpgradeConfiguration, evalNum As Integer) As SOSUpgradeMap
        Dim upgMap As IReadOnlyDictionary(Of SOSTechnologyOption, IReadOnlyDateRangeMap(Of SOSTechnologySuboption)) = upgConfig.GetUpgradeMaps()
        Dim sos As SystemOfSystems = upgConfig.SystemOfSystems
        Dim uuId As String = sos.GetTypeAndIDString("{0} - {1}")
        Dim ups As RENDAVAN.KeyedCollection(Of String, RENDAVAN.OptionUpgradeMap) = Nothing
        ' With no SOS upgrades, ups stays Nothing. The loop then runs zero times and Nothing
        ' is passed on.
        If upgMap.Count > 0 Then ups = New OptUpgKeyedCol()
        ' A single time interval uses a one-entry dictionary. Otherwise entries are kept
        ' sorted by date pair.
        Dim singleTF As Boolean = sos.NumTimeIntervals = 1
        Dim dateRanges As IReadOnlySortedIndexSet(Of DateRange) = sos.EnumerateTimeframeRanges()
        For Each up In upgMap
            Dim subMap As IDictionary(Of RENDAVAN.DatePair, RENDAVAN.SuboptionChoice) = Nothing
            If singleTF Then
                subMap = New RENDAVAN.SingleItemDatePairDictionary(Of RENDAVAN.SuboptionChoice)()
            Else
                subMap = New Common.Collections.SortedList(Of RENDAVAN.DatePair, RENDAVAN.SuboptionChoice)(up.Value.Count, RENDAVAN.DatePair.Comparer.INSTANCE)
            End If
            ' One choice is written per timeframe range, even where the suboption does not
            ' change. For example, 3 intervals give 3 SuboptionChoice entries for each option.
            For Each dr In dateRanges
                Dim dp As New RENDAVAN.DatePair(dr.Lower, dr.Upper)
                Dim curOpt As SOSTechnologySuboption = up.Value(dr)
                subMap.Add(dp, New SuboptionChoice(curOpt.StringID, dp))
            Next
            ups.Add(New OptionUpgradeMap(up.Key.StringID, up.Key.BaselineSuboption.StringID, subMap))
        Next
        Dim respCol As RENDAVAN.KeyedCollection(Of String, RENDAVAN.RequestedResponse) = GetDesiredResponses(responses, sos)
        Dim modCfgs As IReadOnlyDictionary(Of Model, ModelUpgradeConfiguration) = upgConfig.ModelUpgradeConfigs
        ' Nothing rather than an empty collection when there are no model configurations; the
        ' loop then does not run.
        Dim modCfgCol As ModUpgKeyedCol = If(modCfgs.Count > 0, New ModUpgKeyedCol(), Nothing)
        For Each mc In modCfgs.Values
            modCfgCol.Add(CreateModelMap(mc, responses))
        Next
        Dim echResps As IReadOnlyDictionary(Of Echelon, EchelonResponseSet) = upgConfig.EchelonResponses
        ' Nothing rather than an empty collection when there are no echelon responses; the
        ' loop then does not run.
        Dim echMapCol As EchUpgKeyedCol = If(echResps.Count > 0, New EchUpgKeyedCol(), Nothing)
        For Each echMap In echResps.Values
            echMapCol.Add(CreateEchelonMap(echMap, responses))
        Next
        Return New SOSUpgradeMap(uuId, GetTimeframeInfo(sos), ups, respCol, modCfgCol, echMapCol, evalNum)
    End Function

#Region "ACRES-to-DI helper functions"

    ''' <summary>
    ''' Finds an <see cref="Echelon" /> in the given <see cref="SystemOfSystems" /> by its path.
    ''' </summary>
    ''' <param name="inSOS">The <see cref="SystemOfSystems" /> in which to find <paramref name="byPath" />.</param>
    ''' <param name="byPath">The <see cref="Echelon.FullPath" /> to find.</param>
    ''' <param name="throwIfNotFound">A flag indicating whether an exception should be thrown if the given echelon
    ''' cannot be found.</param>
    ''' <returns>An <see cref="Echelon" /> with the given <paramref name="byPath" />.</returns>
    ''' <remarks><paramref name="throwIfNotFound" /> is provided since many calls may check whether an echelon is present or not; in such
    ''' calls, we do not want to raise an exception.  However, by default, an <see cref="ApplicationError" /> exception will be thrown if the
    ''' given echelon is not found.</remarks>
    Private Function FindEchelonByPath(inSOS As SystemOfSystems, byPath As String, Optional throwIfNotFound As Boolean = True) As Echelon
        ' With throwIfNotFound False, a missing echelon returns Nothing instead of throwing.
        Dim retVal As Echelon = FindEchelonByPath(inSOS.Subechelons, byPath)
        If retVal Is Nothing AndAlso throwIfNotFound Then _
            Throw New ApplicationError("Unable to find echelon with path " & byPath & " in " & inSOS.GetTypeAndIDString() & ".")
        Return retVal
    End Function

    ''' <summary>
    ''' Finds an <see cref="Echelon" /> with the given <paramref name="byPath" /> in the given <paramref name="inEch" />.
    ''' </summary>
    ''' <param name="inEch">The <see cref="Echelon" /> to search.</param>
    ''' <param name="byPath">The <see cref="Echelon.FullPath" /> to find.</param>
    ''' <returns>The <see cref="Echelon" />; or <see langword="Nothing" /> if none were found.</returns>
    Private Function FindEchelonByPath(inEch As Echelon, byPath As String) As Echelon
        ' The echelon itself is checked first, then its subechelons.
        If inEch.FullPath = byPath Then Return inEch
        Return FindEchelonByPath(inEch.Subechelons, byPath)
    End Function

    ''' <summary>
    ''' Finds an <see cref="Echelon" /> with the given <paramref name="byPath" /> in the given <paramref name="inCol" />.
    ''' </summary>
    ''' <param name="inCol">The <see cref="IEnumerable(Of Echelon)" /> to search.</param>
    ''' <param name="byPath">The <see cref="Echelon.FullPath" /> to find.</param>
    ''' <returns>The <see cref="Echelon" />; or <see langword="Nothing" /> if none were found.</returns>
    Private Function FindEchelonByPath(inCol As IEnumerable(Of Echelon), byPath As String) As Echelon
        For Each e As Echelon In inCol
            Dim found As Echelon = FindEchelonByPath(e, byPath)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

#End Region '/ACRES-to-DI helper functions

#End Region '/ACRES Object Translation Functions

End Class
