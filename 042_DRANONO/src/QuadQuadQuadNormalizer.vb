' Turns a raw response into a score using three joined curves over x = (response −
' limit)/(objective − limit): a downward parabola below the limit, a square-root rise between
' limit and objective, and a flatter square-root tail beyond the objective. Each curve's shape
' comes from a ParameterPack. Packs are fetched from a ParameterPackManager by response function
' GUID or by Type, for a stiffness level and a value-beyond-objective level, with DEFAULT_PARAMS
' handed along on each lookup. Assigning through the Parameters indexers becomes an add or a
' change. Each add, change and remove raises a cancelable pre-event, an After pre-event, and then
' either a done event carrying an undo pack or a canceled event, while built-in handlers validate
' new packs and clear the manager's cache after each stored edit.
Imports DRANONO.ResponseFunction

Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Entities
Imports Common.Serialization
Imports Common.Util
Imports Common.Util.TypeNameAttribute

''' <summary>
''' GetTypeName reads this attribute text when it labels this class, for TypeName and the default
''' name.
''' </summary>
<TypeName("quadratic-quadratic-quadratic normalizer")>
Public Class QuadQuadQuadNormalizer
    Inherits Normalizer

#Region "QuadQuadQuadNormalizer.ParameterPack Class"

    ''' <summary>
    ''' Holds the four free shape numbers A, B, C and G plus five values derived from them. Only the
    ''' four free numbers are serialized; the constructor and OnDeserialization rebuild the rest.
    ''' Nothing outside RecomputeAllValues writes the derived fields, so a pack does not change
    ''' after construction and one instance can sit in several table entries, as LoadPresets does
    ''' with DEFAULT_PARAMS packs.
    ''' </summary>
    <Serializable()>
    Public Class ParameterPack
        Implements Runtime.Serialization.IDeserializationCallback

#Region "ParameterPack Properties"

        ''' <summary>
        ''' Curvature of the violated-region parabola: Violated subtracts A·x²/2, so a larger A
        ''' makes scores fall faster below the limit.
        ''' </summary>
        Public ReadOnly Property A As Double

        ''' <summary>
        ''' Slope at the limit (x = 0), shared by the parabola and the feasible square-root curve;
        ''' D, F and Psi all divide by B or by an expression containing it, so B must be nonzero.
        ''' </summary>
        Public ReadOnly Property B As Double

        ''' <summary>
        ''' Score at the limit, returned by ValueAtLimit; Violated and Feasible both equal C at x =
        ''' 0.
        ''' </summary>
        Public ReadOnly Property C As Double

        ''' <summary>
        ''' Scale of the beyond-objective tail; SuperOptimal multiplies its square root by G, so a
        ''' larger G gives more credit past the objective.
        ''' </summary>
        Public ReadOnly Property G As Double

        ''' <summary>
        ''' Multiplier of the feasible square-root curve, solved so that the curve climbs from C at
        ''' x = 0 to exactly 1 at x = 1.
        ''' </summary>
        Public ReadOnly Property D As Double
            Get
                Return _d
            End Get
        End Property
        ''' <summary>
        ''' Derived fields are kept out of serialization, so an archive holds only A, B, C and G and
        ''' OnDeserialization must rebuild these.
        ''' </summary>
        <NonSerialized> Private _d As Double

        ''' <summary>
        ''' Shift inside the feasible square root; with F = (D/(2B))², the slope D/(2√F) at x = 0
        ''' equals B, which matches the parabola's slope there.
        ''' </summary>
        Public ReadOnly Property F As Double
            Get
                Return _f
            End Get
        End Property
        <NonSerialized> Private _f As Double

        ''' <summary>
        ''' Shift inside the tail's square root, chosen so that SuperOptimal's slope G/(2√H) at x =
        ''' 1 equals Feasible's slope D/(2√(1 + F)).
        ''' </summary>
        Public ReadOnly Property H As Double
            Get
                Return _h
            End Get
        End Property
        <NonSerialized> Private _h As Double

        ''' <summary>
        ''' Offset that makes Feasible(0) equal C, because D·√F works out to D²/(2B), which is Psi.
        ''' </summary>
        Public ReadOnly Property Psi As Double
            Get
                Return _psi
            End Get
        End Property
        <NonSerialized> Private _psi As Double

        ''' <summary>
        ''' Offset that makes SuperOptimal(1) equal 1, because G·√(1 + H − 1) = G·√H, which is Phi.
        ''' </summary>
        Public ReadOnly Property Phi As Double
            Get
                Return _phi
            End Get
        End Property
        <NonSerialized> Private _phi As Double

#End Region

#Region "ParameterPack Methods"

        ''' <summary>
        ''' Bracketed list of the four free values in the order A, B, C, G, used in undo
        ''' descriptions; derived values are not shown. With the default format "0.0#" the
        ''' Soft/Medium default pack prints as [1.0, 2.0, 0.0, 0.2], and the decimal separator
        ''' follows the current culture.
        ''' </summary>
        Public Overloads Function ToShortString(Optional ByVal format As String = "0.0#") As String
            Return "[" & A.ToString(format) & ", " & B.ToString(format) & ", " & C.ToString(format) & ", " & G.ToString(format) & "]"
        End Function

        ''' <summary>
        ''' Labeled form of the same four values; ToString returns it with the default format.
        ''' </summary>
        Public Overloads Function ToLongString(Optional ByVal format As String = "0.0#") As String
            Return "A = " & A.ToString(format) & ", B = " & B.ToString(format) & ", C = " & C.ToString(format) &
                            ", G = " & G.ToString(format)
        End Function

        Public Overloads Overrides Function ToString() As String
            Return ToLongString()
        End Function

        ''' <summary>
        ''' The reference check and the TryCast rule out Nothing and non-packs before the operator
        ''' reads any fields.
        ''' </summary>
        Public Overloads Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Me Then Return True
            Dim t = TryCast(obj, ParameterPack)
            If t Is Nothing Then Return False
            Return Me = t
        End Function

        ''' <summary>
        ''' Compares only A, B, C and G with exact Double equality; the derived values are functions
        ''' of these four, so equal inputs give equal derived values. Both operands are read
        ''' directly, so neither may be Nothing.
        ''' </summary>
        Public Overloads Shared Operator =(ByVal o1 As ParameterPack,
                                           ByVal o2 As ParameterPack) As Boolean
            Return o1.A = o2.A AndAlso o1.B = o2.B AndAlso o1.C = o2.C AndAlso o1.G = o2.G

        End Operator

        ''' <summary>
        ''' Solves D from Feasible(0) = C and Feasible(1) = 1, which gives D² = B(1 − C)²/(C + B −
        ''' 1); denomSqu is (1 − C)². For the Soft packs (B = 2, C = 0) this is √2 ≈ 1.414, and for
        ''' Medium (B = 5) it is √1.25 ≈ 1.118.
        ''' </summary>
        Private Function ComputeD() As Double
            Dim critValue = C
            Dim denomSqu = (1 - 2 * critValue + critValue * critValue)
            ' With C = 0 this is B − 1, so B = 1 divides by zero, and any value that makes the
            ' ratio negative sends Math.Sqrt to NaN.
            Dim denomBase = C + B - 1
            Return Math.Sqrt(B * denomSqu / denomBase)
        End Function

        ''' <summary>
        ''' F = (D/(2B))²; for D = √2 and B = 2 this is (1.414/4)² = 0.125.
        ''' </summary>
        Private Function ComputeF(ByVal dVal As Double) As Double
            Dim temp = dVal / (2 * B)
            Return temp * temp
        End Function

        ''' <summary>
        ''' H = G²(F + 1)/D². F is read through its property, so _f must already hold the new value.
        ''' For G = 0.2, F = 0.125 and D² = 2: H = 0.04 × 1.125 / 2 = 0.0225.
        ''' </summary>
        Private Function ComputeH(ByVal dVal As Double) As Double
            Return G * G * (F + 1) / (dVal * dVal)
        End Function

        ''' <summary>
        ''' Psi = D²/(2B); with D² = 2 and B = 2 it is 0.5, and D·√F = 1.414 × 0.354 ≈ 0.5 as well,
        ''' so Feasible(0) = C.
        ''' </summary>
        Private Function ComputePsi(ByVal dVal As Double) As Double
            Return dVal * dVal / (2 * B)
        End Function

        ''' <summary>
        ''' Phi = G·√H; for G = 0.2 and H = 0.0225 it is 0.2 × 0.15 = 0.03.
        ''' </summary>
        Private Function ComputePhi(ByVal hVal As Double) As Double
            Return G * Math.Sqrt(hVal)
        End Function

        ''' <summary>
        ''' The serialization framework calls this once the object graph is rebuilt. The
        ''' NonSerialized fields hold 0 until this rebuilds them from the restored A, B, C and G.
        ''' </summary>
        Public Sub OnDeserialization(sender As Object) Implements Runtime.Serialization.IDeserializationCallback.OnDeserialization
            RecomputeAllValues()
        End Sub

        ''' <summary>
        ''' Negation of =, so both operands must likewise be non-Nothing.
        ''' </summary>
        Public Shared Operator <>(o1 As ParameterPack,
                                  o2 As ParameterPack) As Boolean
            Return Not o1 = o2
        End Operator

        ''' <summary>
        ''' Order matters: D feeds every later value, ComputeH reads the F property so _f must be
        ''' set before _h, and ComputePhi takes H so it runs last.
        ''' </summary>
        Private Sub RecomputeAllValues()
            _d = ComputeD()
            _f = ComputeF(D)
            _h = ComputeH(D)
            _psi = ComputePsi(D)
            _phi = ComputePhi(H)
        End Sub

#End Region

        ''' <summary>
        ''' The arguments map in order to A, B, C and G, and the derived values are computed before
        ''' the constructor returns.
        ''' </summary>
        Public Sub New(ViolCurv As Double, LimSlope As Double, LimVal As Double, ObjCurv As Double)
            A = ViolCurv
            B = LimSlope
            C = LimVal
            G = ObjCurv

            RecomputeAllValues()
        End Sub

    End Class

#End Region

#Region "QuadQuadQuadNormalizer Event Classes"

    ''' <summary>
    ''' Arguments for the two pre-add events. They carry the pack as Value and the target as either
    ''' a Type or a ResponseFunction, with the other left Nothing. Cancel being set when both
    ''' pre-add events have run stops the pack from being stored.
    ''' </summary>
    Public Class AddingParameterEventArgs
        Inherits SingleValueCancelEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        ''' <summary>
        ''' Type-keyed form; ResponseFunction stays Nothing.
        ''' </summary>
        Public Sub New(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
            ByVal params As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(params, context, initCanceled)

            _Type = tpe
            _ResponseFunction = Nothing
            _LimitStiffness = stiff
            _ValueBeyondObjective = valBeyObj
        End Sub

        ''' <summary>
        ''' Response-function form; Type stays Nothing.
        ''' </summary>
        Public Sub New(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
            ByVal params As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(params, context, initCanceled)

            _Type = Nothing
            _ResponseFunction = respFunc
            _LimitStiffness = stiff
            _ValueBeyondObjective = valBeyObj
        End Sub

    End Class

    ''' <summary>
    ''' Raised after a pack is stored. Copies target, stiffness and level from the pre-add arguments
    ''' and adds the undo information.
    ''' </summary>
    Public Class AddedParameterEventArgs
        Inherits SingleValueWithUndoEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        ''' <summary>
        ''' This overload takes an undo description; the class's own add path uses the IUndoPack
        ''' overload below.
        ''' </summary>
        Public Sub New(ByVal addingArgs As AddingParameterEventArgs, Optional ByVal undoDesc As String = "")
            MyBase.New(addingArgs, undoDesc)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

        Public Sub New(addingArgs As AddingParameterEventArgs, undos As Common.Undoing.IUndoPack)
            MyBase.New(addingArgs, undos)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

    End Class

    ''' <summary>
    ''' Raised instead of AddedParameters when the add was canceled; every field is copied from the
    ''' pre-add arguments.
    ''' </summary>
    Public Class AddParameterCanceledEventArgs
        Inherits SingleValueCancelEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal addingArgs As AddingParameterEventArgs)
            MyBase.New(addingArgs)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

    End Class

    ''' <summary>
    ''' Carries the old and new packs. The built-in validator checks NewValue, and the target uses
    ''' the same Type-or-ResponseFunction scheme as the add arguments.
    ''' </summary>
    Public Class ChangingParameterEventArgs
        Inherits ModifyingValueEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
            ByVal oldVal As ParameterPack, ByVal newVal As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(oldVal, newVal, context, initCanceled)

            _Type = tpe
            _ResponseFunction = Nothing
            _LimitStiffness = stiff
            _ValueBeyondObjective = valBeyObj
        End Sub

        Public Sub New(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
            ByVal oldVal As ParameterPack, ByVal newVal As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(oldVal, newVal, context, initCanceled)

            _Type = Nothing
            _ResponseFunction = respFunc
            _LimitStiffness = stiff
            _ValueBeyondObjective = valBeyObj
        End Sub

    End Class

    ''' <summary>
    ''' Post-change arguments, which carry the undo pack that ChangeParameters builds.
    ''' </summary>
    Public Class ChangedParameterEventArgs
        Inherits ModifiedValueWithUndoEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal modingArgs As ChangingParameterEventArgs, Optional ByVal undoDesc As String = "")
            MyBase.New(modingArgs, undoDesc)

            _Type = modingArgs.Type
            _ResponseFunction = modingArgs.ResponseFunction
            _LimitStiffness = modingArgs.LimitStiffness
            _ValueBeyondObjective = modingArgs.ValueBeyondObjective
        End Sub

        Public Sub New(modingArgs As ChangingParameterEventArgs, undos As Common.Undoing.IUndoPack)
            MyBase.New(modingArgs, undos)

            _Type = modingArgs.Type
            _ResponseFunction = modingArgs.ResponseFunction
            _LimitStiffness = modingArgs.LimitStiffness
            _ValueBeyondObjective = modingArgs.ValueBeyondObjective
        End Sub

    End Class

    ''' <summary>
    ''' Raised instead of ChangedParameters when a change was canceled.
    ''' </summary>
    Public Class ChangeParameterCanceledEventArgs
        Inherits ModifyValueCanceledEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(canceledArgs As ChangingParameterEventArgs)
            MyBase.New(canceledArgs)

            _Type = canceledArgs.Type
            _ResponseFunction = canceledArgs.ResponseFunction
            _LimitStiffness = canceledArgs.LimitStiffness
            _ValueBeyondObjective = canceledArgs.ValueBeyondObjective
        End Sub

    End Class

    ''' <summary>
    ''' Value is the pack about to be removed, and canceling keeps it in the table. No built-in
    ''' handler validates removals.
    ''' </summary>
    Public Class RemovingParameterEventArgs
        Inherits SingleValueCancelEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valbeyObj As ValueBeyondObjective,
            ByVal params As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(params, context, initCanceled)

            _Type = tpe
            _ResponseFunction = Nothing
            _LimitStiffness = stiff
            _ValueBeyondObjective = valbeyObj
        End Sub

        Public Sub New(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valbeyObj As ValueBeyondObjective,
            ByVal params As ParameterPack,
            Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False)
            MyBase.New(params, context, initCanceled)

            _Type = Nothing
            _ResponseFunction = respFunc
            _LimitStiffness = stiff
            _ValueBeyondObjective = valbeyObj
        End Sub
    End Class

    ''' <summary>
    ''' Post-remove arguments; every field is copied from the RemovingParameterEventArgs passed in,
    ''' along with the undo data.
    ''' </summary>
    Public Class RemovedParameterEventArgs
        Inherits SingleValueWithUndoEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal addingArgs As RemovingParameterEventArgs, Optional ByVal undoDesc As String = "")
            MyBase.New(addingArgs, undoDesc)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

        Public Sub New(addingArgs As RemovingParameterEventArgs, undos As Common.Undoing.IUndoPack)
            MyBase.New(addingArgs, undos)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

    End Class

    ''' <summary>
    ''' Raised instead of RemovedParameters when a removal was canceled.
    ''' </summary>
    Public Class RemoveParameterCanceledEventArgs
        Inherits SingleValueCancelEventArgs(Of ParameterPack)

        Public ReadOnly Property Type As Type

        Public ReadOnly Property ResponseFunction As ResponseFunction

        Public ReadOnly Property LimitStiffness As StiffnessLevel

        Public ReadOnly Property ValueBeyondObjective As ValueBeyondObjective

        Public Sub New(ByVal addingArgs As RemovingParameterEventArgs)
            MyBase.New(addingArgs)

            _Type = addingArgs.Type
            _ResponseFunction = addingArgs.ResponseFunction
            _LimitStiffness = addingArgs.LimitStiffness
            _ValueBeyondObjective = addingArgs.ValueBeyondObjective
        End Sub

    End Class

#End Region

#Region "Private Constants"

    ''' <summary>
    ''' Maps stiffness level to value-beyond-objective level to pack, nine packs in all, built once
    ''' in the shared constructor. It is passed to the manager on every lookup and is the source of
    ''' the packs LoadPresets stores.
    ''' </summary>
    Public Shared ReadOnly DEFAULT_PARAMS As IReadOnlyDictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, ParameterPack))

