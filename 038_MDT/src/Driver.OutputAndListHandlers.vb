' Handles the output side of a Driver and the upkeep of the entities it owns. LoadOutput reads
' load tiers, solver run infos and result view managers from an archive node. It warns about input
' mismatches and duplicates, and gives any orphaned run info its own view manager. SaveOutputData
' writes the same three kinds back, limited to the view managers queued in _output2Save. Other
' members pass reference resolution, verification and specification-cache work down to the site,
' solvers, settings, specification lists, run infos and view managers. The rest keep clones as
' last-serialized snapshots, turn list changes into property-change and undoable events, and
' reject specifications whose names already exist.
Imports C = MDT.Constants
Imports OM = MDT.OpenDSSMath

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

Imports TMODefaults = TMO.Defaults
Imports ModDefaults = MDT.Defaults

Imports UI = Common.UI

Partial Public NotInheritable Class Driver
    Inherits Entity

#Region "Serialize Output"
    ' Destined for a partial class implementation of output serialization
    ''' <summary>Loads the output portion of the file into the current Driver</summary>
    Public Function LoadOutput(
                              from As IInputArchiveNode,
                              asAppVersion As Version,
                              Optional errLog As Log = Nothing
                                                        ) As Log

        'Parameter validation
        ValidateLog(errLog)

        'Read LoadTiers
        Dim loadedLoadTiers As New List(Of LoadTier)(4)
        ' Load tiers come first. A tier already in myLoadTiers is skipped silently, while the run
        ' infos and view managers below log a warning when they are skipped.
        Common.Entities.UtilFuncs.DeserializeEntities("OUTPUT", from, errLog, loadedLoadTiers, False)
        For Each ltr As LoadTier In loadedLoadTiers
            If Not myLoadTiers.Contains(ltr) Then
                myLoadTiers.Add(ltr)
            End If
        Next

        'Read SolverRunInfos
        Dim runInfoNodes = from.ChildrenOfType(GetType(SolverRunInfo), False)

        ' Events on myRunInfos stay suspended for the whole loop and are resumed after it, so any
        ' early exit added to this loop must still reach the resume call.
        myRunInfos.SuspendEvents()
        For Each runInfoNode In runInfoNodes
            'Load solver run info and add to myRunInfos if not already present
            Dim rio = runInfoNode.Deserialize(Of SolverRunInfo)("OUTPUT", errLog)
            ' Deserialize returns a pair, and First is the SolverRunInfo itself.
            Dim ri = rio.First

            'Check agreement between input file and output file.  Start by getting
            'relevant data.
            Dim inp_SOS = ri.SystemOfSystems
            ' This solver container is marked canceled before the duplicate check below, so a run
            ' info that is rejected as a duplicate still has its solver canceled.
            Dim sc = ri.Solver 'Solver container
            sc.SetCanceled()

            'If sites (not microgrids) - compare GUID ids and report differences; a run's site is
            'the analysis copy GetCurrentRunInfo makes (its technology options and dependencies
            'loaded from the components), so the current site is compared in that form
            If inp_SOS.GetType() Is GetType(Site) AndAlso
                   Not inp_SOS.NonGUIDEquals(GetCurrentRunInfo(AnalysisTypeEnum.ISLANDED).SystemOfSystems) Then

                ' A mismatch only logs a warning. The run info is still added below, so results
                ' built from different input stay viewable.
                errLog.AddEntry(
                          LogCategories.Warning,
                          "The input associated with the results of """ & sc.StringID &
                              """ does not exactly match the current input.  The results can " &
                              "still be viewed but you should be aware that they may or may " &
                              "not agree with results obtained using the current input " &
                              "depending on the nature of the differences.",
                          Nothing
                                        )
            End If

            'If microgrids - compare GUID ids and report differences
            If inp_SOS.GetType() IsNot GetType(Site) Then
                ' For anything other than a Site, the comparison is between the run's microgrid
                ' sizing site and the current myMSC site. It is skipped when the run carries no
                ' site.
                Dim msc = ri.MicrogridSizingCapability
                If msc.Site IsNot Nothing AndAlso
                       Not msc.Site.NonGUIDEquals(Me.myMSC.Site) Then

                    errLog.AddEntry(
                              LogCategories.Warning,
                              "The input associated with the results of """ & sc.StringID &
                                  """ does not exactly match the current input.  The results " &
                                  "can still be viewed but you should be aware that they may " &
                                  "or may not agree with results obtained using the current " &
                                  "input depending on the nature of the differences.",
                              Nothing
                                            )
                End If
            End If

            'Check to make sure the result is not already present
            If myRunInfos.Contains(ri) Then
                ' A duplicate is dropped without being added, but the loop carries on with the
                ' next node, so one bad entry does not stop the rest of the load.
                errLog.AddEntry(
                          LogCategories.Warning,
                          "The result set of """ & sc.StringID & """ exactly matches by " &
                              "GUID an existing result set.  While this does not strictly " &
                              "guarantee that they are the exact same results, it is " &
                              "almost certain.  The result is that the new result set cannot " &
                              "be loaded.",
                          Nothing
                                       )
            Else
                ' Run infos must be in myRunInfos before the view managers are read, because each
                ' manager resolves its references to run infos right after it is deserialized.
                myRunInfos.Add(ri)
            End If
        Next
        myRunInfos.ResumeEvents()

        'Read ResultViewManagers
        Dim viewerNodes = from.ChildrenOfType(GetType(ResultViewManager), False)
        ' Each view manager is resolved before the Contains check, so the Contains check sees a
        ' manager whose references are already resolved.
        For Each viewerNode In viewerNodes
            Dim vmLogPair = viewerNode.Deserialize(Of ResultViewManager)("OUTPUT", errLog)

            'Resolve references to SRIs in the view manager
            vmLogPair.First.ResolveAllReferences()

            'Add the result viewer manager if not already present
            If myViewManagers.Contains(vmLogPair.First) Then
                ' A duplicate manager is logged and not added. The run infos it referenced are
                ' still caught by the orphan pass below if no other manager holds them.
                errLog.AddEntry(
                          LogCategories.Warning,
                          "The result view manager """ & vmLogPair.First.StringID &
                              """ exactly matches by GUID an existing result view manager.  " &
                              "While this does not strictly guarantee that they are the " &
                              "exact same view managers, it is almost certain.  The result is " &
                              "that the new view manager cannot be loaded.",
                          Nothing
                                       )
            Else
                ' Adding here fires myViewManagers_AddedItem, which raises the ViewManagers
                ' property change and the undoable AddedResultViewer event.
                myViewManagers.Add(vmLogPair.First)
            End If
        Next

        'Each SRI must belong to at least one view manager.  Any SRI that doesn't belong
        'to one gets a new view manager of its own.
        For Each sri In myRunInfos
            ' This is a linear scan of every manager for each run info. For example, with 3 run
            ' infos where the loaded managers reference only 2, the third gets one new manager and
            ' one warning.
            Dim foundIt As Boolean = False
            For Each vm In myViewManagers
                If vm.SolverRunInfos.Contains(sri) Then
                    foundIt = True
                    Exit For
                End If
            Next

            If foundIt = False Then
                ' The new manager holds just this one run info, so after the loop every entry of
                ' myRunInfos belongs to at least one manager.
                Dim vm As New ResultViewManager
                vm.SolverRunInfos.Add(sri)
                myViewManagers.Add(vm)
                errLog.AddEntry(
                          LogCategories.Warning,
                          "The solver run information object """ & sri.StringID &
                              """ was not assigned to a result view manager.  Therefore, " &
                              "one has been created for it.",
                          Nothing
                               )
            End If
        Next

        ' Callers get back the same log that all warnings above were added to.
        Return errLog
    End Function

    ''' <summary>Saves the output portion of the current Driver into the given node</summary>
    Public Function SaveOutputData(
                                  into As IOutputArchiveNode,
                                  asAppVersion As Version,
                                  Optional errLog As Log = Nothing
                                                            ) As Log

        'Parameter validation
        ValidateLog(errLog)

        ' An empty queue only logs an error and the save carries on, so base data and load tiers
        ' are still written, with no run infos or view managers.
        If _output2Save.Count = 0 Then
            errLog.AddEntry(
                      LogCategories.Error,
                      "A request was received to save output data but none has been specified for saving.",
                      Nothing
                           )
        End If

        ' Base entity data is written first, then load tiers, then run infos, then managers. That
        ' matches LoadOutput, which needs run infos loaded before managers resolve against them.
        MyBase.Serialize("OUTPUT", into, asAppVersion, errLog)

        'Write LoadTiers
        Common.Entities.UtilFuncs.SerializeEntities(into, myLoadTiers, "OUTPUT", errLog)

        'Write each SolverRunInfo used by the view managers to save, only once each
        Dim savedRunInfos As New Common.Databinding.UIDHashSet(Of SolverRunInfo)(myRunInfos.Count)
        ' Only run infos referenced by queued managers are written, not all of myRunInfos. The UID
        ' set writes each one once, so two managers sharing one run info produce a single node.
        For Each vm As ResultViewManager In _output2Save
            For Each sri As SolverRunInfo In vm.SolverRunInfos
                If Not savedRunInfos.Contains(sri) Then
                    ' Each child node is keyed by the object's runtime type and its GUID string,
                    ' the same type that LoadOutput filters on with ChildrenOfType.
                    Dim sriNode = into.AddEmptyChildNode(sri.GetType(), sri.GUID.ToString())
                    sri.Serialize("OUTPUT", sriNode, asAppVersion, errLog)
                    savedRunInfos.Add(sri)
                End If
            Next
        Next

        'Write the view managers
        For Each vm As ResultViewManager In _output2Save
            ' Managers are written after every run info they reference, and each gets its own node
            ' keyed by type and GUID.
            Dim vmNode = into.AddEmptyChildNode(vm.GetType(), vm.GUID.ToString())
            vm.Serialize("OUTPUT", vmNode, asAppVersion, errLog)
        Next

        Return errLog
    End Function
