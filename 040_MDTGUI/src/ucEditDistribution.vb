' Wraps a curve chooser so a user can pick a PDF or CDF curve and edit the distribution behind it,
' exposing the distribution, curve type, units and allowed distributions as properties. The curve
' chooser is a field that is added to the control on load. Whenever its curve changes, the
' distribution chooser inside the new PDF or CDF input control is picked up and given the cached
' distribution, allowed list and units. Those values are kept in private fields so they outlive
' each swap of chooser. Chart rebuilds use the current distribution for the header and the cached
' units for the x axis.
Imports Common.Curves
Imports Common.Distributions
Imports Common.Distributions.GUI
Imports Common.Util
Imports C1.Win.C1Chart
Imports Common.Events
Imports Common.UnitConversion
Imports Common.Curves.GUI

Public Class ucEditDistribution

    'Introduced because of the location of the distributions (MDT vs TMO)
    Shared Sub New()
        CurveChooserControl.RegisterCurveControl(Of PDFCurveInputControl)()
        CurveChooserControl.RegisterCurveControl(Of CDFCurveInputControl)()

        DistributionChooserControl.RegisterDistribution(GetType(DiscreteInputControl))
        DistributionChooserControl.RegisterDistribution(GetType(PlacementInputControl))
        DistributionChooserControl.RegisterDistribution(GetType(TimeOfYearBiasedInputControl))
        DistributionChooserControl.RegisterDistribution(GetType(FixedCDFInputControl))
    End Sub

    Public Sub New()

        ' This call is necessary by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Size = New Size(800, 500)
        ' Limits the chooser to PDF and CDF curves.
        cccMain.AllowedCurves = {GetTypeName(Of PDFCurve)("Name"), GetTypeName(Of CDFCurve)("Name")}
        cccMain.ReadOnlyDomain = True
    End Sub

    Public Enum CurveTypeEnum
        PDF
        CDF
    End Enum
    Protected WithEvents cccMain As New CurveChooserControl
    Public Property DefaultCurveType As CurveTypeEnum = CurveTypeEnum.PDF

    ''' <summary>
    ''' Last distribution set or chosen, restored into the new distribution chooser when the curve
    ''' changes.
    ''' </summary>
    Private _currDist As IDistribution = Nothing

    Private Sub cccMain_RebuiltChart(sender As CurveChooserControl, args As SingleValueEventArgs(Of C1.Win.C1Chart.C1Chart)) Handles cccMain.RebuiltChart
        Dim chart = args.Value
        Dim header = String.Empty
        ' The header stays empty when there is no chooser or no distribution.
        If dccMain IsNot Nothing AndAlso dccMain.CurrentDistribution IsNot Nothing Then
            header = dccMain.CurrentDistribution.ToDetailString
        End If
        chart.Header.Text = header
        With chart.ChartArea.AxisY
            .AnnoFormat = C1.Win.C1Chart.FormatEnum.NumericPercent
            .Text = "%"
        End With
        chart.ChartArea.AxisX.Text = _dccUnits
    End Sub

    Private Sub cccMain_CurveChanged(sender As CurveChooserControl, args As SingleValueEventArgs(Of Type)) Handles cccMain.CurveChanged
        ' Cleared first so that a curve which is not a DistributionCurve, or an input control of
        ' another kind, leaves no stale chooser behind.
        dccMain = Nothing
        If TypeOf sender.CurrentCurve Is DistributionCurve Then
            Dim currCurveIn = sender.CurrentCurveInputControl
            Dim pdfIn = TryCast(currCurveIn, PDFCurveInputControl)
            If pdfIn IsNot Nothing Then dccMain = pdfIn.DistributionChooser
            Dim cdfIn = TryCast(currCurveIn, CDFCurveInputControl)
            If cdfIn IsNot Nothing Then dccMain = cdfIn.DistributionChooser
            If _currDist IsNot Nothing Then dccMain.CurrentDistribution = _currDist
            ' Assigning through the property pushes the cached list into the new chooser, unless
            ' the list is Nothing.
            AllowedDistributions = _allowedDistributions
            If dccMain IsNot Nothing Then dccMain.Units = _dccUnits
        End If
    End Sub

    ''' <summary>
    ''' Holds the units apart from any chooser, so they can be set before one exists and reapplied
    ''' on each curve change; the chart also uses them as the x-axis caption.
    ''' </summary>
    Private _dccUnits As String = Nothing
    Public Property ParamUnits As String
        Get
            If dccMain IsNot Nothing Then Return dccMain.Units
            Return _dccUnits
        End Get
        Set(value As String)
            _dccUnits = value
            If dccMain IsNot Nothing Then dccMain.Units = value
        End Set
    End Property

    Private Sub dccMain_DistributionChanged(sender As DistributionChooserControl, args As SingleValueEventArgs(Of Type)) Handles dccMain.DistributionChanged
        _currDist = dccMain.CurrentDistribution
        Dim expIn = TryCast(sender.CurrentDistributionInputControl, ExponentialInputControl)
        If expIn IsNot Nothing Then expIn.ControlMean = True
    End Sub

    Public Property CurveType As CurveTypeEnum
        Get
            ' Any input control other than the PDF one, including none, reports CDF.
            Return If(TypeOf cccMain.CurrentCurveInputControl Is PDFCurveInputControl, CurveTypeEnum.PDF, CurveTypeEnum.CDF)
        End Get
        Set(value As CurveTypeEnum)
            If value = CurveTypeEnum.PDF Then cccMain.CurrentCurve = New PDFCurve() Else cccMain.CurrentCurve = New CDFCurve()
        End Set
    End Property

    Public Property Distribution As IDistribution
        Get
            Dim dc = TryCast(cccMain.CurrentCurve, DistributionCurve)
            If dc Is Nothing Then Return Nothing

            Return dc.Distribution

        End Get
        Set(value As IDistribution)
            Dim dc = TryCast(cccMain.CurrentCurve, DistributionCurve)
            ' When no distribution curve is shown yet, a curve of the DefaultCurveType kind is
            ' created and shown before the distribution is assigned; with the default PDF, setting
            ' a distribution on an empty chooser yields a PDFCurve.
            If dc Is Nothing Then
                If DefaultCurveType = CurveTypeEnum.PDF Then
                    dc = New PDFCurve()
                Else
                    dc = New CDFCurve()
                End If
                cccMain.CurrentCurve = dc
            End If
            dc.Distribution = value
            ' Cached so that a later curve change restores it into the new chooser.
            _currDist = value
        End Set
    End Property

    ''' <summary>
    ''' Store the input in the distribution input in the Distribution property
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub StoreInput()
        cccMain.StoreInput()
    End Sub

    Private _allowedDistributions As IEnumerable(Of String) = Nothing
    Public Property AllowedDistributions As IEnumerable(Of String)
        Get
            If dccMain IsNot Nothing Then
                Return dccMain.AllowedDistributions
            Else
                Return _allowedDistributions
            End If
        End Get
        Set(value As IEnumerable(Of String))
            _allowedDistributions = value
            ' A value of Nothing is stored but not pushed, so the chooser keeps its previous list.
            If (_allowedDistributions IsNot Nothing) AndAlso (dccMain IsNot Nothing) Then dccMain.AllowedDistributions = _allowedDistributions
        End Set
    End Property

#Region "Event handlers"
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' The chooser is added here rather than in the constructor, and it fills the whole
        ' control.
        cccMain.Dock = DockStyle.Fill
        Me.Controls.Add(cccMain)
    End Sub
#End Region
End Class
