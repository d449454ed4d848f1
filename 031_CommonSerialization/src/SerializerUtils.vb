Imports System.IO
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.Util

''' <summary>
''' This static class contains a set of utility functions which make it simple
''' to write out a given archive to an output file reliably detect a serialization format
''' based on file extension.
''' </summary>
Public NotInheritable Class SerializerUtils

#Region " Types "

    ''' <summary>
    ''' Defines the type tag for a basic input file (a file that's read-only).
    ''' </summary>
    Public Const INPUT_TYPE_TAG As String = "INPUT"

    ''' <summary>
    ''' Defines the type tag for a basic output file (a file that's write-only).
    ''' </summary>
    Public Const OUTPUT_TYPE_TAG As String = "OUTPUT"

    ''' <summary>
    ''' Defines the type tag for a input file that's opened in "read/write" mode.
    ''' This file type will allow both reading from and writing to the input file.
    ''' </summary>
    Public Const OPEN_INPUT_TYPE_TAG As String = "OPEN INPUT"

    ''' <summary>
    ''' Defines the type tag for a input file that's opened in "write only" mode.
    ''' This file type will allow writing from to the associated input file.  This
    ''' is very similar to the <see cref="OPEN_INPUT_TYPE_TAG"/>.
    ''' </summary>
    Public Const SAVE_INPUT_TYPE_TAG As String = "SAVE INPUT"

    ''' <summary>
    ''' Defines the type tag for a output file that's opened in "read/write" mode.
    ''' This file type will allow both reading from and writing to the associated
    ''' output file.
    ''' </summary>
    Public Const OPEN_OUTPUT_TYPE_TAG As String = "OPEN OUTPUT"

    ''' <summary>
    ''' Defines the type tag for a output file that's opened in "write only" mode.
    ''' This type of file can be streamed to without having to worry about the close/
    ''' open cycle.
    ''' </summary>
    Public Const SAVE_OUTPUT_TYPE_TAG As String = "SAVE OUTPUT"

#End Region

#Region " Static Variables "

    ''' <summary>
    ''' Stores the set of registered <see cref="ISerializer"/>
    ''' instances along with the model tag for which they are associated.
    ''' </summary>
    Private Shared ReadOnly REGISTERED_SERIALIZERS As New Dictionary(Of Object, Dictionary(Of FileFormat, Type))(5)

    ''' <summary>
    ''' Stores a singleton empty formats list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FORMATS As IReadOnlyCollection(Of FileFormat) = New List(Of FileFormat)

#End Region

#Region " Static Methods "

    ''' <summary>
    ''' Allows an <see cref="ISerializer"/> to register for it's class to
    ''' provide serialization via an archive.
    ''' </summary>
    ''' <param name="typeTag">The type tag that the serializer should be 
    ''' registered under.</param>
    ''' <param name="forFormat">The file format the serializer accesses that will
    ''' be supported.</param>
    ''' <param name="type"></param>
    ''' <exception cref="ApplicationError">Thrown if type does not inherit from <see cref="ISerializer"/>
    ''' or the <paramref name="forFormat"/> is already registered.</exception>
    Public Shared Sub RegisterSerializer(typeTag As Object, forFormat As FileFormat, type As Type)
        ' The type is checked before any dictionary is touched, so a rejected type never leaves an
        ' empty entry behind for its tag.
        If Not (IsA(type, GetType(ISerializer), False)) Then _
            Throw New ApplicationError($"An attempt was made to register a serializer of type ""{type.FullName}"" which does not inherit from {NameOf(ISerializer)}.")

        ' Tags are dictionary keys, so two tags match only when their Equals and GetHashCode
        ' agree.
        Dim formats As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, formats)) Then
            ' The per-tag format table is created on the first registration for that tag and is
            ' never removed by unregistering.
            formats = New Dictionary(Of FileFormat, Type)
            REGISTERED_SERIALIZERS.Add(typeTag, formats)
        End If

        ' Add, not the indexer, so registering a format that is already present under this tag
        ' throws instead of replacing the earlier type.
        formats.Add(forFormat, type)
    End Sub

    ''' <summary>
    ''' Attempts to unregister a serializer based on it's class type and format.
    ''' </summary>
    ''' <param name="typeTag">The model type tag being written to/read from.</param>
    ''' <param name="forFormats">The registered format the serializer access.</param>
    ''' <returns>True if the <paramref name="typeTag"/>/forFormat pair was removed,
    ''' false if not.</returns>
    Public Shared Function UnregisterSerializer(typeTag As Object, forFormats As FileFormat) As Boolean
        Dim setOfSerializers As Dictionary(Of FileFormat, Type) = Nothing
        ' An unknown tag reports False and creates no entry.
        If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, setOfSerializers)) Then Return False
        ' Removing the last format leaves an empty table for the tag, so RegisteredFileFormats
        ' then returns that table's empty key set rather than EMPTY_FORMATS.
        Return setOfSerializers.Remove(forFormats)
    End Function

    ''' <summary>
    ''' Clears out all serializers, running the risk of making this class unable
    ''' to load any data.
    ''' </summary>
    Public Shared Sub ClearAllSerializers()
        ' Drops every tag at once, so later lookups fail until serializers are registered again.
        REGISTERED_SERIALIZERS.Clear()
    End Sub

    ''' <summary>
    ''' Allows the system to determine if a given type has been registered as
    ''' the serializer to use for input for a given file format.
    ''' </summary>
    ''' <param name="typeTag">The type tag to look up.</param>
    ''' <param name="forFormat">The format off the file being read.</param>
    ''' <param name="type">The type registered.</param>
    ''' <returns></returns>
    Public Shared Function IsSerializerRegistered(typeTag As Object, forFormat As FileFormat, type As Type) As Boolean
        Dim setOfSerials As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, setOfSerials)) Then Return False

        Dim output As Type = Nothing
        If (Not setOfSerials.TryGetValue(forFormat, output)) Then Return False
        ' This compares references to the exact registered type, so a subclass of the registered
        ' serializer gives False.
        Return (output Is type)
    End Function

    ''' <summary>
    ''' Lists the serializer registered under the given <paramref name="typeTag"/>
    ''' and <paramref name="forFormat"/>.
    ''' </summary>
    ''' <param name="typeTag">The model type tag being investigated.</param>
    ''' <param name="forFormat">The file format that the <paramref name="typeTag"/>
    ''' can be serialized/deserialized via.</param>
    ''' <returns>The serializer, or null if not found.</returns>
    Public Shared Function GetRegisteredSerializer(typeTag As Object, forFormat As FileFormat) As Type
        Dim setOfSerials As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, setOfSerials)) Then Return Nothing

        Dim output As Type = Nothing
        ' TryGetValue leaves output as Nothing when the format is missing, so a missing tag and a
        ' missing format both return Nothing.
        setOfSerials.TryGetValue(forFormat, output)
        Return output
    End Function

    ''' <summary>
    ''' Locates the registered file format associated with the given extension
    ''' for the given <paramref name="typeTag"/>.
    ''' </summary>
    ''' <param name="typeTag">The modeltag for the serializer being located.</param>
    ''' <param name="forExt">The extension to look for.</param>
    ''' <param name="ignoreCase">True to ignore the case of the <paramref name="forExt"/>,
    ''' false to force a case-sensitive match.</param>
    ''' <returns></returns>
    Public Shared Function FindFileFormat(typeTag As Object, forExt As String, Optional ignoreCase As Boolean = True) As FileFormat
        ' Only the prepared form of forExt is compared below, never the caller's raw string.
        forExt = UtilFuncs.PrepareExtension(forExt)

        ' This is a linear search over the tag's formats. If two formats share an extension, the
        ' first one the key collection yields wins. An unknown tag yields no formats.
        For Each FF As FileFormat In SerializerUtils.RegisteredFileFormats(typeTag)
            ' With ignoreCase left at its default, ".JSON" matches a format whose Extension is
            ' ".json".
            If (String.Compare(FF.Extension, forExt, ignoreCase) = 0) Then Return FF
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Locates the <see cref="ISerializer"/> associated with the given filename
    ''' for the given <paramref name="typeTag"/>.
    ''' </summary>
    ''' <param name="typeTag">The modeltag for the serializer being located.</param>
    ''' <param name="forExt">The extension to look for.</param>
    ''' <param name="args">Any arguments needed to create the serializer.</param>
    ''' <returns></returns>
    Public Shared Function FindSerializer(typeTag As Object, forExt As String, ParamArray args() As Object) As ISerializer
        Dim forFormat As FileFormat = SerializerUtils.FindFileFormat(typeTag, forExt)
        ' An unrecognised extension returns Nothing instead of throwing. Only GetSerializer's
        ' failures can escape from here.
        If (forFormat Is Nothing) Then Return Nothing

        Return SerializerUtils.GetSerializer(typeTag, forFormat, args)
    End Function

    ''' <summary>
    ''' Lists all the registered <see cref="ISerializer"/> pairs for the given
    ''' <paramref name="typeTag"/>.
    ''' </summary>
    ''' <param name="typeTag">The type tag to look up.</param>
    ''' <returns>The set of <see cref="FileFormat"/>s that <paramref name="typeTag"/>
    ''' can read/write.</returns>
    Public Shared ReadOnly Property RegisteredFileFormats(typeTag As Object) As IReadOnlyCollection(Of FileFormat)
        Get
            Dim setOfSerials As Dictionary(Of FileFormat, Type) = Nothing
            ' Unknown tags get the shared empty list, so callers can enumerate the result without
            ' a null check.
            If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, setOfSerials)) Then Return EMPTY_FORMATS
            Return setOfSerials.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the serializer associated with the given <paramref name="typeTag"/>
    ''' and <paramref name="forFormat"/>.
    ''' </summary>
    ''' <param name="typeTag">The type tag that defines what model to serialize.</param>
    ''' <param name="forFormat">The file format type that holds the serializer.</param>
    ''' <param name="args">Any arguments needed to create this serializer.</param>
    ''' <returns>The serializer found.</returns>
    ''' <exception cref="ApplicationError">Thrown if the serializer for the given
    ''' <paramref name="typeTag"/>/<paramref name="forFormat"/> pair is not found or the type
    ''' is registered, but does not implement <see cref="ISerializer"/>.</exception>
    ''' <exception cref="ArgumentNullException">Thrown if <paramref name="typeTag"/>/
    ''' <paramref name="forFormat"/> are null.</exception>
    Public Shared Function GetSerializer(typeTag As Object, forFormat As FileFormat, ParamArray args() As Object) As ISerializer
        ' Checked first, because the lookup below would throw on a Nothing key and the messages
        ' below call ToString on it.
        If (typeTag Is Nothing) Then _
         Throw New ArgumentNullException($"An attempt was made to retrieve a serializer for a null type tag.")

        If (forFormat Is Nothing) Then _
            Throw New ArgumentNullException($"An attempt was made to retrieve a serializer for a null file format under the tag of ""{typeTag.ToString()}"".")

        Dim setOfSerials As Dictionary(Of FileFormat, Type) = Nothing
        ' A missing tag and a missing format under a known tag raise separate messages, so the log
        ' shows which registration is absent.
        If (Not REGISTERED_SERIALIZERS.TryGetValue(typeTag, setOfSerials)) Then _
            Throw New ApplicationError($"An attempt was made to retrieve a serializer for archives of type ""{forFormat.ToString()}"" under the tag of ""{typeTag.ToString()}"".  There is no serializer set for that tag.")

        Dim seriaType As Type = Nothing
        If (Not setOfSerials.TryGetValue(forFormat, seriaType)) Then _
            Throw New ApplicationError($"An attempt was made to retrieve a serializer for archives of type ""{forFormat.ToString()}"" under the tag of ""{typeTag.ToString()}"".  There is no serializer associated with that format.")

        ' A new instance is created on every call, and args are forwarded to the serializer's
        ' constructor.
        Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of ISerializer)(seriaType, args)
    End Function

    ''' <summary>
    ''' Creates a backup filename for a given input/output file that we're
    ''' preparing to modify.
    ''' </summary>
    ''' <param name="fileName">The file name that is already in place that's going
    ''' to be modified.</param>
    ''' <param name="oldVersion">The previous version of the file.</param>
    ''' <param name="bakExt">The backup extension to use.</param>
    ''' <returns>The updated filename of the form:
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/>.<paramref name="bakExt"/>.
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/>.<paramref name="bakExt"/>.1
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/>.<paramref name="bakExt"/>.2
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/>.<paramref name="bakExt"/>.n+1
    ''' where n is the first integer to make the result not exist.</returns>
    Public Shared Function CreateBackupFilename(fileName As String, oldVersion As Version, Optional bakExt As String = ".bak") As String
        Dim output As String = My.Computer.FileSystem.GetFileInfo(fileName).FullName & "." & oldVersion.ToString() & bakExt
        ' The unsuffixed name is kept so that suffixes replace one another ("...bak.1",
        ' "...bak.2") instead of piling up ("...bak.1.2").
        Dim checkOut As String = output
        Dim i As Integer = 1

        ' The loop ends at the first name that does not exist. The bare name is tried before any
        ' numbered one.
        While (My.Computer.FileSystem.FileExists(output))
            output = checkOut & "." & i
            i += 1
        End While

        Return output
    End Function

    ''' <summary>
    ''' Writes out the entire object model into the <see cref="Archive"/>
    ''' returned.
    ''' </summary>
    ''' <param name="typeTag">The type tag on the objects desired for writing out.</param>
    ''' <param name="app">The object to save out.</param>
    ''' <param name="asAppVersion">The archive version to save as.  Normally
    ''' <see cref="My.Application.Info.Version"/>, but useful for undo/redo callbacks
    ''' and non-standard serialization formats.  If this is null, version 
    ''' is determined from the application in use.</param>
    ''' <param name="errLog">An option log for dumping any errors or warnings into.
    ''' If null, a new log is created.</param>
    ''' <returns>A tuple where <see cref="Pair(Of T1, T2).Item1"/> is the archive
    ''' read in which holds the data for the application.  The <see cref="Pair(Of T1, T2).Item2"/>
    ''' is the errLog or new log created if it was passed in as a null.</returns>
    ''' <seealso cref="HydrateObjectModel"/>
    Public Shared Function DehydrateObjectModel(typeTag As Object, app As ISerializable, Optional asAppVersion As Version = Nothing, Optional errLog As Log = Nothing) As Pair(Of Archive, Log)
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' A missing version falls back to the running application's version, so the archive always
        ' records one.
        If (asAppVersion Is Nothing) Then asAppVersion = My.Application.Info.Version

        Dim output As New Archive(asAppVersion)
        ' "FileType" and "ApplicationVersion" are the keys HydrateObjectModel reads back. Renaming
        ' either one breaks loading of files already written.
        output.GlobalData.AddObject("FileType", typeTag)
        output.GlobalData.AddObject("ApplicationVersion", asAppVersion)

        ' The node is typed with the object's runtime type, and hydration finds it by that type,
        ' so the loading object must be of the same type.
        Dim appNode As ArchiveNodeImpl = output.AddEmptyNode(app.GetType, "App")
        ' asAppVersion is handed on so the model can write the layout of that version.
        app.Serialize(typeTag, appNode, asAppVersion, errLog)

        Return New Pair(Of Archive, Log)(output, errLog)
    End Function

    ''' <summary>
    ''' Takes a given archive and moves the data from it into the passed in
    ''' <paramref name="app"/>, using the application version stored in the archive.
    ''' </summary>
    ''' <param name="typeTag">The model type tag to hydrate.</param>
    ''' <param name="fileName">The file name that was loaded from.</param>
    ''' <param name="fromAr">The archive to load data from.</param>
    ''' <param name="app">The application object to put data into.</param>
    ''' <param name="backup">True to back up files written by another application version.</param>
    ''' <param name="errLog">An option log to put any serialization errors into.
    ''' If null, a new one is created.</param>
    ''' <seealso cref="DehydrateObjectModel"/>
    Public Shared Function HydrateObjectModel(typeTag As Object, fileName As String, fromAr As Archive, app As ISerializable, Optional backup As Boolean = True, Optional errLog As Log = Nothing) As Log
        Dim versionRead As Object = Nothing
        fromAr.GlobalData.TryGetObject("ApplicationVersion", versionRead)
        ' A missing or non-Version "ApplicationVersion" becomes Nothing here, and the overload
        ' treats Nothing as the running version, so no backup is made for such files.
        Return HydrateObjectModel(typeTag, fileName, fromAr, app, TryCast(versionRead, Version), backup, errLog)
    End Function

    ''' <summary>
    ''' Takes a given archive and moves the data from it into the passed in
    ''' <paramref name="app"/>.
    ''' </summary>
    ''' <param name="typeTag">The model type tag to hydrate.</param>
    ''' <param name="fileName">The file name that was loaded from.</param>
    ''' <param name="fromAr">The archive to load data from.</param>
    ''' <param name="app">The application object to put data into.</param>
    ''' <param name="asAppVersion">The version the archive was written with.  If null,
    ''' the version of the application in use is assumed.</param>
    ''' <param name="backup">True to back up files written by another application version.</param>
    ''' <param name="errLog">An option log to put any serialization errors into.
    ''' If null, a new one is created.</param>
    ''' <seealso cref="DehydrateObjectModel"/>
    Public Shared Function HydrateObjectModel(typeTag As Object, fileName As String, fromAr As Archive, app As ISerializable, asAppVersion As Version, Optional backup As Boolean = True, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Treating a missing version as the current one means the backup step below is skipped for
        ' it.
        If (asAppVersion Is Nothing) Then asAppVersion = My.Application.Info.Version

        Dim fileTypeRead As Object = fromAr.GlobalData.GetObject("FileType")

        ' A Nothing on either side counts as a mismatch, as does any pair that Equals rejects.
        If (typeTag Is Nothing OrElse fileTypeRead Is Nothing OrElse (Not typeTag.Equals(fileTypeRead))) Then
            Dim objName As String = "UNIDENTIFIED"
            Dim fileName2 As String = "UNIDENTIFIED"

            If (typeTag IsNot Nothing) Then objName = typeTag.ToString()
            If (fileTypeRead IsNot Nothing) Then fileName2 = fileTypeRead.ToString()

            ' On a mismatch the method logs and returns before any backup or deserialization, so
            ' the model and the disk are left untouched.
            errLog.AddEntry(LogCategories.Error, $"A request was made to load ""{objName}"" data from file ""{fileName}"" which holds ""{fileName2}"" data.  No information loaded.", Nothing)
            Return errLog
        End If

        If (backup AndAlso Not asAppVersion.Equals(My.Application.Info.Version)) Then
            Dim backupName As String = CreateBackupFilename(fileName, asAppVersion, ".bak")
            ' CopyFile without overwrite throws if the target exists. The copy is made before
            ' Deserialize runs, so the original survives a failed load.
            My.Computer.FileSystem.CopyFile(fileName, backupName)
            errLog.AddEntry(LogCategories.Warning, $"Version {My.Application.Info.Version.ToString()} of the application is loading a file from version {asAppVersion.ToString()}.  Saving changes to the input will result in an update of the file format to the latest version.  Therefore, the original file has been backed up as ""{backupName}"".", Nothing)
        End If

        Dim topOfTree As ArchiveNodeImpl = fromAr.FirstNodeOfType(app.GetType, False)
        ' Unlike a tag mismatch, a missing top node throws instead of being logged.
        If (topOfTree Is Nothing) Then _
            Throw New ApplicationError($"Cannot find top level application node of type ""{app.GetType.Name}"" in the supplied archive.")

        ' The archive's version is passed on so the model can read layouts from older versions.
        app.Deserialize(typeTag, topOfTree, asAppVersion, errLog)
        Return errLog
    End Function

#End Region

End Class
