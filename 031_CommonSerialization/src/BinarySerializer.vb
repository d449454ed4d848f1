Imports ICSharpCode.SharpZipLib.Zip
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Common.Exceptions
Imports Common.Progress
Imports System.Runtime.Serialization
Imports Common.Util
Imports Common.Logging

''' <summary>
''' Implementation of the <see cref="ISerializer"/> interface that serializes an object
''' (typically an <see cref="Archive"/>) to/from a file in Binary Formatted, possibly Compressed
''' form.
''' </summary>
Public Class BinarySerializer
    Inherits BasicSerializerImpl

    Public Const DEFAULT_REPORT_FREQ As Integer = 1000


    Private _compress As Boolean = True
    Private _compLev As Integer = 6
    Private ReadOnly _progRepFreq As Integer = DEFAULT_REPORT_FREQ
    Private _stream As Stream = Nothing
    Private ReadOnly _accessFlags As IO.FileAccess = FileAccess.Read
    Private ReadOnly _shareFlags As IO.FileShare = FileShare.Read


    ''' <summary>
    ''' When <see cref="Compress"/> is <see langword="True"/>, causes the compressed file to look
    ''' for an inner string in the zip file.  <see cref="Save"/> always stores this value.
    ''' 
    ''' </summary>
    ''' <remarks>Normally, if a single file exists in standard ZIP format, there is an inner file
    ''' that has the same name as the zip file minus the final period followed by the extension,
    ''' from the file name.   For eample, myFile.txt.zip is expected to have a zipped file named
    ''' myFile.txt.  When this flag is <see langword="True"/>, and the zipped file is not named as
    ''' such, a warning is generated.  In this case, only the first file is read.  When reading archives
    ''' from a stream, the name of the uncompressed file is expected to be named dk.uncompressed.
    ''' </remarks>
    Public Property WarnOfDifferentInnerFilename As Boolean = True

    ''' <summary>
    ''' Gets or sets the serialization binder to use to read files.  Initialized to a <see cref="RestrictedSerializationBinder"/>,
    ''' which binds only the types that the program's files hold.
    ''' </summary>
    ''' <returns></returns>
    Public Property Binder As SerializationBinder = New RestrictedSerializationBinder

