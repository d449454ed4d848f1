Imports Common
Imports Common.Exceptions
Imports Common.Reflection
Imports Common.Undoing

' ***********************************************************************************************
''' <summary>
''' A pseudo reliability measure that serves as a definition of other instances of IReliabilityMeasureImpl.
''' </summary>
''' <remarks>
''' When creating custom, scriptable reliability measures in TMO, the developer will be defining a class
''' that implements the IRelibilityMeasureImpl interface (with inheritance from ReliabilityMeasureImplBase).
''' It is from this class that the reliability measure implementation object in the TMO model will be created.  This
''' class can be thought of as a prototype of the mesaure - and it is instantiated as a ReliabilityMeasurePrototype object.
'''
''' When an actual reliability measure object is created, it needs to be specific to a particular Function on which
''' it is being defined.  It's implementation is thus a different object that is functionally equivalent to the prototype
''' but has been cloned so that it can be assigned to an actual function.  The method '<see cref="CreateImpl"/>', so named
''' because it creates a particular implementation object from the prototype, serves this functionality.
''' </remarks>
''' <typeparam name="ImplT">
''' The type of object whose methods define the reliability measure.
''' </typeparam>
''' <typeparam name="FuncT">
''' The type of function to which the implementation will be applied.
''' </typeparam>
Public Class ReliabilityMeasurePrototype(Of ImplT As ReliabilityMeasure, FuncT)

  Inherits ReliabilityMeasure

  ' *********************************************************************************************
  ''' <summary>
  ''' Gets the type of implementation object whose methods define the reliability measure.
  ''' </summary>
  Public ReadOnly Property ImplType As Type

  ' *********************************************************************************************
  ''' <summary>
  ''' Creates an implementation object of the type specified by <see cref="ImplType"/>.
  ''' </summary>
  ''' <param name="forFunc">
  ''' The function onto which the implementation object will be applied.
  ''' </param>
  ''' <returns>
  ''' An instance of a reliability measure implementation object.
  ''' </returns>
  ''' <remarks>
  ''' This is usually called in a constructor of a type inheriting from ReliabilityMeasureImpleBase to create
  ''' an implementation object for that base class.
  ''' </remarks>
  Public Function CreateImpl(forFunc As FuncT) As ImplT

    ' Use reflection to create an instance of <ImplType>
    Return CreateObjectInstance(Of ImplT)(ImplType, New Object() {Me, forFunc})

  End Function

#Region "Explicitly Not Supported Operations"

  ' *********************************************************************************************
  ''' <summary>
  ''' Gets the baseline value by which the reliability measure's result should be compared.
  ''' </summary>
  ''' <exception cref="NotSupportedException">
  ''' The base class methods to evaluate the measure or calculate baselines are not supported for decendents of this class.
  ''' However, the methods defined by IReliabilityMeasureImpl <i>should</i> be implemented in the class itself.
  ''' </exception>
  Public Overrides ReadOnly Property Baseline As Double
    Get
      ' A prototype is constructed with Nothing for the base's first two arguments and is never
      ' bound to a function, so there is nothing to compare against; any read of Baseline
      ' throws.
      Throw New NotSupportedException("Reliability measure prototypes cannot calculate baselines.")
    End Get
  End Property

  ' *********************************************************************************************
  ''' <summary>
  ''' Updates the set of response values associated with this reliability measure on a function.
  ''' </summary>
  ''' <param name="config">
  ''' The upgrade scenario configuration under which to evaluate the response function.  
  ''' May be null to indicate the evaluation without any upgrades.
  ''' </param>
  ''' <param name="installResp">
  ''' When true (default), this object will have the evaluated response assigned to its "Response" property and,
  ''' if evaluation for a cumulative time-span, propagate that to other members of the time-span's group.
  ''' </param>
  ''' <returns>
  ''' The response object that would result from evaluating the function. This may refer to an existing member
  ''' of the Responses table (when evaluation for a single period) or a newly created response if that period
  ''' did not previously have a response defined. Or this may be a new response when evaluating for a cumulative
  ''' timespan.
  ''' </returns>
  ''' <exception cref="NotSupportedException">
  ''' The base class methods to evaluate the measure or calculate baselines are not supported for decendents of this class.
  ''' However, the methods defined by IReliabilityMeasureImpl <i>should</i> be implemented in the class itself.
  ''' </exception>
  Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
    ' Evaluation belongs to the objects returned by CreateImpl. This always throws, whatever
    ' config and installResp are.
    Throw New NotSupportedException("Reliability measure prototypes cannot evaluate themselves.")
  End Function

  ' *******************************************************************************************************
  ''' <summary>
  ''' Clone this measure.
  ''' </summary>
  ''' <param name="forFunc">
  ''' The function to which the cloned measure is being assigned.
  ''' </param>
  ''' <param name="copyUID">
  ''' When true, the clone will be assigned the same UID as this measure.
  ''' </param>
  ''' <returns>
  ''' A clone of this object assigned to the given function.
  ''' </returns>
  ''' <exception cref="NotSupportedException">
  ''' This class cannot be cloned per definition of the prototype pattern.
  ''' </exception>
  Public Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
    ' Per-function copies come from CreateImpl, which builds a fresh ImplType instance by
    ' reflection rather than copying this object, so both Clone overloads refuse.
    Throw New NotSupportedException("Reliability measure prototypes cannot be cloned.")
  End Function

  ' *******************************************************************************************************
  ''' <summary>
  ''' Clone this object
  ''' </summary>
  ''' <returns>The clone</returns>
  ''' <exception cref="NotSupportedException"></exception>
  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As Entities.IEntity
    ' The parameterless overload is refused too, so no Clone path can produce a second
    ' prototype.
    Throw New NotSupportedException("Reliability measure prototypes cannot be cloned.")
  End Function

