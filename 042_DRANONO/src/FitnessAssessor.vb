' Abstract base for assessors that turn response-function responses into fitness numbers, scaling
' each raw value with an assigned Normalizer. Subclasses supply the abstract AssessFitness
' overloads. The shared ComputeFitness path walks a response's cumulative, period and single
' values, weights each normalized value by its span in years and by its relative importance, and
' folds the results with an add or multiply operator. Changes to the normalizer and to the install
' flag raise events carrying undo packs. Health checks, equality, serialization and reference
' handling also cover the owned normalizer. FitnessContribution dereferences the normalizer
' directly, and VerifyUsability logs an error when none is assigned.
Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util.UtilFuncs
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Util

''' <summary>
''' Base class for system fitness evaluators.  
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("fitness assessor")> _
Public MustInherit Class FitnessAssessor
Inherits Entity

#Region "Static Fields"

''' <summary>
''' Tag used to denote overall fitness when assessing a configuration.
''' </summary>
''' <remarks></remarks>
Public Const OVERALL_FITNESS_TAG As String = "Overall Fitness"

''' <summary>Log entries for the FitnessAssessor</summary>
Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer)

''' <summary>
''' Reflection handles cached once, so the undo records built by the property setters can name the
''' property being changed.
''' </summary>
Private Shared ReadOnly NORM_PROP As PropertyInfo
Private Shared ReadOnly INST_INDIV_RF_FITS_PROP As PropertyInfo

#End Region

#Region "Static Constructor"

''' <summary>Initializes the log entry manager under static init semantics</summary>
Shared Sub New()
    ' Type.EmptyTypes selects the parameterless property. InstallIndividualRFFitnesses also has an
    ' indexed overload taking an IUndoPack, so looking it up by name alone would be ambiguous.
    NORM_PROP = GetType(FitnessAssessor).GetProperty("Normalizer", Type.EmptyTypes)
    INST_INDIV_RF_FITS_PROP = GetType(FitnessAssessor).GetProperty("InstallIndividualRFFitnesses", Type.EmptyTypes)

    LOGENTMGR = New LogEntryManager(Of Integer)(GetType(FitnessAssessor), False)

    ' The {0} placeholder is filled by CheckHasNormalizer with the assessor's type and ID string,
    ' first letter upper-cased.
    LOGENTMGR.Prototype(ERRS.NULL_NORMALIZER) = MakePrototype(LogCategories.Error,
                 "{0} has not been assigned a normalizer.  One must be supplied in order " & _
                 "for this assessor to function.",
                 "The fitness assessor has no normalizer to use in scaling raw values.  " & _
                 "One must be assigned or fitnesses cannot be assessed.",
                "The type and name of the fitness assessor.")
    LOGENTMGR.AssertEntityType(GetType(FitnessAssessor))
End Sub

