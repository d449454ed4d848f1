Option Explicit On
Option Strict On

Imports DRANONO.GUI
Imports Common.Exceptions
Imports System.Windows.Forms
Imports Common.Reflection.UtilFuncs
Imports Common.Util.UtilFuncs

Namespace Global.DRANONO

''' <summary>
''' Manager class used to share form mappings throughout the GUI.  If a form type is not mapped to a evaluator type a call to
''' <code>FormType</code> will throw an exception.
''' </summary>
Public Class EvaluationFormManager

  ''' <summary>
  ''' Gets the <see cref="Type"/> of the form that displays the properties of <see cref="Evaluator"/>s of type 
  ''' <paramref name="evalerType"/>.
  ''' </summary>
  ''' <param name="evalerType">The <see cref="Evaluator"/> type to get the form type of.</param>
  ''' <returns>The type that inherits from <see cref="TMO.GUI.TMOForm"/> used to display a <see cref="Type"/> of 
  ''' <paramref name="evalerType"/>.</returns>
  Public Shared ReadOnly Property FormType(ByVal evalerType As Type) As Type
    Get
      Dim ft As Type = Nothing
      ' The lookup is by exact runtime type. A subclass of a mapped evaluator type is not found
      ' and gets the exception.
      If Not FORM_MAPPINGS.TryGetValue(evalerType, ft) Then _
        Throw New ApplicationError("There is no mapping of a form type to display evaluators of type """ & evalerType.Name & """.")

      Return ft
    End Get
  End Property

  ''' <summary>
  ''' Creates a new instance of <see cref="TMO.GUI.TMOForm"/> that displays the properties of an evaluator of type 
  ''' <paramref name="evalerType"/>.
  ''' </summary>
  ''' <typeparam name="FormT">The class to cast the created form to.</typeparam>
  ''' <param name="evalerType">The type of evaluator to create a display form for.</param>
  ''' <param name="conArgs">The arguments to pass to the form's constructor.</param>
  ''' <returns>A new instance of <paramref name="FormT"></paramref> configured to edit a 
  ''' <see cref="Type"/> of <paramref name="evalerType"/>.</returns>
  Public Shared Function CreateFormInstance(Of FormT As DRANONO.GUI.TMOForm)(ByVal evalerType As Type, ByVal ParamArray conArgs() As Object) As FormT
    ' conArgs must match a constructor of the mapped form type, and that form must be assignable
    ' to FormT.
    Return CreateObjectInstance(Of FormT)(FormType(evalerType), conArgs)
  End Function

  ''' <summary>
  ''' Creates a new instance of <see cref="TMO.GUI.TMOForm"/> that displays the properties of the given evaluator
  ''' </summary>
  ''' <typeparam name="EvalerT">The type of evaluator to create a form for.</typeparam>
  ''' <typeparam name="FormT">The type to cast the form to.</typeparam>
  ''' <param name="evaler">The evaluator to find a form for.</param>
  ''' <param name="conArgs">The arguments to supply to the instance's constructor.</param>
  ''' <returns>A new instance of <typeparamref name="FormT"/> used to display the properties of <paramref name="evaler"/>.</returns>
  Public Shared Function CreateFormInstance(Of EvalerT As Evaluator, FormT As DRANONO.GUI.TMOForm)(ByVal evaler As EvalerT,
                                                                                                ByVal ParamArray conArgs() As Object) As FormT
    ' The key is the runtime type of evaler, not EvalerT, so a base-typed variable still finds the
    ' right form.
    Return CreateObjectInstance(Of FormT)(FormType(evaler.GetType()), conArgs)
  End Function

  ''' <summary>
  ''' Table of mappings of <see cref="Evaluator"/> to <see cref="TMO.GUI.TMOForm"/> that allows easy location of the form type to use.
  ''' </summary>
  ''' <remarks>Any added entries must inherit from <see cref="TMO.GUI.TMOForm"/> and return a value of type
  ''' <see cref="Evaluator"/> in <code>Value</code></remarks>
  Private Shared FORM_MAPPINGS As New Dictionary(Of Type, Type)(5)

  Shared Sub New()
    ' Dictionary.Add throws on a duplicate key, so each evaluator type can be mapped only once.
    ' Several types may share one form.
    FORM_MAPPINGS.Add(GetType(BasicModelEvaluator), GetType(frmConfigureEvaluator))
    ' Same form as the basic model evaluator.
    FORM_MAPPINGS.Add(GetType(BasicSOSEvaluator), GetType(frmConfigureEvaluator))
    FORM_MAPPINGS.Add(GetType(LSCModelEvaluator), GetType(frmConfigureLSCModelEvaluator))
  End Sub

  ''' <summary>
  ''' Private so that the class is used only through its Shared members.
  ''' </summary>
  Private Sub New()
    'Don't let an instance of this class be created
  End Sub

End Class

End Namespace
