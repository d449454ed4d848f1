Imports Common.Entities
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Defines a generic DOTFocusedConstraint
''' </summary>
Public Class DOTFocusedConstraint
  Inherits DOTDistributionConstraint

#Region "Constants"

  Public Const NAME As String = "DOT Focused"

#End Region ' Constants

#Region "Construction, Copying and Cloning"

  ''' <summary>
  ''' Object cloner
  ''' </summary>
  ''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
  ''' <returns></returns>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Common.Entities.IEntity
    ' The clone stays in the same system of systems. The copy constructor below supplies no data
    ' and index 0.
    Return New DOTFocusedConstraint(Me, copyUID)
  End Function

  ''' <summary>
  ''' Clones the constraint into a new SOS. Shares the upgrade table
  ''' </summary>
  ''' <param name="forSOS">The new parent SOS. Required.</param>
  ''' <param name="copyUID">True if the UID should be copied, false to generate a new UID. Optional, defaults to False.</param>
  ''' <returns></returns>
  Public Overrides Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity
    ' Passing copyUID explicitly overrides the constructor's default of True. A clone made
    ' through here gets a new UID unless the caller asks otherwise.
    Return New DOTFocusedConstraint(Me, forSOS, copyUID)
  End Function

  ''' <summary>
  ''' Constructor: To facilitate a well formed DOT Focused constraint.
  ''' </summary>
  ''' <param name="sos"></param>
  Public Sub New(sos As SystemOfSystems)
    ' Index 0 makes this constraint score the benefit value of each pair. No distribution data
    ' is attached at construction.
    MyBase.New(sos, Nothing, 0, NAME)
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed DOT Focused constraint based on information taken from an XMI input file.
  ''' </summary>
  ''' <param name="proto"></param>
  ''' <param name="forSOS">The owning system of systems.</param>
  Public Sub New(proto As SystemOfSystems.ConstraintPrototype, forSOS As SystemOfSystems)
    ' As above, the prototype supplies the name and flags, while the data stays Nothing and the
    ' index stays 0.
    MyBase.New(proto, Nothing, 0, forSOS)
  End Sub

  ''' <summary>
  ''' Constructor: To facilitate a well formed DOT Focused constraint.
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
    MyBase.New(sos, Nothing, 0, NAME, units, improvementType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode:=evalMode)
  End Sub

  ''' <summary>
  ''' Copy constructor Facilitates the concept of a DAG and acquiring a new UID.
  '''   Allows a new SOS to be provided.
  ''' </summary>
  ''' <param name="copy">The original object being copied.</param>
  ''' <param name="forSOS">The SOS that is the parent of this object</param>
  ''' <param name="copyUID">Determine if the UID of the original object is used.</param>
  Public Sub New(copy As DOTDistributionConstraint, forSOS As SystemOfSystems, Optional copyUID As Boolean = True)
    ' The clone never inherits the source's data or index; it gets Nothing and 0 whatever the
    ' source held.
    MyBase.New(copy, forSOS, Nothing, 0, copyUID)
  End Sub

  ''' <summary>
  ''' Copy c$tor
  ''' </summary>
  ''' <param name="copy">The object being copied</param>
  ''' <param name="copyUID">Indicates if the GUID is copied (default: False).</param>
  Public Sub New(copy As DOTDistributionConstraint, Optional copyUID As Boolean = False)
    ' This reuses the source's system of systems. Because copyUID defaults to False, a plain
    ' copy gets a new UID.
    Me.New(copy, copy.SystemOfSystems, copyUID)
  End Sub

#End Region ' Construction, Copying and Cloning

End Class