#End Region

#Region "Private Variables"

    ''' <summary>
    ''' Holds the two tables of stored packs, TypePacks keyed by Type and RespFuncPacks keyed by
    ''' response function GUID, each nested by stiffness and then by value-beyond-objective level.
    ''' It is the only per-instance state this class adds, so equality, copying, serialization and
    ''' ClearAllData all go through it.
    ''' </summary>
    Private ReadOnly _paramMgr As ParameterPackManager(Of ParameterPack)

#End Region

#Region "QuadQuadQuadNormalizer Events"

    ''' <summary>
    ''' Add, change and remove each raise four events in this order: the -ing event, the After -ing
    ''' event with the same arguments, and then either the -ed event or the Canceled event. Because
    ''' the After event fires once the -ing handlers have returned, its subscribers see the Cancel
    ''' state those handlers left.
    ''' </summary>
    Public Event AddingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, AddingParameterEventArgs)
    Public Event AfterAddingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, AddingParameterEventArgs)
    Public Event AddedParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, AddedParameterEventArgs)
    Public Event AddParametersCanceled As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, AddParameterCanceledEventArgs)
    Public Event ChangingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, ChangingParameterEventArgs)
    Public Event AfterChangingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, ChangingParameterEventArgs)
    Public Event ChangedParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, ChangedParameterEventArgs)
    Public Event ChangeParametersCanceled As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, ChangeParameterCanceledEventArgs)
    Public Event RemovingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, RemovingParameterEventArgs)
    Public Event AfterRemovingParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, RemovingParameterEventArgs)
    Public Event RemovedParameters As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, RemovedParameterEventArgs)
    Public Event RemoveParametersCanceled As Common.Events.UtilFuncs.EventHandler(Of QuadQuadQuadNormalizer, RemoveParameterCanceledEventArgs)

