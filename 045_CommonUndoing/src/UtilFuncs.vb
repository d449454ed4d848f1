' Renders the description tree of an undoable as plain text lines indented by tabs, or as an HTML
' table whose empty leading cells do the indenting, recursing into UndoPack children; it also
' builds change descriptions and packs. Both renderers share one ByRef counter of written lines,
' so output stops once maxSubUndos lines exist. Both also skip packs that IsOfInterest rejects,
' without indenting those packs' children. The HTML path first sizes the tree with
' FindFullDepthAndSize, so that every row spans the same number of columns and a final row can
' report the lines left out.
Imports Common.Util
Public NotInheritable Class UtilFuncs

#Region "HTML & Plain Text Load for Descriptions"

    ''' <summary>
    ''' Returns the builder together with the number of description lines written. A builder passed
    ''' in by the caller is appended to rather than cleared, so repeated calls accumulate output.
    ''' </summary>
    Public Shared Function LoadAllDescriptions(fromUndoable As IUndoable, Optional ByVal asHTML As Boolean = False, Optional into As Text.StringBuilder = Nothing,
                                               Optional nTabs As Integer = 0, Optional ByVal maxSubUndos As Integer = Integer.MaxValue, Optional ByVal inUndoOrder As Boolean = False) As Pair(Of Text.StringBuilder, Integer)



        If into Is Nothing Then into = New Text.StringBuilder(1024)
        Dim num As Integer = 0

        If asHTML Then
            LoadHTMLDescriptions(fromUndoable, into, nTabs, maxSubUndos, num, inUndoOrder)
        Else
            LoadPlainTextDescriptions(fromUndoable, into, nTabs, maxSubUndos, num, inUndoOrder)
        End If

        Return Common.Util.UtilFuncs.MakePair(into, num)

    End Function

#End Region 'HTML Load for Descriptions

#Region "Build Change Undo Pack"

    Public Shared Function BuildChangeUndoPack(Of ValT)(tag As String, sender As String, currVal As ValT, newVal As ValT,
                                                        Optional behavior As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Causal) As UndoPack

        ' The pack takes its text from BuildChangeDescription and is Causal unless the caller
        ' passes another behavior.
        Return New UndoPack(BuildChangeDescription(tag, sender, currVal, newVal), behavior)

    End Function

    Public Shared Function BuildChangeDescription(Of ValT)(tag As String, sender As String, currVal As ValT, newVal As ValT) As String

        ' Null values print as "Nothing". For example, tag "Width", sender "Box1", 3 and 5 yield:
        ' Change of Width for Box1 from "3" to "5".
        Dim currValStr As String = If(IsNothing(currVal), "Nothing", currVal.ToString)
        Dim newValStr As String = If(IsNothing(newVal), "Nothing", newVal.ToString)
        Dim senderStr As String = If(sender, "a null sender")
        Dim tagVal As String = If(tag, "unspecified")

        Return $"Change of {tagVal} for {senderStr} from ""{currValStr}"" to ""{newValStr}"""

    End Function

#End Region 'Build Change Undo Pack

