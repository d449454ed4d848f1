Imports System.ComponentModel.DataAnnotations.Schema
Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Entities
Imports Common.Identification
Imports Common.Logging
Imports Common.Structures.Cost
Imports Common.Structures.TWCO
Imports Common.Time
Imports Common.Undoing
Imports System.ComponentModel.DataAnnotations
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports TMO.Classes.Generic

Partial Public MustInherit Class TechnologySuboption
    Inherits Entity

    ''' <summary>
    ''' Utility function to implement effect removal from sustainment/salvage/implementation matrices.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)) 
    ''' instance in which to remove.</param>
    ''' <param name="toRemove">Entity for which to remove the effects.</param>
    ''' <param name="removingEvt">Event raised before beginning to remove the effects; triggers cancel-ability</param>
    ''' <param name="removedEvt">Event raised when the effects have been be removed, but before the fact has been reported to whatever else 
    ''' may need to be informed or updated</param>
    ''' <param name="removeCanceledEvt">Event raised when the effects removal is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="removeFunc">Custom function to call to actually remove the effects.</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function RemoveMatrixEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
        ByVal who As SuboptT,
        ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
        ByVal toRemove As EntityT,
        ByVal removingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
        ByVal removedEvt As EventHandler(Of SuboptT, RemovedMatrixEventArgs(Of EntityT, EffectT)),
        ByVal removeCanceledEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
        ByVal removeFunc As UnaryFunction(Of Boolean, EntityT),
        ByVal implProp As PropertyInfo,
        ByVal sustProp As PropertyInfo,
        ByVal salvProp As PropertyInfo,
        ByVal effTestProp As PropertyInfo,
        Optional ByVal undos As IUndoPack = Nothing,
        Optional ByVal context As String = "Effects removal",
        Optional ByVal propName As String = "") As Boolean
        'raise the removing event should the effects be removed
        Dim e As New SingleValueCancelEventArgs(Of EntityT)(toRemove, context, False)
        If (removingEvt IsNot Nothing) Then removingEvt(who, e)
        ' A veto stops everything before the container is touched. The cancel listener
        ' receives the very args object the removing listeners changed, including any reason
        ' they set.
        If (e.Cancel = True) Then
            If (removeCanceledEvt IsNot Nothing) Then removeCanceledEvt(who, e)
            Return False
        End If
        Dim old As EffectMatrixImpl(Of EntityT, EffectT)
        Try 'to remove the effects
            ' The stored matrix is captured before removal so the undo step and removedEvt can
            ' carry it. An entity with no entry makes this lookup throw KeyNotFoundException,
            ' which lands in the Catch below and returns False with nothing removed.
            old = AsMatrixImpl(cont(toRemove.GUID))
            cont.Remove(toRemove.GUID)
            ' Undo data is built only when someone will receive it: the caller's pack or a
            ' removedEvt listener. With neither, the removal leaves no undo record.
            Dim doEvt = (undos IsNot Nothing OrElse removedEvt IsNot Nothing)
            ' undos is ByVal, so a pack created here is seen only by removedEvt listeners,
            ' never by the caller. It exists so that removedEvt never receives Nothing. Its
            ' description stays empty.
            If (doEvt AndAlso undos Is Nothing) Then undos = New UndoPack("")
            ' The undo step gets the removed matrix, the implementation, sustainment, salvage
            ' and effect-test properties, and removeFunc. Its description names both the
            ' entity and this suboption.
            If (doEvt) Then undos.Add(New UndoableEffectMatrixRemoval(Of EntityT, EffectT)(who, toRemove, old,
                                                                            implProp, sustProp, salvProp, effTestProp,
                                                                            removeFunc,
                                                                            "Remove effects on " & toRemove.GetTypeAndIDString() & " from " &
                                                                            who.GetTypeAndIDString(True)))
            ' Raised after the entry is gone and the undo step is in the pack, so listeners
            ' see the final state and can pass the pack on.
            If (removedEvt IsNot Nothing) Then removedEvt(who, New RemovedMatrixEventArgs(Of EntityT, EffectT)(old, undos))
        Catch ex As Exception
            ' Only a removeCanceledEvt listener learns of the exception. Without one, the
            ' failure shows only in the False result.
            If (removeCanceledEvt IsNot Nothing) Then 'if we have no exception listener, just fail silently after resetting
                ' The args used for the removing event are reused, now cancelled with the full
                ' exception message at ERROR level.
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.ERROR)
                removeCanceledEvt(who, e)
            End If
            Return False
        End Try
        ' Property change is announced only on success and only when propName is given. With
        ' the default empty name there is no notification.
        If (Not String.IsNullOrEmpty(propName)) Then who.RaisePropertyChanged(propName)
        Return True
    End Function

    ''' <summary>
    ''' Utility function to implement effect removal from expenditure/launcher loading/volume maps.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, EffectMap(Of EntityT, EffectT)) 
    ''' instance in which to remove.</param>
    ''' <param name="toRemove">Entity for which to remove the effects.</param>
    ''' <param name="removingEvt">Event raised before beginning to remove the effects; triggers cancel-ability</param>
    ''' <param name="removedEvt">Event raised when the effects have been removed successfully.</param>
    ''' <param name="removeCanceledEvt">Event raised when the effects removal is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function RemoveMapEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
        ByVal who As SuboptT,
        ByVal cont As Dictionary(Of Guid, EffectMap(Of EntityT, EffectT)),
        ByVal toRemove As EntityT,
        ByVal removingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
        ByVal removedEvt As EventHandler(Of SuboptT, RemovedMapEventArgs(Of EntityT, EffectT)),
        ByVal removeCanceledEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
        ByVal instProp As PropertyInfo,
        ByVal effTestProp As PropertyInfo,
        Optional ByVal undos As IUndoPack = Nothing,
        Optional ByVal context As String = "Effects removal",
        Optional ByVal propName As String = "") As Boolean
        'raise the removing event should the effects be removed
        Dim e As New SingleValueCancelEventArgs(Of EntityT)(toRemove, context, False)
        If (removingEvt IsNot Nothing) Then removingEvt(who, e)
        ' A veto returns False before the container is touched; the cancel listener gets the
        ' same args object.
        If (e.Cancel = True) Then
            If (removeCanceledEvt IsNot Nothing) Then removeCanceledEvt(who, e)
            Return False
        End If
        Dim old As EffectMapImpl(Of EntityT, EffectT)
        Try 'to remove the effects
            ' Same capture-then-remove order as the matrix version. A missing entity throws
            ' here, and the call returns False with nothing removed.
            old = AsMapImpl(cont(toRemove.GUID))
            cont.Remove(toRemove.GUID)
            Dim doEvt = (undos IsNot Nothing OrElse removedEvt IsNot Nothing)
            ' undos is ByVal, so a pack created here only reaches removedEvt listeners, and
            ' its description stays empty.
            If (doEvt AndAlso undos Is Nothing) Then undos = New UndoPack("")
            ' Map removals record only the instance and effect-test properties; no removal
            ' function is handed to the undo step, unlike matrix removals.
            If (doEvt) Then undos.Add(New UndoableEffectMapRemoval(Of EntityT, EffectT)(who, toRemove, old,
                                                                            instProp, effTestProp,
                                                                            "Remove effects on " & toRemove.GetTypeAndIDString() & " from " &
                                                                            who.GetTypeAndIDString(True)))
            If (removedEvt IsNot Nothing) Then removedEvt(who, New RemovedMapEventArgs(Of EntityT, EffectT)(old, undos))
        Catch ex As Exception
            ' Without removeCanceledEvt the exception is swallowed and only the False result
            ' signals it.
            If (removeCanceledEvt IsNot Nothing) Then 'if we have no exception listener, just fail silently after resetting
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.ERROR)
                removeCanceledEvt(who, e)
            End If
            Return False
        End Try
        ' No notification on failure, and none on success when propName is left empty.
        If (Not String.IsNullOrEmpty(propName)) Then who.RaisePropertyChanged(propName)
        Return True
    End Function

    ''' <summary>
    ''' Utility function to add effects of any kind into the given dictionary/container. The function supports 
    ''' firing of the creation event and reporting to the event caller via the <see cref="IUndoPack"/>, should 
    ''' one be provided by the caller.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effect is associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effect data in the structure to add.</typeparam>
    ''' <typeparam name="StructT">Type of the data structure to add</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, StructT) instance to add to.</param>
    ''' <param name="eff">Effect/modifier set to add.</param>
    ''' <param name="addingEvt">Event raised before beginning to change the effects; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the effects have been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function AddEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT, StructT As EffectDataStructure(Of EntityT)) _
        (ByVal who As SuboptT,
         ByVal cont As Dictionary(Of Guid, StructT),
         ByVal eff As StructT,
         ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
         ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Effects addition", Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'raise the adding event should the modifier be added
        Dim e As New SingleValueCancelEventArgs(Of EntityT)(eff.Entity, context, False)
        ' eff must not be Nothing: the args above read eff.Entity outside the Try, so a null
        ' eff throws to the caller before any event. The args start uncancelled, and any
        ' adding listener can set Cancel to veto the add.
        If (addingEvt IsNot Nothing) Then addingEvt(who, e)
        If (e.Cancel = True) Then
            If (addCancelEvt IsNot Nothing) Then addCancelEvt(who, e)
            Return False
        End If
        Try 'to modify the effect value and to raise the changed event
            ' Dictionary.Add throws ArgumentException for a GUID already present. That is
            ' caught below and reported as a failure, so add-or-change callers must test
            ' ContainsKey first, as the Set functions do. Nothing has been recorded or raised
            ' yet when this throws.
            cont.Add(eff.Entity.GUID, eff)
            'check whether we need to create and fill the undopack
            Dim ent As EntityT = eff.Entity
            'check whether we need to prepare undos - either if we have to raise the event to report to whomever might listen,
            'or because we have an undo pack passed in
            Dim doEvt As Boolean = (undos IsNot Nothing OrElse addedEvt IsNot Nothing)
            ' A pack made here reaches only addedEvt, since undos is ByVal. It is titled with
            ' the same text as the undo step.
            If (doEvt AndAlso undos Is Nothing) Then undos = New UndoPack("Add effects on " & ent.GetTypeAndIDString() & " to " &
                                                                          who.GetTypeAndIDString(True))
            ' The undo step carries the property, the values False and True, and the entity,
            ' not the added structure itself. It uses the same wording as a pack created just
            ' above.
            If (doEvt) Then undos.Add(New UndoablePropertyChange(who, prop, False, True,
                                                                 "Add effects on " & ent.GetTypeAndIDString() &
                                                                 " to " & who.GetTypeAndIDString(True), ent))
            ' addedEvt fires only after the entry is stored and the undo step recorded.
            If (addedEvt IsNot Nothing) Then addedEvt(who, New SingleValueWithUndoEventArgs(Of EntityT)(ent, undos))
        Catch ex As Exception 'if we have no exception listener, just fail silently after resetting
            ' Without addCancelEvt a failed add is silent apart from the False result. With
            ' one, the adding args are reused, cancelled with the exception message at ERROR
            ' level.
            If (addCancelEvt IsNot Nothing) Then
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.ERROR)
                addCancelEvt(who, e)
            End If
            Return False
        End Try
        ' prop must not be Nothing: its Name is read here, after the entry has been stored.
        ' Unlike the removals, every successful add raises the notification.
        who.RaisePropertyChanged(prop.Name)
        Return True
    End Function

    ''' <summary>
    ''' Protected utility function that sets/adds/changes the implementation effect <paramref name="eff"/> on the
    ''' entity <paramref name="ent"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)) instance to add to.</param>
    ''' <param name="ent">Entity to add/change the effect for.</param>
    ''' <param name="eff">Effect/modifier set to add.</param>
    ''' <param name="implDate">When the implement completes - defines when the new implementation/sustainment effect takes over</param>
    ''' <param name="atDate">Date at which the effect is applicable.</param>
    ''' <param name="defImplEff">EffectT, the default effect when the entity is implemented, but not yet sustained</param>
    ''' <param name="defSusEff">EffectT, the default effect when the entity is sustained but not yet salvaged</param>
    ''' <param name="defSalvEff">EffectT, the default effect when the the entity is being salvaged, or normal if no salvage is defined</param>
    ''' <param name="addingEvt">Event raised before beginning to change the effects; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the effects have been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the effects; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the effects have been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function SetImplementationEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT,
         ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal atDate As Date,
         ByVal defImplEff As EffectT, ByVal defSusEff As EffectT, ByVal defSalvEff As EffectT,
         ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
         ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Sustainment effect change", Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'handle setting/changing existing or adding new accordingly
        If (cont.ContainsKey(ent.GUID)) Then Return ChangeImplementationEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, atDate,
                                                                                                    changingEvt, changedEvt, chngCancelEvt, prop,
                                                                                                    context, undos)
        ' No entry yet. A matrix is created holding the three phase defaults, and eff itself
        ' is applied only by the recursive call below.
        Dim result As Boolean = AddEffects(Of SuboptT, EntityT, EffectT, EffectMatrix(Of EntityT, EffectT))(who, cont,
                                    New EffectMatrixImpl(Of EntityT, EffectT)(ent, CType(who, TechnologySuboption), defImplEff, defSusEff, defSalvEff, 20),
                                    addingEvt, addedEvt, addCancelEvt, prop, context, undos)
        ' If the add was cancelled or failed, eff is never applied and cont is unchanged.
        If (Not result) Then Return False
        ' After a successful add, cont holds ent.GUID, so this call takes the Change branch
        ' above and the recursion ends after one level. If the caller passed undos, the add
        ' step and the change step both land in that one pack. If not, any pack AddEffects
        ' made stays local to it, because undos is ByVal, and it does not carry over to the
        ' change step.
        Return SetImplementationEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, atDate,
                                                         defImplEff, defSusEff, defSalvEff,
                                                         addingEvt, addedEvt, addCancelEvt,
                                                         changingEvt, changedEvt, chngCancelEvt,
                                                         prop, context, undos)
    End Function

    ''' <summary>
    ''' Protected utility function that sets/adds/changes the sustainment effect <paramref name="eff"/> on the
    ''' entity <paramref name="ent"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)) instance to add to.</param>
    ''' <param name="ent">Entity to add/change the effect for.</param>
    ''' <param name="eff">Effect/modifier set to add.</param>
    ''' <param name="implDate">When the implement completes (and sustain starts) - defines when the new implementation effect takes over</param>
    ''' <param name="sustainDate">When the sustainment ends (and salvage starts): after which the original effect returns</param>
    ''' <param name="defImplEff">EffectT, the default effect when the entity is implemented, but not yet sustained</param>
    ''' <param name="defSusEff">EffectT, the default effect when the entity is sustained but not yet salvaged</param>
    ''' <param name="defSalvEff">EffectT, the default effect when the the entity is being salvaged, or normal if no salvage is defined</param>
    ''' <param name="addingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function SetSustainmentEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT,
         ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal sustainDate As Date,
         ByVal defImplEff As EffectT, ByVal defSusEff As EffectT, ByVal defSalvEff As EffectT,
         ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
         ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Sustainment effect change", Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'handle setting/changing existing or adding new accordingly
        If (cont.ContainsKey(ent.GUID)) Then Return ChangeSustainmentEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, sustainDate,
                                                                                                    changingEvt, changedEvt, chngCancelEvt, prop,
                                                                                                    context, undos)
        ' Same add-then-recurse pattern as SetImplementationEffect. The new matrix starts from
        ' the three defaults, not from eff.
        Dim result As Boolean = AddEffects(Of SuboptT, EntityT, EffectT, EffectMatrix(Of EntityT, EffectT))(who, cont,
                                    New EffectMatrixImpl(Of EntityT, EffectT)(ent, CType(who, TechnologySuboption), defImplEff, defSusEff, defSalvEff, 20),
                                    addingEvt, addedEvt, addCancelEvt, prop, context, undos)
        ' A cancelled or failed add leaves cont unchanged and eff unapplied.
        If (Not result) Then Return False
        ' cont now holds ent.GUID, so this call takes the Change branch and recurses only
        ' once, reusing the same undos.
        Return SetSustainmentEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, sustainDate,
                                                         defImplEff, defSusEff, defSalvEff,
                                                         addingEvt, addedEvt, addCancelEvt,
                                                         changingEvt, changedEvt, chngCancelEvt,
                                                         prop, context, undos)
    End Function

    ''' <summary>
    ''' Protected utility function that sets/adds/changes the salvage effect <paramref name="eff"/> on the
    ''' entity <paramref name="ent"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)) instance to add to.</param>
    ''' <param name="ent">Entity to add/change the effect for.</param>
    ''' <param name="eff">Effect/modifier set to add.</param>
    ''' <param name="implDate">When the implement completes (and sustain starts) - defines when the new implementation effect takes over</param>
    ''' <param name="salvageDate">When the sustainment and salvage end: after which the original effect returns</param>
    ''' <param name="defImplEff">EffectT, the default effect when the entity is implemented, but not yet sustained</param>
    ''' <param name="defSusEff">EffectT, the default effect when the entity is sustained but not yet salvaged</param>
    ''' <param name="defSalvEff">EffectT, the default effect when the the entity is being salvaged, or normal if no salvage is defined</param>
    ''' <param name="addingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function SetSalvageEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT,
         ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal salvageDate As Date,
         ByVal defImplEff As EffectT, ByVal defSusEff As EffectT, ByVal defSalvEff As EffectT,
         ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
         ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Sustainment effect change", Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'handle setting/changing existing or adding new accordingly
        If (cont.ContainsKey(ent.GUID)) Then Return ChangeSalvageEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, salvageDate,
                                                                                                    changingEvt, changedEvt, chngCancelEvt, prop,
                                                                                                    context, undos)
        ' Same add-then-recurse pattern. The new matrix starts from the three defaults, and
        ' salvageDate is used only on the change path.
        Dim result As Boolean = AddEffects(Of SuboptT, EntityT, EffectT, EffectMatrix(Of EntityT, EffectT))(who, cont,
                                    New EffectMatrixImpl(Of EntityT, EffectT)(ent, CType(who, TechnologySuboption), defImplEff, defSusEff, defSalvEff, 20),
                                    addingEvt, addedEvt, addCancelEvt, prop, context, undos)
        ' A cancelled or failed add leaves cont unchanged and eff unapplied.
        If (Not result) Then Return False
        ' cont now holds ent.GUID, so this call takes the Change branch and recurses only
        ' once.
        Return SetSalvageEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff, implDate, salvageDate,
                                                         defImplEff, defSusEff, defSalvEff,
                                                         addingEvt, addedEvt, addCancelEvt,
                                                         changingEvt, changedEvt, chngCancelEvt,
                                                         prop, context, undos)
    End Function

    ''' <summary>
    ''' Public function that will remove all effects to "all" contents of "all" dynamic modifier sets in the suboption.
    ''' It needs to be overridden in the concrete suboptions' classes, and it might do nothing.
    ''' </summary>
    ''' <param name="d">Date, when all dynamic effects will be removed</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> to gather undos for all removed effects, if needed by callees.</param>
    Protected Overridable Sub RemoveAllDynamicEffects(ByVal d As Date, Optional ByVal undos As IUndoPack = Nothing)
        'default implementations does nothing
    End Sub

    ''' <summary>
    ''' Utility function to implement dynamic effects removal from multiple modifiers including the given effects, 
    ''' in the given <paramref name="cont"/> containing Modification(Of EntityT, EffectT)
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, Modification(Of EntityT, EffectT)) 
    ''' instance in which to remove effects on every entity present in one of the modifications
    ''' it contains.</param>
    ''' <param name="d">Date, from which onwards to remove all the effects</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with Undo objects if the operation succeeds.</param>
    Protected Shared Sub RemoveAllDynamicEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
        ByVal who As SuboptT,
        ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
        ByVal d As Date,
        ByVal removingEffEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)),
        ByVal removedEffEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)),
        ByVal removeEffCancelEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)),
        ByVal prop As PropertyInfo,
        ByVal removeFunc As BinaryFunction(Of Boolean, EntityT, Date),
        Optional ByVal context As String = "Dynamic effects removal", Optional ByVal undos As IUndoPack = Nothing)
        ' Each entity is handled on its own and the Boolean result of RemoveDynamicEffect is
        ' ignored. A cancelled or failed entity therefore neither stops the loop nor reaches
        ' the caller. The loop enumerates cont.Values while passing cont along, so the
        ' per-entity removal must not add or remove keys in cont: changing a Dictionary's
        ' membership during For Each throws InvalidOperationException. An empty cont does
        ' nothing.
        For Each dm In cont.Values
            RemoveDynamicEffect(Of SuboptT, EntityT, EffectT)(who, cont, dm.Entity, d,
                                                             removingEffEvt, removedEffEvt, removeEffCancelEvt,
                                                             prop, removeFunc, context, undos)
        Next
    End Sub

    ''' <summary>
    ''' Protected utility function that sets/adds/changes the static effect <paramref name="eff"/> on the
    ''' entity <paramref name="ent"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, Modification(Of EntityT, EffectT)) 
    ''' instance to add to.</param>
    ''' <param name="ent">Entity to add/change the effect for.</param>
    ''' <param name="eff">Effect set to add.</param>
    ''' <param name="defEff">EffectT, the default effect value to add.</param>
    ''' <param name="addingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="chngProp">PropertyInfo, containing the property to change when changing an existing modifier.</param>
    ''' <param name="addProp">PropertyInfo, containing the property to change when adding a new modifier.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function SetStaticEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
                (ByVal who As SuboptT,
                 ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
                 ByVal ent As EntityT, ByVal eff As EffectT, ByVal defEff As EffectT,
                 ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                 ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
                 ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                 ByVal changingEvt As EventHandler(Of SuboptT, ModifyingDependentValueEventArgs(Of EntityT, EffectT)),
                 ByVal changedEvt As EventHandler(Of SuboptT, ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)),
                 ByVal chngCancelEvt As EventHandler(Of SuboptT, ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)),
                 ByVal chngProp As PropertyInfo, ByVal addProp As PropertyInfo, Optional ByVal context As String = "Static effect change",
                 Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'handle setting/changing existing or adding new accordingly
        If (cont.ContainsKey(ent.GUID)) Then Return ChangeStaticEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, eff,
                                                                                                changingEvt, changedEvt, chngCancelEvt, chngProp,
                                                                                                context, undos)
        ' A new modification takes eff directly in its constructor, so unlike the matrix
        ' setters there is no follow-up change call. Additions are reported against addProp,
        ' changes against chngProp. The CType matches the declared value type of cont.
        Return AddEffects(Of SuboptT, EntityT, EffectT, Modification(Of EntityT, EffectT))(who, cont,
                                    CType(New ModificationImpl(Of EntityT, EffectT)(ent, CType(who, TechnologySuboption), eff, defEff), Modification(Of EntityT, EffectT)),
                                    addingEvt, addedEvt, addCancelEvt, addProp, context, undos)
    End Function

    ''' <summary>
    ''' Protected utility function that changes the default dynamic effect modifier of the entity <paramref name="ent"/> 
    ''' to <paramref name="eff"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to change.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, Modification(Of EntityT, EffectT)) 
    ''' instance holding the modifier to change.</param>
    ''' <param name="ent">Entity to change the default effect for.</param>
    ''' <param name="eff">EffectT, the new default dynamic effect.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function ChangeDefaultDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
                (ByVal who As SuboptT,
                 ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
                 ByVal ent As EntityT, ByVal eff As EffectT,
                 ByVal changingEvt As EventHandler(Of SuboptT, ModifyingDependentValueEventArgs(Of EntityT, EffectT)),
                 ByVal changedEvt As EventHandler(Of SuboptT, ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)),
                 ByVal chngCancelEvt As EventHandler(Of SuboptT, ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)),
                 ByVal prop As PropertyInfo, Optional ByVal context As String = "Default dynamic effect change",
                 Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' The entry must already exist. This lookup sits outside the Try, so a missing entity
        ' throws KeyNotFoundException straight to the caller instead of returning False, and
        ' neither changingEvt nor chngCancelEvt is raised. SetDefaultDynamicEffect only calls
        ' here after checking ContainsKey.
        Dim old As ModificationImpl(Of EntityT, EffectT) = AsModImpl(cont(ent.GUID))
        'raise the changing event should the default effect be changed
        Dim e As New ModifyingDependentValueEventArgs(Of EntityT, EffectT)(old.DefaultEffect, eff, ent, context, False)
        ' Listeners see both the current default and the proposed one, and can veto before
        ' anything changes.
        If (changingEvt IsNot Nothing) Then changingEvt(who, e)
        If (e.Cancel = True) Then
            ' Cancel listeners get a new canceled-args object wrapping e, not e itself.
            If (chngCancelEvt IsNot Nothing) Then chngCancelEvt(who, New ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)(e))
            Return False
        End If
        Try 'to change the default effect value and to raise the changed event
            Dim oldEff As EffectT = old.DefaultEffect
            ' oldEff was read just before this write, so the undo step and the description
            ' keep the prior default.
            old.DefaultEffect = eff
            'check whether we need to prepare undos - either if we have to raise the event to report to whomever might listen,
            'or because we have an undo pack passed in
            Dim doEvt As Boolean = (undos IsNot Nothing OrElse changedEvt IsNot Nothing)
            ' The description is built only when the pack is created here; undos is ByVal, so
            ' this pack only reaches changedEvt. The text relies on EffectT.ToString():
            ' changing a default from 1 to 2 ends in " from 1 to 2".
            If (doEvt AndAlso undos Is Nothing) Then undos = New UndoPack("Change of default dynamic effect modifier on " & ent.GetTypeAndIDString() &
                                                                          " for " & who.GetTypeAndIDString(True) &
                                                                          " from " & oldEff.ToString() & " to " & eff.ToString())
            ' The undo step holds the old and new default and the entity, with no date, unlike
            ' the dated change.
            If (doEvt) Then undos.Add(New UndoablePropertyChange(who, prop, oldEff, eff, ent))
            If (changedEvt IsNot Nothing) Then changedEvt(who, New ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)(e, undos))
        Catch ex As Exception 'if we have no exception listener, just fail silently after resetting
            ' Without chngCancelEvt the exception is swallowed and only the False result
            ' signals it.
            If (chngCancelEvt IsNot Nothing) Then
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.ERROR)
                chngCancelEvt(who, New ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)(e))
            End If
            Return False
        End Try
        ' Raised only after a successful change; a veto or failure returns before reaching it.
        who.RaisePropertyChanged(prop.Name)
        Return True
    End Function

    ''' <summary>
    ''' Protected utility function that sets/adds/changes the default dynamic effect modifier <paramref name="defEff"/> 
    ''' on the entity <paramref name="ent"/> through the container <paramref name="cont"/>.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, Modification(Of EntityT, EffectT)) 
    ''' instance to add to.</param>
    ''' <param name="ent">Entity to add/change the default effect for.</param>
    ''' <param name="defEff">EffectT, the default effect to add.</param>
    ''' <param name="defDynEff">EffectT, the default dynamic effect to add.</param>
    ''' <param name="addingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="addedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="addCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the modifier; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the modifier has been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change when changing an existing modifier.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function SetDefaultDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
                (ByVal who As SuboptT,
                 ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
                 ByVal ent As EntityT, ByVal defEff As EffectT, ByVal defDynEff As EffectT,
                 ByVal addingEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                 ByVal addedEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)),
                 ByVal addCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)),
                 ByVal changingEvt As EventHandler(Of SuboptT, ModifyingDependentValueEventArgs(Of EntityT, EffectT)),
                 ByVal changedEvt As EventHandler(Of SuboptT, ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)),
                 ByVal chngCancelEvt As EventHandler(Of SuboptT, ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)),
                 ByVal prop As PropertyInfo, Optional ByVal context As String = "Default dynamic effect change",
                 Optional ByVal undos As IUndoPack = Nothing) As Boolean
        'handle setting/changing existing or adding new accordingly
        If (cont.ContainsKey(ent.GUID)) Then Return ChangeDefaultDynamicEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, defDynEff,
                                                                                                changingEvt, changedEvt, chngCancelEvt, prop,
                                                                                                context, undos)
        ' When the entry exists, only defDynEff is applied and defEff is ignored; defEff is
        ' used only when the entry is created here. The same prop reports both the add and the
        ' change path.
        Return AddEffects(Of SuboptT, EntityT, EffectT, Modification(Of EntityT, EffectT))(who, cont,
                                    CType(New ModificationImpl(Of EntityT, EffectT)(ent, CType(who, TechnologySuboption), defEff, defDynEff), Modification(Of EntityT, EffectT)),
                                    addingEvt, addedEvt, addCancelEvt, prop, context, undos)
    End Function

    ''' <summary>
    ''' Protected utility function that changes the dynamic effect modifier <paramref name="eff"/> for the given modifiers set and entity,
    ''' starting on date <paramref name="d"/>, onwards, effective until changed again.
    ''' </summary>
    ''' <typeparam name="SuboptT">Type of the parent suboption, must extend TechnologySuboption.</typeparam>
    ''' <typeparam name="EntityT">Type of the entities for which the effects are associated.</typeparam>
    ''' <typeparam name="EffectT">Type of the effects to remove.</typeparam>
    ''' <param name="who">Instance on which the function is called.</param>
    ''' <param name="cont">Dictionary(Of Guid, Modification(Of EntityT, EffectT)) 
    ''' instance to add to.</param>
    ''' <param name="ent">Entity for which to add/change the dynamic effect.</param>
    ''' <param name="d">Date, starting from which to change the effect to <paramref name="eff"/>.</param>
    ''' <param name="eff">EffectT, the modifier effect to change to from date <paramref name="d"/>, and onwards.</param>
    ''' <param name="changingEvt">Event raised before beginning to change the effects; triggers cancel-ability</param>
    ''' <param name="changedEvt">Event raised after the effects have been changed, which triggers undo handling.</param>
    ''' <param name="chngCancelEvt">Event raised when the effect change is canceled, and which gives the callee a chance
    ''' to clean things up and report to whatever else is appropriate.</param>
    ''' <param name="prop">PropertyInfo, containing the property to change.</param>
    ''' <param name="context">Optional, String, describing the context in which the modification is done</param>
    ''' <param name="undos">Optional, <see cref="IUndoPack"/> that will be populated with an undo object if the operation succeeds.</param>
    ''' <returns>bool, whether the function succceded or not.</returns>
    Protected Shared Function ChangeDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT,
        ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
        ByVal ent As EntityT, ByVal d As Date, ByVal eff As EffectT,
        ByVal changingEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)),
        ByVal changedEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)),
        ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)),
        ByVal prop As PropertyInfo, Optional ByVal context As String = "Dynamic effect change", Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Runs before any event and outside the Try. Anything it throws reaches the caller
        ' directly, with no cancel event raised and nothing changed.
        who.TestDateValue(d)
        'raise the adding event should the modifier be added
        Dim e As New ChangingDatedEffectEventArgs(Of EntityT, EffectT)(ent, d, eff, Nothing, context, False)
        ' The args carry the entity, date and new effect, and listeners may veto before the
        ' container is read.
        If (changingEvt IsNot Nothing) Then changingEvt(who, e)
        If (e.Cancel = True) Then
            If (chngCancelEvt IsNot Nothing) Then chngCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(e))
            Return False
        End If
        Try 'to change the effect value and to raise the changed event
            ' Unlike ChangeDefaultDynamicEffect, the lookup is inside the Try and runs after
            ' listeners have already approved the change. A missing entity is reported through
            ' chngCancelEvt with the KeyNotFoundException message and returns False.
            Dim old As ModificationImpl(Of EntityT, EffectT) = AsModImpl(cont(ent.GUID))
            Dim oldEff As EffectT = old(d)
            ' The new effect applies from d onwards until changed again. oldEff was read at d
            ' before this write, so the undo step and description hold the value that was in
            ' force at d.
            old.DynamicEffects(d) = eff
            'check whether we need to create and fill the undopack
            'check whether we need to prepare undos - either if we have to raise the event to report to whomever might listen,
            'or because we have an undo pack passed in
            Dim doEvt As Boolean = (undos IsNot Nothing OrElse changedEvt IsNot Nothing)
            ' ToShortDateString follows the current culture, so the date in this description
            ' varies with the machine's regional settings.
            If (doEvt AndAlso undos Is Nothing) Then undos = New UndoPack("Change of dynamic effect modifier on " & ent.GetTypeAndIDString() &
                                                                          " for " & who.GetTypeAndIDString(True) &
                                                                          " at date " & d.ToShortDateString() &
                                                                          " from " & oldEff.ToString() & " to " & eff.ToString())
            If (doEvt) Then
                ' d is stored with the undo step so undoing targets the same date rather than
                ' the default effect.
                undos.Add(New UndoablePropertyChange(who, prop, oldEff, eff, ent, d))
            End If
            ' changedEvt wraps the original args together with the pack, after the new value
            ' is in place.
            If (changedEvt IsNot Nothing) Then changedEvt(who, New ChangedDatedEffectEventArgs(Of EntityT, EffectT)(e, undos))
        Catch ex As Exception 'if we have no exception listener, just fail silently after resetting
            ' Without chngCancelEvt the exception is swallowed and only the False result
            ' signals it.
            If (chngCancelEvt IsNot Nothing) Then
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.ERROR)
                chngCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(e))
            End If
            Return False
        End Try
        ' Raised only after a successful change; a veto or failure returns before reaching it.
        who.RaisePropertyChanged(prop.Name)
        Return True
    End Function

End Class
