''' <summary>
''' The probability-of-success constraint every system of systems has: per period, the product of the
''' probabilities its contributing model and echelon constraints give (1 where none contributes).
''' Its name and units are fixed.
''' </summary>
<TypeNameAttribute("system of systems total probability constraint")>
Public NotInheritable Class SOSProbabilityConstraint
    Inherits SOSConstraint

    ''' <summary>
    ''' Units every instance keeps: set in the constructor and restored by Deserialize if a loaded
    ''' value differs.
    ''' </summary>
    Public Const UNITS_FIXED As String = "% (Fraction)"
    ''' <summary>
    ''' Fixed name, guarded the same way as the cost constraint's name: restored on load, and
    ''' renames are cancelled.
    ''' </summary>
    Public Const NAME As String = "Total Probability"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of SOSProbabilityConstraint)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New SOSProbabilityConstraint(Me, copyUID)
    End Function

    Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
        Return New SOSProbabilityConstraint(Me, forSOS, copyUID)
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        ' Without the type test, another SOSConstraint subclass whose base fields match could
        ' compare equal to this one.
        Return TypeOf other Is SOSProbabilityConstraint AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Return TypeOf other Is SOSProbabilityConstraint AndAlso MyBase.NonGUIDEquals(other)
    End Function

    ''' <summary>
    ''' Multiplies, period by period, the responses of the selected contributing constraints of
    ''' selected models and echelons, evaluating those not yet in <paramref name="config"/>.
    ''' </summary>
    Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
        ' Although the signature makes config optional, Nothing throws here, because every
        ' contribution is looked up in it and the result may be stored in it.
        If config Is Nothing Then Throw New ArgumentNullException(NameOf(config), "Evaluate method called with null upgrade configuration parameter.")

        Dim tf As ITimeframeProvider = TimeframeProvider
        ' Both maps span the whole timeframe with one slot per time interval and start at 1.0, the
        ' identity for multiplication.
        Dim cumul As New DateRangeMap(Of Double)(tf.NumTimeIntervals, True)
        Dim period As New DateRangeMap(Of Double)(tf.NumTimeIntervals, True)
        cumul.AddLastNoConflict(tf.DateRange, 1.0, False)
        period.AddLastNoConflict(tf.DateRange, 1.0, False)
        ' With no selected contributor, the result is therefore 1 in every period; with two
        ' contributors giving 0.9 and 0.8 in a period, that period ends at 0.72.
        Dim prod As New Response(cumul, period, 1.0)

        For Each mc As ModelConstraint In ContributingModelConstraints
            ' A model constraint counts only if both it and its model are selected.
            If Not mc.IsSelected OrElse Not mc.Model.IsSelected Then Continue For
            Dim modCfg As ModelUpgradeConfiguration = config(mc.Model)
            ' A response already in the model's configuration is reused; the constraint is
            ' evaluated against that configuration only when none is there.
            Dim r As Response = modCfg.Response(mc)
            If r Is Nothing Then r = mc.Evaluate(modCfg)
            Response.MergeInPlaceByMultiply(prod, r, tf)
        Next
        For Each ec As EchelonConstraint In ContributingEchelonConstraints
            If Not ec.IsSelected Then Continue For
            ' The null-conditional makes an echelon with no response entry yield Nothing, so it
            ' falls through to evaluation instead of throwing.
            Dim r As Response = config.EchelonResponse(ec.Echelon)?.Response(ec)
            If r Is Nothing Then r = ec.Evaluate(config)
            Response.MergeInPlaceByMultiply(prod, r, tf)
        Next

        ' With installResp False, the product is returned without being stored, so config keeps
        ' whatever response it held for this constraint.
        If installResp Then config.Response(Me) = prod
        Return prod
    End Function

    ''' <summary>A loaded name or units other than the fixed ones are put back to them.</summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Units are checked before the name, and each is put back only if the loaded value differs
        ' from its constant.
        If Units <> UNITS_FIXED Then ResetUnits(UNITS_FIXED)
        If StringID <> NAME Then ResetStringID(NAME)
        Return errLog
    End Function

    Protected Overrides ReadOnly Property DefaultSingleValueResponseData As ResponseData
        Get
            ' The single-value, period and cumulative defaults all use the same CreateResponseData
            ' arguments.
            Return CreateResponseData(1.0, 0.9, 1.0)
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultPeriodResponseData As ResponseData
        Get
            Return CreateResponseData(1.0, 0.9, 1.0)
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultCumulativeResponseData As ResponseData
        Get
            Return CreateResponseData(1.0, 0.9, 1.0)
        End Get
    End Property

    Private Sub me_ChangingStringID(who As IStringIdentified, args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' Rejects every rename with an error-category reason, so only Deserialize and construction
        ' set the name.
        args.CancelWithReason("The " & TypeName & " name is fixed.  While some of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    Public Sub New(sos As SystemOfSystems)
        ' Passes the fixed units and MAXIMIZE, where the cost constraint passes MINIMIZE; the
        ' second boolean here is False, where the cost constraint passes True.
        MyBase.New(sos, NAME, UNITS_FIXED, ImprovementType.MAXIMIZE, True, False, False, EvaluationModeEnum.Internal)
    End Sub

    Public Sub New(copy As SOSProbabilityConstraint, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
        ' Defaults to copying the UID, but Clone(forSOS) always supplies its own copyUID, which
        ' defaults to False.
        MyBase.New(copy, forSOS, copyUID)
    End Sub

    Public Sub New(copy As SOSProbabilityConstraint, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

End Class
