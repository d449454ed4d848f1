' Defines how solutions are drawn and what one solver run holds. SolutionDisplayProperties is an
' immutable pair of color and line weight. GetProps interns these pairs in a shared cache, and the
' ExtractDisplayProperties functions read a "Display" entry from a ResultViewManager's per-point
' or per-run metadata. SolverRunInfo ties a solver to the SystemOfSystems taken from it, plus a
' log. It checks, clones and archives both objects. Deserialize must restore the SystemOfSystems
' before the solver, because the solver is deserialized with it as context.
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports DRANONO.Archiving


#Region "Solutions Window-Specific Classes"
<Serializable()>
Public Class SolutionDisplayProperties : Implements IEquatable(Of SolutionDisplayProperties)
  ''' <summary>
  ''' Cache of interned display properties, keyed by the same combined hash of color and weight that
  ''' each instance stores. Two different pairs with equal hashes therefore compete for one slot.
  ''' </summary>
  Private Shared ReadOnly KNOWN_PROPS As New Dictionary(Of Integer, SolutionDisplayProperties)(1000)

  Public Shared Property RecommendedSelectedSolProps As New SolutionDisplayProperties(Drawing.Color.Cyan, 2)
  Public Shared Property RecommendedFeasibleSolProps As New SolutionDisplayProperties(Drawing.Color.Green, 1)
  Public Shared Property RecommendedInfeasibleSolProps As New SolutionDisplayProperties(Drawing.Color.Red, 1)
  Public Shared Property RecommendedOptimalSolProps As New SolutionDisplayProperties(Drawing.Color.DodgerBlue, 1)
  Public Shared Property RecommendedHighlightedSolProps As New SolutionDisplayProperties(Drawing.Color.DarkOrange, 2)
  Public Shared Property RecommendedCurrentSolProps As New SolutionDisplayProperties(Drawing.Color.Empty, 3)

  Public Shared Function ExtractDisplayProperties(ByVal fromMgr As ResultViewManager, ByVal forSol As SOSUpgradeConfiguration, ByVal forSRI As SolverRunInfo) As SolutionDisplayProperties
    Dim theMD = fromMgr.PointMeta(forSol, forSRI)
    ' TryCast yields Nothing when the "Display" entry holds some other type, so callers must
    ' handle a Nothing result.
    Return TryCast(theMD("Display"), SolutionDisplayProperties)
  End Function

  Public Shared Function ExtractDisplayProperties(ByVal fromMgr As ResultViewManager, ByVal forSRI As SolverRunInfo) As SolutionDisplayProperties
    Dim theMD = fromMgr.RunInfoMeta(forSRI)
    Return TryCast(theMD("Display"), SolutionDisplayProperties)
  End Function

  Public ReadOnly Property Color As Drawing.Color
    Get
      Return _color
    End Get
  End Property

  Public ReadOnly Property Weight As Single
    Get
      Return _weight
    End Get
  End Property

  Private ReadOnly _color As Drawing.Color
  Private ReadOnly _weight As Single
  ''' <summary>
  ''' Computed once in the constructor with the HashCombine call that GetProps uses as its cache
  ''' key, so GetHashCode matches that key.
  ''' </summary>
  Private ReadOnly _hashVal As Integer

  Public Overrides Function Equals(obj As Object) As Boolean
    ' A non-matching type becomes Nothing through TryCast, and the typed overload then returns
    ' False.
    Return Equals(TryCast(obj, SolutionDisplayProperties))
  End Function

  Public Overrides Function GetHashCode() As Integer
    Return _hashVal
  End Function

  Public Overloads Function Equals(other As SolutionDisplayProperties) As Boolean Implements IEquatable(Of SolutionDisplayProperties).Equals
    ' Equality compares weight and color only, so two separately built instances with the same
    ' pair are equal even when they are not the same object.
    Return ((other IsNot Nothing) AndAlso
      (_weight = other._weight AndAlso _color = other._color))
  End Function

  Public Shared Operator =(ByVal sdp1 As SolutionDisplayProperties, ByVal sdp2 As SolutionDisplayProperties) As Boolean
    Return sdp1.Equals(sdp2)
  End Operator

  Public Shared Operator <>(ByVal sdp1 As SolutionDisplayProperties, ByVal sdp2 As SolutionDisplayProperties) As Boolean
    Return Not sdp1 = sdp2
  End Operator

  ''' <summary>
  ''' Returns the cached instance for this pair when one exists. For example, calling GetProps(Red,
  ''' 1) twice gives the same object. On a miss it creates and caches a new one. When the key's slot
  ''' already holds a different pair, it returns a fresh uncached instance so the caller still gets
  ''' exactly the requested color and weight.
  ''' </summary>
  Public Shared Function GetProps(ByVal c As Drawing.Color, ByVal w As Single) As SolutionDisplayProperties
    Dim key = Util.UtilFuncs.HashCombine(c, w)
    Dim props As SolutionDisplayProperties = Nothing
    If Not KNOWN_PROPS.TryGetValue(key, props) Then
      props = New SolutionDisplayProperties(c, w)
      KNOWN_PROPS.Add(key, props)
    ElseIf props.Color <> c OrElse props.Weight <> w Then
      props = New SolutionDisplayProperties(c, w)
    End If
    Return props
  End Function

  ''' <summary>
  ''' Private, so instances come only from GetProps or the shared presets above.
  ''' </summary>
  Private Sub New(ByVal c As Drawing.Color, ByVal w As Single)
    _color = c
    _weight = w
    _hashVal = Util.UtilFuncs.HashCombine(c, w)
  End Sub
End Class
#End Region

<TypeName("solver run info")>
Public Class SolverRunInfo : Inherits Entity
  Private WithEvents mySOS As SystemOfSystems
  Private WithEvents mySolver As SolverInterface

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Util.UtilFuncs.GetTypeName(Me, "Name")
    End Get
  End Property

  Public ReadOnly Property AllData As IterationDataSet
    Get
      Return mySolver.AllData
    End Get
  End Property

  ''' <summary>
  ''' Default indexer: reports False while the solver has no iteration data yet, instead of querying
  ''' a missing set.
  ''' </summary>
  Default Public ReadOnly Property Contains(ByVal upgConfig As SOSUpgradeConfiguration) As Boolean
    Get
      If AllData Is Nothing Then Return False
      Return AllData.Contains(upgConfig)
    End Get
  End Property

  Public ReadOnly Property SystemOfSystems As SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  Public ReadOnly Property Solver As SolverInterface
    Get
      Return mySolver
    End Get
  End Property

  Private _errLog As Log
  Public ReadOnly Property Log As Log
    Get
      Return _errLog
    End Get
  End Property

  ''' <summary>
  ''' Runs the base checks, then the solver's, then the SystemOfSystems', passing one log along so
  ''' every problem is collected together.
  ''' </summary>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    errLog = MyBase.VerifyUsability(errLog)
    CheckSolver(errLog)
    CheckSOS(errLog)
    Return errLog
  End Function

  Public Overridable Function CheckSolver(Optional errLog As Log = Nothing) As Log
    Return mySolver.VerifyUsability(errLog)
  End Function

  Public Overridable Function CheckSOS(Optional errLog As Log = Nothing) As Log
    Return mySOS.VerifyUsability(errLog)
  End Function

  ''' <summary>
  ''' The clone keeps this run's SystemOfSystems but points at the given solver.
  ''' </summary>
  Public Overloads Overridable Function Clone(ByVal forSolver As SolverInterface, Optional ByVal copyUID As Boolean = False) As SolverRunInfo
    Return New SolverRunInfo(Me, forSolver, copyUID)
  End Function

  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New SolverRunInfo(Me, copyUID)
  End Function

  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' The SystemOfSystems child is written before the solver child, and each is named by its
    ' StringID.
    into.AddChild(mySOS, typeTag, mySOS.StringID, errLog)
    into.AddChild(mySolver, typeTag, mySolver.StringID, errLog)
    ' Only a non-empty error log is archived; Deserialize keeps its empty one, unlogged, when none is found.
    If _errLog IsNot Nothing AndAlso Not _errLog.IsEmpty Then
      into.AddObject("ErrorLog", _errLog)
    End If
    Return errLog
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    Dim sosNode = from.FirstChildOfType(GetType(SystemOfSystems))
    ' The SystemOfSystems is restored and its references resolved first, because the solver's
    ' deserialization receives mySOS as an argument. Only the first object from each node is kept.
    mySOS = sosNode.Deserialize(Of SystemOfSystems)(typeTag, errLog).First
    mySOS.ResolveAllReferences()

    Dim solverNode = from.FirstChildOfType(GetType(SolverInterface))
    mySolver = solverNode.Deserialize(Of SolverInterface)(typeTag, errLog, mySOS).First
    mySolver.ResolveAllReferences()
    _errLog = ExtractObject(Of Log)(from, "ErrorLog", _errLog, Nothing)
    Return errLog
  End Function

  ''' <summary>
  ''' Leaves the solver and SystemOfSystems unset; Deserialize assigns them.
  ''' </summary>
  Public Sub New()
    MyBase.New("", True, True)
    _errLog = New Log
  End Sub

  Public Sub New(ByVal name As String)
    MyBase.New(name, True, True)
    _errLog = New Log
  End Sub

  ''' <summary>
  ''' The SystemOfSystems is always taken from the solver, and an ApplicationError is raised if the
  ''' solver or its SystemOfSystems is Nothing.
  ''' </summary>
  Public Sub New(ByVal name As String, ByVal solver As SolverInterface, Optional ByVal errLog As Log = Nothing)
    MyBase.New(name, True, True)
    If solver Is Nothing Then
      Throw New ApplicationError("A SolverRunInfo object cannot be created with a null solver object.")
    Else
      mySolver = solver
      mySOS = mySolver.SystemOfSystems
      If mySOS Is Nothing Then
        Throw New ApplicationError("A SolverRunInfo object cannot be created with a null SystemOfSystems object.")
      End If
    End If
    _errLog = ValidateLog(errLog)
  End Sub

  Public Sub New(ByVal solver As SolverInterface, Optional ByVal errLog As Log = Nothing)
    ' The run's name is the solver's StringID.
    Me.New(solver.StringID, solver, errLog)
  End Sub

  Public Sub New(ByVal copy As SolverRunInfo, Optional ByVal copyUID As Boolean = False)
    Me.New(copy, copy.mySolver, copyUID)
  End Sub

  ''' <summary>
  ''' Shares the copied run's SystemOfSystems reference but does not set _errLog. The copy's Log is
  ''' therefore Nothing, and Serialize writes no error log for it.
  ''' </summary>
  Public Sub New(ByVal copy As SolverRunInfo, ByVal forSolver As SolverInterface, Optional ByVal copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    mySolver = forSolver
    mySOS = copy.mySOS
  End Sub

End Class