#End Region

#Region "References"
    ''' <summary>
    ''' Resolves references down the ownership tree: base data, then each optional single object
    ''' when present, then the specification lists, then run infos, then view managers.
    ''' </summary>
    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        If mySite IsNot Nothing Then
            mySite.ResolveAllReferences()
        End If
        If mySolver IsNot Nothing Then
            mySolver.ResolveAllReferences()
        End If
        If myParamStudySolver IsNot Nothing Then
            myParamStudySolver.ResolveAllReferences()
        End If
        If myPRMSettings IsNot Nothing Then
            myPRMSettings.ResolveAllReferences()
        End If
        If myMSC IsNot Nothing Then
            myMSC.ResolveAllReferences()
        End If

        ' One shared helper runs resolution over the fifteen specification lists listed here.
        Common.Entities.UtilFuncs.ResolveAllReferences(
            New IEnumerable(Of IEntity)() {
                myLineSpecs, mySwitchSpecs, myDGenSpecs, myDTankSpecs, myNGGenSpecs,
                mySGenSpecs, myWGenSpecs, myHGenSpecs, myBatSpecs, myUPSSpecs,
                myTransSpecs, myLoadTiers, myWtrPumpSpecs, myWtrTankSpecs, myWtrValveSpecs
            }
                                                      )

        ' Run infos are resolved before view managers, the same order LoadOutput relies on.
        For Each ri As SolverRunInfo In myRunInfos
            ri.ResolveAllReferences()
        Next

        For Each vm As ResultViewManager In myViewManagers
            vm.ResolveAllReferences()
        Next
    End Sub

    ''' <summary>
    ''' Walks the same tree as ResolveAllReferences, collecting problems into one log. The log
    ''' returned by the base call is the one every later call appends to.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If mySite IsNot Nothing Then
            mySite.VerifyAllReferencesResolved(errLog)
        End If
        If mySolver IsNot Nothing Then
            mySolver.VerifyAllReferencesResolved(errLog)
        End If
        If myParamStudySolver IsNot Nothing Then
            myParamStudySolver.VerifyAllReferencesResolved(errLog)
        End If
        If myPRMSettings IsNot Nothing Then
            myPRMSettings.VerifyAllReferencesResolved(errLog)
        End If
        If myMSC IsNot Nothing Then
            myMSC.VerifyAllReferencesResolved(errLog)
        End If

        ' The list set here must stay the same as in ResolveAllReferences so that verification
        ' checks what resolution handled.
        Common.Entities.UtilFuncs.VerifyAllReferencesResolved(
            errLog,
            New IEnumerable(Of IEntity)() {
                myLineSpecs, mySwitchSpecs, myDGenSpecs, myDTankSpecs, myNGGenSpecs,
                mySGenSpecs, myWGenSpecs, myHGenSpecs, myBatSpecs, myUPSSpecs,
                myTransSpecs, myLoadTiers, myWtrPumpSpecs, myWtrTankSpecs, myWtrValveSpecs
            }
                                                             )

        ' The return values of these calls are discarded, so each one must record its findings in
        ' the log it is given.
        For Each ri As SolverRunInfo In myRunInfos
            ri.VerifyAllReferencesResolved(errLog)
        Next

        For Each vm As ResultViewManager In myViewManagers
            vm.VerifyAllReferencesResolved(errLog)
        Next

        Return errLog
    End Function
#End Region

#Region "Specification Caches"
    ''' <summary>
    ''' Clears specification caches on the site and on every run info. The site is called without a
    ''' Nothing check, so a site must be set.
    ''' </summary>
    Public Sub ClearStoreSpecificationCaches()
        mySite.ClearStoreSpecificationCaches()
        For Each ri As SolverRunInfo In myRunInfos
            ri.ClearStoreSpecificationCaches()
        Next
    End Sub

    ''' <summary>
    ''' Collects unresolved specifications from the site and all run infos, starting from a list
    ''' with room for 24 entries.
    ''' </summary>
    Public Function GatherUnresolvedSpecifications() As IEnumerable(Of UnresolvedSpecInfo)
        Dim unresolved As New List(Of UnresolvedSpecInfo)(24)
        mySite.GatherUnresolvedSpecifications(unresolved)

        For Each ri As SolverRunInfo In myRunInfos
            ri.GatherUnresolvedSpecifications(unresolved)
        Next

        'Remove duplicates
        Dim uniqueUnresolved As New HashSet(Of UnresolvedSpecInfo)(unresolved.Count)
        For Each usi As UnresolvedSpecInfo In unresolved
            uniqueUnresolved.Add(usi)
        Next

        Return uniqueUnresolved
    End Function
#End Region

#Region "Last Serialized"
    ''' <summary>
    ''' Stores a clone of the site as the last-serialized snapshot. References are resolved in the
    ''' clone before its ID maps are cleared, and that order is kept for every snapshot below.
    ''' </summary>
    Protected Sub ResetLastSerializedSite(toSite As Site)
        _lastSerializedSite = DirectCast(toSite.Clone(True), Site)
        _lastSerializedSite.ResolveAllReferences()
        _lastSerializedSite.ClearIDMaps()
    End Sub

    ''' <summary>
    ''' Snapshots the PRM settings with the same clone, resolve and clear-maps sequence as the site.
    ''' </summary>
    Protected Sub ResetLastSerializedPRM(toPRMSets As PRMSettings)
        _lastSerializedPRM = DirectCast(toPRMSets.Clone(True), PRMSettings)
        _lastSerializedPRM.ResolveAllReferences()
        _lastSerializedPRM.ClearIDMaps()
    End Sub

    ''' <summary>
    ''' Snapshots the microgrid sizing capability and its solver together. Both arguments are used
    ''' without a Nothing check, so both must be supplied.
    ''' </summary>
    Protected Sub ResetLastSerializedMSC(toMSC As MicrogridSizingCapability, toMSCSolver As MicrogridSizingSolver)
        _lastSerializedMSC = DirectCast(toMSC.Clone(True), MicrogridSizingCapability)
        _lastSerializedMSC.ResolveAllReferences()
        _lastSerializedMSC.ClearIDMaps()

        _lastSerializedMSCSolver = DirectCast(toMSCSolver.Clone(True), MicrogridSizingSolver)
        _lastSerializedMSCSolver.ResolveAllReferences()
        _lastSerializedMSCSolver.ClearIDMaps()
    End Sub

    Protected Sub ResetLastSerializedWNTR(toWNTRSets As WNTRSettings)
    End Sub

    ''' <summary>
    ''' Passing Nothing clears the parameter-study snapshot. Otherwise the clone must be a
    ''' ParameterStudySolver, or DirectCast throws.
    ''' </summary>
    Protected Sub ResetLastSerializedParamStudy(toPSSolver As DRANONO.SolverInterface)
        If toPSSolver Is Nothing Then
            _lastSerializedParamStudySolver = Nothing
            Return
        End If

        ' The clone is cast to ParameterStudySolver even though the parameter type is
        ' SolverInterface.
        _lastSerializedParamStudySolver = DirectCast(toPSSolver.Clone(True), ParameterStudySolver)
        _lastSerializedParamStudySolver.ResolveAllReferences()
        _lastSerializedParamStudySolver.ClearIDMaps()
    End Sub

    ''' <summary>
    ''' Passing Nothing clears the solver snapshot. Otherwise the clone is kept as a
    ''' SolverInterface.
    ''' </summary>
    Protected Sub ResetLastSerializedSolver(toSolver As DRANONO.SolverInterface)
        If toSolver Is Nothing Then
            _lastSerializedSolver = Nothing
            Return
        End If

        _lastSerializedSolver = DirectCast(toSolver.Clone(True), DRANONO.SolverInterface)
        _lastSerializedSolver.ResolveAllReferences()
        _lastSerializedSolver.ClearIDMaps()
    End Sub