#Region "Properties"


    ''' <summary>
    ''' Gets or Sets a <see cref="Boolean"/> informing the behavior for writing files.  When
    ''' <see langword="True"/>, <see cref="Save"/> will write the output as Binary Formatted,
    ''' compressed stream.  If <see langword="False"/>, the information is written as a binary
    ''' formatted stream.  This does not affect reading files.  This property returns <see langword="True"/>
    ''' by default.
    ''' </summary>
    ''' <returns></returns>
    Public Property Compress() As Boolean
        Get
            Return _compress
        End Get
        Set(value As Boolean)
            _compress = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the compression level.  Although this is not populated by the XML reader,
    ''' it may be set directly by derivces.  Default value is 6.  Ranges from 0-9, with 9 being highest compression.
    ''' </summary>
    ''' <returns></returns>
    Public Property CompressionLevel As Integer
        Get
            Return _compLev
        End Get
        Set(value As Integer)
            _compLev = value
        End Set
    End Property

#End Region

#Region "ISerializer Overrides"

    Protected Overrides Function ExtractNativeRepresentation(typeTag As Object, Optional errLog As Log = Nothing) As Pair(Of Object, Log)
        Dim fromStream As Boolean = (_stream Is Nothing)
        Dim usingFile = Not String.IsNullOrEmpty(Filename)
        Dim readingFrom = If(usingFile, "file " & Filename, "supplied file stream")
        Try
            'Validate the Error Log
            ValidateLog(errLog)
            If _stream Is Nothing Then _stream = New IO.FileStream(Filename, FileMode.Open, _accessFlags, _shareFlags)

            'Create the archive and read in the file.
            Dim ar As New Archive
            Try
                Dim fmt As New BinaryFormatter

                _stream.Position = 0
                If Binder IsNot Nothing Then fmt.Binder = Binder

                If _compress Then
                    Using zs As New ZipInputStream(_stream)
                        zs.IsStreamOwner = False
                        Dim ze = zs.GetNextEntry
                        Dim innerFileName = If(usingFile, Path.GetFileName(Filename) & ".uncompressed", "dk.uncompressed")
                        While ze IsNot Nothing AndAlso Not ze.IsFile
                            ze = zs.GetNextEntry
                        End While
                        If zs.Available < 1 Then
                            errLog.AddEntry(LogCategories.Error, "The " & readingFrom & " does not contain valid contents.  There are no entries in the compressed stream.")
                            Exit Try
                        ElseIf ze Is Nothing Then
                            errLog.AddEntry(LogCategories.Error, "The " & readingFrom & " does not contain valid contents.  There are no file entries in the compressed stream.")
                            Exit Try
                        Else
                            If WarnOfDifferentInnerFilename Then
                                If usingFile AndAlso ze.Name <> innerFileName Then
                                    errLog.AddEntry(LogCategories.Warning, "The " & readingFrom & " contains an entry named """ & ze.Name & _
                                                                              """. The expected name is " & innerFileName & _
                                                                              ".  This could indicate that the file has been tampered with or renamed." & _
                                                                              "  An attempt will be made to read the file anyway.")
                                End If
                            End If

                            'At this point, we've verified that the zip stream contains an uncompressed file, and have opened it.  Read the
                            'opened, unzipped stream wrapped in a progress stream.
                            Dim psub As New ProgressZipStream(zs, ze.CompressedSize, _progRepFreq)
                            BindSubMonitorable(psub, DESERIALIZE_PCT, True)
                            ar.ReadFormatted(fmt, psub)
                        End If
                    End Using
                Else
                    Dim psub As New ProgressStream(_stream, _progRepFreq)
                    BindSubMonitorable(psub, DESERIALIZE_PCT, True)
                    ar.ReadFormatted(fmt, psub)
                End If

            Finally
                If fromStream Then
                    _stream.Close()
                    _stream = Nothing
                End If
            End Try

            Return New Pair(Of Object, Log)(ar, errLog)

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error, "The following error was received when trying to read " & readingFrom & " as a binary file: " & """" & _
                            Common.Exceptions.UtilFuncs.ExtractFullMessage(ex) & """.")
            Return New Pair(Of Object, Log)(Nothing, errLog)
        Finally
            'Invoke garbage collection every time we end.
            System.GC.Collect()
        End Try
    End Function

    Protected Overrides Function DetermineFileVersion(typeTag As Object, native As Object, Optional errLog As Log = Nothing) As Version
        Return DirectCast(native, Archive).Version
    End Function

    Public Overrides Function ConvertToArchive(typeTag As Object, native As Object, appVer As Version, Optional errLog As Log = Nothing) As Pair(Of Archive, Log)
        Return MakePair(DirectCast(native, Archive), ValidateLog(errLog))  'Since Archive is the native representation for BinaryFiles, just return it.
    End Function

    Protected Overrides Function CreateNativeRepresentation(typeTag As Object, ar As Archive, Optional errLog As Log = Nothing) As Pair(Of Object, Log)
        Return New Pair(Of Object, Log)(ar, ValidateLog(errLog))  'Archive is the native representation, so just return it.
    End Function

    Protected Overrides Function Serialize(typeTag As Object, native As Object, Optional errLog As Log = Nothing) As Log
        '--BEGIN serialization process.
        Try
            'Validate the Error Log
            ValidateLog(errLog)

            'Get the archive
            Dim ar = DirectCast(native, Archive)

            'Get the binary formatter
            Dim fmt As New BinaryFormatter

            'Write it out to a file (or the supplied stream), possibly using zip.
            Dim ownsStrm As Boolean = (_stream Is Nothing)
            Dim fileStrm As Stream = If(ownsStrm, New FileStream(Filename, FileMode.Create), _stream)
            Dim strmToUse As Stream = fileStrm
            Dim zos As ZipOutputStream = Nothing
            Try
                If _compress Then
                    'Then, create a zipped stream and wrap the file in it.
                    zos = New ZipOutputStream(fileStrm)
                    zos.IsStreamOwner = ownsStrm
                    zos.SetLevel(_compLev)
                    Dim innerFileName = If(ownsStrm, Path.GetFileName(Filename) & ".uncompressed", "dk.uncompressed")
                    Dim entry As New ZipEntry(innerFileName)
                    entry.DateTime = Date.Now
                    zos.PutNextEntry(entry)
                    strmToUse = zos
                End If

                'Write out the archive
                ar.WriteFormatted(fmt, strmToUse)


                'Close any zip entry and output
                If _compress Then
                    zos.CloseEntry()
                    zos.Flush()
                End If

                'Close the file
                fileStrm.Flush()
            Finally
                If zos IsNot Nothing Then
                    zos.Close()
                End If
                If ownsStrm Then fileStrm.Close()
            End Try

            'Done.
            Return errLog

        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error, "The following error was received when trying to save file """ & Filename & _
                                          """ as a binary file: """ & ex.Message & """.  No file was saved")
            Return errLog
        Finally
            'Invoke garbage collection every time we exit.
            System.GC.Collect()
        End Try
        '--END serialization process
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class with no file name and default settings.
    ''' </summary>
    ''' <remarks>Calls the constructor with compression on, nativeType set to <see cref="Archive"/> and
    ''' reportFreq set to <see cref="DEFAULT_REPORT_FREQ"/>.</remarks>
    Public Sub New()
        Me.New(String.Empty, True, GetType(Archive), DEFAULT_REPORT_FREQ)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class with the given accessFlags and reportFrequency.
    ''' </summary>
    ''' <param name="fileName">Sets the value of <see cref="Filename"/></param>
    ''' <param name="accessFlags">Sets the value of FileAccess used while opening the file stream.</param>
    ''' <param name="shareFlags">Sets the value of FileShare used while opening the file stream.</param>
    ''' <remarks>Calls the constructor with nativeType set to <see cref="Archive"/></remarks>
    Public Sub New(fileName As String, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, True, GetType(Archive), accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> specifiying only the Stream to use.
    ''' </summary>
    ''' <param name="strm">Sets the Filename of the stream to work from</param>
    ''' <remarks>Calls the constructor with reportFreq set to <see cref="DEFAULT_REPORT_FREQ"/> and
    ''' <paramref name="compress"/> set to <see langword="True"/>.  Uses nativeType set to <see cref="Archive"/>. </remarks>
    Public Sub New(strm As IO.Stream)
        Me.New(strm, True, GetType(Archive))
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> specifiying only the filename and nativeType.
    ''' </summary>
    ''' <param name="fileName">Sets the value of <see cref="Filename"/></param>
    ''' <param name="nativeType">Value used for <see cref="NativeType"/></param>
    ''' <param name="accessFlags">Sets the value of FileAccess used while opening the file stream.</param>
    ''' <param name="shareFlags">Sets the value of FileShare used while opening the file stream.</param>
    ''' <remarks>Calls the constructor with reportFreq set to <see cref="DEFAULT_REPORT_FREQ"/> and
    ''' <paramref name="compress"/> set to <see langword="True"/></remarks>
    Public Sub New(fileName As String, nativeType As Type, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, True, nativeType, accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> specifiying only the stream and nativeType.
    ''' </summary>
    ''' <param name="strm">Sets the stream to pass to the binary formatter</param>
    ''' <param name="nativeType">Value used for <see cref="NativeType"/></param>
    ''' <remarks>Calls the constructor with reportFreq set to <see cref="DEFAULT_REPORT_FREQ"/> and
    ''' <paramref name="compress"/> set to <see langword="True"/></remarks>
    Public Sub New(strm As IO.Stream, nativeType As Type)
        Me.New(strm, True, nativeType)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> specifiying only the Stream to use.
    ''' </summary>
    ''' <param name="fileName">Sets the Filename of the stream to work from</param>
    ''' <param name="reportFreq">Set the frequency (in number of bytes) between each update to monitors</param>
    ''' <remarks>Calls the constructor with <paramref name="compress"/> set to <see langword="True"/>.</remarks>
    Public Sub New(fileName As String, reportFreq As Integer, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, True, reportFreq, accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> based on a stream and integer value.
    ''' </summary>
    ''' <param name="strm">Stream to read native representation from</param>
    ''' <param name="reportFreq">Passed to the progress monitoring file stream.</param>
    ''' <remarks>Calls the constructor with <paramref name="compress"/> set to <see langword="true"/></remarks>
    Public Sub New(strm As Stream, reportFreq As Integer)
        Me.New(strm, True, reportFreq)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the Filename and
    ''' compression requirement.
    ''' </summary>
    ''' <param name="fileName">Sets the Filename of the stream to work from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <remarks>Calls the constructor with reprtFreq set to <see cref="DEFAULT_REPORT_FREQ"/>.
    ''' Uses <see cref="Archive"/> as the <see cref="NativeType"/>.</remarks>
    Public Sub New(fileName As String, compress As Boolean, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, compress, GetType(Archive), accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class based on a stream and and specifying whether to compress output.
    ''' </summary>
    ''' <param name="strm">Stream to read information to/from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <remarks>Calls the constructor with reprtFreq set to <see cref="DEFAULT_REPORT_FREQ"/>.</remarks>
    Public Sub New(strm As Stream, compress As Boolean)
        Me.New(strm, compress, GetType(Archive))
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the Filename and
    ''' compression requirement.
    ''' </summary>
    ''' <param name="fileName">Sets the Filename of the stream to work from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="reportFreq">The progress reporting frequency (in number of bytes</param>
    Public Sub New(fileName As String, compress As Boolean, reportFreq As Integer, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, compress, GetType(Archive), reportFreq, accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class based on a stream and and specifying whether to compress output.
    ''' </summary>
    ''' <param name="strm">Stream to read information to/from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="reportFreq">The progress reporting frequency (in number of bytes</param>
    Public Sub New(strm As Stream, compress As Boolean, reportFreq As Integer)
        Me.New(strm, compress, GetType(Archive), reportFreq)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the
    ''' compression requirement.
    ''' </summary>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <remarks>Calls the constructor with an empty file name and <paramref name="reportFreq"/> set to
    ''' <see cref="DEFAULT_REPORT_FREQ"/>.  Uses nativeType set to <see cref="Archive"/></remarks>
    Public Sub New(compress As Boolean)
        Me.New(String.Empty, compress, GetType(Archive))
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the
    ''' compression requirement and native type.
    ''' </summary>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="nativeType">Value used for <see cref="NativeType"/></param>
    ''' <remarks>Calls the constructor with an empty file name and <paramref name="reportFreq"/> set to
    ''' <see cref="DEFAULT_REPORT_FREQ"/>.</remarks>
    Public Sub New(compress As Boolean, nativeType As Type)
        Me.New(String.Empty, compress, nativeType)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the Filename and
    ''' compression requirement.
    ''' </summary>
    ''' <param name="fileName">Sets the Filename of the stream to work from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="nativeType">The value to set <see cref="BasicSerializerImpl.NativeType">NativeType</see> to.</param>
    ''' <remarks>Calls the constructor with reprtFreq set to <see cref="DEFAULT_REPORT_FREQ"/>.</remarks>    
    Public Sub New(fileName As String, compress As Boolean, nativeType As Type, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        Me.New(fileName, compress, nativeType, DEFAULT_REPORT_FREQ, accessFlags, shareFlags)
    End Sub

    ''' <summary>
    ''' Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class based on a stream and and specifying whether to compress output.
    ''' </summary>
    ''' <param name="strm">Stream to read information to/from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="nativeType">The value to set <see cref="BasicSerializerImpl.NativeType">NativeType</see> to.</param>
    Public Sub New(strm As Stream, compress As Boolean, nativeType As Type)
        Me.New(strm, compress, nativeType, DEFAULT_REPORT_FREQ)
    End Sub

    ''' <summary>
    ''' Primary Constructor: Creates a new instance of the <see cref="BinarySerializer"/> class  specifying the Filename and
    ''' compression requirement.
    ''' </summary>
    ''' <param name="fileName">Sets the Filename of the stream to work from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="nativeType">The value to set <see cref="BasicSerializerImpl.NativeType"/> to.</param>
    ''' <param name="reportFreq">The progress reporting frequency (in number of bytes</param>
    Public Sub New(fileName As String, compress As Boolean, nativeType As Type, reportFreq As Integer, Optional accessFlags As IO.FileAccess = FileAccess.Read, Optional shareFlags As IO.FileShare = FileShare.Read)
        MyBase.New(fileName, nativeType)
        Me._compress = compress
        Me._progRepFreq = reportFreq
        Me._accessFlags = accessFlags
        Me._shareFlags = shareFlags
    End Sub

    ''' <summary>
    ''' Primary Constructor: Creates a new instance of the <see cref="BinarySerializer"/> based on a stream.
    ''' </summary>
    ''' <param name="strm">Stream to read native representation from</param>
    ''' <param name="compress">Sets the value of <see cref="Compress"/></param>
    ''' <param name="nativeType">The value to set <see cref="BasicSerializerImpl.NativeType"/> to.</param>
    ''' <param name="reportFreq">The progress reporting frequency (in number of bytes).</param>
    Public Sub New(strm As Stream, compress As Boolean, nativeType As Type, reportFreq As Integer)
        MyBase.New(String.Empty, nativeType)
        Me._compress = compress
        Me._progRepFreq = reportFreq
        Me._stream = strm
    End Sub


#End Region

    Private Class ProgressZipStream
        Inherits Common.Progress.ProgressStream

        Public Sub New(ByVal toWrap As IO.Stream, ByVal compressedSize As Long, Optional ByVal freqMSecs As Integer = 0)
            MyBase.New(toWrap, freqMSecs)
            Me._compSize = compressedSize
        End Sub

        Private _compSize As Long = 0

        Public Overrides ReadOnly Property Progress() As Double
            Get
                Return Math.Max(MyBase.WrappedStream.Position / _compSize * 100, 0)
            End Get
        End Property

    End Class


End Class
