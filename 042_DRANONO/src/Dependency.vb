Imports Common.Entities
Imports Common.Identified
Imports Common.Util

''' <summary>
''' Base class for any dependency.  Dependencies differ from constraints in that they affect all options currently
''' considered irrespective of whether they provide the right level for the current option selection.  Bringing
''' a new technology online can help meet a shortfall / goal.  New technologies cannot meet the need for a dependency
''' if the change on the dependent value is less than the maximum effect of suboptions of currently selected
''' options.  A dependency can be met only by a technology already meeting this requirement.
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("dependency")>
Public MustInherit Class Dependency
  Inherits ResponseFunction

#Region "Logging"

  ''' <summary>
  ''' Provides access to type name, similar to VB.NET GetType function (which returns the base class, despite its name).
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks>For this class, to uniquely identify this function as dependency</remarks>
  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of Dependency)(Me, "Name")
    End Get
  End Property

#Region "Static classes"
#End Region 'Static classes

#End Region 'Logging

#Region "Fields"
#End Region 'Fields

#Region "Properties"
#End Region 'Properties

#Region "Methods"

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim c As Dependency = TryCast(obj, Dependency)
    ' Requiring a Dependency means objects of other ResponseFunction types never compare equal.
    ' Matching objects are compared as ResponseFunction.
    Return c IsNot Nothing AndAlso CType(Me, ResponseFunction) = CType(c, ResponseFunction)
  End Function

  Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True
    Dim c As Dependency = TryCast(other, Dependency)
    Return c IsNot Nothing AndAlso MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    Dim c As Dependency = TryCast(other, Dependency)
    Return c IsNot Nothing AndAlso MyBase.NonGUIDEquals(other)
  End Function

#End Region 'Methods

#Region "Nested classes"
#End Region 'Nested classes

#Region "Constructors"

  Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider)
    Me.New(owner, timeProvider, String.Empty)
  End Sub

  ''' <summary>
  ''' Unlike Constraint, the defaults turn on both cumulative and single value responses under
  ''' internal evaluation, and this class has no handler that rejects that combination.
  ''' </summary>
  Protected Sub New(owner As IEntity, timeProvider As ITimeframeProvider,
                    name As String,
                    Optional impType As ImprovementType = ImprovementType.MINIMIZE,
                    Optional usePeriodResps As Boolean = True,
                    Optional useCumulativeResps As Boolean = True,
                    Optional useSingleValResps As Boolean = True,
                    Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
    ' Units are always passed as an empty string.
    MyBase.New(owner, timeProvider, name, "", impType,
                    usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
  End Sub

  Protected Sub New(copy As Dependency, forOwner As IEntity, forTmProvider As ITimeframeProvider,
                    Optional copyUID As Boolean = True)
    MyBase.New(copy, forOwner, forTmProvider, copyUID)
  End Sub

  'NOTE:  All descendant classes must implement this abstract class in addition to the one above
  '   COPY CONSTRUCTOR MUST BE FULL IMPLEMENTATION AS A STARTING CONSTRUCTOR FOR ANY COPY ARGUMENT
  '   VALUES OF OBJECT VARIABLES MUST BE TYPED VARIABLE LOCAL TO CONSTRUCTOR NOT COPIED FROM COPY ARGUMENT
  '   DO NOT INDIRECTLY REFERENCE ANY OBJECT VARIABLES VIA SHARED SUB-ROUTINES WITHIN THIS CONSTRUCTOR
  ''' <summary>
  ''' Protected copy constructor for infrastructure and defined type use.  To support a using class copy method,
  ''' this constructor must be monolithic, not call insufficient constructors, and initialize all fields.
  ''' </summary>
  ''' <param name="copy">The Dependency to copy from</param>
  ''' <remarks></remarks>
  Protected Sub New(copy As Dependency, Optional copyUID As Boolean = False)
    ' The copy keeps the source's owner and time provider. copyUID defaults to False here but to
    ' True in the overload above.
    Me.New(copy, copy.myOwner, copy.myTimeProvider, copyUID)
  End Sub
#End Region 'Constructors

End Class 'Dependency
