Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Represents a stored profile for model inputs based on a stored resource.
''' </summary>
''' <remarks></remarks>
Public Class StoredResourceProfile : Inherits SiteEntity

#Region "Log Entry Handling"

    ''' <summary>Collects error output for this class.</summary>
    Private Enum ERRS
        ''' <summary>Indicates an expected file cannot be found.</summary>
        FILE_NOT_FOUND_ERR
        ''' <summary>Indicates an expected file cannot be found.</summary>
        FILE_NOT_FOUND_WARN
    End Enum

    ''' <summary>Manages log entries for this class.</summary>
    Private Shared Shadows ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(StoredResourceProfile), False)

    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.FILE_NOT_FOUND_ERR) = MakePrototype(LogCategories.Error,
                                                                     "File {0} for {1} cannot be found.",
                                                                     "The data file for a stored resource cannot be found.  If this profile was created on a different machine then the indicated data file must be retrieved and put into the proper location on this machine.  Otherwise, if the data file was moved or removed, it must be retrieved for this profile to be usable.",
                                                                     New String() {"The file in which this data resource is stored (which cannot be found).", "The type and name of this stored resource profile."})
        LOGENTMGR.Prototype(ERRS.FILE_NOT_FOUND_WARN) = MakePrototype(LogCategories.Error,
                                                                      "File {0} for {1} cannot be found.",
                                                                      "The data file for a stored resource cannot be found.  If this profile was created on a different machine then the indicated data file must be retrieved and put into the proper location on this machine.  Otherwise, if the data file was moved or removed, it must be retrieved for this profile to be usable.",
                                                                      New String() {"The file in which this data resource is stored (which cannot be found).", "The type and name of this stored resource profile."})
    End Sub

    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)

        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region

#Region "Member Variables and Properties"

    Private Shared ReadOnly FILEPATH_PROP As System.Reflection.PropertyInfo = GetType(StoredResourceProfile).GetProperty(FILE_PATH_TAG, Type.EmptyTypes)

#End Region

#Region "Construction and Initialization"

    ''' <summary>
    ''' Creates a blank Stored Resource Profile for use in deserialization
    ''' </summary>
    ''' <remarks>This constructor should be followed by a call to Initialize.</remarks>
    Public Sub New()
        MyBase.New
        _filePath = Nothing
        DataResource = Nothing
    End Sub

    ''' <summary>
    ''' Creates an empty Stored Resource Profile
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(fPath As String, forSite As Site)
        MyBase.New(forSite, IO.Path.GetFileNameWithoutExtension(fPath))
        _filePath = fPath
        DataResource = Nothing
    End Sub

    Public Sub New(copy As StoredResourceProfile, Optional copyUID As Boolean = False)
        Me.New(copy, copy.Site, copyUID)
    End Sub


    Public Sub New(copy As StoredResourceProfile, forSite As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, forSite, copyUID)
        _filePath = copy._filePath
        DataResource = copy.DataResource
    End Sub

#End Region

#Region "Labeling and Errors"

    ' The name used in serialization as a type tag for these objects.
    Private Const TYPE_NAME As String = "stored resource profile"
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

#End Region

#Region "Clone interface members"

    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        Return New StoredResourceProfile(Me, forSite, copyUID)
    End Function

#End Region

#Region "File Path Property Changes"

    Public Event ChangingFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredResourceProfile, ModifyingValueEventArgs(Of String))
    Public Event AfterChangingFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredResourceProfile, ModifyingValueEventArgs(Of String))
    Public Event ChangedFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredResourceProfile, ModifiedValueWithUndoEventArgs(Of String))
    Public Event ChangeFilePathCanceled As Common.Events.UtilFuncs.EventHandler(Of StoredResourceProfile, ModifyValueCanceledEventArgs(Of String))

#End Region

