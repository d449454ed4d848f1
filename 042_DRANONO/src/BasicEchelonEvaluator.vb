' Evaluates a system-of-systems upgrade configuration against an echelon tree and gathers the
' tree's response functions by evaluation mode. ComputeAllResponses walks the tree depth-first. It
' recurses into subechelons before evaluating the current echelon's constraints, and brackets
' every level with evaluation counters and driver begin/end notifications. GetAllResponses walks
' the same tree to fill one keyed collection with constraints of the requested mode. The remaining
' members hand cloning and equality to the base class, adding a check that the other object is a
' BasicEchelonEvaluator.
Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Util

<TypeName("basic echelon evaluator")>
Public Class BasicEchelonEvaluator
    Inherits EchelonEvaluator


#Region "Backing Fields"
#End Region 'Backing Fields

#Region "Properties"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Of BasicEchelonEvaluator)(Me, "Name")
        End Get
    End Property

#End Region 'Properties

#Region "Functions"


    ''' <summary>
    ''' Evaluates the configuration against this evaluator's echelon and all subordinate echelons.
    '''</summary>
    ''' <returns>The log, paired with no list of configurations.</returns>
    Public Overrides Function ComputeAllResponses(sosConfig As SOSUpgradeConfiguration, Optional errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
        ' Starts the recursion at the echelon this evaluator was built for.
        Return ComputeAllResponses(sosConfig, myEchelon, errLog)
    End Function

    ''' <summary>
    ''' Evaluates the configuration against the constraints of the given echelon and all subordinate echelons.
    '''</summary>
    ''' <returns>The log, paired with no list of configurations.</returns>
    Public Overloads Function ComputeAllResponses(sosConfig As SOSUpgradeConfiguration, echelon As Echelon, Optional errLog As Log = Nothing) As Pair(Of Log, List(Of SOSUpgradeConfiguration))
        'enable logging
        ValidateLog(errLog)

        ' Every recursive level draws its own number and writes it into sosConfig before its
        ' children do. The config is left holding the number of the last subechelon call rather
        ' than the root's; with a root and two leaf children, the root's number is overwritten
        ' twice.
        Dim order As Integer = IncrementEvaluationNumber(1)
        IncrementEvaluationsInProgress(1)

        ' The Finally keeps the in-progress count balanced with the increment above and still
        ' sends the end notification if a constraint throws; the exception then propagates and the
        ' Return is skipped.
        Try
            sosConfig.EvaluationNumber = order
            TMODriver.INSTANCE.OnBeginEvaluation(sosConfig)

            ' Children are evaluated before this echelon's constraints, so deeper constraints run
            ' first. The recursive result is discarded because errLog is shared by reference
            ' across all levels.
            For Each subech As Echelon In echelon.Subechelons
                ComputeAllResponses(sosConfig, subech, errLog)
            Next

            'evaluate each constraint of this echelon
            For Each constr As EchelonConstraint In echelon.Constraints
                constr.Evaluate(sosConfig, True)
            Next

        Finally
            UpdateVisitationStats(sosConfig)
            DecrementEvaluationsInProgress(1)
            IncrementEvaluationsComplete(1)
            TMODriver.INSTANCE.OnEndEvaluation(sosConfig)
        End Try

        ' The configuration list is always Nothing; only the log is meaningful.
        Return New Pair(Of Log, List(Of SOSUpgradeConfiguration))(errLog, Nothing)
    End Function

    Public Overrides Sub ClearCaches()
        MyBase.ClearCaches()
    End Sub

    Public Overrides Function GetAllIndirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.INDIRECT)
    End Function

    Public Overrides Function GetAllDirectResponseFunctions() As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        Return GetAllResponses(ResponseFunction.EvaluationModeEnum.DIRECT)
    End Function
    ''' <summary>
    ''' Creates a copy of this evaluator.
    ''' </summary>
    ''' <param name="copyUID">Whether this created copy should have the same UID of this instance.</param>
    ''' <returns>A copy of this instance.</returns>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
        Return New BasicEchelonEvaluator(Me, copyUID)
    End Function

    Public Overrides Function Clone(forEch As Echelon, Optional copyUID As Boolean = False) As IEchelonEntity
        Return New BasicEchelonEvaluator(Me, forEch, copyUID)
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        End If
        Dim that As BasicEchelonEvaluator = TryCast(obj, BasicEchelonEvaluator)
        ' Both sides are cast to Evaluator so that the Evaluator equality operator decides. An
        ' object that is not a BasicEchelonEvaluator returns False even if it would compare equal
        ' as an Evaluator.
        Return that IsNot Nothing AndAlso CType(Me, Evaluator) = CType(that, Evaluator)
    End Function

    Public Overrides Overloads Function Equals(other As Common.Entities.IEntity, idMap As Common.Entities.GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        End If
        Dim that As BasicEchelonEvaluator = TryCast(other, BasicEchelonEvaluator)
        Return that IsNot Nothing AndAlso MyBase.Equals(other, idMap)
    End Function

    Public Overrides Overloads Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        End If
        Dim that As BasicEchelonEvaluator = TryCast(other, BasicEchelonEvaluator)
        Return that IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
    End Function

#End Region 'Functions

#Region "Protected Functions"
    ''' <summary>
    ''' get all responses reachable from this evaluator's echelon
    ''' </summary>
    Protected Function GetAllResponses(ofType As ResponseFunction.EvaluationModeEnum) As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)
        ' A fresh collection per call keeps results from separate calls from accumulating.
        Dim result As UIDKeyedCollection(Of ResponseFunction) = New UIDKeyedCollection(Of ResponseFunction)()
        Return GetAllResponses(myEchelon, ofType, result)
    End Function

#End Region 'Protected Functions

#Region "Private Functions"
    ''' <summary>
    ''' Get all responses from fromEch and all subordinate echelons.
    ''' </summary>
    Private Function GetAllResponses(fromEch As Echelon, ofType As ResponseFunction.EvaluationModeEnum, into As UIDKeyedCollection(Of ResponseFunction)) As IReadOnlyKeyedCollection(Of Guid, ResponseFunction)

        ' An echelon with no constraints adds nothing but is still descended below.
        If fromEch.Constraints.Count > 0 Then
            For Each rfk As EchelonConstraint In fromEch.Constraints
                If rfk.EvaluationMode = ofType Then
                    ' Constraints are stored as response functions keyed by UID, filtered only by
                    ' evaluation mode.
                    into.Add(rfk)
                End If
            Next
        End If
        ' Unlike evaluation, collection adds a parent's constraints before its children's.
        For Each subEch As Echelon In fromEch.Subechelons
            GetAllResponses(subEch, ofType, into)
        Next
        ' Returns the accumulator that was passed in, so the recursive calls' return values can be
        ' ignored.
        Return into

    End Function
#End Region 'Private Functions

#Region "Constructors"
    Public Sub New(forEch As Echelon)
        ' The default name comes from the Name entry of the type-name metadata.
        Me.New(forEch, GetTypeName(Of BasicEchelonEvaluator)("Name"))
    End Sub

    Protected Sub New(forEch As Echelon, name As String)
        MyBase.New(forEch, name)
    End Sub
    ''' <summary>
    ''' Here copyUID defaults to True, while the other copy constructor defaults to False.
    ''' Clone(forEch) always passes its own value explicitly.
    ''' </summary>
    Public Sub New(copy As BasicEchelonEvaluator, forEch As Echelon, Optional copyUID As Boolean = True)
        MyBase.New(copy, forEch, copyUID)
    End Sub
    Public Sub New(copy As BasicEchelonEvaluator, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub
#End Region 'Constructors

End Class
