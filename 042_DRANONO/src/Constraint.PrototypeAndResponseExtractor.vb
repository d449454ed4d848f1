' A Constraint that stands in for an implementation type: CreateImpl uses reflection to build an
' instance of ImplType, handing the prototype itself and an owner to that type's constructor. A
' prototype cannot be cloned or evaluated, and it installs no default response data, only clearing
' it. ConstraintResponseExtractor pulls the response of one fixed constraint out of any
' ResponseSet it is given.
Imports Common.Collections
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identification
Imports Common.Time
Imports Common.Undoing
Imports Common.Util

Imports RENDAVAN

''' <summary>A non-generic constraint prototype. This class contains all of the boiler plate
''' needed to specialize constraints for a specific implementation and owner.</summary>
Public Class ConstraintPrototype(Of ImplT As {Constraint}, OwnerT)
  Inherits Constraint

  Public Sub New(forImplType As Type, implName As String, Optional units As String = "",
                 Optional impType As ImprovementType = ImprovementType.MAXIMIZE,
                 Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
    MyBase.New(Nothing, Nothing, implName, units, impType, True, True, False, evalMode)

    ' CreateImpl relies on ImplType being a Constraint, so any other type is rejected before it is
    ' stored.
    If Not (Common.Reflection.UtilFuncs.IsA(forImplType, GetType(Constraint), False)) Then
      Throw New ApplicationError("The implType parameter to the ConstraintPrototype constructor must be of type Constraint or derived.")
    End If

    ImplType = forImplType
  End Sub


  Public Property ImplType As Type


  Public Function CreateImpl(forOwner As OwnerT) As ImplT
    ' ImplType must have a constructor that accepts the prototype and an owner, in that order.
    Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of ImplT)(ImplType, Me, forOwner)
  End Function


  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Throw New NotSupportedException("Constraint prototypes cannot be cloned.")
  End Function


  Public Overrides Function Evaluate(Optional config As SOSUpgradeConfiguration = Nothing, Optional installResp As Boolean = True) As Response
    Throw New NotSupportedException("Constraint prototypes cannot evaluate themselves.")
  End Function


  ''' <summary>
  ''' Each default-data installer clears instead of installing, passing undos along.
  ''' </summary>
  Protected Overrides Sub InstallDefaultSingleValueResponseData(undos As IUndoPack)
    ClearSingleValueResponseData(undos)
  End Sub


  Protected Overrides Sub InstallDefaultPeriodResponseData(undos As IUndoPack)
    ClearPeriodResponseData(undos)
  End Sub


  Protected Overrides Sub InstallDefaultCumulativeResponseData(undos As IUndoPack)
    ClearCumulativeResponseData(undos)
  End Sub
End Class


''' <summary>Assists in extraction of responses to the given constraint from a given response
''' set.</summary>
Public Class ConstraintResponseExtractor
  Implements IResponseExtractor


  Public Sub New(forCon As Constraint)
    _con = forCon
  End Sub


  Private ReadOnly _con As Constraint

  Public ReadOnly Property [Response](from As ResponseSet) As Response Implements IResponseExtractor.Response
    Get
      ' The constraint is fixed at construction, so one extractor can be reused across many
      ' response sets.
      Return from.Response(_con)
    End Get
  End Property
End Class
