' Partial Microgrid code that gives generation bounds for the whole grid, links load sections to
' their busses, exposes asset collections and builds graphs. Each generation figure is the sum of
' the same figure over the grid's busses and its design options. Load linking finds the existing
' bus-to-load-section paths first and creates only the ones that are missing, all recorded in one
' undo pack. Each asset has two views: one holds only the grid's own items, and the "All" view
' also merges in design-option items. Each graph overload first adds all extra nodes, then the
' extra edges, and finishes with BuildGraphEdgesOnly.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Numeric
Imports Common.Reflection
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports DRANONO

Partial Public Class Microgrid
	Inherits Model
	Implements ISiteEntity

#Region "Aggregate Generator Convenience Functions"

#Region "Solar"

	''' <summary>
	''' Sums bus figures and design-option figures separately, then adds them. For example, busses
	''' reporting 2 and 3 and one design option reporting 1 give 6. With no busses and no design
	''' options the result is 0.
	''' </summary>
	<Description("The minimum amount of solar generation that this grid could contain depending on variable selections.")>
	Public ReadOnly Property MinPossibleSolarGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.MinPossibleSolarGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.MinPossibleSolarGeneration)
			Return base + dos
		End Get
	End Property

	''' <summary>
	''' Looks the display text up by the property name from NameOf, so renaming the property keeps
	''' this lookup in step with it.
	''' </summary>
	Public Shared ReadOnly Property MinPossibleSolarGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(MinPossibleSolarGeneration))
		End Get
	End Property

#End Region 'Solar
#Region "Wind"

	''' <summary>
	''' This figure and every wind and hydro figure below use the same bus-plus-design-option sum as
	''' the solar one.
	''' </summary>
	<Description("The total amount of wind generation on this grid that is not subject to modification by the model.")>
	Public ReadOnly Property FixedWindGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.FixedWindGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.FixedWindGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property FixedWindGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(FixedWindGeneration))
		End Get
	End Property

	''' <summary>
	''' The maximum and minimum are separate sums over the same members. How they relate to each
	''' other depends entirely on what each bus and design option reports.
	''' </summary>
	<Description("The maximum amount of wind generation that this grid could contain depending on variable selections.")>
	Public ReadOnly Property MaxPossibleWindGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.MaxPossibleWindGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.MaxPossibleWindGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property MaxPossibleWindGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(MaxPossibleWindGeneration))
		End Get
	End Property

	<Description("The minimum amount of wind generation that this grid could contain depending on variable selections.")>
	Public ReadOnly Property MinPossibleWindGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.MinPossibleWindGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.MinPossibleWindGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property MinPossibleWindGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(MinPossibleWindGeneration))
		End Get
	End Property

#End Region 'Wind
#Region "Hydro"

	''' <summary>
	''' The fixed hydro figure counts only what busses and design options report as fixed. It is not
	''' derived from the maximum or minimum figures.
	''' </summary>
	<Description("The total amount of hydro generation on this grid that is not subject to modification by the model.")>
	Public ReadOnly Property FixedHydroGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.FixedHydroGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.FixedHydroGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property FixedHydroGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(FixedHydroGeneration))
		End Get
	End Property

	<Description("The maximum amount of hydro generation that this grid could contain depending on variable selections.")>
	Public ReadOnly Property MaxPossibleHydroGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.MaxPossibleHydroGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.MaxPossibleHydroGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property MaxPossibleHydroGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(MaxPossibleHydroGeneration))
		End Get
	End Property

	<Description("The minimum amount of hydro generation that this grid could contain depending on variable selections.")>
	Public ReadOnly Property MinPossibleHydroGeneration As Double
		Get
			Dim base = myBusses.Sum(Function(b) b.MinPossibleHydroGeneration)
			Dim dos = myDesOpts.Sum(Function(mdo) mdo.MinPossibleHydroGeneration)
			Return base + dos
		End Get
	End Property

	Public Shared ReadOnly Property MinPossibleHydroGenerationDescription As String
		Get
			Return GetDisplayValue(GetType(Microgrid), NameOf(MinPossibleHydroGeneration))
		End Get
	End Property

#End Region 'Hydro
#End Region 'Aggregate Generator Convenience Functions
#Region "Attach Loads to Busses"

	''' <summary>
	''' Connects every load section of the grid's own busses that has no Bus-to-LoadSection path
	''' yet. For example, a bus with three load sections, one already connected, gets two new paths.
	''' Sections that are already connected are left alone, so running this again adds nothing for
	''' them.
	''' </summary>
	Public Sub AttachAllLoadsToBusses(Optional ByVal includeSwitch As Boolean = True,
								Optional ByVal undos As IUndoPack = Nothing)
		' With no pack supplied, one sequential pack is made. Every path created in the loop then
		' undoes as a single step, and the description records whether switches were included.
		If (undos Is Nothing) Then _
			undos = New UndoPack(
				"Connect all loads to their busses on " & Me.GetTypeAndIDString() &
				If(includeSwitch, " with switches.", "."),
				ICompoundUndoable.BehaviorType.Sequential)
		' The path list is built once, before the loops. Paths created inside the loops are not
		' added to it, so later FindPath calls do not see them.
		Dim lpaths = FilterPaths(Of Bus, LoadSection)(BuildAllPaths(False), False, True)
		For Each b As Bus In myBusses
			For Each ls As ILoadSection In b.LoadSections
				If (FindPath(b, ls, lpaths) Is Nothing) Then _
					CreateLoadPath(b, ls, includeSwitch, undos)
			Next ls
		Next b
	End Sub

	''' <summary>
	''' Sends the work to the switch or no-switch builder based on includeSwitch. A caller that
	''' passes its own pack, as AttachAllLoadsToBusses does, gets this path merged into its own undo
	''' step.
	''' </summary>
	Public Sub CreateLoadPath(ByVal fromBus As Bus, ByVal toLS As ILoadSection,
					   ByVal includeSwitch As Boolean, Optional ByVal undos As IUndoPack = Nothing)
		If (undos Is Nothing) Then _
			undos = New UndoPack(
			"Attach " & toLS.GetTypeAndIDString() & " to " & fromBus.GetTypeAndIDString() & " for " &
			Me.GetTypeAndIDString() & If(includeSwitch, " with a switch.", "."),
			ICompoundUndoable.BehaviorType.Sequential)
		If (includeSwitch) Then
			CreateLoadPathWithSwitch(fromBus, toLS, undos)
		Else
			CreateLoadPathWithoutSwitch(fromBus, toLS, undos)
		End If
	End Sub