#Region "Private Region"

    Private Shared Function LoadHTMLDescriptions(fromUndoable As IUndoable, into As Text.StringBuilder, nTabs As Integer,
                                                 Optional ByVal maxSubUndos As Integer = Integer.MaxValue, Optional ByRef numSubUndos As Integer = 0,
                                                 Optional ByVal inUndoOrder As Boolean = False) As Text.StringBuilder

        ' First is the number of lines the whole tree would produce, and Second is the deepest
        ' indent, counted from nTabs.
        Dim tsi As Pair(Of Integer, Integer) = FindFullDepthAndSize(fromUndoable, nTabs)
        Const border0 As String = """0"""
        Const border2 As String = """2"""
        ' A tree of fewer than two lines gets no border, and two or more lines get a border of 2.
        into.Append("<table border=").Append(If(tsi.First < 2, border0, border2)).Append(" cellpadding=""3"">").AppendLine()

        Dim result As Text.StringBuilder = LoadHTMLDescriptions(fromUndoable, into, nTabs, tsi, maxSubUndos, numSubUndos, inUndoOrder)

        ' Example: a tree of 5 lines capped at 3 writes 3 rows, then a row reading ...2
        ' Remaining... across all depth+1 columns.
        If tsi.First > numSubUndos Then
            'then this UndoPack exceeded the set maximum size and we need to wrap up indicating 
            Dim newLen As Integer = tsi.Second + 1
            Dim numRemain As Integer = tsi.First - numSubUndos
            into.Append("<tr>")
            into.Append("<td colspan=").Append(newLen).Append(">").Append("<b><i>").Append("...").Append(numRemain).Append(" Remaining...").Append("</i></b>").AppendLine("</td>")
            into.Append("</tr>")
        End If

        into.Append("</table>")

        Return result

    End Function

    Private Shared Function LoadHTMLDescriptions(fromUndoable As IUndoable, into As Text.StringBuilder, nTabs As Integer, tsi As Pair(Of Integer, Integer),
                                                 Optional ByVal maxSubUndos As Integer = Integer.MaxValue, Optional ByRef numSubUndos As Integer = 0,
                                                 Optional ByVal inUndoOrder As Boolean = False) As Text.StringBuilder

        'first let's determine if fromUndoable needs a line
        Dim needsLine As Boolean = UtilFuncs.IsOfInterest(fromUndoable)

        'another simple calculation on the new length
        Dim newLen As Integer = tsi.Second + 1

        If needsLine Then
            ' The cap is checked before writing, so once maxSubUndos lines are out this node is
            ' dropped along with all of its children.
            If numSubUndos >= maxSubUndos Then Return into
            Dim udbl As String = fromUndoable.Description
            udbl = Common.Util.UtilFuncs.HTMLify(udbl, True)
            into.Append("<tr>")
            For i = 0 To (nTabs - 1)
                into.Append("<td></td>")
            Next
            ' Padding cells plus the span always add up to depth+1. With depth 2 and nTabs 1, the
            ' row is one empty cell followed by a cell spanning 2.
            into.Append("<td colspan=").Append(newLen - nTabs).Append(">").Append(udbl).AppendLine("</td>")
            into.Append("</tr>")
            ' nTabs is ByVal, so the deeper indent applies only to this node's children, while
            ' numSubUndos is ByRef and counts across the whole traversal.
            nTabs += 1
            numSubUndos += 1
        End If

        Dim cpack As UndoPack = TryCast(fromUndoable, UndoPack)
        If cpack Is Nothing Then Return into 'nothing left to be done for normal Undos!

        Dim fid As Integer = 0
        Dim lid As Integer = cpack.Undoables.Count - 1
        Dim inc As Integer = 1
        ' Sequential packs are walked backwards when undo order is requested, and Causal packs
        ' keep insertion order. An empty pack gives bounds that skip the loop in either direction.
        If inUndoOrder AndAlso cpack.Behavior = ICompoundUndoable.BehaviorType.Sequential Then
            fid = lid : lid = 0 : inc = -1
        End If

        For ind = fid To lid Step inc
            Dim sub_udbl = cpack.Undoables(ind)
            UtilFuncs.LoadHTMLDescriptions(sub_udbl, into, nTabs, tsi, maxSubUndos, numSubUndos, inUndoOrder)
            If numSubUndos >= maxSubUndos Then Exit For 'at least 1 lower level Undo will be stopped in the recursive call
        Next

        Return into

    End Function

    Private Shared Function LoadPlainTextDescriptions(fromUndoable As IUndoable, into As Text.StringBuilder, nTabs As Integer,
                                                 Optional ByVal maxSubUndos As Integer = Integer.MaxValue, Optional ByRef numSubUndos As Integer = 0,
                                                 Optional ByVal inUndoOrder As Boolean = False) As Text.StringBuilder

        'first let's determine if fromUndoable needs a line
        Dim needsLine As Boolean = UtilFuncs.IsOfInterest(fromUndoable)

        If needsLine Then
            If numSubUndos >= maxSubUndos Then Return into
            ' Each written ancestor adds one tab. For example, pack "Move" holding atoms A and B
            ' gives "Move", then tab-A, then tab-B.
            If nTabs > 0 Then
                into.Append(New String(vbTab, nTabs))
            End If
            into.AppendLine(fromUndoable.Description)
            nTabs += 1
            numSubUndos += 1
        End If

        Dim cpack As UndoPack = TryCast(fromUndoable, UndoPack)
        If cpack Is Nothing Then Return into 'nothing left to be done for normal Undos!

        Dim fid As Integer = 0
        Dim lid As Integer = cpack.Undoables.Count - 1
        Dim inc As Integer = 1
        ' Same ordering rule as the HTML version, so both formats list children identically.
        If inUndoOrder AndAlso cpack.Behavior = ICompoundUndoable.BehaviorType.Sequential Then
            fid = lid : lid = 0 : inc = -1
        End If

        For ind = fid To lid Step inc
            Dim sub_udbl = cpack.Undoables(ind)
            LoadPlainTextDescriptions(sub_udbl, into, nTabs, maxSubUndos, numSubUndos, inUndoOrder)
            If numSubUndos >= maxSubUndos Then Exit For 'at least 1 lower level Undo will be stopped in the recursive call
        Next

        Return into

    End Function

    ''' <summary>
    ''' Counts only nodes that IsOfInterest accepts, and deepens children only under those nodes,
    ''' matching where the renderers write a line and raise nTabs. A pack of interest holding two
    ''' atoms, at depth 0, yields count 3 and depth 1.
    ''' </summary>
    Private Shared Function FindFullDepthAndSize(forUndoable As IUndoable, initDepth As Integer) As Pair(Of Integer, Integer)
        Dim maxDepth As Integer = initDepth
        Dim cpack As UndoPack = TryCast(forUndoable, UndoPack)
        ' A non-pack node counts as exactly one line at the current depth.
        If cpack Is Nothing Then Return Common.Util.UtilFuncs.MakePair(1, maxDepth)
        Dim numDescendents As Integer = If(UtilFuncs.IsOfInterest(forUndoable), 1, 0)
        If numDescendents > 0 Then
            initDepth += 1
        End If
        For Each udb In cpack.Undoables
            Dim sub_tsi = FindFullDepthAndSize(udb, initDepth)
            maxDepth = Math.Max(maxDepth, sub_tsi.Second)
            numDescendents += sub_tsi.First
        Next
        Return Common.Util.UtilFuncs.MakePair(numDescendents, maxDepth)
    End Function

    ''' <summary>
    ''' Decides whether a node gets its own line. A non-pack does, an empty pack does not, and a
    ''' pack holding exactly one child is skipped when its text equals the child's, so the wrapper
    ''' does not repeat its child's description.
    ''' </summary>
    Private Shared Function IsOfInterest(forUndoable As IUndoable) As Boolean
        Dim cpack As UndoPack = TryCast(forUndoable, UndoPack)
        If cpack Is Nothing Then Return True
        If cpack.Undoables.Count = 0 Then Return False
        If cpack.Undoables.Count > 1 Then Return True
        Dim fst = cpack.Undoables.First
        Return forUndoable.Description <> fst.Description
    End Function

    ''' <summary>
    ''' Walks down first children past packs that IsOfInterest rejects, and returns the first node
    ''' it accepts.
    ''' </summary>
    Private Shared Function FindFirstInteresting(within As IUndoable) As IUndoable
        If IsOfInterest(within) Then Return within
        Dim cpack As UndoPack = TryCast(within, UndoPack)
        If cpack Is Nothing Then Return Nothing
        Return FindFirstInteresting(cpack.Undoables.First)
    End Function

    ''' <summary>
    ''' The private constructor keeps this shared-member class from being instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#End Region 'Private Region

End Class
