' A base child form built on frmBase that hides its menu, toolbar and status bar by default. When
' it is given an undo stack, it also keeps an UndoOnCancelStack tied to that stack. The
' constructors clear the Show flags, and OnLoad later applies them to tsMain, msMain and ssMain.
' Flag changes therefore take effect only if made before the form loads. The UndoStack override
' keeps the cancel stack on the same stack as the base form.
Imports Common.Logging.UtilFuncs
Imports Common.Util.UtilFuncs

Public Class frmSubForm
    Inherits frmBase

    ''' <summary>
    ''' This stays Nothing when the parameterless constructor is used, which is why the UndoStack
    ''' setter checks it before use.
    ''' </summary>
    Private ReadOnly _cancelStack As Undoing.UndoOnCancelStack

    Public Overrides Property UndoStack() As Undoing.UndoStack
        Get
            Return MyBase.UndoStack
        End Get
        Protected Set(value As Undoing.UndoStack)
            ' Assigning the stack that is already current does nothing, so neither the base nor
            ' the cancel stack is reassigned.
            If value IsNot Me.UndoStack Then
                MyBase.UndoStack = value
                If _cancelStack IsNot Nothing Then _cancelStack.UndoStack = value
            End If
        End Set
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'BEGIN: Parent Form interaction
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Function NavigateTo(ByVal pData As Object) As Boolean
        ' By default navigation is refused; derived forms override this to act on pData.
        Return False
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'BEGIN: Navigation Frame stuff
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overridable Overloads Property NeedsErrorCheck(ByVal parentToo As Boolean) As Boolean
        Get
            Return MyBase.NeedsErrorCheck
        End Get
        Set(ByVal value As Boolean)
            MyBase.NeedsErrorCheck = value
            ' The getter ignores parentToo. The setter pushes the flag to the MDI parent only when
            ' asked and only when that parent is a frmBase.
            If parentToo AndAlso TypeOf MdiParent Is frmBase Then
                DirectCast(MdiParent, frmBase).NeedsErrorCheck = value
            End If
        End Set
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'END: Navigation Frame stuff
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            tsMain.Visible = ShowToolBar
            msMain.Visible = ShowMainMenu
            ssMain.Visible = ShowStatusBar
            ' A stand-alone, non-MDI sub form gets its control box, minimize and maximize buttons
            ' back.
            If MdiParent Is Nothing Then
                ControlBox = True
                MinimizeBox = True
                MaximizeBox = True
            End If
        End If
    End Sub

    Protected ReadOnly Property UndoOnCancelStack As Undoing.UndoOnCancelStack
        Get
            Return _cancelStack
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        ShowMainMenu = False
        ShowToolBar = False
        ShowStatusBar = False
    End Sub

    Public Sub New(uStack As Undoing.UndoStack)
        MyBase.New(uStack)
        InitializeComponent()
        ' The cancel stack wraps the same stack that was passed to the base constructor.
        _cancelStack = New Undoing.UndoOnCancelStack(uStack)
        ShowMainMenu = False
        ShowToolBar = False
        ShowStatusBar = False
    End Sub

    Public Sub New(prntFrm As Form, uStack As Undoing.UndoStack)
        MyBase.New(uStack)
        InitializeComponent()
        _cancelStack = New Undoing.UndoOnCancelStack(uStack)
        ' Setting MdiParent here, before load, makes OnLoad skip re-enabling the window buttons.
        MdiParent = prntFrm
        ShowMainMenu = False
        ShowToolBar = False
        ShowStatusBar = False
    End Sub
End Class
