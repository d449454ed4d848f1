Option Explicit On
Option Strict On
Option Infer Off


Imports sValue = System.Double

Imports Common
Imports Common.Collections
Imports Common.Data.PrimitiveValues
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.StringID
Imports Common.ConditionedObservable
Imports Common.Entities

Imports Common.Logging
Imports logUtil = Common.Logging.UtilFuncs

<Common.Util.TypeName("model total probability constraint")>
Partial Public NotInheritable Class ModelProbabilityConstraint
    Inherits ModelConstraint

#Region "Shared Members"

    ''' <summary>The fixed name of the only type of instance for this constraint type.</summary>
    Public Const NAME As String = "Total Probability"

    ''' <summary>
    ''' The fixed units for the total probability constraint.
    ''' </summary>
    Public Const UNITS_FIXED As String = "% (Fraction)"


    ''' <summary>Log entries messages for state that can be logged by this class.</summary>
    Private Enum ERRS
        ' NOTE: if ever other messages would be dynamically constructed in the future
        ' they should be acessed via a different property.

        ''' <summary>
        ''' 1: Total probability constraint is internally evaluated and not affected by any
        ''' suboptions or variables.
        ''' </summary>
        ''' <remarks>
        ''' <para>{0}: type and name of the constraint.</para>
        ''' </remarks>
        UNEFFECTED = 0
    End Enum

    ''' <summary>
    ''' Shared by all instances. The shared constructor below fills its only prototype.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(ModelProbabilityConstraint), False)
    ''' <summary>
    ''' Runs once before any shared member is used. So the UNEFFECTED prototype exists before
    ''' RegisterAllLogEntries or GetEntryPrototypes reads the manager.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.UNEFFECTED) = logUtil.MakePrototype(LogCategories.Information, _
          "{0} is marked for internal evaluation and is not affected by any " & _
          "suboptions or variables (none have imperfect probabilities at any times when they can be used).  " & _
          "Therefore its value cannot be altered during optimization and no improvement is possible.", _
          "The only means of affecting the value of a probability constraint that is internally evaluated is via " & _
          "the input suboption and variable probabilities (usability and implementability).  There are no such " & _
          "effects entered for this for any suboptions that are imperfect.  To be imperfect is to be " & _
          "something other than 0 or 1 for usability or something other than 1 for implementability in " & _
          "a period when the usability is greater than 0.  As a result there is no way for the optimizer to change the " & _
          "resultant values.  No optimization of this constraint can take place.  If that is your intention, " & _
          "then you can safely ignore this warning.", _
          "The type and name of the constraint.")
        LOGENTMGR.AssertEntityType(GetType(ModelConstraint))
    End Sub

    Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Shared methods are not virtual, so the base Constraint entries are registered here
        ' explicitly before this class's own.
        Constraint.RegisterAllLogEntries(reg)

        LOGENTMGR.RegisterAllEntries(reg)

    End Sub

#End Region  ' Shared Members

#Region "Properties"
    ''' <inheritdoc />
    ''' <value>"P2"</value>
    ''' <remarks>Overridden for Percents. </remarks>
    Public Overrides ReadOnly Property PreferredFormat() As String
        Get
            ' Percent format with two decimals, so 0.7234 is shown as 72.34 %. Spacing and symbol
            ' placement depend on the culture.
            Return "P2"
        End Get
    End Property

    ''' <summary>
    ''' The type name is derived from the type-level TypeNameAttribute.
    ''' </summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Util.UtilFuncs.GetTypeName(Of ModelProbabilityConstraint)(Me, "Name")
        End Get
    End Property

#Region "Log Algorithm State"

    Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Base prototypes are added first, then this class's UNEFFECTED entry.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#End Region  ' Log Algorithm State
#End Region  ' Properties

    ''' <summary>
    ''' Tests whether a potential new <see cref="ImprovementType"/> for the 
    ''' total probability constraint should be allowed.
    ''' </summary>
    ''' <param name="potential">The potential value.</param>
    ''' <param name="errLog">Optional log to which the method adds hints about a 
    ''' failure, or causes it to throw an exception.</param>
    ''' <returns>The log holding any failure hints.</returns>
    Public Overrides Function TestImprovementType(ByVal potential As ImprovementType, _
                                                  Optional ByVal errLog As Log = Nothing) As Log
        ' Same pairing as the cost constraint with the roles swapped: this check runs first, then
        ' the base rules, on one log.
        errLog = CheckImprovementType(potential, ImprovementType.Minimize, errLog)
        Return MyBase.TestImprovementType(potential, errLog)
    End Function

    ''' <summary>
    ''' Checks for conditions regarding whether a model constraint is effected.  If not,
    ''' indicates that it is a problem.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Checks to look for obviously bad cases: not used after imputation, but
    ''' uses only perfect suboptions.
    ''' </remarks>
    Public Overrides Function CheckIsEffected(Optional errLog As Log = Nothing) As Log
        logUtil.ValidateLog(errLog)  ' sets default to LOG if it is Nothing.

        ' An unselected constraint is not checked, and the log is returned with nothing added.
        If Not IsSelected Then Return errLog

        ' The probability constraint is always evaluated using the model data.
        ' As such, it is effected only by suboption and variable probabilities 
        ' only and ONLY IF they are IMPERFECT.
        Dim effected As Boolean = MyModel.HasImperfectSuboptionProbabilities(True)


        If IsSelected AndAlso Not effected Then
            ' The type and ID string is capitalised because it fills {0} at the start of the
            ' message sentence.
            LOGENTMGR.AddEntryIf(ERRS.UNEFFECTED, errLog, Me, TMODriver.LogEntryRegistry, Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()))
        End If

        Return errLog
    End Function