''' <summary>
''' Keys into LOGENTMGR for this class's own log entries.
''' </summary>
Private Enum ERRS
    NULL_NORMALIZER
End Enum

#End Region


#Region "Events"

''' <summary>Prototype Event for handling a data class changing its Normalizer value via <see cref="Normalizer"/>.</summary>
''' <param name="sender">The data class changing its value.</param>
''' <param name="e">The event parameters.</param>
''' <remarks></remarks>
Public Event ChangedNormalizer As EventHandler(Of FitnessAssessor, ModifiedValueWithUndoEventArgs(Of Normalizer))

''' <summary>Prototype Event for handling a data class attempting to change its value via
''' <c>InstallIndividualRFFitnesses</c>.</summary>
''' <param name="sender">The data class attempting to change its value.</param>
''' <param name="e">The event parameters, providing both the proposed change, and a means of rejecting 
''' the change.</param>
''' <remarks></remarks>
Public Event ChangingInstallIndividualRFFitnesses As EventHandler(Of FitnessAssessor, ModifyingValueEventArgs(Of Boolean))

''' <summary>Prototype Event notifying that the value of a data class has received a requested change and is about to
''' make that change in its value.</summary>
''' <param name="sender">The data class about to receive a changed value.</param>
''' <param name="e">The event parameters, providing values before and after the change, and a means to reject the change.</param>
Public Event AfterChangingInstallIndividualRFFitnesses As EventHandler(Of FitnessAssessor, ModifyingValueEventArgs(Of Boolean))

''' <summary>Prototype Event for handling a data class changing its value via <c>InstallIndividualRFFitnesses</c>.</summary>
''' <param name="sender">The data class changing its value.</param>
''' <param name="e">The event parameters, including a undo pack that can be used to reverse the change.</param>
''' <remarks></remarks>
Public Event ChangedInstallIndividualRFFitnesses As EventHandler(Of FitnessAssessor, ModifiedValueWithUndoEventArgs(Of Boolean))

''' <summary>Prototype Event for handling a data class when a change to its value is canceled via 
''' <c>InstallIndividualRFFitnesses</c>.</summary>
''' <param name="sender">The data class which was unable to perform the value change.</param>
''' <param name="e">The event parameters providing the proposed change.</param>
Public Event ChangeInstallIndividualRFFitnessesCanceled As EventHandler(Of FitnessAssessor, ModifyValueCanceledEventArgs(Of Boolean))

#End Region


#Region "Fields"

''' <summary>
''' Normalizer used by the assessor to scale raw response values.
''' </summary>
''' <remarks></remarks>
Protected WithEvents myNorm As Normalizer

''' <summary>
''' Defaults to True, which matches the fallback Deserialize uses when the archive lacks the value.
''' </summary>
Private _instIndivRFFits As Boolean = True

#End Region

#Region "Entity step implementation"

''' <summary>
''' The base class's prototypes are added before this class's, so the list runs from base to
''' derived.
''' </summary>
Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)

    into.AddRange(LOGENTMGR.AllPrototypes)
End Sub

''' <summary>
''' Shadows the Entity version so a single call registers both the base entries and this class's
''' entries.
''' </summary>
Public Overloads Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(reg)
    LOGENTMGR.RegisterAllEntries(reg)
End Sub

#End Region

#Region "Polymorphic Enforcements"

Public Overrides ReadOnly Property TypeName() As String
    Get
        Return GetTypeName(Me, "Name")
    End Get
End Property

#End Region

#Region "Properties and Accessors"

''' <summary>
''' Unlike InstallIndividualRFFitnesses, this setter raises no changing event, so listeners cannot
''' veto a new normalizer; they are only told afterwards.
''' </summary>
Public Property Normalizer() As Normalizer
    Get
        Return myNorm
    End Get
    Set(ByVal newNormalizer As Normalizer)
        ' Reference comparison, so assigning the same instance again raises no event and records
        ' no undo.
        If newNormalizer Is myNorm Then Return

        Dim oldNormalizer As Normalizer = myNorm

        myNorm = newNormalizer

        ' "None" stands in for a missing normalizer in the undo description.
        Dim oldNorm =
            (If(oldNormalizer Is Nothing, "None", oldNormalizer.StringID))

        Dim newNormID =
            (If(myNorm Is Nothing, "None", newNormalizer.StringID))

        ' The undo record keeps the old and new instances against NORM_PROP, so reversing it
        ' restores the previous normalizer through this same property.
        Dim change = New UndoPack(New UndoablePropertyChange(Me, NORM_PROP, oldNormalizer, myNorm, _
                "Change of normalizer from " & oldNorm & " to " & newNormID & "."), "")

        RaiseEvent ChangedNormalizer(Me, New ModifiedValueWithUndoEventArgs(Of Normalizer)(oldNormalizer, myNorm, change))
    End Set
End Property


