Imports C1.Win.C1SplitContainer
Imports Common.Events
Imports Common.Distributions.GUI
Imports Common.Distributions
Imports Common.Logging
Imports System.ComponentModel

Public Class TimeOfYearBiasedInputControl
    Inherits Common.Distributions.GUI.DistributionInputControl

    Public Shared ReadOnly DIST_TYPE As Type = GetType(TimeOfYearBiasDistribution)

    ''' <summary>
    ''' Typed view of the base class's myDist, assigned only by the parameterised constructor; the
    ''' Handles clauses below listen to its change events, and after the parameterless constructor
    ''' it stays Nothing, so the chooser handlers skip their work.
    ''' </summary>
    Private WithEvents myToyBiasDist As TimeOfYearBiasDistribution

    ''' <summary>
    ''' dccBasis edits the basis part (exposed as NumberOfYearsDistribution) inside cspNumYears,
    ''' while dccTOY edits the time-of-year part inside cspTimeOfYear.
    ''' </summary>
    Private WithEvents dccBasis As New DistributionChooserControl
    Private WithEvents dccTOY As New DistributionChooserControl

    ''' <summary>
    ''' Goes straight to the chooser; any DistributionChanged this raises is handled below and
    ''' copies the new value into myToyBiasDist when that is set.
    ''' </summary>
    Public Property TimeOfYearDistribution As IDistribution
        Get
            Return dccTOY.CurrentDistribution
        End Get
        Set(ByVal value As IDistribution)
            dccTOY.CurrentDistribution = value
        End Set
    End Property

    Public Property NumberOfYearsDistribution As IDistribution
        Get
            Return dccBasis.CurrentDistribution
        End Get
        Set(ByVal value As IDistribution)
            dccBasis.CurrentDistribution = value
        End Set
    End Property


    Public ReadOnly Property Distribution As TimeOfYearBiasDistribution
        Get
            Return myToyBiasDist
        End Get
    End Property

    ''' <summary>
    ''' Starts from the composite distribution's own check and merges in the check of the editor
    ''' each chooser currently shows; a chooser with no editor adds nothing.
    ''' </summary>
    Public Overrides Function CheckAllInput() As Log
        Dim baseLog As Log = myToyBiasDist.CheckDistribution()

        If dccBasis.CurrentDistributionInputControl IsNot Nothing Then
            baseLog.Merge(dccBasis.CurrentDistributionInputControl.CheckAllInput())
        End If
        If dccTOY.CurrentDistributionInputControl IsNot Nothing Then
            baseLog.Merge(dccTOY.CurrentDistributionInputControl.CheckAllInput())
        End If
        Return baseLog

    End Function

    ''' <summary>
    ''' Refreshes this control's indicators first, then those of each child editor, so errors in
    ''' either part are shown.
    ''' </summary>
    Public Overrides Sub UpdateAllErrorIndicators()
        MyBase.UpdateAllErrorIndicators()

        If dccBasis.CurrentDistributionInputControl IsNot Nothing Then
            dccBasis.CurrentDistributionInputControl.UpdateAllErrorIndicators()
        End If
        If dccTOY.CurrentDistributionInputControl IsNot Nothing Then
            dccTOY.CurrentDistributionInputControl.UpdateAllErrorIndicators()
        End If
    End Sub

    ''' <summary>
    ''' Stores the base input first, then the time-of-year chooser, then the basis chooser.
    ''' </summary>
    Public Overrides Sub StoreInput()
        MyBase.StoreInput()
        dccTOY.StoreInput()
        dccBasis.StoreInput()
    End Sub
#Region " Windows Form Designer generated code "


