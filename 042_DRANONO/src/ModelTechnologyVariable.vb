' Binds a technology variable to a specific model. The model and that model's system of systems
' are cached at construction and exposed through the IModelEntity members. Constructors forward
' the model as owner and context to the base type. Cloning, copying and equality all keep the
' result tied to a ModelTechnologyVariable and its model.
Imports Common.Entities
Imports Common.Identified
Imports Common.Util

<TypeNameAttribute("model technology variable")> Public Class ModelTechnologyVariable : Inherits TechnologyVariable : Implements IModelEntity

    ''' <summary>
    ''' Both references are assigned in every constructor from the same model, so mySOS always
    ''' matches myModel.SystemOfSystems as it was at construction.
    ''' </summary>
    Protected WithEvents myModel As Model
    Protected WithEvents mySOS As SystemOfSystems

    Public Overloads ReadOnly Property Model As Model Implements IModelEntity.Model
        Get
            Return myModel
        End Get
    End Property

    Public Overloads ReadOnly Property SystemOfSystems As SystemOfSystems Implements IModelEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of ModelTechnologyVariable)(Me, "Name")
        End Get
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Clones into the same model as the original, through the copy constructor that reads
        ' copy.Model.
        Return New ModelTechnologyVariable(Me, copyUID)
    End Function

    Public Overridable Overloads Function Clone(forModel As Model, Optional copyUID As Boolean = False) As IModelEntity Implements IModelEntity.Clone
        Return New ModelTechnologyVariable(Me, forModel, copyUID)
    End Function

    Public Overrides Sub Detach()
        ' Both cached references are cleared before the base detaches, so Model and
        ' SystemOfSystems return Nothing afterwards.
        myModel = Nothing
        mySOS = Nothing
        MyBase.Detach()
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then
            Return True
        Else
            Dim locOS = TryCast(obj, ModelTechnologyVariable)
            ' Casts both sides to TechnologyVariable so that the base type's = operator does the
            ' value comparison.
            Return locOS IsNot Nothing AndAlso DirectCast(Me, TechnologyVariable) = DirectCast(locOS, TechnologyVariable)
        End If
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim locOS = TryCast(other, ModelTechnologyVariable)
            Return locOS IsNot Nothing AndAlso MyBase.Equals(other, idMap)
        End If
    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then
            Return True
        Else
            Dim locOS = TryCast(other, ModelTechnologyVariable)
            Return locOS IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
        End If
    End Function

    Public Sub New(model As Model)
        ' Defaults are an empty name, a baseline of 0, Real values and a precision of 6.
        MyClass.New(model, String.Empty, 0, ValueTypeEnum.Real, 6)
    End Sub

    Public Sub New(model As Model, name As String, Optional baseline As Double = 0, Optional valueType As TechnologyVariable.ValueTypeEnum = ValueTypeEnum.Real, Optional precision As Integer = 6)
        ' The model is passed twice, together with its system of systems, so the base sees the
        ' same model in both of those positions.
        MyBase.New(model, model, model.SystemOfSystems, name, baseline, valueType, precision, True)

        myModel = model
        mySOS = myModel.SystemOfSystems

    End Sub

    Public Sub New(copy As ModelTechnologyVariable, forModel As Model, Optional copyUID As Boolean = True)
        ' The copy is rebound to forModel and its system of systems rather than keeping the source
        ' variable's model.
        MyBase.New(copy, forModel, forModel, forModel.SystemOfSystems, copyUID)

        myModel = forModel
        mySOS = myModel.SystemOfSystems
    End Sub

    Public Sub New(copy As ModelTechnologyVariable, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Model, copyUID)
    End Sub

End Class
