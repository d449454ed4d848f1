#Region "Imports"

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Identified
Imports Common.Serialization

#End Region ' Imports

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity, IComplexOption

#Region "Fields"

#End Region   'Fields

#Region "Equality"

    ''' <summary>
    ''' Tests equality with little knowledge of the structure of the derived
    ''' entity.
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns></returns>
    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        ' Same reference is equal without comparing any collections.
        If other Is Me Then Return True
        Dim o As MicrogridDesignOption = TryCast(other, MicrogridDesignOption)
        ' TryCast gives Nothing for Nothing or for any other type, and both compare unequal.
        If (o Is Nothing) OrElse (Not MyBase.NonGUIDEquals(o)) Then Return False

        ' GUIDs are ignored throughout. Each child collection is compared with the non-GUID
        ' comparer of its item type, and the taboo strings use the default comparison.
        Return (Me._color = o._color) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myLines, Me.myLines, IUniquelyIdentified.NonGUIDComparer(Of Line).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myNodes, Me.myNodes, IUniquelyIdentified.NonGUIDComparer(Of Node).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myBusOpts, Me.myBusOpts, IUniquelyIdentified.NonGUIDComparer(Of BusDesignOption).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.mySwitches, Me.mySwitches, IUniquelyIdentified.NonGUIDComparer(Of [Switch]).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myTransformers, Me.myTransformers, IUniquelyIdentified.NonGUIDComparer(Of Transformer).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myThermalLoads, Me.myThermalLoads, IUniquelyIdentified.NonGUIDComparer(Of ThermalLoad).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myDieselTanks, Me.myDieselTanks, IUniquelyIdentified.NonGUIDComparer(Of DieselTank).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myPropaneTanks, Me.myPropaneTanks, IUniquelyIdentified.NonGUIDComparer(Of PropaneTank).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o.myInsertions, Me.myInsertions, IUniquelyIdentified.NonGUIDComparer(Of MicrogridDesignOptionNodeInsertion).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(Of String, String)(Me.myTabooReals, o.myTabooReals, Nothing)
    End Function

    Public Shared Operator =(ByVal o1 As MicrogridDesignOption, ByVal o2 As MicrogridDesignOption) As Boolean
        ' Also covers both operands being Nothing.
        If o1 Is o2 Then Return True
        ' Base entity equality must hold before any child collection is compared.
        If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then Return False

        Return (o1._color = o2._color) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myLines, o1.myLines, IUniquelyIdentified.NonGUIDComparer(Of Line).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myNodes, o1.myNodes, IUniquelyIdentified.NonGUIDComparer(Of Node).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myBusOpts, o1.myBusOpts, IUniquelyIdentified.NonGUIDComparer(Of BusDesignOption).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.mySwitches, o1.mySwitches, IUniquelyIdentified.NonGUIDComparer(Of [Switch]).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myTransformers, o1.myTransformers, IUniquelyIdentified.NonGUIDComparer(Of Transformer).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myThermalLoads, o1.myThermalLoads, IUniquelyIdentified.NonGUIDComparer(Of ThermalLoad).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myDieselTanks, o1.myDieselTanks, IUniquelyIdentified.NonGUIDComparer(Of DieselTank).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myPropaneTanks, o1.myPropaneTanks, IUniquelyIdentified.NonGUIDComparer(Of PropaneTank).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(o2.myInsertions, o1.myInsertions, IUniquelyIdentified.NonGUIDComparer(Of MicrogridDesignOptionNodeInsertion).INSTANCE) AndAlso
            Collections.UtilFuncs.ItemListEquality(Of String, String)(o1.myTabooReals, o2.myTabooReals, Nothing)
    End Operator

    Public Shared Operator <>(ByVal o1 As MicrogridDesignOption, ByVal o2 As MicrogridDesignOption) As Boolean
        ' Defined through = so the two operators can never disagree.
        Return Not o1 = o2
    End Operator

#End Region 'Equality

#Region "Serializable Implementation"

#Region "Serialize"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Logging.Log = Nothing) As Logging.Log
        ' The base entity data is written first. The child collections follow in the same
        ' order Deserialize reads them.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        Entities.UtilFuncs.SerializeEntities(Of Line)(into, Me.myLines, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of Node)(into, Me.myNodes, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of BusDesignOption)(into, Me.myBusOpts, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of [Switch])(into, Me.mySwitches, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of Transformer)(into, Me.myTransformers, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of DieselTank)(into, Me.myDieselTanks, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of PropaneTank)(into, Me.myPropaneTanks, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of ThermalLoad)(into, Me.myThermalLoads, typeTag, errLog)
        Entities.UtilFuncs.SerializeEntities(Of MicrogridDesignOptionNodeInsertion)(into, Me.myInsertions, typeTag, errLog)
        ' The tag is written only when at least one exclusion exists. The archive gets its own
        ' list copy, not the live set.
        If Me.myTabooReals.Count > 0 Then
            into.AddObject(TABOO_TAGS_TAG, New Collections.List(Of String)(Me.myTabooReals))
        End If
        ' Only the ARGB value is stored, so a color comes back from Deserialize as built by
        ' FromArgb, or as Color.Empty.
        into.AddInt32(COLOR_TAG, Me._color.ToArgb)
        Return errLog
    End Function

#End Region 'Serialize

#Region "Deserialize"

    ''' <summary>
    ''' Deserialize the information from from into information within the
    ''' entity. The actual entity must have already been created. (i.e., this
    ''' is not a factory method).
    ''' </summary>
    ''' <param name="typeTag"> Identifier for the region or element of from to be read </param>
    ''' <param name="from"> Archive to read the data from </param>
    ''' <param name="forAppVersion"> The application version for which the file was saved to be matched </param>
    ''' <param name="errLog"> error log to store creation errors to (and to create if a problem occurs) </param>
    ''' <returns> errLog on success (or errLog = Nothing and it is created if needed), the error log in use when an error occurs </returns>
    ''' <remarks></remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
        forAppVersion As Version, Optional errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' The base data is read first, then each child collection into its existing list, with
        ' the owning microgrid passed to each.
        Entities.UtilFuncs.DeserializeEntities(Of Line)(typeTag, from, errLog, Me.myLines, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of Node)(typeTag, from, errLog, Me.myNodes, True, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of BusDesignOption)(typeTag, from, errLog, Me.myBusOpts, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of [Switch])(typeTag, from, errLog, Me.mySwitches, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of Transformer)(typeTag, from, errLog, Me.myTransformers, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of DieselTank)(typeTag, from, errLog, Me.myDieselTanks, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of PropaneTank)(typeTag, from, errLog, Me.myPropaneTanks, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of ThermalLoad)(typeTag, from, errLog, Me.myThermalLoads, False, Me.myMicrogrid)
        Entities.UtilFuncs.DeserializeEntities(Of MicrogridDesignOptionNodeInsertion)(typeTag, from, errLog, Me.myInsertions, False, Me.myMicrogrid)

        Dim oldARGB As Integer = Serialization.UtilFuncs.ExtractInt32(from, COLOR_TAG, 0, Nothing, Me.StringID, "")
        ' The default of 0 equals Color.Empty's ARGB, so a file without a color tag loads as
        ' Empty. The stored value is mapped back to Color.Empty itself, not to FromArgb(0).
        ' Color equality compares more than ARGB, so Empty and FromArgb(0) are not equal, and
        ' a saved and reloaded uncolored option would otherwise fail the color test in
        ' NonGUIDEquals and the = operator.
        Me._color = If(oldARGB = System.Drawing.Color.Empty.ToArgb,
            System.Drawing.Color.Empty,
            System.Drawing.Color.FromArgb(oldARGB))

        'Load the Taboo Tags.
        Me.myTabooReals.Clear()
        ' A missing tag yields Nothing, which matches Serialize writing no tag for an empty
        ' set. Both Nothing and an empty sequence leave the set empty.
        Dim tabooTags As IEnumerable(Of String) = Serialization.UtilFuncs.ExtractObject(Of IEnumerable(Of String))(from, TABOO_TAGS_TAG, Nothing, Nothing, Me.StringID, "No Unselected Realizations")
        If Not Collections.UtilFuncs.IsNullOrEmpty(tabooTags) Then
            Collections.UtilFuncs.CopyTo(tabooTags, Me.myTabooReals)
        End If

        Return errLog
    End Function
#End Region 'Deserialize

#End Region 'Serializable Implementation

#Region "Entity Implementation"

    Public Overrides Sub ResolveAllReferences()
        MyBase.ResolveAllReferences()

        Dim tabooClearState As Boolean = Me._tabooClearSuspended
        ' Taboo clearing stays suspended while the child collections resolve their references.
        ' The earlier flag value is restored, not reset to False, so a call made while an
        ' outer caller already holds the suspension leaves it in place.
        Me._tabooClearSuspended = True
        Entities.UtilFuncs.ResolveAllReferences(New IEnumerable(Of IEntity)() {Me.myLines, Me.myBusOpts, Me.myNodes,
                                                               Me.mySwitches, Me.myTransformers, Me.myDieselTanks,
                                                               Me.myThermalLoads, Me.myInsertions, Me.myPropaneTanks})
        Me._tabooClearSuspended = tabooClearState
    End Sub

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Logging.Log = Nothing) As Logging.Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        ' The count is taken after the base verification, so only errors added by the child
        ' collections below can trigger clearing the taboo tags.
        Dim startCount As Integer = errLog.Count
        Entities.UtilFuncs.VerifyAllReferencesResolved(errLog, New IEnumerable(Of IEntity)() {Me.myLines, Me.myBusOpts, Me.myNodes,
                                                                 Me.mySwitches, Me.myTransformers, Me.myDieselTanks,
                                                                 Me.myThermalLoads, Me.myInsertions, Me.myPropaneTanks})
        ' A child reference that failed to resolve means the stored excluded combinations can
        ' no longer be trusted to match the parts. They are logged against this option and its
        ' microgrid and then dropped. Nothing happens when there were no taboo tags to begin
        ' with.
        If (errLog.Count <> startCount) _
        AndAlso (Me.myTabooReals.Count > 0) Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.RESOLVE_FAIL_CLEARING_REALS, errLog, Driver.LogEntryRegistry, Common.Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString),
                       Common.Util.UtilFuncs.FirstCharUpper(DirectCast(Me.myMicrogrid, Entity).GetTypeAndIDString))
            Me.myTabooReals.Clear()
        End If
        Return errLog
    End Function