#End Region 'Attach Loads to Busses
#Region "Assets"

	''' <summary>
	''' Lines and the other plain collections hold only the grid's own items. The matching "All"
	''' properties build a merged read-only collection through MakeAssetColWithDesOptAssets on every
	''' read.
	''' </summary>
	Public ReadOnly Property Lines As IKeyedCollectionWithUndo(Of Guid, Line)
		Get
			Return Me.myLines
		End Get
	End Property

	Public ReadOnly Property AllLines As IReadOnlyKeyedCollection(Of Guid, Line)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myLines, Function(mdo) mdo.Lines)
		End Get
	End Property

	''' <summary>
	''' Names are reset in two stages: first the grid's own lines, then each design option resets
	''' its own lines. Both stages write into the same pack, so the whole reset undoes as one step.
	''' </summary>
	Public Sub ResetAllLineNames(Optional ByVal undos As IUndoPack = Nothing)
		If (undos Is Nothing) Then _
			undos = New UndoPack(
			"Reset all line names to default in " & Me.GetTypeAndIDString())
		' This loop goes over Lines, not AllLines. Design-option lines are renamed only by the
		' loop below.
		For Each l As Line In Me.Lines
			l.StringID(undos) = l.DefaultName
		Next l
		For Each mdo As MicrogridDesignOption In Me.DesignOptions
			mdo.ResetAllLineNames(undos)
		Next mdo
	End Sub

	Public ReadOnly Property NecessitationDependencies As IKeyedCollectionWithUndo(Of Guid, MicrogridNecessitationDependency)
		Get
			Return Me.myNecDeps
		End Get
	End Property

	Public ReadOnly Property NodeGroups As IKeyedCollectionWithUndo(Of Guid, MicrogridNodeGroup)
		Get
			Return Me.myGroups
		End Get
	End Property

	Public ReadOnly Property Nodes As IKeyedCollectionWithUndo(Of Guid, Node)
		Get
			Return Me.myNodes
		End Get
	End Property

	Public ReadOnly Property AllNodes As IReadOnlyKeyedCollection(Of Guid, Node)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myNodes, Function(mdo) mdo.Nodes)
		End Get
	End Property

	Public ReadOnly Property Busses As IKeyedCollectionWithUndo(Of Guid, Bus)
		Get
			Return Me.myBusses
		End Get
	End Property

	''' <summary>
	''' Design options add their UniqueBusses here rather than a full bus collection, unlike the
	''' other merged collections.
	''' </summary>
	Public ReadOnly Property AllBusses As IReadOnlyKeyedCollection(Of Guid, Bus)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myBusses, Function(mdo) mdo.UniqueBusses)
		End Get
	End Property

	Public ReadOnly Property Switches As IKeyedCollectionWithUndo(Of Guid, [Switch])
		Get
			Return Me.mySwitches
		End Get
	End Property

	Public ReadOnly Property AllSwitches As IReadOnlyKeyedCollection(Of Guid, [Switch])
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.mySwitches, Function(mdo) mdo.Switches)
		End Get
	End Property

	Public ReadOnly Property Transformers As IKeyedCollectionWithUndo(Of Guid, Transformer)
		Get
			Return Me.myTransformers
		End Get
	End Property

	Public ReadOnly Property AllTransformers As IReadOnlyKeyedCollection(Of Guid, Transformer)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myTransformers, Function(mdo) mdo.Transformers)
		End Get
	End Property

	Public ReadOnly Property ThermalLoads As IKeyedCollectionWithUndo(Of Guid, ThermalLoad)
		Get
			Return Me.myThermLoads
		End Get
	End Property

	Public ReadOnly Property AllThermalLoads As IReadOnlyKeyedCollection(Of Guid, ThermalLoad)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myThermLoads, Function(mdo) mdo.ThermalLoads)
		End Get
	End Property

	''' <summary>
	''' The unique design options.
	''' </summary>
	''' <remarks>Dependent objects should listen to the changed event of this property rather than as below.
	''' Antecedent objects should listen for the list changed event of this property and the changed event instead
	''' of the changed event of this property as below.</remarks>
	Public ReadOnly Property DesignOptions As IKeyedCollectionWithUndo(Of Guid, MicrogridDesignOption)
		Get
			Return Me.myDesOpts
		End Get
	End Property

	Public ReadOnly Property DieselTanks As IKeyedCollectionWithUndo(Of Guid, DieselTank)
		Get
			Return Me.myDieselTanks
		End Get
	End Property

	Public ReadOnly Property AllDieselTanks As IReadOnlyKeyedCollection(Of Guid, DieselTank)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myDieselTanks, Function(mdo) mdo.DieselTanks)
		End Get
	End Property

	Public ReadOnly Property PropaneTanks As IKeyedCollectionWithUndo(Of Guid, PropaneTank)
		Get
			Return Me.myPropaneTanks
		End Get
	End Property

	Public ReadOnly Property AllPropaneTanks As IReadOnlyKeyedCollection(Of Guid, PropaneTank)
		Get
			Return Me.MakeAssetColWithDesOptAssets(Me.myPropaneTanks, Function(mdo) mdo.PropaneTanks)
		End Get
	End Property

#End Region 'Assets

	'Formerly in MicrogridTOGraphV2 module when it was named BuildTOGraphV2
	' ReSharper disable once CommentTypo
	''' <summary>
	''' Gets time-independent graph version 2. Use of specific circuit elements for switching or rating
	''' purposes is completely dealt with by modifying the circuit in the graph.
	''' </summary>
	''' <returns>A graph of the microgrid as it is with anything not told about left out
	''' and selected items and alternate solutions included.</returns>
	Public Function BuildGraph() As Graph
		'Begin with just an OOP microgrid.
		Dim g As Graph = BuildGraphNodesOnly()

		'Then just add all the edges from BuildTOGraphEO
		Return BuildGraphEdgesOnly(g, Nothing)
	End Function

	''' <summary>
	''' Every option's nodes are added before any option's edges. This ordering means an edge in one
	''' option can refer to a node that another option adds. A null or empty list gives the same
	''' result as the overload with no arguments.
	''' </summary>
	Public Function BuildGraph(ByVal withOptions As IEnumerable(Of MicrogridDesignOption)) As Graph
		Dim ret As Graph = BuildGraphNodesOnly()
		If (Not withOptions.IsNullOrEmpty()) Then
			For Each mdo As MicrogridDesignOption In withOptions
				mdo.AppendNodesIntoGraph(ret, True)
			Next mdo
			For Each mdo As MicrogridDesignOption In withOptions
				mdo.AppendEdgesIntoGraph(ret)
			Next mdo
		End If
		Return BuildGraphEdgesOnly(ret, Nothing)
	End Function

	''' <summary>
	''' Same node-then-edge order as the options overload. Unlike that overload, the realizations
	''' are also passed on to BuildGraphEdgesOnly.
	''' </summary>
	Public Function BuildGraph(ByVal withReals As IEnumerable(Of MicrogridDesignOptionRealization)) As Graph
		Dim ret = BuildGraphNodesOnly()
		If (Not withReals.IsNullOrEmpty()) Then
			For Each moor In withReals
				moor.AppendNodesIntoGraph(ret, True)
			Next moor
			For Each moor In withReals
				moor.AppendEdgesIntoGraph(ret)
			Next moor
		End If
		' The realizations are passed on here, whereas both option overloads pass Nothing.
		Return BuildGraphEdgesOnly(ret, withReals)
	End Function

	''' <summary>
	''' Order of work: realization nodes, then option nodes, then realization edges, then option
	''' edges. Every node is therefore in place before any extra edge is added.
	''' </summary>
	Public Function BuildGraph(ByVal withOptions As IEnumerable(Of MicrogridDesignOption),
							   ByVal withReals As IEnumerable(Of MicrogridDesignOptionRealization)) _
													   As Graph
		' Only the list returned by ReduceOptList is appended. Options that it drops from
		' withOptions never reach the graph.
		Dim usedOpts = ReduceOptList(withOptions, withReals)
		Dim ret As Graph = BuildGraphNodesOnly()
		If (Not withReals.IsNullOrEmpty()) Then
			For Each moor In withReals
				moor.AppendNodesIntoGraph(ret, True)
			Next moor
		End If
		If (Not usedOpts.IsNullOrEmpty()) Then
			For Each mdo As MicrogridDesignOption In usedOpts
				mdo.AppendNodesIntoGraph(ret, True)
			Next mdo
		End If
		If (Not withReals.IsNullOrEmpty()) Then
			For Each moor In withReals
				moor.AppendEdgesIntoGraph(ret)
			Next moor
		End If
		If (Not usedOpts.IsNullOrEmpty()) Then
			For Each mdo As MicrogridDesignOption In usedOpts
				mdo.AppendEdgesIntoGraph(ret)
			Next mdo
		End If
		' Here BuildGraphEdgesOnly receives Nothing rather than withReals, unlike the
		' realization-only overload.
		Return BuildGraphEdgesOnly(ret, Nothing)
	End Function

End Class
