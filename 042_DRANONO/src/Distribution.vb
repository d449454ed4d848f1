Option Explicit On

Public Class Distribution

    ' Constants
    Private Const MINRANDVAL As Double = 0.0000001          ' Minimum random value
    ''' <summary>
    ''' The density difference in FindWearoutPars must drop below this value before the Lambda
    ''' search stops.
    ''' </summary>
    Private Const EPS As Double = 0.000000000001            ' Tolerance for area under curves

    ' Module variables
    Private mbHaveWearoutPars As Boolean    ' Set when wearout parameters are updated
    Private mbHaveLogNPars As Boolean       ' Set when lognormal parameters are updated
    Private mbHaveGammaPts As Boolean       ' True if gamma deviates have been established

    ''' <summary>
    ''' This is the size of the sorted gamma deviate table. Probabilities read from it have a
    ''' resolution of 1/10000.
    ''' </summary>
    Private Const NUMGAMMAOBS As Short = 10000
    ''' <summary>
    ''' This caps the Lambda search in FindWearoutPars.
    ''' </summary>
    Private Const MAXITERATIONS As Integer = 1000000
    Private Const MAX_PARS As Short = 10    ' Upper bound of number of parameters allowed for currently existing distributions
    Private miNumPars As Integer
    Private miNumFR As Short
    Private miDistType As eDistType
    ''' <summary>
    ''' Parameters are 1-based, and element 0 is unused.
    ''' </summary>
    Private mfPars() As Single
    Private mfFR() As Single
    Private mfT() As Single
    ''' <summary>
    ''' These are sorted gamma deviates held in elements 1 to NUMGAMMAOBS and rebuilt whenever
    ''' mbHaveGammaPts is False.
    ''' </summary>
    Private mdGammaPts() As Double
    ''' <summary>How many parameters are in this distribution.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property NumPars() As Integer
        Get
            NumPars = miNumPars
        End Get
    End Property
    ''' <summary>Parameters are indexed from 1.</summary>
    ''' <remarks>By using the preserve keyword, the array holding the parameters is
    ''' preserved.  It does not perform well.  Better to just default to a size of MAX_PARS
    ''' and streamline operations by using the preserve keyword less.</remarks>
    Default Public Property Pars(Index As Integer) As Single
        Get
            On Error GoTo ErrorHandler
            ' An out-of-range Index falls through to the handler with Err.Number at 0. That raises
            ' error 1101 on top of vbObjectError.
            If Index > 0 And Index <= miNumPars Then Return mfPars(Index)
ErrorHandler:
            ' A negative number marks an error that already carries a vbObjectError offset. It is
            ' re-raised with that offset removed.
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1101, "Distribution:Get Pars", "Could not return indexed parameters value.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Get Pars", Err.Description)
            End If
        End Get
        Set(value As Single)
            On Error GoTo ErrorHandler
            ' Index must be between 1 and MAX_PARS. Anything else raises 1100 plus vbObjectError
            ' through the handler.
            If Index <= 0 Or Index > MAX_PARS Then GoTo ErrorHandler
            ' The array only grows, and miNumPars follows the highest index written. Setting
            ' parameter 3 first gives NumPars 3, with parameters 1 and 2 left at 0.
            If Index > miNumPars Or IsNothing(mfPars) Then
                ReDim Preserve mfPars(Index)
                miNumPars = Index
            End If
            mfPars(Index) = value
            ' Any parameter change clears all three caches, so the wearout, lognormal and gamma
            ' derived values are rebuilt on next use. Code that has to change a parameter without
            ' clearing them writes mfPars directly.
            mbHaveWearoutPars = False : mbHaveLogNPars = False : mbHaveGammaPts = False
            Exit Property
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1100, "Distribution:Let Pars", "Could not set indexed parameters value.  The current maximum number of distribution parameters is " & MAX_PARS & ".")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Let Pars", Err.Description)
            End If
        End Set
    End Property
    ''' <summary>What kind of distribution is this (triangular, normal, etc.)?</summary>
    ''' <remarks>Only triangular, normal, uniform, lognormal, exponential, gamma, fixed, and wearout
    ''' distributions can be used in the subroutine calls.  All other distributions must work through
    ''' the various field distribution calculations and various tree analysis calculations.
    ''' </remarks>
    Public Property DistType() As eDistType
        Get
            On Error GoTo ErrorHandler
            DistType = miDistType
            Exit Property
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1115, "Distribution:Get DistType", "Could not return DistType.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Get DistType", Err.Description)
            End If
        End Get
        Set(value As eDistType)
            On Error GoTo ErrorHandler
            ' Only 0 to 9 are accepted, so seNone (−1) can come only from the constructor.
            If value >= 0 And value <= 9 Then
                miDistType = value
            Else : GoTo ErrorHandler
            End If
            Exit Property
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1114, "Distribution:Let DistType", "Could not set DistType.  Check that distribution type (integer) matches acceptable types.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Let DistType", Err.Description)
            End If
        End Set
    End Property
    ''' <summary>FR values are indexed 1 to ...</summary>
    ''' <remarks>Piecewise distribution only.
    ''' Get by using yourdist.FR(index)
    ''' Set by using yourdist.FR(index) = value</remarks>
    Public Property FR(Index As Short) As Single
        Get
            On Error GoTo ErrorHandler
            If Index > 0 And Index <= miNumFR Then Return mfFR(Index)
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1102, "Distribution:Get FR", "Could not return indexed failure rate value.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Get FR", Err.Description)
            End If
        End Get
        Set(value As Single)
            On Error GoTo ErrorHandler
            ' FR and T grow together so both arrays keep the same upper bound, miNumFR.
            If Index > miNumFR Then
                ReDim Preserve mfFR(Index)
                ReDim Preserve mfT(Index)
                miNumFR = Index
            End If
            mfFR(Index) = value
            Exit Property
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1103, "Distribution:Let Pars", "Could not set piecewise failure rate value.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Let FR", Err.Description)
            End If
        End Set
    End Property
    ''' <summary>T values are indexed 0 to ...</summary>
    ''' <remarks>Piecewise distribution only.
    ''' Get by using yourdist.T(index)
    ''' Set by using yourdist.T(index) = value</remarks>
    Public Property T(Index As Short) As Single
        Get
            On Error GoTo ErrorHandler
            If Index >= 0 And Index <= miNumFR Then Return mfT(Index)
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1102, "Distribution:Get T", "Could not return indexed failure rate value.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Get T", Err.Description)
            End If
        End Get
        Set(value As Single)
            On Error GoTo ErrorHandler
            If Index > miNumFR Then
                ReDim Preserve mfFR(Index)
                ReDim Preserve mfT(Index)
                miNumFR = Index
            End If
            mfT(Index) = value
            ' mfT(0) is reset to 0 on every write, so the piecewise time axis always starts at
            ' zero.
            mfT(0) = 0
            Exit Property
ErrorHandler:
            If Err.Number >= 0 Then
                Err.Raise(vbObjectError + 1103, "Distribution:Let T", "Could not set piecewise failure rate time value.")
            Else
                Err.Raise(Err.Number - vbObjectError, "Distribution:Let T", Err.Description)
            End If
        End Set
    End Property
    ''' <summary>How many failure rates or pts were used in defining piecewise distribution.</summary>
    ''' <remarks></remarks>
    Public ReadOnly Property NumFR() As Short
        Get
            NumFR = miNumFR
        End Get
    End Property
    ''' <summary>Clone this distribution object.</summary>
    ''' <remarks></remarks>
    Public Function Clone() As Distribution
        Dim i As Integer
        Dim myDist As New Distribution
        On Error GoTo ErrorHandler
        With myDist
            ' Only the type and parameters are copied. FR and T values are not. Caches start
            ' cleared in the clone, so derived values are rebuilt there on first use.
            .DistType = miDistType
            For i = 1 To miNumPars
                .Pars(i) = mfPars(i)
            Next
        End With
        Clone = myDist
        myDist = Nothing
        Exit Function
ErrorHandler:
        If Err.Number >= 0 Then
            Err.Raise(vbObjectError + 1116, "Distribution:Clone", "Could not clone Distribution.")
        Else
            Err.Raise(Err.Number - vbObjectError, "Distribution:Clone", Err.Description)
        End If
    End Function
    ''' <summary>Sample a value from this distribution, or calculate a value based on a provided probability.</summary>
    ''' <param name="sMessage">Returns the result.  "" indicates success, otherwise it reports an error.</param>
    ''' <param name="Prob">Optional.  Use 0 to use random function used to select a value from the distribution.  Provide a probability to 
    ''' obtain the corresponding value for that probability.</param>
    ''' <param name="MinX">Optional.  Sets the value to condition on.  If greater than 1E-38, the distribution is conditioned.</param>
    ''' <returns></returns>
    ''' <remarks>Includes piecewise exponential even though this is not supported.</remarks>
    Public Function DistVal(ByRef sMessage As String, Optional ByVal Prob As Single = 0, Optional ByVal MinX As Single = -1.0E+38) As Single
        Dim Random As Boolean
        Dim Conditional As Boolean
        On Error GoTo ErrorHandler
        ' Prob ≤ 0 means "draw a random probability". A caller cannot ask for the value at exactly
        ' probability 0.
        If Prob <= 0 Then Random = True Else Random = False
        ' MinX must be above 1e-38 to condition the result. The default −1e38, zero and negative
        ' values all give unconditional results.
        If MinX <= 1.0E-38 Then Conditional = False Else Conditional = True
        Select Case miDistType
            Case eDistType.seFixedDist
                DistVal = FixedDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seWearout
                DistVal = WearoutFailTime(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seExponential
                DistVal = ExponentialDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seGamma
                DistVal = GammaDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seUniform
                DistVal = UniformDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seTriangular
                DistVal = TriangularDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seNormal
                DistVal = NormalDist(sMessage, Prob, MinX, Random, Conditional)
            Case eDistType.seWeibull
                DistVal = WeibullDist(sMessage, Prob, MinX, Random, Conditional)
            ' Piecewise exponential has no sampler here, so DistVal returns 0 and sMessage keeps
            ' whatever the caller passed in. seNone takes the same path.
            Case Distribution.eDistType.sePiecewiseExponential
            Case eDistType.seLogNormal
                DistVal = LogNormalDist(sMessage, Prob, MinX, Random, Conditional)
        End Select
        If sMessage = "" Then
            sMessage = ""
            Exit Function
        Else
            If sMessage.Length = 0 Then
                sMessage = "An error occurred while sampling the distribution."
                Exit Function
            End If
        End If
        ' Without this exit, a successful call would fall into the error handler and overwrite
        ' sMessage.
        Exit Function 'Prevents intentional error from running as an error
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while sampling the distribution. "
        sMessage &= vbCrLf & Err.Description
    End Function
    ''' <summary>Create new Distribution object.</summary>
    ''' <remarks></remarks>
    Public Sub New()
        miNumPars = 0   ' Distribution parameters are indexed from 1 to MAXPARS
        miDistType = eDistType.seNone
        mbHaveWearoutPars = False
        mbHaveLogNPars = False
        mbHaveGammaPts = False
    End Sub
    ''' <summary>Get the probability associated with a specific value selected in a distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="x">Value of deviate</param>
    ''' <param name="MinX">Sets the value to condition on if > 1E-38.</param>
    ''' <returns></returns>
    ''' <remarks>Distributions such as fixed and piecewise exponential use the DistVal routine and the calculation of
    ''' probability over critical time intervals, not specific deviates.  This normally returns a result of type single
    ''' but sometimes there may be an overflow or NaN result.  These should be treated as errors here</remarks>
    Public Function ProbVal(ByRef sMessage As String, ByVal x As Single, Optional ByVal MinX As Single = -1.0E+38) As Object
        Dim Conditional As Boolean
        On Error GoTo ErrorHandler
        ' Types with no case below, such as fixed, piecewise and none, return MinX unchanged.
        ProbVal = MinX
        If MinX <= 1.0E-38 Then Conditional = False Else Conditional = True
        Select Case miDistType
            Case eDistType.seWearout
                ProbVal = WearoutFailProb(sMessage, x, MinX, Conditional)
            Case eDistType.seExponential
                ProbVal = ExponentialProb(sMessage, x, MinX, Conditional)
            Case eDistType.seGamma
                ProbVal = GammaProb(sMessage, x, MinX, Conditional)
            Case eDistType.seUniform
                ProbVal = UniformProb(sMessage, x, MinX, Conditional)
            Case eDistType.seTriangular
                ProbVal = TriangularProb(sMessage, x, MinX, Conditional)
            Case eDistType.seNormal
                ProbVal = NormalProb(sMessage, x, MinX, Conditional)
            Case eDistType.seWeibull
                ProbVal = WeibullProb(sMessage, x, MinX, Conditional)
            Case eDistType.seLogNormal
                ProbVal = LogNormalProb(sMessage, x, MinX, Conditional)
        End Select
        If sMessage = "" Then
            sMessage = ""
            Exit Function
        Else
            If sMessage.Length = 0 Then
                sMessage = "An error occurred while calculating the probability associated with value " & x
                Exit Function
            End If
        End If
        Exit Function 'Prevents intentional error from running as an error
ErrorHandler:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating the probability associated with value " & x
            Exit Function
        End If
    End Function
    ''' <summary>Check that the distribution's parameters are within the limits defined for use.</summary>
    ''' <param name="sMessage">Returns any error condition. "" indicates success.</param>
    ''' <remarks>
    ''' The following parameters are used in wearout:
    '''     seWearoutMean               1       Parameters[1] = m = the mean value (may be type 0, i.e. 0)
    '''     seWearoutStdDev             2       Parameters[2] = s = the standard deviation
    '''     seWearoutRandomFrac         3       Parameters[3] = C = the fraction of random or "useful life" failures (may be zero)
    '''     seWearoutBurnInFrac         4       Parameters[4] = D = the fraction of burn-in failures
    '''     seWearoutBurnInDuration     5       Parameters[5] = F = the duration of the burn-in phase in years
    '''     seWearoutT2                 6       Parameters[6] = t2 = the end of the "useful life" phase
    '''     seWearoutLambda             7       Parameters[7] = lambda = the failure rate of the "useful life" phase
    '''     seWearoutAreaNorm           8       Parameters[8] = A = the area under the normal function for t>t2 (the use of "A" seems nonstandard)
    '''     seWearoutSlope              9       Parameters[9] = b = the slope of the failure rate verus time line for the burn-in phase.
    '''     seWearoutIntercept          10      Parameters[10] = v = the extrapolated failure rate at t = 0 (starting point of burn-in phase.</remarks>
    Private Sub CheckWearoutParameters(ByRef sMessage As String)
        Dim bShowError As Boolean
        Dim Mean As Double
        Dim StdDev As Double
        Dim C As Double
        Dim D As Double
        Dim F As Double
        On Error GoTo ErrorHandler
        ' Here C is read from parameter 4 and D from parameter 3. The messages below refer to
        ' these names.
        Mean = mfPars(1)
        StdDev = mfPars(2)
        F = mfPars(5)
        C = mfPars(4)
        D = mfPars(3)
        'Basic checks
        bShowError = (Mean >= 0) And (StdDev >= 0)
        If Not bShowError Then
            sMessage = "Use of wearout distribution requires that normally distributed" & vbLf
            sMessage &= "phase be present.  This means that mean life and" & vbLf
            sMessage &= "the standard deviation must be positive." & vbLf
            sMessage &= "If the failure mode does not have a wear-out phase," & vbLf
            sMessage &= "you cannot use the wearout distribution."
            GoTo ErrorExit
        End If
        ' A positive mean must exceed three standard deviations. A mean of 0 passes. Example: mean
        ' 10 passes with sd 3 and fails with sd 3.5.
        If Mean > 0 Then bShowError = (Mean > 3 * StdDev) Else If Mean = 0 Then bShowError = True
        If Not bShowError Then
            sMessage = "For the wearout distribution we require that the mean be " & vbLf
            sMessage &= "at least 3 times greater than the standard deviation."
            GoTo ErrorExit
        End If
        ' Burn-in counts as present only when F and C are both positive. Both zero means no
        ' burn-in. Any other mix is an error.
        Dim BurnDefined As Boolean = F > 0 And C > 0
        bShowError = BurnDefined Or (F = 0 And C = 0)
        If Not bShowError Then
            sMessage = "The fraction of infant mortality failures and the" & vbLf
            sMessage &= "infant mortality time period together determine" & vbLf
            sMessage &= "whether the infant mortality phase is present for" & vbLf
            sMessage &= "the failure mode.  If they are both positive, the" & vbLf
            sMessage &= "phase exists, else enter both as zero."
            GoTo ErrorExit
        End If
        If BurnDefined Then
            bShowError = D > 0
            If Not bShowError Then
                sMessage = "You have specified a burn-in phase and a wearout phase." & vbLf
                sMessage &= "If the burn-in phase is present, the random phase must be present." & vbLf
                sMessage &= "Specify the random fraction of failures."
                GoTo ErrorExit
            End If
        End If
        If BurnDefined Then
            ' With burn-in present, D must be at most 0.5, C + D must be below 1, and the mean
            ' must lie past F.
            bShowError = (D <= 0.5) And (C + D < 1) And Mean > F
            If Not bShowError Then
                sMessage = "The fraction of random failures must be less than 0.5 and it," & vbLf
                sMessage &= "combined with the infant mortality fraction, must be < 1." & vbLf
                sMessage &= "The mean life must exceed the infant mortality period."
                GoTo ErrorExit
            End If
        End If
        sMessage = ""
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "There is an error in the parameters for the wearout distribution"
            Exit Sub
        End If
        Exit Sub
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "There is an error in the parameters for the wearout distribution"
        sMessage &= vbCrLf & Err.Description
    End Sub
    ''' <summary>Calculates the probability that the system has failed between TStart and TEnd.</summary>
    ''' <param name="sMessage">Returns status of the routine.  "" means operation was successful.</param>
    ''' <param name="TEnd"></param>
    ''' <param name="TStart"></param>
    ''' <param name="Conditional">Behavior depends on whether TStart <= TEnd or not.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WearoutFailProb(ByRef sMessage As String, ByVal TEnd As Single, ByVal TStart As Single, ByVal Conditional As Boolean) As Single
        Dim Prob As Double
        On Error GoTo ErrorHandler
        If Conditional Then
            If TEnd <= TStart Then Return 0
        Else
            TStart = 0
        End If
        ' Derived wearout values are computed at most once per parameter set. The flag is set only
        ' after FindWearoutPars succeeds.
        If Not mbHaveWearoutPars Then
            FindWearoutPars(sMessage)
            If sMessage <> "" Then GoTo ErrorExit
            mbHaveWearoutPars = True
        End If
        Dim dTStart As Double = TStart
        Dim dTEnd As Double = TEnd
        WearoutProb(dTStart, dTEnd, Prob, sMessage)
        If sMessage <> "" Then GoTo ErrorExit
        WearoutFailProb = CSng(Prob)
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "Error calculating wearout failure probability."
        End If
        Exit Function