#End Region

#Region "QuadQuadQuadNormalizer Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me)
        End Get
    End Property

    ''' <summary>
    ''' Lists the Types that hold at least one stored pack; RemoveParameters prunes emptied entries,
    ''' so a Type drops out once its last pack is removed.
    ''' </summary>
    Public ReadOnly Property ParameterizedTypes As IReadOnlyCollection(Of Type)
        Get
            Return New CollectionWrapper(Of Type)(_paramMgr.TypePacks.Keys)
        End Get
    End Property

    ''' <summary>
    ''' Holds GUIDs rather than ResponseFunction objects, because RespFuncPacks is keyed by
    ''' ResponseFunction.GUID.
    ''' </summary>
    Public ReadOnly Property ParameterizedResponseFunctions As IReadOnlyCollection(Of Guid)
        Get
            Return New CollectionWrapper(Of Guid)(_paramMgr.RespFuncPacks.Keys)
        End Get
    End Property

#End Region

#Region "QuadQuadQuadNormalizer Methods"

    ''' <summary>
    ''' Fetches the pack through the default indexer, then picks the direction from ImprovementType;
    ''' any value other than MINIMIZE or MAXIMIZE is scored as seeking the objective. With the
    ''' Soft/Medium pack (1, 2, 0, 0.2), maximizing with limit 10 and objective 20: response 5
    ''' scores −1.125, 15 scores about 0.618, 20 scores 1 and 30 about 1.172.
    ''' </summary>
    Public Overrides Function Normalize(ByVal response As Double, ByVal respFunc As ResponseFunction, ByVal respData As ResponseData) As Double
        Dim params = Me(respFunc, respData)
        Dim obj = respData.Objective
        Dim lim = respData.Limit
        Select Case respFunc.ImprovementType
            Case ImprovementType.MINIMIZE : Return NormalizeForMinimization(response, lim, obj, params)
            Case ImprovementType.MAXIMIZE : Return NormalizeForMaximization(response, lim, obj, params)
            Case Else : Return NormalizeForSeekValue(response, lim, obj, params)
        End Select
    End Function

    ''' <summary>
    ''' The getter hands the response function, its data and DEFAULT_PARAMS to the manager. The
    ''' setter unpacks LimitStiffness and ValueBeyondObjective and goes through the three-argument
    ''' setter, so it gets the same add-or-change choice and the same events.
    ''' </summary>
    Public Default Property Parameters(ByVal respFunc As ResponseFunction,
                                       ByVal respData As ResponseData) As ParameterPack
        Get
            Return _paramMgr(respFunc, respData, DEFAULT_PARAMS)
        End Get
        Set(ByVal value As ParameterPack)
            Parameters(respFunc, respData.LimitStiffness, respData.ValueBeyondObjective) = value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes a stored pack when HasSpecificParameters reports one and adds otherwise,
    ''' so an assignment never reaches the duplicate-key Add. The undo description uses the
    ''' type-and-ID strings of respFunc and its Owner, so Owner must be set.
    ''' </summary>
    Public Default Property Parameters(ByVal respFunc As ResponseFunction,
                                       ByVal stiff As StiffnessLevel,
                                       ByVal valBeyObj As ValueBeyondObjective) As ParameterPack
        Get
            Return _paramMgr(respFunc, stiff, valBeyObj, DEFAULT_PARAMS)
        End Get
        Set(ByVal value As ParameterPack)
            If HasSpecificParameters(respFunc, stiff, valBeyObj) Then
                ChangeParameters(respFunc.GUID, respFunc, stiff, valBeyObj, value, respFunc.GetTypeAndIDString & " of " & respFunc.Owner.GetTypeAndIDString,
                    _paramMgr.RespFuncPacks, AddressOf CreateChangingEvt)
            Else
                AddParameters(respFunc, stiff, valBeyObj, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same add-or-change choice for packs shared by all objects of a Type; here the Type itself is
    ''' the table key, whereas the response-function form keys by GUID.
    ''' </summary>
    Public Default Property Parameters(ByVal forType As Type,
                                       ByVal stiff As StiffnessLevel,
                                       ByVal valBeyObj As ValueBeyondObjective) As ParameterPack
        Get
            Return _paramMgr(forType, stiff, valBeyObj, DEFAULT_PARAMS)
        End Get
        Set(ByVal value As ParameterPack)
            If HasSpecificParameters(forType, stiff, valBeyObj) Then
                ChangeParameters(forType, forType, stiff, valBeyObj, value, "objects of type """ & GetTypeName(forType) & """",
                    _paramMgr.TypePacks, AddressOf CreateChangingEvt)
            Else
                AddParameters(forType, stiff, valBeyObj, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the pack under respFunc.GUID through the generic add path, so validation and events
    ''' apply. If a pack is already stored for that GUID, stiffness and level, the inner
    ''' Dictionary.Add throws, so replacing one belongs to the indexer setter. Undo entries find
    ''' this overload and its Type twin by name and parameter types, so their signatures must stay
    ''' in step with the reflection lookups.
    ''' </summary>
    Public Overloads Sub AddParameters(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective, ByVal params As ParameterPack)
        AddParameters(respFunc.GUID, respFunc, stiff, valBeyObj, params, respFunc.GetTypeAndIDString & " of " & respFunc.Owner.GetTypeAndIDString,
            _paramMgr.RespFuncPacks, AddressOf CreateAddingEvt)
    End Sub

    ''' <summary>
    ''' Type-keyed twin of the add above, with a description naming the type for undo text.
    ''' </summary>
    Public Overloads Sub AddParameters(ByVal forType As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective, ByVal params As ParameterPack)
        AddParameters(forType, forType, stiff, valBeyObj, params, "objects of type """ & GetTypeName(forType) & """",
            _paramMgr.TypePacks, AddressOf CreateAddingEvt)
    End Sub

    ''' <summary>
    ''' Does nothing and raises no event when no pack is stored for this target, stiffness and
    ''' level. Undo entries find this overload by name and parameter types through reflection.
    ''' </summary>
    Public Overloads Sub RemoveParameters(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective)
        RemoveParameters(respFunc.GUID, respFunc, stiff, valBeyObj, respFunc.GetTypeAndIDString & " of " & respFunc.Owner.GetTypeAndIDString,
            _paramMgr.RespFuncPacks, AddressOf CreateRemovingEvt)
    End Sub

    Public Overloads Sub RemoveParameters(ByVal forType As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective)
        RemoveParameters(forType, forType, stiff, valBeyObj, "objects of type """ & GetTypeName(forType) & """",
            _paramMgr.TypePacks, AddressOf CreateRemovingEvt)
    End Sub

    ''' <summary>
    ''' The indexer setters depend on this answer: True routes to ChangeParameters, which indexes
    ''' into(key) and so needs the key to be present, and False routes to AddParameters.
    ''' </summary>
    Public Overloads Function HasSpecificParameters(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective) As Boolean
        Return _paramMgr.HasSpecificParameters(respFunc, stiff, valBeyObj)
    End Function

    Public Overloads Function HasSpecificParameters(ByVal forType As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective) As Boolean
        Return _paramMgr.HasSpecificParameters(forType, stiff, valBeyObj)
    End Function

    ''' <summary>
    ''' Reports the whole real line for every argument. The parabola is defined everywhere, and each
    ''' square root is used only where its argument is at least F or H, both non-negative, so any
    ''' response with objective ≠ limit gets a finite score.
    ''' </summary>
    Public Overrides ReadOnly Property Support(ByVal forRespFunc As ResponseFunction, ByVal stiffness As StiffnessLevel,
                                               ByVal valBeyObj As ValueBeyondObjective) As Pair(Of Double, Double)
        Get
            Return MakePair(Of Double, Double)(Double.NegativeInfinity, Double.PositiveInfinity)
        End Get
    End Property

    ''' <summary>
    ''' Constant 1, because D, H and Phi are derived so that both Feasible and SuperOptimal equal 1
    ''' at x = 1.
    ''' </summary>
    Public Overrides ReadOnly Property ValueAtObjective(ByVal respFunc As ResponseFunction, ByVal stiffness As StiffnessLevel,
                                                        ByVal valBeyObj As ValueBeyondObjective) As Double
        Get
            Return 1.0
        End Get
    End Property

    ''' <summary>
    ''' Equals C, because Violated(0) = C and Feasible(0) = D·√F + C − Psi = C.
    ''' </summary>
    Public Overrides ReadOnly Property ValueAtLimit(ByVal respFunc As ResponseFunction, ByVal stiffness As StiffnessLevel,
                                                    ByVal valBeyObj As ValueBeyondObjective) As Double
        Get
            Return Parameters(respFunc, stiffness, valBeyObj).C
        End Get
    End Property

    ''' <summary>
    ''' Rescales so that the limit maps to x = 0 and the objective to x = 1, then picks the curve by
    ''' where the raw response sits: below the limit, between the two, or at or above the objective.
    ''' This assumes lim &lt; obj; obj = lim divides by zero. Example: lim 10, obj 20 and response
    ''' 15 give x = 0.5 on the feasible curve.
    ''' </summary>
    Public Shared Function NormalizeForMaximization(ByVal response As Double, ByVal lim As Double, ByVal obj As Double,
                                                    ByVal params As ParameterPack) As Double
        Dim x = (response - lim) / (obj - lim)
        If response < lim Then
            Return Violated(x, params)
        ElseIf response < obj Then
            Return Feasible(x, params)
        Else
            Return SuperOptimal(x, params)
        End If
    End Function

    ''' <summary>
    ''' Negating all three values turns smaller-is-better into larger-is-better without changing x.
    ''' Limit 20, objective 10 and response 15 become −20, −10 and −15, giving x = (−15 + 20)/(−10 +
    ''' 20) = 0.5.
    ''' </summary>
    Public Shared Function NormalizeForMinimization(ByVal response As Double, ByVal lim As Double, ByVal obj As Double,
                                                    ByVal params As ParameterPack) As Double
        Return NormalizeForMaximization(-response, -lim, -obj, params)
    End Function

    ''' <summary>
    ''' Mirrors the limit about the objective (2·obj − lim) so a band exists on both sides.
    ''' Responses at or below obj are scored from below using the smaller bound, and responses above
    ''' obj from above using the larger. With obj 10 and lim 14 (or 6) the bounds are 6 and 14:
    ''' response 8 gives x = (8 − 6)/(10 − 6) = 0.5, response 12 also reaches x = 0.5 by the
    ''' minimizing path, and response 10 scores 1.
    ''' </summary>
    Public Shared Function NormalizeForSeekValue(ByVal response As Double, ByVal lim As Double, ByVal obj As Double,
                                                  ByVal params As ParameterPack) As Double
        Dim objBottomOfLimitTop = obj - (lim - obj)
        If response <= obj Then Return NormalizeForMaximization(response, Math.Min(lim, objBottomOfLimitTop), obj, params)
        Return NormalizeForMinimization(response, Math.Max(lim, objBottomOfLimitTop), obj, params)
    End Function

    ''' <summary>
    ''' The base version hands errLog to ValidateLog and returns it without adding any entries, so
    ''' the pack, stiffness, level and key go unused here and overrides supply the actual rules. The
    ''' add and change handlers cancel whenever the returned log has errors.
    ''' </summary>
    Public Overridable Function CheckParameterPack(ByVal pack As ParameterPack, ByVal stiffness As StiffnessLevel,
                                                   ByVal valBeyObj As ValueBeyondObjective, ByVal key As String,
                                                   Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Runs CheckParameterPack over every stored pack in both tables, each with an empty key
    ''' string, and collects the results into one log. DEFAULT_PARAMS is not visited.
    ''' </summary>
    Public Overridable Function CheckAllParameterPacks(Optional ByVal errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        For Each typePack In _paramMgr.TypePacks
            For Each stiffPack In typePack.Value
                For Each bevyObjPack In stiffPack.Value
                    CheckParameterPack(bevyObjPack.Value, stiffPack.Key, bevyObjPack.Key, "", errLog)
                Next
            Next
        Next

        For Each rfPack In _paramMgr.RespFuncPacks
            For Each stiffPack In rfPack.Value
                For Each bevyObjPack In stiffPack.Value
                    CheckParameterPack(bevyObjPack.Value, stiffPack.Key, bevyObjPack.Key, "", errLog)
                Next
            Next
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' The pack checks run first and their log is passed to the base check, so both sets of
    ''' findings end up in one log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        Return MyBase.VerifyUsability(CheckAllParameterPacks(errLog))
    End Function

    ''' <summary>
    ''' Drops every stored pack, including those LoadPresets added, before clearing the base data.
    ''' </summary>
    Public Overrides Sub ClearAllData()
        _paramMgr.ClearAllData()

        MyBase.ClearAllData()
    End Sub

    ''' <summary>
    ''' Uses the typed copy constructor, which copies the manager and does not rerun LoadPresets, so
    ''' edited or removed presets stay as they are in the clone.
    ''' </summary>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New QuadQuadQuadNormalizer(Me, copyUID)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim temp = TryCast(obj, QuadQuadQuadNormalizer)
        If temp Is Nothing Then Return False
        Return Me = temp
    End Function

    ''' <summary>
    ''' Compares base fields through the identity map, then the pack tables with the manager's =
    ''' operator.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        Dim otherQQQN = TryCast(other, QuadQuadQuadNormalizer)
        If otherQQQN Is Nothing Then Return False
        If Not MyBase.Equals(other, idMap) Then Return False
        Return _paramMgr = otherQQQN._paramMgr
    End Function

    ''' <summary>
    ''' Skips GUID comparison; the tables are compared with the manager's NonGUIDEquals.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        Dim otherQQQN = TryCast(other, QuadQuadQuadNormalizer)
        If otherQQQN Is Nothing Then Return False
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return _paramMgr.NonGUIDEquals(otherQQQN._paramMgr)
    End Function

    ''' <summary>
    ''' Identical references, including two Nothing values, are equal at once; otherwise the Entity
    ''' comparison settles the base fields before the tables are compared.
    ''' </summary>
    Public Overloads Shared Operator =(ByVal o1 As QuadQuadQuadNormalizer,
                                       ByVal o2 As QuadQuadQuadNormalizer) As Boolean
        If o1 Is o2 Then Return True
        If Not CType(o1, Entity) = CType(o2, Entity) Then Return False ' Mainly for null checking as Entity should override =
        Return o1._paramMgr = o2._paramMgr
    End Operator

    Public Overloads Shared Operator <>(ByVal o1 As QuadQuadQuadNormalizer,
                                        ByVal o2 As QuadQuadQuadNormalizer) As Boolean
        Return Not o1 = o2
    End Operator

    ''' <summary>
    ''' Writes each table only when it is non-empty, so Deserialize has to accept an absent entry;
    ''' the base part is then written into the same node.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If Not IsNullOrEmpty(_paramMgr.TypePacks) Then _
            into.AddObject("TypePacks", _paramMgr.TypePacks)
        If Not IsNullOrEmpty(_paramMgr.RespFuncPacks) Then _
            into.AddObject("RespFuncPacks", _paramMgr.RespFuncPacks)

        Return MyBase.Serialize(typeTag, into, forVersion, errLog)
    End Function

    ''' <summary>
    ''' Replaces both tables rather than merging into them, so presets loaded when the object was
    ''' constructed remain only if the archive contains them.
    ''' </summary>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forVersion As Version, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim typeName = GetTypeName(Of QuadQuadQuadNormalizer)(Me, "Name")
        ' The new empty dictionaries are the fallback for archives written without this table,
        ' since Serialize skips empty ones; an absent table is no fault, so nothing is logged.
        _paramMgr.TypePacks = from.ExtractObject(Of Dictionary(Of Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))))("TypePacks",
            New Dictionary(Of Type, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack)))(),
            errLog:=Nothing, nodeName:=typeName)
        _paramMgr.RespFuncPacks = from.ExtractObject(Of Dictionary(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))))("RespFuncPacks",
            New Dictionary(Of Guid, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack)))(),
            errLog:=Nothing, nodeName:=typeName)

        Return MyBase.Deserialize(typeTag, from, forVersion, errLog)
    End Function

#End Region

#Region "QuadQuadQuadNormalizer Helper Functions"

    ''' <summary>
    ''' Downward parabola −A·x²/2 + B·x + C, used for x &lt; 0; it equals C with slope B at x = 0
    ''' and falls without bound as x decreases. With the Soft/Medium pack, x = −0.5 gives −0.125 − 1
    ''' + 0 = −1.125.
    ''' </summary>
    Protected Shared Function Violated(ByVal normX As Double, ByVal params As ParameterPack) As Double
        Return (-params.A * normX * normX) / 2 + params.B * normX + params.C
    End Function

    ''' <summary>
    ''' Square-root rise used for 0 ≤ x &lt; 1; it meets Violated's value and slope at 0 and reaches
    ''' 1 at x = 1. With the Soft/Medium pack, x = 0.5 gives 1.414 × √0.625 − 0.5 ≈ 0.618.
    ''' </summary>
    Protected Shared Function Feasible(ByVal normX As Double, ByVal params As ParameterPack) As Double
        Return params.D * Math.Sqrt(normX + params.F) + params.C - params.Psi
    End Function

    ''' <summary>
    ''' Square-root tail used for x ≥ 1; it equals 1 with Feasible's slope at x = 1 and grows slowly
    ''' after that. With the Soft/Medium pack, x = 2 gives 0.2 × √1.0225 − 0.03 + 1 ≈ 1.172.
    ''' </summary>
    Protected Shared Function SuperOptimal(ByVal normX As Double, ByVal params As ParameterPack) As Double
        Return params.G * Math.Sqrt(normX + params.H - 1) - params.Phi + 1
    End Function

#End Region

#Region "Private Event Handling Methods"

    ''' <summary>
    ''' Shared add path for both tables. KeyT is the table key (Type or Guid) and ArgT is the object
    ''' reported in events (Type or ResponseFunction); the delegate passed in is the CreateAddingEvt
    ''' overload matching ArgT. Both pre-add events fire before anything is stored, so a cancel
    ''' leaves the tables untouched.
    ''' </summary>
    Private Overloads Sub AddParameters(Of KeyT, ArgT)(ByVal key As KeyT, ByVal arg As ArgT,
                                             ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                             ByVal params As ParameterPack, ByVal argDesc As String,
                                             ByVal into As IDictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))),
                                             ByVal addCreateFunc As CreateAddingEventFunc(Of ArgT))
        Dim evtArgs = addCreateFunc(arg, stiff, valBeyObj, params, "", False)
        RaiseEvent AddingParameters(Me, evtArgs)
        RaiseEvent AfterAddingParameters(Me, evtArgs)
        ' Read only after both pre-add events, so a cancel set by a handler of either event stops
        ' the add.
        If evtArgs.Cancel Then
            RaiseEvent AddParametersCanceled(Me, New AddParameterCanceledEventArgs(evtArgs))
        Else
            Dim typeParams As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack)) = Nothing
            ' Inner tables are created on first use, with room for three entries.
            If Not into.TryGetValue(key, typeParams) Then
                typeParams = New Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))(3)
                into.Add(key, typeParams)
            End If

            Dim stiffnessParams As Dictionary(Of ValueBeyondObjective, ParameterPack) = Nothing
            If Not typeParams.TryGetValue(stiff, stiffnessParams) Then
                stiffnessParams = New Dictionary(Of ValueBeyondObjective, ParameterPack)(3)
                typeParams.Add(stiff, stiffnessParams)
            End If
            ' Dictionary.Add throws if this level already holds a pack; the indexer setter avoids
            ' that by checking HasSpecificParameters first.
            stiffnessParams.Add(valBeyObj, params)

            ' The reflection lookups need the exact parameter lists of the public overloads, and
            ' ArgT selects the Type or ResponseFunction overload.
            Dim types() As Type = {GetType(ArgT), GetType(StiffnessLevel), GetType(ValueBeyondObjective), GetType(ParameterPack)}
            Dim remTypes() As Type = {GetType(ArgT), GetType(StiffnessLevel), GetType(ValueBeyondObjective)}
            ' Undo calls RemoveParameters with (arg, stiff, valBeyObj), and redo calls
            ' AddParameters with the pack as well. GetMethod with a type list finds public methods
            ' only, so the public overloads are the targets.
            Dim undos As New Common.Undoing.UndoPack(
                New Common.Undoing.UndoableComplimentaryMethodCall(Me, Me.GetType.GetMethod("RemoveParameters", remTypes), Me.GetType.GetMethod("AddParameters", types),
                    {arg, stiff, valBeyObj}, {arg, stiff, valBeyObj, params},
                    "Addition of parameters for stiffness " & stiff.ToString & " and value beyond objective " & valBeyObj.ToString & " for """ & argDesc & """ (" & params.ToShortString() & ")"))

            ' The AddedParameters handler in this class clears the manager's cache, so later
            ' lookups see the new pack.
            RaiseEvent AddedParameters(Me, New AddedParameterEventArgs(evtArgs, undos))
        End If
    End Sub

    ''' <summary>
    ''' Replaces a stored pack. into(key) must exist, which the indexer setter ensures through
    ''' HasSpecificParameters. The pack read here becomes both the event's old value and the value
    ''' undo restores.
    ''' </summary>
    Private Sub ChangeParameters(Of KeyT, ArgT)(ByVal key As KeyT, ByVal arg As ArgT,
                                              ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                              ByVal newParams As ParameterPack, ByVal argDesc As String,
                                              ByVal into As IDictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))),
                                              ByVal chngCreateFunc As CreateChangingEventFunc(Of ArgT))
        Dim typeVals = into(key)
        Dim oldParams = _paramMgr.GetParameters(typeVals, stiff, valBeyObj, DEFAULT_PARAMS).Second
        Dim evtArgs = chngCreateFunc(arg, stiff, valBeyObj, oldParams, newParams, "", False)
        RaiseEvent ChangingParameters(Me, evtArgs)
        RaiseEvent AfterChangingParameters(Me, evtArgs)
        If evtArgs.Cancel Then
            RaiseEvent ChangeParametersCanceled(Me, New ChangeParameterCanceledEventArgs(evtArgs))
        Else
            Dim stiffnessParams As Dictionary(Of ValueBeyondObjective, ParameterPack) = Nothing
            ' Creates the level table when this stiffness has no entry yet, so the indexed
            ' assignment below cannot fail on an absent stiffness.
            If Not typeVals.TryGetValue(stiff, stiffnessParams) Then
                stiffnessParams = New Dictionary(Of ValueBeyondObjective, ParameterPack)(3)
                typeVals.Add(stiff, stiffnessParams)
            End If
            ' Indexed assignment overwrites or inserts, whereas the add path's Add throws on an
            ' existing entry.
            typeVals(stiff)(valBeyObj) = newParams

            Dim types() As Type = {GetType(ArgT), GetType(StiffnessLevel), GetType(ValueBeyondObjective)}
            ' Undo targets the public three-argument Parameters indexer whose first parameter
            ' matches ArgT, with oldParams and newParams as the two values and (arg, stiff,
            ' valBeyObj) as the index arguments.
            Dim undos As New Common.Undoing.UndoPack(
                New Common.Undoing.UndoablePropertyChange(Me, Me.GetType.GetProperty("Parameters", types), oldParams, newParams,
                    "Change of parameters for stiffness " & stiff.ToString & " and value beyond objective " & valBeyObj.ToString & " for """ & argDesc & """" &
                    " from " & oldParams.ToShortString() & " to " & newParams.ToShortString(), {arg, stiff, valBeyObj}))

            RaiseEvent ChangedParameters(Me, New ChangedParameterEventArgs(evtArgs, undos))
        End If
    End Sub

    ''' <summary>
    ''' Shared remove path. It returns with no events when the key has no table or the manager
    ''' reports nothing stored for this stiffness and level; otherwise the pack being removed is
    ''' reported in the events and kept for undo.
    ''' </summary>
    Private Overloads Sub RemoveParameters(Of KeyT, ArgT)(ByVal key As KeyT, ByVal arg As ArgT,
                                                ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                                ByVal argDesc As String,
                                                ByVal from As IDictionary(Of KeyT, Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack))),
                                                ByVal remCreateFunc As CreateRemovingEventFunc(Of ArgT))
        Dim typeParams As Dictionary(Of StiffnessLevel, Dictionary(Of ValueBeyondObjective, ParameterPack)) = Nothing
        If Not from.TryGetValue(key, typeParams) Then Exit Sub

        Dim indParams = _paramMgr.GetParameters(typeParams, stiff, valBeyObj, DEFAULT_PARAMS)
        ' A False First ends the call: nothing is removed and no event fires.
        If Not indParams.First Then Exit Sub
        Dim indOldVal = indParams.Second

        Dim evtArgs = remCreateFunc(arg, stiff, valBeyObj, indOldVal, "", False)
        RaiseEvent RemovingParameters(Me, evtArgs)
        RaiseEvent AfterRemovingParameters(Me, evtArgs)
        If evtArgs.Cancel Then
            RaiseEvent RemoveParametersCanceled(Me, New RemoveParameterCanceledEventArgs(evtArgs))
        Else
            ' Prunes emptied levels upward, so a key whose last pack goes also leaves the table
            ' and drops out of ParameterizedTypes or ParameterizedResponseFunctions.
            Dim stiffnessParams = typeParams(stiff)
            stiffnessParams.Remove(valBeyObj)
            If stiffnessParams.Count = 0 Then typeParams.Remove(stiff)
            If typeParams.Count = 0 Then from.Remove(key)

            Dim types() As Type = {GetType(ArgT), GetType(StiffnessLevel), GetType(ValueBeyondObjective)}
            Dim addTypes() As Type = {GetType(ArgT), GetType(StiffnessLevel), GetType(ValueBeyondObjective), GetType(ParameterPack)}
            ' Undo re-adds the old pack through the public AddParameters overload and redo removes
            ' it again; the two type arrays select the overloads matching ArgT.
            Dim undos As New Common.Undoing.UndoPack(
                New Common.Undoing.UndoableComplimentaryMethodCall(Me, Me.GetType.GetMethod("AddParameters", addTypes), Me.GetType.GetMethod("RemoveParameters", types),
                    {arg, stiff, valBeyObj, indOldVal}, {arg, stiff, valBeyObj},
                    "Removal of parameters for stiffness " & stiff.ToString & " for """ & argDesc & """ (" & indOldVal.ToShortString() & ")"))

            RaiseEvent RemovedParameters(Me, New RemovedParameterEventArgs(evtArgs, undos))
        End If
    End Sub

    ''' <summary>
    ''' Clearing the manager's cache after each stored add, change or remove stops lookups from
    ''' returning a pack cached before the edit.
    ''' </summary>
    Private Sub me_AddedParameters(ByVal sender As QuadQuadQuadNormalizer, ByVal args As AddedParameterEventArgs) Handles Me.AddedParameters
        _paramMgr.ClearParamCache()
    End Sub

    Private Sub me_ChangedParameters(ByVal sender As QuadQuadQuadNormalizer, ByVal args As ChangedParameterEventArgs) Handles Me.ChangedParameters
        _paramMgr.ClearParamCache()
    End Sub

    Private Sub me_RemovedParameters(ByVal sender As QuadQuadQuadNormalizer, ByVal args As RemovedParameterEventArgs) Handles Me.RemovedParameters
        _paramMgr.ClearParamCache()
    End Sub

    ''' <summary>
    ''' Validates the proposed new pack; any error cancels with the log as the reason, and
    ''' ChangeParameters then raises ChangeParametersCanceled instead of storing the pack.
    ''' </summary>
    Private Sub me_ChangingParameters(ByVal who As QuadQuadQuadNormalizer, ByVal args As ChangingParameterEventArgs) Handles Me.ChangingParameters
        Dim errors = CheckParameterPack(args.NewValue, args.LimitStiffness, args.ValueBeyondObjective, "")
        If errors.HasErrors Then args.CancelWithReason(errors)
    End Sub

    ''' <summary>
    ''' Validates a pack before it is added; any error cancels, and the pack is not stored.
    ''' </summary>
    Private Sub me_AddingParameters(ByVal who As QuadQuadQuadNormalizer, ByVal args As AddingParameterEventArgs) Handles Me.AddingParameters
        Dim errors = CheckParameterPack(args.Value, args.LimitStiffness, args.ValueBeyondObjective, "")
        If errors.HasErrors Then args.CancelWithReason(errors)
    End Sub

#End Region

#Region "QuadQuadQuadNormalizer Private Functions/Subs"

    ''' <summary>
    ''' Constraints get curves one stiffness level stiffer than the defaults, for Medium only.
    ''' Soft takes Medium's default, Medium takes Hard's, and Hard gets its own steeper pack. The
    ''' assignments go through the indexer setter, so the add events and validation apply.
    ''' </summary>
    Private Sub LoadPresets()
        Me(GetType(Constraint), StiffnessLevel.Soft, ValueBeyondObjective.Medium) = DEFAULT_PARAMS(StiffnessLevel.Medium)(ValueBeyondObjective.Medium)
        Me(GetType(Constraint), StiffnessLevel.Medium, ValueBeyondObjective.Medium) = DEFAULT_PARAMS(StiffnessLevel.Hard)(ValueBeyondObjective.Medium)
        ' The Hard pack (15, 10, 0, 5) is steeper than any default: it scores −17.5 at x = −1, and
        ' with G = 5 about 1.52 at x = 2, against about 1.17 for the Hard/Medium default.
        Me(GetType(Constraint), StiffnessLevel.Hard, ValueBeyondObjective.Medium) = New ParameterPack(15, 10, 0, 5)
    End Sub

    ''' <summary>
    ''' These factory overloads match the delegate types at the end of the class; the generic
    ''' helpers receive them through AddressOf, and the overload used follows ArgT.
    ''' </summary>
    Private Function CreateChangingEvt(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                       ByVal oldVal As ParameterPack, ByVal newVal As ParameterPack,
                                       Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As ChangingParameterEventArgs
        Return New ChangingParameterEventArgs(tpe, stiff, valBeyObj, oldVal, newVal, context:=context, initCanceled:=initCanceled)
    End Function

    Private Function CreateChangingEvt(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                       ByVal oldVal As ParameterPack, ByVal newVal As ParameterPack,
                                       Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As ChangingParameterEventArgs
        Return New ChangingParameterEventArgs(respFunc, stiff, valBeyObj, oldVal, newVal, context:=context, initCanceled:=initCanceled)
    End Function

    Private Function CreateAddingEvt(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                     ByVal params As ParameterPack,
                                     Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As AddingParameterEventArgs
        Return New AddingParameterEventArgs(tpe, stiff, valBeyObj, params, context:=context, initCanceled:=initCanceled)
    End Function

    Private Function CreateAddingEvt(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                     ByVal params As ParameterPack,
                                     Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As AddingParameterEventArgs
        Return New AddingParameterEventArgs(respFunc, stiff, valBeyObj, params, context:=context, initCanceled:=initCanceled)
    End Function

    Private Function CreateRemovingEvt(ByVal tpe As Type, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                       ByVal params As ParameterPack,
                                       Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As RemovingParameterEventArgs
        Return New RemovingParameterEventArgs(tpe, stiff, valBeyObj, params, context:=context, initCanceled:=initCanceled)
    End Function

    Private Function CreateRemovingEvt(ByVal respFunc As ResponseFunction, ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                       ByVal params As ParameterPack,
                                       Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False) As RemovingParameterEventArgs
        Return New RemovingParameterEventArgs(respFunc, stiff, valBeyObj, params, context:=context, initCanceled:=initCanceled)
    End Function

#End Region

#Region "QuadQuadQuadNormalizer Constructors"

    ''' <summary>
    ''' Within a stiffness level only G differs (0.1, 0.2 and 0.4 for Low, Medium and High),
    ''' giving more credit past the objective. A and B rise with stiffness, so violations cost
    ''' more: at x = -1 the packs give -2.5, -7.5 and -13 for Soft, Medium and Hard. C is 0
    ''' throughout, so a response at its limit scores 0.
    ''' </summary>
    Shared Sub New()
        ' Built as mutable dictionaries that stay local, then published only through the read-only
        ' interface type.
        Dim defaultParams As New Dictionary(Of StiffnessLevel, IReadOnlyDictionary(Of ValueBeyondObjective, ParameterPack))(3)
        Dim stiffText As New Dictionary(Of ValueBeyondObjective, ParameterPack)(3)
        ' For these Soft packs D = √2 ≈ 1.414, F = 0.125 and Psi = 0.5; the Medium-level one (G =
        ' 0.2) also has H = 0.0225 and Phi = 0.03.
        stiffText.Add(ResponseFunction.ValueBeyondObjective.Low, New ParameterPack(1, 2, 0, 0.1))
        stiffText.Add(ResponseFunction.ValueBeyondObjective.Medium, New ParameterPack(1, 2, 0, 0.2))
        stiffText.Add(ResponseFunction.ValueBeyondObjective.High, New ParameterPack(1, 2, 0, 0.4))
        defaultParams.Add(ResponseFunction.StiffnessLevel.Soft, stiffText)
        Dim stiffLine As New Dictionary(Of ValueBeyondObjective, ParameterPack)(3)
        stiffLine.Add(ResponseFunction.ValueBeyondObjective.Low, New ParameterPack(5, 5, 0, 0.1))
        stiffLine.Add(ResponseFunction.ValueBeyondObjective.Medium, New ParameterPack(5, 5, 0, 0.2))
        stiffLine.Add(ResponseFunction.ValueBeyondObjective.High, New ParameterPack(5, 5, 0, 0.4))
        defaultParams.Add(ResponseFunction.StiffnessLevel.Medium, stiffLine)
        Dim stiffStone As New Dictionary(Of ValueBeyondObjective, ParameterPack)(3)
        stiffStone.Add(ResponseFunction.ValueBeyondObjective.Low, New ParameterPack(10, 8, 0, 0.1))
        stiffStone.Add(ResponseFunction.ValueBeyondObjective.Medium, New ParameterPack(10, 8, 0, 0.2))
        stiffStone.Add(ResponseFunction.ValueBeyondObjective.High, New ParameterPack(10, 8, 0, 0.4))
        defaultParams.Add(ResponseFunction.StiffnessLevel.Hard, stiffStone)
        DEFAULT_PARAMS = defaultParams
    End Sub

    ''' <summary>
    ''' Starts from an empty manager, then LoadPresets stores the presets through the indexer
    ''' setters, so they arrive as ordinary adds.
    ''' </summary>
    Public Sub New()
        MyBase.New(EachWordUpper(GetTypeName(Of QuadQuadQuadNormalizer)("Name")))

        _paramMgr = New ParameterPackManager(Of ParameterPack)()

        LoadPresets()
    End Sub

    ''' <summary>
    ''' Copies the source's tables through the manager's copy constructor instead of loading
    ''' presets, so the source's edits to them carry over.
    ''' </summary>
    Public Sub New(ByVal copy As QuadQuadQuadNormalizer, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        _paramMgr = New ParameterPackManager(Of ParameterPack)(copy._paramMgr)
    End Sub

    ''' <summary>
    ''' Any other kind of normalizer has no packs of this kind to copy, so this starts from a new
    ''' manager and the presets.
    ''' </summary>
    Public Sub New(ByVal copy As Normalizer, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        _paramMgr = New ParameterPackManager(Of ParameterPack)()

        LoadPresets()
    End Sub

#End Region

#Region "QuadQuadQuadNormalizer Param Function Types"

    ''' <summary>
    ''' These signatures match the CreateAddingEvt, CreateChangingEvt and CreateRemovingEvt
    ''' overloads, letting one generic helper build event arguments for either Type or
    ''' ResponseFunction targets.
    ''' </summary>
    Private Delegate Function CreateAddingEventFunc(Of KeyT)(ByVal key As KeyT,
                                                             ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                                             ByVal params As ParameterPack, ByVal context As String, ByVal initCanceled As Boolean) _
        As AddingParameterEventArgs

    Private Delegate Function CreateChangingEventFunc(Of KeyT)(ByVal key As KeyT,
                                                             ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                                             ByVal oldVal As ParameterPack, ByVal newVal As ParameterPack,
                                                             ByVal context As String, ByVal initCanceled As Boolean) _
        As ChangingParameterEventArgs

    Private Delegate Function CreateRemovingEventFunc(Of KeyT)(ByVal key As KeyT,
                                                               ByVal stiff As StiffnessLevel, ByVal valBeyObj As ValueBeyondObjective,
                                                               ByVal params As ParameterPack, ByVal context As String, ByVal initCanceled As Boolean) _
        As RemovingParameterEventArgs

#End Region

End Class