''' <summary>
''' Flag denoting whether or not the individual response function fitnesses will be installed upon assessment.
''' </summary>
''' <remarks></remarks>
Public Property InstallIndividualRFFitnesses() As Boolean
    Get
        Return _instIndivRFFits
    End Get
    Set(ByVal value As Boolean)
        ' Builds an undo pack describing the change from the current value, then delegates to the
        ' indexed overload, which performs the actual change.
        InstallIndividualRFFitnesses(BuildChangeUndoPack(Of Boolean)("install individual response function fitnesses",
                                Me, _instIndivRFFits, value)) = value
    End Set
End Property

Public WriteOnly Property InstallIndividualRFFitnesses(ByVal undos As IUndoPack) As Boolean
    Set(ByVal value As Boolean)
        ' Receives the hidden delegate fields behind the four events. Per their declarations, the
        ' Changing and AfterChanging handlers may reject the change, and the Canceled event
        ' reports a rejection. The undo record is tied to the cached parameterless property.
        UndoManager.ExecuteUndoablePropertyChange(Me, "InstallIndividualRFFitnesses", _instIndivRFFits, value, _
            ChangingInstallIndividualRFFitnessesEvent, AfterChangingInstallIndividualRFFitnessesEvent, _
            ChangedInstallIndividualRFFitnessesEvent, ChangeInstallIndividualRFFitnessesCanceledEvent, _
            Sub(s) RaisePropertyChanged(s), INST_INDIV_RF_FITS_PROP, _
            "Install Individual Response Function Fitnesses change", String.Empty, undos)
    End Set
End Property

''' <summary>
''' Validates the current value through the overridable test, so subclasses add their rules in one
''' place.
''' </summary>
Public Overridable Function CheckInstallIndividualRFFitnesses(Optional ByVal errLog As Log = Nothing) As Log
    Return TestInstallIndividualRFFitnesses(InstallIndividualRFFitnesses, errLog)
End Function

Public Overridable Function TestInstallIndividualRFFitnesses( _
                ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
    ' The base accepts either value and returns the log from ValidateLog without adding entries.
    Return ValidateLog(errLog)
End Function

#End Region

#Region "Assessment Methods"

Public MustOverride Function AssessFitness(ByVal sosConfig As SOSUpgradeConfiguration, _
                                           ByVal rfGroups As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup), _
                                           Optional ByVal errLog As Log = Nothing) As Log

Public MustOverride Function AssessFitness(ByVal sosConfig As SOSUpgradeConfiguration, _
                        ByVal rfGroup As ResponseFunctionGroup, Optional ByVal errLog As Log = Nothing) As Log
''' <summary>
''' Scores a single response against a single response function as a plain number, with no logging.
''' </summary>
Public MustOverride Function AssessFitness(ByVal respFunc As ResponseFunction, ByVal resp As Response) As Double


''' <summary>
''' ReadOnly property for querying which individual response function responses were accounted for 
''' when assessing a configuration's global SOS fitness.
''' </summary>
''' <remarks></remarks>
Public MustOverride ReadOnly Property ResponsesInstalled() As Common.Collections.IReadOnlyDictionary(Of String, String)

