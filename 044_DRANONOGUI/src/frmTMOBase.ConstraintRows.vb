Imports C1.Win.C1FlexGrid

Partial Public Class frmTMOBase

	Partial Class RunRecord

		''' <summary>
		''' Inserts one row per selected constraint at currRow, each holding a progress chart of
		''' the constraint's responses, and leaves currRow just past them. Returns the number of
		''' rows added; a list without selected constraints adds none.
		''' </summary>
		Protected Function InsertConstraintRows(Of ConT As Constraint)(ByVal cons As IEnumerable(Of ConT), _
								ByVal extractor As IResponseSetExtractor, ByVal firstRow As Integer, _
								ByRef currRow As Integer, ByVal nodeLevel As Integer) As Integer
			Dim selCons As List(Of ConT) = cons.Where(Function(con) con.IsSelected).ToList()
			If selCons.Count = 0 Then
				Return 0
			End If

			Grid.Rows.InsertRange(currRow, selCons.Count)
			For Each con As ConT In selCons
				Dim conRow As Row = Grid.Rows(currRow)
				conRow.IsNode = True
				conRow.Node.Level = nodeLevel
				Dim responseProxy As New ResponseProgressChartProxy(con.StringID, myViewMgr, con, extractor, False)
				Grid(currRow, DATA_COL) = responseProxy
				' The row passed to the proxy is an offset from firstRow.
				AddProxyToRow(responseProxy, currRow - firstRow)
				Grid.SetCellCheck(currRow, DATA_COL, CheckEnum.Unchecked)
				currRow += 1
			Next con
			Return selCons.Count
		End Function

	End Class

End Class
