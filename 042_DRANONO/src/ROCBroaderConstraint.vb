Imports Common.Entities
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Defines a generic ROC Broader Constraint
''' </summary>
Public Class ROCBroaderConstraint
  Inherits ROCDistributionConstraint

#Region "Constants"

  Public Const NAME As String = "ROC Broader"

#End Region ' Constants

#Region "Methods"

  ''' <summary>
  ''' Provides access to the response function's value for the case when all choices are present.
  ''' Derived classes must override this function to access SOSEval to get the time and cost data for the appropriate metric.
  ''' </summary>
  Public Overrides Function Evaluate(Optional ByVal config As SOSUpgradeConfiguration = Nothing, Optional ByVal installResp As Boolean = True) As Response

    ' Delegates unchanged, so Broader evaluates exactly as the base class does. ROCFocused does
    ' not override Evaluate, so both evaluate the same way.
    Return MyBase.Evaluate(config, installResp)
  End Function

#End Region ' Methods

#Region "Construction, Copying and Cloning"

  ''' <summary>
  ''' Object cloner
  ''' </summary>
  ''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
  ''' <returns></returns>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    ' The clone stays in the same system of systems. The copy constructor below supplies no
    ' metric data.
    Return New ROCBroaderConstraint(Me, copyUID)
  End Function

  ''' <summary>
  ''' Clones the constraint into a new SOS. Shares the upgrade table
  ''' </summary>
  ''' <param name="forSOS">The new parent SOS. Required.</param>
  ''' <param name="copyUID">True if the UID should be copied, false to generate a new UID. Optional, defaults to False.</param>
  ''' <returns></returns>
  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    ' Passing copyUID explicitly overrides the constructor's default of True, so a clone made
    ' through here gets a new UID by default.
    Return New ROCBroaderConstraint(Me, forSOS, copyUID)
  End Function

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC Broader constraint.
  ''' </summary>
  ''' <param name="sos"></param>
  Public Sub New(sos As SystemOfSystems)
    ' Created without metric data. Only the NAME constant distinguishes this from ROCFocused at
    ' construction.
    MyBase.New(sos, Nothing, NAME)
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC Broader constraint based on information an XMI file input.
  ''' </summary>
  ''' <param name="proto"></param>
  ''' <param name="forSOS">The owning system of systems.</param>
  Public Sub New(proto As SystemOfSystems.ConstraintPrototype, forSOS As SystemOfSystems)
    ' The prototype supplies the name and flags, and the metric data stays Nothing.
    MyBase.New(proto, Nothing, forSOS)
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed ROC Broader constraint.
  ''' </summary>
  ''' <param name="sos"></param>
  ''' <param name="units"></param>
  ''' <param name="improvementType"></param>
  ''' <param name="usePeriodResps"></param>
  ''' <param name="useCumulativeResps"></param>
  ''' <param name="useSingleValResps"></param>
  ''' <param name="evalMode"></param>
  Public Sub New(sos As SystemOfSystems,
           Optional units As String = UNITS_FIXED, Optional improvementType As ImprovementType = DRANONO.ImprovementType.MINIMIZE,
           Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = False,
           Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    MyBase.New(sos, Nothing, NAME, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode:=evalMode)
  End Sub

  ''' <summary>
  ''' Copy constructor Facilitates the concept of a DAG and acquiring a new UID.
  '''   Allows a new SOS to be provided.
  ''' </summary>
  ''' <param name="copy">The original object being copied.</param>
  ''' <param name="forSOS">The SOS that is the parent of this object</param>
  ''' <param name="copyUID">Determine if the UID of the original object is used.</param>
  Public Sub New(copy As ROCDistributionConstraint, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    ' The clone never inherits the source's metric data; it is given Nothing.
    MyBase.New(copy, forSOS, Nothing, copyUID)
  End Sub

  ''' <summary>
  ''' Copy c$tor
  ''' </summary>
  ''' <param name="copy">The object being copied</param>
  ''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
  Public Sub New(copy As ROCDistributionConstraint, Optional copyUID As Boolean = False)
    ' This reuses the source's system of systems. Because copyUID defaults to False, a plain
    ' copy gets a new UID.
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub

#End Region ' Construction, Copying and Cloning

End Class
