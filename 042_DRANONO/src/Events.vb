#Region "Decreasing WC Baseline"

''' <summary>
''' EventArgs raised when the WC baseline of a venue/asset is about to change
''' </summary>
Public Class ChangingWCBaselineEventArgs
  Inherits Common.Events.ModifyingValueEventArgs(Of Double)

  ''' <summary>
  ''' The Venue with the effect
  ''' </summary>
  ReadOnly Property Venue As Venue

  ''' <summary>
  ''' The asset with the effect
  ''' </summary>
  ReadOnly Property Asset As Asset

  ''' <summary>
  ''' Venue and Asset are stored as given and are not checked here, so either may be Nothing.
  ''' </summary>
  Public Sub New(v As Venue, o As Asset, currVal As Double, newVal As Double, Optional context As String = "", Optional initCanceled As Boolean = False)
    MyBase.New(currVal, newVal, context, initCanceled)
    Me.Venue = v
    Me.Asset = o
  End Sub

  ''' <summary>
  ''' This matches the constructor above, but also hands the log l to the base class.
  ''' </summary>
  Public Sub New(v As Venue, o As Asset, l As Common.Logging.Log, currVal As Double, newVal As Double, Optional context As String = "", Optional initCanceled As Boolean = False)
    MyBase.New(l, currVal, newVal, context, initCanceled)
    Me.Venue = v
    Me.Asset = o
  End Sub

  ''' <summary>
  ''' Carries Venue and Asset over from copy and leaves every other field to the base copy
  ''' constructor.
  ''' </summary>
  Public Sub New(copy As ChangingWCBaselineEventArgs)
    MyBase.New(copy)
    Me.Venue = copy.Venue
    Me.Asset = copy.Asset
  End Sub

End Class

''' <summary>
''' Changed event args to allow handlers to have side-effects to changes (e.g., Decrease/Increase material balances)
''' </summary>
Public Class ChangedWCBaselineEventArgs
  Inherits Common.Events.ModifiedValueWithUndoEventArgs(Of Double)

  ''' <summary>
  ''' The Venue with the effect
  ''' </summary>
  ReadOnly Property Venue As Venue

  ''' <summary>
  ''' The asset with the effect
  ''' </summary>
  ReadOnly Property Asset As Asset

  Public Sub New(v As Venue, o As Asset, oldVal As Double, newVal As Double, Optional undoDesc As String = "")
    MyBase.New(oldVal, newVal, undoDesc)
    Me.Venue = v
    Me.Asset = o
  End Sub
  Public Sub New(v As Venue, o As Asset, oldVal As Double, newVal As Double, undos As Common.Undoing.IUndoPack)
    MyBase.New(oldVal, newVal, undos)
    Me.Venue = v
    Me.Asset = o
  End Sub

  ''' <summary>
  ''' The base args carry no Venue or Asset, so these come from v and o rather than from
  ''' modingArgs.
  ''' </summary>
  Public Sub New(v As Venue, o As Asset, modingArgs As Common.Events.ModifyingValueEventArgs(Of Double), Optional undoDesc As String = "")
    MyBase.New(modingArgs, undoDesc)
    Me.Venue = v
    Me.Asset = o
  End Sub
  Public Sub New(v As Venue, o As Asset, modingArgs As Common.Events.ModifyingValueEventArgs(Of Double), undos As Common.Undoing.IUndoPack)
    MyBase.New(modingArgs, undos)
    Me.Venue = v
    Me.Asset = o
  End Sub

  ''' <summary>
  ''' Builds the after-change args from the before-change args, keeping their Venue and Asset and
  ''' attaching the given undo pack.
  ''' </summary>
  Public Sub New(copy As ChangingWCBaselineEventArgs, undos As Common.Undoing.IUndoPack)
    MyBase.New(copy, undos)
    Me.Venue = copy.Venue
    Me.Asset = copy.Asset
  End Sub
  Public Sub New(copy As ChangedWCBaselineEventArgs)
    MyBase.New(copy)
    Me.Venue = copy.Venue
    Me.Asset = copy.Asset

  End Sub

End Class

''' <summary>
''' EventArgs raised when a change to the WC baseline of a venue/asset is canceled
''' </summary>
Public Class ChangeWCBaselineCanceledEventArgs
  Inherits Common.Events.ModifyValueCanceledEventArgs(Of Double)

  ''' <summary>
  ''' The Venue that canceled the change
  ''' </summary>
  ReadOnly Property Venue As Venue

  ''' <summary>
  ''' The asset for which the change was canceled
  ''' </summary>
  ReadOnly Property Asset As Asset

  ''' <summary>
  ''' currVal is the value that stays in place and rejected is the value that was refused.
  ''' </summary>
  Public Sub New(v As Venue, o As Asset, currVal As Double, rejected As Double, Optional context As String = "")
    MyBase.New(currVal, rejected, context)
    Me.Venue = v
    Me.Asset = o
  End Sub
  Public Sub New(v As Venue, o As Asset, l As Common.Logging.Log, currVal As Double, rejected As Double, Optional context As String = "")
    MyBase.New(l, currVal, rejected, context)
    Me.Venue = v
    Me.Asset = o
  End Sub
  ''' <summary>
  ''' Builds cancel args from the args whose change was refused, keeping their Venue and Asset.
  ''' </summary>
  Public Sub New(canceledArgs As ChangingWCBaselineEventArgs)
    MyBase.New(canceledArgs)
    Me.Venue = canceledArgs.Venue
    Me.Asset = canceledArgs.Asset
  End Sub
  Public Sub New(copy As ChangeWCBaselineCanceledEventArgs)
    MyBase.New(copy)
    Me.Venue = copy.Venue
    Me.Asset = copy.Asset
  End Sub

End Class
#End Region