ErrorHandler:
        sMessage = "Error calculating wearout failure probability."
    End Function
    ''' <summary>Estimate the inverse of the normal cdf (ie FindArgFromCDF "Normal" 0.3)</summary>
    ''' <param name="X">Enter a value between >0 and <1.</param>
    ''' <returns></returns>
    ''' <remarks>Uses the EstInvERFC routine to perform the computations.</remarks>
    Public Function InvNormal(ByVal X As Double) As Double
        On Error GoTo ErrorHandler
        ' Arguments within 1e-7 of 0.5 return exactly 0. Lower values use the tail on the left
        ' with a negated result, and higher values use the mirrored tail.
        If X <= 0.4999999 Then Return -Math.Sqrt(2) * EstInvERFC(2 * X) Else If X >= 0.5000001 Then Return Math.Sqrt(2) * EstInvERFC(2 * (1 - X)) Else Return 0
ErrorHandler:
        Err.Raise(vbObjectError + 1050, "Wearout", "Error calculating inverse normal.")
    End Function
    ''' <summary>Routine to complete the calculations in InvNormal.</summary>
    ''' <param name="Y">Error function value.  X > .5 then Y = 1-X.  1E-81 <= Y <= 1 is acceptable.</param>
    ''' <returns></returns>
    ''' <remarks>This function is used to compute the inverse of the standard normal cumulative distribution function.</remarks>
    Private Function EstInvERFC(ByVal Y As Double) As Double
        On Error GoTo ErrorHandler
        ' Out-of-range input shows a message box and returns 0 rather than raising an error.
        ' InvNormal only passes values up to 1.
        If (Y < Math.Exp(-81) Or Y > 1) Then
            MsgBox("Invalid argument for EstInvERFC")
            Return 0
        End If
        ' This is Algorithm AS 89 Appl.Statist. (1975) Vol.24, P.120
        ' is the inverse error function for 2Y between 1E-81 and 2.  If this range is outside
        ' the range where it can be assumed that the inverse function is 0, and the inverse
        ' function will evaluate to 0.
        ' It is based on the fortran program of the same name, available from Statlib.
        Dim I As Integer
        Dim J As Integer
        Dim n As Short
        Dim Temp1 As Double
        Dim Temp2 As Double
        Dim T As Double
        Dim U As Double
        Dim ts As Double
        Dim uu As Double
        Dim B(,) As Double
        Dim V As Double
        Dim W As Double
        Dim ZRP425 As Double = 0.235777520630369
        Dim ZRP925 As Double = 1.35777520630369
        '
        ' The constants ZRP425 and ZRP925 are the points of minimum relative error
        ' for arguments less than 0.1 and greater than or equal to 0.1, respectively.
        ' They occur at 0.425 and 0.925, respectively
        ' Coefficients of rational-function approximations (Taylor series)
        ReDim B(22, 3)
        ' There are three coefficient columns, one per argument range. n picks the column below,
        ' and index 1 is added separately at half weight.
        B(1, 1) = 0.918725611735013
        B(2, 1) = 0.0
        B(3, 1) = 0.0168792878000327
        B(4, 1) = 0.0
        B(5, 1) = 0.0006603371390583
        B(6, 1) = 0.0
        B(7, 1) = 0.000032020384983938
        B(8, 1) = 0.0
        B(9, 1) = 0.00000172060607522481
        B(10, 1) = 0.0
        B(11, 1) = 9.81965971588191E-08
        B(12, 1) = 0.0
        B(13, 1) = 5.83049613537653E-09
        B(14, 1) = 0.0
        B(15, 1) = 3.56019351836136E-10
        B(16, 1) = 0.0
        B(17, 1) = 2.21968915783128E-11
        B(18, 1) = 0.0
        B(19, 1) = 1.40639693109741E-12
        B(20, 1) = 0.0
        B(21, 1) = 9.02597345404862E-14
        B(22, 1) = 0.0
        '
        B(1, 2) = 1.54701109458613
        B(2, 2) = -0.331460331083896
        B(3, 2) = 0.043300112409006
        B(4, 2) = -0.0106564004165532
        B(5, 2) = 0.00290613542304156
        B(6, 2) = -0.000861872838022491
        B(7, 2) = 0.000267933751795053
        B(8, 2) = -0.0000860838893942933
        B(9, 2) = 0.0000283232058814598
        B(10, 2) = -0.00000948870819734494
        B(11, 2) = 3.22422655069385E-06
        B(12, 2) = -0.00000110815778472076
        B(13, 2) = 3.84464770797987E-07
        B(14, 2) = -0.000000134439275565208
        B(15, 2) = 4.73255976052393E-08
        B(16, 2) = -1.67556011100019E-08
        B(17, 2) = 5.96199003969093E-09
        B(18, 2) = -2.13070503291886E-09
        B(19, 2) = 7.64427040920545E-10
        B(20, 2) = -2.75198005584737E-10
        B(21, 2) = 9.93792246090789E-11
        B(22, 2) = -3.59877382902119E-11
        '
        B(1, 3) = 11.0642888011036
        B(2, 3) = 4.34299147561447
        B(3, 3) = -0.0233781774969295
        B(4, 3) = 0.00423345215362947
        B(5, 3) = 0.00000868757084192089
        B(6, 3) = -0.000598261113270881
        B(7, 3) = 0.000450490139240298
        B(8, 3) = -0.000254858131942102
        B(9, 3) = 0.00012782418926134
        B(10, 3) = -0.0000597873878043957
        B(11, 3) = 0.0000266474012012582
        B(12, 3) = -0.0000114381836209267
        B(13, 3) = 4.75393030377615E-06
        B(14, 3) = -1.9175958992961E-06
        B(15, 3) = 7.50806465594834E-07
        B(16, 3) = -2.84791180387123E-07
        B(17, 3) = 1.04187791696225E-07
        B(18, 3) = -3.64567243689145E-08
        B(19, 3) = 1.2012929613903E-08
        B(20, 3) = -3.61030126779729E-09
        B(21, 3) = 9.12356140081759E-10
        B(22, 3) = -1.36851363400914E-10
        '
        ' Find the parameter from the argument (since rational-function approximations
        ' are used) 425, etc. are breaks of interval
        If Y >= 0.5 Then
            ' For Y ≥ 0.5, column 1 is used with W = 2(1 − Y), and the final value is scaled by W
            ' again.
            n = 1
            W = 1.0 - Y
            W = W + W 'This is used to use the same B values for all functions
        ElseIf Y >= 0.1 Then
            n = 2
            ' This maps 0.1 ≤ Y < 0.5 onto −1 ≤ W < 1. Example: Y = 0.1 gives W = −1 and Y = 0.3
            ' gives W = 0.
            W = 5.0 * Y - 1.5
        Else
            n = 3
            ' Below 0.1 the argument is taken through sqrt(−ln Y) so the small tail stays inside
            ' the fitted range.
            T = Math.Sqrt(-Math.Log(Y))
            W = ZRP425 * T - ZRP925
        End If
        '
        ' Close to zero, use 2-by-2 minimax rational approximation to erfin
        ' Next statement is for roundoff purpose. Since V = 2 - W then W = 2 - V
        V = W + W
        ts = 0.0
        uu = 0.0
        '
        ' Solve N-th degree polynomial using backward recurrence
        For I = 1 To 21
            ' J runs from 22 down to 2, so the recurrence visits coefficients in reverse order.
            J = 22 - I + 1
            Temp2 = uu
            uu = V * uu - ts + B(J, n)
            ts = Temp2
        Next
        '
        Temp2 = W * uu - ts + 0.5 * B(1, n)
        ' Only column 1 needs the extra factor of W.
        If n = 1 Then Temp2 = W * Temp2
        '
        Return Temp2
        Exit Function
        'This point is reached only if an error occurs in the calculations
ErrorHandler:
        Err.Raise(vbObjectError + 1051, "Wearout", "Error calculating inverse ERFC.")
    End Function
    ''' <summary>Calculates the time to failure from a wearout failure distribution.</summary>
    ''' <param name="sMessage">Returns an error message or "".</param>
    ''' <param name="Prob">Probability of obtaining this time.</param>
    ''' <param name="TStart">Sets the condition value.</param>
    ''' <param name="Random">Use a random value for the probability?</param>
    ''' <param name="Conditional">Is the distribution conditioned on a start time 0 or later time?</param>
    ''' <returns>Time to failure.</returns>
    ''' <remarks> Find time, t, at which a conditional wearout failure occurs.  This routine is used in
    ''' generating random samples from the wearout distribution.</remarks>
    Private Function WearoutFailTime(ByRef sMessage As String, ByVal Prob As Single, ByVal TStart As Single, _
                                     ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim T As Double
        On Error GoTo ErrorHandler
        If Not Conditional Then TStart = 0
        If Random Then Prob = RandVal()
        If Not mbHaveWearoutPars Then
            'Need to redetermine wearout distribution parameters
            FindWearoutPars(sMessage)
            If sMessage <> "" Then GoTo ErrorExit
            mbHaveWearoutPars = True
        End If
        WearoutTime(sMessage, TStart, T, Prob)
        If sMessage <> "" Then GoTo ErrorExit
        WearoutFailTime = CSng(T)
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while evaluating the wearout distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while evaluating the wearout distribution."
        sMessage &= vbCrLf & Err.Description
    End Function
    ''' <summary>
    ''' This gives TStart plus an exponential quantile. Prob must be below 1 and parameter 1 must be
    ''' non-zero.
    ''' </summary>
    Public Function ExpFailTime(ByRef TStart As Single, ByRef Prob As Single) As Single
        'Purpose is to find time, t, at which a conditional exponential failure occurs.
        'This routine is used in generating random samples from the exponential
        'failure distributions.
        'TStart          Enter the time, t, at which condition exists; thus t > tstart
        'Prob            Enter the conditional probability
        ExpFailTime = CSng(TStart - Math.Log(1 - Prob) / mfPars(1))
    End Function
    ''' <summary>Returns probability associated with an exponential distribution (range of 0 to 1).</summary>
    ''' <param name="sMessage">Returns "" if routine was successful.</param>
    ''' <param name="XVal">Value of Deviate.</param>
    ''' <param name="MinX">Sets the minimum condition.</param>
    ''' <param name="Conditional">Distribution is conditioned on the MinX.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExponentialProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        On Error GoTo ErrorHandler
        If Conditional Then
            If XVal <= MinX Then Return 0
            ' Also memoryless: only the time past MinX counts.
            ExponentialProb = CSng(1 - Math.Exp(-mfPars(1) * (XVal - MinX)))
        Else
            ExponentialProb = CSng(1 - Math.Exp(-mfPars(1) * XVal))
        End If
        sMessage = "" 'Success
        Exit Function
ErrorHandler:
        sMessage = "Error calculating failure probability for exponential distribution."
    End Function
    ''' <summary>Get probability associated with a deviate from a uniform distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="XVal">Value of deviate</param>
    ''' <param name="MinX">Sets the value to condition on</param>
    ''' <param name="Conditional">Does MinX have a value that should be used in the DistVal calculations?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UniformProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim LHV As Single
        Dim RHV As Single
        On Error GoTo ErrorHandler
        LHV = mfPars(1)
        RHV = mfPars(2)
        If Conditional Then
            ' A MinX inside the range raises the lower bound. A MinX at or below it has no effect.
            If MinX > LHV And MinX < RHV Then
                LHV = MinX
            ElseIf MinX >= RHV Then
                sMessage = "Minimal (conditional) value for uniform distribution is beyond the distribution range."
                GoTo ErrorExit
            End If
        End If
        ' The result is clamped to 0 below the range and 1 above it.
        If XVal >= LHV And XVal <= RHV Then
            UniformProb = (XVal - LHV) / (RHV - LHV)
        ElseIf XVal < LHV Then
            UniformProb = 0
        ElseIf XVal > RHV Then
            UniformProb = 1
        End If
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from the uniform distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from the uniform distribution."
            Exit Function
        End If
    End Function
    ''' <summary>Sample from or calculate a value for a uniform distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" for successful completion.</param>
    ''' <param name="Prob">If Random = True, Prob is generated value.  If Random = False, it is a sampling value.</param>
    ''' <param name="MinX">Conditioning value</param>
    ''' <param name="Random">True if Prob is to be generated.  False if Prob is a sampling value.</param>
    ''' <param name="Conditional">Is there a condition on our interval?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UniformDist( _
                      ByRef sMessage As String, _
                      ByVal Prob As Single, _
                      ByVal MinX As Single, _
                      ByVal Random As Boolean, _
                      ByVal Conditional As Boolean) As Single
        Dim LHV As Single
        Dim RHV As Single
        Dim LocalProb As Single 'Prevents need for Prob to be a variant type
        On Error GoTo ErrorHandler
        ' The bounds are checked here because a zero or negative width would give a degenerate or
        ' reversed sample.
        If mfPars(1) >= mfPars(2) Then
            sMessage = "The minimum value of the uniform distribution must be < the maximum value."
            GoTo ErrorHandler
        End If
        LHV = mfPars(1)
        RHV = mfPars(2)
        If Random Then LocalProb = RandVal() Else LocalProb = Prob
        If Conditional Then
            'Adjust Minimum Value if Condition set
            If MinX >= RHV Then
                sMessage = "The conditioning value must be less than the maximum value of a uniform distribution."
                GoTo ErrorHandler
            End If
            If MinX > LHV Then LHV = MinX
        End If
        ' Example: range 2 to 6, MinX 3, probability 0.5 gives 3 + 0.5 × 3 = 4.5.
        UniformDist = LHV + LocalProb * (RHV - LHV)
        sMessage = "" 'Successful operation
