' Provides a tool strip split button whose drop down hosts an undo/redo list control, plus an undo
' subclass. The button keeps no list state of its own. Its LoadType, MaxShownOperations and
' UndoStack properties forward to the hosted list. It mirrors the list's stack in a field only to
' receive the stack's Changed event and toggle Enabled. Before the drop down opens, the list is
' made visible; once it has opened, the list is told it was shown so it reloads and resizes, and
' closing tells it to clear its selection. The undo subclass turns a plain click or a chosen list
' entry into undo calls on the stack.
Imports System.ComponentModel

Imports Common.Events
Imports Common.Undoing


Public Enum LoadType As Byte
    ''' <summary>
    ''' Load the drop down as the undo stack changes.
    ''' </summary>
    Active = 0
    ''' <summary>
    ''' Load the drop down when needed.
    ''' </summary>
    Lazy = 1
End Enum

Public Enum StackType As Byte
    Undo
    Redo
End Enum

Public Class UndoRedoSplitButton
    Inherits ToolStripSplitButton

    Protected WithEvents urList As ucUndoRedoList
    ''' <summary>
    ''' Mirrors urList's stack so Changed can be handled here; the property setter and constructor
    ''' both assign it from the list afterwards so both follow the same stack.
    ''' </summary>
    Private WithEvents myUndoStack As UndoStack

    <Category("Behavior")>
    <Description("Whether to load the drop down as the undo stack changes (Active) or only when needed (Lazy).")>
    <Bindable(True)>
    <DefaultValue(GUI.LoadType.Lazy)>
    Public Property LoadType As LoadType
        Get
            Return urList.LoadType
        End Get
        Set(value As LoadType)
            urList.LoadType = value
        End Set
    End Property

    <Browsable(False)>
    Public ReadOnly Property UndoRedoList As ucUndoRedoList
        Get
            Return urList
        End Get
    End Property

    <Browsable(False)>
    Public Property UndoStack As UndoStack
        Get
            Return urList.UndoStack
        End Get
        Set(value As UndoStack)
            ' The list is set first and its stack read back, so this field subscribes to exactly
            ' what the list holds.
            urList.UndoStack = value
            myUndoStack = urList.UndoStack

            ' Enabled is re-evaluated at once because the new stack may hold a different number of
            ' entries.
            ManageEnabled()
        End Set
    End Property

    <Category("Appearance")>
    <Description("The maximum number of undoable operations to show in the drop down box at one time (-1 = Show All).")>
    <Bindable(True)>
    <DefaultValue(-1)>
    Public Property MaxShownOperations As Int32
        Get
            Return urList.MaxShownOperations
        End Get
        Set(value As Int32)
            urList.MaxShownOperations = value
        End Set
    End Property

    Protected Sub ManageEnabled()
        If Not Me.DesignMode Then
            ' Enabled only while the collection the list shows (undos or redos, picked by its
            ' delegate) has entries; skipped in the designer so the button stays editable there.
            Me.Enabled = urList._stackGet().Count > 0
        End If
    End Sub

    Protected Overrides Sub OnDropDownOpened(e As EventArgs)
        MyBase.OnDropDownOpened(e)
        ' Runs after the base handler so the list reloads and resizes against the opened drop
        ' down.
        urList.OnShown()
    End Sub

    Protected Overrides Sub OnDropDownClosed(e As EventArgs)
        MyBase.OnDropDownClosed(e)
        urList.OnHidden()
    End Sub

    ''' <summary>
    ''' The stack may raise Changed off the UI thread and Enabled must be set on it, so the call is
    ''' marshalled through the list's handle; before that handle exists the change is not applied
    ''' here.
    ''' </summary>
    Private Sub myUndoStack_Changed(sender As UndoStack, args As EventArgs) _
                Handles myUndoStack.Changed
        'Any changes to here need to be invoked to the main thread.
        If urList.IsHandleCreated Then urList.Invoke(Sub() ManageEnabled())
    End Sub

    Private Sub me_DropDownOpening(sender As Object, e As EventArgs) _
                Handles Me.DropDownOpening
        ' Making the list visible fires its VisibleChanged handler, which reloads the entries
        ' before the drop down is shown.
        urList.Visible = True
    End Sub

#Region "Constructors"
    Public Sub New(img As Image, stkType As StackType)
        Me.New(String.Empty, img, stkType)
    End Sub
    Public Sub New(txt As String, img As Image, stkType As StackType)
        Me.New(Nothing, txt, img, stkType)
    End Sub
    Public Sub New(forStack As UndoStack, img As Image, stkType As StackType,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        Me.New(forStack, String.Empty, img, stkType, maxShown, loadMeth)
    End Sub
    Public Sub New(forStack As UndoStack, txt As String, img As Image, stkType As StackType,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        MyBase.New(txt, img)

        ' Pack tooltips are always off for a list created here.
        urList = New ucUndoRedoList(forStack, stkType, maxShown, loadMeth, False)
        Dim host = New ToolStripControlHost(urList)

        ' A new ToolStripDropDown replaces the default so its only item is the host wrapping the
        ' list.
        Me.DropDown = New ToolStripDropDown()
        Me.DropDown.Items.Add(host)

        myUndoStack = urList.UndoStack

        ' The list stays hidden until the drop down is about to open, so a Lazy list does not load
        ' early.
        urList.Visible = False
    End Sub
#End Region
End Class

Public Class UndoSplitButton
    Inherits UndoRedoSplitButton

    Public Overrides Sub ResetImage()
        Me.Image = My.Resources.Edit_UndoHS
    End Sub
    Protected Overrides Sub OnClick(e As EventArgs)
        MyBase.OnClick(e)
        ' A click on the button part undoes the next operation of the stack; it is skipped while
        ' the drop down is open and when no stack is set.
        If Not Me.DropDown.Visible AndAlso Me.UndoStack IsNot Nothing Then
            Dim nxtUndo = Me.UndoStack.NextForUndo()

            If nxtUndo IsNot Nothing Then
                Me.UndoStack.TryUndoUntil(nxtUndo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised by the list on mouse up; undoes up to the chosen operation, then closes the drop
    ''' down.
    ''' </summary>
    Private Sub urList_UndoableChosen(from As ucUndoRedoList, chosen As SingleValueEventArgs(Of IUndoable)) _
                Handles urList.UndoableChosen
        If UndoStack IsNot Nothing Then
            UndoStack.TryUndoUntil(chosen.Value)

            Me.HideDropDown()
        End If
    End Sub

#Region "Constructors"
    ''' <summary>
    ''' Constructors without a stack pass Nothing, so UndoStack must be assigned later; omitted
    ''' images default to the Edit_UndoHS resource and the stack type is always Undo.
    ''' </summary>
    Public Sub New()
        Me.New(My.Resources.Edit_UndoHS)
    End Sub

    Public Sub New(img As Image)
        MyBase.New(String.Empty, img, StackType.Undo)
    End Sub

    Public Sub New(txt As String)
        MyBase.New(txt, My.Resources.Edit_UndoHS, StackType.Undo)
    End Sub
    Public Sub New(txt As String, img As Image)
        MyBase.New(Nothing, txt, img, StackType.Undo)
    End Sub

    Public Sub New(forStack As UndoStack,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        MyBase.New(forStack, String.Empty, My.Resources.Edit_UndoHS, StackType.Undo, maxShown, loadMeth)
    End Sub
    Public Sub New(forStack As UndoStack, img As Image,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        MyBase.New(forStack, String.Empty, img, StackType.Undo, maxShown, loadMeth)
    End Sub
    Public Sub New(forStack As UndoStack, txt As String,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        MyBase.New(forStack, txt, My.Resources.Edit_UndoHS, StackType.Undo, maxShown, loadMeth)
    End Sub
    Public Sub New(forStack As UndoStack, txt As String, img As Image,
                   Optional maxShown As Int32 = -1,
                   Optional loadMeth As LoadType = Undoing.GUI.LoadType.Lazy)
        MyBase.New(forStack, txt, img, StackType.Undo, maxShown, loadMeth)
    End Sub
#End Region
End Class
