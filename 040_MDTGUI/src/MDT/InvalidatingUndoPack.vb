' Extends the Common undo pack so that each Undo or Redo also repaints a fixed set of Windows
' Forms controls. Each constructor forwards its description, first undoable and behavior type to
' the base pack and stores the controls. DoInvalidations then runs after the base operation in
' both directions.
Option Strict On
Option Explicit On

Imports MDT.GUI
Namespace Global.MDT
    Public Class InvalidatingUndoPack
        Inherits Common.Undoing.UndoPack

        ''' <summary>
        ''' Controls to repaint, fixed at construction; omitting them in a ParamArray call gives an
        ''' empty array, so nothing is repainted.
        ''' </summary>
        Private ReadOnly _toInvalidate As IEnumerable(Of Windows.Forms.Control)

        ''' <summary>
        ''' The base undo runs first so the controls repaint the restored state; its result is
        ''' returned unchanged, and invalidation happens even when it reports failure.
        ''' </summary>
        Public Overrides Function Undo() As Boolean
            Dim toR As Boolean = MyBase.Undo()

            Call DoInvalidations()

            Return toR
        End Function

        ''' <summary>
        ''' Same order as Undo: base redo first, then repaint, passing its result through.
        ''' </summary>
        Public Overrides Function Redo() As Boolean
            Dim toR As Boolean = MyBase.Redo()

            Call DoInvalidations()

            Return toR
        End Function

        Private Sub DoInvalidations()
            If _toInvalidate IsNot Nothing Then
                For Each cur As Windows.Forms.Control In _toInvalidate
                    cur.Invalidate()
                Next cur
            End If
        End Sub

        Public Sub New(ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New("")
            _toInvalidate = toInvalidate
        End Sub

        Public Sub New(ByVal desc As String, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New(desc)
            _toInvalidate = toInvalidate
        End Sub

        ''' <summary>
        ''' Chains to the description-and-behavior overload with no controls, then replaces the
        ''' empty control array it stored with the one passed here.
        ''' </summary>
        Public Sub New(ByVal behav As Common.Undoing.ICompoundUndoable.BehaviorType, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            Me.New(String.Empty, behav)
            _toInvalidate = toInvalidate
        End Sub

        Public Sub New(ByVal desc As String, ByVal behav As Common.Undoing.ICompoundUndoable.BehaviorType, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New(desc, behav)
            _toInvalidate = toInvalidate
        End Sub

        Public Sub New(ByVal first As Common.Undoing.IUndoable, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New(first, "")
            _toInvalidate = toInvalidate
        End Sub

        Public Sub New(ByVal first As Common.Undoing.IUndoable, ByVal desc As String, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New(first, desc)
            _toInvalidate = toInvalidate
        End Sub

        Public Sub New(ByVal first As Common.Undoing.IUndoable, ByVal desc As String, ByVal behav As Common.Undoing.ICompoundUndoable.BehaviorType, ByVal ParamArray toInvalidate() As Windows.Forms.Control)
            MyBase.New(first, desc, behav)
            _toInvalidate = toInvalidate
        End Sub

    End Class
End Namespace
