Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports System.Xml

Namespace Global.Common.XML

    ''' <summary>
    ''' Log categories for the structure of the files read here: a problem in the layout of a model
    ''' file is an error.
    ''' </summary>
    Public NotInheritable Class FileStructure
        Public Const TMO As LogCategories = LogCategories.Error

        Private Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Helpers for reading and writing XML model files: finding child elements and attributes (with a
    ''' log entry, when a log is given, for those missing), adding elements and attributes with values,
    ''' and parsing values with a fallback (and a log entry) when the text is not valid. Values are
    ''' written and read in the invariant culture.
    ''' </summary>
    Public Module UtilFuncs

#Region "Finding"

        ''' <summary>The first child element of <paramref name="under"/> named <paramref name="name"/>, or Nothing.</summary>
        <Extension>
        Public Function FindNode(under As XmlNode, name As String, Optional errLog As Log = Nothing,
                                 Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Object = Nothing) As XmlNode
            If under IsNot Nothing Then
                For Each child As XmlNode In under.ChildNodes
                    If child.NodeType = XmlNodeType.Element AndAlso child.Name = name Then Return child
                Next
            End If
            LogMissing("element", name, under, errLog, ctxt, defVal)
            Return Nothing
        End Function

        ''' <summary>All child elements of <paramref name="under"/> named <paramref name="name"/>, in document order.</summary>
        <Extension>
        Public Function FindNodes(under As XmlNode, name As String, Optional errLog As Log = Nothing,
                                  Optional ctxt As LogCategories = LogCategories.Error) As Common.Collections.List(Of XmlNode)
            Dim found As New Common.Collections.List(Of XmlNode)
            If under IsNot Nothing Then
                For Each child As XmlNode In under.ChildNodes
                    If child.NodeType = XmlNodeType.Element AndAlso child.Name = name Then found.Add(child)
                Next
            End If
            Return found
        End Function

        ''' <summary>The attribute of <paramref name="node"/> named <paramref name="name"/>, or Nothing.</summary>
        ''' <summary>
        ''' The elements reached from <paramref name="under"/> by the element names of <paramref name="path"/> in turn
        ''' (all matches of the last name, under the first match of each earlier one).
        ''' </summary>
        <Extension>
        Public Function FindNodes(under As XmlNode, errLog As Log, ctxt As LogCategories, ParamArray path() As String) As Common.Collections.List(Of XmlNode)
            Dim node As XmlNode = under
            For i As Integer = 0 To path.Length - 2
                node = FindNode(node, path(i), errLog, ctxt)
            Next
            If path.Length = 0 Then Return New Common.Collections.List(Of XmlNode)
            Return FindNodes(node, path(path.Length - 1), errLog, ctxt)
        End Function

        <Extension>
        Public Function FindAttribute(node As XmlNode, name As String, Optional errLog As Log = Nothing,
                                      Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Object = Nothing) As XmlAttribute
            Dim attr As XmlAttribute = If(node?.Attributes Is Nothing, Nothing, node.Attributes(name))
            If attr Is Nothing Then LogMissing("attribute", name, node, errLog, ctxt, defVal)
            Return attr
        End Function

        Private Sub LogMissing(what As String, name As String, under As XmlNode, errLog As Log, ctxt As LogCategories, defVal As Object)
            If errLog Is Nothing Then Return
            Dim where As String = If(under Is Nothing, "a missing node", """" & under.Name & """")
            Dim msg As String = $"No {what} named ""{name}"" was found under {where}."
            If defVal IsNot Nothing Then msg &= $"  The value {Convert.ToString(defVal, CultureInfo.InvariantCulture)} is used instead."
            errLog.AddEntry(ctxt, msg)
        End Sub

#End Region

#Region "Adding"

        ''' <summary>Adds an empty child element named <paramref name="name"/> to <paramref name="under"/> (which may be the document).</summary>
        <Extension>
        Public Function AddElement(under As XmlNode, name As String) As XmlElement
            Dim doc As XmlDocument = If(TryCast(under, XmlDocument), under.OwnerDocument)
            Return DirectCast(under.AppendChild(doc.CreateElement(name)), XmlElement)
        End Function

        ''' <summary>Adds a child element named <paramref name="name"/> holding <paramref name="value"/> as text.</summary>
        <Extension>
        Public Function AddElement(Of T)(under As XmlNode, name As String, value As T) As XmlElement
            Dim elem = AddElement(under, name)
            elem.InnerText = FormatValue(value)
            Return elem
        End Function

        ''' <summary>Sets the attribute <paramref name="name"/> of <paramref name="node"/> to <paramref name="value"/>.</summary>
        <Extension>
        Public Function AddAttribute(Of T)(node As XmlNode, name As String, value As T) As XmlAttribute
            Dim doc As XmlDocument = If(TryCast(node, XmlDocument), node.OwnerDocument)
            Dim attr = doc.CreateAttribute(name)
            attr.Value = FormatValue(value)
            node.Attributes.SetNamedItem(attr)
            Return attr
        End Function

        ''' <summary>Adds a child element holding <paramref name="value"/> written with the date format <paramref name="format"/>.</summary>
        <Extension>
        Public Function AddElement(under As XmlNode, name As String, value As Date, format As String) As XmlElement
            Dim elem = AddElement(under, name)
            elem.InnerText = value.ToString(format, CultureInfo.InvariantCulture)
            Return elem
        End Function

        Private Function FormatValue(Of T)(value As T) As String
            Dim o As Object = value
            If o Is Nothing Then Return String.Empty
            If TypeOf o Is Date Then Return DirectCast(o, Date).ToString("o", CultureInfo.InvariantCulture)
            If TypeOf o Is Double Then Return DirectCast(o, Double).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf o Is Single Then Return DirectCast(o, Single).ToString("R", CultureInfo.InvariantCulture)
            If TypeOf o Is TimeSpan Then Return DirectCast(o, TimeSpan).ToString("c", CultureInfo.InvariantCulture)
            If TypeOf o Is Boolean Then Return If(DirectCast(o, Boolean), "true", "false")
            Return Convert.ToString(o, CultureInfo.InvariantCulture)
        End Function

#End Region

#Region "Parsing"

        Public Function ParseGuid(text As String, desc As String, Optional errLog As Log = Nothing,
                                  Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Guid = Nothing) As Guid
            Dim v As Guid
            If Guid.TryParse(text?.Trim(), v) Then Return v
            Return Failed(text, desc, "an identifier", errLog, ctxt, defVal)
        End Function

        Public Function ParseBoolean(text As String, desc As String, Optional errLog As Log = Nothing,
                                     Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Boolean = False) As Boolean
            Dim t = text?.Trim()
            Dim v As Boolean
            If Boolean.TryParse(t, v) Then Return v
            If t = "1" Then Return True
            If t = "0" Then Return False
            Return Failed(text, desc, "true or false", errLog, ctxt, defVal)
        End Function

        Public Function ParseDouble(text As String, desc As String, Optional errLog As Log = Nothing,
                                    Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Double = 0) As Double
            Dim v As Double
            If Double.TryParse(text?.Trim(), NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture, v) Then Return v
            Return Failed(text, desc, "a number", errLog, ctxt, defVal)
        End Function

        Public Function ParseInteger(text As String, desc As String, Optional errLog As Log = Nothing,
                                     Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Integer = 0) As Integer
            Dim v As Integer
            If Integer.TryParse(text?.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return v
            Return Failed(text, desc, "a whole number", errLog, ctxt, defVal)
        End Function

        Public Function ParseUInteger(text As String, desc As String, Optional errLog As Log = Nothing,
                                      Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As UInteger = 0) As UInteger
            Dim v As UInteger
            If UInteger.TryParse(text?.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, v) Then Return v
            Return Failed(text, desc, "a whole number of zero or more", errLog, ctxt, defVal)
        End Function

        Public Function ParseDate(text As String, desc As String, Optional errLog As Log = Nothing,
                                  Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As Date = Nothing) As Date
            Dim v As Date
            If Date.TryParse(text?.Trim(), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, v) Then Return v
            Return Failed(text, desc, "a date", errLog, ctxt, defVal)
        End Function

        Public Function ParseTimespan(text As String, desc As String, Optional errLog As Log = Nothing,
                                      Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As TimeSpan = Nothing) As TimeSpan
            Dim v As TimeSpan
            If TimeSpan.TryParse(text?.Trim(), CultureInfo.InvariantCulture, v) Then Return v
            Return Failed(text, desc, "a time span", errLog, ctxt, defVal)
        End Function

        ''' <summary>Parses an enumeration value by name (case ignored) or by number.</summary>
        Public Function ParseEnum(Of T As Structure)(text As String, desc As String, Optional errLog As Log = Nothing,
                                                    Optional ctxt As LogCategories = LogCategories.Error, Optional defVal As T = Nothing) As T
            Dim v As T
            If [Enum].TryParse(text?.Trim(), True, v) AndAlso [Enum].IsDefined(GetType(T), v) Then Return v
            Return Failed(text, desc, "one of " & String.Join(", ", [Enum].GetNames(GetType(T))), errLog, ctxt, defVal)
        End Function

        Private Function Failed(Of T)(text As String, desc As String, expected As String, errLog As Log, ctxt As LogCategories, defVal As T) As T
            errLog?.AddEntry(ctxt, $"The {desc} ""{text}"" is not {expected}.  The value {Convert.ToString(defVal, CultureInfo.InvariantCulture)} is used instead.")
            Return defVal
        End Function

#End Region

    End Module

End Namespace
