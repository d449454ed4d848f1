Option Explicit On
Option Strict On

Imports DRANONO.GUI
Imports Common.Exceptions
Imports System.Windows.Forms
Imports Common.Reflection.UtilFuncs
Imports Common.Util.UtilFuncs

Namespace Global.DRANONO

''' <summary>
''' Manager class used to share control mappings throughout the GUI.  If a control type is not mapped to a normalizer type a call to
''' <code>ControlType</code> will throw an exception.
''' </summary>
Public Class NormalizerControlManager

  ''' <summary>
  ''' Gets the <see cref="Type"/> of the control that displays the properties of <see cref="Normalizer"/>s of type 
  ''' <paramref name="normType"/> for the given <paramref name="forModel" />.
  ''' </summary>
  ''' <param name="normType">The <see cref="Normalizer"/> type to get the form type of.</param>
  ''' <param name="forModel">The <see cref="Model" /> for which the normalizer is used.</param>
  ''' <returns>The type that inherits from <see cref="Control"/> used to display a <see cref="Type"/> of 
  ''' <paramref name="normType"/>.</returns>
  Public Shared ReadOnly Property ControlType(ByVal normType As Type, ByVal forModel As Model) As Type
    Get
      ' Only the declared type of forModel picks this table. Its value is never read, so Nothing
      ' in a Model variable works.
      Dim ct As Type = Nothing
      ' The lookup is by exact normalizer type. A subclass of a mapped normalizer is not found.
      If Not MOD_CONT_MAPPINGS.TryGetValue(normType, ct) Then _
        Throw New ApplicationError("There is no mapping of a control type to display normalizers of type """ & normType.Name & """ for models.")

      Return ct
    End Get
  End Property

  ''' <summary>
  ''' Gets the <see cref="Type"/> of the control that displays the properties of <see cref="Normalizer"/>s of type 
  ''' <paramref name="normType"/> for the given <paramref name="forSOS" />.
  ''' </summary>
  ''' <param name="normType">The <see cref="Normalizer"/> type to get the form type of.</param>
  ''' <param name="forSOS">The <see cref="SystemOfSystems" /> for which the normalizer is used.</param>
  ''' <returns>The type that inherits from <see cref="Control"/> used to display a <see cref="Type"/> of 
  ''' <paramref name="normType"/>.</returns>
  Public Shared ReadOnly Property ControlType(ByVal normType As Type, ByVal forSOS As SystemOfSystems) As Type
    Get
      ' Only the declared type of forSOS selects the SOS table. A bare Nothing literal cannot pick
      ' between the two overloads.
      Dim ct As Type = Nothing
      If Not SOS_CONT_MAPPINGS.TryGetValue(normType, ct) Then _
        Throw New ApplicationError("There is no mapping of a control type to display normalizers of type """ & normType.Name & """ for systems of systems.")

      Return ct
    End Get
  End Property

  ''' <summary>
  ''' Creates a new instance of <see cref="UserControl"/> that displays the properties of a normalizer of type 
  ''' <paramref name="normType"/>.
  ''' </summary>
  ''' <typeparam name="ControlT">The class to cast the created control to.</typeparam>
  ''' <param name="normType">The type of normalizer to create a display form for.</param>
  ''' <param name="forModel">The model for which the given normalizer is used.</param>
  ''' <param name="conArgs">The arguments to pass to the control's constructor.</param>
  ''' <returns>A new instance of <typeparamref name="ControlT"></typeparamref> configured to edit a 
  ''' <see cref="Type"/> of <paramref name="normType"/>.</returns>
  Public Shared Function CreateControlInstance(Of ControlT As Control)(ByVal normType As Type, ByVal forModel As Model, ByVal ParamArray conArgs() As Object) As ControlT
    ' conArgs must match a constructor of the mapped control type, and that control must be
    ' assignable to ControlT.
    Return CreateObjectInstance(Of ControlT)(ControlType(normType, forModel), conArgs)
  End Function

  ''' <summary>
  ''' Creates a new instance of <see cref="UserControl"/> that displays the properties of the given normalizer for the given model.
  ''' </summary>
  ''' <typeparam name="NormT">The type of normalizer to create a control for.</typeparam>
  ''' <typeparam name="ControlT">The type to cast the control to.</typeparam>
  ''' <param name="norm">The normalizer to find a control for.</param>
  ''' <param name="forModel">The model for which the given normalizer is used.</param>
  ''' <param name="conArgs">The arguments to supply to the instance's constructor.</param>
  ''' <returns>A new instance of <typeparamref name="ControlT"/> used to display the properties of <paramref name="norm"/>.</returns>
  Public Shared Function CreateControlInstance(Of NormT As Normalizer, ControlT As Control)(ByVal norm As NormT, ByVal forModel As Model,
                                                                                             ByVal ParamArray conArgs() As Object) As ControlT
    ' The key is the runtime type of norm, not NormT.
    Return CreateObjectInstance(Of ControlT)(ControlType(norm.GetType(), forModel), conArgs)
  End Function

  ''' <summary>
  ''' Creates a new instance of <see cref="UserControl"/> that displays the properties of a normalizer of type 
  ''' <paramref name="normType"/>.
  ''' </summary>
  ''' <typeparam name="ControlT">The class to cast the created control to.</typeparam>
  ''' <param name="normType">The type of normalizer to create a display form for.</param>
  ''' <param name="forSOS">The system of systems for which the given normalizer is used.</param>
  ''' <param name="conArgs">The arguments to pass to the control's constructor.</param>
  ''' <returns>A new instance of <typeparamref name="ControlT"></typeparamref> configured to edit a 
  ''' <see cref="Type"/> of <paramref name="normType"/>.</returns>
  Public Shared Function CreateControlInstance(Of ControlT As Control)(ByVal normType As Type, ByVal forSOS As SystemOfSystems, ByVal ParamArray conArgs() As Object) As ControlT
    ' Same as the model version, except the SOS table decides the control type.
    Return CreateObjectInstance(Of ControlT)(ControlType(normType, forSOS), conArgs)
  End Function

  ''' <summary>
  ''' Creates a new instance of <see cref="UserControl"/> that displays the properties of the given normalizer for the given system of 
  ''' systems.
  ''' </summary>
  ''' <typeparam name="NormT">The type of normalizer to create a control for.</typeparam>
  ''' <typeparam name="ControlT">The type to cast the control to.</typeparam>
  ''' <param name="norm">The normalizer to find a control for.</param>
  ''' <param name="forSOS">The system of systems for which the given normalizer is used.</param>
  ''' <param name="conArgs">The arguments to supply to the instance's constructor.</param>
  ''' <returns>A new instance of <typeparamref name="ControlT"/> used to display the properties of <paramref name="norm"/>.</returns>
  Public Shared Function CreateControlInstance(Of NormT As Normalizer, ControlT As Control)(ByVal norm As NormT, ByVal forSOS As SystemOfSystems,
                                                                                             ByVal ParamArray conArgs() As Object) As ControlT
    ' The key is the runtime type of norm, looked up in the SOS table.
    Return CreateObjectInstance(Of ControlT)(ControlType(norm.GetType(), forSOS), conArgs)
  End Function

  ''' <summary>
  ''' Table of mappings of <see cref="Normalizer"/>/<see cref="Model" /> to <see cref="UserControl"/> that allows easy location of the 
  ''' control type to use.
  ''' </summary>
  Private Shared MOD_CONT_MAPPINGS As New Dictionary(Of Type, Type)(3)

  ''' <summary>
  ''' Table of mappings of <see cref="Normalizer"/>/<see cref="SystemOfSystems" /> to <see cref="UserControl"/> that allows easy 
  ''' location of the control type to use.
  ''' </summary>
  Private Shared SOS_CONT_MAPPINGS As New Dictionary(Of Type, Type)(3)

  Shared Sub New()
    ' The same normalizer type maps to different controls for models and for systems of systems.
    ' Each table can hold a type only once.
    MOD_CONT_MAPPINGS.Add(GetType(QuadQuadQuadNormalizer), GetType(ucQuadQuadQuadModelNormInput))
    ' Must stay paired with the model entry above, or SOS lookups for this normalizer throw.
    SOS_CONT_MAPPINGS.Add(GetType(QuadQuadQuadNormalizer), GetType(ucQuadQuadQuadSOSNormInput))
  End Sub

  ''' <summary>
  ''' Private so that the class is used only through its Shared members.
  ''' </summary>
  Private Sub New()
    'Don't let an instance of this class be created
  End Sub

End Class

End Namespace