ErrorExit:
        Exit Function
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the UniformDist routine."
        GoTo ErrorExit
        Exit Function
    End Function
    ''' <summary>Sample from or calculate a value for a triangular distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" for successful completion.</param>
    ''' <param name="Prob">If Random = True, Prob is generated value.  If Random = False, it is a sampling value.</param>
    ''' <param name="MinX">Conditioning value.</param>
    ''' <param name="Random">True if Prob is to be generated.  False if Prob is a sampling value.</param>
    ''' <param name="Conditional">Is there a condition on our interval?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TriangularDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                                    ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim LHV As Single, MLE As Single, RHV As Single, Range As Single, PC As Single, Probability As Single
        Dim ULimit As Single, PCLimit As Single, C As Single
        On Error GoTo ErrorHandler
        LHV = mfPars(1)
        MLE = mfPars(2)
        RHV = mfPars(3)
        Range = RHV - LHV
        ' PCLimit is the CDF at the mode, which divides the left and right inverse formulas.
        ' Example: 0, 1, 4 gives PCLimit 0.25.
        PCLimit = (MLE - LHV) / Range
        If Random Then
            Probability = RandVal()
        Else
            Probability = Prob
        End If
        If Conditional Then
            'Determine the area under the triangular distribution for values x < MinX
            ULimit = TriangularArea(sMessage, LHV, MLE, RHV, MinX)
            If sMessage <> "" Then GoTo ErrorExit
            ' The draw is mapped into the CDF above MinX. Example: ULimit 0.25 and probability 0.5
            ' give PC 0.625.
            PC = ULimit + Probability * (1 - ULimit)
            If PC <= PCLimit Then
                TriangularDist = CSng(LHV + Math.Sqrt(PC * Range * (MLE - LHV)))
            Else
                TriangularDist = CSng(RHV - Math.Sqrt((1 - PC) * Range * (RHV - MLE)))
            End If
        Else
            '    Without the condition
            If Probability <= PCLimit Then
                ' Example for 0, 1, 4: probability 0.25 gives 0 + sqrt(0.25 × 4 × 1) = 1, which is
                ' the mode.
                TriangularDist = CSng(LHV + Math.Sqrt(Probability * Range * (MLE - LHV)))
            Else
                TriangularDist = CSng(RHV - Math.Sqrt((1 - Probability) * Range * (RHV - MLE)))
            End If
        End If
        TriangularDist = TriangularDist
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the TriangularDist routine."
        End If
        Exit Function
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the TriangularDist routine."
        sMessage &= vbCrLf & Err.Description
    End Function
    ''' <summary>Sample from or calculate a value for an exponential distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" for successful completion.</param>
    ''' <param name="Prob">If Random = True, Prob is generated value.  If Random = False, it is a sampling value.</param>
    ''' <param name="MinX">Conditioning value</param>
    ''' <param name="Random">True if Prob is to be generated.  False if Prob is a sampling value.</param>
    ''' <param name="Conditional">Is there a condition on our interval?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExponentialDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                                     ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim Transition As Single
        Dim Probability As Single
        On Error GoTo ErrorHandler
        Transition = mfPars(1)
        If Transition < 0 Then
            sMessage = "The failure rate for an exponential distribution must be >= 0."
            GoTo ErrorExit
        End If
        ' A zero rate returns 0 immediately.
        If Transition = 0 Then Exit Function
        If Random Then Probability = RandVal() Else Probability = Prob
        ExponentialDist = CSng(-Math.Log(1 - Probability) / Transition)
        ' By memorylessness, conditioning only shifts the sample by MinX.
        If Conditional Then ExponentialDist = ExponentialDist + MinX
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in ExponentialDist."
        End If
        Exit Function
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in ExponentialDist."
    End Function
    ''' <summary>Return random value.  (Excludes zero to avoid long tail on log plots.)</summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function RandVal() As Single
        Dim GoodValue As Boolean
        ' Values at or below MINRANDVAL and above 0.9999999 are redrawn. This keeps Log(1 − p) and
        ' the inverse normal finite in every sampler.
        Do
            GoodValue = True
            RandVal = Rnd()
            If RandVal <= MINRANDVAL Then GoodValue = False
            If RandVal > 0.9999999 Then GoodValue = False
        Loop Until GoodValue
    End Function
    ''' <summary>Calculate a probability for a normal distribution and a specific deviate.</summary>
    ''' <param name="sMessage">Variable to hold return value.  "" indicates success.</param>
    ''' <param name="XVal">Value of Deviate</param>
    ''' <param name="MinX">Value above which case is conditioned.</param>
    ''' <param name="Conditional">Is our case conditioned?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NormalProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim Mean As Double
        Dim StdDev As Double
        Dim Area As Double
        Dim AreaMin As Double
        On Error GoTo ErrorHandler
        Mean = mfPars(1)
        StdDev = mfPars(2)
        Area = NormalArea(sMessage, XVal, Mean, StdDev)
        If sMessage <> "" Then GoTo ErrorExit
        If Conditional Then
            If XVal <= MinX Then Return 0
            ' Conditioning values beyond mean + 3.1 sd are rejected because the remaining tail is
            ' too small to divide by reliably.
            If MinX > (Mean + 3.1 * StdDev) Then
                sMessage = "The conditioning value is beyond permitted limit (99.9 Percentile) for the normal distribution."
                GoTo ErrorExit
            End If
            AreaMin = NormalArea(sMessage, MinX, Mean, StdDev)
            If sMessage <> "" Then GoTo ErrorExit
            ' This guard stops a zero divisor when the normal area at MinX rounds to 1.
            If AreaMin < 1 Then
                NormalProb = CSng((Area - AreaMin) / (1 - AreaMin))
            Else
                NormalProb = 0
            End If
        Else
            NormalProb = CSng(Area)
        End If
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from the normal distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability from the normal distribution."
        GoTo ErrorExit
    End Function
    ''' <summary>Return a value corresponding to a probability for specific normal distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Prob">Value of probability of obtaining this value.</param>
    ''' <param name="MinX">Value of deviate above which we calculate the value.</param>
    ''' <param name="Random">True if a random value of Prob is to be generated.</param>
    ''' <param name="Conditional">Is the calculation conditional on a minimum value?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NormalDist( _
                    ByRef sMessage As String, _
                    ByVal Prob As Single, _
                    ByVal MinX As Single, _
                    ByVal Random As Boolean, _
                    ByVal Conditional As Boolean) As Single
        Dim Mean As Double
        Dim StdDev As Double
        Dim x As Double
        Dim LocalProb As Double
        Dim AreaMin As Double
        Dim AreaVal As Double
        On Error GoTo ErrorHandler
        Mean = mfPars(1)
        StdDev = mfPars(2)
        'Generate random or use partial random value passed
        If Random Then LocalProb = RandVal() Else LocalProb = Prob
        'The deviate will be obtained from an inverse normal distribution's Y argument
        If Conditional Then
            'conditioning value is the area under the inverse normal curve at the minimum value
            AreaMin = NormalArea(sMessage, MinX, Mean, StdDev)
            If sMessage <> "" Then GoTo ErrorExit
            'area under the curve must add (conditional probability equation)
            AreaVal = AreaMin + LocalProb * (1 - AreaMin)
            ' Example: AreaMin 0.8 and probability 0.5 give AreaVal 0.9, so the sample always lies
            ' above MinX.
            x = StdDev * InvNormal(AreaVal) + Mean
        Else
            'No condition value is applied
            x = StdDev * InvNormal(LocalProb) + Mean
        End If
        NormalDist = CSng(x)
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the NormalDist routine."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the NormalDist routine."
        GoTo ErrorExit
    End Function
    ''' <summary>Calculate a probability from a lognormal distribution given a deviate.</summary>
    ''' <param name="sMessage">Returns status of operation.  "" indicates success.</param>
    ''' <param name="XVal">Deviate value</param>
    ''' <param name="MinX">Cutoff value within which deviate is conditioned.</param>
    ''' <param name="Conditional">Is the calcualtion conditional on a minimum value.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LogNormalProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, _
                                   ByVal Conditional As Boolean) As Single
        Dim MLN As Double
        Dim SLN As Double
        Dim MeanX As Double
        Dim StdDevX As Double
        Dim AreaMin As Double
        Dim AreaVal As Double
        Dim AreaX As Double
        On Error GoTo ErrorHandler
        ' Non-positive deviates are rejected before Math.Log is taken.
        If XVal <= 0 Then
            sMessage = "Deviates for lognormal distributions must be positive."
            GoTo ErrorExit
        End If
        'Note that we can't use sequential deviates in lognormal distributions, so none here
        MeanX = Math.Log(XVal) 'Equivalent to a deviate on a normal distribution
        If Not mbHaveLogNPars Then
            FindLogNPars(sMessage) 'Calculates the two distribution x-parameters
            If sMessage <> "" Then GoTo ErrorExit 'Error in routine (the X-parameters)
            mbHaveLogNPars = True
        End If
        ' Parameters 3 and 4 are only valid after FindLogNPars. Writing parameters 1 or 2 clears
        ' the flag so they are recomputed.
        MLN = mfPars(3) : SLN = mfPars(4)
        'Find the area under the Normal Function at the deviate point
        AreaX = NormalArea(sMessage, MeanX, MLN, SLN)
        If sMessage <> "" Then GoTo ErrorExit
        If Conditional Then
            If XVal <= MinX Then
                LogNormalProb = 0
            ElseIf MinX <= 0 Then
                LogNormalProb = CSng(AreaX)
            Else
                'Cannot have value of meanmin too much below the mean since then some values for
                'x are infinitessimal.  Machine can't distinguish between 0 and nonzero.  Limit meanmin
                'to exp(mln + 5sln) since prob of a value exceeding this is 2.86579E-07.  (Corresponds
                'to a Z-deviate of 5.)
                'Note that this is about the maximum location on a logscale at which we might be interested
                'in calculated probabilities.
                'Since both meanmin and meanx are less than exp(mln+5sln), their corresponding normal
                'deviates are < 5.  Thus, there is no concern about loss of significant digits in either
                'areamin or areax, which have values just a little less than 1 (then prob is inverse
                'of other prob) or about .5 if the normal dev is 0.
                'Normal deviate of 5 corresponds to area of 0.99999907102666.
                MeanX = Math.Log(MinX) 'Equivalent normal deviate
                ' Conditioning points beyond MLN + 5·SLN in log space are rejected so the divisor
                ' stays away from 0.
                If MeanX > (MLN + 5 * SLN) Then
                    sMessage = "The conditioning value is beyond permitted value (99.99997 Percentile) of the lognormal distribution."
                    GoTo ErrorExit
                End If
                'Find the area under the normal curve up to meanmin
                AreaMin = NormalArea(sMessage, MeanX, MLN, SLN)
                If sMessage <> "" Then GoTo ErrorExit
                If AreaMin < 1 Then
                    LogNormalProb = CSng((AreaX - AreaMin) / (1 - AreaMin))
                Else
                    LogNormalProb = 0
                End If
            End If
        Else
            'Not Conditional
            LogNormalProb = CSng(AreaX)
        End If
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from the lognormal distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability from the lognormal distribution."
        GoTo ErrorExit
    End Function
    ''' <summary>Sample a depdendent variable from a lognormal distribution.</summary>
    ''' <param name="sMessage">Returns status of operation.  "" indicates success.</param>
    ''' <param name="Prob">Value of Probability</param>
    ''' <param name="MinX">Cutoff value, sampled values must exceed this value.</param>
    ''' <param name="Random">True if Prob is to be randomly sampled.</param>
    ''' <param name="Conditional">True if sampled value is conditioned on MinX.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LogNormalDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                                   ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim MeanX As Double
        Dim MeanMin As Double
        Dim MLN As Double
        Dim SLN As Double
        Dim Y As Double
        Dim LocalProb As Double
        Dim AreaMin As Double
        Dim AreaVal As Double
        On Error GoTo ErrorHandler
        'Get the distribution parameters
        If Not mbHaveLogNPars Then
            FindLogNPars(sMessage)
            If sMessage <> "" Then GoTo ErrorExit
            mbHaveLogNPars = True
        End If
        MLN = mfPars(3) : SLN = mfPars(4)
        'Generate random or use partial random value passed
        If Random Then LocalProb = RandVal() Else LocalProb = Prob
        'If Conditional, the value is conditioned on meanmin
        If Conditional Then
            If MinX <= 0 Then
                MeanX = SLN * InvNormal(LocalProb) + MLN
            Else
                MeanMin = Math.Log(MinX)
                ' Same limit as in LogNormalProb. It keeps 1 − AreaMin well away from 0.
                If MeanMin > (MLN + 5 * SLN) Then
                    sMessage = "The conditioning value is beyond permitted value (99.99997 Percentile) of the lognormal distribution."
                    GoTo ErrorExit
                End If
                AreaMin = NormalArea(sMessage, MeanMin, MLN, SLN)
                If sMessage <> "" Then GoTo ErrorExit
                'Adjust area for a Prob randomly sampled between meanmin and 1.
                AreaVal = AreaMin + LocalProb * (1 - AreaMin)
                MeanX = SLN * InvNormal(AreaVal) + MLN
            End If
        Else
            'Values are not conditioned on meanmin.
            MeanX = SLN * InvNormal(LocalProb) + MLN
        End If
        ' The normal deviate lives in log space. Exponentiating it makes every sample positive.
        LogNormalDist = CSng(Math.Exp(MeanX))
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the LogNormalDist routine."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the LogNormalDist routine."
        GoTo ErrorExit
    End Function
    ''' <summary>Find parameters for corresponding normal distribution in a lognormal distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success and applies only to failure distributions.</param>
    ''' <remarks>Parameters must be in failure distribution units.  Corresponding to
    '''     seLogNormalMean                =1       Parameters[1] = M = mean of the lognormal distribution
    '''     seLogNormalStdDev              =2       Parameters[2] = S = Standard deviation of the lognormal distribution
    '''    seLogNormalUnderNormalMean     =3       Parameters[3] = MLN = Mean of the underlying normal distribution
    '''    seLogNormalUnderNormalStdDev   =4       Parameters[4] = SLN = Standard deviation of the underlying normal distribution
    ''' </remarks>
    Private Sub FindLogNPars(ByRef sMessage As String)
        'This routine finds remaining lognormal parameters when only two of its four are given.
        'It stores resulting parameters at 3 and 4 on the array.
        Dim Mean As Single
        Dim SDev As Single
        Dim SLN As Single 'The standard deviation of the underlying normal distribution
        Dim MLN As Single
        Dim MeanNorm As Double 'Mean value for the equivalent normal distribution
        Dim VarianceNorm As Double 'Variance for the equivalent normal distribution
        On Error GoTo ErrorHandler
        ' ValidDTPars requires a positive mean and standard deviation, which keeps the logarithms
        ' below finite.
        sMessage = ValidDTPars(mfPars, miDistType)
        If sMessage <> "" Then GoTo ErrorExit 'Error in finding the parameters
        Mean = mfPars(1)
        SDev = mfPars(2)
        ' Example: mean 1 and sd 1 give a variance of ln 2 ≈ 0.693, SLN ≈ 0.833 and MLN ≈ −0.347.
        VarianceNorm = Math.Log(1 + (SDev / Mean) ^ 2)
        SLN = CSng(Math.Sqrt(VarianceNorm))
        MLN = CSng(Math.Log(Mean) - VarianceNorm / 2)
        miNumPars = 4
        ' The array is set to exactly four parameters. mfPars is written directly, so the
        ' lognormal flag is not cleared.
        ReDim Preserve mfPars(miNumPars)
        mfPars(3) = MLN
        mfPars(4) = SLN
        sMessage = ""
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "Error finding remaining parameters for the lognormal distribution."
            Exit Sub
        Else
            Exit Sub
        End If