''' <summary>
''' Each configuration is assessed in order against the same groups, and all entries accumulate in
''' the one log.
''' </summary>
Public Overridable Function AssessFitness(ByVal configs As Common.Collections.IReadOnlyList(Of SOSUpgradeConfiguration), _
                        ByVal rfGroups As Common.Collections.IReadOnlyList(Of ResponseFunctionGroup), _
                        Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    For Each config In configs
        AssessFitness(config, rfGroups, errLog)
    Next
    Return errLog
End Function

''' <summary>
''' Sums the contributions. The running value starts at 1 - (1 + 0) = 0, the identity for addition.
''' </summary>
Public Function ComputeFitnessAdd(ByVal respFunc As ResponseFunction, ByVal resp As Response) As Double
    Return ComputeFitness(respFunc, resp, New BinaryFunction(Of Double, Double, Double)(Function(val1, val2) val1 + val2))
End Function

''' <summary>
''' Multiplies the contributions. The running value starts at 1 - (1 * 0) = 1, the identity for
''' multiplication.
''' </summary>
Public Function ComputeFitnessMult(ByVal respFunc As ResponseFunction, ByVal resp As Response) As Double
    Return ComputeFitness(respFunc, resp, New BinaryFunction(Of Double, Double, Double)(Function(val1, val2) val1 * val2))
End Function

#End Region


#Region "Value Translation"

''' <summary>
''' Convenience form that unpacks the range's Lower and Upper bounds as the contribution's date
''' span.
''' </summary>
Public Function FitnessContribution(ByVal respVal As Double, ByVal respFunc As ResponseFunction, _
                                    ByVal dr As DateRange, ByVal respData As ResponseData) As Double
    Return FitnessContribution(respVal, respFunc, dr.Lower, dr.Upper, respData)
End Function

#End Region

#Region "Health Check"

Public Overridable Function CheckHasNormalizer(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)

    ' The entry is filtered and recorded through the driver's shared log entry registry.
    If myNorm Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NULL_NORMALIZER, errLog, Me, DRANONODriver.LogEntryRegistry, _
                                                   FirstCharUpper(Me.GetTypeAndIDString))

    Return errLog
End Function

''' <summary>
''' Covers only the assessor's own notes. CheckNotesForToDos also includes the normalizer's notes.
''' </summary>
Public Overridable Function CheckAssessorNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    Return CheckEntityNotesForToDos(toDoLog, ignoreCase)
End Function

Public Overridable Function CheckNormalizerNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    ' With no normalizer, the log is returned validated but otherwise unchanged.
    Return If(myNorm Is Nothing, ValidateLog(toDoLog), myNorm.CheckNotesForToDos(toDoLog, ignoreCase))
End Function

''' <summary>
''' The assessor's notes are checked first, then the normalizer's, all into the same log.
''' </summary>
Public Overrides Function CheckNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
    toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)

    Return CheckNormalizerNotesForToDos(toDoLog, ignoreCase)
End Function

''' <summary>
''' Each of these overrides runs the base step first, then repeats it on the owned normalizer if
''' there is one.
''' </summary>
Public Overrides Sub ClearIDMaps()
    MyBase.ClearIDMaps()

    If myNorm IsNot Nothing Then myNorm.ClearIDMaps()
End Sub

Public Overrides Sub ResolveAllReferences()
    MyBase.ResolveAllReferences()

    If myNorm IsNot Nothing Then myNorm.ResolveAllReferences()
End Sub

Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()

    If myNorm IsNot Nothing Then myNorm.ClearAllData()
End Sub

''' <summary>
''' The normalizer check runs before the base checks, so its error comes first in the log.
''' </summary>
Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    errLog = CheckHasNormalizer(errLog)

    Return MyBase.VerifyUsability(errLog)
End Function


#End Region

#Region "Equality Comparers"

''' <summary>
''' Delegates to the = operator after the identity and type checks.
''' </summary>
Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True

    Dim f = TryCast(obj, FitnessAssessor)

    Return f IsNot Nothing AndAlso Me = f
End Function

''' <summary>
''' The normalizer is compared under the same GUID map, so matching but differently identified
''' normalizers can still compare equal.
''' </summary>
Public Overloads Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False

    Dim o = TryCast(other, FitnessAssessor)
    If o Is Nothing Then Return False

    If _instIndivRFFits <> o._instIndivRFFits Then Return False

    If myNorm Is Nothing Then
        If o.myNorm IsNot Nothing Then Return False
    Else
        If o.myNorm Is Nothing Then Return False

        If Not myNorm.Equals(o.myNorm, idMap) Then Return False
    End If

    Return True
End Function

Public Overloads Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False

    Dim o = TryCast(other, FitnessAssessor)
    If o Is Nothing Then Return False

    If _instIndivRFFits <> o._instIndivRFFits Then Return False

    ' Either both normalizers are missing or both are present. When both are missing, the
    ' assessors match on everything checked so far.
    If (myNorm Is Nothing) <> (o.myNorm Is Nothing) Then Return False
    If myNorm Is Nothing Then Return True

    Return myNorm.NonGUIDEquals(o.myNorm)
End Function


''' <summary>
''' Entity-level equality comes first, then the flag, then the normalizers through their Object
''' Equals. When both arguments are Nothing, the reference check returns True.
''' </summary>
Public Shared Operator =(ByVal o1 As FitnessAssessor, ByVal o2 As FitnessAssessor) As Boolean
    If o1 Is o2 Then Return True

    If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

    If o1._instIndivRFFits <> o2._instIndivRFFits Then Return False

    Dim n1 As Normalizer = o1.Normalizer
    Dim n2 As Normalizer = o2.Normalizer
    If n1 Is Nothing Then
        If n2 IsNot Nothing Then Return False
    Else
        If n2 Is Nothing Then Return False

        If Not n1.Equals(CObj(n2)) Then Return False
    End If

    Return True
End Operator

Public Shared Operator <>(ByVal o1 As FitnessAssessor, ByVal o2 As FitnessAssessor) As Boolean
    Return Not (o1 = o2)
End Operator

#End Region

#Region "Serialization/Deserialization"

''' <summary>
''' The normalizer is written as a child node only when one is assigned. The flag is always written.
''' </summary>
Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, _
                                    ByVal forVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forVersion, errLog)

    If myNorm IsNot Nothing Then into.AddChild(myNorm, typeTag, "Normalizer")

    into.AddBoolean("InstallIndividualRFFits", _instIndivRFFits)


    Return errLog
