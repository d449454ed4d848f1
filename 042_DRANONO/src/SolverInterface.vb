Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Defines interface presented by objects which coordinate and carry out the process of finding optimal architectures and operational
''' settings for networks of nodes (or "Systems of Systems").  Adds abstract methods <see cref="Setup"></see>, <see cref="StepOne"></see>
''' and <see cref="AllData"></see> as well as helper methods that verify that contained 
''' <see cref="SolverInterface.FitnessAssessor"></see> and <see cref="SolverInterface.Evaluator"></see> objects exist and are valid.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("solver interface")>
Public MustInherit Class SolverInterface
    Inherits Entity
    Implements ISOSEntity, IDisposable

#Region "Class \ Structure Declarations"

    ''' <summary>
    ''' Provides an interface allowing numeric vectors to be extracted into SOS format.  Constructed
    ''' with a list of doubles providing its <see cref="ListExtractor.Value">.Value</see>
    ''' property based off the list's indexer.
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure ListExtractor
        Implements IVariableExtractor
        ''' <summary>
        ''' The index must be valid for the wrapped list. A default ListExtractor has no list,
        ''' so reading Value from it throws NullReferenceException.
        ''' </summary>
        Public ReadOnly Property Value(ByVal [var] As Integer) As Double Implements IVariableExtractor.Value
            Get
                Return _list([var])
            End Get
        End Property

        ''' <summary>
        ''' Constructor.  Assign the list that Values will be pulled from.
        ''' </summary>
        ''' <param name="list"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal list As IReadOnlyList(Of Double))
            ' Only the reference is stored, so copies of this structure share the list and see
            ' later changes to it.
            _list = list
        End Sub

        Private _list As IReadOnlyList(Of Double)
    End Structure

    ''' <summary>
    ''' An enumeration of flags representing Boolean state information on the current state of the solver.  Frequently changed
    ''' in a thread safe manner so inhibits some of the Interface functions from working concurrently.
    ''' </summary>
    ''' <remarks></remarks>
    Private Enum Bools As Byte
        ''' <summary>
        ''' Each value is a bit index into _bools, which holds exactly 5 bits. A new flag needs
        ''' the next index and a larger BitArray; an index of 5 or more makes the BitArray
        ''' indexer throw ArgumentOutOfRangeException.
        ''' </summary>
        TAKEN_DOWN = 0
        PAUSED = 1
        CANCELED = 2
        STARTED = 3
        FINISHED_STEPPING = 4
    End Enum

#End Region

#Region "Solver Event Definitions"

    ''' <summary>
    ''' Raised when the <see cref="SolverInterface.DataDirectory">.DataDirectory</see> property is about to be changed.
    ''' Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyingValueEventArgs(Of String)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose directory path will be changed and args contains the potential new value
    ''' and allows the change to be rejected.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangingDataDirectory As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised immediately after the <see cref="SolverInterface.DataDirectory">.DataDirectory</see> property is changed 
    ''' but BEFORE <see cref="ChangedDataDirectory"></see> is raised.  Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyingValueEventArgs(Of String)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose directory path has been changed and args contains the old and 
    ''' new <see cref="SolverInterface.DataDirectory"></see> values but has had 
    ''' <see cref="ModifyingValueEventArgs(Of String).CancelWithReason">CancelWithReason</see> called on it rejecting the change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterChangingDataDirectory As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingValueEventArgs(Of String))

    ''' <summary>
    ''' Raised once <see cref="SolverInterface.DataDirectory">.DataDirectory</see> has successfully changed.  Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifiedValueWithUndoEventArgs(Of String)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose directory path has been changed and args contains the old and 
    ''' new <see cref="SolverInterface.DataDirectory"></see> values.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangedDataDirectory As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifiedValueWithUndoEventArgs(Of String))

    ''' <summary>
    ''' Raised AFTER <see cref="ChangingDataDirectory"></see> has either been raised and had 
    ''' <see cref="ModifyingValueEventArgs(Of String).CancelWithReason">CancelWithReason</see>
    ''' called upon it or <see cref="AfterChangingDataDirectory"></see> has been raised and had 
    ''' <see cref="ModifyingValueEventArgs(Of String).CancelWithReason">CancelWithReason</see>. Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as 
    ''' <see cref="ModifyValueCanceledEventArgs(Of String)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose directory path change was skipped and args contains the proposed 
    ''' <see cref="SolverInterface.DataDirectory"></see> value as well as the context and reason for the skipped change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangeDataDirectoryCanceled As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyValueCanceledEventArgs(Of String))

    ''' <summary>
    ''' Raised when something is about to be added to the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' collection of this solver.  Signature is 
    ''' <code>Sub handler(sender As TMO.<see cref="SolverInterface"></see>, args as <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose groups collection has been changed and args contains the group that
    ''' will be added to it but has had <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingListEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised after <see cref="SolverInterface.AddingResponseFunctionGroup"></see> was raised and NOT canceled but BEFORE 
    ''' <see cref="SolverInterface.AddedResponseFunctionGroup"></see> is raised. 
    ''' Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose response function group collection has been changed and args contains the group that
    ''' will be added to it but has had <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' called upon it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterAddingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingListEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised once a <see cref="ResponseFunctionGroup"></see> has been successfully added to the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' collection of this solver.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has been changed and args contains all information on the addition.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddedResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised when NOT ALL of the following steps happened when attempting to add a <see cref="ResponseFunctionGroup"></see> to the 
    ''' <see cref="SolverInterface.ResponseFunctionGroups"></see>collection of this solver: 
    ''' <see cref="SolverInterface.AddingResponseFunctionGroup"></see> was raised and NOT canceled, 
    ''' <see cref="SolverInterface.AddedResponseFunctionGroup"></see> was raised and NOT canceled, and 
    ''' <see cref="SolverInterface.AfterAddingResponseFunctionGroup"></see> was raised and NOT canceled. Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyListCanceledEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has not had something added and args contains the group 
    ''' that was to be added and the context and reason for the skipped add.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AddResponseFunctionGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyListCanceledEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised when something is about to be removed from the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' collection of this solver.  Signature is 
    ''' <code>Sub handler(sender As TMO.<see cref="SolverInterface"></see>, args as <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose groups collection has been changed and args contains the group that
    ''' will be removed from it but has had <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RemovingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingListEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Rased after <see cref="SolverInterface.RemovingResponseFunctionGroup"></see> was raised and NOT canceled but BEFORE 
    ''' <see cref="SolverInterface.RemovedResponseFunctionGroup"></see> is raised. 
    ''' Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose response function group collection has been changed and args contains the group that
    ''' will be removed from it but has had <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' called upon it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterRemovingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyingListEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised once a <see cref="ResponseFunctionGroup"></see> has been successfully removed from the 
    ''' <see cref="SolverInterface.ResponseFunctionGroups"></see>collection of this solver.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has been changed and args contains all information on the removal.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RemovedResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised when NOT ALL of the following steps happen when attempting to remove a <see cref="ResponseFunctionGroup"></see> from the 
    ''' <see cref="SolverInterface.ResponseFunctionGroups"></see> collection of this solver:
    ''' <see cref="SolverInterface.RemovingResponseFunctionGroup"></see> was raised and NOT canceled, 
    ''' <see cref="SolverInterface.RemovedResponseFunctionGroup"></see> was raised and NOT canceled,
    ''' and <see cref="SolverInterface.AfterRemovingResponseFunctionGroup"></see> was raised and NOT canceled. Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifyListCanceledEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has not had something removed and args contains the group 
    ''' that was to be removed and the context and reason for the skipped remove.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RemoveResponseFunctionGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifyListCanceledEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised when something is about to be moved within the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' collection of this solver.  Signature is 
    ''' <code>Sub handler(sender As TMO.<see cref="SolverInterface"></see>, args as <see cref="ModifyingListEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose groups collection will be changed and args contains the group that
    ''' will be moved but has had <see cref="MovingListItemEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MovingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, MovingListItemEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Rased after <see cref="SolverInterface.MovingResponseFunctionGroup"></see> was raised and NOT canceled but BEFORE 
    ''' <see cref="SolverInterface.MovedResponseFunctionGroup"></see> is raised. 
    ''' Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="MovingListItemEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose response function group collection has been changed and args contains the group that
    ''' will be moved but has had <see cref="MovingListItemEventArgs(Of ResponseFunctionGroup).CancelWithReason">CancelWithReason</see>
    ''' called upon it.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterMovingResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, MovingListItemEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised once a <see cref="ResponseFunctionGroup"></see> has been successfully moved within the 
    ''' <see cref="SolverInterface.ResponseFunctionGroups"></see>collection of this solver.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="MovedListItemWithUndoEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has been changed and args contains all information on the move.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MovedResponseFunctionGroup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, MovedListItemWithUndoEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised when NOT ALL of the following steps happen when attempting to move a <see cref="ResponseFunctionGroup"></see> within the 
    ''' <see cref="SolverInterface.ResponseFunctionGroups"></see> collection of this solver:
    ''' <see cref="SolverInterface.MovingResponseFunctionGroup"></see> was raised and NOT canceled, 
    ''' <see cref="SolverInterface.MovedResponseFunctionGroup"></see> was raised and NOT canceled,
    ''' and <see cref="SolverInterface.AfterMovingResponseFunctionGroup"></see> was raised and NOT canceled. Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="MoveListItemCanceledEventArgs(Of ResponseFunctionGroup)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose group collection has not had something moved and args contains the group 
    ''' that was to be moved and the context and reason for the skipped move.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event MoveResponseFunctionGroupCanceled As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, MoveListItemCanceledEventArgs(Of ResponseFunctionGroup))

    ''' <summary>
    ''' Raised FIRST in <see cref="SolverInterface.Setup"></see> before any other contents of Setup are executed. If an implementation
    ''' of Setup calls an overriden implementation, it should override <see cref="SolverInterface.RaiseBeforeSetupEvent"></see>
    ''' to get this event raised in the proper order.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="EventArgs.Empty"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event BeforeSetup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, EventArgs)

    ''' <summary>
    ''' Raised LAST in <see cref="SolverInterface.Setup"></see> after everything in it has executed. If an implementation of 
    ''' Setup calls an overriden implementation, the latter's version of Setup should override 
    ''' <see cref="SolverInterface.RaiseAfterSetupEvent"></see> to get this event raised in the proper order.  Handler signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="EventArgs.Empty"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterSetup As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, EventArgs)

    ''' <summary>
    ''' Raised FIRST in <see cref="SolverInterface.TakeDown"></see> before any other contents of TakeDown are executed. If an implementation
    ''' of TakeDown calls an overriden implementation, it should override <see cref="SolverInterface.RaiseBeforeTakeDownEvent"></see>
    ''' to get this event raised in the proper order.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event BeforeTakenDown As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised LAST in <see cref="SolverInterface.TakeDown"></see> after everything in it has executed. If an implementation of 
    ''' TakeDown calls an overriden implementation, the latter's version of TakeDown should override 
    ''' <see cref="SolverInterface.RaiseAfterTakeDownEvent"></see> to get this event raised in the proper order.  Handler signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterTakenDown As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.Step"></see> when the first iteration step is taken.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event StartedStepping As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, EventArgs)

    ''' <summary>
    ''' Raised FIRST in any implementation of <see cref="SolverInterface.StepOne"></see> before the rest of the implementation
    ''' is executed. The RaiseBeforeSteppedEvent method should be overridden by implementations that are overrides themselves if 
    ''' the base implementation is also called so that the implementation for one step is complete before this event is fired.
    ''' Signature is <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event BeforeStepped As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised LAST in any implementation of <see cref="SolverInterface.StepOne"></see> after the implementation is complete and data
    ''' and/or variable movement has been completed. The <see cref="SolverInterface.RaiseAfterSteppedEvent"></see> method should be overridden
    ''' by implementations that are overrides themselves if the base implementation is also called so that this event is fired after
    ''' the full iteration for one step is complete. Signature is 
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event AfterStepped As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.Step"></see> when the last iteration step is taken. Usually this is denoted
    ''' by the <see cref="SolverInterface.StepOne"></see> function returning false indicating that the current state
    ''' of the problem has no "next state".
    ''' </summary>
    ''' <remarks></remarks>
    Public Event FinishedStepping As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.Start"></see> once the solver state has been re-initialized. The
    ''' <see cref="SolverInterface.RaiseStartedEvent"></see> method raises it. Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="EventArgs.Empty"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Started As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, EventArgs)

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.RaisePausedEvent"></see> when the solver becomes paused.
    ''' Signature is <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Paused As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.RaiseUnpausedEvent"></see> when the solver stops being paused.
    ''' Signature is <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Unpaused As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.RaiseCanceledEvent"></see> when the solver has been canceled.
    ''' Signature is <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Canceled As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised by <see cref="SolverInterface.Finish"></see> once the run loop has been wrapped up.  The
    ''' <see cref="SolverInterface.RaiseFinishedEvent"></see> method raises it.
    ''' Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="SingleValueEventArgs(Of Integer)"></see>)</code>
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Finished As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, SingleValueEventArgs(Of Integer))

    ''' <summary>
    ''' Raised once the <see cref="SolverInterface.FitnessAssessor"></see> property has been successfully changed.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifiedValueWithUndoEventArgs(Of FitnessAssessor)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose <see cref="FitnessAssessor">FitnessAssessor</see> has been changed and args 
    ''' contains all information on its change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangedFitnessAssessor As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifiedValueWithUndoEventArgs(Of FitnessAssessor))

    ''' <summary>
    ''' Raised once the <see cref="SolverInterface.Evaluator"></see> property has been successfully changed.  Signature is
    ''' <code>Sub handler(sender as <see cref="SolverInterface"></see>, args as <see cref="ModifiedValueWithUndoEventArgs(Of Evaluator)"></see>)</code>
    ''' sender is the <see cref="SolverInterface"></see> whose <see cref="Evaluator">Evaluator</see> has been changed and args 
    ''' contains all information on its change.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event ChangedEvaluator As Common.Events.UtilFuncs.EventHandler(Of SolverInterface, ModifiedValueWithUndoEventArgs(Of Evaluator))

#End Region

    '---------------
    'Class Variables
    '---------------
#Region "Class \ Structure Members"

    ''' <summary>
    ''' The default normalizer that Solvers that can use a top-level 
    ''' normalizer will use.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared DEFAULT_NORM As Normalizer = New QuadQuadQuadNormalizer()

    ''' <summary>
    ''' A property info object for this type's <see cref="SolverInterface.DataDirectory"></see>
    ''' property used when raising change events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly DATA_DIR_PROP As System.Reflection.PropertyInfo = GetType(SolverInterface).GetProperty("DataDirectory", System.Type.EmptyTypes)

    ''' <summary>
    ''' A property info object for this type's <see cref="SolverInterface.FitnessAssessor"></see>
    ''' property used when raising change events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly FIT_ASSESS_PROP As System.Reflection.PropertyInfo = GetType(SolverInterface).GetProperty("FitnessAssessor", System.Type.EmptyTypes)

    ''' <summary>
    ''' A property info object for this type's <see cref="SolverInterface.Evaluator"></see>
    ''' property used when raising change events.
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared ReadOnly EVALER_PROP As System.Reflection.PropertyInfo = GetType(SolverInterface).GetProperty("Evaluator", System.Type.EmptyTypes)

    ''' <summary>
    ''' Exposes the System of Systems that this Solver interface applies to.
    ''' </summary>
    ''' <remarks></remarks>
    Protected WithEvents mySOS As SystemOfSystems

    ''' <summary>
    ''' Used to make thread-safe access to the <see cref="SolverInterface.Bool">internal state flags</see>
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _boolsLock As System.Threading.ReaderWriterLockSlim = New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.NoRecursion)

    ''' <summary>
    ''' Contains the <see cref="SolverInterface.Bools">various state flags</see> that the current solver is in.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _bools As BitArray = New BitArray(5, False)

    ''' <summary>
    ''' Contains the data directory path for this solver.  Should be set in constructor
    ''' but otherwise play with <see cref="DataDirectory"></see> instead.
    ''' </summary>
    ''' <remarks></remarks>
    Private _dataDir As String = "./"

    ''' <summary>
    ''' Returns the backing collection of <see cref="ResponseFunctionGroup"></see>'s for this solver.
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents myRespFuncGps As UIDObservableKeyedBindingListWithUndo(Of ResponseFunctionGroup)

    ''' <summary>
    ''' Whether this object has already been disposed.
    ''' </summary>
    ''' <remarks></remarks>
    Private _disposedValue As Boolean

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor.  Provides a name for this Solver (or an empty
    ''' string if none given) and a reference to the <see cref="SystemOfSystems"></see>
    ''' that this solver applies to.  
    ''' </summary>
    ''' <param name="name"></param>
    ''' <param name="forSOS"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal name As String, ByVal forSOS As SystemOfSystems)
        MyBase.New(name, True, True)

        ' The collection is created before mySOS is assigned. Assigning the WithEvents field
        ' attaches the Handles mySOS handlers, and a Nothing system attaches none of them.
        myRespFuncGps = New UIDObservableKeyedBindingListWithUndo(Of ResponseFunctionGroup)
        mySOS = forSOS
        AddAllHandlers(forSOS)
    End Sub

    ''' <summary>
    ''' Copy constructor.  Used to make a copy of a solver interface
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub New(ByVal copy As SolverInterface, ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, copyUID)

        myRespFuncGps = New UIDObservableKeyedBindingListWithUndo(Of ResponseFunctionGroup)
        mySOS = forSOS
        AddAllHandlers(forSOS)

        ' The copy writes the field directly, so it raises no DataDirectory events and records
        ' no undo entry.
        _dataDir = copy._dataDir

        'Duplicate all of the ResponseFunctionGroups -- minus handlers
        RemoveHandler AddingResponseFunctionGroup, AddressOf me_AddingResponseFunctionGroup
        ' The name-uniqueness handler is detached only while the source groups are cloned, so
        ' the clones go in without the duplicate-name check. It must be re-attached on the
        ' next line; otherwise every later addition to this solver would skip the check. The
        ' collection's own handlers stay wired, so AddedItem still hooks each clone's rename
        ' check.
        DuplicateAll(copy.myRespFuncGps, myRespFuncGps, copyUID)
        AddHandler AddingResponseFunctionGroup, AddressOf me_AddingResponseFunctionGroup
    End Sub

    ''' <summary>
    ''' Calls copy constructor.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal copy As SolverInterface, Optional ByVal copyUID As Boolean = True)
        ' Reuses the source's system of systems, so the copy subscribes to the same models and
        ' echelons.
        Me.New(copy, copy.mySOS, copyUID)
    End Sub

#End Region

#Region "Abstract Members"

    ''' <summary>
    ''' The clone defaults to new GUIDs, while the copy constructors default to keeping them.
    ''' </summary>
    Public MustOverride Overloads Function Clone(ByVal forSOS As SystemOfSystems, Optional ByVal copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone

    Public MustOverride Property FitnessAssessor As FitnessAssessor

    Public MustOverride Property Evaluator As Evaluator

    Public MustOverride ReadOnly Property AllData As IterationDataSet

    ''' <summary>
    ''' Supplies the default step number for every event, and a value of 0 makes Step raise
    ''' StartedStepping.
    ''' </summary>
    Public MustOverride ReadOnly Property CurrentStep As Integer

    Public MustOverride Function Setup(Optional ByVal errLog As Log = Nothing) As Log

    Public MustOverride Sub RemoveCurrentData()

    Protected MustOverride Function StepOne(ByVal errLog As Log) As Boolean

    Public MustOverride Function ComputeSolutionSpaceSize() As System.Numerics.BigInteger

    Public MustOverride Function GetDesignSpace() As DesignSpace

    Public MustOverride Function CreateUpgradeConfig(ByVal extractor As IVariableExtractor, Optional ByVal desMap As DesignSpace = Nothing) As SOSUpgradeConfiguration

    Public MustOverride Function CheckAllResponseFunctionsInGroups(Optional ByVal errLog As Log = Nothing) As Log

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SolverInterface)(Me, "Name")
        End Get
    End Property

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    ''' <summary>
    ''' Returns the set of <see cref="ResponseFunctionGroup"></see>'s that belong to this solver
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ResponseFunctionGroups As IKeyedCollectionWithUndo(Of Guid, ResponseFunctionGroup)
        Get
            Return myRespFuncGps
        End Get
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Removes the function from every group and records each removal in undos, so one undo
    ''' restores all of its memberships. Every removal, deselection and subtree-removal handler
    ''' in this class funnels into this method.
    ''' </summary>
    Public Overridable Sub OnResponseFunctionRemoved(ByVal respFunc As ResponseFunction, ByVal undos As IUndoPack)
        For Each grp As ResponseFunctionGroup In myRespFuncGps
            grp.ResponseFunctions.Remove(respFunc, undos)
        Next
    End Sub

    Public Overrides Sub Detach()
        ' Setting the WithEvents field to Nothing detaches every Handles mySOS handler. After
        ' this, the parameterless ResolveAllReferences has no system to resolve against.
        RemoveAllHandlers(mySOS)
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Copies all <see cref="ResponseFunctionGroup"></see>'s from another solver
    ''' to this one but does not link response functions themselves.
    ''' </summary>
    ''' <param name="fromSolver"></param>
    ''' <remarks></remarks>
    Public Sub CopyResponseGroups(ByVal fromSolver As SolverInterface)
        ' Clearing comes first, so passing Me as fromSolver empties the groups and copies
        ' nothing. The new groups keep the source names but are new group objects.
        Me.myRespFuncGps.Clear()
        For Each valGrp As ResponseFunctionGroup In fromSolver.myRespFuncGps
            Dim newGrp As New ResponseFunctionGroup(valGrp.StringID)
            ' Each group is added while still empty, so AddingItem handlers see no functions.
            ' The functions added afterwards are the same instances the source groups hold, so
            ' both solvers' groups point at shared objects.
            myRespFuncGps.Add(newGrp)
            newGrp.Notes = valGrp.Notes
            For Each respFunc As ResponseFunction In valGrp.ResponseFunctions
                newGrp.ResponseFunctions.Add(respFunc)
            Next
        Next
    End Sub

    '-----------
    ' Normalizer
    '-----------

    ''' <summary>
    ''' Get/Set the current default normalizer (QuadQuadQuadNormalizer by default).
    ''' </summary>
    ''' <remarks></remarks>
    Public Shared Property DefaultNormalizer() As Normalizer
        Get
            ' A shared value, so setting it changes the default for every solver in the
            ' process.
            Return DEFAULT_NORM
        End Get
        Set(ByVal value As Normalizer)
            DEFAULT_NORM = value
        End Set
    End Property

    'Finds any response functions provided from the FtnsAssessor and any values that the solver adds on.
    ''' <summary>
    ''' Gets a dictionary containing all of the response functions (and response function groups)
    ''' that this solver can have installed on it for optimization.  The key is the ID string of the Ftn / Group
    ''' and the value is a string description of the ftn / group.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable ReadOnly Property ResponsesInstalled() As IReadOnlyDictionary(Of String, String)
        Get
            ' The initial capacity is the group count plus 4 spare slots for assessor entries;
            ' it is only a starting size.
            Dim vals As New Dictionary(Of String, String)(Me.myRespFuncGps.Count + 4)

            'Add groups from Assessor
            If Me.FitnessAssessor IsNot Nothing Then
                For Each pair As KeyValuePair(Of String, String) In Me.FitnessAssessor.ResponsesInstalled
                    ' Dictionary.Add throws ArgumentException on a duplicate key. Assessor
                    ' keys and group type-and-ID strings therefore must never collide.
                    vals.Add(pair.Key, pair.Value)
                Next
            End If

            'Add groups from this solver
            For Each valGrp As ResponseFunctionGroup In Me.myRespFuncGps
                vals.Add(valGrp.GetTypeAndIDString(), "Group """ & valGrp.StringID & """ Fitness")
            Next

            Return vals
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this solver has had <see cref="SolverInterface.Start"></see> called and has not since been
    ''' finished or aborted.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsStarted() As Boolean
        Get
            Return Bool(Bools.STARTED)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if this solver has <see cref="SolverInterface.IsStarted"></see> true but has not yet been taken down.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsRunning As Boolean
        Get
            ' STARTED without TAKEN_DOWN. Finish clears STARTED, so a finished run is not
            ' running even when TakeDown was never called.
            Return Me.IsStarted AndAlso Not Bool(SolverInterface.Bools.TAKEN_DOWN)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the current state of the solver indicates that there are no more iterations
    ''' to be taken.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsFinishedStepping As Boolean
        Get
            Return Bool(SolverInterface.Bools.FINISHED_STEPPING)
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets whether this solver instance is currently paused or not.  Paused solvers are still
    ''' running but cannot take iteration step.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property IsPaused As Boolean
        Get
            Return Bool(SolverInterface.Bools.PAUSED)
        End Get
        Set(ByVal value As Boolean)
            ' Returns early on no change, so Paused and Unpaused fire only on real
            ' transitions. The flag is written before the event, so handlers read the new
            ' value.
            If Me.IsPaused = value Then Return
            Bool(SolverInterface.Bools.PAUSED) = value
            If Me.IsPaused Then
                RaisePausedEvent()
            Else
                RaiseUnpausedEvent()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Tells the solver to cancel is current operation and wrap up.  The solver is marked canceled and
    ''' finished stepping and is unpaused so the Run loop will finish up without calling
    ''' <see cref="Step"></see>'s <see cref="SolverInterface.StepOne">method</see> again.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SetCanceled()
        ' Cancelling is idempotent. Canceled is raised once, and again only after Reset or
        ' Abort clears the flag.
        If Bool(Bools.CANCELED) Then Return
        Bool(Bools.CANCELED) = True
        ' FINISHED_STEPPING is set so IsFinishedStepping reports True for a canceled run.
        ' Unpausing a paused solver raises Unpaused before Canceled, so handlers see the two
        ' events in that order.
        Bool(Bools.FINISHED_STEPPING) = True
        Me.IsPaused = False
        RaiseCanceledEvent()
    End Sub

    ''' <summary>
    ''' Returns true if this solver has been canceled denoting that it is no longer running even
    ''' though it may have a partial set of results that could be completed by calling <see cref="SolverInterface.TakeDown"></see>.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsCanceled() As Boolean
        Get
            Return Bool(SolverInterface.Bools.CANCELED)
        End Get
    End Property

    ''' <summary>
    ''' Returns true if the solver has been taken down after solver execution has completed or if it has been canceled.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsFinished() As Boolean
        Get
            ' A canceled solver counts as finished even if it was never taken down.
            Return Bool(SolverInterface.Bools.TAKEN_DOWN) OrElse Bool(SolverInterface.Bools.CANCELED)
        End Get
    End Property

    ''' <summary>
    ''' Takes one iteration step and returns true if there was another step taken or false if
    ''' the current state is the last one in the iteration.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function [Step](ByVal errLog As Log) As Boolean
        ' StartedStepping is raised whenever CurrentStep reads 0 on entry, so StepOne must
        ' advance CurrentStep. If an implementation leaves it at 0, every call raises
        ' StartedStepping again.
        If Me.CurrentStep = 0 Then RaiseStartedSteppingEvent()

        RaiseBeforeSteppedEvent()
        ' Assigning to the function name sets the return value. AfterStepped is raised
        ' whatever StepOne returned, so handlers see the final step before FinishedStepping.
        [Step] = StepOne(errLog)
        RaiseAfterSteppedEvent()

        ' FinishedStepping always follows AfterStepped and sets FINISHED_STEPPING. A True
        ' result leaves that flag untouched.
        If Not [Step] Then RaiseFinishedSteppingEvent()

    End Function

    ''' <summary>
    ''' Called when a solver is finished.  This base version clears the <see cref="SolverInterface.Evaluator">Evaluator's</see> caches
    ''' and returns the completing <paramref name="errLog"></paramref> upon success.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function TakeDown(Optional ByVal errLog As Log = Nothing) As Log

        'Clear Evaluator caches
        If Me.Evaluator IsNot Nothing Then Me.Evaluator.ClearCaches()

        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Method ment to be used when a solver is so screwed up that nothing can be gained from calling TakeDown
    ''' after a runtime exception.  For example <see cref="OptionSetSolver.Run"></see> stops the run loop when 
    ''' the iteration reaches the end of the option list thus marking the object as finished.  If during debugging
    ''' the user modifies the option list so that a previously finished step no longer corresponds to a finished
    ''' optinSet while working and the run loop is re-started, as soon as the last non-finished step counter archive
    ''' is reached, the run loop will try to access the last element in the options list and will be unceremoniously
    ''' greeted with an index out of bounds exception since the set of options will not change until the solver has tried
    ''' and failed to generate a new set of options (so the final optionSet will still be an extra element at the end
    ''' of the list). One possible recourse is for the debugger to reset the state of the solver so that it an call
    ''' <see cref="TakeDown"></see> as many times as it wants thus adding an extra final element to allData and then
    ''' re-calling <see cref="Run"></see> to finish the iteration loop (since allData always has 1 more element than
    ''' the current state has as its iteration loop has not completed running.)  Another possible recourse is that when
    ''' the exception state is encountered, the "current" state of allData gets set to the last state right when the exception
    ''' is thrown.  Sometimes for debugging, we don't care about the actual convergence of a system designed to create a final
    ''' design and care more about characterizing the convergence so we accept that the final step may not have terminated the 
    ''' iteration loop in an "expected or logical manner" and that the solver did not calculate something for cases that were not
    ''' evaluated.  The convergence process is thus not in any way helped by exiting the run loop and marking the solver taken down.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub Abort()
        ' TAKEN_DOWN is not touched, so a solver taken down before Abort still reports
        ' IsFinished True. No events are raised; the four flags are cleared silently.
        Bool(SolverInterface.Bools.PAUSED) = False
        Bool(SolverInterface.Bools.STARTED) = False
        Bool(SolverInterface.Bools.CANCELED) = False
        Bool(SolverInterface.Bools.FINISHED_STEPPING) = False
    End Sub

    ''' <summary>
    ''' Starts the solver in motion.
    ''' </summary>
    ''' <returns>Log containing the provided <paramref name="errLog"></paramref>.</returns>
    ''' <remarks>Runs the iteration loop: calls <see cref="SolverInterface.Step"></see> repeatedly until it returns false,
    ''' the solver is paused or canceled, or new entries are added to the log.</remarks>
    Public Overridable Function Run(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' Baseline of ERR plus FATAL entries already in the log. For example, 2 errors and 1
        ' fatal give 3; the first step that raises the count to 4 ends the loop. Warnings
        ' never count.
        Dim totalErrs As Integer = errLog.Entries(LogCategories.Error).Count + errLog.Entries(LogCategories.Critical).Count
        Try
            ' Pause and cancel are checked before each Step, so setting IsPaused or calling
            ' SetCanceled from another thread takes effect only between steps, never inside
            ' StepOne. After unpausing, calling Run again continues from the current step.
            While Not Me.IsPaused AndAlso Not Me.IsCanceled AndAlso [Step](errLog)
                Dim newErrs As Integer = errLog.Entries(LogCategories.Error).Count +
                                         errLog.Entries(LogCategories.Critical).Count
                ' Returns without calling Finish, so STARTED stays set and the solver can be
                ' run again once the errors are dealt with.
                If newErrs > totalErrs Then Return errLog
            End While
        Catch ex As Exception
            ' The exception is recorded as an ERR entry instead of being rethrown. Finish is
            ' then called, which clears STARTED and PAUSED and raises Finished.
            errLog.AddEntry(LogCategories.Error,
                             "The following exception of type " & ex.GetType().FullName &
                             " was thrown while running " & GetTypeAndIDString() &
                             ": " & ExtractFullMessage(ex), Nothing)

            'Call the Finish method so the Run info is reset.
            Me.Finish()
        End Try

        ' Reached after a pause, a cancel or a False step. This base version calls Finish only
        ' on the exception path, so STARTED stays set here.
        Return errLog
    End Function

    ''' <summary>
    ''' Makes sure that this solver has a series of one or more response function groups.
    ''' Adds an entry to the errLog if no groups are found in the solver.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckHasResponseFunctionGroups(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        If Me.myRespFuncGps.Count = 0 Then errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString()) & " does not have any response function groups.  " &
                                                           "Please add at least 1 group to the solver and assign some response functions to it.", Nothing)
        Return errLog
    End Function

    ''' <summary>
    ''' Makes sure that all groups of this solver have unique response functions.  Adds an entry
    ''' to the <paramref name="errLog"></paramref> if the solver contains a reference to any one response function in
    ''' 2 or more <see cref="ResponseFunctionGroup"></see>
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckResponseFunctionGroupExclusivity(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        ' With fewer than two groups there is no pair to compare.
        If Me.myRespFuncGps.Count < 2 Then Return errLog

        'First check for exclusivity
        For gpNum1 As Integer = 0 To Me.myRespFuncGps.Count - 1
            Dim gp1 As ResponseFunctionGroup = Me.myRespFuncGps(gpNum1)
            For gpNum2 As Integer = gpNum1 + 1 To Me.myRespFuncGps.Count - 1
                Dim gp2 As ResponseFunctionGroup = Me.myRespFuncGps(gpNum2)
                Dim gp2Respfuncs As IReadOnlyKeyedCollection(Of Guid, ResponseFunction) = gp2.ResponseFunctions

                For Each respFunc As ResponseFunction In gp1.ResponseFunctions
                    ' Membership is matched by GUID, not by reference.
                    If gp2Respfuncs.ContainsKey(respFunc.GUID) Then _
                        errLog.AddEntry(LogCategories.Error, FirstCharUpper(gp1.GetTypeAndIDString()) & " and " &
                                        gp2.GetTypeAndIDString() & " both contain a reference to " &
                                        respFunc.GetTypeAndIDString() & ".  Response function references " &
                                        "must be exclusive within the group of a solver.", Nothing)
                Next
            Next
        Next

        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' A missing assessor or evaluator is logged and checking continues, so one call
        ' gathers every problem into the same log.
        errLog = MyBase.VerifyUsability(errLog)

        'Confirms that all response functions selected for fitness evaluation also are (or are assumed to be) installed on the system (or that their moot)
        If Me.FitnessAssessor Is Nothing Then
            errLog.AddEntry(LogCategories.Error, GetTypeAndIDString() & " has not yet been supplied a valid fitness assessor.", Nothing)
        Else
            Me.FitnessAssessor.VerifyUsability(errLog)
        End If

        If Me.Evaluator Is Nothing Then
            errLog.AddEntry(LogCategories.Error, GetTypeAndIDString() & " has not yet been supplied a valid evaluator.", Nothing)
        Else
            Me.Evaluator.VerifyUsability(errLog)
        End If

        'Make sure that each group has at least 1 response function in it.
        'and that each response function is a member of only 1 group.
        'These conditions are mandated by the FitnessAssessor interface.
        CheckHasResponseFunctionGroups(errLog)
        CheckResponseFunctionGroupExclusivity(errLog)
        ' The helper overloads below report unassigned functions as WARN, which does not count
        ' as an error in Run.
        CheckAllResponseFunctionsInGroups(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' Change to Data Directory.
    ''' </summary>
    ''' <remarks></remarks>
    <EventAffiliatedValue()>
    Public Property DataDirectory() As String
        Get
            Return _dataDir
        End Get
        Set(ByVal value As String)
            ' The description is built before the change, so it captures the old _dataDir and
            ' the proposed value.
            Dim undos As New UndoPack("Change of data directory for " & GetTypeAndIDString() & " from """ & _dataDir &
                                      """ to """ & value & """")
            ' Every plain assignment goes through the undoable overload, so the Changing,
            ' AfterChanging, Changed and Canceled events and the undo entry all apply to it.
            Me.DataDirectory(undos) = value
        End Set
    End Property

    ''' <summary>
    ''' Because this indexed overload exists, DATA_DIR_PROP is looked up with EmptyTypes. A
    ''' plain GetProperty("DataDirectory") would find two candidates and throw
    ''' AmbiguousMatchException.
    ''' </summary>
    Public WriteOnly Property DataDirectory(ByVal undos As IUndoPack) As String
        Set(ByVal value As String)
            ' The ...Event fields are the backing delegates of the declared events. They are
            ' Nothing when nobody is subscribed and hold the subscribers as of this call.
            MyBase.UndoManager.ExecuteUndoablePropertyChange(Of SolverInterface, String)(Me, "DataDirectory",
                    _dataDir, value, ChangingDataDirectoryEvent, AfterChangingDataDirectoryEvent,
                    ChangedDataDirectoryEvent, ChangeDataDirectoryCanceledEvent,
                    Sub(s As String) MyBase.RaisePropertyChanged(s),
                    DATA_DIR_PROP, "Data directory change", String.Empty, undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Makes sure that this solver's <see cref="DataDirectory"></see> property points to an extant
    ''' path on the local drive.  Returns <seealso cref="TestDataDirectory">TestDataDirectory</seealso>
    ''' on the current DataDirectory setting.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckDataDirectory() As Log
        ' Nothing is passed, so the result is always a new log from ValidateLog.
        Return TestDataDirectory(Me.DataDirectory, Nothing)
    End Function

    Public Overridable Function TestDataDirectory(ByVal potential As String, Optional ByVal errLog As Log = Nothing) As Log
        ' This base version accepts any path and adds no entries.
        Return ValidateLog(errLog)
    End Function

    Public Overrides Sub ClearAllData()
        ' Evaluator and assessor are optional; a missing one is skipped.
        MyBase.ClearAllData()
        'Clear the methdod caches.
        If Me.Evaluator IsNot Nothing Then Me.Evaluator.ClearAllData()
        If Me.FitnessAssessor IsNot Nothing Then Me.FitnessAssessor.ClearAllData()
    End Sub

    ''' <summary>
    ''' Makes sure the current solver has no to-do items registered in its notes.
    ''' </summary>
    ''' <param name="toDoLog"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckSolverNotesForToDos(Optional ByVal toDoLog As Log = Nothing,
                                                         Optional ByVal ignoreCase As Boolean = True) As Log
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Makes sure the current evaluator does not have any to-do items in its notes.
    ''' </summary>
    ''' <param name="toDoLog"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckEvaluatorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        If Me.Evaluator Is Nothing Then Return ValidateLog(toDoLog)
        Return Me.Evaluator.CheckNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Makes sure the current fitness assessor has no to-do items in its notes.
    ''' </summary>
    ''' <param name="toDoLog"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckFtnsAssessorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        If Me.FitnessAssessor Is Nothing Then Return ValidateLog(toDoLog)
        Return Me.FitnessAssessor.CheckNotesForToDos(toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Makes sure none of the response function groups of this solver have
    ''' to-do items in their notes.
    ''' </summary>
    ''' <param name="toDoLog"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckRespFuncGroupsNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(myRespFuncGps, toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' Recurses down this solver, its evaluator, fitness assessor, and
    ''' response methods makeing sure none of them have to-do items in their notes.
    ''' </summary>
    ''' <param name="toDoLog"></param>
    ''' <param name="ignoreCase"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
        toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
        Me.CheckEvaluatorNotesForToDos(toDoLog, ignoreCase)
        Me.CheckFtnsAssessorNotesForToDos(toDoLog, ignoreCase)
        Me.CheckRespFuncGroupsNotesForToDos(toDoLog, ignoreCase)

        Return toDoLog
    End Function

    ''' <summary>
    ''' Clears this solver, its fitness assessor, evaluator, and all response function groups.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ClearIDMaps()
        MyBase.ClearIDMaps()

        ' Null-conditional calls skip a missing evaluator or assessor.
        Me.Evaluator?.ClearIDMaps()
        Me.FitnessAssessor?.ClearIDMaps()
        Common.Entities.UtilFuncs.ClearAllIDMaps(myRespFuncGps)
    End Sub

    Public Overrides Sub ResolveAllReferences()
        ' The lambda reads mySOS each time it is invoked, so mySOS must be set when references
        ' are resolved. Detach clears it.
        ResolveAllReferences(Function(id) mySOS.ResolveID(id))
    End Sub

    Public Overridable Overloads Sub ResolveAllReferences(ByVal resolveFunc As Converter(Of Guid, Guid))
        MyBase.ResolveAllReferences()
        ' The evaluator receives resolveFunc, while the assessor resolves on its own. Groups
        ' are not resolved here; ResolveResponseFunctionGroupReferences does that.
        If Me.Evaluator IsNot Nothing Then Me.Evaluator.ResolveAllReferences(resolveFunc)
        If Me.FitnessAssessor IsNot Nothing Then Me.FitnessAssessor.ResolveAllReferences()
    End Sub

    ''' <summary>
    ''' Recurses through the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' of this solver to ensure that references to <see cref="ResponseFunction"></see>s
    ''' in the list exist in real objects. References are resolved using the system of 
    ''' systems contained in this solver. Subclasses should use this method in their
    ''' overrides to ensure that fitness assessors get the final word in determining
    ''' which response functions are assessed.
    ''' </summary>
    ''' <typeparam name="RespFuncT"></typeparam>
    ''' <param name="rfList"></param>
    ''' <remarks></remarks>
    Public Overridable Sub ResolveResponseFunctionGroupReferences(Of RespFuncT As ResponseFunction)(ByVal rfList As IReadOnlyKeyedCollection(Of Guid, RespFuncT),
                                                                                                    Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' An empty list returns before any group is touched. A Nothing resolveFunc is passed
        ' through unchanged.
        If rfList.Count = 0 Then Return
        For Each group In myRespFuncGps
            group.ResolveResponseFunctionReferences(rfList, resolveFunc)
        Next
    End Sub

    ''' <summary>
    ''' Recurses through the <see cref="SolverInterface.ResponseFunctionGroups"></see>
    ''' of this solver to ensure that references to <see cref="ResponseFunction"></see>s
    ''' in the list exist in real objects. References are resolved using the system of 
    ''' systems contained in this solver. Subclasses should use this method in their
    ''' overrides to ensure that fitness assessors get the final word in determining
    ''' which response functions are assessed.
    ''' </summary>
    ''' <typeparam name="RespFuncT"></typeparam>
    ''' <param name="rfList"></param>
    ''' <remarks></remarks>
    Public Overridable Sub ResolveResponseFunctionGroupReferences(Of RespFuncT As ResponseFunction)(ByVal rfList As IReadOnlyKeyedCollection(Of String, RespFuncT),
                                                                                                    Optional ByVal resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' Same contract as the Guid-keyed overload, for string-keyed lists.
        If rfList.Count = 0 Then Return
        For Each group In myRespFuncGps
            group.ResolveResponseFunctionReferences(rfList, resolveFunc)
        Next
    End Sub

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Reference-equal objects match at once. A non-solver or Nothing gives False before
        ' the operator runs.
        If obj Is Me Then Return True
        Dim so As SolverInterface = TryCast(obj, SolverInterface)
        Return (so IsNot Nothing) AndAlso (Me = so)
    End Function
    Public Shared Operator =(ByVal o1 As SolverInterface, ByVal o2 As SolverInterface) As Boolean
        ' Two Nothing operands are reference-equal and therefore equal.
        If o1 Is o2 Then Return True
        If o1 Is Nothing OrElse o2 Is Nothing Then Return False

        ' Assessor, evaluator and the group list are compared first; the Entity base equality
        ' decides last.
        If Not EqualsMaybeNull(o1.FitnessAssessor, o2.FitnessAssessor) Then Return False
        If Not EqualsMaybeNull(o1.Evaluator, o2.Evaluator) Then Return False
        If Not ItemListEquality(o1.myRespFuncGps, o2.myRespFuncGps) Then Return False

        'Fall on default system
        Return CType(o1, Entity) = CType(o2, Entity)
    End Operator
    Public Shared Operator <>(ByVal o1 As SolverInterface, ByVal o2 As SolverInterface) As Boolean
        Return Not (o1 = o2)
    End Operator

#Region "IDisposable Members"

    ''' <summary>
    ''' Disposal pattern implementation.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag is set even when disposing is False, and a second call does nothing. The
        ' lock is disposed only on the managed path.
        If (Not _disposedValue) Then
            'Free other state (managed objects).
            If disposing Then
                'Free current managed objects
                _boolsLock.Dispose()
            End If
        End If
        Me._disposedValue = True
    End Sub

    ''' <summary>
    ''' Disposal pattern implementation.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        'Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) Above
        Dispose(True)
        System.GC.SuppressFinalize(Me) 'Remember -- no clean up for this object after this
    End Sub

#End Region

#Region "ISerializable"

    ''' <summary>
    ''' Serializes this solver interface into the given node.
    ''' </summary>
    ''' <param name="typeTag">The typeTag to be given to all stored children under the given node</param>
    ''' <param name="into">The storage node that is to be used to store whatever state this solver needs to archive</param>
    ''' <param name="forVersion"></param>
    ''' <returns>The errLog</returns>
    ''' <remarks></remarks>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base state is written first, then the evaluator and assessor as children keyed
        ' by their GUID strings. AllData is written under "AllData" only when non-empty, so
        ' readers must allow it to be absent.
        errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)

        'Serialize the evaluator
        If Me.Evaluator IsNot Nothing Then
            into.AddChild(Me.Evaluator, typeTag, Me.Evaluator.GUID.ToString(), errLog)
        End If

        'Add the fitness assessor
        If Me.FitnessAssessor IsNot Nothing Then
            into.AddChild(Me.FitnessAssessor, typeTag, Me.FitnessAssessor.GUID.ToString(), errLog)
        End If

        'Save all data 
        Dim data As IterationDataSet = Me.AllData
        If data IsNot Nothing AndAlso data.Count > 0 Then into.AddChild(data, typeTag, "AllData", errLog)

        'Save the response function groups
        Common.Entities.UtilFuncs.SerializeEntities(into, myRespFuncGps, typeTag, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Retrieves a solver from an input archive.  Sub-types
    ''' which want to retrieve specific state should override this
    ''' method to do so as completely as possible and then call this method
    ''' to allow it to pick up the response function groups.
    ''' </summary>
    ''' <param name="typeTag"></param>
    ''' <param name="from"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' Only the base state and the groups are read back here. The evaluator, assessor and
        ' AllData written by Serialize are left to subtype overrides.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Restore all of the groups
        Common.Entities.UtilFuncs.DeserializeEntities(typeTag, from, errLog, myRespFuncGps, False)

        Return errLog
    End Function

#End Region

#Region "Verify Response Function Info Implementation Helpers"

    Protected Function GenerateUnusedResponseFunctionMessage(ByVal unused As List(Of ResponseFunction)) As String
        ' Zero unused functions give an empty string, and callers skip logging on empty. Every
        ' listed function must have an Owner.
        Dim cnt As Integer = unused.Count
        If cnt = 0 Then Return String.Empty

        Dim msg As String = Util.UtilFuncs.MakePluralPhrase("response function", cnt, False, True) &
            (If(cnt = 1, " is", " are")) & " not assigned to a response function group.  " &
            (If(cnt = 1, "It is:", "They are:")) & Environment.NewLine
        ' For three unused functions the header is followed by three tab-indented lines. Each
        ' line but the last ends with a comma.
        msg &= vbTab & unused(0).GetTypeAndIDString() & " of " & unused(0).Owner.GetTypeAndIDString()

        For unuse As Integer = 1 To cnt - 1
            msg &= "," & Environment.NewLine & vbTab & unused(unuse).GetTypeAndIDString() & " of " & unused(unuse).Owner.GetTypeAndIDString()
        Next

        Return msg
    End Function

    Protected Function CheckAllResponseFunctionsInGroups(ByVal sos As SystemOfSystems, Optional ByVal errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        Dim unused As New List(Of ResponseFunction)(10)
        CheckAllResponseFunctionsInGroups(sos, unused)

        ' Nothing unassigned means no entry at all; otherwise a single WARN lists them all.
        If unused.Count = 0 Then Return errLog
        Dim message As String = GenerateUnusedResponseFunctionMessage(unused)

        If Not String.IsNullOrEmpty(message) Then
            errLog.AddEntry(LogCategories.Warning, message, Nothing)
        End If

        Return errLog
    End Function

    Protected Function CheckAllResponseFunctionsInGroups(ByVal m As Model, Optional ByVal errLog As Log = Nothing) As Log

        ValidateLog(errLog)

        Dim unused As New List(Of ResponseFunction)(10)
        CheckAllResponseFunctionsInGroups(m, unused)

        Dim message As String = GenerateUnusedResponseFunctionMessage(unused)

        If Not String.IsNullOrEmpty(message) Then errLog.AddEntry(LogCategories.Warning, message, Nothing)

        Return errLog
    End Function

    Protected Sub CheckAllResponseFunctionsInGroups(ByVal sos As SystemOfSystems, ByVal unused As List(Of ResponseFunction))
        'SOS level functions
        For Each c As SOSConstraint In mySOS.Constraints
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next
        For Each c As NecessitationSOSSuboptionDependency In mySOS.NecessitationSuboptionDependencies
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next
        For Each c As ObviationSOSSuboptionDependency In mySOS.ObviationSuboptionDependencies
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next

        'Look through the models
        For Each m As Model In mySOS.SelectedModels
            ' Only selected models are checked, matching model_ChangedIsSelected, which pulls
            ' a deselected model's functions out of groups.
            CheckAllResponseFunctionsInGroups(m, unused)
        Next

        For Each ech As Echelon In mySOS.Subechelons
            ' The Echelon overload recurses through every subechelon level.
            CheckAllResponseFunctionsInGroups(ech, unused)
        Next
    End Sub

    Protected Sub CheckAllResponseFunctionsInGroups(ByVal m As Model, ByVal unused As List(Of ResponseFunction))
        'Model level functions
        For Each c As ModelConstraint In m.Constraints
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next
        For Each c As NecessitationModelSuboptionDependency In m.NecessitationSuboptionDependencies
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next
        For Each c As ObviationModelSuboptionDependency In m.ObviationSuboptionDependencies
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next
    End Sub

    Protected Sub CheckAllResponseFunctionsInGroups(ByVal ech As Echelon, ByVal unused As List(Of ResponseFunction))
        'Echelon level functions
        For Each c As EchelonConstraint In ech.Constraints
            If Me.FindGroup(c) Is Nothing Then unused.Add(c)
        Next

        For Each sub_ech As Echelon In ech.Subechelons
            CheckAllResponseFunctionsInGroups(sub_ech, unused)
        Next
    End Sub

#End Region

#Region "Changing FitAssessor / Evaluator Helpers"

    Protected Sub OnChangedFitnessAssessor(ByVal oldAssessor As FitnessAssessor)
        'Provides the "old value" and "new value" used in the change undo
        Dim oldAssessHelp As String = If(oldAssessor Is Nothing, "None", oldAssessor.StringID)
        Dim newAssessHelp As String = If(Me.FitnessAssessor Is Nothing, "None", Me.FitnessAssessor.StringID)

        ' Reads Me.FitnessAssessor as the new value, so a subclass setter must call this after
        ' assigning the new assessor. A Nothing value on either side is shown as "None".
        Dim undo As New UndoPack(New UndoablePropertyChange(Me, FIT_ASSESS_PROP, oldAssessor, Me.FitnessAssessor, "Change of fitness assessor from " & oldAssessHelp &
                                                            " to " & newAssessHelp & "."),
                                 String.Empty, ICompoundUndoable.BehaviorType.Sequential)
        RaiseEvent ChangedFitnessAssessor(Me, New ModifiedValueWithUndoEventArgs(Of FitnessAssessor)(oldAssessor, Me.FitnessAssessor, undo))
    End Sub

    Protected Sub OnChangedEvaluator(ByVal oldEvaler As Evaluator)
        'Provides the "old value" and "new value" used in the change undo
        Dim oldEvalerHelp As String = If(oldEvaler Is Nothing, "None", oldEvaler.StringID)
        Dim newEvalerHelp As String = If(Me.Evaluator Is Nothing, "None", Me.Evaluator.StringID)

        ' Reads Me.Evaluator as the new value, so a subclass setter must call this after
        ' assigning the new evaluator. A Nothing value on either side is shown as "None".
        Dim undo As New UndoPack(New UndoablePropertyChange(Me, EVALER_PROP, oldEvaler, Me.Evaluator, "Change of evaluator from " & oldEvalerHelp &
                                                            " to " & newEvalerHelp & "."),
                                 String.Empty, ICompoundUndoable.BehaviorType.Sequential)
        RaiseEvent ChangedEvaluator(Me, New ModifiedValueWithUndoEventArgs(Of Evaluator)(oldEvaler, Me.Evaluator, undo))
    End Sub

#End Region

#Region "Solver Event State Helper Methods"

    ''' <summary>
    ''' To be called by the Setup method to make sure all state is re-initialized before proceeding with the solver setup.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Start()
        ' Unpausing here raises Unpaused first if the solver was paused. Started is raised
        ' only after STARTED, TAKEN_DOWN and CANCELED have been set. FINISHED_STEPPING is left
        ' as it is; Abort is the shown path that clears it.
        Me.IsPaused = False
        Bool(Bools.STARTED) = True
        Bool(Bools.TAKEN_DOWN) = False
        Reset()
        RaiseStartedEvent()
    End Sub

    ''' <summary>
    ''' To be called last by the Run method to finish up the run loop and mark the solver finished.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Finish()
        ' Clears only PAUSED and STARTED. TAKEN_DOWN and CANCELED keep their values, and
        ' IsFinished depends on those two.
        Me.IsPaused = False
        Bool(Bools.STARTED) = False
        RaiseFinishedEvent()
    End Sub

    ''' <summary>
    ''' Resets the canceled state of the solver so that it may maybe can be used again.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub Reset()
        Bool(Bools.CANCELED) = False
    End Sub

    Protected Sub RaiseBeforeSetupEvent()
        RaiseEvent BeforeSetup(Me, EventArgs.Empty)
    End Sub

    Protected Sub RaiseAfterSetupEvent()
        RaiseEvent AfterSetup(Me, EventArgs.Empty)
    End Sub

    Protected Sub RaiseBeforeTakeDownEvent(Optional ByVal totalSteps As Integer = -1)
        ' -1 is the sentinel for "use CurrentStep", so -1 itself can never be passed as a real
        ' step number. The same rule holds for every Raise helper below.
        If totalSteps = -1 Then totalSteps = Me.CurrentStep
        RaiseEvent BeforeTakenDown(Me, New SingleValueEventArgs(Of Integer)(totalSteps))
    End Sub

    Protected Sub RaiseAfterTakeDownEvent(Optional ByVal totalSteps As Integer = -1)
        If totalSteps = -1 Then totalSteps = Me.CurrentStep
        ' TAKEN_DOWN is set before the event, so AfterTakenDown handlers already see
        ' IsFinished True and IsRunning False. This is the only place in this class that sets
        ' TAKEN_DOWN, so a TakeDown override must call it for IsFinished to become true
        ' without a cancel.
        Bool(Bools.TAKEN_DOWN) = True
        RaiseEvent AfterTakenDown(Me, New SingleValueEventArgs(Of Integer)(totalSteps))
    End Sub

    Protected Sub RaiseStartedEvent()
        RaiseEvent Started(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' To be called just before processing of the first iteration begins.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub RaiseStartedSteppingEvent()
        RaiseEvent StartedStepping(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' To be called by the <see cref="Step"></see> method after the last sucessful call to <see cref="StepOne"></see>
    ''' </summary>
    ''' <param name="forStep">The number of the step that the solver is at.</param>
    ''' <remarks></remarks>
    Protected Sub RaiseFinishedSteppingEvent(Optional ByVal forStep As Integer = -1)
        If forStep = -1 Then forStep = Me.CurrentStep
        ' The flag is set before the event, so FinishedStepping handlers already read
        ' IsFinishedStepping True.
        Bool(Bools.FINISHED_STEPPING) = True
        RaiseEvent FinishedStepping(Me, New SingleValueEventArgs(Of Integer)(forStep))
    End Sub

    ''' <summary>
    ''' To be called before the <see cref="StepOne"></see> method is called.
    ''' </summary>
    ''' <param name="forStep">The step about to be taken (defaults to the current step plus one)</param>
    ''' <remarks></remarks>
    Protected Sub RaiseBeforeSteppedEvent(Optional ByVal forStep As Integer = -1)
        ' Defaults to the step about to be taken. For example, with CurrentStep at 4 the event
        ' carries 5. AfterStepped reads CurrentStep after StepOne, so it also carries 5 when
        ' StepOne advanced by one.
        If forStep = -1 Then forStep = Me.CurrentStep + 1
        RaiseEvent BeforeStepped(Me, New SingleValueEventArgs(Of Integer)(forStep))
    End Sub

    ''' <summary>
    ''' Called after the <see cref="StepOne"></see> method has returned.
    ''' </summary>
    ''' <param name="forStep">The step that has been concluded (i.e. the new value for CurrentStep)</param>
    ''' <remarks></remarks>
    Protected Sub RaiseAfterSteppedEvent(Optional ByVal forStep As Integer = -1)
        If forStep = -1 Then forStep = Me.CurrentStep
        RaiseEvent AfterStepped(Me, New SingleValueEventArgs(Of Integer)(forStep))
    End Sub

    ''' <summary>
    ''' Called when the solver becomes paused.
    ''' </summary>
    ''' <param name="atStep">The number of the step that the solver is at.</param>
    ''' <remarks></remarks>
    Protected Sub RaisePausedEvent(Optional ByVal atStep As Integer = -1)
        If atStep = -1 Then atStep = Me.CurrentStep
        RaiseEvent Paused(Me, New SingleValueEventArgs(Of Integer)(atStep))
    End Sub

    ''' <summary>
    ''' Called when the solver stops being paused.
    ''' </summary>
    ''' <param name="atStep">The number of the step that the solver is at.</param>
    ''' <remarks></remarks>
    Protected Sub RaiseUnpausedEvent(Optional ByVal atStep As Integer = -1)
        If atStep = -1 Then atStep = Me.CurrentStep
        RaiseEvent Unpaused(Me, New SingleValueEventArgs(Of Integer)(atStep))
    End Sub

    ''' <summary>
    ''' Called by the <see cref="Finish"></see> method once the run loop has been wrapped up.
    ''' </summary>
    ''' <param name="totalSteps">The number of steps taken.</param>
    ''' <remarks></remarks>
    Protected Sub RaiseFinishedEvent(Optional ByVal totalSteps As Integer = -1)
        If totalSteps = -1 Then totalSteps = Me.CurrentStep
        RaiseEvent Finished(Me, New SingleValueEventArgs(Of Integer)(totalSteps))
    End Sub

    ''' <summary>
    ''' Called by <see cref="SetCanceled"></see> just 
    ''' after the user has requested that the solving method exit just before another step is taken.
    ''' </summary>
    ''' <param name="atStep">The number of the step being canceled.</param>
    ''' <remarks></remarks>
    Protected Sub RaiseCanceledEvent(Optional ByVal atStep As Integer = -1)
        If atStep = -1 Then atStep = Me.CurrentStep
        RaiseEvent Canceled(Me, New SingleValueEventArgs(Of Integer)(atStep))
    End Sub

#End Region

#Region "Group Helpers"

    ''' <summary>
    ''' Returns the <see cref="ResponseFunctionGroup"></see> in this solver that contains
    ''' the response function supplied or nothing if it is not found
    ''' </summary>
    ''' <param name="respFunc"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected ReadOnly Property FindGroup(ByVal respFunc As ResponseFunction) As ResponseFunctionGroup
        Get
            ' A linear scan that returns the first group holding the GUID. The exclusivity
            ' check is what makes the first match the only one.
            For Each grp As ResponseFunctionGroup In myRespFuncGps
                If grp.ResponseFunctions.ContainsKey(respFunc.GUID) Then Return grp
            Next
            Return Nothing
        End Get
    End Property

    Private Sub respFuncGps_AddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AddingItem
        ' Context is set before raising, so a cancel reason carries a description. Raising
        ' this event also runs me_AddingResponseFunctionGroup, through Handles Me, which holds
        ' the duplicate-name check.
        args.Context = "Addition of " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & "."
        RaiseEvent AddingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_AfterAddingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AfterAddingItem
        RaiseEvent AfterAddingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_AddedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AddedItem
        ' Each group's rename is checked against this solver's groups while it belongs here.
        ' RemovedItem detaches the check, so a removed group stops consulting this list.
        AddHandler args.Item.ChangingStringID, AddressOf rfGroup_ChangingStringID
        MyBase.RaisePropertyChanged("ResponseFunctionGroups")

        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateUndoableListInsert(Me.myRespFuncGps, AddedResponseFunctionGroupEvent, args, Me, "")

        ' AddedResponseFunctionGroup is raised only when an undo pack was produced.
        If undo IsNot Nothing Then RaiseEvent AddedResponseFunctionGroup(Me, New ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)(args, undo))
    End Sub

    Private Sub respFuncGps_AddItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AddItemCanceled
        RaiseEvent AddResponseFunctionGroupCanceled(Me, args)
    End Sub

    Private Sub respFuncGps_RemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.RemovingItem
        ' With no subscribers the method returns before Context is set; nothing else here
        ' reads it.
        If RemovingResponseFunctionGroupEvent Is Nothing Then Return
        args.Context = "Removal of " & args.Item.GetTypeAndIDString() & " from " & GetTypeAndIDString() & "."
        RaiseEvent RemovingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_AfterRemovingItem(ByVal sender As Object, ByVal args As ModifyingListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AfterRemovingItem
        RaiseEvent AfterRemovingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_RemovedItem(ByVal sender As Object, ByVal args As ModifiedListEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.RemovedItem
        RemoveHandler args.Item.ChangingStringID, AddressOf rfGroup_ChangingStringID
        MyBase.RaisePropertyChanged("ResponseFunctionGroups")

        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateCheckedUndoableListRemove(Me.myRespFuncGps, RemovedResponseFunctionGroupEvent, args, Me, "")

        If undo IsNot Nothing Then RaiseEvent RemovedResponseFunctionGroup(Me, New ModifiedListWithUndoEventArgs(Of ResponseFunctionGroup)(args, undo))
    End Sub

    Private Sub respFuncGps_RemoveItemCanceled(ByVal sender As Object, ByVal args As ModifyListCanceledEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.RemoveItemCanceled
        RaiseEvent RemoveResponseFunctionGroupCanceled(Me, args)
    End Sub

    Private Sub respFuncGps_MovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.MovingItem
        If MovingResponseFunctionGroupEvent Is Nothing Then Return
        args.Context = Common.Entities.UtilFuncs.MakeMovingItemContext(Of ResponseFunctionGroup)(Me, args)
        RaiseEvent MovingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_AfterMovingItem(ByVal sender As Object, ByVal args As MovingListItemEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.AfterMovingItem
        RaiseEvent AfterMovingResponseFunctionGroup(Me, args)
    End Sub

    Private Sub respFuncGps_MovedItem(ByVal sender As Object, ByVal args As MovedListItemEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.MovedItem
        ' PropertyChanged is raised before the no-subscriber shortcut, so bindings refresh
        ' even when nobody listens to MovedResponseFunctionGroup.
        MyBase.RaisePropertyChanged("ResponseFunctionGroups")

        If MovedResponseFunctionGroupEvent Is Nothing Then Return 'No need to do this work if event is unsubscribed
        Dim undo As IUndoPack = Common.Entities.UtilFuncs.CreateComplementaryMethodUndoForMove(Of ResponseFunctionGroup)(Me, myRespFuncGps, args)
        RaiseEvent MovedResponseFunctionGroup(Me, New MovedListItemWithUndoEventArgs(Of ResponseFunctionGroup)(args, undo))
    End Sub

    Private Sub respFuncGps_MoveItemCanceled(ByVal sender As Object, ByVal args As MoveListItemCanceledEventArgs(Of ResponseFunctionGroup)) Handles myRespFuncGps.MoveItemCanceled
        RaiseEvent MoveResponseFunctionGroupCanceled(Me, args)
    End Sub

    ''' <summary>
    ''' Just sets the item to a group with a temp name -- this is auto-given its UID when added to the collection.
    ''' </summary>
    ''' <param name="forList"></param>
    ''' <param name="item"></param>
    ''' <remarks></remarks>
    Private Sub respFuncGps_CreateNewItem(ByVal forList As Object, ByRef item As ResponseFunctionGroup) Handles myRespFuncGps.CreateNewItem
        Dim i As Integer = 1
        item = New ResponseFunctionGroup(GenerateTempName(Of ResponseFunctionGroup)("Response Group", i, myRespFuncGps, False, False))
    End Sub

    Private Sub rfGroup_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String))
        args.Context = "Response function group name change"
        ' A name clash cancels the rename with an ERR category, leaving the old name in place.
        If Not CheckIDUniqueness(args.NewValue, who, myRespFuncGps) Then args.CancelWithReason("Response function group names must be unique and one with the name """ & args.NewValue & """ already exists in " & GetTypeAndIDString() & ".", LogCategories.Error)
    End Sub

#End Region

#Region "Solver State Variable Change Helpers"

    ''' <summary>
    ''' Accesses the internal state flags in a thread safe manner (since these flags can
    ''' impact whether or not the simulation state vars can be accessed or are frequently
    ''' changed from multiple threads in different methods that are exposed).
    ''' </summary>
    ''' <param name="flag"></param>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Property Bool(ByVal flag As Bools) As Boolean
        Get
            ' Each get or set holds the lock only for one bit. Sequences that touch several
            ' flags, such as SetCanceled, Start, Finish and Abort, are not atomic, and another
            ' thread can read a mix of old and new flags between them. The lock is built with
            ' NoRecursion, so nothing inside it may call Bool again; every event here is
            ' raised after the lock is released. Once Dispose has run, the lock is disposed
            ' and any flag access throws ObjectDisposedException.
            Me._boolsLock.EnterReadLock()
            Try
                Return Me._bools(flag)
            Finally
                Me._boolsLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As Boolean)
            Me._boolsLock.EnterWriteLock()
            Try
                Me._bools(flag) = value
            Finally
                Me._boolsLock.ExitWriteLock()
            End Try
        End Set
    End Property

#End Region

#Region "Add Response Function Group Handlers"

    ''' <summary>
    ''' Used to only allow unique names to be added to the list.
    ''' </summary>
    ''' <param name="who"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub me_AddingResponseFunctionGroup(ByVal who As SolverInterface, ByVal args As ModifyingListEventArgs(Of ResponseFunctionGroup)) Handles Me.AddingResponseFunctionGroup
        ' The incoming group is compared against the groups already in the list; a clash
        ' cancels the addition with an ERR category.
        Dim goodName As Boolean = CheckIDUniqueness(args.Item, myRespFuncGps)
        If Not goodName Then args.CancelWithReason("Cannot add " & args.Item.GetTypeAndIDString() & " to " & GetTypeAndIDString() & ".  A group by that name already exists in the solver.", LogCategories.Error)
    End Sub

#End Region

#Region "Copy Constructor Helpers"

    ''' <summary>
    ''' Copies all of the <paramref name="from"></paramref> members into new objects and
    ''' adds them to the <paramref name="into"></paramref> ID map collection.
    ''' </summary>
    ''' <typeparam name="ET"></typeparam>
    ''' <param name="from"></param>
    ''' <param name="into"></param>
    ''' <param name="copyUID"></param>
    ''' <remarks></remarks>
    Private Sub DuplicateAll(Of ET As IEntity)(ByVal from As IReadOnlyCollection(Of ET), ByVal into As IKeyedCollection(Of Guid, ET),
                                               ByVal copyUID As Boolean)
        For Each valThing As ET In from
            ' With copyUID the clone keeps the source GUID. Without it, the clone gets its own
            ' GUID and the next lines record the mapping from the source item to that new
            ' GUID, so references can later be translated.
            Dim newThing As ET = DirectCast(valThing.Clone(copyUID), ET)
            into.Add(newThing)
            If Not copyUID Then
                ' The clone's own ID mappings are absorbed first, then the source item is
                ' mapped to the clone's GUID.
                IDMapManager.AbsorbFrom(newThing)
                IDMapManager(valThing) = newThing.GUID
            End If
        Next
    End Sub
#End Region

#Region "SOS / Lower level Change Response Helpers"

    Private Sub AddAllHandlers(ByVal forSOS As SystemOfSystems)
        ' A Nothing system attaches nothing. Every model, selected or not, is subscribed. Each
        ' subscription keeps this solver reachable from that model or echelon until
        ' RemoveAllHandlers or the matching Remove... call detaches it.
        If forSOS Is Nothing Then Return

        For Each m As Model In forSOS.Models
            AddModelHandlers(m)
        Next
        For Each ech As Echelon In forSOS.Subechelons
            AddEchelonHandlers(ech)
        Next
    End Sub

    ''' <summary>
    ''' Must traverse the same models and echelons as AddAllHandlers, so the two must change
    ''' together.
    ''' </summary>
    Private Sub RemoveAllHandlers(ByVal forSOS As SystemOfSystems)
        If forSOS Is Nothing Then Return

        For Each m As Model In forSOS.Models
            RemoveModelHandlers(m)
        Next
        For Each ech As Echelon In forSOS.Subechelons
            RemoveEchelonHandlers(ech)
        Next
    End Sub

    Private Sub echelon_RemovedConstraint(ByVal sender As Echelon, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonConstraint))
        ' Removing a constraint from an echelon removes it from every group within the same
        ' undo.
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub echelon_RemovedFunction(ByVal sender As Echelon, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonFunction))
        Dim undo As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        args.UndoPack.Add(undo)
    End Sub

#Region "Model Helpers"

    Private Sub AddModelHandlers(ByVal m As Model)

        If m Is Nothing Then Return

        AddHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
        AddHandler m.ChangedIsSelected, AddressOf Me.model_ChangedIsSelected
        AddHandler m.RemovedNecessitationSuboptionDependency, AddressOf Me.model_RemovedNecessitationSuboptionDependency
        AddHandler m.RemovedObviationSuboptionDependency, AddressOf Me.model_RemovedObviationSuboptionDependency
    End Sub

    Private Sub RemoveModelHandlers(ByVal m As Model)

        If m Is Nothing Then Return

        RemoveHandler m.RemovedConstraint, AddressOf Me.model_RemovedConstraint
        RemoveHandler m.ChangedIsSelected, AddressOf Me.model_ChangedIsSelected
        RemoveHandler m.RemovedNecessitationSuboptionDependency, AddressOf Me.model_RemovedNecessitationSuboptionDependency
        RemoveHandler m.RemovedObviationSuboptionDependency, AddressOf Me.model_RemovedObviationSuboptionDependency
    End Sub

#End Region

#Region "Echelon Helpers"

    Private Sub AddEchelonHandlers(ByVal ech As Echelon)
        If ech Is Nothing Then Return

        AddHandler ech.RemovedConstraint, AddressOf echelon_RemovedConstraint
        AddHandler ech.AddedSubechelon, AddressOf echelon_AddedSubechelon

        ' Recursion subscribes the whole subtree. AddedSubechelon then covers echelons
        ' inserted later at any level.
        For Each subEch As Echelon In ech.Subechelons
            AddEchelonHandlers(subEch)
        Next
    End Sub

    Private Sub RemoveEchelonHandlers(ByVal ech As Echelon)
        If ech Is Nothing Then Return

        RemoveHandler ech.RemovedConstraint, AddressOf echelon_RemovedConstraint
        RemoveHandler ech.AddedSubechelon, AddressOf echelon_AddedSubechelon

        For Each subEch As Echelon In ech.Subechelons
            RemoveEchelonHandlers(subEch)
        Next
    End Sub

#End Region

#Region "Add / RemoveFunction Handlers"

    Private Sub AddModelFunctionHandlers(ByVal modFunc As ModelFunction)
        If modFunc Is Nothing Then Return
    End Sub

    Private Sub RemoveModelFunctionHandlers(ByVal modFunc As ModelFunction)
        If modFunc Is Nothing Then Return
    End Sub

    Private Sub AddSOSFunctionHandlers(ByVal sosFunc As SOSFunction)
        If sosFunc Is Nothing Then Return
    End Sub

    Private Sub RemoveSOSFunctionHandlers(ByVal sosFunc As SOSFunction)
        If sosFunc Is Nothing Then Return
    End Sub

    Private Sub AddEchelonFunctionHandlers(ByVal echFunc As EchelonFunction)
        If echFunc Is Nothing Then Return
    End Sub

    Private Sub RemoveEchelonFunctionHandlers(ByVal echFunc As EchelonFunction)
        If echFunc Is Nothing Then Return
    End Sub

    Private Sub sosFunc_RemovedPerformanceMeasure(ByVal sender As SOSFunction, ByVal args As ModifiedListWithUndoEventArgs(Of SOSPerformanceMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub sosFunc_RemovedReliabilityMeasure(ByVal sender As SOSFunction, ByVal args As ModifiedListWithUndoEventArgs(Of SOSReliabilityMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub echFunc_RemovedPerformanceMeasure(ByVal sender As EchelonFunction, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonPerformanceMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub echFunc_RemovedReliabilityMeasure(ByVal sender As EchelonFunction, ByVal args As ModifiedListWithUndoEventArgs(Of EchelonReliabilityMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub modFunc_RemovedPerformanceMeasure(ByVal sender As ModelFunction, ByVal args As ModifiedListWithUndoEventArgs(Of ModelPerformanceMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub modFunc_RemovedReliabilityMeasure(ByVal sender As ModelFunction, ByVal args As ModifiedListWithUndoEventArgs(Of ModelReliabilityMeasure))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

#End Region

#Region "Model Handlers"

    Private Sub model_RemovedConstraint(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelConstraint))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub model_AddedFunction(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelFunction))
        AddModelFunctionHandlers(args.Item)
    End Sub

    Private Sub model_RemovedFunction(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelFunction))
        Dim undo As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        RemoveModelFunctionHandlers(args.Item)
        args.UndoPack.Add(undo)
    End Sub

    Private Sub model_RemovedNecessitationSuboptionDependency(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of NecessitationModelSuboptionDependency))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub model_RemovedObviationSuboptionDependency(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ObviationModelSuboptionDependency))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub model_RemovedResource(ByVal sender As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelResource))
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    ''' <summary>
    ''' When a model is deselected, all of its constraints can no longer be considered
    ''' members of any group.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub model_ChangedIsSelected(ByVal sender As Model, ByVal args As ModifiedValueWithUndoEventArgs(Of Boolean))
        ' Only deselection acts. Reselecting a model does not put its functions back into
        ' groups; only undoing the deselection through this UndoPack does.
        If args.NewValue Then Return

        For Each c As ModelConstraint In sender.Constraints
            OnResponseFunctionRemoved(c, args.UndoPack)
        Next
        For Each c As NecessitationModelSuboptionDependency In sender.NecessitationSuboptionDependencies
            OnResponseFunctionRemoved(c, args.UndoPack)
        Next
        For Each c As ObviationModelSuboptionDependency In sender.ObviationSuboptionDependencies
            OnResponseFunctionRemoved(c, args.UndoPack)
        Next
    End Sub

#End Region

#Region "Echelon Event Handlers"

    Private Sub echelon_AddedSubechelon(ByVal sender As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon))
        AddEchelonHandlers(args.Item)
    End Sub

    Private Sub echelon_RemovedSubechelon(ByVal sender As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon))
        Dim undo As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

        'See if any of the constraints in the echlon being deleted could be uses as group constraint.
        For Each c As EchelonConstraint In args.Item.Constraints
            OnResponseFunctionRemoved(c, undo)
        Next

        RemoveEchelonHandlers(args.Item)

        args.UndoPack.Add(undo)
    End Sub

#End Region

#Region "SOS Event Handlers"

    Private Sub mySOS_AddedSubechelon(ByVal sender As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.AddedSubechelon
        ' Echelons added later, and their whole subtree, get handlers.
        AddEchelonHandlers(args.Item)
    End Sub

    Private Sub mySOS_RemovedSubechelon(ByVal sender As StructureNode, ByVal args As ModifiedListWithUndoEventArgs(Of Echelon)) Handles mySOS.RemovedSubechelon
        ' Membership removals for the echelon's constraints are gathered into one pack and
        ' added to the removal's own undo pack, so undoing the echelon removal also restores
        ' those memberships.
        Dim undo As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

        'See if any of the constraints in the echlon being deleted could be uses as group constraint.
        For Each c As EchelonConstraint In args.Item.Constraints
            OnResponseFunctionRemoved(c, undo)
        Next

        ' Handlers come off the whole removed subtree, so that echelon no longer calls into
        ' this solver.
        RemoveEchelonHandlers(args.Item)
        args.UndoPack.Add(undo)
    End Sub

    Private Sub mySOS_RemovedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.RemovedModel
        ' Same pattern as echelon removal: all three kinds of model response functions are
        ' pulled from groups into one pack that joins the model removal's undo.
        Dim undo As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

        'Remove functions and constraints
        For Each c As ModelConstraint In args.Item.Constraints
            OnResponseFunctionRemoved(c, undo)
        Next

        For Each c As NecessitationModelSuboptionDependency In args.Item.NecessitationSuboptionDependencies
            OnResponseFunctionRemoved(c, undo)
        Next

        For Each c As ObviationModelSuboptionDependency In args.Item.ObviationSuboptionDependencies
            OnResponseFunctionRemoved(c, undo)
        Next

        ' Detaching here stops a removed model from calling into this solver.
        RemoveModelHandlers(args.Item)
        args.UndoPack.Add(undo)

    End Sub

    Private Sub mySOS_AddedModel(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of Model)) Handles mySOS.AddedModel
        ' Models added later get the same handlers as those present at construction.
        AddModelHandlers(args.Item)
    End Sub

    Private Sub mySOS_RemovedConstraint(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of SOSConstraint)) Handles mySOS.RemovedConstraint
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub mySOS_RemovedNecessitationSuboptionDependency(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of NecessitationSOSSuboptionDependency)) Handles mySOS.RemovedNecessitationSuboptionDependency
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

    Private Sub mySOS_RemovedObviationSuboptionDependency(ByVal sender As SystemOfSystems, ByVal args As ModifiedListWithUndoEventArgs(Of ObviationSOSSuboptionDependency)) Handles mySOS.RemovedObviationSuboptionDependency
        OnResponseFunctionRemoved(args.Item, args.UndoPack)
    End Sub

#End Region

#End Region

#End Region

End Class
