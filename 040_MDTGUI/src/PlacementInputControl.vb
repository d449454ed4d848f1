Imports Common.Distributions.GUI
Imports Common.Distributions
Imports System.ComponentModel
Imports Common.Logging
Imports C1.Framework

Public Class PlacementInputControl
    Inherits DistributionInputControl

    ''' <summary>
    ''' Shared type key for PlacementDistribution, the distribution type this control edits.
    ''' </summary>
    Public Shared ReadOnly DIST_TYPE As Type = GetType(PlacementDistribution)

#Region " Properties and private variables "

    ''' <summary>
    ''' The placement distribution
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents myPlaceDist As PlacementDistribution

    Private WithEvents dccInitDist As New DistributionChooserControl

    Private WithEvents dccSubseqDist As New DistributionChooserControl

    Public ReadOnly Property Distribution As PlacementDistribution
        Get
            Return myPlaceDist
        End Get
    End Property

    Public Overrides Function CheckAllInput() As Log
        ' The result starts from the placement distribution's own check. Each sub-editor's log is
        ' merged in, so one log covers the outer distribution and both sub-distributions.
        Dim log As Log = myPlaceDist.CheckDistribution

        ' Get the InputControls for the sub-distributions (they are the controls that implement CheckAllInput)
        ' Check them, too (they may not be created yet)
        Dim initInCtrl As DistributionInputControl = dccInitDist.CurrentDistributionInputControl
        ' A chooser has no input control until a distribution has been assigned to it, as OnLoad
        ' does. Until then that side is skipped.
        If initInCtrl IsNot Nothing Then
            log.Merge(initInCtrl.CheckAllInput())
        End If
        Dim subseqInCtrl As DistributionInputControl = dccSubseqDist.CurrentDistributionInputControl
        If subseqInCtrl IsNot Nothing Then
            log.Merge(subseqInCtrl.CheckAllInput())
        End If

        Return log
    End Function

    Public Overrides Sub UpdateAllErrorIndicators()
        ' The base indicators are refreshed first, then each existing sub-editor's, so the
        ' sub-panels show the current state without waiting for their own refresh.
        MyBase.UpdateAllErrorIndicators()
        ' Now, update them, too--before they even update themselves
        Dim initInCtrl As DistributionInputControl = dccInitDist.CurrentDistributionInputControl
        If initInCtrl IsNot Nothing Then
            initInCtrl.UpdateAllErrorIndicators()
        End If
        Dim subseqInCtrl As DistributionInputControl = dccSubseqDist.CurrentDistributionInputControl
        If subseqInCtrl IsNot Nothing Then
            subseqInCtrl.UpdateAllErrorIndicators()
        End If
    End Sub

    ''' <summary>
    ''' Ensures that our distribution is updated (here we don't listen for updates, not even in dccSubseqDist)
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub StoreInput()
        ' This control does not listen to the choosers' edits, so each chooser is told to store
        ' its input here.
        MyBase.StoreInput()
        dccSubseqDist.StoreInput()
        dccInitDist.StoreInput()
    End Sub

#End Region

#Region " Base Control Methods "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The choosers receive their distributions only at load, which is why
        ' CurrentDistributionInputControl can be Nothing before this.
        dccInitDist.CurrentDistribution = myPlaceDist.InitialDistribution
        dccSubseqDist.CurrentDistribution = myPlaceDist.SubsequentDistribution
        UpdateAllErrorIndicators()
    End Sub

#End Region

    ''' <summary>
    ''' Any property change on a sub-distribution refreshes the indicators of the whole panel.
    ''' </summary>
    Private Sub dist_PropertyChanged(sender As Object, args As EventArgs)
        UpdateAllErrorIndicators()
    End Sub

    ''' <summary>
    ''' Tolerates Nothing, so an unset sub-distribution can be passed.
    ''' </summary>
    Private Sub RemoveDistributionHandlers(dist As IDistribution)
        If dist IsNot Nothing Then
            RemoveHandler dist.PropertyChanged, AddressOf dist_PropertyChanged
        End If
    End Sub
    Private Sub AddDistributionHandlers(dist As IDistribution)
        If dist IsNot Nothing Then
            AddHandler dist.PropertyChanged, AddressOf dist_PropertyChanged
        End If
    End Sub

    Private Sub dccInitDist_DistributionChanged(sender As DistributionChooserControl, args As Common.Events.SingleValueEventArgs(Of Type)) Handles dccInitDist.DistributionChanged
        ' The new choice is written back before refreshing, so the check sees it.
        RemoveDistributionHandlers(myPlaceDist.InitialDistribution)
        myPlaceDist.InitialDistribution = dccInitDist.CurrentDistribution
        UpdateAllErrorIndicators()
        AddDistributionHandlers(sender.CurrentDistribution)
    End Sub

    Private Sub dccSubseqDist_DistributionChanged(sender As DistributionChooserControl, args As Common.Events.SingleValueEventArgs(Of Type)) Handles dccSubseqDist.DistributionChanged
        RemoveDistributionHandlers(myPlaceDist.SubsequentDistribution)
        myPlaceDist.SubsequentDistribution = dccSubseqDist.CurrentDistribution
        UpdateAllErrorIndicators()
        AddDistributionHandlers(sender.CurrentDistribution)
    End Sub

#Region "Handlers for placement distribution events"

    Private Sub myPlaceDist_ChangedInitialDistribution(sender As PlacementDistribution, args As Common.Events.ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles myPlaceDist.ChangedInitialDistribution
        ' Unlink Exponential from the Gamma control tab if the dropdown in the placement tab changes to exponential
        If args.NewValue?.GetType Is GetType(Exponential) Then
            TryCast(dccInitDist.CurrentDistributionInputControl, ExponentialInputControl).ControlMean = True
        End If
    End Sub

    Private Sub mySubseqDist_ChangedBasisDistribution(sender As PlacementDistribution, args As Common.Events.ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles myPlaceDist.ChangedSubsequentDistribution
        ' Unlink Exponential from the Gamma control tab if the dropdown in the placement tab changes to exponential
        If args.NewValue?.GetType Is GetType(Exponential) Then
            TryCast(dccSubseqDist.CurrentDistributionInputControl, ExponentialInputControl).ControlMean = True
        End If
    End Sub

#End Region

#Region " Constructors "

    ''' <summary>
    ''' This constructor only builds the layout and leaves myPlaceDist as Nothing. OnLoad and
    ''' CheckAllInput need a distribution from the other constructor.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dccSubseqDist.Dock = DockStyle.Fill
        cspSubseqDist.Controls.Add(dccSubseqDist)

        dccInitDist.Dock = DockStyle.Fill
        cspInitDist.Controls.Add(dccInitDist)

        dccSubseqDist.AllowedDistributions = PlacementDistribution.ALLOWED_SUB_DISTS
        dccInitDist.AllowedDistributions = PlacementDistribution.ALLOWED_SUB_DISTS

    End Sub

    Public Sub New(Optional initDist As PlacementDistribution = Nothing)

        ' A Nothing argument becomes a new default PlacementDistribution. The base's myDist is
        ' then copied into the typed WithEvents field so the Handles clauses attach.
        MyBase.New(If(initDist, New PlacementDistribution()))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myPlaceDist = myDist
        dccSubseqDist.Dock = DockStyle.Fill
        cspSubseqDist.Controls.Add(dccSubseqDist)

        dccInitDist.Dock = DockStyle.Fill
        cspInitDist.Controls.Add(dccInitDist)

        dccSubseqDist.AllowedDistributions = PlacementDistribution.ALLOWED_SUB_DISTS
        dccInitDist.AllowedDistributions = PlacementDistribution.ALLOWED_SUB_DISTS
    End Sub

#End Region


End Class