End Function

Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode, _
                                      ByVal forVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forVersion, errLog)

    ' Archives without the flag load it as True, matching the field's default.
    _instIndivRFFits = ExtractBoolean(from, "InstallIndividualRFFits", True, errLog, StringID, "")

    ' Cleared first, so a normalizer held before loading does not survive when the archive has
    ' none.
    myNorm = Nothing
    Dim childNode As IInputArchiveNode = from.FirstChildOfType(GetType(Normalizer), False)
    ' Only the first normalizer deserialized from the child node is kept.
    If childNode IsNot Nothing Then myNorm = childNode.Deserialize(Of Normalizer)(typeTag, errLog).First

    Return errLog
End Function

#End Region

#Region "Construtors"

Protected Sub New(Optional ByVal name As String = "")
    Me.New(name, Nothing)
End Sub

Protected Sub New(ByVal norm As Normalizer)
    Me.New(String.Empty, norm)
End Sub

''' <summary>
''' The other constructors funnel here. The install flag keeps its field default of True.
''' </summary>
Protected Sub New(ByVal name As String, ByVal norm As Normalizer)
    MyBase.New(name, True, True)

    myNorm = norm
End Sub

Protected Sub New(ByVal copy As FitnessAssessor, Optional ByVal copyUID As Boolean = True)
    MyBase.New(copy, copyUID)

    ' The copy shares the same Normalizer instance as the source rather than receiving its own.
    myNorm = copy.myNorm

    _instIndivRFFits = copy._instIndivRFFits
End Sub

#End Region

#Region "Fitness Transforms"

''' <summary>
''' Normalized value times span in years times relative importance. For example, a value normalizing
''' to 0.5 over 730 days (multiplier 2.0) with importance 3 contributes 3.0. The span counts
''' calendar days over 365, so a leap year gives slightly more than 1.
''' </summary>
Public Function FitnessContribution(ByVal respVal As Double, ByVal respFunc As ResponseFunction, _
                                    ByVal lowerDate As DateTime, ByVal upperDate As DateTime, _
                                    ByVal respData As ResponseData) As Double
    Dim fitnessBase As Double = Me.Normalizer().Normalize(respVal, respFunc, respData)
    Dim fitnessMultiplier As Double = (upperDate - lowerDate).TotalDays / 365.0

    Dim fitnessContr As Double = fitnessBase * fitnessMultiplier
    Return respData.RelativeImportance * fitnessContr