ErrorHandler:
        sMessage = "Error finding remaining parameters for the lognormal distribution." & vbCrLf
        sMessage &= Err.Description
    End Sub
    ''' <summary>Get probability associated with a deviate from a gamma distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="XVal">Value of deviate</param>
    ''' <param name="MinX">Sets the value to condition on</param>
    ''' <param name="Conditional">Does MinX have a value that should be used in the DistVal calculations?</param>
    ''' <returns></returns>
    ''' <remarks>Uses the sorted gamma deviates as well as the exponenial probability if the gamma distribution is
    ''' also an exponential.</remarks>
    Private Function GammaProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim I As Integer
        Dim Alpha As Double
        Dim Beta As Double
        Dim Y As Double
        Dim BetaMin As Double
        Dim AreaMin As Double
        Dim AreaVal As Double
        On Error GoTo ErrorHandler
        If XVal <= 0 Then
            GammaProb = 0
        Else
            Alpha = mfPars(1)
            Beta = mfPars(2)
            'Check for a special case, that the gamma distribution is an exponential
            If Math.Abs(Alpha - 1) < 0.000001 Then
                ' Parameter 1 is swapped so ExponentialProb reads it as the rate, then restored.
                ' Writing mfPars directly does not reset mbHaveGammaPts.
                Y = mfPars(1)
                mfPars(1) = CSng(Beta)
                GammaProb = ExponentialProb(sMessage, XVal, MinX, Conditional)
                mfPars(1) = CSng(Y)
            Else
                ' The deviate table is built once per parameter set. Any Pars write clears
                ' mbHaveGammaPts and forces a rebuild of NUMGAMMAOBS samples.
                If Not mbHaveGammaPts Then
                    FindGammaPts(Alpha, Beta, sMessage)
                    If sMessage <> "" Then GoTo ErrorExit
                    mbHaveGammaPts = True
                End If
                ' Values above the largest sorted deviate have probability 1.
                If XVal > mdGammaPts(NUMGAMMAOBS) Then
                    Y = 1
                Else
                    ' The probability is the rank of the first deviate at or above XVal divided by
                    ' NUMGAMMAOBS. Example: a first match at index 2500 gives Y = 0.25.
                    For I = 1 To NUMGAMMAOBS
                        If XVal <= mdGammaPts(I) Then
                            Y = CSng(I) / NUMGAMMAOBS
                            Exit For
                        End If
                    Next
                End If
                If Conditional Then
                    If XVal <= MinX Then
                        GammaProb = 0
                    ElseIf MinX <= 0 Then
                        GammaProb = CSng(Y)
                    Else
                        ' If MinX is above every deviate, BetaMin stays at 1 and the result is 1.
                        BetaMin = 1
                        For I = 1 To NUMGAMMAOBS
                            If MinX <= mdGammaPts(I) Then
                                BetaMin = CSng(I) / NUMGAMMAOBS
                                Exit For
                            End If
                        Next
                        ' This renormalises to the part above MinX. Example: BetaMin 0.2 and Y 0.6
                        ' give 0.4 / 0.8 = 0.5.
                        If BetaMin < 1 Then
                            GammaProb = CSng((Y - BetaMin) / (1 - BetaMin))
                        Else
                            GammaProb = 1
                        End If
                    End If
                Else
                    GammaProb = CSng(Y)
                End If
                sMessage = ""
            End If
        End If
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from the gamma distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability from the gamma distribution."
        GoTo ErrorExit
    End Function
    ''' <summary>Sample from or calculate a value for a gamma distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" for successful completion.</param>
    ''' <param name="Prob">If Random = True, Prob is generated value.  If Random = False, it is a sampling value.</param>
    ''' <param name="MinX">Conditioning value</param>
    ''' <param name="Random">True if Prob is to be generated.  False if Prob is a sampling value.</param>
    ''' <param name="Conditional">Is there a condition on our interval?</param>
    ''' <returns></returns>
    ''' <remarks>Selects a value from the sorted array of gamma deviates.</remarks>
    Private Function GammaDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                               ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim CumGamma As Integer 'Index of the gamma deviate corresponding to a probability
        Dim GammaX As Double 'X-Value selected for gamma distribution
        Dim Alpha As Double 'Shape parameter = mfpars(1)
        Dim Beta As Double 'Scale parameter = mfpars(2)
        Dim Y As Double
        Dim XMin As Double
        Dim YMin As Double
        Dim LocalProb As Double
        Dim AreaMin As Double
        Dim AreaVal As Double
        On Error GoTo ErrorHandler
        Alpha = mfPars(1)
        Beta = mfPars(2)
        ' Same exponential shortcut as in GammaProb. The rate passed here is Beta.
        If Math.Abs(Alpha - 1) < 0.000001 Then
            'Gamma distribution is an exponential if for all practical purposes Alpha = 1
            'Set the first parameter so that alpha=1 does not influence the calculation
            Y = mfPars(1)
            ' mfPars is written directly so the cached gamma state is kept. The original value is
            ' restored right after the call.
            mfPars(1) = CSng(Beta)
            GammaDist = ExponentialDist(sMessage, Prob, MinX, Random, Conditional)
            'Restore the original parameter
            mfPars(1) = CSng(Y)
        Else
            'Check for availability of observations for the gamma distribution
            If Not mbHaveGammaPts Then
                FindGammaPts(Alpha, Beta, sMessage)
                If sMessage <> "" Then GoTo ErrorExit
                mbHaveGammaPts = True
            End If
            'The gamma array is an ordered array of deviates resulting from the gamma distribution
            'The deviates are ordered smallest to largest with the larger values at the high probabilities
            'and the smaller deviates at low values
            'For cases of interest, large values are not used (unless the shape parameter is small (gamma near exponential))
            'Expected comparison of the number of cases shown to the number observed is about 30 for p = .001
            'This value increases as p gets small.  Desired accuracy of less than 1% would require
            'the comparison number to be 10000.  (Approximately for NUMGAMMAOBS = 10000.)  The probability
            'associated with this is about .0001, which is less than the probability of interest in LSSRAMS.
            'Thus, the number of gamma observations has been limited to 10k.
            If Random Then LocalProb = RandVal() Else LocalProb = Prob
            ' Prob cannot be 0 here, because DistVal turns Prob ≤ 0 into a random draw. Only
            ' values above 1 need rejecting.
            If LocalProb > 1 Then
                sMessage = "GammaDist Routine: Invalid probability for sampling a gamma distribution."
                GoTo ErrorExit
            End If
            'If Conditional, adjust the starting point of the comparison
            If Conditional Then
                If MinX <= 0 Then
                    ' CInt rounds to the nearest integer, with halves going to even. Example:
                    ' LocalProb 0.25 picks index 2500, while 0.00005 rounds to 0 and is moved up
                    ' to index 1.
                    CumGamma = CInt(LocalProb * NUMGAMMAOBS)
                    If CumGamma <= 0 Then CumGamma = 1
                    XMin = mdGammaPts(CumGamma)
                Else
                    ' YMin becomes the table rank of MinX. If MinX exceeds every deviate, YMin
                    ' stays 0.
                    For CumGamma = 1 To NUMGAMMAOBS
                        If MinX <= mdGammaPts(CumGamma) Then
                            YMin = CSng(CumGamma) / NUMGAMMAOBS
                            Exit For
                        End If
                    Next CumGamma
                    'Find the gamma point that corresponds to a CumGamma that is between MinCumGamma and 1.
                    AreaVal = YMin + LocalProb * (1 - YMin)
                    ' The draw is mapped into the ranks above YMin. Example: YMin 0.3 and
                    ' LocalProb 0.5 give 0.65, which is index 6500.
                    CumGamma = CInt(AreaVal * NUMGAMMAOBS)
                    If CumGamma <= 0 Then CumGamma = 1
                    XMin = mdGammaPts(CumGamma)
                End If
            Else
                ' RandVal keeps LocalProb at or below 0.9999999, so the rounded index never
                ' exceeds NUMGAMMAOBS.
                CumGamma = CInt(LocalProb * NUMGAMMAOBS)
                If CumGamma <= 0 Then CumGamma = 1
                XMin = mdGammaPts(CumGamma)
            End If
            GammaDist = CSng(XMin)
            sMessage = ""
        End If
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the GammaDist routine."
        End If
        Exit Function
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the GammaDist routine."
    End Function
    ''' <summary>Generates random variables corresponding to observations on a gamma distribution</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Alpha">Shape parameter of gamma distribution (parms[1] for seGamma).</param>
    ''' <param name="Beta">Scale parameter for gamma distribution (parms[2] for seGamma).</param>
    ''' <remarks>This routine is based on AS 32 Appl. Statist. (1972) Vol.21, P. 389 with algorithm substitutions as suggested
    ''' by Michael YC Heh (The analysis of empirical distributions, thesis submitted   toUniversity of Missouri, Dept. Math., 1982)
    ''' Probability density functions are:
    ''' Shape alpha > 1                   x^(alpha-1)*exp(-x)/gamma(alpha)
    '''       alpha < 1                   x^(alpha-1)*exp(-x)/gamma(alpha+1) * sum(i=0 to inf | alpha^i/gamma(alpha+i+1)))
    ''' First case is normally computed as p = (i/gamma(a))*integrate(0 to x:t^(a-1)*exp(-t)) which is the incomplete gamma function.
    ''' The expansion 2/gamma(a+1)*integrate(0 to x: exp(-y)<1+y+...+(y^a/a)>) produces the second case using the relationship
    ''' of the gamma function:  gamma(x+1)= x gamma(x).
    ''' Naturally, for alpha >= 1, gamma fct is defined on all real numbers.
    ''' For alpha < 1, gamma(x) = gamma(x+1)/x, so we only need to define the function from positve real numbers to 2..3.
    ''' Use the translation gamma(x) = gamma(x+1)*2/(sqrt(pi)*gamma(x+1/2))
    ''' where gamma(x+1/2) can be computed by algorithm AS 245 Appl. Statist (1989) Vol. 38, P. 517
    ''' AS 32, Appl.Statist. (1970) Vol.19, P.285 and Algorithm AS 91 Appl. Statist. (1976) Vol. 25, P.
    ''' provide routines for finding probabilities based on gamma algorithm.
    ''' </remarks>
    Private Sub FindGammaPts(ByVal Alpha As Double, ByVal Beta As Double, ByRef sMessage As String)
        Dim I As Integer
        Dim XVal As Double
        Dim B As Double
        On Error GoTo ErrorHandler
        'Validate that the alpha and beta parameters are appropriate for random sampling
        sMessage = ValidTTFPars(mfPars, miDistType)
        ' Parameters that fail the time-to-failure checks, such as a shape below 0.05, are
        ' rejected before any sampling.
        If sMessage <> "" Then GoTo ErrorExit
        ' Index 0 is not filled. Values live in 1 to NUMGAMMAOBS.
        ReDim mdGammaPts(NUMGAMMAOBS)
        ' Callers send Alpha near 1 down the exponential path, so Alpha here is never exactly 1.
        ' Each remaining case has its own generator.
        If Alpha < 1 Then
            'Apply Algorithm for best distribution values (best can also be used for Alpha >= 1
            Dim C As Double
            ' C and B are set once per table and passed to GammaBEST for every draw.
            C = 0.07 + 0.75 * Math.Sqrt(1 - Alpha) 'C is a BEST parameter
            B = 1 + Math.Exp(-C) * Alpha / C 'B is a BEST parameter
            For I = 1 To NUMGAMMAOBS
                GammaBEST(Alpha, XVal, C, B)
                ' The generators produce unit-scale deviates. Dividing by Beta treats Beta as a
                ' rate, which is consistent with the Alpha / Beta mean in MeanValue.
                mdGammaPts(I) = XVal / Beta
            Next I
        ElseIf Alpha > 1 Then
            'Apply Algorithm to populate array
            For I = 1 To NUMGAMMAOBS
                ' GammaMINH sets up its static state when the index is 1, so the loop has to start
                ' at 1.
                GammaMINH(Alpha, I, XVal)
                mdGammaPts(I) = XVal / Beta
            Next
        End If
        ' Only elements 1 to NUMGAMMAOBS are sorted, which leaves index 0 out. GammaProb and
        ' GammaDist rely on ascending order.
        Array.Sort(mdGammaPts, 1, NUMGAMMAOBS)
        sMessage = ""
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "Error finding deviates for the gamma distribution."
            Exit Sub
        Else
            Exit Sub
        End If
