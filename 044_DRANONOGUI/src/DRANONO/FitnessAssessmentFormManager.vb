Option Explicit On
Option Strict On

Imports DRANONO.GUI
Imports Common.Exceptions
Imports System.Windows.Forms
Imports Common.Reflection.UtilFuncs
Imports Common.Util.UtilFuncs

Namespace Global.DRANONO


''' <summary>
''' Manager class used to share form mappings throughout the GUI.  If a form type is not mapped to a assessor type a call to
''' <code>FormType</code> will throw an exception.
''' </summary>
Public Class FitnessAssessmentFormManager

  ''' <summary>
  ''' Gets the <see cref="Type"/> of the form that displays the properties of <see cref="FitnessAssessor"/>s of type 
  ''' <paramref name="ftnsAssType"/>.
  ''' </summary>
  ''' <param name="ftnsAssType">The <see cref="FitnessAssessor"/> type to get the form type of.</param>
  ''' <returns>The type that inherits from <see cref="TMO.GUI.TMOForm"/> used to display instances of <paramref name="ftnsAssType"/>.</returns>
  Public Shared ReadOnly Property FormType(ByVal ftnsAssType As Type) As Type
    Get
      Dim ft As Type = Nothing
      ' The lookup is by exact runtime type. Subclasses of mapped assessor types are not found and
      ' get the exception.
      If Not FORM_MAPPINGS.TryGetValue(ftnsAssType, ft) Then _
        Throw New ApplicationError("There is no mapping of a form type to display fitness assessors of type """ & ftnsAssType.Name & """.")

      Return ft
    End Get
  End Property

  ''' <summary>
  ''' Creates a new instance of <see cref="TMO.GUI.TMOForm"/> that displays the properties of a fitness assessor of type 
  ''' <paramref name="ftnsAssType"/>.
  ''' </summary>
  ''' <typeparam name="FormT">The class to cast the created form to.</typeparam>
  ''' <param name="ftnsAssType">The type of assessor to create a display form for.</param>
  ''' <param name="conArgs">The arguments to pass to the form's constructor.</param>
  ''' <returns>A new instance of <paramref name="FormT"></paramref> configured to edit a 
  ''' <see cref="Type"/> of <paramref name="ftnsAssType"/>.</returns>
  Public Shared Function CreateFormInstance(Of FormT As DRANONO.GUI.TMOForm)(ByVal ftnsAssType As Type, ByVal ParamArray conArgs() As Object) As FormT
    ' conArgs must match a constructor of the mapped form type, and the created form must be
    ' assignable to FormT.
    Return CreateObjectInstance(Of FormT)(FormType(ftnsAssType), conArgs)
  End Function

  ''' <summary>
  ''' Creates a new instance of <see cref="TMO.GUI.TMOForm"/> that displays a set of manipulatable parameters of the given assessor.
  ''' </summary>
  ''' <typeparam name="AssessorT">The type of assessor to create a form to manipulate.</typeparam>
  ''' <typeparam name="FormT">The type to cast the created form to.</typeparam>
  ''' <param name="ftnsAss">The assessor to create a form for.</param>
  ''' <param name="conArgs">The arguments to pass to the constructor of the assessment form.</param>
  ''' <returns>An instance of <typeparamref name="FormT" /> that displays and manipulates some of the properties of <paramref name="ftnsAss" />.</returns>
  Public Shared Function CreateFormInstance(Of AssessorT As FitnessAssessor, FormT As DRANONO.GUI.TMOForm)(ByVal ftnsAss As AssessorT,
                                                                                                       ByVal ParamArray conArgs() As Object) As FormT
    ' The key is the runtime type of ftnsAss, so the form matches the actual assessor, not
    ' AssessorT.
    Return CreateObjectInstance(Of FormT)(FormType(ftnsAss.GetType()), conArgs)
  End Function

  ''' <summary>
  ''' Table of mappings of <see cref="FitnessAssessor"/> to <see cref="TMO.GUI.TMOForm"/> that allows easy location of 
  ''' the form type to use.
  ''' </summary>
  ''' <remarks>Any added entries must inherit from <see cref="TMO.GUI.TMOForm"/> and return a value of type
  ''' <see cref="FitnessAssessor"/> in <code>Value</code></remarks>
  Private Shared FORM_MAPPINGS As New Dictionary(Of Type, Type)(5)

  Shared Sub New()
    ' Model and SOS assessors map to separate forms. Dictionary.Add throws if a type is added
    ' twice.
    FORM_MAPPINGS.Add(GetType(SummingModelFitnessAssessor), GetType(frmConfigureModelFitnessAssessor))
    FORM_MAPPINGS.Add(GetType(SummingFlatSOSFitnessAssessor), GetType(frmConfigureSOSFitnessAssessor))
  End Sub

  ''' <summary>
  ''' Private so that the class is used only through its Shared members.
  ''' </summary>
  Private Sub New()
    'Don't let an instance of this class be created.
  End Sub

End Class

End Namespace
