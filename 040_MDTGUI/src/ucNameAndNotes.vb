Option Strict Off

Imports System.Text.RegularExpressions

Imports Common
Imports Common.GUI.Util

Imports Common.Logging
Imports Common.Logging.GUI

Public Class ucNameAndNotes
    Inherits MDTUserControl

    ''' <summary>
    ''' LastResponse is read straight after Show to get the user's answer.
    ''' </summary>
    Protected Shared ReadOnly MMStripToTable As New LogMessageManager( _
        PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, _
        String.Empty, String.Empty, -1, True, False, "Strip Drop to Table Only?")
    Protected Shared ReadOnly MMCombineTables As New LogMessageManager( _
        PROTO_PROVIDER, GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, _
        String.Empty, String.Empty, -1, True, False, "Merge All Tables?")

#Region "Inputs"
#Region "Controls"

    Public Property InputName() As String
        Get
            Return txtName.Text
        End Get
        Set(ByVal value As String)
            txtName.Text = value
        End Set
    End Property

    Public Property InputNotes() As String
        Get
            Return txtNotes.Text
        End Get
        Set(ByVal value As String)
            txtNotes.Text = value
        End Set
    End Property

#End Region

#End Region

#Region "Initialization"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        txtName.Focus()
        txtName.SelectAll()
    End Sub

#End Region

#Region "Drag/Drop"

    Private Sub txtNotes_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtNotes.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then ' File
            Dim pathArr() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
            For Each path As String In pathArr
                ' Paths that are missing or are directories are skipped. File contents are
                ' appended with no separator.
                If System.IO.File.Exists(path) Then
                    Using reader As New System.IO.StreamReader(path)
                        txtNotes.Text &= reader.ReadToEnd
                    End Using
                End If
            Next

        ElseIf e.Data.GetDataPresent(DataFormats.Html) Then ' HTML
            ' Holding Shift when dropping turns every cell of the table into a header.
            Dim hasShft As Boolean = ModifierKeys.HasFlag(Keys.Shift)
            Dim htmlStr As String = CType(e.Data.GetData(DataFormats.Html), String)
            DropHTML(htmlStr, hasShft)
        End If
    End Sub

    Private Sub txtNotes_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles txtNotes.DragOver
        Dim hasCtrl As Boolean = ModifierKeys.HasFlag(Keys.Control)
        ' Ctrl only changes the cursor effect. The drop handler appends the data either way.
        e.Effect = If(e.Data.GetDataPresent(DataFormats.FileDrop) OrElse e.Data.GetDataPresent(DataFormats.Html), _
                        If(hasCtrl, DragDropEffects.Copy, DragDropEffects.Move), _
                        DragDropEffects.None)
    End Sub

    Private Sub DropHTML(ByVal htmlStr As String, ByVal hasShft As Boolean)
        Dim tblStrt As Integer = htmlStr.IndexOf("<table")
        Dim tblEnd As Integer = htmlStr.IndexOf("</table>")

        If tblStrt <> -1 Then
            MMStripToTable.Show(New Log(LogCategories.Information, "An HTML table was found in the dropped data.  Would you like to strip it down to only the first table found?"))
            If MMStripToTable.LastResponse = GraphicalMessageManager.OperationResult.Yes AndAlso tblEnd >= tblStrt Then
                ' The length adds the closing tag. Example: start 10 and "</table>" at 50 gives 48
                ' characters, ending just after the closing tag.
                htmlStr = htmlStr.Substring(tblStrt, tblEnd - tblStrt + Len("</table>"))
            End If

            ' Remove the unnecessary table query formatting.
            htmlStr = StripFormatting(htmlStr)
            htmlStr = htmlStr.Replace("<col>", String.Empty)
            ' Only bare "<td>" matches, which is why attributes are stripped first.
            htmlStr = CenterAlignTableData(htmlStr)   ' [<td>] --> [<td align=center>]

            ' This has to run before BoldenTableHeaders so that cells turned into headers are
            ' bolded too.
            If hasShft Then htmlStr = htmlStr.Replace("<td", "<th").Replace("</td", "</th")
            htmlStr = BoldenTableHeaders(htmlStr)   ' [<th>text</th>] --> [<th><b>text</b></th>]
        End If

        ' Only a bare "<table>" gets the border.
        htmlStr = htmlStr.Replace("<table>", "<table border=1 bordercolor=""gray"">")

        htmlStr = StripContentNewlines(htmlStr)
        htmlStr = StripExcessNewlines(htmlStr)

        txtNotes.Text &= htmlStr

        ' Now try to look for multiple tables.
        Dim notesStr As String = txtNotes.Text
        Dim t1Index As Integer = notesStr.IndexOf("<table")
        If t1Index >= 0 Then
            ' Searching from past the first "<table" keeps it from being found again.
            Dim t2Index As Integer = notesStr.IndexOf("<table", t1Index + 8)
            If (t2Index >= 0) AndAlso (t1Index <> t2Index) Then
                MMCombineTables.Show(New Log(LogCategories.Information, "Multiple HTML tables exist in the resulting notes.  Would you like to merge them?"))
                ' On No the dropped text stays appended, with its tables left separate.
                If MMCombineTables.LastResponse = GraphicalMessageManager.OperationResult.No Then Exit Sub
            End If

            ' Each pass cuts from the first "</table" to the first "<tr" of the next table, so
            ' that table's rows join the first. Example:
            ' "<table><tr>A</tr></table><table><tr>B</tr></table>" becomes
            ' "<table><tr>A</tr><tr>B</tr></table>".
            Do While (t2Index >= 0) AndAlso (t1Index <> t2Index)
                Dim closeTblIndex As Integer = notesStr.IndexOf("</table")
                Dim r1Index As Integer = notesStr.IndexOf("<tr", t2Index)
                notesStr = notesStr.Remove(closeTblIndex, r1Index - closeTblIndex)

                ' The cut removes the next table's opening tag, so searching past the first table's
                ' opening tag again finds the one after it.
                t2Index = notesStr.IndexOf("<table", t1Index + 8)
            Loop
            txtNotes.Text = notesStr
        End If
    End Sub

    ''' <summary>Find the nomenclature table column.</summary>
    ''' <param name="htmlStr">A string to process.  Should contain &lt;th&gt; tags.</param>
    ''' <returns><c>Integer</c> column.  The number of header columns if the column does not exist.</returns>
    ''' <remarks>This function assumes the first column found containing the word "NOMENCLATURE" contains the nomenclature.</remarks>
    Private Function FindNomenclatureColumn(ByVal htmlStr As String) As Integer
        Dim header As Integer = 0
        Dim headers As MatchCollection = Regex.Matches(htmlStr, "(\<th(?:.|\n)*?\>)(.*?)(\</th\>)")
        For Each m As Match In headers
            ' The whole match is tested, so the word can appear in the tag's attributes as well as
            ' in its text.
            If m.Groups(0).Value.Contains("NOMENCLATURE") Then Exit For
            header += 1
        Next
        ' If nothing matches this equals the header count, and UncenterNomenclature then skips
        ' every row.
        Return header
    End Function

    ''' <summary>Replaces the alignment of the nomenclature column with left alignment.</summary>
    ''' <param name="htmlStr">A string to process.  Should contain the &lt;tr&gt; tags.</param>
    ''' <returns><c>String</c> changed depending on the condition.</returns>
    Private Function UncenterNomenclature(ByVal htmlStr As String) As String
        Dim nomenCol As Integer = FindNomenclatureColumn(htmlStr)

        Dim rows As MatchCollection = Regex.Matches(htmlStr, "(\<tr(?:.|\n)*?\>)((?:.|\n)*?)(\</tr\>)")
        ' Rows are edited from last to first because "align=left" can differ in length from the
        ' text it replaces, which would shift the positions of every match after it.
        For rwi As Integer = rows.Count - 1 To 0 Step -1
            Dim m As Match = rows(rwi)

            Dim datas As MatchCollection = Regex.Matches(m.Groups(0).Value, "(\<td(?:.|\n)*?\>)")
            ' Rows with too few cells, such as header-only rows, are left alone.
            If nomenCol >= datas.Count Then Continue For

            Dim d As Match = datas(nomenCol)

            Dim align As Match = Regex.Match(d.Groups(0).Value, "align=\w+")
            If align.Success Then
                ' Row index is absolute, the cell index is relative to the row text and the align
                ' index is relative to the cell tag, so their sum is the absolute position.
                Dim index As Integer = m.Index + d.Index + align.Index

                htmlStr = htmlStr.Remove(index, align.Length)
                htmlStr = htmlStr.Insert(index, "align=left")
            End If
        Next

        Return htmlStr
    End Function

    ''' <summary>Centers the table data.</summary>
    ''' <param name="htmlStr">A string to process.  Should contain &lt;td&gt; tags.</param>
    ''' <returns><c>String</c> changed depending on the condition.</returns>
    Private Function CenterAlignTableData(ByVal htmlStr As String) As String
        Return htmlStr.Replace("<td>", "<td align=center>")
    End Function

    ''' <summary>
    ''' Wraps the contents of the &lt;th&gt; table headers in &lt;b&gt; tags so they are in bold.
    ''' </summary>
    ''' <param name="htmlStr">A string to process.</param>
    ''' <returns><c>String</c> with bolded table headers.</returns>
    ''' <remarks>The entire table is corrected.</remarks>
    Private Function BoldenTableHeaders(ByVal htmlStr As String) As String
        Return Regex.Replace(htmlStr, "(\<th(?:.|\n)*?\>)(.*?)(\</th\>)", AddressOf Embolden)
    End Function

    ''' <summary>
    ''' Remove newline from within the contents of the table only.  DO NOT use on full paragraphs.
    ''' </summary>
    ''' <param name="htmlStr"><c>string</c> of HTML to cleanup</param>
    ''' <returns>altered <c>string</c></returns>
    ''' <remarks>This will remove newline from within the contents. For use on <b>table</b> data. <b>DO NOT USE ON PARAGRAPHS</b> as that will remove spacing between paragraph text.</remarks>
    Private Function StripContentNewlines(ByVal htmlStr As String) As String
        Return Regex.Replace(htmlStr, "(\<td(?:.|\n)*?\>)((?:.|\n)*?)(\</td>)", AddressOf StripNewlines)
    End Function
    Private Function StripExcessNewlines(ByVal htmlStr As String) As String
        ' Drops lines that are blank or whitespace only. Example: "a\r\n  \r\nb" becomes "a\r\nb".
        Return Regex.Replace(htmlStr, "^\s*(?:\r?\n+)", String.Empty, RegexOptions.Multiline)
    End Function
    Private Shared Function StripNewlines(ByVal m As Match) As String
        ' Only CR+LF pairs are removed. A lone LF stays.
        Return m.Groups(1).Value & m.Groups(2).Value.Replace(vbCrLf, String.Empty) & m.Groups(3).Value  'Removes newlines from within the cell content.
    End Function

    Private Function StripFormatting(ByVal htmlStr As String) As String
        ' Opening tags lose all attributes. Closing tags never match because "/" is not a word
        ' character.
        Return Regex.Replace(htmlStr, "\<\b(\w+?)\b(?:.|\n)*?\>", AddressOf StripTagFormat)
    End Function
    Private Shared Function Embolden(ByVal m As Match) As String
        Return m.Groups(1).Value & "<b>" & m.Groups(2).Value & "</b>" & m.Groups(3).Value
    End Function
    Private Shared Function StripTagFormat(ByVal m As Match) As String
        Return "<" & m.Groups(1).Value & ">"
    End Function

#End Region


#Region "Instance"

    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
