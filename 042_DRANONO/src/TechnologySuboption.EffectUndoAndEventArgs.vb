' Restores effects removed from one entity on a technology suboption, and defines the event
' arguments raised around effect edits and bulk removals. Each undo class writes every stored
' effect back through reflected indexed properties, after setting the entity's Boolean effect-test
' property to True. Changing and Canceled argument types derive from ReasonedCancelEventArgs and
' carry an error log, context and initial cancel flag. Changed types derive from UndoPackEventArgs
' and carry either an undo pack or an undo description. Changed and Canceled arguments can be
' built from the matching Changing arguments, so all stages of one edit report the same entity,
' dates and effect.
Option Strict On

Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports System.Reflection

Partial Public MustInherit Class TechnologySuboption
   Inherits Entity
   Implements IIsPresentInSolution, IOwned

#Region "Private members"
   ''' <summary>
   ''' Error codes private to the suboption. Members after EFFECTS_IGNORED_EXTERNAL_EVAL have no
   ''' explicit value, so they continue from 5: NEGATIVE_STATIC_MOP_MULT is 6 and NEGATIVE_DT_MULT
   ''' is 14. Inserting or reordering a member shifts every later code.
   ''' </summary>
   Private Enum ERRS
      PROBABILITY_OUT_OF_RANGE = 0
      NO_USABLE_TIMES_BASELINE = 1
      NO_USABLE_TIMES_NON_BASELINE = 2
      IMPL_PROB_GT_USE_PROB = 3
      USE_PROBS_NOT_0_IN_UNUSABLE_TIME = 4
      EFFECTS_IGNORED_EXTERNAL_EVAL = 5
      NEGATIVE_STATIC_MOP_MULT
      NEGATIVE_DYNAMIC_MOP_MULT
      NEGATIVE_MOP_MULT
      NEGATIVE_STATIC_FR_MULT
      NEGATIVE_DYNAMIC_FR_MULT
      NEGATIVE_FR_MULT
      NEGATIVE_STATIC_DT_MULT
      NEGATIVE_DYNAMIC_DT_MULT
      NEGATIVE_DT_MULT
   End Enum

#Region "Undoable effect classes"
   Protected Partial Class UndoableEffectMapRemoval(Of EntityT As IStringAndUniquelyIdentified, EffectT)
      Inherits UndoableEffectBase(Of EntityT, EffectT)

      ''' <summary>
      ''' Puts back every effect held in the stored map snapshot. VerifyCanUndo runs first, so no
      ''' property is touched when the base class rejects the undo.
      ''' </summary>
      Public Overrides Function Undo() As Boolean
         VerifyCanUndo()
         Dim idxs As Object()
         Dim mapEff As EffectMapImpl(Of EntityT, EffectT) = _allEffects

         ' One index array is reused for every setter call. Its two placeholder slots are
         ' overwritten with the outer date and the inner range before each SetValue reads them.
         idxs = New Object() {_entity, vbNullString, vbNullString}
         ' The entity's effect-test property is set to True before any effect is written back, so
         ' the values are restored onto an entity already marked as having effects.
         _effTestProp.SetValue(_subOpt, True, New Object() {_entity})
         ' Walks the snapshot date by date, then range by range. One date with two ranges produces
         ' two setter calls: with indexes (entity, date, range1), then (entity, date, range2).
         For Each kvp As KeyValuePair(Of DateTime, DateRangeMap(Of EffectT)) In mapEff.AllEffects
            idxs(1) = kvp.Key
            For Each kvp2 As KeyValuePair(Of DateRange, EffectT) In kvp.Value
               idxs(2) = kvp2.Key
               _instProp.SetValue(_subOpt, kvp2.Value, idxs)
            Next
         Next
         ' Only reached when every SetValue returned without throwing. An exception from a setter
         ' leaves the effects partly restored and skips OnSuccessfulUndo.
         Return OnSuccessfulUndo()
      End Function

      ''' <summary>
      ''' Snapshot of the removed effects, kept read-only so Undo always replays the same data.
      ''' </summary>
      Private ReadOnly _allEffects As TechnologySuboption.EffectMapImpl(Of EntityT, EffectT)
      ''' <summary>
      ''' _instProp takes (entity, DateTime, DateRange) indexes and an EffectT value. _effTestProp
      ''' takes the entity as its only index and a Boolean value.
      ''' </summary>
      Private ReadOnly _instProp, _effTestProp As PropertyInfo
      ''' <summary>
      ''' The property infos must belong to the suboption's type and match the index shapes Undo
      ''' passes, otherwise SetValue throws at undo time.
      ''' </summary>
      Public Sub New(who As TechnologySuboption, ent As EntityT,
                     allEffects As EffectMapImpl(Of EntityT, EffectT),
                     instProp As PropertyInfo,
                     effTestProp As PropertyInfo,
                     Optional desc As String = "")
         MyBase.New(who, ent, desc)
         _allEffects = allEffects
         _instProp = instProp
         _effTestProp = effTestProp
      End Sub
   End Class
   ''' <summary>
   ''' Undoable removal of an entity's effect matrix, which keeps implementation, sustainment and
   ''' salvage effects apart. Redo removes the effects again, and Undo writes all three sets back.
   ''' </summary>
   Protected Class UndoableEffectMatrixRemoval(Of EntityT As IStringAndUniquelyIdentified, EffectT)
      Inherits UndoableEffectBase(Of EntityT, EffectT)

      ''' <summary>
      ''' Removes again by setting the effect-test property to False, then checks that the change
      ''' actually took.
      ''' </summary>
      Public Overrides Function Redo() As Boolean
         VerifyCanRedo()
         _effTestProp.SetValue(_subOpt, False, New Object() {_entity})
         ' Reads the property back. If it is still True, the setter did not clear the effects, so
         ' Redo reports failure without calling OnSuccessfulRedo.
         If CBool(_effTestProp.GetValue(_subOpt, New Object() {_entity})) Then
            Return False
         Else
            Return OnSuccessfulRedo()
         End If
      End Function

      ''' <summary>
      ''' Mirrors the map undo, but replays three nested collections, each keyed by an outer date
      ''' and then an inner date, through its own indexed property.
      ''' </summary>
      Public Overrides Function Undo() As Boolean
         VerifyCanUndo()
         Dim idxs As Object()
         Dim mapEff As EffectMatrixImpl(Of EntityT, EffectT) = _allEffects


         idxs = New Object() {_entity, vbNullString, vbNullString}
         ' Setting the test property to True comes first, as in the map undo, before any stored
         ' value is rewritten.
         _effTestProp.SetValue(_subOpt, True, New Object() {_entity})
         ' Implementation effects. For an outer date D1 with inner dates T1 and T2, _implProp is
         ' set at (entity, D1, T1), then at (entity, D1, T2).
         For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In mapEff.ImplementationEffects
            idxs(1) = kvp.Key
            For Each kvp2 As KeyValuePair(Of DateTime, EffectT) In kvp.Value
               idxs(2) = kvp2.Key
               _implProp.SetValue(_subOpt, kvp2.Value, idxs)
            Next
         Next
         ' Sustainment effects, replayed the same way through _sustProp.
         For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In mapEff.SustainmentEffects
            idxs(1) = kvp.Key
            For Each kvp2 As KeyValuePair(Of DateTime, EffectT) In kvp.Value
               idxs(2) = kvp2.Key
               _sustProp.SetValue(_subOpt, kvp2.Value, idxs)
            Next
         Next
         ' Salvage effects, replayed through _salvProp. Only the order of the three passes differs
         ' from one another; the index shape is the same.
         For Each kvp As KeyValuePair(Of DateTime, SortedList(Of DateTime, EffectT)) In mapEff.SalvageEffects
            idxs(1) = kvp.Key
            For Each kvp2 As KeyValuePair(Of DateTime, EffectT) In kvp.Value
               idxs(2) = kvp2.Key
               _salvProp.SetValue(_subOpt, kvp2.Value, idxs)
            Next
         Next
         Return OnSuccessfulUndo()
      End Function

      Private ReadOnly _allEffects As TechnologySuboption.EffectMatrixImpl(Of EntityT, EffectT)
      ''' <summary>
      ''' One indexed setter for each effect set, plus the Boolean test property indexed by entity
      ''' alone.
      ''' </summary>
      Private ReadOnly _implProp, _sustProp, _salvProp, _effTestProp As PropertyInfo
      ''' <summary>
      ''' Each effect property must accept (entity, DateTime, DateTime) indexes and an EffectT
      ''' value, to match what Undo passes.
      ''' </summary>
      Public Sub New(who As TechnologySuboption, ent As EntityT,
                     allEffects As EffectMatrixImpl(Of EntityT, EffectT),
                     implProp As PropertyInfo,
                     sustProp As PropertyInfo,
                     salvProp As PropertyInfo,
                     effTestProp As PropertyInfo,
                     removeFunc As UnaryFunction(Of Boolean, EntityT),
                     Optional desc As String = "")
         MyBase.New(who, ent, desc)
         _allEffects = allEffects
         _implProp = implProp
         _sustProp = sustProp
         _salvProp = salvProp
         _effTestProp = effTestProp
      End Sub
   End Class
