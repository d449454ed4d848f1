Imports DRANONO.Targets
Imports DRANONO.UnitTesting
Imports Common.Util
Imports Common.Reflection
Imports DRANONO.Test.Targets
Imports Common.GUI.Binding
Imports DRANONO.Controls.GUI
Imports Common.Entities
Imports Common.Collections
Imports DRANONO.Attack.Strategic

Partial Public Class frmConfigureSOSFitnessAssessor
  Inherits frmConfigureFitnessAssessor

  ''' <summary>
  ''' Shared by all instances and returned directly by Normalizers, so every dialog offers this
  ''' one choice.
  ''' </summary>
  Private Shared ReadOnly NORMERS As New List(Of NormalizerEntry)(2)

  Shared Sub New()
    NORMERS.Add(New NormalizerEntry("Quad-Quad-Quad", GetType(QuadQuadQuadNormalizer)))
  End Sub

  ''' <summary>
  ''' Leaves no assessor; CreateNormalizer reads myFitnessAssessor.Normalizer, so only the public
  ''' constructor gives a usable form.
  ''' </summary>
  Protected Sub New()
    InitializeComponent()
    myNormalizer = Nothing
    myFitnessAssessor = Nothing
  End Sub

  Public Sub New(assessor As FitnessAssessor, sos As SystemOfSystems, parent As Form, utils As TMOForm.Utilities)
    MyBase.New(assessor, parent, utils)
    InitializeComponent()

    ' Assigned only after the base constructor and InitializeComponent have run, so anything
    ' they trigger sees mySOS as Nothing.
    Me.mySOS = sos
  End Sub

  Protected WithEvents mySOS As SystemOfSystems

  Public ReadOnly Property SystemOfSystems As SystemOfSystems
    Get
      Return mySOS
    End Get
  End Property

  Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Runs after base close handling; clearing the WithEvents field unhooks any Handles-clause
    ' handlers, and SystemOfSystems then returns Nothing.
    mySOS = Nothing
  End Sub

  ''' <summary>
  ''' Creates an instance of a Normalizer based on the Type of the NormalizerEntry.
  ''' The instance is copied from the FitnessAssessor.Normalizer
  ''' </summary>
  ''' <param name="normEntry">The NormalizerEntry containing the Type to create</param>
  ''' <returns>An instance of a Normalizer</returns>
  Protected Overrides Function CreateNormalizer(normEntry As NormalizerEntry) As Normalizer
    Dim newNorm = Common.Reflection.UtilFuncs.CreateObjectInstance(Of Normalizer)(normEntry.NormalizerType, myFitnessAssessor.Normalizer, False)
    newNorm.ResolveAllReferences()
    ' Replaces any StringID carried over from the copied normalizer.
    newNorm.StringID = Common.Util.UtilFuncs.EachWordUpper(newNorm.TypeName)
    Return newNorm
  End Function

  ''' <summary>
  ''' Use a factory method which provides an appropriate UserControl to manage inputs 
  ''' to this Normalizer's properties.
  ''' </summary>
  ''' <param name="forNorm">The Normalizer for which to create a GUI for input management</param>
  ''' <returns>A Control which allows the inputs for the given Normalizer</returns>
  Protected Overrides Function CreateNormalizerInputControl(forNorm As Normalizer) As ucConfigureNormalizer
    ' Create the user control.
    Return Common.Reflection.UtilFuncs.CreateObjectInstance(
        Of ucConfigureNormalizer)(NormalizerControlManager.ControlType(forNorm.GetType, mySOS),
        myNormalizer, mySOS)
  End Function

  ''' <summary>
  ''' Gets a collection of all Normalizers, paired with a Type specifying the specific
  ''' type of Normalizer to create.
  ''' </summary>
  Protected Overrides ReadOnly Property Normalizers As IReadOnlyList(Of NormalizerEntry)
    Get
      Return NORMERS
    End Get
  End Property

End Class