#End Region

#Region "Response data manipulation"

  ' ******************************************************************************************
  ''' <summary>
  ''' Restores the existing cumulative response data to the default values.
  ''' </summary>
  ''' <param name="undos">
  ''' An undo pack to which any changes should be logged.
  ''' </param>
  ''' <remarks>
  ''' The actual default value is defined by the class.  By default, the value is set to the
  ''' null response.  However, implementing classes should override this so that different
  ''' values can be defined.
  ''' </remarks>
  Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
    ' A prototype holds no per-function results, so the default is an empty data set. The change
    ' is logged to undos so it can be reverted.
    ClearCumulativeResponseData(undos)
  End Sub

  ' ******************************************************************************************
  ''' <summary>
  ''' Restores the existing period response data to the default values.
  ''' </summary>
  ''' <param name="undos">
  ''' An undo pack to which any changes should be logged.
  ''' </param>
  ''' <remarks>
  ''' The actual default value is defined by the class.  By default, the value is set to the
  ''' null response.  However, implementing classes should override this so that different
  ''' values can be defined.
  ''' </remarks>
  Protected Overrides Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
    ' Same rule for period data: cleared, with the change logged to undos.
    ClearPeriodResponseData(undos)
  End Sub

  ' ******************************************************************************************
  ''' <summary>
  ''' Restores the existing single value response data to the default values.
  ''' </summary>
  ''' <param name="undos">
  ''' An undo pack to which any changes should be logged.
  ''' </param>
  ''' <remarks>
  ''' The actual default value is defined by the class.  By default, the value is set to the
  ''' null response.  However, implementing classes should override this so that different
  ''' values can be defined.
  ''' </remarks>
  Protected Overrides Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
    ' Same rule for single-value data: cleared, with the change logged to undos.
    ClearSingleValueResponseData(undos)
  End Sub

#End Region

#Region "Constructor"

  ' ************************************************************************************************
  ''' <summary>
  ''' Creates a new instance of this class
  ''' </summary>
  ''' <param name="implType">
  ''' The type of object whose methods implement the reliability measure.
  ''' This type must inherit from ReliabilityMeasure.
  ''' </param>
  ''' <param name="implName">
  ''' The name of the reliability measure.  Should be unique and descriptive.
  ''' </param>
  ''' <param name="units">
  ''' The units in which the reliability measure's value is expressed, e.g. "minutes".
  ''' </param>
  ''' <param name="evalMode">
  ''' An enumeration defining whether results are calculated inside or outside of TMO.
  ''' </param>
  ''' <param name="impType">
  ''' An enumeration defining whether the result is something to be maximized or minimized.
  ''' </param>
  ''' <remarks>
  ''' Note that it is intentional that there is no include time frames parameter.  These must
  ''' be managed in code internal to the class.
  ''' </remarks>
  Public Sub New(implType As Type,
                 implName As String,
                 Optional units As String = "",
                 Optional impType As ImprovementType = ImprovementType.MAXIMIZE,
                 Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)

    ' Initialize the base class.
    MyBase.New(Nothing,
               Nothing,
               implName,
               units,
               impType,
               True,
               True,
               True,
               evalMode)

    ' VB requires MyBase.New to run first, so the type check follows it. A type outside the
    ' ReliabilityMeasure hierarchy is rejected here, when the prototype is built, not later when
    ' CreateImpl instantiates it. The test is against ReliabilityMeasure, not against ImplT.
    If Not IsA(implType, GetType(ReliabilityMeasure), False) Then
      Throw New ApplicationError("The implType parameter to the ReliabilityMeasurePrototype constructor must be of type ReliabilityMeasure or derived.")
    End If

    ' ImplType is ReadOnly, so it is set through its backing field and stays fixed for the
    ' prototype's lifetime. Every CreateImpl call passes this prototype and the function to that
    ' type's constructor.
    _ImplType = implType

  End Sub

#End Region

End Class