#End Region

#End Region

End Class

#Region "Properties"

#Region "Effect change events"
''' <summary>
''' Arguments for a cancellable notice that a single dated effect of an entity is about to change.
''' The base class holds the cancel flag, the log and the context.
''' </summary>
Public Class ChangingDatedEffectEventArgs(Of EntityT, EffectT)
   Inherits ReasonedCancelEventArgs

   ''' <summary>
   ''' initCanceled lets the raiser start the event already cancelled. errLog and context are handed
   ''' to the base unchanged.
   ''' </summary>
   Public Sub New(ent As EntityT, atDt As DateTime, eff As EffectT, Optional errLog As Log = Nothing, Optional context As String = "", Optional initCanceled As Boolean = False)
      MyBase.New(errLog, context, initCanceled)
      Me.Entity = ent
      Me.AtDate = atDt
      Me.Effect = eff
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property AtDate As DateTime
   Public ReadOnly Property Effect As EffectT

End Class

''' <summary>
''' Arguments for the notice after a dated effect has changed. The base class carries the undo
''' record, given either as a ready pack or as a description.
''' </summary>
Public Class ChangedDatedEffectEventArgs(Of EntityT, EffectT)
   Inherits UndoPackEventArgs

   ''' <summary>
   ''' Passes an empty undo description to the base.
   ''' </summary>
   Public Sub New(ent As EntityT, atDt As DateTime, eff As EffectT)
      MyBase.New("")
      Me.Entity = ent
      Me.AtDate = atDt
      Me.Effect = eff
   End Sub

   Public Sub New(ent As EntityT, atDt As DateTime, eff As EffectT, undos As IUndoPack)
      MyBase.New(undos)
      Me.Entity = ent
      Me.AtDate = atDt
      Me.Effect = eff
   End Sub

   Public Sub New(ent As EntityT, atDt As DateTime, eff As EffectT, undoDesc As String)
      MyBase.New(undoDesc)
      Me.Entity = ent
      Me.AtDate = atDt
      Me.Effect = eff
   End Sub

   ''' <summary>
   ''' Copies entity, date and effect from the Changing arguments, so the after-event reports the
   ''' same values listeners saw beforehand.
   ''' </summary>
   Public Sub New(copy As ChangingDatedEffectEventArgs(Of EntityT, EffectT), undoDesc As String)
      MyBase.New(undoDesc)
      Me.Entity = copy.Entity
      Me.AtDate = copy.AtDate
      Me.Effect = copy.Effect
   End Sub

   Public Sub New(copy As ChangingDatedEffectEventArgs(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(undos)
      Me.Entity = copy.Entity
      Me.AtDate = copy.AtDate
      Me.Effect = copy.Effect
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property AtDate As DateTime
   Public ReadOnly Property Effect As EffectT

End Class

''' <summary>
''' Arguments for the notice that a dated-effect change was cancelled. They keep the cancel data of
''' the base type alongside the effect values.
''' </summary>
Public Class ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)
   Inherits ReasonedCancelEventArgs

   Public Sub New(ent As EntityT, atDt As DateTime, eff As EffectT, Optional errLog As Log = Nothing, Optional context As String = "", Optional initCanceled As Boolean = False)
      MyBase.New(errLog, context, initCanceled)
      Me.Entity = ent
      Me.AtDate = atDt
      Me.Effect = eff
   End Sub

   ''' <summary>
   ''' The Changing arguments also go to the base constructor, so whatever cancel data the base
   ''' keeps from them travels with this event.
   ''' </summary>
   Public Sub New(copy As ChangingDatedEffectEventArgs(Of EntityT, EffectT))
      MyBase.New(copy)
      Me.Entity = copy.Entity
      Me.AtDate = copy.AtDate
      Me.Effect = copy.Effect
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property AtDate As DateTime
   Public ReadOnly Property Effect As EffectT

End Class

#End Region

#Region "Effect map change events"
''' <summary>
''' Before-change arguments for one cell of an effect map, which is addressed by entity,
''' implementation date and time block.
''' </summary>
Public Class ChangingEffectMapEventArgs(Of EntityT, EffectT)
   Inherits ReasonedCancelEventArgs

   Public Sub New(ent As EntityT, implDt As DateTime, tmBk As DateRange, newEff As EffectT,
                  Optional errLog As Log = Nothing, Optional context As String = "",
                  Optional initCanceled As Boolean = False)
      MyBase.New(errLog, context, initCanceled)
      Me.Entity = ent
      Me.ImplementationDate = implDt
      Me.TimeBlock = tmBk
      Me.NewEffect = newEff
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property ImplementationDate As DateTime
   Public ReadOnly Property TimeBlock As DateRange
   Public ReadOnly Property NewEffect As EffectT

End Class

''' <summary>
''' After-change arguments for an effect-map cell, carrying the undo pack or description that
''' records the edit.
''' </summary>
Public Class ChangedEffectMapEventArgs(Of EntityT, EffectT)
   Inherits UndoPackEventArgs

   ''' <summary>
   ''' Passes an empty undo description to the base.
   ''' </summary>
   Public Sub New(ent As EntityT, implDt As DateTime, tmBk As DateRange, newEff As EffectT)
      MyBase.New("")
      Me.Entity = ent
      Me.ImplementationDate = implDt
      Me.TimeBlock = tmBk
      Me.NewEffect = newEff
   End Sub

   Public Sub New(ent As EntityT, implDt As DateTime, tmBk As DateRange, newEff As EffectT, undos As IUndoPack)
      MyBase.New(undos)
      Me.Entity = ent
      Me.ImplementationDate = implDt
      Me.TimeBlock = tmBk
      Me.NewEffect = newEff
   End Sub

   Public Sub New(ent As EntityT, implDt As DateTime, tmBk As DateRange, newEff As EffectT, undos As IUndoPack, undoDesc As String)
      MyBase.New(undos)
      Me.Entity = ent
      Me.ImplementationDate = implDt
      Me.TimeBlock = tmBk
      Me.NewEffect = newEff
   End Sub

   ''' <summary>
   ''' Copies all four addressing values from the Changing arguments, so the before-notice and
   ''' after-notice describe the same cell.
   ''' </summary>
   Public Sub New(copy As ChangingEffectMapEventArgs(Of EntityT, EffectT), undoDesc As String)
      MyBase.New(undoDesc)
      Me.Entity = copy.Entity
      Me.ImplementationDate = copy.ImplementationDate
      Me.TimeBlock = copy.TimeBlock
      Me.NewEffect = copy.NewEffect
   End Sub

   Public Sub New(copy As ChangingEffectMapEventArgs(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(undos)
      Me.Entity = copy.Entity
      Me.ImplementationDate = copy.ImplementationDate
      Me.TimeBlock = copy.TimeBlock
      Me.NewEffect = copy.NewEffect
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property ImplementationDate As DateTime
   Public ReadOnly Property TimeBlock As DateRange
   Public ReadOnly Property NewEffect As EffectT

End Class

''' <summary>
''' Cancellation arguments for an effect-map edit, built either from raw values or from the Changing
''' arguments.
''' </summary>
Public Class ChangeEffectMapCanceledEventArgs(Of EntityT, EffectT)
   Inherits ReasonedCancelEventArgs

   Public Sub New(ent As EntityT, implDt As DateTime, tmBk As DateRange, newEff As EffectT,
                  Optional errLog As Log = Nothing, Optional context As String = "",
                  Optional initCanceled As Boolean = False)
      MyBase.New(errLog, context, initCanceled)
      Me.Entity = ent
      Me.ImplementationDate = implDt
      Me.TimeBlock = tmBk
      Me.NewEffect = newEff
   End Sub

   ''' <summary>
   ''' The Changing arguments are passed to the base as well, so their cancel state can be carried
   ''' over.
   ''' </summary>
   Public Sub New(copy As ChangingEffectMapEventArgs(Of EntityT, EffectT))
      MyBase.New(copy)
      Me.Entity = copy.Entity
      Me.ImplementationDate = copy.ImplementationDate
      Me.TimeBlock = copy.TimeBlock
      Me.NewEffect = copy.NewEffect
   End Sub

   Public ReadOnly Property Entity As EntityT
   Public ReadOnly Property ImplementationDate As DateTime
   Public ReadOnly Property TimeBlock As DateRange
   Public ReadOnly Property NewEffect As EffectT

End Class

#End Region

#Region "Effect matrix change events"
''' <summary>
''' Matrix cell arguments reuse the dated-effect arguments and add ImplementationDate, giving the
''' (entity, date, date) addressing that the matrix setters take.
''' </summary>
Public Class ChangingEffectMatrixEventArgs(Of EntityT, EffectT)
   Inherits ChangingDatedEffectEventArgs(Of EntityT, EffectT)

   Public Sub New(ent As EntityT, implDt As DateTime, atDt As DateTime, eff As EffectT,
                  Optional errLog As Log = Nothing, Optional context As String = "",
                  Optional initCanceled As Boolean = False)
      MyBase.New(ent, atDt, eff, errLog, context, initCanceled)
      Me.ImplementationDate = implDt
   End Sub

   Public ReadOnly Property ImplementationDate As DateTime

End Class

''' <summary>
''' After-change arguments for a matrix cell. The base builds the dated part and its undo record,
''' then ImplementationDate is set here.
''' </summary>
Public Class ChangedEffectMatrixEventArgs(Of EntityT, EffectT)
   Inherits ChangedDatedEffectEventArgs(Of EntityT, EffectT)

   Public Sub New(ent As EntityT, implDt As DateTime, atDt As DateTime, eff As EffectT)
      MyBase.New(ent, atDt, eff)
      Me.ImplementationDate = implDt
   End Sub

   Public Sub New(ent As EntityT, implDt As DateTime, atDt As DateTime, eff As EffectT, undoDesc As String)
      MyBase.New(ent, atDt, eff, undoDesc)
      Me.ImplementationDate = implDt
   End Sub

   Public Sub New(ent As EntityT, implDt As DateTime, atDt As DateTime, eff As EffectT, undos As IUndoPack)
      MyBase.New(ent, atDt, eff, undos)
      Me.ImplementationDate = implDt
   End Sub

   ''' <summary>
   ''' The base copies entity, date and effect from the Changing arguments, and this constructor
   ''' adds the implementation date, so no field is lost between the stages.
   ''' </summary>
   Public Sub New(copy As ChangingEffectMatrixEventArgs(Of EntityT, EffectT), undoDesc As String)
      MyBase.New(copy, undoDesc)
      Me.ImplementationDate = copy.ImplementationDate
   End Sub

   Public Sub New(copy As ChangingEffectMatrixEventArgs(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(copy, undos)
      Me.ImplementationDate = copy.ImplementationDate
   End Sub

   Public ReadOnly Property ImplementationDate As DateTime

End Class

''' <summary>
''' Cancellation arguments for a matrix cell, following the same pattern as the dated-effect cancel
''' type.
''' </summary>
Public Class ChangeEffectMatrixCanceledEventArgs(Of EntityT, EffectT)
   Inherits ChangeDatedEffectCanceledEventArgs(Of EntityT, EffectT)

   Public Sub New(ent As EntityT, implDt As DateTime, atDt As DateTime, eff As EffectT,
                  Optional errLog As Log = Nothing, Optional context As String = "",
                  Optional initCanceled As Boolean = False)
      MyBase.New(ent, atDt, eff, errLog, context, initCanceled)
      Me.ImplementationDate = implDt
   End Sub

   Public Sub New(copy As ChangingEffectMatrixEventArgs(Of EntityT, EffectT))
      MyBase.New(copy)
      Me.ImplementationDate = copy.ImplementationDate
   End Sub

   Public ReadOnly Property ImplementationDate As DateTime

End Class

#End Region

#Region "Multi-effect removal events"
''' <summary>
''' Arguments raised after every effect of one entity has been removed at once. The removed
''' structure and the undo record travel together, so a listener can add to or inspect the undo.
''' </summary>
Public Class RemovedEffectsEventArgs(Of EntityT As IStringAndUniquelyIdentified, EffectStructT As TechnologySuboption.EffectDataStructure(Of EntityT))
   Inherits UndoPackEventArgs

   ''' <summary>
   ''' undoDesc defaults to empty when the caller gives no description.
   ''' </summary>
   Public Sub New(effs As EffectStructT, Optional undoDesc As String = "")
      MyBase.New(undoDesc)
      Me.Effects = effs
   End Sub

   Public Sub New(effs As EffectStructT, undos As IUndoPack)
      MyBase.New(undos)
      Me.Effects = effs
   End Sub

   Public ReadOnly Property Effects As EffectStructT
   ''' <summary>
   ''' Read through Effects, so this throws when the arguments were built with Nothing as the
   ''' structure.
   ''' </summary>
   Public ReadOnly Property Entity As EntityT
      Get
         Return Me.Effects.Entity
      End Get
   End Property

End Class

''' <summary>
''' Removal arguments whose structure is an effect matrix.
''' </summary>
Public Class RemovedMatrixEventArgs(Of EntityT As IStringAndUniquelyIdentified, EffectT)
   Inherits RemovedEffectsEventArgs(Of EntityT, TechnologySuboption.EffectMatrix(Of EntityT, EffectT))

   Public Sub New(effs As TechnologySuboption.EffectMatrix(Of EntityT, EffectT), Optional undoDesc As String = "")
      MyBase.New(effs, undoDesc)
   End Sub

   Public Sub New(effs As TechnologySuboption.EffectMatrix(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(effs, undos)
   End Sub

End Class

''' <summary>
''' Removal arguments whose structure is an effect map.
''' </summary>
Public Class RemovedMapEventArgs(Of EntityT As IStringAndUniquelyIdentified, EffectT)
   Inherits RemovedEffectsEventArgs(Of EntityT, TechnologySuboption.EffectMap(Of EntityT, EffectT))

   Public Sub New(effs As TechnologySuboption.EffectMap(Of EntityT, EffectT), Optional undoDesc As String = "")
      MyBase.New(effs, undoDesc)
   End Sub

   Public Sub New(effs As TechnologySuboption.EffectMap(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(effs, undos)
   End Sub

End Class

''' <summary>
''' Removal arguments whose structure is a Modification.
''' </summary>
Public Class RemovedModificationEventArgs(Of EntityT As IStringAndUniquelyIdentified, EffectT)
   Inherits RemovedEffectsEventArgs(Of EntityT, TechnologySuboption.Modification(Of EntityT, EffectT))

   Public Sub New(effs As TechnologySuboption.Modification(Of EntityT, EffectT), Optional undoDesc As String = "")
      MyBase.New(effs, undoDesc)
   End Sub

   Public Sub New(effs As TechnologySuboption.Modification(Of EntityT, EffectT), undos As IUndoPack)
      MyBase.New(effs, undos)
   End Sub

End Class

#End Region
#End Region
