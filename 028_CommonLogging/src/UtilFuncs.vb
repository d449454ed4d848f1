''' <summary>
''' Contains functions regarding Logging.
''' </summary>
Public NotInheritable Class UtilFuncs

    Public Shared Function MakeErrorLog(ByVal msg As String) As Log
        Return New Log(LogCategories.Error, msg)
    End Function

#Region " GUI Methods "

    Public Shared Function HTMLTabularLogData(ByVal fromLog As Log, _
                                              Optional ByVal showTags As Boolean = False, _
                                              Optional ByVal showCats As Boolean = True, _
                                              Optional ByVal maxEntries As Integer = 8, _
                                              Optional ByVal htmlIfyMsg As Boolean = True) As String
        ' A maxEntries below 1 is rejected, and a log with no entries returns an empty string
        ' rather than an empty table.
        If maxEntries < 1 Then Throw New ArgumentException("The maximum entries allowed when tabulating a log must be at least 1.")
        Dim count As Int32 = fromLog.Count
        If count = 0 Then Return String.Empty
        ' When exactly one entry would be hidden, it is shown instead: a count of 9 with
        ' maxEntries 8 renders all 9 rows and no trailing "more" row.
        If count = maxEntries + 1 Then maxEntries += 1 'no point in reporting "1 more" if it can be displayed.

        Dim sb As New System.Text.StringBuilder("<table border=""", 1000)
        ' A single entry gets a borderless table; two or more entries get a border of 2.
        sb.Append(If(count < 2, 0, 2))
        sb.AppendLine("""" & " cellpadding=""3"">")

        Dim ndx As Integer = 0
        ' Computed after maxEntries may have been raised, so a count of 12 with 8 gives 4, and a
        ' count of 9 with 8 gives 0.
        Dim numMore As Integer = Math.Max(0, count - maxEntries)
        For Each le As LogEntry In fromLog
            Dim msg As String = If(htmlIfyMsg, Util.UtilFuncs.HTMLify(le.Message, True), le.Message)
            ' The first cell points to an image resource named after the category.
            sb.Append("<tr><td><img src='res://").Append(le.Category.ToString).Append("'></td><td>")
            ' The tag and category columns are optional, so the column count depends on these
            ' flags. A null tag still emits its empty cell, which keeps the columns aligned.
            If showTags Then
                If Not le.Tag Is Nothing Then
                    sb.Append(le.Tag.ToString)
                End If
                sb.Append("</td><td>")
            End If
            If showCats Then
                sb.Append(le.Category.ToString).Append("</td><td>")
            End If
            sb.Append(msg).AppendLine("</td></tr>")
            ndx += 1
            ' Stops after maxEntries rows; the rest are summarised by the "more" row.
            If ndx >= maxEntries Then Exit For
        Next
        If numMore > 0 Then
            ' Two empty leading cells place the count in the third column, whichever optional
            ' columns are shown.
            sb.Append("<tr><td></td><td></td><td>").Append(numMore).Append(" more...").AppendLine("</td></tr>")
        End If

        sb.Append("</table>")
        Return sb.ToString
    End Function

    Public Shared Function HTMLTabularLogData(ByVal fromEntry As LogEntry, _
                                              Optional ByVal showTags As Boolean = False, _
                                              Optional ByVal showCats As Boolean = True, _
                                              Optional ByVal htmlIfyMsg As Boolean = True) As String
        ' Nothing or a null entry yields an empty string. Otherwise the single row follows the
        ' same layout as the Log overload, always with border 0 and no "more" row.
        If fromEntry Is Nothing OrElse fromEntry.IsNull Then Return String.Empty

        Dim sb As New System.Text.StringBuilder("<table border=""", 1000)
        sb.AppendLine("0" & """ cellpadding=""3"">")

        Dim msg As String = If(htmlIfyMsg, Util.UtilFuncs.HTMLify(fromEntry.Message, True), fromEntry.Message)
        sb.Append("<tr><td><img src='res://").Append(fromEntry.Category.ToString).Append("'></td><td>")
        If showTags Then
            If Not fromEntry.Tag Is Nothing Then
                sb.Append(fromEntry.Tag.ToString)
            End If
            sb.Append("</td><td>")
        End If
        If showCats Then
            sb.Append(fromEntry.Category.ToString).Append("</td><td>")
        End If
        sb.Append(msg).AppendLine("</td></tr></table>")
        Return sb.ToString
    End Function

#End Region

#Region " Methods "

    ''' <summary>
    ''' A Nothing in the caller's variable is replaced by a new Log, so afterwards the caller's
    ''' variable and the return value refer to the same instance.
    ''' </summary>
    Public Shared Function ValidateLog(ByRef errLog As Log) As Log
        If errLog Is Nothing Then errLog = New Log
        Return errLog
    End Function
    ''' <summary>
    ''' Either creates a Log at the given level or overwrites the default level of the existing log.
    ''' The change applies to that shared instance, so everyone holding it sees the new level.
    ''' </summary>
    Public Shared Function ValidateLog(ByRef errLog As Log, ByVal level As LoggingLevels) As Log
        If errLog Is Nothing Then
            errLog = New Log(level, Nothing)
        Else
            errLog.DefaultLoggingLevel = level
        End If
        Return errLog
    End Function

    Public Shared Function IsNullOrEmpty(ByVal l As Log) As Boolean
        Return Log.IsNullOrEmpty(l)
    End Function

    ''' <summary>
    ''' Creates an Entry Prototype from the given template text and template-Sub-Descriptions.
    ''' If no tmplSubDescs are given, the tmplTxt is a string describing the syntax of each template zone.
    ''' </summary>
    Public Shared Function MakePrototype(ByVal category As LogCategories, ByVal tmplTxt As String, ByVal desc As String, ByVal ParamArray tmplSubDescs() As String) As LogEntryPrototype
        ' Appends a blank line and then one numbered line per sub-description: ("a", "b") adds
        ' "{0} = a" and "{1} = b". With none, desc passes through unchanged, and the bulk template
        ' is set to an empty string.
        If tmplSubDescs.Count > 0 Then
            Dim iVar As Integer = 0
            desc &= ControlChars.NewLine
            For Each sd As String In tmplSubDescs
                desc &= ControlChars.NewLine & "{" & iVar & "} = " & sd
                iVar += 1
            Next
        End If
        Return New LogEntryPrototype(category, tmplTxt, desc, "")
    End Function
    Public Shared Function MakePrototypeWithBulk(ByVal category As LogCategories, _
                                                 ByVal tmplTxt As String, _
                                                 ByVal desc As String, _
                                                 ByVal bulkTmplTxt As String, _
                                                 ByVal ParamArray tmplSubDescs() As String) As LogEntryPrototype
        ' Builds the description the same way as MakePrototype, but forwards bulkTmplTxt instead
        ' of an empty string.
        If tmplSubDescs.Count > 0 Then
            Dim iVar As Integer = 0
            desc &= ControlChars.NewLine
            For Each sd As String In tmplSubDescs
                desc &= ControlChars.NewLine & "{" & iVar & "} = " & sd
                iVar += 1
            Next
        End If
        Return New LogEntryPrototype(category, tmplTxt, desc, bulkTmplTxt)
    End Function

#End Region

    ''' <summary>
    ''' The private constructor prevents instantiation; every member shown is Shared.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