#Region "Cloning"

    ''' <summary>
    ''' Creates a copy of this <c>ModelProbabilityConstraint</c> not (yet) 
    ''' associated with a <see cref="Model"/>.
    ''' </summary>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <returns>An independent <c>ModelProbabilityConstraint</c></returns>
    ''' <remarks>Extends the base class implementation.  DO NOT CALL THIS DIRECTLY.  It is
    ''' called as needed from the Model Add method for implementing cross model copies of SOS-level 
    ''' Entities.</remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' copyUID is passed explicitly, so the copy constructor's default does not apply.
        Return New ModelProbabilityConstraint(Me, copyUID)
    End Function

    ''' <summary>
    ''' Creates a copy of this <c>ModelProbabilityConstraint</c> with its 
    ''' <see cref="ModelEntity.Model"/> set to a specified <c>Model</c> instance.
    ''' </summary>                           
    ''' <param name="forModel">The <c>Model</c> to which the clone will belong.  Cannot be 
    ''' <c>Nothing</c>.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <returns>An independent <c>ModelProbabilityConstraint</c>.</returns>
    ''' <remarks>Extends the base class implementation.</remarks>
    Public Overrides Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity
        Return New ModelProbabilityConstraint(Me, forModel, copyUID)
    End Function

#End Region  ' Cloning