ErrorHandler:
        sMessage = "Error finding deviates for the gamma distribution." & vbCrLf
        sMessage &= Err.Description
    End Sub
    ''' <summary>Algorithm for best distribution values if shape parameter < 1.</summary>
    ''' <param name="Alpha">Shape parameter given deviates of gamma distribution.</param>
    ''' <param name="X">Finds deviate of gamma distribution.</param>
    ''' <param name="B">Beta parameter (includes Alpha)</param>
    ''' <remarks>Algorithm R27, Appl.Statist. (1979) Vol 28, P. 182.</remarks>
    Private Sub GammaBEST(ByRef Alpha As Double, ByRef X As Double, ByRef Z As Double, ByRef B As Double)
        Dim P As Double, W As Double, V As Double
        Try
            ' This is a rejection loop. It repeats until a candidate passes one of the acceptance
            ' tests, and each pass consumes Rnd values.
            Do
                ' Rnd is the shared VB generator, so building the gamma table moves the sequence
                ' that later RandVal calls see.
                P = B * Rnd()
                ' P ≤ 1 takes a candidate from the power-law part near zero. Larger P takes one
                ' from the exponential tail.
                If P <= 1 Then
                    X = Z * P ^ (1 / Alpha)
                    W = Rnd()
                    If W <= (2 - X) / (2 + X) Then Exit Do
                    If W <= Math.Exp(-X) Then Exit Do
                Else
                    ' Only positive V can be logged. Otherwise the loop draws again.
                    V = Z * (B - P) / Alpha
                    If V > 0 Then
                        X = -Math.Log(V)
                        W = X / Z
                        Dim temp As Single = Rnd()
                        If temp * (Alpha + W - Alpha * W) < 1 Then Exit Do
                        If temp <= W ^ (Alpha - 1) Then Exit Do
                    End If
                End If
            Loop Until False
        Catch ex As Exception
            Throw New Exception("An error occurred in GammaBEST routine.", ex)
        End Try
    End Sub
    ''' <summary>Gets shape parameter (Alpha) from gamma. Variable Index identifies the observation.
    ''' Shape parameter of Alpha from gamma.  Index observation.  Algorithm modified to oder array</summary>
    ''' <param name="Alpha">Shape parameter of gamma distribution.</param>
    ''' <param name="Ndx">Index value, observation identifier associated with gamma distribution.</param>
    ''' <param name="X">Value of deviate.</param>
    ''' <remarks>'Algorithm AS 245, Appl.Statist (1989) Vol.38, P.529</remarks>
    Private Sub GammaMINH(ByRef Alpha As Double, ByRef Ndx As Integer, ByRef X As Double)
        ' Static locals keep the envelope between calls. They are recomputed only when Ndx is 1,
        ' so a new Alpha requires a fresh pass starting at 1.
        Static Mode As Double, RootMode As Double, LeftWidth As Double, LeftEnd As Double, LeftMid As Double
        Static RightMid As Double, RightEnd As Double, LeftSlope As Double, RightSlope As Double
        Static LeftEndHeight As Double, LeftMidHeight As Double, RightMidHeight As Double, RightEndHeight As Double
        Static RightArea As Double, CentralArea As Double, RightTailArea As Double, TotalArea As Double
        Static AreaPoint As Double, Height As Double, Reflected As Double
        Try
            ' The envelope depends only on Alpha, so it is built once per table.
            If Ndx = 1 Then
                'First Call
                Mode = Alpha - 1
                ' Mode = Alpha − 1 is positive because this routine is only used for Alpha > 1.
                RootMode = Math.Sqrt(Mode)
                ' For Alpha ≤ 2 the left region starts at zero with a flat edge. Above 2 it is
                ' placed one width further left, with its own slope and height.
                If Alpha <= 2 Then
                    LeftWidth = Mode / 2
                    LeftEnd = 0
                    LeftMid = LeftWidth
                    LeftSlope = -1
                    LeftEndHeight = 0
                Else
                    'for alpha > 2
                    LeftWidth = RootMode - 0.5
                    LeftMid = Mode - LeftWidth
                    LeftEnd = LeftMid - LeftWidth
                    LeftSlope = 1 - Mode / LeftEnd
                    LeftEndHeight = Math.Exp(Mode * Math.Log(LeftEnd / Mode) + 2 * LeftWidth)
                End If
                'for all alpha
                LeftMidHeight = Math.Exp(Mode * Math.Log(LeftMid / Mode) + LeftWidth)
                RightMid = Mode + RootMode
                RightEnd = RightMid + RootMode
                RightSlope = 1 - Mode / RightEnd
                RightMidHeight = Math.Exp(Mode * Math.Log(RightMid / Mode) - RootMode)
                RightEndHeight = Math.Exp(Mode * Math.Log(RightEnd / Mode) - 2 * RootMode)
                'Define area
                RightArea = 2 * RightMidHeight * RootMode
                ' The cumulative areas split one uniform draw over TotalArea into right centre,
                ' left centre, right tail and left tail, tested in that order.
                CentralArea = 2 * LeftMidHeight * LeftWidth + RightArea
                RightTailArea = RightEndHeight / RightSlope + CentralArea
                TotalArea = -LeftEndHeight / LeftSlope + RightTailArea
            End If
            'Generate random variate
            Do
                ' Each pass draws a point under the envelope. Exit Sub is the only way out, with X
                ' holding the accepted deviate.
                AreaPoint = Rnd() * TotalArea
                If AreaPoint <= RightArea Then
                    Height = AreaPoint / RootMode - RightMidHeight
                    If Height <= 0 Then
                        X = Mode + AreaPoint / RightMidHeight
                        Exit Sub 'Left tail (leftmost square)
                    ElseIf Height <= RightEndHeight Then
                        X = RightMid + Height * RootMode / RightEndHeight
                        Exit Sub 'Central region (middle square)
                    Else
                        X = RightMid + Rnd() * RootMode
                        Reflected = 2 * RightMid - X 'Reflect right-most triangle and test.
                        If Height >= RightMidHeight + (RightMidHeight - 1) / (RightMid - Mode) * (X - RightMid) Then
                            X = Reflected
                            Exit Sub
                        ElseIf Height <= (Mode / RightMid - 1) * RightMidHeight * (X - RightMid) + RightMidHeight Then
                            Exit Sub
                        ElseIf Height < 2 * RightMidHeight - 1 Then
                            If Not (Height <= 0 Or X <= 0) Then
                                If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                    Exit Sub 'Accept right-most triangle if inside the gamma function.
                                End If
                            End If
                        ElseIf Reflected <= 0 Then
                        ElseIf Height < 2 * RightMidHeight - Math.Exp(Mode * Math.Log(Reflected / Mode) + Mode - Reflected) Then
                            If Not (Height <= 0 Or X <= 0) Then
                                If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                    Exit Sub 'Accept Right-most triangle if inside the gamma function.
                                End If
                            End If
                        Else
                            X = Reflected
                            Exit Sub
                        End If 'Choose which triangle to examine with reflected point in and test for acceptance within gamma.
                    End If
                ElseIf AreaPoint <= CentralArea Then
                    Height = (AreaPoint - RightArea) / LeftWidth - LeftMidHeight
                    'Left -- inner, right-hand triangle
                    If Height <= 0 Then
                        'Evaluate left-hand triangle
                        X = Mode - (AreaPoint - RightArea) / LeftMidHeight
                        Exit Sub
                    ElseIf Height <= LeftEndHeight Then
                        'Evaluate left-center rectangle
                        X = LeftEnd + Height * LeftWidth / LeftEndHeight
                        Exit Sub
                    Else
                        'Locate point on right-hand triangle and reflect right-hand triangle
                        X = LeftEnd + Rnd() * LeftWidth
                        Reflected = 2 * LeftMid - X
                        If Height >= LeftMidHeight + (LeftMidHeight - 1) / (LeftMid - Mode) * (X - LeftMid) Then
                            'Accept Reflected point
                            X = Reflected
                            Exit Sub
                        ElseIf Height <= LeftMidHeight * (X - LeftEnd) / LeftWidth Then
                            'Accept point in right-hand triangle
                            Exit Sub
                        ElseIf Height < 2 * LeftMidHeight - 1 Then
                            'Accept point in right-hand triangle?
                            If Not (Height <= 0 Or X <= 0) Then
                                If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                    Exit Sub 'Accept point if inside the gamma function.
                                End If
                            End If
                        ElseIf Reflected <= 0 Then
                        ElseIf Height < 2 * LeftMidHeight - Math.Exp(Mode * Math.Log(Reflected / Mode) + Mode - Reflected) Then
                            'Accept point in right-hand triangle?
                            If Not (Height <= 0 Or X <= 0) Then
                                If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                    Exit Sub 'Accept point if inside the gamma function.
                                End If
                            End If
                        Else
                            'Accept reflected point
                            X = Reflected
                            Exit Sub
                        End If
                    End If
                Else
                    'Generate very-low probability points on the right with exponential tail.
                    Height = Rnd()
                    ' Beyond the central areas the draw is mapped onto an exponential tail.
                    ' AreaPoint is rescaled into (0, 1] before use.
                    If AreaPoint <= RightTailArea Then
                        AreaPoint = (RightTailArea - AreaPoint) / (RightTailArea - CentralArea)
                        If AreaPoint > 0 Then
                            'First, work on transition triangles
                            X = RightEnd - Math.Log(AreaPoint) / RightSlope
                            If Height < (RightSlope * (RightEnd - X) + 1) / AreaPoint Then
                                Exit Sub
                            End If
                            Height = Height * RightEndHeight * AreaPoint
                            If Not (Height <= 0 Or X <= 0) Then
                                'Accept point if inside the gamma function.
                                If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                    Exit Sub
                                End If
                            End If
                        End If
                    Else
                        'Generate very low-probability points on the left with exponential tail
                        AreaPoint = (TotalArea - AreaPoint) / (TotalArea - RightTailArea)
                        ' Left tail. A candidate at or below zero is discarded and the loop draws
                        ' again.
                        If AreaPoint > 0 Then
                            'First, work on transition triangles
                            X = LeftEnd - Math.Log(AreaPoint) / LeftSlope
                            If X > 0 Then
                                'Second, repeat for transition triangles on left.
                                If Height < (LeftSlope * (LeftEnd - X) + 1) / AreaPoint Then
                                    Exit Sub
                                End If
                                If AreaPoint > 0 Then
                                    'First, work on transition triangles
                                    X = LeftEnd - Math.Log(AreaPoint) / LeftSlope
                                    If X > 0 Then
                                        'Second, repeat for transition triangles on left.
                                        If Height < (LeftSlope * (LeftEnd - X) + 1) / AreaPoint Then
                                            Exit Sub
                                        End If
                                        Height = Height * LeftEndHeight * AreaPoint
                                        If Not (Height <= 0 Or X <= 0) Then
                                            'Accept points in left -- inner rectangle if inside the gamma function.
                                            If Math.Log(Height) <= (Mode * Math.Log(X / Mode) + Mode - X) Then
                                                Exit Sub 'Accept point if inside the gamma function.
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If 'Choose right or left low-probability point.
            Loop Until False
        Catch ex As Exception
            Throw New Exception("An error occurred in GammaMINH.", ex)
        End Try
    End Sub
    ''' <summary>Return the area under the triangular function from the minimum value to the given point.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Min">Minimum value of triangular distribution.</param>
    ''' <param name="Best">Most likely value of triangular distribution.</param>
    ''' <param name="Max">Maximum value of triangular distribution.</param>
    ''' <param name="x">Value of the deviate.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TriangularArea(ByRef sMessage As String, ByVal Min As Single, ByVal Best As Single, ByVal Max As Single, _
                                    ByVal x As Single) As Single
        Dim P As Single
        On Error GoTo ErrorHandler
        If Max - Min <= 0 Then
            sMessage = "The maximum value must be > the minimum value for a triangular distribution."
            GoTo ErrorExit
        End If
        If Best - Min <= 0 Then
            sMessage = "The best estimate value must be > the minimum value for a triangular distribution."
            GoTo ErrorExit
        End If
        If Max - Best <= 0 Then
            sMessage = "The maximum value must be > the best estimate value for a triangular distribution."
            GoTo ErrorExit
        End If
        ' 2 / (Max − Min) is the peak height, which makes the total area 1.
        P = 2 / (Max - Min)       'Height of the triangle
        Select Case x
            Case Is < Min
                'Below the support of the triangular distribution
                TriangularArea = 0
            ' The ranges overlap at Best, and the first matching Case wins. Both formulas give
            ' (Best − Min) / (Max − Min) there.
            Case Min To Best
                TriangularArea = P * (x - Min) * (x - Min) / (2 * (Best - Min))
            Case Best To Max
                TriangularArea = 1 - P * (Max - x) * (Max - x) / (2 * (Max - Best))
            Case Is > Max
                'Beyond the top of the distribution
                TriangularArea = 1
        End Select
        sMessage = "" 'Successful operation
ErrorExit:
        Exit Function 'Prevents intentional error from running as an error
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the TriangularArea routine."
        GoTo ErrorExit
    End Function
    ''' <summary>Calculate a probability from a triangular distribution for a deviate (range of 0 to 1).</summary>
    ''' <param name="sMessage">Returns "" if routine was successful.</param>
    ''' <param name="XVal">Deviate value</param>
    ''' <param name="MinX">Minimum value, distribution is conditioned on it.</param>
    ''' <param name="Conditional">Is the distribution a conditional one?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TriangularProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim Minimum As Single, Bestest As Single, Maximum As Single
        On Error GoTo ErrorHandler
        Minimum = mfPars(1)
        Bestest = mfPars(2)
        Maximum = mfPars(3)
        If Conditional Then
            'Return conditional probability
            If XVal < MinX Then
                Return 0
            End If
            If MinX > Maximum Then
                sMessage = "Conditioning value is greater than the maximum value of the triangular distribution."
                GoTo ErrorExit
            End If
            ' The area above MinX is renormalised. The divisor is zero when MinX is at Maximum.
            TriangularProb = (TriangularArea(sMessage, Minimum, Bestest, Maximum, XVal) - TriangularArea(sMessage, Minimum, Bestest, Maximum, MinX)) _
                / (1 - TriangularArea(sMessage, Minimum, Bestest, Maximum, MinX))
        Else
            'Return unconditional probability
            TriangularProb = TriangularArea(sMessage, Minimum, Bestest, Maximum, XVal)
        End If
        If sMessage <> "" Then GoTo ErrorExit
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from a triangular distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability from a triangular distribution."
        GoTo ErrorExit
    End Function
    ''' <summary>Sample a deviate from a weibull distribution</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Prob">Value of Probability of being in this interval (0 <= prob <= 1).</param>
    ''' <param name="MinX">Minimum value for pdf</param>
    ''' <param name="Random">Do we need to find a random number for this distribution?</param>
    ''' <param name="Conditional">Is a condition value of MinX established?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WeibullDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                                 ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        Dim LocalProb As Single
        Dim X As Single
        Dim Beta As Single
        Dim Alpha As Single
        Dim Theta As Single
        On Error GoTo ErrorHandler
        If Random Then LocalProb = RandVal() Else LocalProb = Prob
        Beta = mfPars(1)
        Alpha = mfPars(2)
        Theta = mfPars(3)
        Dim AreaMin As Single
        Dim AreaVal As Single
        If Conditional Then
            AreaMin = WeibullArea(sMessage, MinX, Beta, Alpha, Theta)
            If sMessage <> "" Then GoTo ErrorExit
            ' The draw is mapped into the Weibull CDF above MinX, the same way as for the normal.
            AreaVal = AreaMin + LocalProb * (1 - AreaMin)
            X = InvWeibull(sMessage, AreaVal, Beta, Alpha, Theta)
            WeibullDist = X
        Else
            X = InvWeibull(sMessage, LocalProb, Beta, Alpha, Theta)
            WeibullDist = X
        End If
        If sMessage <> "" Then GoTo ErrorExit
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the WeibullDist routine."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the WeibullDist routine."
        sMessage &= vbCrLf & Err.Description
        GoTo ErrorExit
    End Function
    ''' <summary>Find the area under the Weibull at XVal for a Weibull distribution.</summary>
    ''' <param name="sMessage">Returns status of operation if calculation fails.  Returns "" on success.</param>
    ''' <param name="x">Deviate for which area is calculated.</param>
    ''' <param name="Beta">Shape parameter of Weibull.</param>
    ''' <param name="Alpha">Scale parameter of Weibull.</param>
    ''' <param name="Theta">Location parameter of Weibull.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WeibullArea(ByRef sMessage As String, ByVal x As Single, ByVal Beta As Single, ByVal Alpha As Single, _
                                 ByVal Theta As Single) As Single
        On Error GoTo ErrorHandler
        'Calculate area under Weibull function for a deviate x
        If x > Theta Then
            ' At or below the location Theta the area is 0.
            WeibullArea = CSng(1 - Math.Exp(-((x - Theta) / Alpha) ^ Beta))
        Else
            WeibullArea = 0
        End If
        sMessage = ""
        Exit Function
        'Catch any numerical error
ErrorHandler:
        sMessage = "Cannot calculate area under Weibull."
        Exit Function
    End Function
    ''' <summary>Inverse cumulative distribution function sois the deviate from the distribution.</summary>
    ''' <param name="sMessage">Returns status of function.  Set only on failure.</param>
    ''' <param name="Prob">Probability from which deviate is obtained.</param>
    ''' <param name="Beta">Shape parameter of Weibull.</param>
    ''' <param name="Alpha">Scale parameter of Weibull.</param>
    ''' <param name="Theta">Location parameter of Weibull.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InvWeibull(ByRef sMessage As String, ByVal Prob As Single, ByVal Beta As Single, _
                                ByVal Alpha As Single, ByVal Theta As Single) As Single
        On Error GoTo ErrorHandler
        ' Example: Beta 2, Alpha 10, Theta 5 and −ln(1 − p) = 1 (p ≈ 0.632) give 10 × 1 + 5 = 15.
        InvWeibull = CSng(Alpha * ((-Math.Log(1 - Prob)) ^ (1 / Beta)) + Theta)
        Exit Function
ErrorHandler:
        sMessage = "Cannot calculate Weibull value."
    End Function
    ''' <summary>Calculate the probability of the deviate from a weibull distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="XVal">Deviate.</param>
    ''' <param name="MinX">Sets the value to conditions on</param>
    ''' <param name="Conditional">True if MinX has value that is to be used to condition the calculation.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WeibullProb(ByRef sMessage As String, ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim Beta As Single
        Dim Alpha As Single
        Dim Theta As Single
        Dim AreaVal As Single
        Dim AreaMin As Single
        On Error GoTo ErrorHandler
        Beta = mfPars(1)
        Alpha = mfPars(2)
        Theta = mfPars(3)
        AreaVal = WeibullArea(sMessage, XVal, Beta, Alpha, Theta)
        If sMessage <> "" Then GoTo ErrorExit
        If Conditional Then
            'Then the area must be adjusted for the minimum value
            If XVal <= MinX Then
                Return 0
            End If
            AreaMin = WeibullArea(sMessage, MinX, Beta, Alpha, Theta)
            If sMessage <> "" Then GoTo ErrorExit
            ' Guard for MinX so far out that its area rounds to 1.
            If AreaMin < 1 Then
                WeibullProb = (AreaVal - AreaMin) / (1 - AreaMin)
            Else
                WeibullProb = 0
            End If
        Else
            'No condition applied
            WeibullProb = AreaVal
        End If
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability from a Weibull distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability from a Weibull distribution."
        GoTo ErrorExit
    End Function
    ''' <summary>Simulate a fixed distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Prob">Probability value for distribution.</param>
    ''' <param name="MinX">Sets the value to condition on</param>
    ''' <param name="Random">Indicates whether a probability is to be randomly generated prior to sampling.</param>
    ''' <param name="Conditional">Does MinX have a value that is to be used to condition the sample?</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FixedDist(ByRef sMessage As String, ByVal Prob As Single, ByVal MinX As Single, _
                               ByVal Random As Boolean, ByVal Conditional As Boolean) As Single
        On Error GoTo ErrorHandler
        If Conditional Then
            ' A MinX equal to the fixed value is allowed. Anything larger has no possible sample.
            If MinX > Pars(1) Then
                sMessage = "The minimum value (condition) is greater than the fixed value for the distribution."
                GoTo ErrorExit
            End If
        End If
        FixedDist = Pars(1)
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the fixed distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the fixed distribution."
        sMessage &= vbCrLf & Err.Description
        GoTo ErrorExit
    End Function
    ''' <summary>Find the probability that a piecewise exponential distribution value is greater
    ''' than some specified value.</summary>
    ''' <param name="XVal">Desired end point value of piecewise distribution.</param>
    ''' <param name="MinX">Start point for piecewise distribution.</param>
    ''' <param name="Conditional">Is the distribution conditional?</param>
    ''' <returns>Probability that the distribution is between the start and end T values
    ''' whether the end T value is greater than or equal to the failure rate T value
    ''' or less than it.</returns>
    ''' <remarks> Called by system reliability subroutines only for the purpose of calculating
    ''' the probability used to define the time for failure.  Assume value of Prob
    ''' is a uniform random variable.</remarks>
    Private Function PieceWiseExponentialProb(ByVal XVal As Single, ByVal MinX As Single, ByVal Conditional As Boolean) As Single
        Dim StartInterval As Integer
        Dim EndInterval As Integer
        Dim I As Integer, J As Integer
        Dim StartPt As Single
        Dim IntervalStart As Single
        Dim EndPt As Single
        Dim CummProb As Single
        Dim Contribution As Single
        Dim S As String
        On Error GoTo ErrorHandler
        If Conditional Then
            StartPt = MinX
        Else
            StartPt = 0
        End If
        EndPt = XVal
        ' An empty or reversed interval has probability 0.
        If EndPt <= StartPt Then Return 0
        'Determine the interval in which the start and end pts occur
        For I = 0 To miNumFR - 1 'mfT values start at 0 and extend to number of failure rates or failure processes
            ' Interval numbers are 1-based and rely on mfT being ascending from mfT(0) = 0.
            If StartPt >= mfT(I) And StartPt < mfT(I + 1) Then StartInterval = I + 1
            If EndPt >= mfT(I) And EndPt < mfT(I + 1) Then
                EndInterval = I + 1
                Exit For
            End If
        Next I
        ' When both points share an interval, a single exponential with that rate applies.
        If EndInterval = StartInterval Then
            'if in the same interval, calculate the rest of the problem right here
            Return CSng(1 - Math.Exp(-mfFR(EndInterval) * (EndPt - StartPt)))
        End If
        'If you get here, the value of endpt and startpt are not in the same interval
        CummProb = CSng(1 - Math.Exp(-mfFR(StartInterval) * (mfT(StartInterval) - StartPt)))
        For J = StartInterval To EndInterval - 1
            Contribution = 1
            For I = StartInterval To J
                If I = StartInterval Then
                    IntervalStart = StartPt
                Else
                    IntervalStart = mfT(I - 1)
                End If
                If I < J Then
                    Contribution = CSng(Contribution * Math.Exp(-mfFR(I) * (mfT(I) - IntervalStart)))
                Else
                    Contribution = CSng(Contribution * Math.Exp(-mfFR(I) * (mfT(I) - IntervalStart)) _
                           * (1 - Math.Exp(-mfFR(I + 1) * (mfT(I + 1) - mfT(I)))))
                End If
            Next
            If Not J >= EndInterval - 1 Then CummProb = CummProb + Contribution
        Next
        'Handle the endInterval
        Contribution = 1
        For I = StartInterval To EndInterval
            If I = StartInterval Then
                IntervalStart = StartPt
            Else
                IntervalStart = mfT(I - 1)
            End If
            If I < EndInterval Then
                Contribution = Contribution * Math.Exp(-mfFR(I) * (mfT(I) - mfT(I - 1)))
            Else
                Contribution = CSng(Contribution * (1 - Math.Exp(-mfFR(I) * (EndPt - mfT(I - 1)))))
            End If
        Next
        CummProb = CummProb + Contribution
        PieceWiseExponentialProb = CummProb
