' Enumerates paths through a microgrid graph by walking edges from a node. Each step clones the
' path, adds the line, and records any switch, transformer, inverter or UPS it meets; finished
' paths are collected in a shared list. Trace handles one edge: it rejects lines that loop back
' into the path, recurses through TraceAll at intermediate devices, and closes the path at
' terminal, empty or dead-end nodes. It can also drop paths whose asset-set hash is already in a
' shared cache. The module also holds comparers for complex voltages and mission objects, a
' distribution-type enum and small data holders.
Imports System.ComponentModel.DataAnnotations
Imports Common.Extensions

Imports Common.Collections
Imports Common.Util
Imports Common.Identified

Imports Common

Partial Public Module UtilFuncs

	''' <summary>
	''' Returns the outcome for this edge and how many paths were appended to into during the call,
	''' including those added by deeper recursion.
	''' </summary>
	Private Function Trace(ByVal edge As Microgrid.GEdge, ByVal fromNode As Microgrid.GNode, ByVal ancestry As Path, ByVal into As List(Of Path), ByVal hashCache As HashSet(Of Integer)) As Pair(Of UtilFuncs.TraceResult, Integer)
		' Snapshot of the list size, so into.Count - pcOrig counts only paths appended under this
		' edge.
		Dim pcOrig As Integer = into.Count
		Dim lineConnectsToAncestry As Boolean = EdgeConnectsToPriorAssets(edge, ancestry, fromNode)

		' Handle Cyclic Microgrid with Single Edge back into the Source Node
		Dim lineConnectsDirect As Boolean = (lineConnectsToAncestry AndAlso FindOnlyConnection(fromNode) Is edge)
		' A node whose single edge leads straight back to an asset already on the path closes a
		' loop, which is accepted without adding a path; otherwise such a link is rejected below.
		If lineConnectsDirect Then
			Return MakePair(UtilFuncs.TraceResult.CyclicAccept, 0)
		End If

		If ancestry.Lines.Contains(edge.Line) OrElse lineConnectsToAncestry Then
			Return MakePair(UtilFuncs.TraceResult.CyclicReject, 0)
		End If
		Dim toNode As Microgrid.GNode = If(fromNode Is edge.Node1, edge.Node2, edge.Node1)

		' The ancestry is cloned so sibling edges traced from the same node each extend their own
		' copy and never see each other's lines or devices.
		Dim pth2 As Path = ancestry.Clone()

		Dim lTraceResult As TraceResult = UtilFuncs.TraceResult.None

		pth2.AddLine(edge.Line)

		Dim atemp As Pair(Of Boolean, UtilFuncs.AddIntermediateResult) = UtilFuncs.AddPathItem(toNode.MGNode, pth2)
		' A newly added intermediate device either ends the path, when its node has only one
		' neighbour, or continues the trace from that node.
		If atemp.First AndAlso atemp.Second = UtilFuncs.AddIntermediateResult.Added Then
			If toNode.ConnectsToOnlyOneOtherNode Then
				into.Add(pth2)
				' Paths that are not normally closed get priority 1 and normally closed ones get
				' 0.
				pth2.Priority = If(Not pth2.IsNormallyClosed, 1, 0)
				Return MakePair(UtilFuncs.TraceResult.Accounted, into.Count - pcOrig)
			End If

			Dim res = UtilFuncs.TraceAll(toNode, pth2, into, hashCache)
			lTraceResult = res.First

			' When recursion found a loop back but appended nothing, this partial path is kept so
			' the cyclic route is not lost.
			If res.Second = 0 AndAlso res.First = TraceResult.CyclicAccept Then
				into.Add(pth2)
			End If
		Else
			' An intermediate device already on this path stops the branch with None; nothing was
			' appended, so the count is 0.
			If atemp.First Then
				Return MakePair(lTraceResult, into.Count - pcOrig)
			Else
				Dim ac As Pair(Of Boolean, Boolean) = UtilFuncs.AddTerminalNode(toNode.MGNode, pth2)
				' Both ends being the same node means the walk came back to its start.
				If pth2.Node1 Is pth2.Node2 Then ' this can happen in cyclic paths
					lTraceResult = UtilFuncs.TraceResult.CyclicReject
				ElseIf ac.Second OrElse toNode.IsEmpty Then
					Dim addable As Boolean = True
					' Passing Nothing for hashCache turns off duplicate filtering, so every
					' finished path is appended.
					If hashCache IsNot Nothing Then
						Dim hash As Integer = HashPathAssets(pth2)

						If hashCache.Contains(hash) Then
							addable = False
						Else
							hashCache.Add(hash)
						End If
					End If


					If addable Then
						into.Add(pth2)
						pth2.Priority = If(Not pth2.IsNormallyClosed, 1, 0)
					End If

					' Reported as Accounted even when the path was dropped as a duplicate; the
					' returned count then tells the two cases apart.
					lTraceResult = UtilFuncs.TraceResult.Accounted
				End If
			End If
		End If

		Return MakePair(lTraceResult, into.Count - pcOrig)
	End Function

	''' <summary>
	''' True when every outgoing edge of node leads back into the ancestry; a node with no outgoing
	''' edges also yields True.
	''' </summary>
	Private Function AllEdgesConnectToPriorAssets(ByVal node As Microgrid.GNode, ByVal ancestry As Path) As Boolean
		For Each edge As Microgrid.GEdge In node.OutEdges
			If Not (EdgeConnectsToPriorAssets(edge, ancestry, node)) Then
				Return False
			End If
		Next edge
		Return True
	End Function

	''' <summary>
	''' An edge counts as connecting back when its far end is either endpoint of the ancestry, or
	''' any other asset already recorded in it. A far end with no MGNode falls to the asset lookup,
	''' which then yields False.
	''' </summary>
	Private Function EdgeConnectsToPriorAssets(ByVal edge As Microgrid.GEdge, ByVal ancestry As Path, ByVal ignore As Microgrid.GNode) As Boolean
		Dim connectsToNode As Microgrid.GNode = If(edge.Node1 Is ignore, edge.Node2, edge.Node1)
		Dim cta As Boolean = (connectsToNode.MGNode IsNot Nothing AndAlso ancestry.AllAssets.ContainsKey(connectsToNode.MGNode.GUID))

		' Special case the next rule that the only path outside doesn't connect to any previously accounted assets || we haven't found assets enough
		If connectsToNode.MGNode Is Nothing OrElse (ancestry.Node1 IsNot connectsToNode.MGNode AndAlso ancestry.Node2 IsNot connectsToNode.MGNode) Then
			Return cta
		Else
			Return True
		End If
	End Function

	Private Enum TraceResult As Integer
		None = 0
		CyclicAccept = 1
		CyclicReject = 2
		Accounted = 3
	End Enum

	''' <summary>
	''' Builds an order-independent hash of the path's assets and endpoints. Sorting by the
	''' identified comparer first means two paths holding the same assets in different order give
	''' the same value.
	''' </summary>
	Private Function HashPathAssets(ByVal pth As Path) As Integer
		Dim unique_guids As New List(Of IUniquelyIdentified)(pth.AllAssets)
		If pth.HasNode1 Then
			unique_guids.Add(pth.Node1)
		End If
		If pth.HasNode2 Then
			unique_guids.Add(pth.Node2)
		End If
		unique_guids.Sort(UniquelyIdentifiedComparer(Of IUniquelyIdentified).INSTANCE)

		Dim hash As Integer = 0
		For Each unique_asset As IUniquelyIdentified In unique_guids
			hash = Common.Util.UtilFuncs.HashCombine(hash, unique_asset.GUID.GetHashCode())
		Next unique_asset
		Return hash
	End Function

	''' <summary>
	''' First means the walk may stop here and Second means a path should be created. A node with no
	''' MGNode ends the path without setting Node2, while a terminal node becomes Node2.
	''' </summary>
	Private Function AddTerminalNode(ByVal node As IMicrogridNode, ByVal pth As Path) As Pair(Of Boolean, Boolean)
		If node Is Nothing Then
			Return MakePair(True, True) ' Create Path
		ElseIf node.IsTerminal Then
			pth.Node2 = node
			Return MakePair(True, True) ' Create Path
		Else
			Return MakePair(False, False)
		End If
	End Function

	''' <summary>
	''' The device kinds are tried in a fixed order: switch, transformer, inverter, then UPS. The
	''' first type the node casts to decides the result; a node matching none returns False with
	''' NotIntermediate.
	''' </summary>
	Private Function AddPathItem(ByVal n As IMicrogridNode, ByVal toPth As Path) As Pair(Of Boolean, AddIntermediateResult)
		Dim res As Pair(Of Boolean, AddIntermediateResult) = TryAddIntermediate(Of Switch)(n, toPth.Switches, Sub(v) toPth.AddSwitch(v))
		If res.First Then
			Return res
		End If

		res = TryAddIntermediate(Of Transformer)(n, toPth.Transformers, Sub(v) toPth.AddTransformer(v))
		If res.First Then
			Return res
		End If

		res = TryAddIntermediate(Of Inverter)(n, toPth.Inverters, Sub(v) toPth.AddInverter(v))
		If res.First Then
			Return res
		End If

		Return TryAddIntermediate(Of UninterruptiblePowerSupply)(n, toPth.UPSs, Sub(v) toPth.AddUPS(v))
	End Function

	Private Enum AddIntermediateResult As Integer
		Added = 0
		AlreadyPresent = 1
		NotIntermediate = 2
	End Enum

	Public Enum DistributionTypeEnum As Integer
		''' <summary>
		''' Each member carries a display name and a short code through the Display attribute.
		''' </summary>
		<Display(Name:="Discrete", ShortName:="D")>
		Discrete = 0
		<Display(Name:="Fixed", ShortName:="F")>
		Fixed = 1
		<Display(Name:="Exponential", ShortName:="E")>
		Exponential = 2
		<Display(Name:="Log Normal", ShortName:="L")>
		LogNormal = 3
		<Display(Name:="Normal", ShortName:="N")>
		Normal = 4
		<Display(Name:="Triangular", ShortName:="T")>
		Triangular = 5
		<Display(Name:="Uniform", ShortName:="U")>
		Uniform = 6
		<Display(Name:="Time of Year Biased", ShortName:="TOYB")>
		TimeOfYearBiased = 7
		<Display(Name:="Placement", ShortName:="P")>
		Placement = 8
		<Display(Name:="Undefined", ShortName:="Und")>
		Undefined = 9
	End Enum

	''' <summary>
	''' First is True whenever n casts to IntT, even if it was already in addCol. Second then tells
	''' Added from AlreadyPresent; the add callback runs only for Added.
	''' </summary>
	Private Function TryAddIntermediate(Of IntT As Class)(ByVal n As IMicrogridNode, ByVal addCol As IReadOnlyKeyedCollection(Of Guid, IntT), ByVal addFunc As Action(Of IntT)) As Pair(Of Boolean, AddIntermediateResult)
		Dim ret_val As Pair(Of Boolean, AddIntermediateResult) = MakePair(False, AddIntermediateResult.NotIntermediate)

		Dim intermed As IntT = TryCast(n, IntT)
		If intermed IsNot Nothing Then
			ret_val.First = True
			If Not addCol.Contains(intermed) Then
				addFunc.Invoke(intermed)
				ret_val.Second = AddIntermediateResult.Added
			Else
				ret_val.Second = AddIntermediateResult.AlreadyPresent
			End If
		End If

		Return ret_val
	End Function

	' only return a GEdge when there is only one GEdge of connection
	Private Function FindOnlyConnection(ByVal fromNode As Microgrid.GNode) As Microgrid.GEdge
		' Counts outgoing and incoming edges together. One out edge and no in edges returns that
		' edge, but one of each returns Nothing, as do zero edges.
		Dim value As Microgrid.GEdge = Nothing
		For Each e In fromNode.OutEdges
			If value IsNot Nothing Then
				Return Nothing
			End If
			value = e
		Next e

		For Each e In fromNode.InEdges
			If value IsNot Nothing Then
				Return Nothing
			End If
			value = e
		Next e
		Return value

	End Function
	Public Class Route
		Public Sub New()
			' Starts with room for 16 entities before the list has to grow.
			Items =  New List(Of IMicrogridEntity)(16)
		End Sub
		Public Property Items As List(Of IMicrogridEntity)

	End Class
	
	Public NotInheritable Class VoltageComparer
		Implements IEqualityComparer(Of System.Numerics.Complex)
		Public Shared ReadOnly INSTANCE As New VoltageComparer()

		Public Sub New()
		End Sub


		Public Function Equals(ByVal x As Numerics.Complex, ByVal y As Numerics.Complex) As Boolean Implements IEqualityComparer(Of Numerics.Complex).Equals
			Return VoltageCompare(x, y)
		End Function

		''' <summary>
		''' Only the real part feeds the hash, so voltages that differ only in the imaginary part
		''' share a bucket and Equals decides.
		''' </summary>
		Public Function GetHashCode(obj As Numerics.Complex) As Integer Implements IEqualityComparer(Of Numerics.Complex).GetHashCode
			Return obj.Real.GetHashCode()
		End Function
	End Class
	Public Class MissionNodeComparer
		Implements IEqualityComparer(Of Object)

		Public Shared ReadOnly GUID_INSTANCE As New MissionNodeComparer(True)
		Public Shared ReadOnly NON_GUID_INSTANCE As New MissionNodeComparer(False)

		Private ReadOnly _checkGUID As Boolean = True

		Public Sub New(checkGUID As Boolean)
			Me._checkGUID = checkGUID
		End Sub

		Public Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
			Return If(obj IsNot Nothing, obj.GetHashCode(), 0)
		End Function

		Public Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
			' Arguments that are not MissionFunction become Nothing, so they are compared as null.
			' The flag picks GUID-based equality or the non-GUID comparison.
			Dim m1 = TryCast(x, MissionFunction)
			Dim m2 = TryCast(y, MissionFunction)

			Return If(_checkGUID, Common.Util.UtilFuncs.EqualsMaybeNull(m1, m2), Common.Identified.UtilFuncs.NonGUIDEqualsMaybeNull(m1, m2))
		End Function
	End Class
	Public Class MissionFunctionNodeComparer
		Implements IEqualityComparer(Of Object)

		Public Shared ReadOnly GUID_INSTANCE As New MissionFunctionNodeComparer(True)
		Public Shared ReadOnly NON_GUID_INSTANCE As New MissionFunctionNodeComparer(False)

		Private ReadOnly _checkGUID As Boolean = True

		Public Sub New(checkGUID As Boolean)
			Me._checkGUID = checkGUID
		End Sub

		Public Function GetHashCode(obj As Object) As Integer Implements IEqualityComparer(Of Object).GetHashCode
			Return If(obj IsNot Nothing, obj.GetHashCode(), 0)
		End Function

		Public Function Equals(x As Object, y As Object) As Boolean Implements IEqualityComparer(Of Object).Equals
			' Same scheme as MissionNodeComparer but for any IEntity; the flag test is written
			' inverted, yet the flag maps to the same kind of equality.
			Dim m1 = TryCast(x, Common.Entities.IEntity)
			Dim m2 = TryCast(y, Common.Entities.IEntity)

			Return If(Not _checkGUID, Common.Identified.UtilFuncs.NonGUIDEqualsMaybeNull(m1, m2), Common.Util.UtilFuncs.EqualsMaybeNull(m1, m2))
		End Function
	End Class
End Module

''' <summary>
''' Serializable holder pairing a node type string with a GUID and an integer M.
''' </summary>
<Serializable()> Public Class MissionNodeData
	Public Property NodeType As String

	Public Property GUID As Guid

	Public Property M As Integer
End Class
