Option Strict On

''' <summary>Bundles several <see cref="IUndoable"/>s together to undo/redo as one.
''' Each <see cref="IUndoable"/> corresponds to a different field
''' that was changed during a update to a <c>DomainObj</c>.</summary>
Public Class UndoPack : Inherits CompoundUndoable : Implements IUndoPack

    ''' <summary>The undo pack created and returned by the database loading process.
    ''' You <i>MUST</i> 'remember' this object and use it to initialize your object <b>before</b>
    ''' you create an <see cref="UndoPack"/> to collect the initialization undos from your initializer.</summary>
    Public Function PopLoadPack() As IUndoPack Implements IUndoPack.PopLoadPack
        ' Redirection is cleared so later Adds and Rescinds act on this pack's own list again. The
        ' previous target is returned, which is this pack itself if nothing was ever pushed.
        Dim old As IUndoPack = _currLoadPack
        _currLoadPack = Me
        Return old
    End Function
    ''' <summary>Sets the current <see cref="UndoPack"/> to <paramref name="pack"/>.</summary>
    Public Sub PushLoadPack(pack As IUndoPack) Implements IUndoPack.PushLoadPack
        ' From here on Add and Rescind forward to pack instead of the local list. Both dereference
        ' it, so pack must not be Nothing. If pack is itself forwarding, the calls follow its
        ' target in turn.
        _currLoadPack = pack
    End Sub
    Private _currLoadPack As IUndoPack

#Region "IUndoable Collection"

    ''' <summary>Appends <paramref name="toUndo"/> to the stack and marks it as <see cref="IUndoable.IsStacked"/>.</summary>
    Public Sub Add(toUndo As IUndoable) Implements IUndoPack.Add
        ' IsStacked is set even when the undoable is forwarded to the load pack.
        toUndo.IsStacked = True
        If _currLoadPack Is Me Then
            _undos.Add(toUndo)
        Else
            ' We are using a database import/loading pack....
            _currLoadPack.Add(toUndo)
        End If
    End Sub
    ''' <summary>Removes the last <see cref="IUndoable"/> from the stack and returns it.</summary>
    ''' <returns><c>Nothing</c> if <see cref="Undoables"/> is empty, 
    ''' otherwise the last <see cref="IUndoable"/> (now not marked <see cref="IUndoable.IsStacked"/>).</returns>
    Public Function Rescind() As IUndoable Implements IUndoPack.Rescind
        ' While a load pack is pushed, withdrawal comes from that pack, not from this one's list.
        If _currLoadPack IsNot Me Then Return _currLoadPack.Rescind
        ' An empty list gives -1, which returns Nothing below.
        Dim i As Int32 = _undos.Count - 1
        If i < 0 Then Return Nothing
        Dim stacked As IUndoable = _undos(i)
        stacked.IsStacked = False
        _undos.RemoveAt(i)
        Return stacked
    End Function
    ''' <summary>The sequence of <see cref="IUndoable"/>s stored for sequential undo/redo.</summary>
    Public ReadOnly Property Undoables As Collections.IReadOnlyCollection(Of IUndoable)
        Get
            ' This is the live list, so it reflects later Adds and Rescinds.
            Return _undos
        End Get
    End Property
    ''' <summary>
    ''' 30 is only the initial capacity; the list grows past it.
    ''' </summary>
    Private ReadOnly _undos As New Collections.List(Of IUndoable)(30)

#End Region

#Region "IUndoable Implementation"

    Public Overrides ReadOnly Property CanRedo As Boolean
        Get
            If Not MyBase.CanRedo Then Return False
            ' An empty pack reports whatever the base reports.
            For Each u In _undos
                If Not u.CanRedo Then Return False
            Next u
            Return True
        End Get
    End Property


    Public Overrides ReadOnly Property CanUndo As Boolean
        Get
            If Not MyBase.CanUndo Then Return False
            For Each u In _undos
                If Not u.CanUndo Then Return False
            Next u
            Return True
        End Get
    End Property


    Public Overrides Function Redo() As Boolean
        ' When disabled, children are neither verified nor redone; only OnSuccessfulRedo's result
        ' is returned.
        If Disabled(IUndoable.Action.Redo) Then Return OnSuccessfulRedo()
        VerifyCanRedo()
        Dim redoSucc As Boolean = True
        ' Redo always runs in insertion order, whatever Behavior is.
        For Each u As IUndoable In _undos
            ' Non-short-circuit And keeps redoing the rest after a failure. The result is True
            ' only if every child succeeded.
            redoSucc = redoSucc And u.Redo()
        Next
        Return redoSucc AndAlso OnSuccessfulRedo()
    End Function
    Public Overrides Function Undo() As Boolean
        If Disabled(IUndoable.Action.Undo) Then Return OnSuccessfulUndo()
        VerifyCanUndo()
        Dim undoSucc As Boolean = True
        Dim first As Int32 = 0
        Dim last As Int32 = _undos.Count - 1
        Dim incr As Int32 = 1
        ' Sequential undoes newest first: with 3 undoables the loop visits 2, 1, 0, while Causal
        ' visits 0, 1, 2. An empty list runs no iterations either way.
        If Behavior = ICompoundUndoable.BehaviorType.Sequential Then first = last : last = 0 : incr = -1
        For i As Int32 = first To last Step incr
            ' And, not AndAlso, so a failed undo does not stop the remaining ones.
            undoSucc = undoSucc And _undos(i).Undo()
        Next
        Return undoSucc AndAlso OnSuccessfulUndo()
    End Function


    Public Overrides Property Description As String
        Get
            ' An explicit description wins. Otherwise it is taken from the current first undoable
            ' each time it is read, so it follows later Adds and Rescinds.
            If Not String.IsNullOrEmpty(MyBase.Description) Then Return MyBase.Description
            Dim first As IUndoable = Collections.UtilFuncs.First(Of IUndoable)(_undos)
            If first Is Nothing Then Return "Empty undo pack"
            Return first.Description
        End Get
        Set(value As String)
            MyBase.Description = value
        End Set
    End Property

#End Region

    ''' <summary>Initializes a new instance having <paramref name="desc"/> as it's <see cref="IUndoable.Description"/>.
    ''' Sets <see cref="ICompoundUndoable.Behavior"/> to <see cref="ICompoundUndoable.BehaviorType.Causal"/>.
    ''' Use this <c>UndoPack</c> constructor only when its <see cref="IUndoable"/>s have
    ''' <em>similar, mirror image behavior</em> when undone or redone.
    ''' For example, if two linking fields need to change <b><em>in sync</em></b> during a update operation,
    ''' <see cref="ICompoundUndoable.BehaviorType.Causal"/> behavior is appropriate; but if two linking fields
    ''' are assigned during the first update operation and then unassigned in the second drag-and-drop direction,
    ''' then <see cref="ICompoundUndoable.BehaviorType.Sequential"/> behavior is appropriate.</summary> 
    Public Sub New(Optional desc As String = "")
        MyBase.New(desc, ICompoundUndoable.BehaviorType.Causal)
        ' Adds go to this pack's own list until PushLoadPack redirects them.
        _currLoadPack = Me
    End Sub
    ''' <summary>Initializes a new instance of <see cref="UndoPack"/> and sets the <see cref="ICompoundUndoable.Behavior"/>
    ''' to <paramref name="behav"/>.</summary>
    Public Sub New(behav As ICompoundUndoable.BehaviorType)
        Me.New(String.Empty, behav)
    End Sub
    ''' <summary>Initializes a new instance having <paramref name="desc"/> as it's <see cref="IUndoable.Description"/>
    ''' and <see cref="ICompoundUndoable.Behavior"/> of <paramref name="behav"/>.</summary>
    Public Sub New(desc As String, behav As ICompoundUndoable.BehaviorType)
        MyBase.New(desc, behav)
        _currLoadPack = Me
    End Sub
    ''' <summary>Initializes a new instance of <see cref="UndoPack"/> containing a single <see cref="IUndoable"/>, <paramref name="first"/>,
    ''' having <paramref name="desc"/> for its <see cref="IUndoable.Description"/> (or if not provided, <paramref name="first"/>'s
    ''' <see cref="IUndoable.Description"/> if <paramref name="first"/> is not <c>Nothing</c>).</summary>
    ''' <remarks>Use this constructor when the pack is only expected to hold one <see cref="IUndoable"/> but you
    ''' still need to use an <see cref="UndoPack"/> due to circumstance (e.g., uncertainty about current state).</remarks>
    Public Sub New(first As IUndoable, Optional desc As String = "", Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Causal)
        Me.New(desc, behav)
        ' Going through Add marks first as IsStacked, like any other added undoable.
        Add(first)
    End Sub


End Class