#End Region 'Entity Implementation

#Region "IComplexOption Implementation"

    ''' <summary>
    ''' Clears any previously stored specification caches
    ''' </summary>
    Public Sub ClearStoreSpecificationCaches()
        ' Bus design options are not in this array. Each one clears its own caches in the loop
        ' below.
        UtilFuncs.ClearStoreSpecificationCaches(New IEnumerable(Of ISpecifiedBase)() {Me.myLines, Me.mySwitches, Me.myTransformers,
                                                                     Me.myDieselTanks, Me.myPropaneTanks})
        For Each bdo As BusDesignOption In Me.myBusOpts
            bdo.ClearStoreSpecificationCaches()
        Next
    End Sub

    ''' <summary>
    ''' Gathers all of the unresolved specifications information into the
    ''' </summary>
    ''' <param name="specList"></param>
    ''' <returns></returns>
    Public Function GatherUnresolvedSpecifications(Optional specList As Collections.IList(Of UnresolvedSpecInfo) = Nothing) As Collections.IReadOnlyList(Of UnresolvedSpecInfo)
        ' The capacity is only an initial size, and the list grows as needed. A list passed by
        ' the caller is appended to, not cleared, and that same list is returned.
        If specList Is Nothing Then specList = New Collections.List(Of UnresolvedSpecInfo)(24) ' This is likely more specinfos than necessary
        Call UtilFuncs.GatherUnresolvedSpecifications(specList, New IEnumerable(Of ISpecifiedBase)() {Me.myLines, Me.mySwitches, Me.myTransformers,
                                                                     Me.myDieselTanks, Me.myPropaneTanks})
        For Each bdo As BusDesignOption In Me.myBusOpts
            bdo.GatherUnresolvedSpecifications(specList)
        Next
        Return specList
    End Function

