Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization
Imports System.Text
Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Util
Imports TMO.Collections

Partial Public MustInherit Class ResponseFunction
	Inherits Entity

	''' <summary>
	''' The mode by which to evaluate greater beyond-objectives effort 
	''' </summary>
	''' <remarks>Direct: higher BO effort = higher response magnitudes; 
	''' Indirect: higher BO effort results in energy/power being used
	''' mostly based on incremental-effort cost curves
	''' </remarks>
	Public Enum EvaluationModeEnum As Byte

		''' <summary>
		''' Internal is 0, so a new or unset field of this type reads as Internal.
		''' </summary>
		<Display(Name:="Internal")>
		Internal

		<Display(Name:="Indirect")>
		Indirect

		<Display(Name:="Direct")>
		Direct

	End Enum

	''' <summary>
	''' How to calculate per-period response magnitudes
	''' </summary>
	Public Enum HardnessCalcEnum

		''' <summary>
		''' Per-period response magnitudes are hard-value and used in Preventive formulations
		''' </summary>
		<Display(Name:="Hard Only")>
		HardOnly

		''' <summary>
		''' Per-periiod response magnitudes are soft-value and used to compute hard response-function quantity limits
		''' </summary>
		<Display(Name:="Non-Hard Only")>
		NonHardOnly

		''' <summary>
		''' Per-period response magnitudes are both soft and hard-values
		''' </summary>
		<Display(Name:="Both")>
		Both

	End Enum

	''' <summary>
	''' How to treat beyond-objective values
	''' </summary>
	Public Enum ValueBeyondObjective

		''' <summary>
		''' Beyond objective is ranked highest
		''' </summary>
		<Display(Name:="High")>
		High

		''' <summary>
		''' Beyond objective ranks same as first objective
		''' </summary>
		<Display(Name:="Medium")>
		Medium

		''' <summary>
		''' Beyond objective does not achieve any incentive
		''' </summary>
		<Display(Name:="Low")>
		Low

	End Enum

	''' <summary>
	''' Types of response magnitude values
	''' </summary>
	''' <remarks>The existence of this enumeration depends on the fact that a response function will have
	''' at most one instance of each type of magnitude value at each time period.</remarks>
	Public Enum ResponseTypeEnum
		''' <summary>
		''' The explicit values 0 to 2 fix each member's number, so reordering the members keeps
		''' their values.
		''' </summary>
		<Display(Name:="Per-Period")>
		PerPeriod = 0
		<Display(Name:="Cumulative")>
		Cumulative = 1
		<Display(Name:="Single Value")>
		SingleValue = 2
	End Enum

	''' <summary>
	''' Granding levels-of-effort 
	''' </summary>
	''' <remarks>Modulates points at which response slope is changed, and therefore who fast a response function responds 
	''' by two zones-of-effort:  transition + inefficacious</remarks>
	Public Enum StiffnessLevel As Byte
		''' <summary>
		''' Soft is 0, so an unset stiffness reads as Soft.
		''' </summary>
		<Display(Name:="Soft")>
		Soft = 0
		' getting through the transition zone requires a lot of effort, but activity in the inefficacious zone is productive, creating value
		<Display(Name:="Medium")>
		Medium = 1
		' getting through the transition zone is efficient but activity in the inefficacious zone is productive, creating value
		<Display(Name:="Hard")>
		Hard = 2
		' activity in the transition zone is efficient but any activity in the inefficacious zone is a waste
	End Enum

	''' <summary>
	''' Describes possible error conditions in classes that can be represented by a ResponseFunction
	''' </summary>
	Private Enum ERRS
		''' <summary>
		''' Invalid relative improvement given for a point but must then be >= 0
		''' </summary>
		REL_IMP_LT_0
		''' <summary>
		''' Invalid relative improvemnt offered for a point, but must then be = 0
		''' </summary>
		REL_IMP_EQ_0
		''' <summary>
		''' Need to have at least one mutable response record on which to operate
		''' </summary>
		NO_RESPS
		''' <summary>
		''' The subject optimization problem does not specify data describing required responses
		''' </summary>
		MISSING_ALL_RESP_DAT
		''' <summary>
		''' Invalid equal endpoints in limited-objective response attempted
		''' </summary>
		EQ_LIM_OBJ
		''' <summary>
		''' Invalid lower value objective (endpoint) higher than higher value objective  in limited-objective response
		''' </summary>
		BAD_LIM_OBJ_ORDER
		''' <summary>
		''' Defined response reaches beyond optimization end date
		''' </summary>
		RD_BEYOND_END_DATE
		''' <summary>
		''' Configure to measure response, but no required response definitions provided for all time
		''' </summary>
		MISSING_PART_RESP_DAT
		ODD_IMP_TYPE
		BAD_NAME
		BAD_UNIT
	End Enum

	''' <summary>
	''' Reports results of the feasibility test of the response function
	''' </summary>
	Partial Public Class FeasibilityAnalysis
		Public Shared ReadOnly EMPTY_VIOLATIONS As IReadOnlyDateRangeMap(Of Infeasibility)()
		''' <summary>
		''' The bound 2 gives three slots, the minimum length the constructor accepts for a
		''' non-null array.
		''' </summary>
		Private _viols As IReadOnlyDateRangeMap(Of Infeasibility)() = New IReadOnlyDateRangeMap(Of Infeasibility)(2) _
			{}

		Private Sub CreateViolationString(intoSB As StringBuilder, Optional lineLead As String = "", Optional inHTML As Boolean = False)
			Dim isFirst As Boolean = True
			' Groups print in array order.
			For Each violMap As IReadOnlyDateRangeMap(Of Infeasibility) In _viols
				' Null or empty maps print nothing and do not count as a group for the
				' separator.
				If violMap Is Nothing OrElse violMap.Count = 0 Then
				Else
					' The blank-line pair goes only between maps that printed something,
					' because isFirst is cleared only after a non-empty map.
					If Not isFirst Then
						intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
						intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
					End If
					For Each entry As KeyValuePair(Of DateRange, Infeasibility) In violMap
						' Every entry starts with a break, so the text opens with one; callers
						' see a leading line break or "<br>".
						intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
						CreateViolationString(entry.Key, entry.Value, intoSB, lineLead, inHTML)
					Next
					isFirst = False
				End If
			Next
		End Sub

		''' <summary>
		''' Formats one map with no group separators; a null or empty map leaves the builder
		''' unchanged.
		''' </summary>
		Private Shared Sub CreateViolationString(viols As IReadOnlyDateRangeMap(Of Infeasibility), intoSB As StringBuilder,
			Optional lineLead As String = "", Optional inHTML As Boolean = False)
			If viols Is Nothing OrElse viols.Count = 0 Then Return
			For Each entry As KeyValuePair(Of DateRange, Infeasibility) In viols
				intoSB.Append(If(inHTML, "<br>", Environment.NewLine))
				CreateViolationString(entry.Key, entry.Value, intoSB, lineLead, inHTML)
			Next
		End Sub

		Private Shared Sub CreateViolationString(dr As DateRange, forViol As Infeasibility, intoSB As StringBuilder,
			Optional lineLead As String = "", Optional inHTML As Boolean = False)
		End Sub

		Private Shared Sub CreateViolationString(forViol As Infeasibility, title As String, op As String, intoSB As StringBuilder,
			Optional lineLead As String = "", Optional inHTML As Boolean = False)
		End Sub

		Public Sub New(viols As IReadOnlyDateRangeMap(Of Infeasibility)())
			' A null array is allowed, but a non-null one must hold at least three maps, or
			' construction fails.
			If viols IsNot Nothing AndAlso viols.Length < 3 Then Throw New Common.Exceptions.ApplicationError("Invalid violation record container length in constructor of FeasibilityAnalysis.")
			If viols Is Nothing OrElse viols.Count() = 0 Then
				_viols = EMPTY_VIOLATIONS
			Else
				Dim isEmpty As Boolean = True
				For Each violMap As IReadOnlyDateRangeMap(Of Infeasibility) In viols
					If violMap IsNot Nothing AndAlso violMap.Count > 0 Then
						isEmpty = False
						Exit For
					End If
				Next
				' When every map is null or empty, the shared EMPTY_VIOLATIONS is stored
				' instead of the caller's array, so all results with no violations share one
				' reference.
				_viols = If(isEmpty, EMPTY_VIOLATIONS, viols)
			End If
		End Sub

	End Class

	''' <summary>
	''' Compares two lists of infeasibility for equality 
	''' </summary>
	Protected Class InfeasibilityListComparer
		Implements IEqualityComparer(Of IReadOnlyDateRangeMap(Of Infeasibility))

		''' <summary>
		''' Holds no state, so this one instance can be shared by all callers.
		''' </summary>
		Public Shared ReadOnly INSTANCE As New InfeasibilityListComparer

		''' <see cref="IEqualityComparer(Of IReadOnlyDateRangeMap(Of Infeasibility))"></see>
		Public Overloads Function Equals(x As IReadOnlyDateRangeMap(Of Infeasibility),
			y As IReadOnlyDateRangeMap(Of Infeasibility)) As Boolean _
			Implements IEqualityComparer(Of IReadOnlyDateRangeMap(Of Infeasibility)).Equals
			Return Common.Collections.UtilFuncs.ItemListEquality(x, y, Nothing)
		End Function

		''' <see cref="IEqualityComparer(Of IReadOnlyDateRangeMap(Of Infeasibility))"></see>
		Public Overloads Function GetHashCode(obj As IReadOnlyDateRangeMap(Of Infeasibility)) As Integer _
			Implements IEqualityComparer(Of IReadOnlyDateRangeMap(Of Infeasibility)).GetHashCode
			' A null map hashes to 0, and a non-null map uses its own hash.
			Return If(obj Is Nothing, 0, obj.GetHashCode)
		End Function

	End Class

End Class

''' <summary>
''' Formats and reads a TMO-AC binary stream with the current version, class structure etc.
''' </summary>
Public Class BinarySerializer
	Inherits Common.Serialization.BinarySerializer

	''' <summary>
	''' This creates a formatter suitable for deserializing a stream.
	''' </summary>
	Public Sub New()
		' No file name, read-only access, and the same report frequency of 4000 that the
		' file-name overload uses.
		MyBase.New(String.Empty, 4000, IO.FileAccess.Read, IO.FileShare.Read)

		' Every constructor installs its own CustomSerializationBinder; one that skips this
		' keeps whatever binder the base constructor left.
		MyBase.Binder = New UtilFuncs.CustomSerializationBinder
	End Sub

	''' <summary>
	''' This creates a formatter suitable for either reading or writing a stream.
	''' </summary>
	Public Sub New(fileName As String, reportFreq As Integer,
		Optional accessFlags As IO.FileAccess = IO.FileAccess.Read, Optional shareFlags As IO.FileShare = IO.FileShare.Read)
		MyBase.New(fileName, reportFreq, accessFlags, shareFlags)

		MyBase.Binder = New UtilFuncs.CustomSerializationBinder
	End Sub

	Public Sub New(fileName As String)
		' A file name alone opens read-only with read sharing.
		Me.New(fileName, 4000, IO.FileAccess.Read, IO.FileShare.Read)

	End Sub

	''' <summary>
	''' No access or share flags here; the stream's own access decides what is possible.
	''' </summary>
	Public Sub New(fStream As IO.Stream, Optional reportFreq As Integer = 4000)
		MyBase.New(fStream, reportFreq)

		MyBase.Binder = New UtilFuncs.CustomSerializationBinder
	End Sub

End Class

''' <summary>
''' Formats and reads a binary stream with the structure of version 12.18.500 assemblies
''' </summary>
Public Class BinarySerializer1218500
	Inherits BinarySerializer

	''' <summary>
	''' This creates a formatter suitable for deserializing a stream.
	''' </summary>
	Public Sub New()
		' VB first calls the parameterless BinarySerializer constructor, which already sets a
		' binder; this replaces it with a fresh CustomSerializationBinder.
		MyBase.Binder = New UtilFuncs.CustomSerializationBinder
	End Sub

	Public Sub New(fileName As String)
		Me.New(fileName, 4000)
	End Sub

	''' <summary>
	''' This creates a formatter suitable for either reading or writing a stream.
	''' </summary>
	Public Sub New(fileName As String, reportFreq As Integer)
		' Access is always read and sharing is always read, whatever the caller intends.
		MyBase.New(fileName, reportFreq, IO.FileAccess.Read, IO.FileShare.Read)

		MyBase.Binder = New UtilFuncs.CustomSerializationBinder
	End Sub

End Class
