Imports System.IO
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports Common.Logging

''' <summary>
''' This class defines the <see cref="JsonDocument"/> base serializer.
''' </summary>
Public Class JSONSerializer : Inherits BasicSerializerImpl

#Region " Members "

    ''' <summary>
    ''' The options to use for serializing out the data.
    ''' </summary>
    Public Property SerializerOptions As JsonSerializerOptions

    ''' <summary>
    ''' Options used for writing out nodes.
    ''' </summary>
    Public Property WriterOptions As JsonWriterOptions

#End Region

#Region " Native Implementation "

    ''' <inheritdoc/>
    Protected Overrides Function ExtractNativeRepresentation(typeTag As Object, Optional errLog As Log = Nothing) As Util.Pair(Of Object, Log)
        Try
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Dim doc As JsonDocument = Nothing

            ' JsonDocument.Parse reads the whole stream, so the file can be closed here. The
            ' returned document holds pooled buffers, and whoever receives it owns its disposal.
            Using stream As FileStream = File.OpenRead(Me.Filename)
                doc = JsonDocument.Parse(stream)
            End Using

            Return Util.UtilFuncs.MakePair(Of Object, Log)(doc, errLog)
        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error, $"The following error was received when trying to read file ""{Me.Filename}"" as a JSON file: ""{ex.Message}"".", Nothing)
            Return Util.UtilFuncs.MakePair(Of Object, Log)(Nothing, errLog)
        End Try
    End Function

    ''' <inheritdoc/>
    Public Overrides Function ConvertToArchive(typeTag As Object, native As Object, appVer As Version, Optional errLog As Log = Nothing) As Util.Pair(Of Archive, Log)
        Dim output As Archive = New Archive(appVer)
        ' A native object that is not a JsonDocument throws InvalidCastException. The base
        ' ReadJSON adds nothing, so the archive stays empty unless a subclass overrides ReadJSON.
        errLog = ReadJSON(CType(native, JsonDocument), output, errLog)
        Return Util.UtilFuncs.MakePair(Of Archive, Log)(output, errLog)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function CreateNativeRepresentation(typeTag As Object, ar As Archive, Optional errLog As Log = Nothing) As Util.Pair(Of Object, Log)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The archive itself serves as the native form, and Serialize casts it back.
        Return Util.UtilFuncs.MakePair(Of Object, Log)(ar, errLog)
    End Function

    ''' <inheritdoc/>
    Protected Overrides Function Serialize(typeTag As Object, native As Object, Optional errLog As Log = Nothing) As Log
        Try
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Dim ar As Archive = CType(native, Archive)

            ' File.Create replaces the contents of any existing file at Filename.
            Using stream As FileStream = File.Create(Me.Filename)
                Using writer As New Utf8JsonWriter(stream, Me.WriterOptions)
                    ' WriterOptions controls the writer's layout, while SerializerOptions goes to
                    ' the archive for its values.
                    ar.WriteJSON(writer, Me.SerializerOptions, errLog)
                    ' Flush pushes buffered output into the file stream before the streams close.
                    writer.Flush()
                End Using
            End Using

            Return errLog
        Catch ex As Exception
            ' Write failures are logged, not thrown, so callers must check the log to learn that
            ' nothing was saved.
            errLog.AddEntry(LogCategories.Error, $"The following error was received when trying to save file ""{Me.Filename}"" as a JSON file: ""{ex.Message}"".  No file was saved", Nothing)
            Return errLog
        End Try
    End Function

    ''' <summary>
    ''' Writes out the given <see cref="Archive"/> as JSON format.
    ''' </summary>
    ''' <param name="from">The <see cref="Archive"/> to write out</param>
    ''' <param name="options">The options to use to format the output.</param>
    ''' <param name="errLog">The log to dump errors into.</param>
    ''' <returns>A tuple containing the writer and the log used to write out the document.</returns>
    Protected Overridable Function WriteJSON(from As Archive, options As JsonSerializerOptions, Optional errLog As Log = Nothing) As (Utf8JsonWriter, Log)
        Dim stream As New MemoryStream()
        ' This writer is always indented, independent of WriterOptions. Its MemoryStream is
        ' reachable only through the returned writer.
        Dim writer As New Utf8JsonWriter(stream, New JsonWriterOptions() With {.Indented = True})

        from.WriteJSON(writer, options, errLog)
        Return (writer, Common.Logging.UtilFuncs.ValidateLog(errLog))
    End Function

    ''' <summary>
    ''' Reads a JSON document into the given <see cref="Archive"/>.
    ''' </summary>
    ''' <param name="jsonDoc">The document to load</param>
    ''' <param name="into">The archive to put the information into.</param>
    ''' <param name="errLog">The log to dump errors into.</param>
    ''' <returns></returns>
    Protected Overridable Function ReadJSON(jsonDoc As JsonDocument, into As Archive, Optional errLog As Log = Nothing) As Log
        ' The base implementation reads nothing and only returns the log. Subclasses fill the
        ' archive.
        Return Common.Logging.UtilFuncs.ValidateLog(errLog)
    End Function

#End Region

#Region " Constructors "

    ''' <summary>
    ''' Creates a new basic serializer for a <see cref="JsonDocument"/>.
    ''' </summary>
    Public Sub New()
        MyClass.New(String.Empty, GetType(JsonDocument))
    End Sub

    ''' <summary>
    ''' Creates a new basic serializer for a <see cref="JsonDocument"/>.
    ''' </summary> 
    ''' <param name="fileName"></param>
    ''' <remarks>Native class defaults to <see cref="JsonDocument"/>.</remarks>
    Public Sub New(fileName As String)
        MyClass.New(fileName, GetType(JsonDocument))
    End Sub

    ''' <summary>
    ''' Creates a new basic serializer for a given native object type.
    ''' </summary>
    ''' <param name="fileName">The file name to save to/load from.</param>
    ''' <param name="nativeType">The native object type.</param>
    ''' <remarks>
    ''' Throws an <see cref="InvalidCastException"/> if <paramref name="nativeType"/> does
    ''' not inherit from <see cref="JsonDocument"/>.</remarks>
    Public Sub New(fileName As String, nativeType As Type)
        MyBase.New(fileName, nativeType)
        ' WhenWritingNull leaves out properties whose value is null, rather than writing them as
        ' null.
        SerializerOptions = New JsonSerializerOptions() With {.WriteIndented = True, .DefaultIgnoreCondition = JsonIgnoreCondition.WhenWritingNull}
        WriterOptions = New JsonWriterOptions() With {.Indented = True}
    End Sub

#End Region

End Class