#Region "Equality"

    ''' <summary>
    ''' Determines whether this <c>ModelProbabilityConstraint</c> is equal to another 
    ''' <see cref="IEntity"/>.
    ''' </summary>
    ''' <param name="other">The other Entity to check against.</param>                                           
    ''' <param name="idMap">Map to accomodate different IDs of other associated Entities.
    ''' Cannot be <c>Nothing</c>.</param>
    ''' <returns><c>True</c> if this instance is equal to other, <c>False</c> if not.</returns>
    ''' <remarks>Overrides the base class implementation.</remarks>
    Public Overrides Function Equals(ByVal other As IEntity, _
                                     ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True

        ' The type test comes before the base comparison, so another constraint type never
        ' compares equal.
        Dim otherAsConstr As ModelProbabilityConstraint = TryCast(other, ModelProbabilityConstraint)
        If otherAsConstr Is Nothing Then Return False

        Return MyBase.Equals(other, idMap)
    End Function

    ''' <summary>
    ''' Checks equality with a specified Identified object ignoring the UIDs.
    ''' </summary>
    ''' <param name="other">The other Identified to be compared.  May be <c>Nothing</c>.</param>
    ''' <returns><c>True</c> if the two instance are equal ignoring their UIDs, <c>False</c> otherwise.</returns>
    ''' <remarks>This instance overrides the base class method.</remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True

        ' Nothing, or any other identified type, fails this cast and gives False.
        Dim otherAsConstr As ModelProbabilityConstraint = TryCast(other, ModelProbabilityConstraint)
        If otherAsConstr Is Nothing Then Return False

        Return MyBase.NonGUIDEquals(other)
    End Function

#End Region  ' Equality

#Region "Algorithms"

    ' NOTE: Relies on the suboption PROBABILITY vectors
    Public Overrides Function Evaluate(ByVal config As ModelUpgradeConfiguration, Optional ByVal installResp As Boolean = True) As Response
        ' Thrown before any work, so no response is built or installed.
        If config Is Nothing Then Throw New ArgumentNullException("Evaluate method called with null upgrade configuration parameter.")

        ' Periods come from a sorted set, so each AddLastNoConflict call appends after the
        ' previous period in date order.
        Dim periods As IReadOnlySortedIndexSet(Of DateRange) = MyModel.EnumerateTimeframeRanges()

        ' create the period and cumulative result maps
        Dim periodResults As New DateRangeMap(Of sValue)(periods.Count, True)     ' full of 0 for each timeframe
        Dim cumResults As New DateRangeMap(Of sValue)(periods.Count, True)     ' full of 0 for each timeframe

        ' Running product of the per-period probabilities, starting at 1 so the first cumulative
        ' value equals the first period's value. With per-period values 0.9, 0.8 and 1.0, the
        ' cumulative values are 0.9, 0.72 and 0.72. The final 0.72 is also the single value of the
        ' response. With no periods, both maps stay empty and the single value is 1.
        Dim probFactor As sValue = 1

        ' Each period's value is taken at its Lower date. The per-date overload uses that date to
        ' find the suboption in effect and the previous period.
        For Each period As DateRange In periods
            ' Get the probability for this period.
            Dim p_i As sValue = Evaluate(config, period.Lower)

            ' Store the probability for this period
            periodResults.AddLastNoConflict(period, p_i, False)

            ' Update the cumulative probability.
            probFactor = p_i * probFactor

            ' Store the cumulative probability for this period
            cumResults.AddLastNoConflict(period, probFactor, False)
        Next period

        ' Create the result to return.        
        Dim resp As New Response(cumResults, periodResults, probFactor)

        ' With installResp False the response is only returned, and the response stored in config
        ' for this constraint is left unchanged.
        If (installResp) Then
            ' And install it
            config.Response(Me) = resp
        End If
        ' And return it.
        Return resp

    End Function

    ''' <summary>
    ''' Evaluates the current state of the parameters against the model data and returns a 
    ''' value.
    ''' </summary>
    ''' <param name="config">The ModelUpgradeConfiguration providing model state for the evaluation.</param>
    ''' <param name="atDate">The date on which to evaluate.  This is understood to be the data assumed for ALL
    ''' suboptions in the configuration (including the baseline).</param>
    ''' <returns>The value of this constraint.  If the constraint is internally evaluated, 
    ''' it is evaluated using the model data.  The value will be 1.0.</returns>
    ''' <remarks>Relies on the suboption PROBABILITY vectors.</remarks>
    Public Overloads Function Evaluate(ByVal config As ModelUpgradeConfiguration, ByVal atDate As Date) As sValue

        ' The first timeframe date has no previous period. Its suboption is compared against the
        ' option's baseline suboption instead.
        Dim isStartDate As Boolean = (atDate = TimeframeProvider.StartDate)
        ' On the start date this value is never used. The If operator evaluates only the
        ' tech.BaselineSuboption branch, so Date.MinValue is never looked up in config.Upgrades.
        Dim prevDate As Date = If(isStartDate, Date.MinValue, TimeframeProvider.IncrementDate(atDate, -1))

        ' Product over all options. A skipped option leaves pVal unchanged, and with no options
        ' the result is 1.
        Dim pVal As sValue = 1

        ' For every option, not to be used at all, or 
        ' that has only perfect suboptions for this period,
        ' the probabilities are not factored into the calculation.  This can be done because 
        ' perfect suboptions have usability probability = 0 or 1 and implementability
        ' probability = 1 for all times when usability probability 1.  Efficiencies by saving 
        ' the work that would be needed by the look-up and multiplication steps when those
        ' factors are all known to be 1.
        For Each tech As ModelTechnologyOption In config.GetAllOptions()

            ' probability for BASELINE is also counted (it might be implemented, even though
            ' it is not an Upgrade, changing probabilities)

            Dim suboptionInEffect As ModelTechnologySuboption = config.Upgrades(tech)(atDate)

            ' NOTE: when this is checked for on OPTION basis only, some time where all 
            ' suboptions are perfect and so are not applied may not show any difference
            ' when the true underlying probability of an suboption for BASELINE is 
            ' not 1.
            If (Not suboptionInEffect.HasImperfectUseProbabilities) AndAlso _
               (Not suboptionInEffect.HasNonUnityImplProbabilities) Then

                ' A skipped option contributes no factor, the same as multiplying by 1.
                Continue For

            End If  ' perfect suboption skipped

            ' Usability applies in every period where the suboption is imperfect, whether or not
            ' it changed from the previous period.
            pVal *= suboptionInEffect.UsabilityProbability(atDate)

            ' The has NonUnity (unity = 1) ImplProbability SUBOPTION test tells us whether the IMPL PROB ratio will ever
            ' be non-zero.  However, that test may give false positives if the implProb ratio
            ' of the baseline arises during upgrades (from this time.
            Dim baseline As TechnologySuboption = If(isStartDate, tech.BaselineSuboption, config.Upgrades(tech)(prevDate))

            ' if the last suboption (before going into next period) is the same as 
            ' this one, then the implProb is 1 and does not effect the value.  
            ' Therefore it is an unnecessary waste of time to factor that in.
            If suboptionInEffect IsNot baseline Then
                ' Implementability counts only when the suboption differs from the one in effect
                ' before. Example: usability 0.8 and implementability 0.9 give 0.72 in the period
                ' the suboption takes effect. In later periods where it stays in place they give
                ' 0.8.
                pVal *= suboptionInEffect.ImplementabilityProbability(atDate)
            End If

        Next


        ' The result is not clamped here. It stays within 0 to 1 only if every factor does.
        Return pVal

    End Function

#End Region  ' Algorithms

#Region "XML Serialization"
    ''' <summary>
    ''' Deserializes this <c>ModelProbabilityConstraint</c> from XML.
    ''' </summary>
    ''' <param name="typeTag">The type name of this serialized instance.</param>
    ''' <param name="from"> The <see cref="IInputArchiveNode"/> to deserialize from.  
    ''' To deserialize from an <see cref="Opening"/>&lt;TypeTag&gt; XML tag
    ''' its <see cref="Opening.Name">name</see> must match typeTag.To deserialize from
    ''' an attribute its <see cref="Identified.Name">name</see> must match typeTag.
    ''' Cannot be <b>Nothing</b>.</param>
    ''' <param name="forAppVersion">The <see cref="System.Version">Version</see>
    ''' of the serializing application. If <b>Nothing</b> or unspecified, the current
    ''' application version is assumed.</param>
    ''' <param name="errLog">Optional (<b>Nothing</b> by default) <see cref="Log"/>
    ''' on which to log errors if the <see cref="IOutputArchiveNode"/> is for a different version and
    ''' <paramref name="forAppVersion"/> is earlier than a change in the serialization format.
    ''' You should always pass the same log to all calls to Deserialize.  You must
    ''' check <paramref name="errLog"/> to be sure no errors occurred.  Deserialization can still
    ''' succeed with errors logged to <paramref name="errLog"/>, in which case state might not
    ''' be completely recovered.</param>
    ''' <returns>The <paramref name="errLog"/> passed in, or if it was <b>Nothing</b>, then a new
    ''' <b>Log</b> containing any errors that occurred.</returns>
    ''' <remarks>Extends the base class implementation.</remarks>
    Public Overrides Function Deserialize(ByVal typeTag As Object, _
                                          ByVal from As IInputArchiveNode, _
                                          ByVal forAppVersion As Version, _
                                          Optional ByVal errLog As Log = Nothing) As Log
        ' Base deserialization loads Units and StringID from the archive first. Each value is
        ' checked before it is reset, so the log records what the archive held. The reset then
        ' restores the fixed value, because the ChangingUnits and ChangingStringID handlers cancel
        ' every ordinary change.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        ' NOTE: this must happen AFTER base class deserialization.
        ' setting a new value constitutes a change.
        If Units <> ModelProbabilityConstraint.UNITS_FIXED Then
            ' logs error if the value change is not allowed.
            CheckUnits(Units, ModelProbabilityConstraint.UNITS_FIXED, errLog)

            ' force needed changes
            ResetUnits(UNITS_FIXED)
        End If

        ' NOTE: this must happen AFTER base class deserialization.
        ' setting a new value constitutes a change.
        If StringID <> ModelProbabilityConstraint.NAME Then
            ' logs error if the value change is not allowed.
            CheckStringID(StringID, ModelProbabilityConstraint.NAME, errLog)

            ' force needed changes
            ResetStringID(ModelProbabilityConstraint.NAME)
        End If

        Return errLog
    End Function

#End Region  ' XML Serialization

#Region "Content Creation Methods"

    ''' <summary>
    ''' The single value, period and cumulative defaults all use the same three values, each within
    ''' 0 to 1.
    ''' </summary>
    Protected Overrides ReadOnly Property DefaultSingleValueResponseData() As ResponseData
        Get
            ' by default, low = 1, med = 0.9, high = 1.
            ' let seoBeyondObjectiveDefault be ValueBeyondObjective.Medium, with sliderDefault Medium too.
            Return New ResponseFunction.ResponseDataImpl(1, 0.9, 1, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultPeriodResponseData() As ResponseData
        Get
            Return New ResponseFunction.ResponseDataImpl(1, 0.9, 1, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
        End Get
    End Property

    Protected Overrides ReadOnly Property DefaultCumulativeResponseData() As ResponseData
        Get
            Return New ResponseFunction.ResponseDataImpl(1, 0.9, 1, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
        End Get
    End Property

#End Region  ' Content Creation Methods

#Region "Event Handlers"

    ''' <summary>
    ''' Handles <see cref="IStringIdentified.ChangingStringID">Changing StringID event</see>
    ''' by cancelling changes to the string ID.
    ''' </summary>
    ''' <param name="who">The ModelProbabilityConstraint whose StringID is changing.</param>
    ''' <param name="args">A <see cref="ReasonedCancelEventArgs(Of String)">ModifyingValueEventArgs(Of String)</see>
    ''' event arguments class containing the old and new string ID values.</param>
    ''' <remarks>Bound by the constructor.</remarks>
    Private Sub me_ChangingStringID(ByVal who As IStringIdentified, ByVal args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
        ' May throw if args is nothing, but is never supposed to be that way.
        args.CancelWithReason("The " + Me.TypeName + " name is fixed.  While some " + _
                              "of its properties can be changed, its name cannot.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Handles <see cref="ResponseFunction.ChangingUnits">Changing Units event</see>
    ''' by disallowing changes to the units.
    ''' </summary>
    ''' <param name="who">The ResponseFunction whose units are changing.</param>
    ''' <param name="args">A <see cref="SimpleModifyingValueEventArgs(Of String)">
    ''' ModifyingValueEventArgs(Of String)</see>
    ''' event arguments class containing the old and new units values.</param>
    ''' <remarks>Bound by the constructor.  All responses of a sensor function are required to have the same 
    ''' units value as the parent function - see <see cref="ResponseFunction.Units"/> for details about the 
    ''' units properties of a function.</remarks>
    Private Sub me_ChangingUnits(ByVal who As ResponseFunction, ByVal args As ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingUnits
        ' May throw if args is nothing, but is never supposed to be that way.
        args.CancelWithReason("The " + Me.TypeName + " units are fixed.  While " + _
                              "some of its properties can be changed, its units cannot.", LogCategories.Error)
    End Sub

    ''' <summary>
    ''' Handles <see cref="ResponseFunction.ChangingSingleValueResponseData">Changing Single Data event</see>
    ''' by disallowing values not on the [0, 1] interval for the <see cref="Response.Limit"/> and 
    ''' <see cref="Response.Objective"/> of the new response.
    ''' </summary>
    ''' <param name="sender">The ResponseFunction whose value is changing.</param>
    ''' <param name="args">A <see cref="ModifyingValueEventArgs(Of Response)">
    ''' ModifyingValueEventArgs(Of Response)</see>
    ''' event arguments class containing the old and new Response values.</param>
    ''' <remarks>Bound by the constructor.  Percent responses must be on the 0 to 1 (0% to 100%) interval.</remarks>
    Private Sub me_ChangingSingleValueResponseData(ByVal sender As ResponseFunction, ByVal args As ModifyingValueEventArgs(Of ResponseData)) Handles MyBase.ChangingSingleValueResponseData
        ' A Nothing response passes unchecked, and only a present value is held to the 0 to 1
        ' range. Bounds are inclusive, so exactly 0 and exactly 1 are accepted. The four tests are
        ' separate If blocks, not ElseIf. A response with both a bad limit and a bad objective is
        ' therefore cancelled with two reasons.
        If args.NewValue Is Nothing Then Return

        ' validate the limit
        If args.NewValue.Limit < 0 Then
            args.CancelWithReason("The limit value of the total probability constraint cannot be " + _
                                  "less than 0.0 (0%).", LogCategories.Error)
        End If

        If args.NewValue.Limit > 1 Then
            args.CancelWithReason("The limit value of the total probability constraint cannot be " + _
                                  "greater than 1.0 (100%).", LogCategories.Error)
        End If


        ' validate the objective
        If args.NewValue.Objective < 0 Then
            args.CancelWithReason("The objective value of the total probability constraint cannot be " + _
                                  "less than 0.0 (0%).", LogCategories.Error)
        End If

        If args.NewValue.Objective > 1 Then
            args.CancelWithReason("The objective value of the total probability constraint cannot be " + _
                                  "greater than 1.0 (100%).", LogCategories.Error)
        End If

    End Sub

    ''' <summary>
    ''' Handles <see cref="ResponseFunction.ChangingCumulativeResponseData">Changing Cumulative Data event</see>
    ''' and <see cref="ResponseFunction.ChangingPeriodResponseData">Changing Period Data event</see>
    ''' by disallowing values not on the [0, 1] interval for the <see cref="Response.Limit"/> and 
    ''' <see cref="Response.Objective"/> of the new response.
    ''' </summary>
    ''' <param name="sender">The ResponseFunction whose value is changing.</param>
    ''' <param name="args">A <see cref="ModifyingDependentValueEventArgs(Of DateRange, Response)">
    ''' ModifyingValueEventArgs(Of DateRange, Response)</see>
    ''' event arguments class containing the old and new Response values.</param>
    ''' <remarks>Bound by the constructor.  Percent responses must be on the 0 to 1 (0% to 100%) interval.</remarks>
    Private Sub me_ChangingTimeBasedResponseData(ByVal sender As ResponseFunction, ByVal args As ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) _
        Handles MyBase.ChangingCumulativeResponseData, MyBase.ChangingPeriodResponseData
        ' Applies the same 0 to 1 rule as the single value handler to each period or cumulative
        ' entry as it changes. The DateRange key itself is not checked.
        If args.NewValue Is Nothing Then Return

        ' validate the limit
        If args.NewValue.Limit < 0 Then
            args.CancelWithReason("The limit values of the total probability constraint cannot be " + _
                                  "less than 0.0 (0%).", LogCategories.Error)
        End If

        If args.NewValue.Limit > 1 Then
            args.CancelWithReason("The limit values of the total probability constraint cannot be " + _
                                  "greater than 1.0 (100%).", LogCategories.Error)
        End If


        ' validate the objective
        If args.NewValue.Objective < 0 Then
            args.CancelWithReason("The objective values of the total probability constraint cannot be " + _
                                  "less than 0.0 (0%).", LogCategories.Error)
        End If

        If args.NewValue.Objective > 1 Then
            args.CancelWithReason("The objective values of the total probability constraint cannot be " + _
                                  "greater than 1.0 (100%).", LogCategories.Error)
        End If

    End Sub

#End Region  ' Event Handlers

#Region "Constructors"

    ''' <summary>
    ''' Creates a new, default <c>ModelProbabilityConstraint</c>.
    ''' </summary>
    ''' <param name="model">The <c>Model</c> to which the Entity will belong.  Cannot be <c>Nothing</c>.</param>
    ''' <remarks>A probabiliy constraint is internally evaluated.</remarks>
    Public Sub New(ByVal model As Model)
        ' Sets Maximize, and of the three response flags only the single value response is on.
        ' This is the reverse of the cost constraint's period and cumulative setup. Defaults for
        ' all three kinds are still installed below.
        MyBase.New(model, ModelProbabilityConstraint.NAME, _
                   ModelProbabilityConstraint.UNITS_FIXED, _
                   ImprovementType.Maximize, _
                   False, _
                   False, _
                   True, ResponseFunction.EvaluationModeEnum.Internal)

        ' Set defaults, ALLOW change of them.
        InstallAllDefaultResponseData()

    End Sub

    ''' <summary>
    ''' Create a new <c>ModelProbabilityConstraint</c>, belonging to a specidfied 
    ''' <c>Model</c> and initialized to the values specified in a prototype record.
    ''' </summary>
    ''' <param name="proto">The <c>ModelConstraintPrototype</c> record containing
    ''' the initial values.</param>
    ''' <param name="forModel">The <c>Model</c> instance to which 
    ''' this <c>ModelProbabilityConstraint</c> belongs.  Cannot be <c>Nothing</c>.</param>
    ''' <remarks>This constructor is usually called from within the <see cref="Model.CreateConstraint"/> 
    ''' method of the containing <c>Model</c>.</remarks>
    Public Sub New(ByVal proto As Model.ConstraintPrototype, ByVal forModel As Model)

        ' All settings, the StringID and units included, are taken from the prototype as given.
        MyBase.New(forModel, proto.StringID, proto.Units, _
                   proto.ImprovementType, proto.UsePeriodResponses, _
                   proto.UseCumulativeResponses, proto.UseSingleValueResponse, ResponseFunction.EvaluationModeEnum.Internal)

    End Sub

    ''' <summary>
    ''' Copy constructor for a <c>ModelProbabilityConstraint</c> being added to a specific
    ''' <see cref="Model"/>, optionally specifying whether 
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.
    ''' </summary>
    ''' <param name="copy">The <c>ModelProbabilityConstraint</c> instance to copy.</param>
    ''' <param name="forModel"><c>Model</c> to which the ModelProbabilityConstraint will belong. Cannot Be Nothing.</param>
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.  DO NOT CALL THIS DIRECTLY.  It is
    ''' called as needed from the Model Add method for implementing cross model copies of SOS-level 
    ''' Entities.</remarks>
    Public Sub New(ByVal copy As ModelProbabilityConstraint, _
                   ByVal forModel As Model, _
                   Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)

    End Sub

    ''' <summary>
    ''' Copy constructor allowing optional copy of <see cref="GUIDKeyedEntity.UID"/>.
    ''' </summary>
    ''' <param name="copy">The <c>ModelProbabilityConstraint</c>
    ''' instance to copy.</param>                             
    ''' <param name="copyUID">(Optional) If <c>True</c>
    ''' <see cref="GUIDKeyedEntity.UID"/> s are copied.  Otherwise (default) 
    ''' they are initialized as newly instantiated.</param>
    ''' <remarks>Extends the base class implementation.  DO NOT Call Directly.</remarks>
    Public Sub New(ByVal copy As ModelProbabilityConstraint, _
                   Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

    End Sub

#End Region  ' Constructors

End Class   ' Public NotInheritable Class ModelProbabilityConstraint
