Imports Common
Imports Oxy.PhysicalQuantities

#Region "Weakest condition modification event args"

''' <summary>
''' Subtype of <see cref="Common.Events.ModifyingValueEventArgs(Of Double)"/> used for 
''' indicating that a specific <see cref="CoactiveElement"/> is to have its 
''' weakest condition changed on a <see cref="Model"/>.
''' </summary>
''' <remarks>
''' Instances of this class and those derived from it are used in the
''' <see cref="ModelController.ChangingWeakestCondition"/> event.
''' </remarks>
Public Class ChangingWeakestConditionEventArgs
    Inherits Common.Events.ModifyingValueEventArgs(Of Double)

    ''' <summary>
    ''' The Venue and Suboption together identify whose weakest condition is being changed. They
    ''' are set only by the constructors, so they stay fixed for the life of the event data.
    ''' </summary>
    Public ReadOnly Property Venue As Venue
    Public ReadOnly Property Suboption As IIsPresentInSolution

    ''' <summary>
    ''' The base class receives the current and proposed values. Passing initCanceled as True
    ''' makes the event start out canceled, and a handler must clear it for the change to go
    ''' ahead.
    ''' </summary>
    Public Sub New(v As Venue, o As IIsPresentInSolution, currVal As Double, newVal As Double, Optional context As String = "", Optional initCanceled As Boolean = False)
        MyBase.New(currVal, newVal, context, initCanceled)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    ''' <summary>
    ''' This overload is the same as the one above, except that the log is handed to the base
    ''' class.
    ''' </summary>
    Public Sub New(v As Venue, o As IIsPresentInSolution, l As Common.Logging.Log, currVal As Double, newVal As Double, Optional context As String = "", Optional initCanceled As Boolean = False)
        MyBase.New(l, currVal, newVal, context, initCanceled)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    ''' <summary>
    ''' The copy takes copy's Venue and Suboption as they are, alongside whatever the base copy
    ''' constructor carries over.
    ''' </summary>
    Public Sub New(copy As ChangingWeakestConditionEventArgs)
        MyBase.New(copy)
        Me.Venue = copy.Venue
        Me.Suboption = copy.Suboption
    End Sub
End Class

''' <summary>
''' Subtype of <see cref="Common.Events.ModifiedValueWithUndoEventArgs(Of Double)"/> used for 
''' indicating that a specific <see cref="CoactiveElement"/> has had its 
''' weakest condition changed on a <see cref="Model"/>.
''' </summary>
''' <remarks>
''' Instances of this class and those derived from it are used in the
''' <see cref="ModelController.ChangedWeakestCondition"/> event.
''' </remarks>
Public Class ChangedWeakestConditionEventArgs
    Inherits Common.Events.ModifiedValueWithUndoEventArgs(Of Double)

    Public ReadOnly Property Venue As Venue
    Public ReadOnly Property Suboption As IIsPresentInSolution

    Public Sub New(v As Venue, o As IIsPresentInSolution, oldVal As Double, newVal As Double,
        Optional undoDesc As String = "")

        MyBase.New(oldVal, newVal, undoDesc)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    Public Sub New(v As Venue, o As IIsPresentInSolution, oldVal As Double, newVal As Double,
        undos As Common.Undoing.IUndoPack)

        MyBase.New(oldVal, newVal, undos)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    ''' <summary>
    ''' The Venue and Suboption are passed separately and are not read from modingArgs, so the
    ''' caller has to supply the same ones the request carried.
    ''' </summary>
    Public Sub New(v As Venue, o As IIsPresentInSolution, modingArgs As Common.Events.ModifyingValueEventArgs(Of Double), Optional undoDesc As String = "")
        MyBase.New(modingArgs, undoDesc)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    Public Sub New(v As Venue, o As IIsPresentInSolution, modingArgs As Common.Events.ModifyingValueEventArgs(Of Double),
        undos As Common.Undoing.IUndoPack)

        MyBase.New(modingArgs, undos)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    ''' <summary>
    ''' Building the completed-change data from the request keeps the same Venue and Suboption
    ''' as the ChangingWeakestCondition event reported.
    ''' </summary>
    Public Sub New(copy As ChangingWeakestConditionEventArgs, undos As Common.Undoing.IUndoPack)
        MyBase.New(copy, undos)
        Me.Venue = copy.Venue
        Me.Suboption = copy.Suboption
    End Sub

    Public Sub New(copy As ChangedWeakestConditionEventArgs)
        MyBase.new(copy)
        Me.Venue = copy.Venue
        Me.Suboption = copy.Suboption
    End Sub
End Class

''' <summary>
''' Subtype of <see cref="Common.Events.ModifyValueCanceledEventArgs(Of Double)"/> used for
''' indicating that a change of a specific <see cref="CoactiveElement"/>'s weakest condition
''' has been canceled on a <see cref="Model"/>.
''' </summary>
''' <remarks>
''' Instances of this class and those derived from it are used in the
''' <see cref="ModelController.ChangeWeakestConditionCanceled"/> event.
''' </remarks>
Public Class ChangeWeakestConditionCanceledEventArgs
    Inherits Common.Events.ModifyValueCanceledEventArgs(Of Double)

    Public ReadOnly Property Venue As Venue
    Public ReadOnly Property Suboption As IIsPresentInSolution

    Public Sub New(v As Venue, o As IIsPresentInSolution, currVal As Double, rejected As Double,
        Optional context As String = "")

        MyBase.New(currVal, rejected, context)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    Public Sub New(v As Venue, o As IIsPresentInSolution, l As Common.Logging.Log, currVal As Double, rejected As Double,
        Optional context As String = "")

        MyBase.New(l, currVal, rejected, context)
        Me.Venue = v
        Me.Suboption = o
    End Sub

    ''' <summary>
    ''' Built from the request that was canceled, so the canceled event names the same Venue and
    ''' Suboption as that request.
    ''' </summary>
    Public Sub New(canceledArgs As ChangingWeakestConditionEventArgs)
        MyBase.New(canceledArgs)
        Me.Venue = canceledArgs.Venue
        Me.Suboption = canceledArgs.Suboption
    End Sub
    Public Sub New(copy As ChangeWeakestConditionCanceledEventArgs)
        MyBase.New(copy)
        Me.Venue = copy.Venue
        Me.Suboption = copy.Suboption
    End Sub
End Class

#End Region