#End Region 'IComplexOption Implementation

#Region "Methods"

#Region "Utilities"

#Region "Event Firing Utility"

    ''' <summary>
    ''' Wraps the undo pack and reason into one event argument so listeners of
    ''' PreviousRealizationsInvalidated get both.
    ''' </summary>
    Protected Sub InvalidatePreviousRealizations(ByVal args As Events.UndoPackEventArgs, ByVal reason As InvalidateRealizationsEventArgs.ReasonEnum)
        RaiseEvent PreviousRealizationsInvalidated(Me, New InvalidateRealizationsEventArgs(args, reason))
    End Sub

#End Region 'Event Firing Utility

#Region "Event Registration"

#Region "Registration"

    ''' <summary>Adds the event handlers to the Bus collection.</summary>
    ''' <param name="desOpt">The Bus to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddBusDesignOptionHandlers(ByVal desOpt As BusDesignOption)
        ' Nothing is ignored here. The node, thermal load, node insertion, line, switch and
        ' transformer versions have no such check and need a non-Nothing argument.
        If desOpt IsNot Nothing Then
            AddHandler desOpt.ChangingStringID, AddressOf Me.busOpt_ChangingStringID
            AddHandler desOpt.PreviousRealizationsInvalidated, AddressOf Me.bdo_RealizationsInvalidated
            ' One generic handler is attached per item type. RemoveBusDesignOptionHandlers
            ' must name the same type arguments, or the removal matches no delegate and the
            ' handler stays attached.
            AddHandler desOpt.AddingBattery, AddressOf Me.busOpt_AddingItem(Of Battery)
            AddHandler desOpt.AddingUninterruptiblePowerSupply, AddressOf Me.busOpt_AddingItem(Of UninterruptiblePowerSupply)
            AddHandler desOpt.AddingSolarGenerator, AddressOf Me.busOpt_AddingItem(Of SolarGenerator)
            AddHandler desOpt.AddingWindGenerator, AddressOf Me.busOpt_AddingItem(Of WindGenerator)
            AddHandler desOpt.AddingHydroGenerator, AddressOf Me.busOpt_AddingItem(Of HydroGenerator)
            AddHandler desOpt.AddingInverter, AddressOf Me.busOpt_AddingItem(Of Inverter)
            AddHandler desOpt.AddingDieselGenerator, AddressOf Me.busOpt_AddingItem(Of DieselGenerator)
            AddHandler desOpt.AddingNaturalGasGenerator, AddressOf Me.busOpt_AddingItem(Of NaturalGasGenerator)
            AddHandler desOpt.AddingPropaneGenerator, AddressOf Me.busOpt_AddingItem(Of PropaneGenerator)
            AddHandler desOpt.AddingLoadSection, AddressOf Me.busOpt_AddingItem(Of ILoadSection)
        End If
    End Sub

    ''' <summary>Removes the event handlers from the Bus collection.</summary>
    ''' <param name="desOpt">The Bus to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveBusDesignOptionHandlers(ByVal desOpt As BusDesignOption)
        ' Must mirror AddBusDesignOptionHandlers event for event, so a removed bus option
        ' stops notifying this design option.
        If desOpt IsNot Nothing Then
            RemoveHandler desOpt.ChangingStringID, AddressOf Me.busOpt_ChangingStringID
            RemoveHandler desOpt.PreviousRealizationsInvalidated, AddressOf Me.bdo_RealizationsInvalidated
            RemoveHandler desOpt.AddingBattery, AddressOf Me.busOpt_AddingItem(Of Battery)
            RemoveHandler desOpt.AddingUninterruptiblePowerSupply, AddressOf Me.busOpt_AddingItem(Of UninterruptiblePowerSupply)
            RemoveHandler desOpt.AddingSolarGenerator, AddressOf Me.busOpt_AddingItem(Of SolarGenerator)
            RemoveHandler desOpt.AddingWindGenerator, AddressOf Me.busOpt_AddingItem(Of WindGenerator)
            RemoveHandler desOpt.AddingHydroGenerator, AddressOf Me.busOpt_AddingItem(Of HydroGenerator)
            RemoveHandler desOpt.AddingInverter, AddressOf Me.busOpt_AddingItem(Of Inverter)
            RemoveHandler desOpt.AddingDieselGenerator, AddressOf Me.busOpt_AddingItem(Of DieselGenerator)
            RemoveHandler desOpt.AddingNaturalGasGenerator, AddressOf Me.busOpt_AddingItem(Of NaturalGasGenerator)
            RemoveHandler desOpt.AddingPropaneGenerator, AddressOf Me.busOpt_AddingItem(Of PropaneGenerator)
            RemoveHandler desOpt.AddingLoadSection, AddressOf Me.busOpt_AddingItem(Of ILoadSection)
        End If
    End Sub

    ''' <summary>Adds the event handlers to the node collection.</summary>
    ''' <param name="n">The node to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddNodeHandlers(ByVal n As Node)
        AddHandler n.ChangingStringID, AddressOf Me.node_ChangingStringID
    End Sub

    ''' <summary>Removes the event handlers from the node collection.</summary>
    ''' <param name="n">The node to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveNodeHandlers(ByVal n As Node)
        RemoveHandler n.ChangingStringID, AddressOf Me.node_ChangingStringID
    End Sub

    ''' <summary>Adds the event handlers to the thermal load collection.</summary>
    ''' <param name="tl">The node to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddThermalLoadHandlers(ByVal tl As ThermalLoad)
        AddHandler tl.ChangingStringID, AddressOf Me.tLoad_ChangingStringID
    End Sub

    ''' <summary>Removes the event handlers from the thermal load collection.</summary>
    ''' <param name="tl">The thermal load to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveThermalLoadHandlers(ByVal tl As ThermalLoad)
        RemoveHandler tl.ChangingStringID, AddressOf Me.tLoad_ChangingStringID
    End Sub

    ''' <summary> Adds the event handlers to the node insertion collection. </summary>
    ''' <param name="ni">    The node insertion to which the event handlers are added. </param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddNodeInsertionHandlers(ByVal ni As MicrogridDesignOptionNodeInsertion)
        AddHandler ni.ChangingStringID, AddressOf Me.tLoad_ChangingStringID
    End Sub

    ''' <summary>Removes the event handlers from the node insertion collection.</summary>
    ''' <param name="ni">The node insertion to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveNodeInsertionHandlers(ByVal ni As MicrogridDesignOptionNodeInsertion)
        RemoveHandler ni.ChangingStringID, AddressOf Me.tLoad_ChangingStringID
    End Sub

    ''' <summary>Adds the event handlers to the line collection.</summary>
    ''' <param name="l">The line to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddLineHandlers(ByVal l As Line)
        AddHandler l.ChangingStringID, AddressOf Me.line_ChangingStringID
        ' Adding and removing a specification both report a structure change through the same
        ' handler.
        AddHandler l.AddedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of LineSpec))
        AddHandler l.RemovedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of LineSpec))
    End Sub

    ''' <summary>Removes the event handlers from the line collection.</summary>
    ''' <param name="l">The line to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveLineHandlers(ByVal l As Line)
        ' Each RemoveHandler names exactly the method and type argument used in
        ' AddLineHandlers, so the delegates compare equal and are detached.
        RemoveHandler l.ChangingStringID, AddressOf Me.line_ChangingStringID
        RemoveHandler l.AddedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of LineSpec))
        RemoveHandler l.RemovedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of LineSpec))
    End Sub

    ''' <summary>Adds the event handlers to the switch collection.</summary>
    ''' <param name="sw">The switch to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddSwitchHandlers(ByVal sw As [Switch])
        AddHandler sw.ChangingStringID, AddressOf Me.switch_ChangingStringID
        ' As with lines, both specification events are routed to OnStructureChanged, here
        ' typed on SwitchSpec.
        AddHandler sw.AddedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of SwitchSpec))
        AddHandler sw.RemovedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of SwitchSpec))
    End Sub

    ''' <summary>Removes the event handlers from the switch collection.</summary>
    ''' <param name="sw">The switch to which the event handlers are removed.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveSwitchHandlers(ByVal sw As [Switch])
        RemoveHandler sw.ChangingStringID, AddressOf Me.switch_ChangingStringID
        RemoveHandler sw.AddedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of SwitchSpec))
        RemoveHandler sw.RemovedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of SwitchSpec))
    End Sub

    ''' <summary>Adds the event handlers to the transformer collection.</summary>
    ''' <param name="t">The transformer to which the event handlers are added.</param>
    ''' <remarks></remarks>
    Protected Overridable Sub AddTransformerHandlers(ByVal t As Transformer)
        AddHandler t.ChangingStringID, AddressOf Me.trans_ChangingStringID
        ' Transformer specification changes use the same structure-change handler, typed on
        ' TransformerSpec.
        AddHandler t.AddedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of TransformerSpec))
        AddHandler t.RemovedSpecification, AddressOf Me.OnStructureChanged(Of ISpecified(Of TransformerSpec))
    End Sub

#End Region 'Registration

#End Region 'Event Registration

#End Region 'Utilities

#End Region 'Methods

End Class
