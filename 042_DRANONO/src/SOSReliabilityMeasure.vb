Imports Common
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports TMO.SystemOfSystems

''' <summary>	Specialization of ReliabilityMeasureData for use in a system of systems.  See ReliabilityMeasureData for more details. </summary>
Public MustInherit Class SOSReliabilityMeasure
	Inherits ReliabilityMeasure
	Implements ISOSEntity

#Region "Properties"
	''' <summary>	
	''' The owning SOS.
	''' </summary>
	Protected WithEvents mySOS As SystemOfSystems
	''' <summary>	
	''' The one SOS function associated with this SystemOfSystem wide reliability measure
	''' </summary>
	Protected WithEvents mySOSFunc As SOSFunction

	''' <summary>
	''' Returns the owning SOS. It is Nothing after Detach.
	''' </summary>
	Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
		Get
			Return mySOS
		End Get
	End Property
	Public ReadOnly Property SOSFunction As SOSFunction
		Get
			Return mySOSFunc
		End Get
	End Property

#End Region 'Properties

#Region "Methods"
	Public Overloads Function Clone(forSOS As SystemOfSystems, Optional copyUID As Boolean = False) As ISOSEntity Implements ISOSEntity.Clone
		' Always throws, because a reliability measure cannot be rebuilt without its owning
		' SOSFunction.
		Throw New System.NotSupportedException("System of systems reliability measures cannot be cloned using the Clone(SystemOfSystems) method because they " _
				& "require knowledge of their owning SOSFunction.  Please use the overload Clone(SOSFunction)")
	End Function

	Public Overloads Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As FunctionMeasure
		' Any parent other than an SOSFunction is rejected with an error naming the received
		' type.
		If TryCast(forFunc, SOSFunction) Is Nothing Then Throw New ApplicationError("A system of systems reliability measure can only be cloned if supplied a SOSFunction parent.  Received a """ & forFunc.GetType.Name & """.")
		' The cast cannot fail after the check above. This dispatches to the subclass's
		' SOSFunction overload.
		Return Me.Clone(DirectCast(forFunc, SOSFunction), copyUID)
	End Function
	Public MustOverride Overloads Function Clone(forSOSFunc As SOSFunction, Optional copyUID As Boolean = False) As SOSReliabilityMeasure

	'Clearing references to owner
	Public Overrides Sub Detach()
		' Owner references are cleared before the base detach runs, so nothing here still
		' points at the old owner.
		mySOS = Nothing
		mySOSFunc = Nothing
		MyBase.Detach()
	End Sub

	Public Overrides Function Equals(obj As Object) As Boolean
		If obj Is Me Then Return True
		Dim rhs As SOSReliabilityMeasure = TryCast(obj, SOSReliabilityMeasure)
		If rhs Is Nothing Then Return False

		Return Me = rhs
	End Function
	Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
		If other Is Me Then Return True
		Dim rhsResp As SOSReliabilityMeasure = TryCast(other, SOSReliabilityMeasure)
		If rhsResp Is Nothing Then Return False

		Return MyBase.Equals(rhsResp, idMap)
	End Function
	Public Overrides Function NonGUIDEquals(other As Identified.IUniquelyIdentified) As Boolean
		If other Is Me Then Return True
		Dim rhsResp As SOSReliabilityMeasure = TryCast(other, SOSReliabilityMeasure)
		If rhsResp Is Nothing Then Return False

		Return MyBase.NonGUIDEquals(rhsResp)
	End Function

#End Region 'Methods

#Region "Construction"
	Protected Sub New(forFunc As SOSFunction)
		Me.New(forFunc, String.Empty) 'Dummy name will be reset in deserialization
	End Sub
	''' <summary>	Constructor. </summary>
	''' <param name="forFunc">	 	The function this data is associated with (should be the same as the ReliabilityMeasure's owner). </param>
	Protected Sub New(forFunc As SOSFunction, name As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.MINIMIZE, Optional usePeriodResps As Boolean = True, Optional useCumulativeResps As Boolean = True, Optional useSingleValResps As Boolean = True, Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
		' The SOS handed to the base is taken from the function, so the function and the SOS
		' always agree.
		MyBase.New(forFunc, forFunc.SystemOfSystems, name, units, impType, usePeriodResps, useCumulativeResps, useSingleValResps, evalMode)
		mySOSFunc = forFunc
		mySOS = mySOSFunc.SystemOfSystems

		' Runs after mySOSFunc and mySOS are assigned, so any overrides that read them during
		' install see the owner.
		InstallAllDefaultResponseData()
	End Sub
	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">	The data being copied. </param>
	Protected Sub New(copy As SOSReliabilityMeasure, forSOSFunc As SOSFunction, Optional copyUID As Boolean = True)
		MyBase.New(copy, forSOSFunc, forSOSFunc.SystemOfSystems, copyUID)
		mySOSFunc = forSOSFunc
		mySOS = mySOSFunc.SystemOfSystems
	End Sub
	''' <summary>	Copy constructor. </summary>
	''' <param name="copy">	The data being copied. </param>
	Protected Sub New(copy As SOSReliabilityMeasure, Optional copyUID As Boolean = False)
		' The copy is attached to the same function as the original and gets a new UID by
		' default.
		Me.New(copy, copy.mySOSFunc, copyUID)
	End Sub

#End Region 'Construction

End Class
