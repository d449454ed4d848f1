' A WinForms user control that lets the user pick a kind of curve from a combo box, shows a
' matching parameter-input control in a panel, binds two domain text boxes to the curve's bounds
' and plots the curve on a chart. Curve kinds live in a shared, name-sorted registry of proxies;
' each proxy pairs a curve type with an input-control type, or with none. Choosing a kind by
' combo, by name or by curve object ends in SetProxy, which rebuilds the input panel, takes the
' curve from the new input control, rebinds the domain boxes and reapplies any fixed bounds.
' Redrawing is deferred: changes set NeedsChartRebuild, and the Application.Idle handler hooked in
' OnLoad calls RebuildChart and clears the flag. In choose mode a left click on the chart raises
' PointChosen, until Escape leaves that mode.
Imports C1.Win.C1Chart

Imports Common.Collections
Imports Common.Curves
Imports Common.Events
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Reflection
Imports Common.Util

Public Class CurveChooserControl
    Inherits InputVerifiedUserControl

    ''' <summary>
    ''' Raised at the end of each RebuildChart that actually redraws, carrying the chart so
    ''' listeners can restyle it.
    ''' </summary>
    Public Event RebuiltChart As Common.Events.UtilFuncs.EventHandler(Of CurveChooserControl, SingleValueEventArgs(Of C1Chart))
    ''' <summary>
    ''' Raised for left clicks while in choose mode, with the data point found under the click, or
    ''' (-1, -1) when the hit test finds none.
    ''' </summary>
    Public Event PointChosen As Common.Events.UtilFuncs.EventHandler(Of CurveChooserControl, ChosenPointEventArgs)
    Public Delegate Sub CurveChangedEventHandler(sender As CurveChooserControl, args As SingleValueEventArgs(Of Type))
    ''' <summary>
    ''' Raised with the new curve type when a proxy is set, and with Nothing when the selection is
    ''' cleared and no proxy remains.
    ''' </summary>
    Public Event CurveChanged As CurveChangedEventHandler

    ' ======================================================
    ' == Begin Delegate CurveInputControl Registry Support ==
    ' ======================================================

    Shared Sub New()

        ' These run once, before the class is first used, so the parameterless constructor already
        ' lists these three kinds. Each call reads the control's CURVE_TYPE field, so a control
        ' without it makes the type initializer throw.
        RegisterCurveControl(Of BathtubInputControl)()
        RegisterCurveControl(Of LowderInputControl)()
        RegisterCurveControl(Of LinearInputControl)()

    End Sub


    ''' <summary>
    ''' One selectable kind of curve: the curve type, its display name from the curve's
    ''' TypeNameAttribute (also the registry key and, through ToString, the combo text), and an
    ''' input-control type, which is Nothing for kinds registered without a control.
    ''' </summary>
    Private Class Proxy

        Public Shared Function CreateForInputControlType( contType As Type) As Proxy
            Return New Proxy(contType)
        End Function

        ''' <summary>
        ''' The Boolean only picks the curve-type constructor; its value is never read.
        ''' </summary>
        Public Shared Function CreateForCurveType(curveType As Type) As Proxy
            Return New Proxy(curveType, True)
        End Function

        Public Overrides Function ToString() As String
            Return Me.CurveName
        End Function

        Public ReadOnly Property InputControlType As Type

        Public ReadOnly Property CurveType As Type

        Public ReadOnly Property CurveName As String

        ''' <summary>
        ''' Builds the input control by reflection, passing the chooser and the curve to its
        ''' constructor. It returns Nothing for control-less kinds, and SetProxy then keeps the
        ''' curve it was given.
        ''' </summary>
        Public Function CreateInputControl(chooser As CurveChooserControl, Optional forCurve As ICurve = Nothing) As CurveInputControl
            ' A curve must pass the IsA check against this proxy's curve type; a curve of an
            ' unrelated type is rejected before any control is made.
            If forCurve IsNot Nothing AndAlso False = forCurve.GetType.IsA(Me.CurveType, False) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control for curves of type """ & Me.CurveType.Name & """ using a curve argument of type """ & forCurve.GetType.Name & """ which is unrelated.")
            End If

            If Nothing Is InputControlType Then
                Return Nothing
            Else
                Return CreateObjectInstance(Of CurveInputControl)(InputControlType, chooser, forCurve)
            End If
        End Function

        ''' <summary>
        ''' Constructor for kinds without an input control: the type must be non-null, pass the IsA
        ''' check against ICurve and carry a non-empty TypeNameAttribute name.
        ''' </summary>
        Protected Sub New(curvType As Type, isCurveType As Boolean)

            Me._InputControlType = Nothing
            Me._CurveType = curvType

            If Nothing Is Me.CurveType Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for a null curve type.")
            End If

            If False = Me.CurveType.IsA(GetType(ICurve), False) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for a curve type named """ & Me.CurveType.Name & """  which does not inherit ICurve.")
            End If

            Me._CurveName = Common.Util.UtilFuncs.GetAttributeValue(Of TypeNameAttribute)(Me.CurveType, "Name")
            If String.IsNullOrEmpty( Me.CurveName ) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for a curve of type """ & Me.CurveType.Name & """ which does not have the needed TypeNameAttribute attached.")
            End If

        End Sub

        ''' <summary>
        ''' Constructor for kinds with an input control: the control type names its curve type
        ''' through a CURVE_TYPE field, and that curve type must pass the same checks as in the
        ''' other constructor.
        ''' </summary>
        Protected Sub New(contType As Type)

            If Nothing Is contType Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for a null input control type.")
            End If

            If False = contType.IsA(GetType(CurveInputControl), False) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control type named """ & contType.Name & """ which does not inherit CurveInputControl.")
            End If

            Me._InputControlType = contType

            Dim ctFI As System.Reflection.FieldInfo = Me.InputControlType.GetField("CURVE_TYPE")
            If ctFI Is Nothing Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control type named """ & contType.Name & """ which does not have a CURVE_TYPE field of type System::Type.")
            End If

            ' GetValue is called without an instance, so CURVE_TYPE has to be a Shared field
            ' holding a Type.
            Me._CurveType = DirectCast(ctFI.GetValue(Nothing), Type)

            If Nothing Is Me.CurveType Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control type named """ & contType.Name & """ which does Not define an appropriate CURVE_TYPE field holding a Type object of a derived ICurve.")
            End If

            If False = Me.CurveType.IsA(GetType(ICurve), False) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control type named """ & contType.Name & """ which defines a CURVE_TYPE field named """ & Me.CurveType.Name & """ which does Not inherit ICurve.")
            End If

            Me._CurveName = Common.Util.UtilFuncs.GetTypeName(Me.CurveType, "Name")
            If String.IsNullOrEmpty( Me.CurveName ) Then
                Throw New ApplicationError("An attempt was made to create a curve proxy for an input control type named """ & contType.Name & """ for use on a curve of type """ & Me.CurveType.Name & """ which does not have the required TypeNameAttribute.")
            End If

        End Sub
        
    End Class


    ''' <summary>
    ''' Process-wide map from curve name to proxy, shared by every chooser. A SortedDictionary keeps
    ''' keys in order, so loading all keys lists the kinds sorted by name.
    ''' </summary>
    Private Class Registry

        Public Shared Sub Register(p As Proxy)
            ' The first proxy registered under a name wins; a later one with the same curve name
            ' is ignored rather than replacing it.
            If Not Registry.IsRegistered(p.CurveName) Then
                REG_DICT.Add(p.CurveName, p)
            End If
        End Sub

        Public Shared Sub Unregister(p As Proxy)
            Registry.Unregister(p.CurveName)
        End Sub

        Public Shared Sub Unregister(curveName As String)
            ' Removing a name that is not present does nothing, so unregistering an unknown kind
            ' is harmless.
            REG_DICT.Remove(curveName)
        End Sub

        Public Shared Function IsRegistered(p As Proxy) As Boolean
            Return Registry.IsRegistered(p.CurveName)
        End Function

        Public Shared Function IsRegistered(curveName As String) As Boolean
            Return REG_DICT.ContainsKey(curveName)
        End Function

        Public Shared Function GetProxyFor(curve As ICurve) As Proxy
            If Nothing Is curve Then
                Return Nothing
            End If

            ' Looks up by the curve's TypeName, which must equal the attribute name used as the
            ' key or no proxy is found.
            Return Registry.GetProxyFor(curve.TypeName)
        End Function

        Public Shared Function GetProxyFor(curveName As String) As Proxy
            Dim p As Proxy = Nothing
            If REG_DICT.TryGetValue(curveName, p) Then
                Return p
            Else
                Return Nothing
            End If
        End Function

        Public Shared Function GetAllProxies() As IReadOnlyDictionary(Of String, Proxy)
            ' The dictionary itself is returned behind a read-only interface, so callers see
            ' registrations made afterwards.
            Return REG_DICT
        End Function

        Private Shared ReadOnly REG_DICT As New Collections.SortedDictionary(Of String, Proxy)

    End Class

    ' ===================
    ' == End Registry ==
    ' ===================


    Public Shared Sub RegisterCurveControl(Of CurveContT As CurveInputControl)()
        RegisterCurveControl(GetType(CurveContT))
    End Sub

    Public Shared Sub RegisterCurveControl(cic As CurveInputControl)
        ' Only the runtime type of the instance is used; the instance itself is not kept.
        RegisterCurveControl(cic.GetType())
    End Sub

    Public Shared Sub RegisterCurveControl(cicType As Type)
        ' Every RegisterCurveControl overload ends here; a type that fails the proxy checks throws
        ' and nothing is added.
        Registry.Register(Proxy.CreateForInputControlType(cicType))
    End Sub


    Public Sub New(allowedCurves As IEnumerable(Of String))

        MyBase.New()

        ' A fresh enumerator checks that at least one name exists; the names themselves are
        ' matched against the registry later, in LoadProxies.
        If Not allowedCurves.GetEnumerator.MoveNext Then
            Throw New ApplicationError("There must be at least 1 allowed curve for selection in the curve chooser control.")
        End If

        Me.InitializeComponent()
        Me.LoadProxies(allowedCurves)

    End Sub

    Public Sub New()
        ' Start with all known curves present.
        Me.New(Registry.GetAllProxies.Keys)

    End Sub

    ''' <summary>
    ''' Selects the combo entry for the curve's type name and adopts the curve; allowSelect False
    ''' disables the combo so the kind cannot be changed.
    ''' </summary>
    Public Sub New(initCurve As ICurve, Optional allowSelect As Boolean = True)
        Me.New()

        If Nothing Is initCurve Then
            Throw New ApplicationError("Initial curve argument to curve control cannot be null.")
        End If

        Me.SetProxy(initCurve)
        Me.comboChooseCurve.Enabled = allowSelect

    End Sub

    Public Sub New(initCurve As ICurve, allowedCurves As IEnumerable(Of String))
        Me.New(allowedCurves)

        If Nothing Is initCurve Then
            Throw New ApplicationError("Initial curve argument to curve control cannot be null.")
        End If

        Me.SetProxy(initCurve)
    End Sub

    ''' <summary>
    ''' Selecting by name only sets the combo index, so the input control and its curve come from
    ''' the selection-change handler, built without a supplied curve.
    ''' </summary>
    Public Sub New(initCurveName As String, Optional allowSelect As Boolean = True)
        Me.New()
        Me.SetProxy(initCurveName)
        Me.comboChooseCurve.Enabled = allowSelect

    End Sub

    Public Sub New(initCurveName As String, allowedCurves As IEnumerable(Of String) )
        Me.New(allowedCurves)
        Me.SetProxy(initCurveName)
    End Sub

    ''' <summary>
    ''' Declared WithEvents so control_KeyPress also sees key presses from the hosted input control.
    ''' </summary>
    Private WithEvents myInputCont As CurveInputControl = Nothing
    ''' <summary>
    ''' Declared WithEvents so each assignment moves the PropertyChanged handler to the new curve,
    ''' which keeps redraws and domain boxes tied to the curve held.
    ''' </summary>
    Private WithEvents myCurve As ICurve

    ''' <summary>
    ''' Starts True so the first idle pass after loading draws the chart.
    ''' </summary>
    Public Property NeedsChartRebuild As Boolean = True

    Public Property ReadOnlyDomain As Boolean
        Get
            ' Only the max box is read; the setter keeps both boxes in the same state.
            Return Me.txtDomMax.ReadOnly
        End Get
        Set(value As Boolean)
            Me.txtDomMax.ReadOnly = value
            Me.txtDomMin.ReadOnly = value
            ' A read-only domain box never writes its text back to the curve.
            For Each b As Binding In {Me.txtDomMax.DataBindings("Text"), Me.txtDomMin.DataBindings("Text")}
                b.DataSourceUpdateMode = If(value, DataSourceUpdateMode.Never, DataSourceUpdateMode.OnValidation)
            Next
        End Set
    End Property

    ''' <summary>
    ''' Validation is left to the curve; with no curve nothing is checked and the log from
    ''' ValidateLog is returned as is.
    ''' </summary>
    Public Overridable Function CheckAllInput(Optional errLog As Logging.Log = Nothing) As Logging.Log
        ValidateLog(errLog)

        If Nothing Is myCurve Then
            Return errLog
        Else
            Return myCurve.CheckCurve(errLog)
        End If
    End Function

    ''' <summary>
    ''' Setting goes through the curve overload of SetProxy, which selects the combo entry matching
    ''' the curve's type name; Nothing clears the selection and the input panel.
    ''' </summary>
    Public Property CurrentCurve As ICurve
        Set(value As ICurve)
            Me.SetProxy(value)
        End Set
        Get
            Return Me.myCurve
        End Get
    End Property

    Private _axisFormat As Object
    Public Property AxisFormat As Object
        Get
            Return Me._axisFormat
        End Get
        Set(value As Object)
            ' An equal value returns early, so no redraw is queued for a no-op assignment.
            If value.Equals(Me._axisFormat) Then
                Return
            End If

            Me._axisFormat = value
            Me.NeedsChartRebuild = True
        End Set
    End Property

    ''' <summary>
    ''' The spacing sets the number of chart points as CInt(1 / dx) + 1: 0.01 gives 101 points
    ''' across the displayed range.
    ''' </summary>
    Private _dx As Double = 0.01        ' Sample Interval
    Public Property SampleSpacing As Double
        Get
            Return Me._dx
        End Get
        Set(value As Double)
            If value = Me._dx Then
                Return
            End If

            Me._dx = value
            Me.NeedsChartRebuild = True
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the combo texts, which are the proxies' curve names, so it reads back the
    ''' same names the setter takes; the setter reloads the combo and drops its current items.
    ''' </summary>
    Public Property AllowedCurves As IEnumerable(Of String)
        Get
            Dim retval As New List(Of String)(Me.comboChooseCurve.Items.Count)
            For Each c In Me.comboChooseCurve.Items
                retval.Add(c.ToString())
            Next

            Return retval
        End Get
        Set(value As IEnumerable(Of String))
            Me.LoadProxies(value)
        End Set
    End Property

    ''' <summary>
    ''' Negative infinity means "no fixed minimum"; HasFixedDomainMin tests for exactly that value.
    ''' </summary>
    Private _fixedLB As Double = Double.NegativeInfinity
    Public Property FixedDomainMin As Double
        Get
            Return Me._fixedLB
        End Get
        Set(value As Double)
            Me._fixedLB = value
            ' The min box is disabled while a fixed minimum is in force, so the user cannot edit
            ' around it.
            Me.txtDomMin.Enabled = Not Me.HasFixedDomainMin
            ' The stored value becomes what ChangeCurveLowerBound returns: the curve's LowerBound
            ' after assigning, so any adjustment the curve makes is kept; negative infinity when
            ' unfixed; or the value unchanged when there is no curve.
            Me._fixedLB = Me.ChangeCurveLowerBound()
        End Set
    End Property

    Public ReadOnly Property HasFixedDomainMin As Boolean
        Get
            Return Not Double.IsNegativeInfinity(Me._fixedLB)
        End Get
    End Property

    ''' <summary>
    ''' Positive infinity means "no fixed maximum", mirroring the lower bound.
    ''' </summary>
    Private _fixedUB As Double = Double.PositiveInfinity
    Public Property FixedDomainMax As Double
        Get
            Return Me._fixedUB
        End Get
        Set(value As Double)
            Me._fixedUB = value
            Me.txtDomMax.Enabled = Not Me.HasFixedDomainMax
            ' Same rule as the minimum: the stored value is replaced by what the curve holds after
            ' assignment.
            Me._fixedUB = Me.ChangeCurveUpperBound()
        End Set
    End Property

    Public ReadOnly Property HasFixedDomainMax As Boolean
        Get
            Return Not Double.IsPositiveInfinity(Me._fixedUB)
        End Get
    End Property


    Public Sub RegisterCurveInputControl(icType As Type)
        ' Registers into the shared registry, so every chooser is affected, but this chooser's
        ' combo is not reloaded.
        Registry.Register(Proxy.CreateForInputControlType(icType))
    End Sub

    Public Sub RegisterCurveWithoutControl(curveType As Type)
        Registry.Register(Proxy.CreateForCurveType(curveType))
    End Sub

    ''' <summary>
    ''' Leaves the chart untouched, and raises no RebuiltChart, when there is no curve or when the
    ''' preferred range is empty or inverted (lb &gt;= ub). Otherwise it resets the chart to a
    ''' single XY series.
    ''' </summary>
    Public Overridable Sub RebuildChart()
        Dim c As ICurve = Me.myCurve

        If Nothing Is c Then
            Return
        End If

        Dim lohi = c.PreferredDisplayRange()
        Dim lb As Double = lohi.First
        Dim ub As Double = lohi.Second

        If lb >= ub Then
            Return
        End If

        Me.chrtVisCurve.Reset()
        Me.chrtVisCurve.ChartGroups.Group0.ChartType = Chart2DTypeEnum.XYPlot
        Me.chrtVisCurve.ChartArea.AxisX.GridMajor.Visible = True
        Me.chrtVisCurve.ChartArea.AxisX.GridMinor.Visible = True
        Me.chrtVisCurve.ChartArea.AxisY.GridMajor.Visible = True
        Me.chrtVisCurve.ChartArea.AxisY.GridMinor.Visible = True
        With Me.chrtVisCurve.ChartGroups.Group0.ChartData.SeriesList
            .Clear()        ' The intent of this branch is to support only a single series in a chart.
            Dim series As ChartDataSeries = .AddNewSeries
            With series

                Dim critpts As System.Collections.Generic.IReadOnlyList(Of Pair(Of Double, Double)) = c.CriticalPoints
                Dim hasCritpts As Boolean = critpts.Count > 0         ' We want to display the critpts on the graph separately too.

                ' That this is code is a hack suggests a gap in the functionality of the 1D Curve base class.  If the curve 
                ' is going to self-manage any piecewise-domain restrictions - be they for typical business requirements or
                ' mathematical scoping provided for in the original design of the curve - then this code needs to be fixed.
                Dim c_pr As Boolean = c.IsDiscrete
                Dim maxSamp As Double = Double.MinValue
                Dim minSamp As Double = Double.MaxValue
                Dim minmax As ( Double, Double)
                ' c_pr equals IsDiscrete, so exactly one builder runs: continuous curves become a
                ' sampled line, discrete curves become markers at critical points.
                If Not c.IsDiscrete Then
                    minmax = Me.MakeContinuousSeries(series, lb, ub)
                    minSamp = minmax.Item1
                    maxSamp = minmax.Item2
                End If
                If c_pr Then
                    ' The ByRef extremes start at MinValue and MaxValue, so any critical point
                    ' found narrows them.
                    Me.MakeDiscreteSeries(series, maxSamp, minSamp)
                End If

                With .SymbolStyle
                    .Color = System.Drawing.Color.Green
                    .OutlineColor = System.Drawing.Color.Black
                End With

                ' This is just silly and annoying.
                If Double.IsNegativeInfinity(lb) Then
                    lb = Double.MinValue
                End If

                If Double.IsPositiveInfinity(lb) Then
                    lb = Double.MaxValue
                End If

                If Double.IsNegativeInfinity(ub) Then
                    ub = Double.MinValue
                End If

                If Double.IsPositiveInfinity(ub) Then
                    ub = Double.MaxValue
                End If
                
                ' Each builder sets the point count and writes from index 0, so this pass replaces
                ' the points the first pass wrote.
                If Not c.IsDiscrete Then
                    minmax = Me.MakeContinuousSeries(series, lb, ub)
                    minSamp = minmax.Item1
                    maxSamp = minmax.Item2
                End If
                If c_pr Then
                    Me.MakeDiscreteSeries(series, maxSamp, minSamp)
                End If
                ' End Stupid hack that suggests a problem elsewhere. 

                ' The y axis reaches down to zero at least, so the curve's lowest stretch is not
                ' drawn on the x axis line.
                Me.chrtVisCurve.ChartArea.AxisY.Min = Math.Min(0, minSamp)

            End With
        End With

        RaiseEvent RebuiltChart(Me, New SingleValueEventArgs(Of C1Chart)(Me.chrtVisCurve))
    End Sub

    ' ===================== 
    ' == Load Controls ==
    ' =====================

    Public Overrides Sub StoreInput()
        ' Input is stored only through the hosted control; with no control the call does nothing.
        If Me.myInputCont IsNot Nothing Then
            Me.myInputCont.StoreInput()
        End If
    End Sub

    Public ReadOnly Property CurrentCurveInputControl As CurveInputControl
        Get
            Return Me.myInputCont
        End Get
    End Property

    ''' <summary>
    ''' Pulls the curve's current bounds back into the domain boxes; a box without a Text binding is
    ''' skipped.
    ''' </summary>
    Public Sub ReloadDomainFields()
        Dim domMinBind As Binding = Me.txtDomMin.DataBindings.Item("Text")
        Dim domMaxBind As Binding = Me.txtDomMax.DataBindings.Item("Text")

        If domMaxBind IsNot Nothing Then
            domMaxBind.ReadValue
        End If

        If domMinBind IsNot Nothing Then
            domMinBind.ReadValue
        End If
    End Sub

    ' ============================= 
    ' == Control Initialization ==
    ' ============================

    Protected Overrides Sub OnLoad(e As EventArgs)
        ' Hooks the binding events, pushes fixed bounds onto the curve, queues a redraw and hooks
        ' Application.Idle, which me_Disposed unhooks again.
        MyBase.OnLoad(e)

        Dim domMinBind As Binding = Me.txtDomMin.DataBindings.Item("Text")
        Dim domMaxBind As Binding = Me.txtDomMax.DataBindings.Item("Text")

        If domMinBind IsNot Nothing Then
            AddHandler domMinBind.Parse, AddressOf Me.minBinding_Parse
            AddHandler domMinBind.Format, AddressOf Me.minMaxBinding_Format
        End If

        If domMaxBind IsNot Nothing Then
            AddHandler domMaxBind.Parse, AddressOf Me.maxBinding_Parse
            AddHandler domMaxBind.Format, AddressOf Me.minMaxBinding_Format
        End If

        ' The returned values are discarded, so the stored fixed bounds keep the values already
        ' set.
        Me.ChangeCurveLowerBound()
        Me.ChangeCurveUpperBound()

        Me.NeedsChartRebuild = True

        AddHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle

        Me.ManageCurveControlSelection()

    End Sub


    Protected Sub ManageCurveControlSelection()
        ' With exactly one allowed kind and nothing selected, that kind is selected so its input
        ' control appears without user action.
        If Me.AllowedCurves.Count = 1 Then
            If Me.comboChooseCurve.SelectedIndex = -1 Then
                Me.comboChooseCurve.SelectedIndex = Me.comboChooseCurve.FindStringExact(Me.AllowedCurves.First)
            End If
        End If
    End Sub


    ''' <summary>
    ''' The old input control is detached before the panel's children are disposed. For a
    ''' control-less proxy the panel stays empty and myInputCont becomes Nothing, and no
    ''' CurveChanged is raised here.
    ''' </summary>
    Protected Overridable Sub SetProxyPanel(Optional forCurve As ICurve = Nothing)
        If Me.myInputCont IsNot Nothing Then
            Me.myInputCont.Detach()
        End If

        DisposeAllChildren(Me.panCurveParams)
        If Me._proxy Is Nothing Then
            Me.myInputCont = Nothing
            RaiseEvent CurveChanged(Me, New SingleValueEventArgs( Of Type)(CType(Nothing, Type)))
        Else
            Me.myInputCont = Me._proxy.CreateInputControl(Me, forCurve)
            If Me.myInputCont IsNot Nothing Then
                Me.myInputCont.Dock = DockStyle.Fill
                Me.panCurveParams.Controls.Add(Me.myInputCont)
            End If
        End If
    End Sub


    Protected Overridable Sub LoadAllKnownProxies()
        Me.LoadProxies(Registry.GetAllProxies.Keys)
    End Sub

    Protected Overridable Sub LoadProxies(curveNames As IEnumerable(Of String))

        ' Clearing the items also clears the current selection.
        Me.comboChooseCurve.Items.Clear()

        For Each name As String In curveNames
            ' Proxies come from the registry in the order the names are given, so the combo shows
            ' them in that order.
            Dim cdt = Registry.GetProxyFor(name)
            Me.comboChooseCurve.Items.Add(cdt)
        Next

    End Sub

    ''' <summary>
    ''' Ensures that the domain of the control reflects the restriction of any preset
    ''' bounding box that wants to be retained on the specified curve.  In any case
    ''' This will use the internally cached min/max values which are stored seperately
    ''' from the current domain value on the curve to enforce.
    ''' </summary>
    ''' <param name="forCurve">The curve affected by the change of the MIN value.  If Nothing, the current curve is used.</param>
    Protected Function ChangeCurveLowerBound(Optional forCurve As ICurve = Nothing) As Double
        ' Checks run in order: with no curve the stored fixed minimum is returned; unfixed returns
        ' negative infinity without touching the curve; otherwise the bound is assigned and read
        ' back, so a fixed minimum of 0 on a curve returns the curve's LowerBound after setting it
        ' to 0.
        If Nothing Is forCurve Then
            forCurve = Me.myCurve
        End If

        If Nothing Is forCurve Then
            Return Me._fixedLB
        End If

        If Not Me.HasFixedDomainMin Then
            Return Double.NegativeInfinity
        End If

        forCurve.LowerBound = Me._fixedLB
        Return forCurve.LowerBound
    End Function

    ''' <summary>
    ''' Ensures that the domain of the control reflects the restriction of any preset
    ''' bounding box that wants to be retained on the specified curve.  In any case
    ''' This will use the internally cached min/max values which are stored seperately
    ''' from the current domain value on the curve to enforce.
    ''' </summary>
    ''' <param name="forCurve">The curve affected by the change of the MAX value.  If Nothing, the current curve is used.</param>
    Protected Function ChangeCurveUpperBound(Optional forCurve As ICurve = Nothing) As Double
        ' Mirrors ChangeCurveLowerBound for the upper bound, with positive infinity meaning
        ' unfixed.
        If Nothing Is forCurve Then
            forCurve = Me.myCurve
        End If

        If Nothing Is forCurve Then
            Return Me._fixedUB
        End If

        If Not Me.HasFixedDomainMax Then
            Return Double.PositiveInfinity
        End If

        forCurve.UpperBound = Me._fixedUB
        Return forCurve.UpperBound
    End Function


    Friend ReadOnly Property Chart As C1Chart
        Get
            Return Me.chrtVisCurve
        End Get
    End Property

    Friend Function FormatX(d As Double) As String
        ' Uses the X axis label format so the domain boxes show numbers the same way the axis
        ' does.
        Return d.ToString(Me.chrtVisCurve.ChartArea.AxisX.AnnoFormatString)
    End Function

    Friend Function FormatX( d as date ) As String
        Return d.ToString(Me.chrtVisCurve.ChartArea.AxisX.AnnoFormatString)
    End Function

    Friend Function ParseX(txt As String) As Double
        ' Parses with the current culture; bad text throws, which the binding Parse handlers rely
        ' on to detect invalid input.
        Return Double.Parse(txt)
    End Function

    Friend Function TryParseX(txt As String, ByRef into As Double) As Boolean
        ' On any failure the output is 0; empty or null text returns False without parsing.
        into = 0
        If String.IsNullOrEmpty(txt) Then
            Return False
        End If

        Return Double.TryParse(txt, into)
    End Function

    Friend Sub EnterChooseMode()

        ' Each call adds one more click handler and each ExitChooseMode removes one, so calls
        ' should be paired. Focusing the chart lets its Escape key press reach control_KeyPress.
        AddHandler Me.chrtVisCurve.MouseClick, AddressOf Me.chrtVisCurve_MouseClick
        Me.Cursor = Cursors.Cross
        Me.chrtVisCurve.Select()
    End Sub

    Friend Sub ExitChooseMode()
        RemoveHandler Me.chrtVisCurve.MouseClick, AddressOf Me.chrtVisCurve_MouseClick
        Me.tipTrack.SetToolTip(Me.chrtVisCurve, Nothing)
        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Hit-tests group 0 with Y-coordinate focus and returns the stored X and Y of the data point
    ''' found, not a fresh sample of the curve.
    ''' </summary>
    Friend Function ChosenPoint(xPic As Integer, yPic As Integer) As Pair(Of Double, Double)

        Dim g As ChartGroup = Me.chrtVisCurve.ChartGroups.Group0

        Dim serIdx As Integer = -1
        Dim domIdx As Integer = -1
        Dim rngIdx As Integer = 0

        If Not g.CoordToDataIndex(xPic, yPic, CoordinateFocusEnum.YCoord, serIdx, domIdx, rngIdx) Then
            ' A miss returns (-1, -1), which callers of PointChosen receive as the point.
            Return MakePair(-1.0, -1.0)
        End If

        Dim data As ChartDataSeries = g.ChartData.SeriesList(serIdx)
        Return MakePair(CDbl(data.X(domIdx)), CDbl(data.Y(domIdx)))

    End Function

    Friend Function ChosenPoint(hti As MouseEventArgs) As Pair(Of Double, Double)
        Return Me.ChosenPoint(hti.X, hti.Y)
    End Function

    ''' <summary>
    ''' Plots the curve's critical points as circles with no connecting line, taking each y from
    ''' Sample(x). With no critical points the series keeps whatever points it already had.
    ''' </summary>
    Private Sub MakeDiscreteSeries( series As ChartDataSeries, ByRef maxSamp As Double, ByRef minSamp As Double)

        ' Here's the tough one, now:

        series.LineStyle.Pattern = LinePatternEnum.None
        Dim critpts As System.Collections.Generic.IReadOnlyList(Of Pair(Of Double, Double)) = myCurve.CriticalPoints
        Dim hasCritpts As Boolean = critpts.Count > 0
        Dim xDat As ChartDataArray = series.X
        Dim yDat As ChartDataArray = series.Y

        If hasCritpts Then
            series.Label = "Critical Points"
            series.SymbolStyle.Shape = SymbolShapeEnum.Circle
            series.LineStyle.Pattern = LinePatternEnum.None
            series.PointData.Length = critpts.Count
            For i = 0 To critpts.Count - 1
                Dim cp As Pair(Of Double, Double) = critpts(i)
                ' Chart Discrete Series by Critpts in the discrete data format
                ' and also add critpts to Discrete Series in the function-value (domain, sample) format.
                xDat.Item(i) = cp.First
                Dim realSamp As Double = myCurve.Sample(cp.First)
                yDat.Item(i) = realSamp

                If cp.Second > maxSamp Then
                    maxSamp = realSamp
                End If

                If cp.Second < minSamp Then
                    minSamp = realSamp
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Samples the curve from min to max in steps of (max - min) * dx and returns (lowest, highest)
    ''' sample. Example: dx 0.01 on 0..2 gives 101 slots; x = 0, 0.02, and so on up to about 1.98
    ''' fill slots 0 to 99, and slot 100 takes x = 2.
    ''' </summary>
    Private Function MakeContinuousSeries( series As ChartDataSeries, ByRef min As Double, ByRef max As Double) As ( Double, Double)

        series.SymbolStyle.Shape = SymbolShapeEnum.None
        series.LineStyle.Pattern = LinePatternEnum.Solid

        Dim critpts As System.Collections.Generic.IReadOnlyList(Of Pair(Of Double, Double)) = myCurve.CriticalPoints

        series.Label = "Values"

        ' reserve space points for critpts... <i> I don't know if we need this or not. </i>
        series.PointData.Length = Math.Max(CInt(1 / Me._dx) + 1, critpts.Count)
        Dim delx = (max - min) / (1 / Me._dx)
        Dim xValueContinuous As ChartDataArray = series.X
        Dim yValueContinuous As ChartDataArray = series.Y
        Dim pointIdx As Integer = 0
        Dim x As Double = min
        Dim maxSamp As Double = Double.MinValue
        Dim minSamp As Double = Double.MaxValue
        While x < max AndAlso pointIdx < series.PointData.Length - 1
            xValueContinuous(pointIdx) = x
            ' A failed sample keeps pointIdx where it is, so that x is skipped and its slot is
            ' reused by the next x.
            Try
                Dim sampleval As Double = myCurve.Sample(x)
                yValueContinuous(pointIdx) = sampleval
                If sampleval > maxSamp Then
                    maxSamp = sampleval
                End If

                If sampleval < minSamp Then
                    minSamp = sampleval
                End If

                pointIdx += 1
            Catch ex As Exception
                ' ignore. 
            End Try
            x += delx
        End While

        ' The end point is sampled outside any Try, so an exception from Sample(max) propagates
        ' out of RebuildChart.
        xValueContinuous(pointIdx) = max
        Dim realSample As Double = myCurve.Sample(max)
        yValueContinuous(pointIdx) = realSample
        If realSample > maxSamp Then
            maxSamp = realSample
        End If
        If realSample < minSamp Then
            minSamp = realSample
        End If

        Return ( minSamp, maxSamp )

    End Function

    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Application.Idle is a static event, so the handler must be removed or the disposed
        ' control stays referenced and keeps being called.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Me.application_Idle
    End Sub

    ''' <summary>
    ''' Any number of changes between idle passes cause one rebuild; the flag is cleared even when
    ''' RebuildChart returned early.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        If Me.NeedsChartRebuild Then
            Me.RebuildChart()
            Me.NeedsChartRebuild = False
        End If
    End Sub

    Private Sub minMaxBinding_Format(sender As Object, e As ConvertEventArgs)
        ' Turns the curve's Double bound into box text with the chart's X axis format.
        e.Value = Me.FormatX(CDbl(e.Value))
    End Sub

    ''' <summary>
    ''' One shared message manager for parse errors across all choosers; WillShow is checked before
    ''' showing.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCanceled As LogMessageManager = New LogMessageManager( GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Property Change Canceled")
    Private Sub minBinding_Parse(sender As Object, e As ConvertEventArgs)
        Try
            ' The parse only validates: on success the text is left for the binding to convert; on
            ' failure a message is shown and the text becomes the curve's current lower bound, so
            ' the bound keeps its value.
            Me.ParseX(e.Value.ToString)
        Catch ex As Exception
            If MMPropChangeCanceled.WillShow Then
                MMPropChangeCanceled.Show(New Logging.Log(Logging.LogCategories.ERROR, "The supplied input is not in the correct format."))
            End If
            e.Value = Me.myCurve.LowerBound.ToString
        End Try
    End Sub

    Private Sub maxBinding_Parse(sender As Object, e As ConvertEventArgs)
        Try
            ' Same as minBinding_Parse, restoring the current upper bound on bad input.
            Me.ParseX(e.Value.ToString)
        Catch ex As Exception
            If MMPropChangeCanceled.WillShow Then
                MMPropChangeCanceled.Show(New Logging.Log(Logging.LogCategories.ERROR, "The supplied input is not in the correct format."))
            End If
            e.Value = Me.myCurve.UpperBound.ToString
        End Try
    End Sub

    Private Sub chrtVisCurve_MouseClick(sender As Object, e As MouseEventArgs)
        ' Only the left button picks a point.
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then
            Return
        End If

        RaiseEvent PointChosen(Me, New ChosenPointEventArgs(Me.ChosenPoint(e)))
    End Sub

    ''' <summary>
    ''' Updates the status labels with the data coordinates under the mouse at all times, not only
    ''' in choose mode; when the conversion fails the labels keep their last values.
    ''' </summary>
    Private Sub chrtVisCurve_MouseMove_Status(sender As Object, e As MouseEventArgs) Handles chrtVisCurve.MouseMove
        Dim g As ChartGroup = Me.chrtVisCurve.ChartGroups.Group0

        Dim domVal As Double = -1
        Dim sampleVal As Double = -1

        If Not g.CoordToDataCoord(e.X, e.Y, domVal, sampleVal) Then
            Return
        End If

        Me.tssLabelX.Text = domVal.ToString
        Me.tssLabelY.Text = sampleVal.ToString
    End Sub

    Private Sub control_KeyPress(sender As Object, e As KeyPressEventArgs) Handles chrtVisCurve.KeyPress, myInputCont.KeyPress, Me.KeyPress
        ' Escape pressed in the chart, the hosted input control or the chooser itself leaves
        ' choose mode.
        If e.KeyChar = ChrW(Keys.Escape) Then
            Me.ExitChooseMode()
        End If

    End Sub

    ''' <summary>
    ''' The kind currently in force; Nothing when the selection is cleared.
    ''' </summary>
    Private _proxy As Proxy = Nothing

    ''' <summary>
    ''' Steps run in order: fixed bounds are applied to the incoming curve, the input panel is
    ''' rebuilt around it, then the curve is taken from the new input control when there is one.
    ''' Bounds are applied again to that final curve and a redraw is queued.
    ''' </summary>
    Private Sub SetProxy(proxy As Proxy, Optional forCurve As ICurve = Nothing)
        Me._proxy = proxy

        ' With forCurve Nothing these calls fall back to the curve still held from the previous
        ' selection.
        Me._fixedLB = Me.ChangeCurveLowerBound(forCurve)
        Me._fixedUB = Me.ChangeCurveUpperBound(forCurve)
        Me.SetProxyPanel(forCurve)

        Me.myCurve = forCurve

        If Me.myInputCont IsNot Nothing Then
            ' A control-less kind keeps forCurve; a selection made without a curve takes the curve
            ' the input control made.
            Me.myCurve = Me.myInputCont.Curve
        End If
        ' The domain boxes are bound to the curve held.
        Me.CurveBindingSource.DataSource = If(Me.myCurve, CObj(GetType(ICurve)))
        ' The event comes after the bindings point at the new curve.
        If Me._proxy IsNot Nothing Then
            RaiseEvent CurveChanged(Me, New SingleValueEventArgs(Of Type)(Me._proxy.CurveType))
        End If

        Me._fixedLB = Me.ChangeCurveLowerBound()
        Me._fixedUB = Me.ChangeCurveUpperBound()

        Me.NeedsChartRebuild = True
    End Sub

    Private Sub SetProxy(name As String)
        ' Only the combo index changes; the selection-change handler does the rest. A name not in
        ' the combo gives index -1, which clears the selection.
        Me.comboChooseCurve.SelectedIndex = Me.comboChooseCurve.FindStringExact(name)
    End Sub

    ''' <summary>
    ''' The combo item last acted on; the change handler compares against it by reference to skip
    ''' repeats.
    ''' </summary>
    Private _prevSelVal As Object = Nothing
    Private Sub SetProxy(curve As ICurve)

        ' The handler is detached while the index is set, so the selection change does not build a
        ' fresh input control and curve in place of the curve supplied here.
        RemoveHandler Me.comboChooseCurve.SelectedValueChanged, AddressOf Me.comboChooseCurve_SelectedValueChanged

        If curve IsNot Nothing Then
            Me.comboChooseCurve.SelectedIndex = Me.comboChooseCurve.FindStringExact(curve.TypeName)
            ' Recording the item makes any later change event for the same item a no-op.
            Me._prevSelVal = Me.comboChooseCurve.SelectedItem
        Else
            Me.comboChooseCurve.SelectedIndex = -1
            Me._prevSelVal = Nothing
        End If

        AddHandler Me.comboChooseCurve.SelectedValueChanged, AddressOf Me.comboChooseCurve_SelectedValueChanged

        If curve Is Nothing Then
            Me.SetProxy(CType(Nothing, Proxy), Nothing)
        Else
            ' The proxy comes from the registry by type name, so it is found even when the kind is
            ' not listed in this combo.
            Me.SetProxy(Registry.GetProxyFor(curve.TypeName), curve)
        End If

    End Sub

    Private Sub comboChooseCurve_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboChooseCurve.SelectedValueChanged

        Dim selVal As Object = Me.comboChooseCurve.SelectedItem

        Debug.WriteLine("Sel Changed to " & selVal?.ToString)
        If selVal Is Me._prevSelVal Then
            Return
        End If

        Me._prevSelVal = selVal
        ' A cleared selection casts to Nothing, and SetProxy then empties the panel and raises
        ' CurveChanged with Nothing.
        Me.SetProxy(DirectCast(selVal, Proxy))

    End Sub

    ''' <summary>
    ''' Any property change on the curve queues a redraw and refreshes the domain boxes, so bounds
    ''' changed elsewhere show up in them.
    ''' </summary>
    Private Sub myCurve_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myCurve.PropertyChanged
        Me.NeedsChartRebuild = True
        Me.ReloadDomainFields()
    End Sub

End Class