#End Region

#Region "Result List Handlers"
    ''' <summary>
    ''' Runs for every addition to myRunInfos. It always raises the property change, but raises
    ''' AddedRunInfo only when the helper builds an undo pack.
    ''' </summary>
    Private Sub myRunInfos_AddedItem(sender As Object, args As ModifiedListEventArgs(Of SolverRunInfo)) Handles myRunInfos.AddedItem
        RaisePropertyChanged("SolverRunInfos")
        Dim undoPack As Common.Undoing.IUndoPack =
            Common.Entities.UtilFuncs.CreateUndoableListInsert(Of SolverRunInfo)(myRunInfos, AddedRunInfoEvent, args, Me, "")
        ' When no undo pack is created, AddedRunInfo subscribers are not told of the addition,
        ' although the property change has already fired.
        If undoPack IsNot Nothing Then
            RaiseEvent AddedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' Removal uses the checked undo helper. RemovedRunInfo is raised only when that helper returns
    ''' a pack.
    ''' </summary>
    Private Sub myRunInfos_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of SolverRunInfo)) Handles myRunInfos.RemovedItem
        RaisePropertyChanged("SolverRunInfos")
        Dim undoPack As Common.Undoing.IUndoPack =
            Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of SolverRunInfo)(myRunInfos, RemovedRunInfoEvent, args, Me, "")
        If undoPack IsNot Nothing Then
            RaiseEvent RemovedRunInfo(Me, New ModifiedListWithUndoEventArgs(Of SolverRunInfo)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' The same pattern as the run-info handler: a ViewManagers property change, then
    ''' AddedResultViewer only if an undo pack is produced.
    ''' </summary>
    Private Sub myViewManagers_AddedItem(sender As Object, args As ModifiedListEventArgs(Of ResultViewManager)) Handles myViewManagers.AddedItem
        RaisePropertyChanged("ViewManagers")
        Dim undoPack As Common.Undoing.IUndoPack =
            Common.Entities.UtilFuncs.CreateUndoableListInsert(Of ResultViewManager)(myViewManagers, AddedResultViewerEvent, args, Me, "")
        If undoPack IsNot Nothing Then
            RaiseEvent AddedResultViewer(Me, New ModifiedListWithUndoEventArgs(Of ResultViewManager)(args, undoPack))
        End If
    End Sub

    ''' <summary>
    ''' Removal of a view manager goes through the checked helper, and RemovedResultViewer is raised
    ''' only with a non-Nothing pack.
    ''' </summary>
    Private Sub myViewManagers_RemovedItem(sender As Object, args As ModifiedListEventArgs(Of ResultViewManager)) Handles myViewManagers.RemovedItem
        RaisePropertyChanged("ViewManagers")
        Dim undoPack As Common.Undoing.IUndoPack =
            Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Of ResultViewManager)(myViewManagers, RemovedResultViewerEvent, args, Me, "")
        If undoPack IsNot Nothing Then
            RaiseEvent RemovedResultViewer(Me, New ModifiedListWithUndoEventArgs(Of ResultViewManager)(args, undoPack))
        End If
    End Sub
