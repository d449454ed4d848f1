Imports Common.Exceptions
Imports Common.Properties
Imports Common.Reflection
Imports Common.Progress
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Base Class Implementation of the <see cref="ISerializer"/> Interface
''' </summary>
''' <remarks>
''' Users should define derived classes and override <see cref="ExtractNativeRepresentation"/>, 
''' <see cref="CreateNativeRepresentation"/>, <see cref="Serialize"/> and <see cref="ConvertToArchive"/>.
''' </remarks>
Public MustInherit Class BasicSerializerImpl
    Inherits BasicProgressMonitorable
    Implements ISerializer

    Public Const DESERIALIZE_PCT As Integer = 60
    Public Const SERIALIZE_PCT As Integer = 60
    Public Const LOAD_AMMEND_PCT As Integer = 5
    Public Const SAVE_AMMEND_PCT As Integer = 5
    Public Const HYDRATE_PCT As Integer = 35
    Public Const DEHYDRATE_PCT As Integer = 35

    Private _fileName As String
    Private _nativeType As Type
    Private _makeBackups As Boolean = True


    ''' <summary>
    ''' Derived classes must override this function to extract a native data representation from the node containing this
    ''' classes data.
    ''' </summary>
    ''' <param name="typeTag">Receives the value of the class' type tag.</param>
    ''' <param name="errLog">Receives a log for any errors that occurred.</param>
    ''' <returns>The native representation of data, or <see langword="Nothing"/> if a error occurred.</returns>
    Protected MustOverride Function ExtractNativeRepresentation(typeTag As Object, Optional errLog As Log = Nothing) As Pair(Of Object, Log)

    ''' <summary>
    ''' Derived classes must override this function to convert an archive to a native representation of data.
    ''' </summary>
    ''' <param name="typeTag">Receives the value of the class' type tag</param>
    ''' <param name="ar">Receives the archive that will store the native representation for later <see cref="Serialize">serialization</see></param>
    ''' <param name="errLog">Receives a log for any errors that occurred.</param>
    ''' <returns>The native representation of data, or <see langword="Nothing"/> if a error occurred.</returns>
    Protected MustOverride Function CreateNativeRepresentation(typeTag As Object, ar As Archive, Optional errLog As Log = Nothing) As Pair(Of Object, Log)

    ''' <summary>
    ''' Serializes the native representation to a file.
    ''' </summary>
    ''' <param name="errLog">Receives a log for any errors that occurred.</param>
    ''' <remarks>The operation that's executed to storeserialize the native representation here varies per native type, so every
    ''' derived class should override this method, presumably by casting the native type to the correct object type and
    ''' using the <see cref="ArchiveExtensions"/> class methods to fill the archive.</remarks>
    Protected MustOverride Function Serialize(typeTag As Object, ByVal native As Object, Optional errLog As Log = Nothing) As Log


    Public MustOverride Function ConvertToArchive(typeTag As Object, ByVal native As Object, appVer As Version, Optional errLog As Log = Nothing) As Pair(Of Archive, Log) Implements ISerializer.ConvertToArchive

    Public Overridable Function Load(typeTag As Object, into As ISerializable, Optional errLog As Log = Nothing) As Log Implements ISerializer.Load
        ValidateLog(errLog)
        SetMin(0, True)
        SetMax(100, True)
        SetCurrent(0, "Extracting Native Data Representation")
        Dim native = ExtractNativeRepresentation(typeTag, errLog).First
        If errLog.HasErrors Then Return errLog

        'Verify the native type, if possible
        If native IsNot Nothing AndAlso _nativeType IsNot Nothing AndAlso Not IsA(native, NativeType) Then
            errLog.AddEntry(LogCategories.Warning,
                            "The native representation of serialized data was found to be stored as an object of type " & native.GetType.Name &
                            ".  An object of type " & _nativeType.Name & " or derived was expected.  The deserialization process will continue.")
        End If
        If errLog.HasErrors Then Return errLog

        SetCurrent(DESERIALIZE_PCT, "Extracting Current File Version")
        Dim fileVersion As Version = DetermineFileVersion(typeTag, native, errLog)
        If errLog.HasErrors Then Return errLog

        SetCurrent(DESERIALIZE_PCT, "Converting to Archive")
        Dim ar = ConvertToArchive(typeTag, native, fileVersion, errLog)
        If errLog.HasErrors Then Return errLog

        SetCurrent(65, "Hydrating Object Model")
        HydrateObjectModel(typeTag, Filename, ar.First, into, fileVersion, _makeBackups, errLog)

        SetCurrent(100, "Done")
        Return errLog
    End Function

    Public Overridable Function Save(typeTag As Object, from As ISerializable, Optional asAppVersion As Version = Nothing) As Log Implements ISerializer.Save
        SetMin(0, True)
        SetMax(100, True)
        SetCurrent(0, "Dehydrating Object Model")
        Dim dehydratedModel = DehydrateObjectModel(typeTag, from, asAppVersion)
        If dehydratedModel.Second.HasErrors Then Return dehydratedModel.Second

        SetCurrent(DEHYDRATE_PCT, "Creating Native Data Representation")
        Dim native = CreateNativeRepresentation(typeTag, dehydratedModel.First, dehydratedModel.Second).First
        If dehydratedModel.Second.HasErrors Then Return dehydratedModel.Second

        SetCurrent(DEHYDRATE_PCT + SAVE_AMMEND_PCT, "Serializing Native Representation")
        Serialize(typeTag, native, dehydratedModel.Second)

        SetCurrent(100, "Done")
        Return dehydratedModel.Second
    End Function

    ''' <summary>
    ''' Override this method to determine the version of the file to be read.  In the default implementation, the version
    ''' of the current application is returned.
    ''' </summary>
    ''' <param name="typeTag">Receives the <paramref name="native"/> object's type tag.</param>
    ''' <param name="native">Receives the native object representation for reading.</param>
    ''' <param name="errLog">Receives a log to report errors to.</param>
    ''' <returns>The version of the native representation.</returns>
    Protected Overridable Function DetermineFileVersion(typeTag As Object, ByVal native As Object, Optional errLog As Log = Nothing) As Version
        Return My.Application.Info.Version
    End Function

    ''' <summary>
    ''' Casts a native object to the expected type for inherited classes.
    ''' </summary>
    ''' <typeparam name="NativeT">The type that <paramref name="nativeObj"/> is expected to be.</typeparam>
    ''' <param name="nativeObj">The native object to be cast.</param>
    ''' <returns><paramref name="nativeObj"/> cast to the given Type.</returns>
    Protected Function Native(Of NativeT)(nativeObj As Object) As NativeT
        Return DirectCast(nativeObj, NativeT)
    End Function

    ''' <summary>
    ''' Derived classes must call this constructor.
    ''' </summary>
    ''' <param name="fileName">Value for <see cref="Filename"/> property.</param>
    ''' <param name="nativeType">The value of the <see cref="NativeType"/> property</param>
    Public Sub New(Optional fileName As String = "", Optional nativeType As Type = Nothing)
        Me._fileName = fileName
        Me.NativeType = nativeType
    End Sub

#Region "ISerializer Implementation"

    Public Property MakeBackups As Boolean Implements ISerializer.MakeBackups
        Get
            Return _makeBackups
        End Get
        Set(value As Boolean)
            _makeBackups = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the expected native type, storing it locally and substituting <see cref="Object"/> for <see langword="Nothing"/>.
    ''' </summary>
    Public Property NativeType As Type
        Get
            Return _nativeType
        End Get
        Set(value As Type)
            _nativeType = If(value, GetType(Object))
        End Set
    End Property

    Public Overridable Property Filename As String Implements ISerializer.Filename
        Get
            Return _fileName
        End Get
        Set(value As String)
            _fileName = value
        End Set
    End Property

#End Region

End Class
