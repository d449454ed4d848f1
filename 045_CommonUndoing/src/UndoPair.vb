Option Strict On

''' <summary>Stores and undoes/redoes a pair of <see cref="IUndoable"/>s in a specific pair-wise order
''' (reverse for undo, normal for redo).</summary>
''' <remarks>This class is convenient in two situations:
''' <list type="number">
''' <item>When adding an <see cref="IUndoable"/> to an <see cref="UndoPack"/> has cascading side effects
''' that add or remove additional <see cref="IUndoable"/>s from the <see cref="UndoPack"/>.
''' This is related to the above point: in this case one may want to keep adding <see cref="IUndoable"/>s
''' to an existing <see cref="UndoPack"/>, but an <see cref="UndoPack"/> cannot contain an <see cref="UndoPack"/>
''' and so is not appropriate in this case.</item>
''' <item>When undoing an <see cref="IUndoable"/> immediately involves redoing another <see cref="IUndoable"/> and vice versa,
''' it can be easy to forget which <see cref="IUndoable"/> came first and how to undo/redo it.
''' For instance, when <c>A</c> is undone, <c>B</c> is redone but when <c>B</c> is undone, <c>A</c> is redone.
''' If the side-effect occurs from the <c>B</c> message-pair to the <c>A</c> message-pair,
''' then it is helpful to use <see cref="UndoPair"/> to store those 2 message-pairs.
''' Then if <see cref="CompoundUndoable.Behavior"/> is <see cref="ICompoundUndoable.BehaviorType.Causal"/>,
''' <see cref="UndoPair.Newer"/> will be undone before <see cref="UndoPair.Older"/> on <see cref="Undo()"/>
''' and redone after <see cref="UndoPair.Older"/> on <see cref="Redo()"/>;
''' else if <see cref="CompoundUndoable.Behavior"/> is <see cref="ICompoundUndoable.BehaviorType.Sequential"/>,
''' then the order of undo/redo is reversed.</item>
''' </list>
''' </remarks>
Public Class UndoPair : Inherits CompoundUndoable

    ''' <summary>The key method this class' API. Initializes <see cref="Newer"/> and <see cref="Older"/> from the supplied arguments
    ''' and sets <see cref="CompoundUndoable.Description"/> to <paramref name="desc"/> if supplied.</summary>
    ''' <remarks>Pass values to <paramref name="behav"/> that you expect will improve readability of
    ''' your code and the <c>IUndoable.Description</c> of this <see cref="UndoPair"/>.</remarks>
    Public Sub New(newer As IUndoable, older As IUndoable, Optional desc As String = "",
                   Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential)
        ' Unlike UndoPack, the default behavior here is Sequential.
        MyBase.New(desc, behav)
        ' Fields are set directly, bypassing the property setters, so the constructor does not
        ' mark newer or older as IsStacked.
        _newer = newer
        _older = older
    End Sub
    Private _newer As IUndoable
    Private _older As IUndoable
    ''' <summary>The "second" <see cref="IUndoable"/> stored in this <see cref="UndoPair"/>
    ''' temporally relative to <see cref="Older"/>, but relatively to <see cref="Undo()"/> its the <i>first</i>
    ''' <see cref="IUndoable"/> undone.
    ''' This state change may be <em>equal and opposite</em> to <see cref="Older"/> when <see cref="CompoundUndoable.Behavior()"/> is
    ''' <see cref="ICompoundUndoable.BehaviorType.Causal"/> or <em>equal and same</em> to <see cref="Older"/> when 
    ''' <see cref="CompoundUndoable.Behavior()"/>value is <see cref="ICompoundUndoable.BehaviorType.Sequential"/>.</summary>
    Public Property Newer As IUndoable
        Get
            Return _newer
        End Get
        Set(value As IUndoable)
            _newer = value
            ' Nothing is accepted here. However, CanUndo, CanRedo and Do dereference both fields,
            ' so both must be set before those are used.
            If _newer IsNot Nothing Then _newer.IsStacked = True
        End Set
    End Property
    ''' <summary>The "first" <see cref="IUndoable"/> stored in this <see cref="UndoPair"/>
    ''' temporally relative to <see cref="Newer"/>, but relatively to <see cref="Undo()"/> its the <i>last</i>
    ''' <see cref="IUndoable"/> undone.
    ''' This state change may be <em>equal and opposite</em> to <see cref="Newer"/> when <see cref="CompoundUndoable.Behavior()"/> is 
    ''' <see cref="ICompoundUndoable.BehaviorType.Causal"/> or <em>equal and same</em> to <see cref="Newer"/> when 
    ''' <see cref="CompoundUndoable.Behavior()"/>value is <see cref="ICompoundUndoable.BehaviorType.Sequential"/>.</summary>
    Public Property Older As IUndoable
        Get
            Return _older
        End Get
        Set(value As IUndoable)
            _older = value
            If _older IsNot Nothing Then _older.IsStacked = True
        End Set
    End Property

#Region "IUndoable"

    ''' <summary>True if and only if <see cref="Newer"/> and <see cref="Older"/> both can redo.</summary>
    Public Overrides ReadOnly Property CanRedo As Boolean
        Get
            ' Both fields are dereferenced, so neither may be Nothing here.
            Return _newer.CanRedo AndAlso _older.CanRedo
        End Get
    End Property
    ''' <summary>True if and only if <see cref="Newer"/> and <see cref="Older"/> both can undo.</summary>
    Public Overrides ReadOnly Property CanUndo As Boolean
        Get
            Return _newer.CanUndo AndAlso _older.CanUndo
        End Get
    End Property

    Public Overrides Function Redo() As Boolean
        Return [Do](IUndoable.Action.Redo, Function() OnSuccessfulRedo(), Sub() VerifyCanRedo(),
          Function(u As IUndoable) u.Redo())
    End Function
    Public Overrides Function Undo() As Boolean
        Return [Do](IUndoable.Action.Undo, Function() OnSuccessfulUndo(), Sub() VerifyCanUndo(),
          Function(u As IUndoable) u.Undo())
    End Function
    Private Function [Do](action As IUndoable.Action, succFunc As Func(Of Boolean), verifyFunc As System.Action,
                          doFunc As Func(Of IUndoable, Boolean)) As Boolean
        ' When disabled, verification and both children are skipped; only the success callback's
        ' result is returned.
        If Disabled(action) Then Return succFunc.Invoke()

        ' VerifyXXX throws exceptions if it goes wrong
        verifyFunc.Invoke()

        Dim first As IUndoable, second As IUndoable
        ' As in UndoPack: Causal runs the pair in the order it happened (Older, then Newer) both
        ' ways; Sequential undoes Newer first and redoes Older first, so a redo replays the
        ' changes in their original order.
        If Behavior = ICompoundUndoable.BehaviorType.Causal OrElse action = IUndoable.Action.Redo Then
            first = _older : second = _newer
        Else
            first = _newer : second = _older
        End If
        ' And evaluates both calls, so the second runs even if the first fails. succFunc runs only
        ' when both succeeded.
        Return (doFunc.Invoke(first) And doFunc.Invoke(second)) AndAlso succFunc.Invoke()
    End Function

    ''' <summary>Returns the <see cref="IUndoable.Description"/> of <see cref="Older"/> if
    ''' <see cref="CompoundUndoable.Description"/> is empty, else returns <see cref="CompoundUndoable.Description"/>.
    ''' If there is no <see cref="CompoundUndoable.Description"/> and <see cref="Older"/> is <c>Nothing</c>, returns "Empty undo
    ''' pair".</summary>
    Public Overrides Property Description As String
        Get
            ' An explicit description wins. Otherwise Older's description is used, never Newer's.
            If MyBase.Description.Length > 0 Then Return MyBase.Description
            If _older Is Nothing Then Return "Empty undo pair"
            Return _older.Description
        End Get
        Set(value As String)
            MyBase.Description = value
        End Set
    End Property

#End Region

End Class
