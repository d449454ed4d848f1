''' <summary>
''' Provides the basic data that every <c>ResponseFunction</c> needs to work.
''' </summary>
<Serializable>
Public MustInherit Class ResponseData
    Implements IEquatable(Of ResponseData)

    Private _obj As Double
    Private _lim As Double
    Private _limStiff As ResponseFunction.StiffnessLevel
    Private _aboveObjVal As ResponseFunction.ValueBeyondObjective
    Private _relImp As Double

    ''' <summary>
    ''' The scalar objective value at which the function is full value.
    ''' </summary>
    ''' <remarks>The objective is the "best possible" value that a response function can have when evaluated</remarks>
    Public ReadOnly Property Objective As Double
        Get
            Return _obj
        End Get
    End Property

    ''' <summary>
    ''' The scalar limit value at which the function is zero value.
    ''' </summary>
    ''' <remarks>The limit is the "least tolerable" value that a response function can have when evaluated</remarks>
    Public ReadOnly Property Limit As Double
        Get
            Return _lim
        End Get
    End Property

    ''' <summary>
    ''' A categorical value indicating how "hard" the limit is.
    ''' </summary>
    Public ReadOnly Property LimitStiffness As ResponseFunction.StiffnessLevel
        Get
            Return _limStiff
        End Get
    End Property

    ''' <summary>
    ''' A categorical value indicating how much to value values that lie beyond the objective.
    ''' </summary>
    ''' <remarks>Higher values will lead the response function to seek the maximum practicable value in response calculations, while lower values will lead to the response function having less effect once the objective is reached</remarks>
    Public ReadOnly Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
        Get
            Return _aboveObjVal
        End Get
    End Property

    ''' <summary>
    ''' The relative importance this response function should play in the evaluation of the entire scenario versus that of other response functions.
    ''' </summary>
    Public ReadOnly Property RelativeImportance As Double
        Get
            Return _relImp
        End Get
    End Property

    ''' <summary>
    ''' True if the limit stiffness is Hard, false otherwise.
    ''' </summary>
    <System.Text.Json.Serialization.JsonIgnore>
    Public ReadOnly Property IsHard As Boolean
        Get
            ' Derived from LimitStiffness rather than stored, so JsonIgnore keeps it out of
            ' serialized output.
            Return _limStiff = ResponseFunction.StiffnessLevel.Hard
        End Get
    End Property

    Public Overrides Function ToString() As String
        ' Fields print in the order limit, objective, stiffness, importance, value beyond
        ' objective, using default number formatting. For example, the default constructor gives
        ' "L=0, O=0, S=Medium, I=1, V=Medium".
        Return "L=" & _lim.ToString & ", O=" & _obj.ToString & ", S=" & _limStiff.ToString & ", I=" & _relImp.ToString & ", V=" & _aboveObjVal.ToString
    End Function

    Public Overloads Function ToString(ByVal numFormat As String) As String
        ' numFormat applies only to the three Double fields. The two enums always print by name.
        Return "L=" & _lim.ToString(numFormat) & ", O=" & _obj.ToString(numFormat) & ", S=" & _limStiff.ToString & ", I=" & _relImp.ToString(numFormat) & ", V=" & _aboveObjVal.ToString
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' TryCast yields Nothing for any object that is not a ResponseData, and the typed overload
        ' turns that into False.
        Return Equals(TryCast(obj, ResponseData))
    End Function

    Public Overloads Function Equals(other As ResponseData) As Boolean Implements IEquatable(Of ResponseData).Equals
        ' The Nothing check must come first, because operator = reads fields from both operands
        ' without checking them.
        Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Shared Operator =(ByVal o1 As ResponseData, ByVal o2 As ResponseData) As Boolean
        ' Both operands must be non-Nothing. All five fields are compared, with exact Double
        ' equality, so a NaN limit, objective or importance never compares equal. A field added to
        ' the class must also be added here, in the copy constructor and in ToString.
        Return o1._limStiff = o2._limStiff AndAlso o1._lim = o2._lim AndAlso o1._obj = o2._obj AndAlso o1._relImp = o2._relImp AndAlso o1._aboveObjVal = o2._aboveObjVal
    End Operator

    Public Shared Operator <>(ByVal o1 As ResponseData, ByVal o2 As ResponseData) As Boolean
        Return Not (o1 = o2)
    End Operator

    ''' <summary>
    ''' Sets the value of the function <see cref="Limit">Limit</see>.
    ''' </summary>
    ''' <param name="lim"></param>
    Protected Sub SetLimit(ByVal lim As Double)
        _lim = lim
    End Sub

    ''' <summary>
    ''' Sets the value of the function <see cref="Objective">Objective</see>.
    ''' </summary>
    ''' <param name="obj"></param>
    Protected Sub SetObjective(ByVal obj As Double)
        _obj = obj
    End Sub

    ''' <summary>
    ''' Sets the value of the function <see cref="ValueBeyondObjective">value above objective</see>.
    ''' </summary>
    ''' <param name="valAboveObj"></param>
    Protected Sub SetValueBeyondObjective(ByVal valAboveObj As ResponseFunction.ValueBeyondObjective)
        _aboveObjVal = valAboveObj
    End Sub

    ''' <summary>
    ''' Sets the value of the function <see cref="LimitStiffness">limit stiffness</see>.
    ''' </summary>
    ''' <param name="limStiff"></param>
    Protected Sub SetLimitStiffness(ByVal limStiff As ResponseFunction.StiffnessLevel)
        _limStiff = limStiff
    End Sub

    ''' <summary>
    ''' Sets the value of the function <see cref="RelativeImportance">importance</see>.
    ''' </summary>
    ''' <param name="relImp"></param>
    Protected Sub SetRelativeImportance(ByVal relImp As Double)
        _relImp = relImp
    End Sub

    ''' <summary>
    ''' Defaults are importance 1, limit and objective 0, and Medium for both categorical settings.
    ''' </summary>
    Protected Sub New(Optional relImp As Double = 1, Optional limit As Double = 0.0R, Optional objective As Double = 0.0R,
                      Optional stiffness As ResponseFunction.StiffnessLevel = ResponseFunction.StiffnessLevel.Medium,
                      Optional aboveObjVal As ResponseFunction.ValueBeyondObjective = ResponseFunction.ValueBeyondObjective.Medium)
        _lim = limit
        _obj = objective
        _limStiff = stiffness
        _relImp = relImp
        _aboveObjVal = aboveObjVal
    End Sub

    ''' <summary>
    ''' Copies every field, so the copy compares equal to the source under operator =.
    ''' </summary>
    Protected Sub New(copy As ResponseData)
        _lim = copy._lim
        _obj = copy._obj
        _limStiff = copy._limStiff
        _relImp = copy._relImp
        _aboveObjVal = copy._aboveObjVal
    End Sub

End Class
