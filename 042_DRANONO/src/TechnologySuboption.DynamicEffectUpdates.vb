Imports TMO.DSS.Provider
Imports R = DRANONO.My.Resources

Imports System.Reflection
Imports Common
Imports Common.Collections
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Numeric
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Partial Public MustInherit Class TechnologySuboption
   Inherits Entity

#Region " Class variables "

#End Region ' Class variables

#Region " Methods "

#Region " Dynamic effect change methods "

   ''' <summary>Adds a dynamic effect modification to the salvage values matrix.</summary>
   ''' <param name="who">The technology suboption doing the creating; owns <paramref name="cont"/>.</param>
   ''' <param name="cont"><see cref="Dictionary(Of TOut, TIn)"/> containing all of <paramref name="who"/>'s 
   ''' modifications.</param>
   ''' <param name="ent"><see cref="Modification(Of EntityT, EffectT)"/>'s <paramref name="entity"/> to apply effect to.
   ''' </param>
   ''' <param name="d">The date of this value.</param>
   ''' <param name="eff">The modification's effect value, in <paramref name="d"/>'s increment.</param>
   ''' <param name="defEffect">The effect to use if the specific effect isn't available.</param>
   ''' <param name="addingDynModEvt">The event that fires before a dynamic effect can be added and can be cancelled to
   ''' prevent the effect from being removed.</param>
   ''' <param name="addedDynModEvt">The event that fires after a dynamic effect is added.</param>
   ''' <param name="addDynModCancelEvt">The event that fires when a dynamic effect is to be added but was cancelled by
   ''' the canceling event.</param>
   ''' <param name="prop">The <see cref="PropertyInfo"/> object that describes the property to change.</param>
   ''' <param name="removeFunc">The function to call when removing the dynamic effect.</param>
   ''' <param name="context">The contents of <see cref="ICoreUndoable.RedoText"/> and <see cref="ICoreUndoable.UndoText"/>.
   ''' </param>
   ''' <param name="undos">The undo pack to use when setting and storing undo objects.  Leave this as <c>Nothing</c> if
   ''' individual add undo items are desired.</param>
   ''' <returns>True if the change happened, false if it didn't (which means that the event was canceled).</returns>
   Protected Shared Function AddDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), _
         ent As EntityT, _
         d As Date, _
         eff As EffectT, _
         defEffect As EffectT, _
         addingDynModEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)), _
         addedDynModEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)), _
         addDynModCancelEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)), _
         prop As PropertyInfo, _
         removeFunc As BinaryFunction(Of Boolean, EntityT, Date), _
         Optional context As String = "Dynamic effect addition", _
         Optional undos As IUndoPack = Nothing) As Boolean

      ' This check runs before any event is raised and outside the Try, so its outcome for a bad
      ' date is never reported through the cancel event.
      who.TestDateValue(d)
      ' Handlers set Cancel on this instance. The same instance is later wrapped for the added and
      ' canceled events, so those events see the same entity, date and value.
      Dim evtArgs As New ChangingDatedEffectEventArgs(Of EntityT, EffectT)(ent, d, eff, Nothing, context, False)
      ' The indexer throws if the entity has no modification in cont, so callers must ensure one
      ' exists. SetDynamicEffect adds the modification itself instead of calling here in that
      ' case.
      Dim mi As ModificationImpl(Of EntityT, EffectT) = AsModImpl(Of EntityT, EffectT)(cont(ent.GUID))
      If addingDynModEvt IsNot Nothing Then
         addingDynModEvt(who, evtArgs)
      End If
      ' On cancel the store is untouched. The cancel event reuses the same args, and the caller
      ' only sees False.
      If evtArgs.Cancel Then
         If addDynModCancelEvt IsNot Nothing Then addDynModCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(evtArgs))
         Return False
      End If

      ' Everything from the store write to the added event is covered. An exception here is
      ' reported through the cancel event, if one is given, and returns False instead of being
      ' rethrown.
      Try

         ' Add to data store.
         mi.DynamicEffects(d) = eff

         ' Raise the added events.  Also, allow for the potential that we don't have an undo pack to work with.
         Dim addToPack As Boolean = (undos IsNot Nothing) OrElse (addedDynModEvt IsNot Nothing)
         ' A pack is created here only when a listener exists and the caller gave none, so the
         ' added event always receives one. If neither a pack nor a listener is given, no undo is
         ' recorded at all.
         If addToPack AndAlso (undos Is Nothing) Then undos = New UndoPack("Addition of dynamic effect modifier on " & ent.GetTypeAndIDString() & " for " & who.GetTypeAndIDString(True) & " at date " & d.ToShortDateString & " with value " & eff.ToString)
         ' The undo item carries removeFunc so that undoing the addition can take the effect at d
         ' back out.
         If addToPack Then undos.Add(New UndoableDynamicEffectAddition(Of EntityT, EffectT)(who, ent, prop, eff, d, removeFunc, ""))

         If addedDynModEvt IsNot Nothing Then addedDynModEvt(who, New ChangedDatedEffectEventArgs(Of EntityT, EffectT)(evtArgs, undos))
      Catch ex As Exception
         ' Don't have to rollback anything since the effect change occurs last.

         If addDynModCancelEvt IsNot Nothing Then
            ' With no cancel listener, a failure shows only as the False return, and the exception
            ' text is lost.
            evtArgs.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
            addDynModCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(evtArgs))
         End If
         Return False
      End Try

      ' This is raised only after success and outside the Try, so exceptions from property-change
      ' handlers reach the caller.
      who.RaisePropertyChanged(prop.Name)

      Return True
   End Function

   ''' <summary>Sets a dynamic effect in the matrix, whether it's adding, changing, or no change at all.</summary>
   ''' <param name="who">The technology suboption doing the creating; owns <paramref name="cont"/>.</param>
   ''' <param name="cont"><see cref="Dictionary(Of TOut, TIn)"/> containing all of <paramref name="who"/>'s 
   ''' modifications.</param>
   ''' <param name="ent"><see cref="Modification(Of EntityT, EffectT)"/>'s <paramref name="entity"/> to apply effect to.
   ''' </param>
   ''' <param name="d">The date of this value.</param>
   ''' <param name="eff">The modification's effect value, in <paramref name="d"/>'s increment.</param>
   ''' <param name="defEffect">The effect to use if the specific effect isn't available.</param>
   ''' <param name="addingEffEvt">The event that fires before a modification can be added and can be canceled to prevent
   ''' the modification from being added.</param>
   ''' <param name="addedEffEvt">The event that fires after a modification is added.</param>
   ''' <param name="addEffCancelEvt">The event that fires when a modification is to be added but was canceled by a 
   ''' canceling event.</param>
   ''' <param name="addingDynModEvt">The event that fires before a dynamic effect can be added and can be cancelled to
   ''' prevent the effect from being removed.</param>
   ''' <param name="addedDynModEvt">The event that fires after a dynamic effect is added.</param>
   ''' <param name="addDynModCancelEvt">The event that fires when a dynamic effect is to be added but was cancelled by
   ''' the canceling event.</param>
   ''' <param name="changingDynModEvt">The event that fires before a dynamic effect can be changed and can be cancelled
   ''' to prevent the effect from being removed.</param>
   ''' <param name="changedDynModEvt">The event that fires after a dynamic effect is changed.</param>
   ''' <param name="chngCancelDynModEvt">The event that fires when a dynamic effect is to be changed but was cancelled by
   ''' the canceling event.</param>
   ''' <param name="prop">The <see cref="PropertyInfo"/> object that describes the property to change.</param>
   ''' <param name="removeDynEffFunc">The function to call when removing the dynamic effect.</param>
   ''' <param name="context">The contents of <see cref="ICoreUndoable.RedoText"/> and <see cref="ICoreUndoable.UndoText"/>.
   ''' </param>
   ''' <param name="undos">The undo pack to use when setting and storing undo objects.  Leave this as <c>Nothing</c> if
   ''' individual change undo items are desired.</param>
   ''' <returns>True if the change happened, false if it didn't (which means that the event was canceled).</returns>
   Protected Shared Function SetDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), _
         ent As EntityT, _
         d As Date, eff As EffectT, _
         defEffect As EffectT, _
         addingEffEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)), _
         addedEffEvt As EventHandler(Of SuboptT, SingleValueWithUndoEventArgs(Of EntityT)), _
         addEffCancelEvt As EventHandler(Of SuboptT, SingleValueCancelEventArgs(Of EntityT)), _
         addingDynModEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)), _
         addedDynModEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)), _
         addDynModCancelEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)), _
         changingDynModEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)), _
         changedDynModEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)), _
         chngCancelDynModEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)), _
         prop As PropertyInfo, _
         removeDynEffFunc As BinaryFunction(Of Boolean, EntityT, Date), _
         Optional context As String = "Dynamic effect change", _
         Optional undos As IUndoPack = Nothing) As Boolean

      ' When the entity has no modification yet, a new one with defEffect for both defaults is
      ' built, and the dynamic effect is put on it before the whole modification goes through
      ' AddEffects. In that case the modification-level events fire, not the dynamic-effect
      ' events.
      If Not cont.ContainsKey(ent.GUID) Then
         ' There is no dictionary pairing for this key - it's a new pair, so add it.
         Dim mod0 As New ModificationImpl(Of EntityT, EffectT)(ent, who, defEffect, defEffect)
         mod0.DynamicEffects(d) = eff
         Return AddEffects(Of SuboptT, EntityT, EffectT, Modification(Of EntityT, EffectT))(who, cont, mod0, addingEffEvt, addedEffEvt, addEffCancelEvt, prop, context, undos)
      ElseIf Not cont(ent.GUID).DynamicEffects.ContainsKey(d) Then
         ' The modification exists, but the dynamic effect does not.
         Return AddDynamicEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, d, eff, defEffect, addingDynModEvt, addedDynModEvt, addDynModCancelEvt, prop, removeDynEffFunc, context, undos)
      End If

      ' This path is used when both the modification and the date already exist. defEffect and the
      ' add events are not used on it.
      Return ChangeDynamicEffect(Of SuboptT, EntityT, EffectT)(who, cont, ent, d, eff, changingDynModEvt, changedDynModEvt, chngCancelDynModEvt, prop, context, undos)
   End Function

   ''' <summary>Removes a dynamic effect modification from a matrix.</summary>
   ''' <param name="who">The technology suboption doing the creating; owns <paramref name="cont"/>.</param>
   ''' <param name="cont"><see cref="Dictionary(Of TOut, TIn)"/> containing all of <paramref name="who"/>'s 
   ''' modifications.</param>
   ''' <param name="ent"><see cref="Modification(Of EntityT, EffectT)"/>'s <paramref name="entity"/> to apply effect to.
   ''' </param>
   ''' <param name="d">The date of this value.</param>
   ''' <param name="removingEffEvt">The event that fires before a dynamic effect can be removed and can be cancelled to
   ''' prevent the effect from being removed.</param>
   ''' <param name="removedEffEvt">The event that fires after a dynamic effect is removed.</param>
   ''' <param name="removeEffCancelEvt">The event that fires when a dynamic effect is to be removed but was cancelled by
   ''' the canceling event.</param>
   ''' <param name="prop">The <see cref="PropertyInfo"/> object that describes the property to change.</param>
   ''' <param name="removeFunc">The function to call when removing the dynamic effect.</param>
   ''' <param name="context">The contents of <see cref="ICoreUndoable.RedoText"/> and 
   ''' <see cref="ICoreUndoable.UndoText"/>.</param>
   ''' <param name="undos">The undo pack to use when setting and storing undo objects.  Leave this as <c>Nothing</c> if
   ''' individual remove undo items are desired.</param>
   ''' <returns>True if the change happened, false if it didn't (which means that the event was canceled).</returns>
   Protected Shared Function RemoveDynamicEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), _
         ent As EntityT, _
         d As Date, _
         removingEffEvt As EventHandler(Of SuboptT, ChangingDatedEffectEventArgs(Of EntityT, EffectT)), _
         removedEffEvt As EventHandler(Of SuboptT, ChangedDatedEffectEventArgs(Of EntityT, EffectT)), _
         removeEffCancelEvt As EventHandler(Of SuboptT, ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)), _
         prop As PropertyInfo, _
         removeFunc As BinaryFunction(Of Boolean, EntityT, Date), _
         Optional context As String = "Dynamic effect removal", _
         Optional undos As IUndoPack = Nothing) As Boolean

      ' Like the addition, this throws if the entity has no modification in cont.
      Dim mi As ModificationImpl(Of EntityT, EffectT) = AsModImpl(Of EntityT, EffectT)(cont(ent.GUID))
      ' A missing date returns False without raising any event, which is the same result a cancel
      ' gives.
      If Not mi.DynamicEffects.ContainsKey(d) Then Return False

      ' The value is read before removal so that the events and the undo item can carry it.
      Dim eff As EffectT = mi(d)
      Dim evtArgs As New ChangingDatedEffectEventArgs(Of EntityT, EffectT)(ent, d, eff, Nothing, context, False)
      If removingEffEvt IsNot Nothing Then
         removingEffEvt(who, evtArgs)
      End If
      If evtArgs.Cancel Then
         If removeEffCancelEvt IsNot Nothing Then removeEffCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(evtArgs))
         Return False
      End If

      Try

         ' Remove from data store.
         mi.DynamicEffects.Remove(d)

         ' Raise the removed events.  Also, allow for the potential that we don't have an undo pack to work with.
         Dim addToPack As Boolean = (undos IsNot Nothing) OrElse (removedEffEvt IsNot Nothing)
         If addToPack AndAlso (undos Is Nothing) Then undos = New UndoPack("Removal of dynamic effect modifier on " & ent.GetTypeAndIDString() & " for " & who.GetTypeAndIDString(True) & " at date " & d.ToShortDateString & " with value " & eff.ToString)
         ' The removal undo gets the old value and date so that undoing it can put the effect
         ' back.
         If addToPack Then undos.Add(New UndoableDynamicEffectRemoval(Of EntityT, EffectT)(who, ent, prop, eff, d, removeFunc, ""))

         If removedEffEvt IsNot Nothing Then removedEffEvt(who, New ChangedDatedEffectEventArgs(Of EntityT, EffectT)(evtArgs, undos))
      Catch ex As Exception
         ' Don't have to rollback anything since the effect change occurs last.

         If removeEffCancelEvt IsNot Nothing Then
            evtArgs.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
            removeEffCancelEvt(who, New ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)(evtArgs))
         End If
         Return False
      End Try

      who.RaisePropertyChanged(prop.Name)

      Return True
   End Function

   ''' <summary>Updates all the dynamic effects after a change to the start date and/or units.</summary>
   ''' <typeparam name="SuboptT">The type of the <paramref name="who"/>.</typeparam>
   ''' <typeparam name="EntityT">The type of the <see cref="ModificationImpl(Of EntityT,EffectT).Entity">entity</see>
   ''' receiving the effect.</typeparam>
   ''' <typeparam name="EffectT">The type of the effect.</typeparam>
   ''' <param name="who">The suboption wishing to raise this event.</param>
   ''' <param name="modCol">The modification collection to update.</param>
   ''' <param name="oldStart">The start date before the change.</param>
   ''' <param name="oldUnits">The time units before the change.</param>
   ''' <param name="prop">The <see cref="PropertyInfo"/> object that describes the property to change.</param>
   ''' <param name="removeFunc">The function to call when removing the dynamic effect.</param>
   ''' <param name="context">The context of the update.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Shared Sub UpdateDynamicEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         modCol As Dictionary(Of Guid, Modification(Of EntityT, EffectT)), _
         oldStart As Date, _
         oldUnits As TimeAccumulation.Units, _
         prop As PropertyInfo, _
         removeFunc As BinaryFunction(Of Boolean, EntityT, Date), _
         Optional context As String = "Dynamic effect removal", _
         Optional undos As IUndoPack = Nothing)

      ' An empty collection returns before either time provider is read.
      If modCol.Count = 0 Then Return

      ' Get some "known" constants that were updated as part of the unit/start change.
      Dim pd As Date = who.myInnerTimeProvider.EndDate
      ' The outer provider supplies the new start and increment for every moved date, while the
      ' cutoff pd comes from the inner provider.
      Dim tpo As ITimeframeProvider = who.myOuterTimeProvider

      ' Iterate over all constraint modifications and update the dynamic effects.
      For Each kvp As KeyValuePair(Of Guid, Modification(Of EntityT, EffectT)) In modCol

         ' Get the covered effects.
         Dim mi As ModificationImpl(Of EntityT, EffectT) = AsModImpl(Of EntityT, EffectT)(kvp.Value)

         ' We're only concerned with these if there are any effects.
         If mi.DynamicEffects.Count = 0 Then Continue For

         ' Update all the dynamic effects (simple Dictionary - not Range Map).
         Dim dfctsTemp As New Dictionary(Of Integer, EffectT)(mi.DynamicEffects.Count)
         ' Removals are collected first and done after this loop because RemoveDynamicEffect
         ' deletes from mi.DynamicEffects, which cannot change while it is being enumerated.
         Dim remds As New List(Of Date)(mi.DynamicEffects.Count)
         For Each kvpMa As KeyValuePair(Of Date, EffectT) In mi.DynamicEffects
            ' Prep for a maybe removal.
            Dim offCnt As Integer = TimeframeProviderHelper.NumTimeIntervals(oldStart, kvpMa.Key, oldUnits, True)
            Dim dt As Date = tpo.IncrementDate(tpo.StartDate, offCnt)
            ' pd is the inner provider's end date, read after the change. Effects whose moved date
            ' falls on or after it are dropped rather than moved.
            If dt >= pd Then
               remds.Add(kvpMa.Key)
            Else
               ' Entries are keyed by offset, so two old dates that map to the same offset
               ' collapse into one, and the one enumerated later wins.
               dfctsTemp(offCnt) = kvpMa.Value
            End If
         Next
         ' Remove the old dynamic effects with the proper event firing.
         For Each dt As Date In remds
            ' No removing event is passed, so nothing can cancel these removals. Each one is
            ' recorded in undos under its old date, but only when a pack was supplied, because
            ' addToPack is False when both the pack and the removed event are Nothing.
            RemoveDynamicEffect(Of SuboptT, EntityT, EffectT)(who, modCol, mi.Entity, dt, Nothing, Nothing, Nothing, prop, removeFunc, context, undos)
         Next
         ' Add the valid converted new, updated dynamic effects, also with the proper event firing.
         mi.DynamicEffects.Clear()
         ' The surviving effects are written back with no events and no undo entries; only the
         ' removals above are undoable. Clear runs first so that old keys whose dates moved do not
         ' remain beside their new keys.
         For Each kvpMa As KeyValuePair(Of Integer, EffectT) In dfctsTemp
            mi.DynamicEffects(tpo.IncrementDate(tpo.StartDate, kvpMa.Key)) = kvpMa.Value
         Next

      Next

   End Sub

   ''' <summary>Updates a range effect matrix when the units change.</summary>
   ''' <param name="who">The suboption to use when setting and storing undo objects.</param>
   ''' <param name="modCol">The modification collection to update.</param>
   ''' <param name="oldUnits">The time units before the change.</param>
   ''' <param name="implProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' implementation.</param>
   ''' <param name="sustProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' sustainment.</param>
   ''' <param name="salvProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' salvage.</param>
   ''' <param name="context">The context of the update.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Shared Sub UpdateMatrixForUnitChange(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         modCol As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)), _
         oldUnits As TimeAccumulation.Units, _
         implProp As PropertyInfo, sustProp As PropertyInfo, salvProp As PropertyInfo, _
         Optional context As String = "Update matrix effects", _
         Optional undos As IUndoPack = Nothing)

      If modCol.Count = 0 Then Return
      Dim tpin As ITimeframeProvider = who.myInnerTimeProvider
      ' Only the units are compared, so a start-date-only change returns here and is handled by
      ' UpdateMatrixForStartDateChange.
      Dim unitsChanged As Boolean = (tpin.TimeUnits <> oldUnits)

      ' If nothing in the inner frame changed, then get outta here.
      If Not unitsChanged Then Return

      ' Ensure that there is an undo pack available for setting and storing undo objects.
      Dim addPackAfter As Boolean = False
      ' Without a caller pack, a local IgnoreFurtherAdds pack is used, so the per-effect updates
      ' still have somewhere to record their undos.
      If undos Is Nothing Then
         undos = New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in time units.", ICompoundUndoable.BehaviorType.Sequential)
      ElseIf undos.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
         ' A caller pack that still accepts adds gets a nested IgnoreFurtherAdds pack, pushed as
         ' the load pack so the per-effect undos land inside it. It is popped at the end of this
         ' method.
         Dim under As New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in time units.", ICompoundUndoable.BehaviorType.Sequential)
         undos.Add(under)
         undos.PushLoadPack(under)
         addPackAfter = True
      End If

      ' Prep to call the generic effect change method.
      Dim args() As Object = {Nothing, Nothing, Nothing, undos}

      ' Iterate over all matrix modifications and update all three entries if applicable.
      For Each kvp As KeyValuePair(Of Guid, EffectMatrix(Of EntityT, EffectT)) In modCol
         Dim em As EffectMatrixImpl(Of EntityT, EffectT) = AsMatrixImpl(Of EntityT, EffectT)(kvp.Value)
         ' The same args array is reused for every modification. Slot 0 is overwritten with the
         ' current entity, and slot 3 always holds the pack chosen above.
         args(0) = kvp.Value.Entity

         ' Update all the effects in this particular modification if applicable.
         If em.ImplementationEffects.Count > 0 Then
            ' Each of the three effect sets is updated only when it is non-empty, using its own
            ' default and PropertyInfo so that each undo targets the matching property.
            PerformMatrixUpdateForUnitChange(Of SuboptT, EffectT)(who, em.ImplementationEffects, em.DefaultImplementationEffect, oldUnits, implProp, args)
         End If
         If em.SustainmentEffects.Count > 0 Then
            PerformMatrixUpdateForUnitChange(Of SuboptT, EffectT)(who, em.SustainmentEffects, em.DefaultSustainmentEffect, oldUnits, sustProp, args)
         End If
         If em.SalvageEffects.Count > 0 Then
            PerformMatrixUpdateForUnitChange(Of SuboptT, EffectT)(who, em.SalvageEffects, em.DefaultSalvageEffect, oldUnits, salvProp, args)
         End If

      Next

      ' The pop happens only when this method pushed the pack. A caller pack that was already
      ' IgnoreFurtherAdds is used directly and left as it was.
      If addPackAfter Then undos.PopLoadPack()
   End Sub

   ''' <summary>Updates a range effect matrix when the number of intervals changes.</summary>
   ''' <param name="who">The suboption to use when setting and storing undo objects.</param>
   ''' <param name="modCol">The modification collection to update.</param>
   ''' <param name="oldNumInts">The number of time intervals before the change.</param>
   ''' <param name="implProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' implementation.</param>
   ''' <param name="sustProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' sustainment.</param>
   ''' <param name="salvProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' salvage.</param>
   ''' <param name="context">The context of the update.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Shared Sub UpdateMatrixForNumIntervalsChange(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         modCol As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)), _
         oldNumInts As Integer, _
         implProp As PropertyInfo, sustProp As PropertyInfo, salvProp As PropertyInfo, _
         Optional context As String = "Update matrix effects", _
         Optional undos As IUndoPack = Nothing)

      If modCol.Count = 0 Then Return
      Dim tpin As ITimeframeProvider = who.myInnerTimeProvider
      ' Only shrinking matters. For example, going from 12 to 8 intervals proceeds, while 8 to 12
      ' or an unchanged count returns before any pack is created.
      Dim newNumInts As Integer = tpin.NumTimeIntervals

      ' If we aren't making the inner timeframe smaller, then get outta here.
      If newNumInts >= oldNumInts Then Return

      ' Ensure that there is an undo pack available for setting and storing undo objects.
      Dim addPackAfter As Boolean = False
      If undos Is Nothing Then
         ' The pack handling follows UpdateMatrixForUnitChange: a local pack when none is given,
         ' and a nested pushed pack when the caller's pack still accepts adds.
         undos = New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in the number of intervals.", ICompoundUndoable.BehaviorType.Sequential)
      ElseIf undos.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
         Dim under As New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in the number of intervals.", ICompoundUndoable.BehaviorType.Sequential)
         undos.Add(under)
         undos.PushLoadPack(under)
         addPackAfter = True
      End If

      ' Prep to call the generic effect change method.
      Dim args() As Object = {Nothing, Nothing, Nothing, undos}

      ' Iterate over all matrix modifications and update all three entries if applicable.
      For Each kvp As KeyValuePair(Of Guid, EffectMatrix(Of EntityT, EffectT)) In modCol
         Dim em As EffectMatrixImpl(Of EntityT, EffectT) = AsMatrixImpl(Of EntityT, EffectT)(kvp.Value)
         args(0) = kvp.Value.Entity

         ' Update all the effects in this particular modification if applicable.
         If em.ImplementationEffects.Count > 0 Then
            PerformMatrixUpdateForNumIncrementsChange(Of SuboptT, EffectT)(who, em.ImplementationEffects, em.DefaultImplementationEffect, oldNumInts, implProp, args)
         End If
         If em.SustainmentEffects.Count > 0 Then
            PerformMatrixUpdateForNumIncrementsChange(Of SuboptT, EffectT)(who, em.SustainmentEffects, em.DefaultSustainmentEffect, oldNumInts, sustProp, args)
         End If
         If em.SalvageEffects.Count > 0 Then
            PerformMatrixUpdateForNumIncrementsChange(Of SuboptT, EffectT)(who, em.SalvageEffects, em.DefaultSalvageEffect, oldNumInts, salvProp, args)
         End If

      Next

      ' This pops only the pack pushed above.
      If addPackAfter Then undos.PopLoadPack()
   End Sub

   ''' <summary>Updates a range effect matrix when the start date changes.</summary>
   ''' <param name="who">The suboption to use when setting and storing undo objects.</param>
   ''' <param name="modCol">The modification collection to update.</param>
   ''' <param name="oldStartDt">The start date before the change.</param>
   ''' <param name="implProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' implementation.</param>
   ''' <param name="sustProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' sustainment.</param>
   ''' <param name="salvProp">The <see cref="PropertyInfo"/> object that describes the property to change for the
   ''' salvage.</param>
   ''' <param name="context">The context of the update.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Shared Sub UpdateMatrixForStartDateChange(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         modCol As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)), _
         oldStartDt As Date, _
         implProp As PropertyInfo, sustProp As PropertyInfo, salvProp As PropertyInfo, _
         Optional context As String = "Update matrix effects", _
         Optional undos As IUndoPack = Nothing)

      If modCol.Count = 0 Then Return
      Dim tpin As ITimeframeProvider = who.myInnerTimeProvider
      ' Only the inner provider's start is compared, so a change to units or interval count alone
      ' returns here.
      Dim newStart As Date = tpin.StartDate

      ' If nothing in the inner frame changed, then get outta here.
      If newStart = oldStartDt Then Return

      ' Ensure that there is an undo pack available for setting and storing undo objects.
      Dim addPackAfter As Boolean = False
      If undos Is Nothing Then
         undos = New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in start date.", ICompoundUndoable.BehaviorType.Sequential)
      ElseIf undos.Behavior <> ICompoundUndoable.BehaviorType.Sequential Then
         Dim under As New UndoPack("Update of matrix effects for " & who.GetTypeAndIDString(True) & " for change in start date.", ICompoundUndoable.BehaviorType.Sequential)
         undos.Add(under)
         undos.PushLoadPack(under)
         addPackAfter = True
      End If

      ' Prep to call the generic effect change method.
      Dim args() As Object = {Nothing, Nothing, Nothing, undos}

      ' Iterate over all matrix modifications and update all three entries if applicable.
      For Each kvp As KeyValuePair(Of Guid, EffectMatrix(Of EntityT, EffectT)) In modCol
         Dim em As EffectMatrixImpl(Of EntityT, EffectT) = AsMatrixImpl(Of EntityT, EffectT)(kvp.Value)
         args(0) = kvp.Value.Entity

         ' Update all the effects in this particular modification if applicable.
         If em.ImplementationEffects.Count > 0 Then
            PerformMatrixUpdateForStartDateChange(Of SuboptT, EffectT)(who, em.ImplementationEffects, em.DefaultImplementationEffect, oldStartDt, implProp, args)
         End If
         If em.SustainmentEffects.Count > 0 Then
            PerformMatrixUpdateForStartDateChange(Of SuboptT, EffectT)(who, em.SustainmentEffects, em.DefaultSustainmentEffect, oldStartDt, sustProp, args)
         End If
         If em.SalvageEffects.Count > 0 Then
            PerformMatrixUpdateForStartDateChange(Of SuboptT, EffectT)(who, em.SalvageEffects, em.DefaultSalvageEffect, oldStartDt, salvProp, args)
         End If

      Next

      ' This pops only the pack pushed above.
      If addPackAfter Then undos.PopLoadPack()
   End Sub

   ''' <summary>Updates all the dynamic effects after a change to the start date and/or units.</summary>
   ''' <typeparam name="SuboptT">The type of the <paramref name="who"/>.</typeparam>
   ''' <typeparam name="EntityT">The type of the <see cref="EntityEffectMap(Of EntityT, EffectT).Entity">entity</see>
   ''' receiving the effect.</typeparam>
   ''' <typeparam name="EffectT">The type of the effect.</typeparam>
   ''' <param name="who">The suboption wishing to raise this event.</param>
   ''' <param name="modCol">The modification collection to update.</param>
   ''' <param name="oldStart">The start date before the change.</param>
   ''' <param name="oldUnits">The time units before the change.</param>
   ''' <param name="context">The context of the update.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Shared Sub UpdateMapEffects(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT)(
         who As SuboptT, _
         modCol As Dictionary(Of Guid, EffectMap(Of EntityT, EffectT)), _
         oldStart As Date, _
         oldUnits As TimeAccumulation.Units, _
         effDataProp As PropertyInfo, _
         Optional context As String = "Dynamic effect removal", _
         Optional undos As IUndoPack = Nothing)

      ' pd is read after this check, so an empty collection never touches the time provider.
      If modCol.Count = 0 Then Return

      ' Get some "known" constants that were updated as part of the unit/start change.
      Dim pd As Date = who.myInnerTimeProvider.EndDate

      ' Iterate over all modifications and eliminate all the effects after the project end date.
      Dim dr As New DateRange
      ' The DateRange dr is reused and reset for each map, so it must not be stored in drmNew by
      ' reference unless that is intended; it is added directly only in the branch where the old
      ' range contains it.
      For Each kvp As KeyValuePair(Of Guid, EffectMap(Of EntityT, EffectT)) In modCol

         ' Get the covered effects.
         Dim emi As EffectMapImpl(Of EntityT, EffectT) = AsMapImpl(Of EntityT, EffectT)(kvp.Value)

         ' We're only concerned with these if there are any effects.
         If emi.AllEffects.Count = 0 Then Continue For

         ' Eliminate all the effects that come after the project end date.
         ' I feel strongly that there is a way use a binary search to quickly find the start index (since the lists are
         ' sorted, so this Removal-everything-at-the-end is a special case).
         Dim allEffs As New LinkedList(Of KeyValuePair(Of Date, DateRangeMap(Of EffectT)))(emi.AllEffects)
         ' The loop walks a snapshot of AllEffects because SetEffects below replaces the entry for
         ' each key, and the live collection cannot change while it is being enumerated.
         For Each kvpMa As KeyValuePair(Of Date, DateRangeMap(Of EffectT)) In allEffs
            Dim drmOld As DateRangeMap(Of EffectT) = kvpMa.Value, drmNew As DateRangeMap(Of EffectT) = Nothing
            ' A map keyed on or after the new end date keeps drmNew as Nothing, so SetEffects
            ' receives Nothing for that key and the undo records the old map against Nothing.
            If kvpMa.Key < pd Then
               ' Make a copy of everything that is in the start and end range.
               drmNew = New DateRangeMap(Of EffectT)(True)
               ' The window runs from the map's own key to one MARGIN before pd, so every range
               ' kept here ends strictly before the new end date.
               dr.SetLowerAndUpper(kvpMa.Key, pd - DateRange.MARGIN, True)
               For Each kvpDr As KeyValuePair(Of DateRange, EffectT) In kvpMa.Value
                  ' A range wholly inside the window is copied unchanged, and a range that covers
                  ' the whole window is cut down to the window itself.
                  If dr.Contains(kvpDr.Key) Then
                     ' Add the old one if it is fully in the range.
                     drmNew.Add(kvpDr.Key, kvpDr.Value)
                  ElseIf kvpDr.Key.Contains(dr) Then
                     ' Override with the new range if the range is fully contained within the old one.
                     drmNew.Add(dr, kvpDr.Value)
                  ElseIf kvpDr.Key.OverlapsHigh(dr) OrElse kvpDr.Key.OverlapsLow(dr) Then
                     ' Otherwise, just fix the overlap region (partial overlap only - if there is no overlap, one of the
                     ' other conditions would have caught it).
                     drmNew.Add(New DateRange(MathExt.Max(kvpDr.Key.Lower, dr.Lower), MathExt.Min(kvpDr.Key.Upper, dr.Upper), True), kvpDr.Value)
                  End If
               Next
            End If

            ' Set the effect.
            emi.SetEffects(kvpMa.Key, drmNew)

            ' Add an undo to the pack.
            If undos IsNot Nothing Then undos.Add(New UndoablePropertyChange(who, effDataProp, drmOld, drmNew, emi.Entity, kvpMa.Key))

         Next

      Next

   End Sub

   ''' <summary>Updates all the dynamic effects of this suboption after a change to the start date and/or units.</summary>
   ''' <param name="oldStart">The start date before the change.</param>
   ''' <param name="oldUnits">The time units before the change.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Overridable Sub UpdateAllDynamicEffects(oldStart As Date, oldUnits As TimeAccumulation.Units, undos As IUndoPack)
   End Sub

   ''' <summary>Updates all the matrix effects of this suboption when the number of intervals changes.</summary>
   ''' <param name="oldNumIncs">The number of time intervals before the change.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Overridable Sub UpdateAllMatrixEffectsForNumIntervalsChange(oldNumIncs As Integer, undos As IUndoPack)
      ' The base class updates only the constraint matrix in _conMods. Overrides that hold other
      ' matrices must handle them as well.
      UpdateMatrixForNumIntervalsChange(Of TechnologySuboption, Constraint, Double)(Me, _conMods, oldNumIncs, CON_IMPL_VAL_PROP_WITH_UNDO, CON_SUST_VAL_PROP_WITH_UNDO, CON_SALV_VAL_PROP_WITH_UNDO, "Prune constraint effects for change in number of increments", undos)
   End Sub

   ''' <summary>Updates all the matrix effects of this suboption when the units change.</summary>
   ''' <param name="oldUnits">The time units before the change.</param>
   ''' <param name="undos">The undo pack to use.</param>
   Protected Overridable Sub UpdateAllMatrixEffectsForUnitChange(oldUnits As TimeAccumulation.Units, undos As IUndoPack)
      ' As with the interval change, only _conMods is updated here. Nothing happens unless the
      ' inner provider's units differ from oldUnits.
      UpdateMatrixForUnitChange(Of TechnologySuboption, Constraint, Double)(Me, _conMods, oldUnits, CON_IMPL_VAL_PROP_WITH_UNDO, CON_SUST_VAL_PROP_WITH_UNDO, CON_SALV_VAL_PROP_WITH_UNDO, "Move constraint effects for unit change", undos)
   End Sub

#End Region ' Dynamic effect change methods

#End Region ' Methods

End Class
