Imports System.Runtime.CompilerServices
Imports Common.Collections
Imports DRANONO

''' <summary>
''' The flat view of a mission's function tree that the mission diagram offers: every mission
''' function of the tree, each once, under a single "and".
''' </summary>
Public Module MissionExtensions

    <Extension()> Public Function AllMissionFunctions(root As AndNode) As AndNode
        Dim result As New AndNode()
        If root Is Nothing Then Return result
        Dim seen As New System.Collections.Generic.HashSet(Of MissionFunction)()
        Dim pending As New Stack(Of ITreeNode(Of Object))()
        pending.Push(root)
        While pending.Count > 0
            Dim n As ITreeNode(Of Object) = pending.Pop()
            Dim mf As MissionFunction = TryCast(n.Value, MissionFunction)
            If mf IsNot Nothing AndAlso seen.Add(mf) Then result.AddChild(CObj(mf))
            If n.ChildNodes Is Nothing Then Continue While
            For i As Integer = n.ChildNodes.Count - 1 To 0 Step -1
                pending.Push(n.ChildNodes(i))
            Next i
        End While
        Return result
    End Function

End Module
