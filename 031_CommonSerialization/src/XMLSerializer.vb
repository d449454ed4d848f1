' Loads a file into an XmlDocument and saves an XmlDocument back to `Filename`, logging any
' failure instead of throwing. `ReadXML` and `WriteXML` do the mapping between Archive and XML. By
' default they only return a log, so the archive stays empty unless a subclass overrides them.
Imports Common.Logging
Imports Common.Util
Imports System.Xml

Public Class XMLSerializer
    Inherits BasicSerializerImpl

    Public Sub New()
        Me.New(String.Empty, GetType(XmlDocument))
    End Sub

    Public Sub New(ByVal fileName As String)
        Me.New(fileName, GetType(XmlDocument))
    End Sub

    Public Sub New(ByVal fileName As String, ByVal nativeType As Type)
        MyBase.New(fileName, nativeType)
    End Sub

    ''' <summary>
    ''' Any read or parse failure is logged, and Nothing is returned as the native object.
    ''' </summary>
    Protected Overrides Function ExtractNativeRepresentation(ByVal typeTag As Object, Optional ByVal errLog As Log = Nothing) As Pair(Of Object, Log)
        Try
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Dim t As New XmlDocument()
            ' With no resolver, loading does not fetch external DTDs or entities.
            t.XmlResolver = Nothing
            t.Load(Filename)
            Return Common.Util.UtilFuncs.MakePair(Of Object, Log)(t, errLog)
        Catch s As Exception
            errLog.AddEntry(LogCategories.Error, "The following error was received when trying to read file """ & Filename & """ as an XML file: """ & s.Message & """.", Nothing)
            Return Common.Util.UtilFuncs.MakePair(Of Object, Log)(Nothing, errLog)
        End Try
    End Function

    ''' <summary>
    ''' `native` must be an XmlDocument, since DirectCast throws for any other type. The archive is
    ''' stamped with `appVer`.
    ''' </summary>
    Public Overrides Function ConvertToArchive(ByVal typeTag As Object, ByVal native As Object, ByVal appVer As Version, Optional ByVal errLog As Log = Nothing) As Pair(Of Archive, Log)
        Dim o As New Archive(appVer)
        errLog = ReadXML(DirectCast(native, XmlDocument), o, errLog)
        Return Common.Util.UtilFuncs.MakePair(Of Archive, Log)(o, errLog)
    End Function

    Protected Overrides Function CreateNativeRepresentation(ByVal typeTag As Object, ByVal ar As Archive, Optional ByVal errLog As Log = Nothing) As Pair(Of Object, Log)
        Dim o As New XmlDocument()
        errLog = WriteXML(ar, o, errLog)
        Return Common.Util.UtilFuncs.MakePair(Of Object, Log)(o, errLog)
    End Function

    Protected Overrides Function Serialize(ByVal typeTag As Object, ByVal native As Object, Optional ByVal errLog As Log = Nothing) As Log
        Try
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            ' Saving overwrites or creates the file at `Filename`. A failure is recorded in the
            ' log, and the log is still returned.
            DirectCast(native, XmlDocument).Save(Filename)
            Return errLog
        Catch s As Exception
            errLog.AddEntry(LogCategories.Error, "The following error was received when trying to save file """ & Filename & """ as an XML file: """ & s.Message & """.  No file was saved", Nothing)
            Return errLog
        End Try
    End Function

    ''' <summary>
    ''' Default hook that writes nothing and guarantees a non-null log. Overrides fill `into` from
    ''' the archive.
    ''' </summary>
    Protected Overridable Function WriteXML(ByVal from As Archive, ByVal into As XmlDocument, Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Default hook that reads nothing and guarantees a non-null log. Overrides populate the
    ''' archive from the document.
    ''' </summary>
    Protected Overridable Function ReadXML(ByVal xmlDoc As XmlDocument, ByVal into As Archive, Optional ByVal errLog As Log = Nothing) As Log
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function
End Class