End Function

Private Function ComputeFitness(ByVal respFunc As ResponseFunction, ByVal resp As Response, _
                                ByVal op As BinaryFunction(Of Double, Double, Double)) As Double
    ' Derives the operator's identity without being told which operator it is: 0 for addition and
    ' 1 for multiplication.
    Dim ret As Double = 1 - op(1, 0)
    Dim evalData As ResponseFunction.EvaluationResponseData = respFunc.GetEvaluationResponseData()
    ' Cumulative, period and single-value contributions are folded in that order, each one only
    ' when the response function enables it.
    If respFunc.UseCumulativeResponses Then ComputeFitnessContribution(respFunc, resp.CumulativeValues(), _
                                                                      evalData.Cumulative, op, ret)

    If respFunc.UsePeriodResponses Then
        ComputeFitnessContribution(respFunc, resp.PeriodValues(), evalData.Period, op, ret)
    End If

    If respFunc.UseSingleValueResponse Then
        Dim respData As ResponseData = evalData.SingleValue()
        ' The single value spans the response function's whole timeframe.
        ret = op(ret, FitnessContribution(resp.SingularValue, respFunc, respFunc.TimeframeProvider.DateRange, respData))
    End If

    Return ret
End Function

''' <summary>
''' Merges two date-range maps, values and response data, into consecutive sub-intervals. Each step
''' ends at the earlier of the two current upper bounds and advances whichever map ended there, or
''' both on a tie. For example, if value ranges end at days 90 and 180 and the only data range ends
''' at 180, step one scores the first value from the start to 90. Step two scores the second value
''' from just after 90 to 180 with the same data, and both maps advance.
''' </summary>
Private Sub ComputeFitnessContribution(ByVal respFunc As ResponseFunction, _
        ByVal values As IReadOnlyDateRangeMap(Of Double), ByVal respData As IReadOnlyDateRangeMap(Of ResponseData), ByVal op As BinaryFunction(Of Double, Double, Double), _
        ByRef ret As Double)
    Dim valCount As Integer = values.Count, respDataCount As Integer = respData.Count
    ' Both maps must be non-empty. Otherwise an ApplicationError naming the response function is
    ' thrown.
    If valCount = 0 Then Throw New ApplicationError( _
            "Empty value set received while assessing fitness of " & respFunc.GetTypeAndIDString())
    If respDataCount = 0 Then Throw New ApplicationError( _
        "Empty response data set received while assessing fitness of " & respFunc.GetTypeAndIDString())

    Dim valIndex As Integer = 0, respDataIndex As Integer = 0

    ' The first sub-interval starts at the timeframe's start date, not at the lower bound of the
    ' first range.
    Dim lowDate As DateTime = respFunc.TimeframeProvider.StartDate

    ' The loop continues until every value range has been scored.
    While valIndex < valCount
        Dim val As KeyValuePair(Of DateRange, Double) = values(valIndex)
        Dim rescDatum As KeyValuePair(Of DateRange, ResponseData) = respData(respDataIndex)

        Dim upDateComp As Integer = val.Key.Upper.CompareTo(rescDatum.Key.Upper)
        ' The ternary picks whichever range ends first. Its upper bound closes this sub-interval.
        Dim highDate As DateTime = If(upDateComp <= 0, val.Key, rescDatum.Key).Upper

        ret = op(ret, FitnessContribution(val.Value, respFunc, lowDate, highDate, rescDatum.Value))

        If upDateComp < 0 Then
            valIndex += 1
        ElseIf upDateComp > 0 Then
            respDataIndex += 1
        Else
            valIndex += 1
            respDataIndex += 1
        End If

        ' The next sub-interval begins one DateRange.MARGIN after this one ends, so adjacent spans
        ' do not overlap.
        lowDate = highDate + DateRange.MARGIN
    End While
End Sub

#End Region
End Class