#End Region
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        'temporarily remove handlers to avoid circular call.
        RemoveHandler dccBasis.DistributionChanged, AddressOf dccBasis_DistributionChanged
        RemoveHandler dccTOY.DistributionChanged, AddressOf dccTOY_DistributionChanged

        ' The null-conditional chains give both choosers, and their units, Nothing when no
        ' composite distribution exists.
        dccBasis.CurrentDistribution = myToyBiasDist?.BasisDistribution
        dccTOY.CurrentDistribution = myToyBiasDist?.TimeOfYearDistribution

        dccBasis.Units = myToyBiasDist?.BasisDistribution?.Units
        dccTOY.Units = myToyBiasDist?.TimeOfYearDistribution?.Units


        'Put the handlers back in
        AddHandler dccBasis.DistributionChanged, AddressOf dccBasis_DistributionChanged
        AddHandler dccTOY.DistributionChanged, AddressOf dccTOY_DistributionChanged
        ' Runs once the choosers hold their distributions, since the exponential setup reaches
        ' into the editor each chooser now shows.
        UpdateAllErrorIndicators()
        ManageExponentialInputControl(myToyBiasDist?.BasisDistribution, dccBasis)
        ManageExponentialInputControl(myToyBiasDist?.TimeOfYearDistribution, dccTOY)

        ' When myToyBiasDist is Nothing the whole chain yields Nothing and Mean is never called.
        txtMean.Text = myToyBiasDist?.Mean().ToString()
    End Sub

    ''' <summary>
    ''' A property change in any subscribed part refreshes every error indicator.
    ''' </summary>
    Private Sub dist_PropertyChanged(sender As Object, args As EventArgs)
        UpdateAllErrorIndicators()
    End Sub

    Private Sub RemoveDistributionHandlers(dist As IDistribution)
        If dist IsNot Nothing Then
            ' The cast requires the distribution to implement INotifyPropertyChanged.
            RemoveHandler CType(dist, INotifyPropertyChanged).PropertyChanged, AddressOf dist_PropertyChanged
        End If
    End Sub

    Private Sub AddDistributionHandlers(dist As IDistribution)
        If dist IsNot Nothing Then
            AddHandler CType(dist, INotifyPropertyChanged).PropertyChanged, AddressOf dist_PropertyChanged
        End If
    End Sub

    ''' <summary>
    ''' Takes the old part from myToyBiasDist before replacing it so its PropertyChanged is
    ''' unsubscribed; then it assigns the chooser's pick, refreshes the indicators, and subscribes
    ''' the new part.
    ''' </summary>
    Private Sub dccTOY_DistributionChanged(sender As DistributionChooserControl, args As SingleValueEventArgs(Of Type)) Handles dccTOY.DistributionChanged

        If myToyBiasDist IsNot Nothing Then
            RemoveDistributionHandlers(myToyBiasDist.TimeOfYearDistribution)
            myToyBiasDist.TimeOfYearDistribution = dccTOY.CurrentDistribution
            UpdateAllErrorIndicators()
            AddDistributionHandlers(sender.CurrentDistribution)
        End If
    End Sub

    ''' <summary>
    ''' Same unsubscribe, assign, refresh, subscribe sequence as the time-of-year handler, for the
    ''' basis part.
    ''' </summary>
    Private Sub dccBasis_DistributionChanged(sender As DistributionChooserControl, args As SingleValueEventArgs(Of Type)) Handles dccBasis.DistributionChanged
        If myToyBiasDist IsNot Nothing Then
            RemoveDistributionHandlers(myToyBiasDist.BasisDistribution)
            myToyBiasDist.BasisDistribution = dccBasis.CurrentDistribution
            UpdateAllErrorIndicators()
            AddDistributionHandlers(sender.CurrentDistribution)
        End If

    End Sub

    ''' <summary>
    ''' Replacing a part of the composite reapplies the exponential editor setup to the matching
    ''' chooser.
    ''' </summary>
    Private Sub myToyBiasDist_ChangedBasisDistribution(sender As TimeOfYearBiasDistribution, args As ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles myToyBiasDist.ChangedBasisDistribution
        ManageExponentialInputControl(args.NewValue, dccBasis)
    End Sub
    Private Sub myToyBiasDist_ChangedTimeOfYearDistribution(sender As TimeOfYearBiasDistribution, args As ModifiedValueWithUndoEventArgs(Of IDistribution)) Handles myToyBiasDist.ChangedTimeOfYearDistribution
        ManageExponentialInputControl(args.NewValue, dccTOY)
    End Sub

    Private Shared Sub ManageExponentialInputControl(newDist As IDistribution,
                                                     forChooser As DistributionChooserControl)
        ' The types are compared exactly, so only Exponential itself matches and subclasses do
        ' not; for Nothing the left side is Nothing and the block is skipped.
        If newDist?.GetType() Is GetType(Exponential) Then
            TryCast(forChooser.CurrentDistributionInputControl, ExponentialInputControl).ControlMean = True
        End If
    End Sub
    ''' <summary>
    ''' Keeps the mean text in step with the composite distribution.
    ''' </summary>
    Private Sub myToyBiasDist_ChangedMean(sender As TimeOfYearBiasDistribution, args As EventArgs) Handles myToyBiasDist.ChangedMean
        txtMean.Text = myToyBiasDist?.Mean().ToString()
    End Sub

    ''' <summary>
    ''' Designer path: docks the choosers into their panels and limits their choices, but leaves
    ''' myToyBiasDist Nothing.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        dccBasis.Dock = DockStyle.Fill
        cspNumYears.Controls.Add(dccBasis)
        dccTOY.Dock = DockStyle.Fill
        cspTimeOfYear.Controls.Add(dccTOY)
        dccBasis.AllowedDistributions = TimeOfYearBiasDistribution.ALLOWED_SUB_DISTS
        dccTOY.AllowedDistributions = TimeOfYearBiasDistribution.ALLOWED_SUB_DISTS
    End Sub

    Sub New(Optional initDist As TimeOfYearBiasDistribution = Nothing)
        ' Gives the base class a new TimeOfYearBiasDistribution when none is passed, so myDist is
        ' never Nothing here.
        MyBase.New(If(initDist, New TimeOfYearBiasDistribution))

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        dccBasis.AllowedDistributions = TimeOfYearBiasDistribution.ALLOWED_SUB_DISTS
        dccTOY.AllowedDistributions = TimeOfYearBiasDistribution.ALLOWED_SUB_DISTS
        ' Read back from myDist after base construction, so the typed field and the base field
        ' refer to the same object.
        myToyBiasDist = CType(myDist, TimeOfYearBiasDistribution)

        ' Add any initialization after the InitializeComponent() call.
        dccBasis.Dock = DockStyle.Fill
        cspNumYears.Controls.Add(dccBasis)
        dccTOY.Dock = DockStyle.Fill
        cspTimeOfYear.Controls.Add(dccTOY)


    End Sub

End Class
