Imports System.Linq

Imports Common
Imports Common.Collections
Imports Common.DateRangeData
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Represents a probability constraint for a particular Echelon.
''' </summary>
''' <remarks>Currently does not support a single value response.</remarks>
<TypeNameAttribute("echelon total probability constraint")>
Public Class EchelonProbabilityConstraint
   Inherits EchelonConstraint

   ''' <summary>
   ''' Fixed units. Deserialize resets any other loaded value to this, and me_ChangingUnits cancels
   ''' every edit.
   ''' </summary>
   Public Const UNITS_FIXED As String = "% (Fraction)"
   ''' <summary>
   ''' Fixed name, enforced the same way as the units.
   ''' </summary>
   Public Const NAME As String = "Total Probability"

   ' An enumeration of all the errors this class can generate.
   Private Enum ERRS
      BAD_IMP_TYPE
      BAD_UNITS
      BAD_NAME
   End Enum

   ''' <summary>
   ''' Shared by all instances and filled once by the shared constructor.
   ''' </summary>
   Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(EchelonProbabilityConstraint), False)
   ''' <summary>
   ''' Each ERRS value needs a prototype here before AddEntryIf can use it.
   ''' </summary>
   Shared Sub New()
      LOGENTMGR.Prototype(ERRS.BAD_IMP_TYPE) =
         MakePrototype(LogCategories.WARNING,
                       "An improvement type of Minimize for {0} is generally not desirable.",
                       "While there is no algorithmic problem with attempting to minimize a probability value, since it is so unusual in practice, this warning is generated.  " &
                       "If this is the intent, then this warning can be safely ignored.",
                       "The type and name of the constraint.")
      LOGENTMGR.Prototype(ERRS.BAD_UNITS) = MakePrototype(LogCategories.WARNING, "The loaded units for the {0} were ""{1}"".  The units are now required to be ""{2}"" and so have been reset.",
                                                          "The probability constraint units cannot be changed.  An attempt to modify the input file directly (outside of TMO) will generate this warning.",
                                                          "The type of the constraint.", "The read in units.", "The required units that will be used instead of the read in ones.")
      LOGENTMGR.Prototype(ERRS.BAD_NAME) = MakePrototype(LogCategories.WARNING, "The loaded name for the {0} were ""{1}"".  The name is now required to be ""{2}"" and so has been reset.",
                                                         "The probability constraint name cannot be changed.  An attempt to modify the input file directly (outside of TMO) will generate this warning.",
                                                         "The type of the constraint.", "The read in name.", "The required name that will be used instead of the read in one.")
   End Sub

   ''' <summary>
   ''' Gets the type name of this type from its TypeNameAttribute.
   ''' </summary>
   Public Overrides ReadOnly Property TypeName As String
      Get
         Return GetTypeName(Of EchelonProbabilityConstraint)(Me, "Name")
      End Get
   End Property

   ''' <summary>
   ''' Appends to the given list prototypes for every type of log entry this class uses.
   ''' </summary>
   ''' <param name="into">The list to which the prototypes will be appended.</param>
   ''' <remarks>This method is for documentation/resource generation only and has no impact on the run-time behavior of the entity.</remarks>
   Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
      ' Base prototypes first, then this class's own.
      MyBase.GetEntryPrototypes(into)
      into.AddRange(LOGENTMGR.AllPrototypes)
   End Sub

   ''' <summary>
   ''' Registers all log entry types used by this class and its superclasses.
   ''' </summary>
   ''' <param name="reg">The registry with which the log entries are to be registered.</param>
   Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
      ' Constraint's entries are registered before this class's own.
      Constraint.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(reg)
   End Sub

   ''' <summary>
   ''' Minimize is allowed and only warned about. The base check still decides the result.
   ''' </summary>
   Public Overrides Function TestImprovementType(potential As ImprovementType, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)
      If potential = ImprovementType.MINIMIZE Then LOGENTMGR.AddEntryIf(ERRS.BAD_IMP_TYPE, errLog, Me, TMODriver.LogEntryRegistry, GetTypeAndIDString())
      Return MyBase.TestImprovementType(potential, errLog)
   End Function

   ''' <summary>
   ''' Creates a new echelon probability constraint that is independent of the original but is identical to the original in every way 
   ''' except however it differs as a result of the ID being copied or not.
   ''' </summary>
   ''' <param name="copyUID">True if the UID should be copied and false otherwise.</param>
   ''' <returns>the clone.</returns>
   Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
      ' By default the clone gets a new UID and stays on this constraint's echelon.
      Return New EchelonProbabilityConstraint(Me, copyUID)
   End Function

   ''' <summary>
   ''' Clones this <see cref="EchelonProbabilityConstraint">echelon probability constraint</see>
   ''' so that the clone's parent is the given echelon.
   ''' </summary>
   ''' <param name="forEch">The (<see cref="Echelon.Clone">clone of the</see>) echelon for which the returned
   '''   <see cref="EchelonProbabilityConstraint">echelon probability constraint</see> is to be returned.
   '''   If Nothing, the clone will not be tied to a specific echelon.</param>
   ''' <returns>The cloned echelon probability constraint.</returns>
   Public Overrides Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity
      Return New EchelonProbabilityConstraint(Me, forEch, copyUID)
   End Function

   ''' <summary>
   ''' The reference check comes first. TryCast limits equality to two probability constraints.
   ''' </summary>
   Public Overrides Function Equals(obj As Object) As Boolean
      If (obj Is Me) Then Return True
      Dim c As EchelonProbabilityConstraint = TryCast(obj, EchelonProbabilityConstraint)
      Return Not c Is Nothing AndAlso Me = c
   End Function

   ''' <see cref="Entity.Equals(IEntity, GUIDMapManager)"/>
   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonProbabilityConstraint = TryCast(other, EchelonProbabilityConstraint)
      ' The type test keeps other constraint types with equal base data from matching.
      Return Not c Is Nothing AndAlso MyBase.Equals(other, idMap)
   End Function

   ''' <see cref="IUniquelyIdentifed.NonGUIDEquals(IUniquelyIdentifed)"/>
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If (other Is Me) Then Return True
      Dim c As EchelonProbabilityConstraint = TryCast(other, EchelonProbabilityConstraint)
      Return Not c Is Nothing AndAlso MyBase.NonGUIDEquals(other)
   End Function

   ''' <see cref="ModelConstraint.Evaluate(SOSUpgradeConfiguration, Response.MappableDataType, Boolean)"/>
   Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
      ' A configuration is required. No default is substituted for Nothing.
      If (config Is Nothing) Then Throw New ArgumentNullException("Evaluate method called with null upgrade configuration parameter.")

      ' The lookup also yields the response set that a result is installed into at the end.
      Dim echRespSet As EchelonResponseSet = Nothing
      ' If not for the right echelon just return.
      If Not config.EchelonResponses.TryGetValue(myEchelon, echRespSet) Then Return Nothing

      ' The product starts at 1.0 so that multiplying leaves it unchanged when nothing
      ' contributes. Both maps hold 1.0 over the provider's full date range, and the scalar is 1.0
      ' too.
      Dim noData As New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)
      Dim ones As New DateRangeMap(Of Double)(mySOS.NumTimeIntervals, True)
      noData.AddLastNoConflict(myTimeProvider.DateRange(), 1.0, False)
      ones.AddLastNoConflict(myTimeProvider.DateRange(), 1.0, False)
      Dim noR As Response = New Response(ones, noData, 1.0)
      ' Each selected contributor multiplies the running product per time period. For example, 0.9
      ' and 0.8 in one period give 0.72. With no selected contributors, the result stays 1.0
      ' everywhere.
      For Each mc As ModelConstraint In ContributingModelConstraints()
         ' An unselected model constraint is skipped, acting as a factor of 1.
         If Not mc.IsSelected Then Continue For
         Dim mdl As Model = mc.Model
         ' A selected constraint on an unselected model is skipped too.
         If Not mdl.IsSelected Then Continue For
         Dim mcvec As ModelUpgradeConfiguration = config(mdl)
         Dim r As Response = mcvec.Response(mc)
         ' A response already in the model's configuration is reused, and the constraint is
         ' evaluated only when none is there.
         If r Is Nothing Then r = mc.Evaluate(mcvec)
         ' Merging in place, so noR accumulates the product across both loops.
         Response.MergeInPlaceByMultiply(noR, r, myTimeProvider)
      Next mc
      ' Echelon-level contributors are folded in after the model-level ones, into the same
      ' product.
      For Each ech As EchelonConstraint In ContributingEchelonConstraints()
         If Not ech.IsSelected Then Continue For
         Dim childEch As Echelon = ech.Echelon
         Dim rvec As EchelonResponseSet = config.EchelonResponses(childEch)
         Dim r As Response = rvec.Response(ech)
         ' A missing child response is computed from the whole configuration, descending into the
         ' child echelon.
         If r Is Nothing Then r = ech.Evaluate(config)

         Response.MergeInPlaceByMultiply(noR, r, myTimeProvider)
      Next ech

      ' With installResp False, the result is only returned and the stored response set is left
      ' unchanged.
      If installResp Then echRespSet.Response(Me) = noR

      Return noR
   End Function

   ''' <see cref="EchelonConstraint">EchelonConstraint.Deserialize</see>
   Public Overrides Function Deserialize(typeTag As Object, from As Serialization.IInputArchiveNode, forAppVersion As System.Version, Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
      ' Units are checked before the name. Both are read by the base first and then forced back to
      ' their fixed values.
      If (Units() <> UNITS_FIXED) Then
         ' Logged before the reset so the message can show the loaded units.
         LOGENTMGR.AddEntryIf(ERRS.BAD_UNITS, errLog, Me, TMODriver.LogEntryRegistry, TypeName, Units, UNITS_FIXED)
         ResetUnits(UNITS_FIXED)
      End If
      ' Same pattern as the units: log the loaded name, then reset it.
      If (StringID() <> NAME) Then
         LOGENTMGR.AddEntryIf(ERRS.BAD_NAME, errLog, Me, TMODriver.LogEntryRegistry, TypeName, StringID, NAME)
         ResetStringID(NAME)
      End If
      Return errLog
   End Function

   ''' <summary>
   ''' Gets the default single value response data for this evaluator.
   ''' </summary>
   ''' <returns>This always returns new ResponseDataImpl(1.0, 0.9, 1.0, StiffnessLevel.Medium, ValueBeyondObjective.Medium).</returns>
   Protected Overrides ReadOnly Property DefaultSingleValueResponseData As ResponseData
      Get
         ' All three numbers lie within the 0 to 1 range that the change handlers enforce.
         Return New ResponseFunction.ResponseDataImpl(1.0, 0.9, 1.0, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
      End Get
   End Property

   ''' <summary>
   ''' Gets the default period value response data for this evaluator.
   ''' </summary>
   ''' <returns>This always returns new ResponseDataImpl(1.0, 0.9, 1.0, StiffnessLevel.Medium, ValueBeyondObjective.Medium).</returns>
   Protected Overrides ReadOnly Property DefaultPeriodResponseData As ResponseData
      Get
         ' Same values as the single-value default, inside the 0 to 1 range.
         Return New ResponseFunction.ResponseDataImpl(1.0, 0.9, 1.0, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
      End Get
   End Property

   ''' <summary>
   ''' Gets the default cumulative value response data for this evaluator.
   ''' </summary>
   ''' <returns>This always returns new ResponseDataImpl(1.0, 0.9, 1.0, StiffnessLevel.Medium, ValueBeyondObjective.Medium).</returns>
   Protected Overrides ReadOnly Property DefaultCumulativeResponseData As ResponseData
      Get
         ' Same values as the period default, inside the 0 to 1 range.
         Return New ResponseFunction.ResponseDataImpl(1.0, 0.9, 1.0, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium)
      End Get
   End Property

   Private Sub me_ChangingStringID(who As IStringIdentified, args As Events.ModifyingValueEventArgs(Of String)) Handles MyBase.ChangingStringID
      ' This cancels every rename regardless of the new value.
      args.CancelWithReason("The " & TypeName() & " name is fixed.  While some of its properties can be changed, its name cannot.")
   End Sub

   Private Sub me_ChangingUnits(who As ResponseFunction, args As Events.ModifyingValueEventArgs(Of String)) Handles Me.ChangingUnits
      ' This cancels every units change, even one to UNITS_FIXED.
      args.CancelWithReason("The " & TypeName() & " units are fixed.  While some of its properties can be changed, its units cannot.")
   End Sub

   ''' <summary>
   ''' Nothing passes unchecked. Otherwise both Limit and Objective must lie in 0 to 1 inclusive.
   ''' For example, 1.0 is accepted and 1.01 is cancelled.
   ''' </summary>
   Private Sub me_ChangingSingleValueLimit(sender As ResponseFunction, args As Events.ModifyingValueEventArgs(Of ResponseData)) Handles Me.ChangingSingleValueResponseData
      If args.NewValue Is Nothing Then Return
      ' The checks are independent, so a value can trigger more than one cancellation.
      If (args.NewValue.Limit < 0) Then args.CancelWithReason("The limit value of the total probability constraint cannot be less than 0.0 (0%).")
      If (args.NewValue.Limit > 1) Then args.CancelWithReason("The limit value of the total probability constraint cannot be greater than 1.0 (100%).")
      If (args.NewValue.Objective < 0) Then args.CancelWithReason("The objective value of the total probability constraint cannot be less than 0.0 (0%).")
      If (args.NewValue.Objective > 1) Then args.CancelWithReason("The objective value of the total probability constraint cannot be greater than 1.0 (100%).")
   End Sub

   ''' <summary>
   ''' One handler covers both period and cumulative data, with the same 0 to 1 inclusive bounds.
   ''' </summary>
   Private Sub me_ChangingTimeBasedResponseData(sender As ResponseFunction, args As Events.ModifyingDependentValueEventArgs(Of DateRange, ResponseData)) Handles Me.ChangingCumulativeResponseData, Me.ChangingPeriodResponseData
      ' Nothing passes unchecked.
      If args.NewValue Is Nothing Then Return
      If (args.NewValue.Limit < 0) Then args.CancelWithReason("The limit values of the total probability constraint cannot be less than 0.0 (0%).")
      If (args.NewValue.Limit > 1) Then args.CancelWithReason("The limit values of the total probability constraint cannot be greater than 1.0 (100%).")
      If (args.NewValue.Objective < 0) Then args.CancelWithReason("The objective values of the total probability constraint cannot be less than 0.0 (0%).")
      If (args.NewValue.Objective > 1) Then args.CancelWithReason("The objective values of the total probability constraint cannot be greater than 1.0 (100%).")
   End Sub

   ''' <summary>
   ''' Simple ctor that initializes this new constraint to its default values.
   ''' </summary>
   ''' <param name="forEch">The parent for this constraint.</param>
   Public Sub New(forEch As Echelon)
      ' Defaults to Maximize, the improvement type that raises no warning.
      Me.New(forEch, ImprovementType.MAXIMIZE, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
   End Sub

   ''' <summary>
   ''' Ctor.
   ''' </summary>
   ''' <param name="forEch">The parent for this constraint.</param>
   ''' <param name="improvementType">The improvement type.</param>
   ''' <param name="usePeriodResps">Flag indicating whether responses for individual time periods should be used (true) or not (false).</param>
   ''' <param name="useCumulativeResps">Flag indicating whether cumulative responses should be used (true) or not (false).</param>
   ''' <param name="useSingleValResps">Flag indicating whether a single value response should be used (true) or not (false).</param>
   ''' <param name="evalMode">The <see cref="EvaluationModeEnum">evaluation mode</see> to use for this response.</param>
   Public Sub New(forEch As Echelon, improvementType As ImprovementType, Optional usePeriodResps As Boolean = True,
                  Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = False,
                  Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
      ' Name and units are always the fixed constants, so this constructor takes no units.
      MyBase.New(forEch, NAME, UNITS_FIXED, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
   End Sub

   ''' <summary>
   ''' Initializes this constraint from the given prototype.
   ''' </summary>
   ''' <param name="proto">The prototype to use as the basis for this echelon constraint.</param>
   ''' <param name="forEchelon">The echelon for which this constraint is created.</param>
   Public Sub New(proto As Echelon.ConstraintPrototype, forEchelon As Echelon)
      ' Name and units come from the prototype here rather than from NAME and UNITS_FIXED.
      MyBase.New(forEchelon, proto.StringID, proto.Units, proto.ImprovementType, proto.UsePeriodResponses, proto.UseCumulativeResponses, proto.UseSingleValueResponse, ResponseFunction.EvaluationModeEnum.Internal)
   End Sub

   ''' <summary>
   ''' Copy ctor.
   ''' </summary>
   ''' <param name="copy">The thing being copied.</param>
   ''' <param name="forEch">The <see cref="Echelon.Clone">clone of the</see>
   '''   <see cref="EchelonConstraint.[Echelon]">echelon</see> for which the cloned 
   '''   <paramref name="copy">constraint</paramref> is being created.</param>
   ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
   Public Sub New(copy As EchelonProbabilityConstraint, forEch As Echelon, Optional copyUID As Boolean = True)
      ' copyUID defaults to True here but to False in the other copy constructor and in Clone.
      MyBase.New(copy, forEch, copyUID)
   End Sub

   ''' <summary>
   ''' Copy ctor.
   ''' </summary>
   ''' <param name="copy">The thing being copied.</param>
   ''' <param name="copyUID">Flag indicating whether the new constraint should have the same UID as the one being copied.</param>
   Public Sub New(copy As EchelonProbabilityConstraint, Optional copyUID As Boolean = False)
      ' The copy stays attached to the original's echelon.
      Me.New(copy, copy.Echelon, copyUID)
   End Sub

End Class