#Region "File Path Property and Data Resource Access"

    Private Const FILE_PATH_TAG As String = "FilePath"
    Private _filePath As String

    Public Property FilePath As String
        Get
            Return _filePath
        End Get
        Set(value As String)
            FilePath(New UndoPack("")) = value
        End Set
    End Property
    Public WriteOnly Property FilePath(undos As IUndoPack) As String
        Set(value As String)
            Me.UndoManager.ExecuteUndoablePropertyChange(Of StoredResourceProfile, String)(Me, "File Path", _filePath, value, ChangingFilePathEvent, AfterChangingFilePathEvent, ChangedFilePathEvent, ChangeFilePathCanceledEvent, AddressOf MyBase.RaisePropertyChanged, FILEPATH_PROP, "file path change", Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("File Path", Me, _filePath, value), undos)
        End Set
    End Property

    ''' <summary>The data associated with this resource.</summary>
    Public Property DataResource As SiteDataResource

    Public ReadOnly Property IsResourceDataLoaded As Boolean
        Get
            Return DataResource IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Loads the resource data into the profile
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <param name="treatAsError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadResourceData(Optional errLog As Log = Nothing, Optional treatAsError As Boolean = True) As Log
        ValidateLog(errLog)
        Dim retLog As Log = CheckFileExists(, treatAsError)
        errLog.Merge(retLog)
        If Not retLog.IsEmpty Then Return errLog

        ''Load the data
        'Creates a FileStream and binary formatter
        Dim fs As New FileStream(FilePath, FileMode.Open, FileAccess.Read)
        Dim binF As New BinaryFormatter() With {.Binder = New Driver.CustomSerializationBinder}
        Dim in_archive As New Archive()
        Try
            in_archive.ReadFormatted(binF, fs)
        Finally
            fs.Close()
        End Try

        'Read in the data
        Dim workspaceNode As ArchiveNodeImpl = in_archive.FirstNodeOfType(GetType(StoredResourceProfile), False)
        If workspaceNode Is Nothing Then Throw New Exception("No stored resource data node found in " & FilePath)
        Return LoadResourceData(workspaceNode, errLog)
    End Function

    ''' <summary>
    ''' Loads the resource data of this profile from an archive node.
    ''' </summary>
    ''' <param name="from"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function LoadResourceData(from As IInputArchiveNode, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ''Initialize a new resource with its resource i.e.
        Dim inputNodes As IReadOnlyCollection(Of IInputArchiveNode) = from.ChildrenOfType(GetType(SiteDataResource), False)
        If inputNodes.Count > 1 Then Throw New ApplicationError("Multiple resource nodes found in node for stored profile.")
        For Each inNode As IInputArchiveNode In inputNodes
            DataResource = inNode.Deserialize(Of SiteDataResource)("OPEN INPUT", errLog, Site).First
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Saves this resource profile into an archive node.
    ''' </summary>
    ''' <param name="into"></param>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SaveResourceData(into As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If DataResource IsNot Nothing Then
            into.AddChild(DataResource, "SAVE INPUT", DataResource.GUID.ToString(), errLog)
        End If

        Return errLog
    End Function

    Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
        Throw New ApplicationError("Cannot install a stored resource profile into a site")
    End Sub

#End Region

#Region " File Existence Check "

    ''Checks to see if a file exists at the specified path.
    Public Overridable Function CheckFileExists(Optional errLog As Log = Nothing, Optional treatAsError As Boolean = True) As Log
        ValidateLog(errLog)
        Dim errType As ERRS = If(treatAsError, ERRS.FILE_NOT_FOUND_ERR, ERRS.FILE_NOT_FOUND_WARN)

        If (String.IsNullOrEmpty(FilePath)) OrElse (Not File.Exists(FilePath)) Then
            LOGENTMGR.AddEntryIf(errType, errLog, Me, Driver.LogEntryRegistry, FilePath, GetTypeAndIDString())
        End If

        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckFileExists(errLog)

        Return errLog
    End Function

#End Region

#Region "Clone and IEntity"

    ''' <summary>
    ''' Creates a duplicate object
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Use the copy constructor to create a clone of this object.</remarks>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New StoredResourceProfile(Me, copyUID)
    End Function

#End Region

#Region "File I/O"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        'Profile specific data.
        into.AddString(FILE_PATH_TAG, _filePath)

        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        'Profile specific data.
        'Get the file path
        _filePath = from.ExtractString(FILE_PATH_TAG, String.Empty, errLog, StringID, String.Empty)

        'Don't load the resource yet, since it may be created based on this profile

        'Return the error log
        Return errLog
    End Function

#End Region

End Class
