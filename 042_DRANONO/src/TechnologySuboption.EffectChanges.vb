Imports System.Reflection
Imports Common.Collections

' Written for this build from the callers in TechnologySuboption.EffectSetting.vb: the Set*Effect helpers
' there add an effect structure for an entity when it has none and otherwise hand the change to
' these, which follow ChangeDefaultDynamicEffect and ChangeDynamicEffect (changing event with
' veto, the change, an undo step and the changed event, a cancel event on failure).
Partial Public MustInherit Class TechnologySuboption

    ''' <summary>
    ''' Sets the implementation cell keyed by implDate and atDate; returns True only when the write
    ''' and any changed handler finish without a veto or an exception.
    ''' </summary>
    Protected Shared Function ChangeImplementationEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT, ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal atDate As Date,
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Implementation effect change",
         Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' The lambdas capture implDate and atDate, so the cell that is read for the old value is
        ' the same cell that is written. The string "implementation" is used only in the default
        ' undo description.
        Return ChangeMatrixEffect(who, cont, ent, eff, implDate, atDate,
                                  Function(m) m.ImplementationEffect(implDate, atDate),
                                  Sub(m, v) m.SetImplementationEffect(implDate, atDate, v),
                                  "implementation", changingEvt, changedEvt, chngCancelEvt, prop, context, undos)
    End Function

    ''' <summary>
    ''' Same path as the implementation change, but the cell's second coordinate is sustainDate and
    ''' the sustainment getter and setter are used.
    ''' </summary>
    Protected Shared Function ChangeSustainmentEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT, ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal sustainDate As Date,
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Sustainment effect change",
         Optional ByVal undos As IUndoPack = Nothing) As Boolean
        Return ChangeMatrixEffect(who, cont, ent, eff, implDate, sustainDate,
                                  Function(m) m.SustainmentEffect(implDate, sustainDate),
                                  Sub(m, v) m.SetSustainmentEffect(implDate, sustainDate, v),
                                  "sustainment", changingEvt, changedEvt, chngCancelEvt, prop, context, undos)
    End Function

    ''' <summary>
    ''' Same path again, with salvageDate as the second coordinate and the salvage getter and
    ''' setter.
    ''' </summary>
    Protected Shared Function ChangeSalvageEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT, ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal salvageDate As Date,
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Salvage effect change",
         Optional ByVal undos As IUndoPack = Nothing) As Boolean
        Return ChangeMatrixEffect(who, cont, ent, eff, implDate, salvageDate,
                                  Function(m) m.SalvageEffect(implDate, salvageDate),
                                  Sub(m, v) m.SetSalvageEffect(implDate, salvageDate, v),
                                  "salvage", changingEvt, changedEvt, chngCancelEvt, prop, context, undos)
    End Function

    ''' <summary>
    ''' Changes one cell (<paramref name="implDate"/>, <paramref name="atDate"/>) of the effect matrix of
    ''' <paramref name="ent"/>, which must be in <paramref name="cont"/>: read with
    ''' <paramref name="getCell"/>, written with <paramref name="setCell"/>.
    ''' </summary>
    Private Shared Function ChangeMatrixEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT, ByVal cont As Dictionary(Of Guid, EffectMatrix(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT, ByVal implDate As Date, ByVal atDate As Date,
         ByVal getCell As Func(Of EffectMatrix(Of EntityT, EffectT), EffectT),
         ByVal setCell As Action(Of EffectMatrixImpl(Of EntityT, EffectT), EffectT), ByVal kind As String,
         ByVal changingEvt As EventHandler(Of SuboptT, ChangingEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ChangedEffectMatrixEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, ByVal context As String, ByVal undos As IUndoPack) As Boolean
        ' The last argument starts Cancel as False, so it becomes True only if a changing handler
        ' sets it.
        Dim e As New ChangingEffectMatrixEventArgs(Of EntityT, EffectT)(ent, implDate, atDate, eff, Nothing, context, False)
        ' Handlers run before the lookup in cont, so a vetoed change never touches the dictionary,
        ' even when ent has no matrix there.
        If changingEvt IsNot Nothing Then changingEvt(who, e)
        If e.Cancel Then
            If chngCancelEvt IsNot Nothing Then chngCancelEvt(who, New ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)(e))
            ' On a veto the cell keeps its value, no undo step is made and PropertyChanged is not
            ' raised.
            Return False
        End If
        Try
            ' The indexer throws KeyNotFoundException when ent.GUID has no matrix. The Catch below
            ' turns that into a cancel and a False result, so the matrix must be added before
            ' calling this.
            Dim matrix As EffectMatrix(Of EntityT, EffectT) = cont(ent.GUID)
            ' The old value is read before the write so that both the undo step and its
            ' description can carry it.
            Dim oldEff As EffectT = getCell(matrix)
            ' DirectCast throws if the stored matrix is not an EffectMatrixImpl. The write happens
            ' before the undo step and the changed event, so an exception from those reaches the
            ' Catch with the new value already in place.
            setCell(DirectCast(matrix, EffectMatrixImpl(Of EntityT, EffectT)), eff)
            ' An undo step is built only when something can receive it: a pack supplied by the
            ' caller, or a changed handler that is handed the pack.
            Dim doEvt As Boolean = (undos IsNot Nothing OrElse changedEvt IsNot Nothing)
            If doEvt AndAlso undos Is Nothing Then
                ' A pack is created only when a changed handler exists and no pack was given. For
                ' example, if EffectT is Double, changing 0.5 to 0.7 ends the description with
                ' "from 0.5 to 0.7". Convert.ToString turns Nothing into an empty string.
                undos = New UndoPack("Change of " & kind & " effect modifier on " & ent.GetTypeAndIDString() &
                                     " for " & who.GetTypeAndIDString(True) & " implemented " & implDate.ToShortDateString() &
                                     " at " & atDate.ToShortDateString() & " from " & Convert.ToString(oldEff) & " to " & Convert.ToString(eff))
            End If
            ' The step records who, prop, both values, ent and both dates, which is enough to find
            ' the same cell again.
            If doEvt Then undos.Add(New UndoablePropertyChange(who, prop, oldEff, eff, ent, implDate, atDate))
            ' The changed args wrap the same e that was given to the changing handlers, together
            ' with the pack, which may be the caller's own pack.
            If changedEvt IsNot Nothing Then changedEvt(who, New ChangedEffectMatrixEventArgs(Of EntityT, EffectT)(e, undos))
        Catch ex As Exception
            ' With no cancel handler the exception is swallowed, and only the False return reports
            ' the failure.
            If chngCancelEvt IsNot Nothing Then
                ' The exception text from ExtractFullMessage is attached to e as the cancel
                ' reason, under LogCategories.Error, before e is wrapped.
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
                chngCancelEvt(who, New ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)(e))
            End If
            Return False
        End Try
        ' This is reached only on success and runs after the changed handlers, so listeners on
        ' prop.Name see the value those handlers left.
        who.RaisePropertyChanged(prop.Name)
        Return True
    End Function

    ''' <summary>Changes the static effect of the existing modification of <paramref name="ent"/> in <paramref name="cont"/>.</summary>
    Protected Shared Function ChangeStaticEffect(Of SuboptT As TechnologySuboption, EntityT As IEntity, EffectT) _
        (ByVal who As SuboptT, ByVal cont As Dictionary(Of Guid, Modification(Of EntityT, EffectT)),
         ByVal ent As EntityT, ByVal eff As EffectT,
         ByVal changingEvt As EventHandler(Of SuboptT, ModifyingDependentValueEventArgs(Of EntityT, EffectT)),
         ByVal changedEvt As EventHandler(Of SuboptT, ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)),
         ByVal chngCancelEvt As EventHandler(Of SuboptT, ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)),
         ByVal prop As PropertyInfo, Optional ByVal context As String = "Static effect change",
         Optional ByVal undos As IUndoPack = Nothing) As Boolean
        ' Unlike the matrix path, the lookup happens before the changing event and outside the
        ' Try. A missing ent.GUID, or anything that AsModImpl throws, therefore reaches the caller
        ' as an exception rather than a cancel.
        Dim old As ModificationImpl(Of EntityT, EffectT) = AsModImpl(cont(ent.GUID))
        ' The args carry both the current static effect and the proposed one, so changing handlers
        ' can compare them.
        Dim e As New ModifyingDependentValueEventArgs(Of EntityT, EffectT)(old.StaticEffect, eff, ent, context, False)
        If changingEvt IsNot Nothing Then changingEvt(who, e)
        If e.Cancel Then
            If chngCancelEvt IsNot Nothing Then chngCancelEvt(who, New ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)(e))
            Return False
        End If
        Try
            ' The value is read again after the handlers have run, so the undo step records what
            ' was there at the moment of the write.
            Dim oldEff As EffectT = old.StaticEffect
            old.StaticEffect = eff
            Dim doEvt As Boolean = (undos IsNot Nothing OrElse changedEvt IsNot Nothing)
            ' A default pack is made only when a changed handler exists and no pack was passed in.
            ' Its description has no dates because the static effect is a single value.
            If doEvt AndAlso undos Is Nothing Then
                undos = New UndoPack("Change of static effect modifier on " & ent.GetTypeAndIDString() &
                                     " for " & who.GetTypeAndIDString(True) & " from " & Convert.ToString(oldEff) & " to " & Convert.ToString(eff))
            End If
            ' Unlike the matrix step, this undo change has no date coordinates, since only
            ' StaticEffect on the modification is replaced.
            If doEvt Then undos.Add(New UndoablePropertyChange(who, prop, oldEff, eff, ent))
            If changedEvt IsNot Nothing Then changedEvt(who, New ModifiedDependentValueWithUndoEventArgs(Of EntityT, EffectT)(e, undos))
        Catch ex As Exception
            ' As in the matrix path, a failure without a cancel handler is reported only through
            ' the False return.
            If chngCancelEvt IsNot Nothing Then
                e.CancelWithReason(ExtractFullMessage(ex, True, False), LogCategories.Error)
                chngCancelEvt(who, New ModifyDependentValueCanceledEventArgs(Of EntityT, EffectT)(e))
            End If
            Return False
        End Try
        ' Raised only after a successful write and after any changed handler has run.
        who.RaisePropertyChanged(prop.Name)
        Return True
    End Function

End Class
