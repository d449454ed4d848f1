Imports Common.Collections

''' <summary>
''' Summing syngeristic fitness assessment algorithm to handle non-SOS algorithms.
''' </summary>
''' <remarks>
''' Does not allow multipliers.
''' </remarks>
<TypeNameAttribute("summing model fitness assessor")>
Public Class SummingModelFitnessAssessor
    Inherits ModelFitnessAssessor

#Region " CONSTRUCTION "

    ''' <summary>
    ''' A single dictionary shared by every instance and handed out directly by ResponsesInstalled.
    ''' Its key and value are both OVERALL_FITNESS_TAG.
    ''' </summary>
    Private Shared ReadOnly INSTALLED_RESPS As New Dictionary(Of String, String)(1)

    Shared Sub New()
        INSTALLED_RESPS.Add(OVERALL_FITNESS_TAG, OVERALL_FITNESS_TAG)
    End Sub

    Public Sub New(ByVal forModel As Model)
        MyClass.New(forModel, CType(Nothing, Normalizer))
    End Sub

    Public Sub New(ByVal forModel As Model, ByVal norm As Normalizer)
        ' Unlike the SOS assessor, the type name is passed through EachWordUpper before being used
        ' as the entity name.
        MyBase.New(forModel, EachWordUpper(GetTypeName(Of SummingModelFitnessAssessor)("Name")), norm)
    End Sub

    ''' <summary>
    ''' Lets subclasses supply their own name while reusing this construction path.
    ''' </summary>
    Protected Sub New(ByVal forModel As Model, ByVal name As String, Optional norm As Normalizer = Nothing)
        MyBase.New(forModel, name, norm)
    End Sub

    ''' <summary>
    ''' copyUID defaults to True when copying onto another model.
    ''' </summary>
    Public Sub New(ByVal copy As SummingModelFitnessAssessor, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    ''' <summary>
    ''' copyUID defaults to False here, so a plain copy gets a new UID unless asked otherwise.
    ''' </summary>
    Public Sub New(ByVal copy As SummingModelFitnessAssessor, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#Disable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
    ''' <summary>
    ''' This cast-ctor is designed to allow for the change having on model assessor to have based on the 
    ''' removal of another.
    ''' </summary>
    ''' <param name="copy"></param>
    ''' <param name="forModel"></param>
    ''' <param name="copyUID"></param>
    Public Sub New(ByVal copy As SOSFitnessAssessor, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
#Enable Warning BC42301 ' XML comment block must immediately precede the language element to which it applies.
        ' Builds a model assessor from an SOS assessor, so an assessor can change kind while
        ' keeping the copied state.
        MyBase.New(copy, forModel, copyUID)
    End Sub

    Public Sub New(ByVal copy As ModelFitnessAssessor, ByVal forModel As Model, Optional ByVal copyUID As Boolean = True)
        MyBase.New(copy, forModel, copyUID)
    End Sub

    Public Sub New(ByVal copy As ModelFitnessAssessor, Optional ByVal copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
    End Sub

#End Region ' CONSTRUCTION

#Region " TYPE "

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property


    ''' <summary>
    ''' Assesses the fitness of the given response function, ''respFunc'', having the given response, 
    ''' ''resp'', by simple addition.
    ''' </summary>
    ''' <param name="respFunc">The response function to assess the fitness of.</param>
    ''' <param name="resp">The response to consider.</param>
    ''' <returns>The fitness.</returns>
    Public Overrides Function AssessFitness(ByVal respFunc As ResponseFunction, ByVal resp As Response) As Double
        ' The response function's fitness is whatever ComputeFitnessAdd yields for this response.
        Return ComputeFitnessAdd(respFunc, resp)
    End Function

    ''' <summary>
    ''' Returns a dictionary having a key equal to @SummingSOSFitnessAssessor.OVERALL_FITNESS_TAG and a value 
    ''' equal to "Overall Fitness".  This is because, this type of fitness assessor only records the overall
    ''' fitness up at the SOS level; it rolls up all the value from different models and echelons.
    ''' </summary>
    Public Overrides ReadOnly Property ResponsesInstalled() As IReadOnlyDictionary(Of String, String)
        Get
            ' The same shared dictionary is returned on every call.
            Return INSTALLED_RESPS
        End Get
    End Property

    Public Overrides Function Clone(ByVal forModel As Model, Optional ByVal copyUID As Boolean = False) As IModelEntity
        ' The copy is bound to the given model; copyUID defaults to False.
        Return New SummingModelFitnessAssessor(Me, forModel, copyUID)
    End Function

    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        Return New SummingModelFitnessAssessor(Me, copyUID)
    End Function

#End Region ' TYPE

End Class