ErrorExit:
        Exit Function
ErrorHandler:
        Dim Num As Integer = Err.Number
        S = "An error occurred in PiecewiseExponentialProb." & vbCrLf
        S = S & Err.Description
        MsgBox(S, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Piecewise Exponential Probability")
        GoTo ErrorExit
    End Function
    ''' <summary>Sample a piecewise exponential distribution to obtain a random probability value.</summary>
    ''' <param name="Prob">How do we use Prob?  There is a mis-match here w/ rest of program!</param>
    ''' <param name="MinX">Conditioning value</param>
    ''' <param name="Random">True if Prob is to be randomly generated.  False if Prob is a sampling interval</param>
    ''' <param name="Conditional">True if sampling interval is conditioned on MinX</param>
    ''' <remarks></remarks>
    Public Sub PieceWiseExponentialDist(ByVal Prob As Single, ByVal MinX As Single, ByVal Random As Boolean, ByVal Conditional As Boolean)
        Dim LocalProb As Single
        If Random Then LocalProb = RandVal() Else LocalProb = Prob
    End Sub
    ''' <summary>Find the remaining wearout parameters (T2, Lambda, A, burn-in slope and intercept) that join the
    ''' burn-in, useful life and normal parts of the wearout curve.</summary>
    ''' <remarks>Wearout curve is defined by:
    '''     seWearoutMean                  =1       Parameters[1] = m = the mean value (may be type 0, i.e. 0)
    '''     seWearoutStdDev                =2       Parameters[2] = s = the standard deviation
    '''     seWearoutRandomFrac            =3       Parameters[3] = C = the fraction of random or "useful life" failures (may be zero)
    '''     seWearoutBurnInFrac            =4       Parameters[4] = D = the fraction of burn-in failures
    '''     seWearoutBurnInDuration        =5       Parameters[5] = F = the duration of the burn-in phase in years
    ''' </remarks>
    Private Sub FindWearoutPars(ByRef sMessage As String)
        On Error GoTo ErrorHandler
        ' CheckWearoutParameters runs before any parameter is read. On a rule failure the derived
        ' values are never written.
        CheckWearoutParameters(sMessage)
        If sMessage <> "" Then GoTo ErrorExit
        Dim NewDiff As Double       'Difference between the normal and exponential densities at T2
        Dim OldDiff As Double = 0   'Difference from the previous iteration
        Dim Lambda As Double        'Failure rate of the random failure phase
        Dim StepSize As Double      'Step used to adjust Lambda
        Dim T2 As Double            'End of the random failure phase
        Dim A As Double             'Normalization of the normal wearout phase
        ' Parameters 1 to 5 are the inputs read here. Parameters 6 to 10 (T2, Lambda, A, slope,
        ' intercept) are written by this routine.
        Dim BurnDuration As Double = mfPars(5)
        Dim BurnFrac As Double = mfPars(4)
        Dim RandomFrac As Double = mfPars(3)
        Dim Mean As Double = mfPars(1)
        Dim StdDev As Double = mfPars(2)
        Dim NormFactor As Double = StdDev * 2.506628274631
        Dim Z As Double
        Dim Count As Integer = 0
        ' The Lambda search runs only when a random-failure phase exists.
        If RandomFrac > 0 Then
            ' The starting guess for T2 is the normal quantile at the combined burn-in and random
            ' fraction.
            Z = InvNormal(BurnFrac + RandomFrac)
            T2 = Z * StdDev + Mean
            ' T2 is pushed past the burn-in end so that the divisor below stays positive. Example:
            ' BurnDuration 2 and a computed T2 of 1.5 give T2 = 3.
            If T2 <= BurnDuration Then T2 = 1.5 * BurnDuration
            ' The initial Lambda spreads the random fraction evenly over the random phase.
            ' Example: RandomFrac 0.2 and T2 − BurnDuration = 2 give Lambda 0.1 and a first step
            ' of 0.01.
            Lambda = RandomFrac / (T2 - BurnDuration)
            StepSize = 0.1 * Lambda
            T2 = CalT2(Lambda)
            A = CalA(sMessage, T2)
            If sMessage <> "" Then GoTo ErrorExit
            ' The first term is the normal wearout part scaled by A at T2. The second is the
            ' exponential density Lambda·exp(−Lambda·T2). Their difference is driven to zero so
            ' the failure density is continuous at T2.
            OldDiff = A * Math.Exp(-(T2 - Mean) ^ 2 / (2 * StdDev ^ 2)) / NormFactor - Lambda * Math.Exp(-Lambda * T2)
            Lambda = Lambda - StepSize
            ' The loop stops once |NewDiff| < EPS. After MAXITERATIONS passes it gives up with an
            ' error message.
            Do
                T2 = CalT2(Lambda)
                A = CalA(sMessage, T2)
                If sMessage <> "" Then GoTo ErrorExit
                NewDiff = A * Math.Exp(-(T2 - Mean) ^ 2 / (2 * StdDev ^ 2)) / NormFactor - Lambda * Math.Exp(-Lambda * T2)
                ' A sign change means the root was stepped over, so the step is halved. This is a
                ' bisection-like search on Lambda.
                If OldDiff * NewDiff < 0 Then StepSize = StepSize / 2
                ' Capping the step at 10% of the current Lambda keeps Lambda above 0.9 times its
                ' value after each move, so it never goes negative.
                If StepSize > 0.1 * Lambda Then StepSize = 0.1 * Lambda
                ' A negative difference lowers Lambda, a positive one raises it. T2 and A are
                ' recomputed from the new Lambda on every pass.
                If NewDiff < 0 Then
                    Lambda = Lambda - StepSize
                Else
                    Lambda = Lambda + StepSize
                End If
                OldDiff = NewDiff
                Count = Count + 1
                If Count > MAXITERATIONS Then
                    sMessage = "Unable to find a suitable failure rate for the random failure portion of the wearout distribution."
                    sMessage &= "Check the values for burn-in fraction and duration and the random failure fraction."
                    GoTo ErrorExit
                End If
            Loop Until Math.Abs(NewDiff) < EPS
            ' Pars writes clear mbHaveWearoutPars, so the callers set that flag only after
            ' FindWearoutPars returns. If they set it earlier, every call would recompute these
            ' values.
            Pars(8) = CSng(A)
            Pars(6) = CSng(T2)
            Pars(7) = CSng(Lambda)
            ' T2 must come after the burn-in period, or the random phase would have zero or
            ' negative length.
            If T2 <= BurnDuration Then
                sMessage = "The random failure period is ending before the end of the burn-in period for the wearout distribution  "
                sMessage &= "Check the distribution parameters."
                GoTo ErrorExit
            End If
            If BurnFrac > 0 Then
                ' This slope makes the linear burn-in hazard Pars(10) + Pars(9)·t add up to a
                ' cumulative hazard of −ln(1 − BurnFrac) by t = BurnDuration. Survival at the end
                ' of burn-in is then exactly 1 − BurnFrac.
                Pars(9) = CSng(2 * (Math.Log(1 - BurnFrac) + Lambda * BurnDuration) / (BurnDuration * BurnDuration))
                ' This intercept makes the burn-in hazard equal Lambda at t = BurnDuration, so the
                ' failure rate has no jump where the random phase starts. Example: Lambda 0.1,
                ' BurnDuration 1, slope −0.2 gives an intercept of 0.3.
                Pars(10) = CSng(Lambda - BurnDuration * Pars(9))
                ' A positive slope means the hazard rises during burn-in. That case is rejected.
                If Pars(9) > 0 Then
                    sMessage = "The failure rate is increasing during the burn-in period"
                    sMessage &= "Check the distribution parameters."
                    GoTo ErrorExit
                End If
                ' A negative intercept would make the hazard negative near t = 0, and the burn-in
                ' CDF would then fall below zero.
                If Pars(10) < 0 Then
                    sMessage = "The wearout distribution may generate some negative probabilities during the burn-in period"
                    sMessage &= "Check the distribution parameters."
                    GoTo ErrorExit
                End If
            Else
                ' With no burn-in fraction, the burn-in parameters are zeroed so that
                ' CalWearoutProb and CalWearoutTime start directly in the random phase.
                Pars(9) = 0
                Pars(10) = 0
                Pars(5) = 0
                Pars(4) = 0
            End If
        Else
            ' With no random fraction, A is 1, T2 is 0 and all phase parameters are zeroed.
            ' CalWearoutProb then falls through to the pure normal branch for T > 0.
            Pars(8) = 1
            Pars(6) = 0
            Pars(7) = 0
            Pars(5) = 0
            Pars(4) = 0
            Pars(3) = 0
            Pars(9) = 0
            Pars(10) = 0
        End If
        sMessage = ""
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "Error finding remaining parameters for the wearout distribution."
            Exit Sub
        Else
            Exit Sub
        End If
ErrorHandler:
        sMessage = "Error finding remaining parameters for the wearout distribution." & vbCrLf
        sMessage &= Err.Description
    End Sub
    ''' <summary>Calculate T2, the end of the random failure part of the wearout model, for a given Lambda.</summary>
    ''' <param name="Lambda">Failure rate of the random failure phase.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalT2(ByRef Lambda As Double) As Double
        Dim BurnDuration As Double
        Dim RandFail As Double
        Dim X As Double
        BurnDuration = mfPars(5)    'End of the burn-in phase
        RandFail = mfPars(3)        'Fraction of random failures
        ' This solves exp(−Lambda·F) − exp(−Lambda·T2) = RandFail for T2, so the exponential phase
        ' between F and T2 carries the random fraction. Example: Lambda 0.1, F 1, RandFail 0.2
        ' gives X ≈ 0.705 and T2 ≈ 3.50.
        X = Math.Exp(-Lambda * BurnDuration) - RandFail
        ' If X is not positive, no T2 can hold the requested fraction, and the burn-in end is
        ' returned instead.
        If X <= 0 Then
            CalT2 = BurnDuration
            Exit Function
        End If
        CalT2 = -Math.Log(X) / Lambda
    End Function
    ''' <summary>Find the value of A.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="T2">End of the random failure phase.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalA(ByRef sMessage As String, ByRef T2 As Double) As Double
        Dim RandFail As Double
        Dim BurnFailures As Double
        Dim StdDev As Double
        Dim Mean As Double
        Mean = mfPars(1)
        StdDev = mfPars(2)
        BurnFailures = mfPars(4)
        RandFail = mfPars(3)
        ' A scales the normal tail beyond T2 so that it carries what is left after the burn-in and
        ' random fractions. Example: fractions 0.1 and 0.2 with a normal area of 0.3 at T2 give A
        ' = 0.7 / 0.7 = 1.
        CalA = (1 - BurnFailures - RandFail) / (1 - NormalArea(sMessage, T2, Mean, StdDev))
    End Function
    ''' <summary>This function finds the probability that the system has failed between
    ''' TEnd and TStart</summary>
    ''' <param name="sMessage">Returns status of the routine.  "" indicates success.</param>
    ''' <param name="TStart">Start of time over which probability is determined.</param>
    ''' <param name="TEnd">End of time of time interval over which probability is determined.</param>
    ''' <param name="Prob">Probability that failure occurred in the TStart to TEnd interval.</param>
    ''' <remarks></remarks>
    Private Sub WearoutProb( _
                ByRef TStart As Double, _
                ByRef TEnd As Double, _
                ByRef Prob As Double, _
                ByRef sMessage As String)
        Dim ProbLow As Double
        Dim ProbUpper As Double
        On Error GoTo ErrorHandler
        'tStart is a wearout variable
        'around which the probabilities of interest are established
        ProbUpper = CalWearoutProb(sMessage, TEnd)
        ' This gives the conditional probability of failing by TEnd given survival to TStart:
        ' (F(TEnd) − F(TStart)) / (1 − F(TStart)).
        ProbLow = CalWearoutProb(sMessage, TStart)
        If sMessage <> "" Then GoTo ErrorExit
        ' The divisor is zero if the CDF at TStart is 1.
        Prob = (ProbUpper - ProbLow) / (1 - ProbLow)
        sMessage = "" 'No error
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the WearoutProb subroutine."
        End If
        Exit Sub
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the WearoutProb subroutine while"
        sMessage &= vbCrLf & "calculating a probability from the wearout distribution."
        sMessage &= Err.Description
    End Sub
    ''' <summary>Describes the wearout failure probability as a function of wearout time.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="T">Value of time relative to which the probability is calculated.</param>
    ''' <returns></returns>
    ''' <remarks>Same problem as the cummulative distribution function when up against machine precision.</remarks>
    Private Function CalWearoutProb(ByRef sMessage As String, ByRef T As Double) As Double
        'T is the time until wearout fails to function
        Dim tlambda As Double
        Dim t2 As Double
        Dim a As Double
        Dim s As Double
        Dim c As Double
        Dim m As Double
        Dim d As Double
        Dim f As Double
        Dim r As Double
        Dim b As Double
        Dim v As Double
        On Error GoTo ErrorHandler
        tlambda = mfPars(7)
        t2 = mfPars(6)
        a = mfPars(8)
        s = mfPars(2)
        c = mfPars(4)
        m = mfPars(3)
        d = mfPars(1)
        f = mfPars(5)
        r = mfPars(9)
        b = mfPars(10)
        'Check the value of T
        If T <= f Then
            ' Burn-in phase. With linear hazard r·t + b, the CDF is 1 − exp(−r·T²/2 − b·T). At T =
            ' f it reaches c, so the next branch starts from the same value.
            CalWearoutProb = 1 - Math.Exp(-r * T * T / 2 - b * T)
        ElseIf T > f And T <= t2 Then
            ' Random phase. This is an exponential with rate tlambda that starts at f, added to
            ' the burn-in value c.
            CalWearoutProb = c + Math.Exp(-tlambda * f) * (1 - Math.Exp(-tlambda * (T - f)))
        Else
            ' Wearout phase. The normal area beyond t2 is scaled by a and added to c + m, so the
            ' curve is continuous at t2.
            CalWearoutProb = c + m + a * (NormalArea(sMessage, T, d, s) - NormalArea(sMessage, t2, d, s))
        End If
        If sMessage <> "" Then GoTo ErrorExit
        sMessage = ""
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred while calculating a probability for the wearout distribution."
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a probability for the wearout distribution."
        sMessage &= vbCrLf & Err.Description
        GoTo ErrorExit
    End Function
    ''' <summary>Find the time at which a failure occurs given a probability and start time on the wearout
    ''' distribution.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="TStart">Start time for the wearout distribution.</param>
    ''' <param name="TFail">Failure time of interest (time to failure).</param>
    ''' <param name="Prob">Probability of failure over the time to failure interval.</param>
    ''' <remarks>Prob = (WearoutProb[Tfail]-WearoutProb[TStart])/(1-[T start])</remarks>
    Private Sub WearoutTime(ByRef sMessage As String, ByRef TStart As Double, ByRef TFail As Double, ByRef Prob As Double)
        Dim QStart As Double
        'TStart should be the time of birth or the start up time of the system
        'Prob - should be a nonrandom uniform(0,1) variable
        On Error GoTo ErrorHandler
        Dim YFail As Double
        ' F(0) is 0 in the burn-in formula, so QStart is just the unconditional CDF at TStart.
        WearoutProb(0, TStart, QStart, sMessage)
        If sMessage <> "" Then GoTo ErrorExit
        ' The uniform probability is mapped into the part of the CDF above QStart, so the failure
        ' time cannot fall before TStart. Example: QStart 0.2 and Prob 0.5 give YFail 0.6.
        YFail = QStart + Prob * (1 - QStart)
        TFail = CalWearoutTime(sMessage, YFail)
        If sMessage <> "" Then GoTo ErrorExit
        sMessage = "" ' Success
        Exit Sub
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred evaluating the wearout distribution."
            Exit Sub
        Else
            Exit Sub
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred evaluating the wearout distribution."
        sMessage &= vbCrLf & Err.Description
        GoTo ErrorExit
    End Sub
    ''' <summary>Obtain the wearout time from the cumulative probability.</summary>
    ''' <param name="sMessage">Returns status of routine.  "" indicates success.</param>
    ''' <param name="Q">Cummulative probability at which wearout occurred.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CalWearoutTime(ByRef sMessage As String, ByRef Q As Double) As Double
        'tlambda is Lambda for exponential or time for uniform conditional on survival to phase 1
        Dim tlambda As Double
        'end of "useful life" phase and the start of normal wearout
        Dim t2 As Double
        'normalization constant for the normal wearout phase after transition
        Dim a As Double
        Dim s As Double
        Dim c As Double
        Dim m As Double
        Dim d As Double
        Dim f As Double
        Dim r As Double
        Dim b As Double
        Dim v As Double
        Dim W As Double
        Dim z As Double
        On Error GoTo ErrorHandler
        tlambda = mfPars(7)
        t2 = mfPars(6)
        a = mfPars(8)
        s = mfPars(2)
        c = mfPars(4)
        m = mfPars(3)
        d = mfPars(1)
        f = mfPars(5)
        r = mfPars(9)
        b = mfPars(10)
        ' The three branches invert the three CalWearoutProb pieces. Q up to c solves the burn-in
        ' quadratic for T. Q up to c + m inverts the exponential piece. Higher Q maps back through
        ' the scaled normal area.
        If Q <= c Then
            'Handle burn-in failures
            CalWearoutTime = (-b + Math.Sqrt(b * b - 2 * r * Math.Log(1 - Q))) / r
        ElseIf (Q > c) And (Q <= c + m) Then
            'Handle random failures
            CalWearoutTime = f - Math.Log(1 - (Q - c) * Math.Exp(tlambda * f)) / tlambda
        Else
            'Handle the failures after the transition phase
            W = NormalArea(sMessage, t2, d, s) + (Q - c - m) / a
            If sMessage <> "" Then GoTo ErrorExit
            ' W must stay strictly between 0 and 1 for InvNormal. That holds when Q is below c + m
            ' + a·(1 − normal area at t2).
            z = InvNormal(W)
            CalWearoutTime = z * s + d
        End If
        sMessage = "" 'Success
        Exit Function
ErrorExit:
        If sMessage.Length = 0 Then
            sMessage = "An error occurred in the CalWearoutTime routine"
            Exit Function
        Else
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred in the CalWearoutTime routine"
        sMessage &= vbCrLf & Err.Description
        GoTo ErrorExit
    End Function
    ''' <summary>Finds the mean value of the deviates associated with each of the types of distribution.</summary>
    ''' <returns>Returns the mean value; wearout and Weibull means are estimated by sampling.</returns>
    ''' <remarks></remarks>
    Public Function MeanValue() As Single
        Dim I As Short
        Dim Sampling As Single
        Const NumSamples As Short = 200
        Dim vMessage As String = ""
        Select Case miDistType
            Case eDistType.seFixedDist
                MeanValue = mfPars(1)
            Case eDistType.seWearout
                'Pars is mean life
                Sampling = 0
                For I = 1 To NumSamples
                    ' Prob 0 forces a random draw and MinX 0 makes it unconditional. Wearout and
                    ' Weibull means are 200-sample estimates, so they change from call to call.
                    Sampling = Sampling + DistVal(vMessage, 0, 0)
                    If vMessage <> "" Then Throw New Exception(vMessage)
                Next
                MeanValue = Sampling / NumSamples
            Case eDistType.seExponential
                MeanValue = 1 / mfPars(1)
            Case eDistType.seGamma
                'Pars 1 is shape parameter alpha or lambda, parameter 2 is scale parameter beta
                MeanValue = mfPars(1) / mfPars(2)
            Case eDistType.seUniform
                MeanValue = (mfPars(1) + mfPars(2)) / 2
            Case eDistType.seTriangular
                MeanValue = (mfPars(1) + mfPars(2) + mfPars(3)) / 3
            Case eDistType.seNormal
                MeanValue = mfPars(1)
            Case eDistType.seLogNormal
                ' Parameter 1 is the lognormal mean itself, not the mean of the underlying normal.
                MeanValue = mfPars(1)
            Case eDistType.seWeibull
                Sampling = 0
                For I = 1 To NumSamples
                    Sampling = Sampling + DistVal(vMessage, 0, 0)
                    If vMessage <> "" Then Throw New Exception(vMessage)
                Next
                'Pars 1 is shape parameter beta, parameter 2 is scale parameter alpha and
                'parameter 3 is location parameter Theta
                MeanValue = Sampling / NumSamples
        End Select
        MeanValue = MeanValue
    End Function
    ''' <summary>Get the string uncertainty associated with a Distribution Type.</summary>
    ''' <param name="iDistType">eDistType value</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DistributionType(ByVal iDistType As eDistType) As String
        Select Case iDistType
            Case eDistType.seFixedDist : Return "Fixed"
            Case eDistType.seWearout : Return "Wearout"
            Case eDistType.seExponential : Return "Exponential"
            Case eDistType.seUniform : Return "Uniform"
            Case eDistType.seTriangular : Return "Triangular"
            Case eDistType.seNormal : Return "Normal"
            Case eDistType.seWeibull : Return "Weibull"
            Case eDistType.seLogNormal : Return "LogNormal"
            Case eDistType.seGamma : Return "Gamma"
            Case Else : Return "None"
        End Select
    End Function
    ''' <summary>Converts string to eDistType.</summary>
    ''' <param name="sDistType">Must be a valid distribution type.</param>
    ''' <returns>Distrbution type as an enum</returns>
    ''' <remarks></remarks>
    Public Shared Function DistributionType(ByVal sDistType As String) As eDistType
        ' Only the names listed map to a type. Other text, including names with surrounding
        ' spaces, gives seNone.
        Select Case UCase(sDistType)
            Case "FIXED" : Return eDistType.seFixedDist
            Case "WEAROUT" : Return eDistType.seWearout
            Case "EXPONENTIAL" : Return eDistType.seExponential
            Case "UNIFORM" : Return eDistType.seUniform
            Case "TRIANGULAR" : Return eDistType.seTriangular
            Case "NORMAL" : Return eDistType.seNormal
            Case "WEIBULL" : Return eDistType.seWeibull
            Case "LOGNORMAL" : Return eDistType.seLogNormal
            Case "GAMMA" : Return eDistType.seGamma
            Case Else : Return eDistType.seNone
        End Select
    End Function
    ''' <summary>Valid TTF Distribution used for generating Time-To-Failure data.</summary>
    ''' <param name="sDistType">String uncertainty type.</param>
    ''' <returns>True if distribution is acceptable.</returns>
    ''' <remarks></remarks>
    Public Shared Function ValidTTFDistribution(ByVal sDistType As String) As Boolean
        Select Case Trim(UCase(sDistType))
            Case "WEAROUT", "EXPONENTIAL", "WEIBULL", "GAMMA", "FIXED", "NORMAL", "UNIFORM" : Return True
            Case Else : Return False
        End Select
    End Function
    ''' <summary>Valid Distributions used for Distribution Type (e.g. Demand, time-to-repair data).</summary>
    ''' <param name="sDistType">String uncertainty type.</param>
    ''' <returns>True if distribution is acceptable.</returns>
    ''' <remarks></remarks>
    Public Shared Function ValidDTDistribution(ByVal sDistType As String) As Boolean
        Select Case Trim(UCase(sDistType))
            Case "FIXED", "UNIFORM", "NORMAL", "TRIANGULAR", "LOGNORMAL", "EXPONENTIAL" : Return True
            Case Else : Return False
        End Select
    End Function
    ''' <summary>If failure distribution parameters are valid, return a character string with "".  Otherwise,
    ''' return a character string message that indicates why the parameters are not valid.</summary>
    ''' <param name="Pars">Parameters to be checked</param>
    ''' <param name="TTFDistType">Distribution Type</param>
    ''' <returns>"" string or character string error message</returns>
    ''' <remarks></remarks>
    Public Function ValidTTFPars(ByVal Pars() As Single, ByVal TTFDistType As eDistType) As String
        'This function tests whether the TTFDistType is appropriate for random generation
        'of data for time to failure distributions.
        ValidTTFPars = ""
        Select Case TTFDistType
            Case eDistType.seWearout
                ' Wearout requires mean > 0, 0 < sd ≤ mean/3, non-negative fractions, and a
                ' burn-in that ends at least 3 sd before the mean.
                If Pars(1) <= 0 Then
                    'Model should be normal at first
                    'Error condition:  Mean of normal distribution <= 0
                    ValidTTFPars = "The mean value for the wearout distribution must be > 0."
                ElseIf Pars(2) <= 0 Or Pars(2) > Pars(1) / 3 Then
                    'Err condition:  Std Deviation of normal outside acceptable value
                    'Probability of negative or 0 values is too great.  Good engineering
                    'design would offset mean to accomodate.
                    ValidTTFPars = "The standard deviation of the wearout distribution must be > 0 but no more than 1/3 of the mean."
                ElseIf Pars(3) < 0 Then
                    'Cannot have any negative random failures
                    ValidTTFPars = "The random failure fraction for the wearout distribution must be >= 0."
                ElseIf Pars(4) < 0 Then
                    'Cannot have negative initial failures
                    ValidTTFPars = "The burn-in failure fraction for the wearout distribution must be >= 0."
                ElseIf Pars(5) < 0 Or Pars(5) > Pars(1) - 3 * Pars(2) Then
                    'This controls the size of burn-in failure duration
                    ValidTTFPars = "The burn-in duration for the wearout distribution must be >= 0 and at least three standard deviations less than the mean."
                Else
                    'Parameters are OK
                End If
            Case eDistType.seExponential
                ' Time-to-failure exponential rates must lie strictly between 0 and 1.
                If Pars(1) <= 0 Or Pars(1) >= 1 Then
                    ValidTTFPars = "For the exponential distribution, the transition rate must be > 0 and < 1."
                End If
            Case eDistType.seGamma
                ' Gamma shapes below 0.05 are rejected for sampling.
                If Pars(1) < 0.05 Then
                    ValidTTFPars = "For the gamma distribution, the shape parameter must be > 0.05."
                ElseIf Pars(2) <= 0 Then
                    ValidTTFPars = "For the gamma distribution, the scale parameter must be > 0."
                Else
                    'Parameters are OK
                End If
            Case eDistType.seWeibull
                If Pars(1) <= 0 Or Pars(1) > 10 Then
                    ValidTTFPars = "The shape parameter for the Weibull distribution is required to be > 0 and < 10."
                ElseIf Pars(2) <= 0 Then
                    ValidTTFPars = "The scale parameter for the Weibull distribution is required to be > 0."
                ElseIf Pars(3) <= 0 Then
                    ValidTTFPars = "The location parameter for the Weibull distribution is required to be > 0."
                Else
                    'parameters are OK
                End If
            Case eDistType.seNormal
                'Error condition:  Mean of normal distribution <= 0
                'Std Dev too large
                If Pars(1) <= 0 Or Pars(2) > Pars(1) / 3 Then
                    ValidTTFPars = "Normal mean must be > 0, and stdev < mean/3"
                Else
                End If
            Case eDistType.seUniform
                If Pars(1) <= 0 Or Pars(2) <= 0 Or Pars(1) >= Pars(2) Then
                    ValidTTFPars = "Uniform parameters must be > 0, and the first < second"
                Else
                    'Parameters are OK
                End If
            Case eDistType.seFixedDist
                If Pars(1) <= 0 Then ValidTTFPars = "Fixed parameter must be > 0"
            Case Else
                ValidTTFPars = "The distribution type is not valid for this use."
        End Select
    End Function
    ''' <summary>Check to ensure parameters are valid for the distribution used for demand or repair data.</summary>
    ''' <param name="Pars">Parameter array</param>
    ''' <param name="DTDistType">Demand Type Distributions</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidDTPars(ByVal Pars() As Single, ByVal DTDistType As eDistType) As String
        'This function tests whether the TTRDistType is appropriate for random generation
        'of data for time-to-repair distributions.  Other parameter checks could
        'be used below - how to use is unknown at this time.
        ValidDTPars = ""
        Select Case DTDistType
            Case eDistType.seFixedDist
                If Pars(1) <= 0 Then
                    ValidDTPars = "Parameter 1 must be > 0 for this use of the fixed distribution."
                End If
            Case eDistType.seNormal
                If Pars(1) <= 0 Then
                    ValidDTPars = "The mean must be > 0 for this use of the normal distribution."
                ElseIf Pars(2) <= 0 Or Pars(2) > Pars(1) / 3 Then
                    ValidDTPars = "The standard deviation of the normal distribution must be > 0 but no more than 1/3 of the mean for this use."
                Else
                    'Parameters are OK
                End If
            Case eDistType.seLogNormal
                If Pars(1) <= 0 Then
                    ValidDTPars = "The mean must be > 0 for the lognormal distribution."
                ElseIf Pars(2) <= 0 Then
                    ValidDTPars = "The standard deviation of the lognormal distribution must be > 0."
                Else
                    'Parameters are OK
                End If
            Case eDistType.seUniform
                If Pars(1) <= 0 Then
                    ValidDTPars = "The minimum value is required to be > 0 for this use of the uniform distribution."
                ElseIf Pars(2) <= Pars(1) Then
                    ValidDTPars = "The maximum is required to be greater than the minimum for this use of the uniform distribution."
                Else
                    'Parameters are OK
                End If
            Case eDistType.seTriangular
                If Pars(1) <= 0 Then
                    ValidDTPars = "The minimum is required to be > 0 for this use of the triangular distribution."
                ElseIf Pars(2) <= Pars(1) Then
                    ValidDTPars = "The most likely value is required to be greater than the minimum for this use of the triangular distribution."
                ElseIf Pars(3) <= Pars(2) Then
                    ValidDTPars = "The maximum is required to be greater than the most likely for this use of the triangular distribution."
                Else
                    'parameters are OK
                End If
            Case eDistType.seExponential
                If Pars(1) <= 0 Then
                    ValidDTPars = "Parameter 1 must be > 0 for the exponential distribution."
                Else
                End If
            Case Else
                ValidDTPars = "The distribution type is not valid for this use."
        End Select
    End Function
    Public Shared Function ValidUncertDistribution(ByVal sDistType As String) As Boolean
        Select Case sDistType.Trim.ToUpper
            Case "FIXED", "UNIFORM", "NORMAL", "TRIANGULAR", "GAMMA", "NONE" : Return True
            Case Else : Return False
        End Select
    End Function
    ''' <summary>If uncertainty parameters are valid, return "".  Otherwise return a character string message that indicates
    ''' why the parameters are not valid.</summary>
    ''' <param name="Pars">Parameter array</param>
    ''' <param name="UncertDistType">Uncertainty Distribution Type</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ValidUncertDistPars( _
                                ByVal Pars() As Single, _
                                ByVal UncertDistType As eDistType) As String
        'This function tests whether the distribution type and parameters are appropriate
        'for uncertainty distributions.
        ValidUncertDistPars = ""
        Select Case UncertDistType
            Case eDistType.seFixedDist
                If Pars(1) <= 0 Then
                    ValidUncertDistPars = "Parameter 1 must be > 0 for this use of the fixed distribution."
                    Exit Select
                Else
                    'OK to return ""
                    Exit Select
                End If
            Case eDistType.seNormal
                If Pars(1) <= 0 Then
                    ValidUncertDistPars = "The mean must be > 0 for this use of the normal distribution."
                    Exit Select
                ElseIf Pars(2) <= 0 Or Pars(2) > Pars(1) / 3 Then
                    ValidUncertDistPars = "The standard deviation of the normal distribution must be > 0 but no more than 1/3 of the mean for this use."
                    Exit Select
                Else
                    'OK to return ""
                    Exit Select
                End If
            Case eDistType.seUniform
                If Pars(1) <= 0 Then
                    ValidUncertDistPars = "The minimum value is required to be > 0 for this use of the uniform distribution."
                    Exit Select
                ElseIf Pars(2) <= Pars(1) Then
                    ValidUncertDistPars = "The maximum is required to be greater than the minimum for this use of the uniform distribution."
                    Exit Select
                Else
                    'OK to return ""
                    Exit Select
                End If
            Case eDistType.seTriangular
                If Pars(1) <= 0 Then
                    ValidUncertDistPars = "The minimum is required to be > 0 for this use of the triangular distribution."
                    Exit Select
                ElseIf Pars(2) <= Pars(1) Then
                    ValidUncertDistPars = "The most likely value is required to be greater than the minimum for this use of the triangular distribution."
                    Exit Select
                ElseIf Pars(3) <= Pars(2) Then
                    ValidUncertDistPars = "The maximum is required to be greater than the most likely for this use of the triangular distribution."
                    Exit Select
                Else
                    'parameter is OK to return ""
                    Exit Select
                End If
            Case eDistType.seGamma
                If Pars(1) <= 0 Or Pars(2) <= 0 Then
                    ValidUncertDistPars = "Parameter 1 and Parameter 2 must be > 0 for the gamma distribution."
                End If
            Case Else
                ValidUncertDistPars = "The distribution type is not valid for this use."
        End Select
    End Function
    ''' <summary>Calculate the area under the normal curve up to a certain value.</summary>
    ''' <param name="sMessage">Passes an error message if this routine fails.</param>
    ''' <param name="X">Specific value for which we obtain the area.</param>
    ''' <param name="M">Mean of the normal distribution.</param>
    ''' <param name="S">Standard deviation of the normal distribution.</param>
    ''' <returns>Area under the normal curve up to the value x.</returns>
    ''' <remarks>Uses an algorithm from Applied Statistics Algorithm AS66 AS66.1 which applies
    ''' to continuous normal curves.
    ''' PROBABILITIES FOR INTEGER OR GROUPED VARIABLES ARE SUM OF
    ''' PROBABILITIES FOR INTERVALS OF VARIABLE ENDING AT * (E.G.
    ''' PROB(N) IS P(N-0.5<X<N+0.5) FOR INTEGER VARIABLE X).</remarks>
    Public Function NormalArea(ByRef sMessage As String, ByVal X As Double, ByVal M As Double, ByVal S As Double) As Double
        'Find the area under the curve up to value x (normal distribution with mean m and std deviation s)
        Dim R2 As Double, R4 As Double, R8 As Double, Z As Double, ERFCVal As Double
        On Error GoTo ErrorHandler
        R2 = 1.414213562373095
        R4 = 2.828427124746191
        R8 = 8.485281374238571
        ' S must be non-zero. Z is the standardised deviate.
        Z = (X - M) / S 'Equivalent normal deviate
        'Find the areas up to the normal deviate
        'No Condition on the distribution
        If Z > R8 Then
            'Get all values
            Return 1
        ElseIf Z < -R8 Then
            Return 0 'No values would exist beyond this point in the tail
        ElseIf Z > R4 Then
            ' Beyond R4 the complementary error function is used, so tail areas near 0 or 1 come
            ' from a small complement instead of a difference of nearly equal numbers.
            NormalArea = 1 - 0.5 * Erf(False, Z / R2)
            Exit Function
        ElseIf Z < -R4 Then
            Return 0.5 * Erf(False, -Z / R2) 'Applies to all negative Z values < the R4 value.
            Exit Function
        Else
            ' Inside ±R4 the plain error function is accurate enough.
            Return 0.5 + 0.5 * Erf(True, Z / R2)
            Exit Function
        End If
ErrorHandler:
        Dim Num As Integer = Err.Number
        sMessage = "An error occurred while calculating a normal area."
        sMessage &= vbCrLf & Err.Description
    End Function
    ''' <summary>Approximates complimentary error function.</summary>
    ''' <param name="ErfOpt">Returns the error function if True,
    ''' the complementary error function (1.0 - ERF) if False</param>
    ''' <param name="Y">Input argument to Erf function.</param>
    ''' <returns>Value of the error function or one minus the value of the error function (based on ErfOpt).</returns>
    ''' <remarks>This is Applied Statistics Algorithm AS66\ algorithm, based on the Fortran program
    ''' available from Statlib.</remarks>
    Private Function Erf(ByVal ErfOpt As Boolean, ByVal Y As Double) As Double
        ' Returns ERF(Y) (approx) if ErfOpt is True.
        ' Returns 1 - ERF(Y) (approx) if ErfOpt is False.
        Dim UFL As Double = 25.8408528684382
        Dim N As Double
        Dim ERESIn As Double
        'Restrict the domain of the function for useful values
        If ErfOpt Then
            ' The error function is treated as exactly ±1 once |Y| reaches 6.
            If Y <= -6 Then
                Return -1
            Else
                If Y >= 6 Then
                    Return 1
                End If
            End If
        Else
            ' The complement is 2 for Y ≤ −6 and 0 above UFL.
            If Y <= -6 Then
                Return 2
            Else
                If Y >= UFL Then
                    Return 0
                End If
            End If
        End If
        'Get the absolute value of Y
        N = Math.Abs(Y)
        'Evaluate ERF for |Y| < 2
        If N < 2 Then
            ' Below 2 the series gives erf directly, and the complement is 1 minus it.
            ERESIn = ErfAbsLT2(Y)
            If Not ErfOpt Then ERESIn = 1 - ERESIn
            Return ERESIn
        End If
        'Evaluate ERFC (absolute value) for 2 <= |Y| < 4
        If N < 4 Then
            ERESIn = Erf2To4(N)
        Else
            'Evaluate ERFC (absolute value) for |Y| >= 4
            ERESIn = Erf4To6(N)
        End If
        ' Beyond 2 the complement is found for |Y|. Then erf(Y) = ±(1 − erfc|Y|) and erfc(Y) = 2 −
        ' erfc|Y| for negative Y.
        If ErfOpt Then
            'Compute ERF(Y)
            If Y > 0 Then
                ERESIn = 1 - ERESIn
            Else
                ERESIn = ERESIn - 1
            End If
        Else
            'Compute ERFC(Y)
            If Y < 0 Then ERESIn = 2 - ERESIn
        End If
        Return ERESIn
    End Function
    ''' <summary>Approximates the error function for |X| < 2.</summary>
    ''' <param name="X">Input argument to Erf function.</param>
    ''' <returns>Value of the ERF function approximation.</returns>
    ''' <remarks></remarks>
    Private Function ErfAbsLT2(ByVal X As Double) As Double
        'Evaluates ERF for 2 > |X|.
        Dim XSQ As Double, TOPVal As Double, BOTVal As Double, XNum As Double, Target As Double
        Dim J As Short
        Dim N As Short = 31
        'Declare and define Chebyshev series for ERF for 2 > |X|.
        Dim A(31) As Double
        For J = 1 To N
            A(J) = 0
        Next
        ' Only odd terms are non-zero, and A(0) is unused.
        A(1) = 2.96622112816961
        A(3) = -0.602142146773189
        A(5) = 0.137989661379662
        A(7) = -0.0278325425294437
        A(9) = 0.00484159904486783
        A(11) = -0.000731727937169453
        A(13) = 9.72419688637174E-05
        A(15) = -1.14985131161804E-05
        A(17) = 1.22264871646933E-06
        A(19) = -1.1798203097317E-07
        A(21) = 1.04140177691278E-08
        A(23) = -8.46595329454225E-10
        A(25) = 6.3762044349896E-11
        A(27) = -4.47177281962215E-12
        A(29) = 2.93540222982101E-13
        A(31) = -1.83283038964141E-14
        ' Halving X maps |X| < 2 onto the series range (−1, 1).
        XNum = X / 2
        'Find ChebyPoly target function (ERF(X) is the target function).
        ErfChebyPoly(N, A, XNum, BOTVal, TOPVal)
        Target = XNum * (XNum * BOTVal - TOPVal + A(1) / 2)
        Return Target
    End Function
    ''' <summary>Approximates the complementary error function for 2 <= X < 4.</summary>
    ''' <param name="X">Value of input argument to Erf function.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Erf2To4(ByVal X As Double) As Double
        'This program evaluates the complementary error function for 4 >= x >= 2
        Dim XSQ As Double, TOPVal As Double, BOTVal As Double, X1 As Double, Target As Double
        'Declare and define the Chebyshev Series for ERFC in the range 4 >= x >= 2.
        Dim A(16) As Double
        Dim J As Short = 16
        A(1) = 1.06663088531993
        A(2) = 0.0178876062094436
        A(3) = -0.00380175293809401
        A(4) = 0.000697111435023601
        A(5) = -0.000116368846063892
        A(6) = 0.0000181367675932619
        A(7) = -0.00000267719939785138
        A(8) = 3.77701329909996E-07
        A(9) = -5.12491142501402E-08
        A(10) = 6.71870395763107E-09
        A(11) = -8.54019646112644E-10
        A(12) = 1.05544302186899E-10
        A(13) = -1.27108990000124E-11
        A(14) = 1.49441348185064E-12
        A(15) = -1.71382907865335E-13
        A(16) = 2.08899564313469E-14
        ' Shifting by 3 maps 2 ≤ X < 4 onto −1 ≤ X1 < 1.
        X1 = X - 3
        'Calculate ERFC(X)
        ErfChebyPoly(J, A, X1, BOTVal, TOPVal)
        Target = X1 * BOTVal - TOPVal + A(1) / 2
        ' The series models erfc(X)·X·exp(X²), so that factor is removed here.
        Target = Math.Exp(-X * X) * Target / X
        Return Target
    End Function
    ''' <summary>Used if 4 <= the absolute value of Y.</summary>
    ''' <param name="X">Value of Y</param>
    ''' <returns>Approximated value of complementary error function.</returns>
    ''' <remarks></remarks>
    Private Function Erf4To6(ByVal X As Double) As Double
        'This program evaluates the complementary error function for x >= 4.
        Dim RTPI As Double, Z As Double, XSQ As Double, TOPVal As Double, BOTVal As Double, X1 As Double, Target As Double
        Dim I As Short
        'Declare and define Chebyshev Series for ERFC in the range |Y| >= 4
        Dim A(27) As Double
        Dim J As Short = 27
        RTPI = 1.7724538509552
        For I = 1 To J
            A(I) = 0
        Next
        A(1) = 1.97070527225754
        A(3) = -0.014339740271775
        A(5) = 0.000297361692202619
        A(7) = -0.00000980351604336237
        A(9) = 4.3313342034728E-07
        A(11) = -2.362150026241E-08
        A(13) = 1.51549676581E-09
        A(15) = -1.1084939856E-10
        A(17) = 9.04259014E-12
        A(19) = -8.0947054E-13
        A(21) = 7.853856E-14
        A(23) = -8.17918E-15
        A(25) = 9.0715E-16
        A(27) = -1.0646E-16
        ' 4 / X maps X ≥ 4 onto (0, 1].
        Z = 4 / X
        'Calculate ERFC(X)
        ErfChebyPoly(J, A, Z, BOTVal, TOPVal)
        Target = Z * BOTVal - TOPVal + A(1) / 2
        Target = Math.Exp(-X * X) / (X * RTPI) * Target
        Return Target
    End Function
    ''' <summary> Evalutates N-terrm cheby series at z</summary>
    ''' <param name="N"></param>
    ''' <param name="A"></param>
    ''' <param name="Z"></param>
    ''' <param name="B1"></param>
    ''' <param name="B2"></param>
    ''' <remarks></remarks>
    Private Sub ErfChebyPoly(ByVal N As Short, ByVal A() As Double, ByVal Z As Double, ByRef B1 As Double, ByRef B2 As Double)
        Dim X As Double
        Dim J As Short, I As Short
        Dim B0 As Double
        Dim XNum As Double
        X = Z + Z
        B1 = 0
        B2 = 0
        ' This is the Chebyshev backward recurrence. A(1) is left out, and callers add it at half
        ' weight.
        For J = N To 2 Step -1
            B0 = B1
            B1 = X * B1 - B2 + A(J)
            B2 = B0
        Next
    End Sub
#Region "Probability Lists for Generating Time to Failure Distributions"
    ''' <summary>Written to read an ASCII Text or CSV file and assign values to the current
    ''' distribution.  If the file has errors in parameters or distribution type, it is
    ''' not read.</summary>
    ''' <param name="FileNo">The file to be read</param>
    ''' <returns>Indicates success for setting distribution or if failure, what the error is.</returns>
    ''' <remarks>Programmer must input parse code into this method for triangular, normal, etc.
    ''' distributions.</remarks>
    Public Function ReadFile(ByVal FileNo As Integer) As String
        Dim S As String
        Dim AllSplit() As String
        Dim vMessage As String = ""
        ' A line has the form type, count, then parameters 1 to count, separated by commas, which
        ' is what WriteFile produces.
        S = LineInput(FileNo)
        AllSplit = S.Split(",")
        ' An unknown type number makes the DistType setter raise.
        Me.DistType = CInt(AllSplit(0))
        ' miNumPars is taken from the file before the parameters are stored. The count is checked
        ' only for the types listed below.
        miNumPars = CInt(AllSplit(1))
        Select Case Me.DistType
            Case eDistType.seFixedDist, eDistType.seExponential
                'Single parameter
                If miNumPars <> 1 Then vMessage = "Invalid # of parms in file for 1-arg distribution"
            Case eDistType.seNormal
                'Double parameter
                If miNumPars <> 2 Then vMessage = "Invalid # of parms in file for 2-arg distribution"
            Case eDistType.seUniform
                'Double parameter
                If miNumPars <> 2 Then vMessage = "Invalid # of parms in file for 2-arg distribution"
        End Select
        ' A count mismatch throws instead of returning the message.
        If vMessage.Length > 0 Then
            'The number of parameters in the file does not match the distribution type
            Dim ex As New Exception(vMessage)
            Throw ex
        End If
        ' Each value goes through the Pars setter, so the caches are cleared and counts above
        ' MAX_PARS raise.
        If IsNothing(mfPars) OrElse mfPars.GetUpperBound(0) < miNumPars Then ReDim Preserve mfPars(miNumPars)
        For I As Integer = 1 To miNumPars
            Pars(I) = CSng(AllSplit(I + 1))
        Next
        Return vMessage
    End Function
    ''' <summary>Writes this distribution to an open file.</summary>
    ''' <param name="FileNo">The file number assigned to this file.</param>
    ''' <returns>"" string or an error message if the procedure did not occur properly.</returns>
    ''' <remarks></remarks>
    Public Function WriteFile(ByVal FileNo As Integer) As String
        'Writes data to a file in ASCII format.
        'The input to the file from this routine mimics the format of the QBasic
        'output and allows the QBasic version to read the files written here.
        'This routine writes the distribution properties to file
        'in a csv format which is easily read into a spreadsheet program.
        Dim I As Integer
        ' This leaves one slot for the type, one for the count and one per parameter.
        Dim M(1 + NumPars) As Object
        'Sequence of ascii values:
        '   1 = Integer value of distribution type
        '   2 = Number of parameters in the distribution
        '   3+ = Value of the various start (and possibly end) pts for the distributions
        M(0) = CInt(Me.DistType)
        M(1) = Me.NumPars
        For I = 1 To NumPars
            M(1 + I) = Me.Pars(I)
        Next
        ' WriteLine writes the values comma-separated on one line, in the order ReadFile splits
        ' them.
        WriteLine(FileNo, M)
        Return ""
    End Function
#End Region
    Public Enum eDistType As Integer
        seNone = -1
        seFixedDist = 0
        seWearout = 1
        seExponential = 2
        seUniform = 3
        seTriangular = 4
        seNormal = 5
        seWeibull = 6
        sePiecewiseExponential = 7
        seLogNormal = 8
        seGamma = 9
    End Enum
    Public Enum eExponentialParameters As Integer
        seExponentialFailureRate = 1
    End Enum
    Public Enum eFixed As Integer
        seFixedValue = 1
    End Enum
    Public Enum eGammaParameters As Integer
        seGammaShapeParameter = 1
        seGammaScaleParameter = 2
    End Enum
    Public Enum eLogNormalParameters As Integer
        seLogNormalMean = 1
        seLogNormalStdDev = 2
        seUnderNormalMean = 3
        seUnderNormalStdDev = 4
    End Enum
    Public Enum eNormalParameters As Integer
        seNormalMean = 1
        seNormalStdDev = 2
    End Enum
    Public Enum eTriangularParameters As Integer
        seTriangularMinimum = 1
        seTriangularBestEst = 2
        seTriangularMaximum = 3
    End Enum
    Public Enum eUniformParameters As Integer
        seUniformMinimum = 1
        seUniformMaximum = 2
    End Enum
    Public Enum eWearoutParameters As Short
        seWearoutMean = 1
        seWearoutStdDev = 2
        seWearoutRandomFrac = 3
        seWearoutBurnInFrac = 4
        seWearoutBurnInDuration = 5
        seWearoutT2 = 6
        seWearoutLambda = 7
        seWearoutAreaNorm = 8
        seWearoutSlope = 9
        seWearoutIntercept = 10
    End Enum
    Public Enum eWeibull As Integer
        seWeibullBeta = 1
        seWeibullAlpha = 2
        seWeibullTheta = 3
    End Enum
    ''' <summary>
    ''' Public access to RandVal, with the same bounds of 1e-7 and 0.9999999.
    ''' </summary>
    Public Function GetRandNumber() As Single
        GetRandNumber = RandVal()
    End Function
End Class