#End Region

#Region "Specification List Handlers"
    ''' <summary>
    ''' Before a load tier is added, the add is cancelled with an error if its StringID is already
    ''' used in myLoadTiers. The message names the item's type with each word capitalized.
    ''' </summary>
    Private Sub me_AddingLoadTier(sender As Driver, args As ModifyingListEventArgs(Of LoadTier))
        If Not CheckIDUniqueness(Of LoadTier)(args.Item.StringID, myLoadTiers) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master list.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Once a tier is added, its renames are watched through ChangingStringID. The removal handler
    ''' detaches the same delegate, so the two must stay paired.
    ''' </summary>
    Private Sub me_AddedLoadTier(sender As Object, args As ModifiedListWithUndoEventArgs(Of LoadTier))
        AddHandler args.Item.ChangingStringID, AddressOf loadTier_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaching on removal stops removed tiers from still triggering the rename handler.
    ''' </summary>
    Private Sub me_RemovedLoadTier(sender As Object, args As ModifiedListWithUndoEventArgs(Of LoadTier))
        RemoveHandler args.Item.ChangingStringID, AddressOf loadTier_ChangingStringID
    End Sub

    ''' <summary>
    ''' Cancels a line specification whose StringID already exists in myLineSpecs, leaving the list
    ''' unchanged and returning the error through the args.
    ''' </summary>
    Private Sub me_AddingLineSpecification(sender As Driver, args As ModifyingListEventArgs(Of LineSpec))
        If Not CheckIDUniqueness(Of LineSpec)(args.Item.StringID, myLineSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Watches renames of each added line specification so the rename handler sees them.
    ''' </summary>
    Private Sub me_AddedLineSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of LineSpec))
        AddHandler args.Item.ChangingStringID, AddressOf lineSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Unhooks the rename handler when a line specification leaves the list.
    ''' </summary>
    Private Sub me_RemovedLineSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of LineSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf lineSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Rejects a switch specification whose StringID already exists in mySwitchSpecs.
    ''' </summary>
    Private Sub me_AddingSwitchSpecification(sender As Driver, args As ModifyingListEventArgs(Of SwitchSpec))
        If Not CheckIDUniqueness(Of SwitchSpec)(args.Item.StringID, mySwitchSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Attaches switchSpec_ChangingStringID to each added switch specification.
    ''' </summary>
    Private Sub me_AddedSwitchSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of SwitchSpec))
        AddHandler args.Item.ChangingStringID, AddressOf switchSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaches the same switch rename handler that the added handler attached.
    ''' </summary>
    Private Sub me_RemovedSwitchSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of SwitchSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf switchSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Rejects a diesel generator specification whose StringID already exists in myDGenSpecs.
    ''' </summary>
    Private Sub me_AddingDieselGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of DieselGeneratorSpec))
        If Not CheckIDUniqueness(Of DieselGeneratorSpec)(args.Item.StringID, myDGenSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Watches renames of each added diesel generator specification.
    ''' </summary>
    Private Sub me_AddedDieselGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
        AddHandler args.Item.ChangingStringID, AddressOf dGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Unhooks the diesel generator rename handler on removal.
    ''' </summary>
    Private Sub me_RemovedDieselGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselGeneratorSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf dGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Rejects a diesel tank specification whose StringID already exists in myDTankSpecs.
    ''' </summary>
    Private Sub me_AddingDieselTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of DieselTankSpec))
        If Not CheckIDUniqueness(Of DieselTankSpec)(args.Item.StringID, myDTankSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Attaches dTankSpec_ChangingStringID when a diesel tank specification is added.
    ''' </summary>
    Private Sub me_AddedDieselTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselTankSpec))
        AddHandler args.Item.ChangingStringID, AddressOf dTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaches the diesel tank rename handler on removal.
    ''' </summary>
    Private Sub me_RemovedDieselTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of DieselTankSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf dTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Rejects a propane tank specification whose StringID already exists in myPTankSpecs.
    ''' </summary>
    Private Sub me_AddingPropaneTankSpecification(sender As Driver, args As ModifyingListEventArgs(Of PropaneTankSpec))
        If Not CheckIDUniqueness(Of PropaneTankSpec)(args.Item.StringID, myPTankSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Attaches pTankSpec_ChangingStringID to each added propane tank specification.
    ''' </summary>
    Private Sub me_AddedPropaneTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
        AddHandler args.Item.ChangingStringID, AddressOf pTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaches the propane tank rename handler when the item is removed.
    ''' </summary>
    Private Sub me_RemovedPropaneTankSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of PropaneTankSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf pTankSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Rejects a natural gas generator specification whose StringID already exists in myNGGenSpecs.
    ''' </summary>
    Private Sub me_AddingNaturalGasGeneratorSpecification(sender As Driver, args As ModifyingListEventArgs(Of NaturalGasGeneratorSpec))
        If Not CheckIDUniqueness(Of NaturalGasGeneratorSpec)(args.Item.StringID, myNGGenSpecs) Then
            args.CancelWithReason(
                     EachWordUpper(args.Item.TypeName) & " names must be unique and one with the name """ &
                         args.Item.StringID & """ already exists in the master database.",
                     LogCategories.Error
                                 )
        End If
    End Sub

    ''' <summary>
    ''' Watches renames of each added natural gas generator specification.
    ''' </summary>
    Private Sub me_AddedNaturalGasGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
        AddHandler args.Item.ChangingStringID, AddressOf ngGenSpec_ChangingStringID
    End Sub

    ''' <summary>
    ''' Detaches the natural gas generator rename handler on removal, matching the handler that was
    ''' attached when the item was added.
    ''' </summary>
    Private Sub me_RemovedNaturalGasGeneratorSpecification(sender As Object, args As ModifiedListWithUndoEventArgs(Of NaturalGasGeneratorSpec))
        RemoveHandler args.Item.ChangingStringID, AddressOf ngGenSpec_ChangingStringID
    End Sub
#End Region

End Class
