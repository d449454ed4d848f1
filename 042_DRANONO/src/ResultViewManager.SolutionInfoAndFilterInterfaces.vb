' Nested types that support ResultViewManager. SolutionInfo ties a solution configuration to the
' run info and iteration it came from. Metadata keeps a small property dictionary together with a
' hash key that is computed when the object is built. The delegate types fix the sender and
' argument shapes of the manager's change events. The two filter interfaces let other code decide,
' per configuration or per solution, whether it passes and which colour it is drawn in, and they
' raise Updated so that listeners can evaluate again.
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Identified

Partial Public Class ResultViewManager
	Inherits Entity

#Region "Metadata Stuff"

#Region "Subtypes"

	''' <summary>
	''' A read-only bundle: the three values are set once in the constructor and are not reassigned
	''' anywhere in this class.
	''' </summary>
	Public Class SolutionInfo
		Implements IIntegerIdentified

		Public ReadOnly Property Solution As SOSUpgradeConfiguration
		Public ReadOnly Property RunInfo As SolverRunInfo
		Public ReadOnly Property IterationNumber As Integer

		''' <summary>
		''' Identity comes from the wrapped solution alone. Two SolutionInfo objects built for the
		''' same configuration, but with different run info or iteration numbers, report the same
		''' ID.
		''' </summary>
		Public ReadOnly Property ID As Integer Implements IIntegerIdentified.ID
			Get
				Return Me.Solution.ID
			End Get
		End Property

		''' <summary>
		''' The backing fields are assigned directly because the properties are ReadOnly. sol must
		''' not be Nothing, since ID dereferences it.
		''' </summary>
		Public Sub New(sol As SOSUpgradeConfiguration, sri As SolverRunInfo, iteration As Integer)
			Me._Solution = sol
			Me._RunInfo = sri
			Me._IterationNumber = iteration
		End Sub
	End Class

	Public Delegate Sub CurrentSolutionChangedEventHandler(sender As ResultViewManager, args As ModifiedValueEventArgs(Of SolutionInfo))

	Public Delegate Sub MainSolverRunInfoChangedEventHandler(sender As ResultViewManager, args As ModifiedValueEventArgs(Of SolverRunInfo))

	Public Delegate Sub CurrentViewingSolutionsChangedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of SolverRunInfo, Integer))


	Partial Public Class Metadata
		Implements IEquatable(Of Metadata)

		''' <summary>
		''' Single-property form. The dictionary is sized for exactly one entry, and the key is
		''' hashed from that one name and value pair rather than from the dictionary.
		''' </summary>
		Protected Friend Sub New(withProp As String, propVal As Object)
			Dim dict As New Dictionary(Of String, Object)(1)
			dict.Add(withProp, propVal)
			Me._metaData = dict
			Me._key = HashKeyValue(withProp, propVal)
		End Sub

		''' <summary>
		''' Copy-with-change form. The source dictionary is copied first, so the original Metadata
		''' is left unchanged. withProp is then added or overwritten, and the key is hashed again
		''' from the whole resulting dictionary.
		''' </summary>
		Protected Friend Sub New(copy As Metadata, withProp As String, propVal As Object)
			Me._metaData = New Dictionary(Of String, Object)(copy._metaData)
			Me._metaData(withProp) = propVal
			Me._key = HashDictionary(Me._metaData)
		End Sub

		Public Delegate Sub PropertyAddedEventHandler(sender As Metadata, args As SingleValueEventArgs(Of String))

		Public Delegate Sub PropertyChangedEventHandler(sender As Metadata, args As ModifiedDependentValueEventArgs(Of String, Object))

	End Class

	Public Delegate Sub PointMetadataChangedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of SOSUpgradeConfiguration, Metadata))

	Public Delegate Sub PointMetadataPropertyAddedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	Public Delegate Sub PointMetadataPropertyChangedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	Public Delegate Sub PointMetadataPropertyRemovedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	Public Delegate Sub RunInfoMetadataChangedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of SolverRunInfo, Metadata))

	Public Delegate Sub RunInfoMetadataPropertyAddedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	Public Delegate Sub RunInfoMetadataPropertyChangedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	Public Delegate Sub RunInfoMetadataPropertyRemovedEventHandler(sender As ResultViewManager, args As ModifiedDependentValueEventArgs(Of Metadata, String))

	''' <summary>
	''' The bulk events carry plain EventArgs, so handlers learn nothing about which entries changed
	''' and must read the current state again.
	''' </summary>
	Public Delegate Sub BulkPointMetadataChangeEventHandler(sender As ResultViewManager, args As EventArgs)

	Public Delegate Sub BulkRunInfoMetadataChangeEventHandler(sender As ResultViewManager, args As EventArgs)

#End Region

#End Region

Public Interface ISolutionFilter
		Inherits IStringAndUniquelyIdentified

		ReadOnly Property Description As String

		''' <summary>
		''' Default property: filter(config) returns whether that configuration passes the filter.
		''' </summary>
		Default ReadOnly Property Filter(config As SOSUpgradeConfiguration) As Boolean

		Event Updated As EventHandler(Of ISolutionFilter, EventArgs)

	End Interface 'ISolutionFilter

	Public Interface IColorFilter
		Inherits IStringAndUniquelyIdentified

		ReadOnly Property Description As String

		''' <summary>
		''' Default property that maps a solution to the colour it should be drawn with.
		''' </summary>
		Default ReadOnly Property Color(solution As SolutionInfo) As System.Drawing.Color

		Event Updated As EventHandler(Of IColorFilter, EventArgs)
	End Interface

End Class
