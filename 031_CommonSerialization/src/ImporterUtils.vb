Imports Common.Collections
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection

''' <summary>
''' Contains a set of utility functions designed to allow applications to register
''' importers based on their extensions and use them throughout the application.
''' </summary>
Public NotInheritable Class ImporterUtils

#Region " Types "

    ''' <summary>
    ''' Stores the set of registered <see cref="IImporter"/>
    ''' instances along with the model tag for which they are associated.
    ''' </summary>
    Private Shared ReadOnly REGISTERED_IMPORTERS As New Dictionary(Of Object, Dictionary(Of FileFormat, Type))(5)

    ''' <summary>
    ''' Stores a singleton empty formats list.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FORMAT_GROUP As IReadOnlyCollection(Of FileFormat) = New List(Of FileFormat)

#End Region

#Region " Static Methods "

    ''' <summary>
    ''' Allows an <see cref="IImporter"/> to register for it's class to
    ''' provide serialization via an archive.
    ''' </summary>
    ''' <param name="typeTag">The type tag that the importer should be 
    ''' registered under.</param>
    ''' <param name="forFormat">The file format the importer accesses that will
    ''' be supported.</param>
    ''' <param name="type"></param>
    ''' <exception cref="ApplicationError">Thrown if type does not inherit from <see cref="IImporter"/>
    ''' or the <paramref name="forFormat"/> is already registered.</exception>
    Public Shared Sub RegisterImporter(typeTag As Object, forFormat As FileFormat, type As Type)
        ' The type is validated before any table is created, so a rejected type leaves no empty
        ' entry under the tag.
        If Not (IsA(type, GetType(IImporter), False)) Then _
            Throw New ApplicationError($"An attempt was made to register a importer of type ""{type.FullName}"" which does not inherit from {NameOf(IImporter)}.")

        Dim formats As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_IMPORTERS.TryGetValue(typeTag, formats)) Then
            ' Each tag's format table is created on its first registration and is kept even after
            ' its last format is removed.
            formats = New Dictionary(Of FileFormat, Type)
            REGISTERED_IMPORTERS.Add(typeTag, formats)
        End If

        ' Add throws when this format is already registered under the tag, rather than replacing
        ' the earlier importer.
        formats.Add(forFormat, type)
    End Sub

    ''' <summary>
    ''' Attempts to unregister a importer based on it's class type and format.
    ''' </summary>
    ''' <param name="typeTag">The model type tag being written to/read from.</param>
    ''' <param name="forFormat">The registered format the importer access.</param>
    ''' <returns>True if the <paramref name="typeTag"/>/<paramref name="forFormat"/> pair was removed,
    ''' false if not.</returns>
    Public Shared Function UnregisterImporter(typeTag As Object, forFormat As FileFormat) As Boolean
        Dim setOfProducts As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_IMPORTERS.TryGetValue(typeTag, setOfProducts)) Then Return False
        ' An unknown tag or an unregistered format both return False.
        Return setOfProducts.Remove(forFormat)
    End Function

    ''' <summary>
    ''' Locates the registered <see cref="IImporter"/> file format associated with a
    ''' given extension to the given model tag.
    ''' </summary>
    ''' <param name="typeTag">The type tag the format is under.</param>
    ''' <param name="forExt">The extension to look for.</param>
    ''' <returns>The file format defined, or null if none match the
    ''' extension.</returns>
    Public Shared Function FindFileFormat(typeTag As Object, forExt As String) As FileFormat
        forExt = UtilFuncs.PrepareExtension(forExt)

        For Each FF As FileFormat In RegisteredFileFormats(typeTag)
            ' Under the default Option Compare Binary this match is case-sensitive, unlike
            ' SerializerUtils.FindFileFormat, which ignores case by default. The first matching
            ' format wins.
            If (FF.Extension = forExt) Then Return FF
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Locates the <see cref="IImporter"/> associated with the given filename
    ''' for the given <paramref name="typeTag"/>.
    ''' </summary>
    ''' <param name="typeTag">The modeltag for the importer being located.</param>
    ''' <param name="forExt">The extension to look for.</param>
    ''' <param name="args">Any arguments needed to create the importer.</param>
    ''' <returns></returns>
    Public Shared Function FindImporter(typeTag As Object, forExt As String, ParamArray args() As Object) As IImporter
        Dim forFormat As FileFormat = ImporterUtils.FindFileFormat(typeTag, forExt)
        ' An unrecognised extension returns Nothing instead of throwing.
        If (forFormat Is Nothing) Then Return Nothing

        Return ImporterUtils.GetImporter(typeTag, forFormat, args)
    End Function

    ''' <summary>
    ''' Lists all the registered <see cref="IImporter"/> answers for the given
    ''' <paramref name="typeTag"/>.
    ''' </summary>
    ''' <param name="typeTag">The type tag to look up.</param>
    ''' <returns>The set of <see cref="FileFormat"/>s that <paramref name="typeTag"/>
    ''' can read/write.</returns>
    Public Shared ReadOnly Property RegisteredFileFormats(typeTag As Object) As IReadOnlyCollection(Of FileFormat)
        Get
            Dim setOfProducts As Dictionary(Of FileFormat, Type) = Nothing
            ' Unknown tags get the shared empty list, never Nothing.
            If (Not REGISTERED_IMPORTERS.TryGetValue(typeTag, setOfProducts)) Then Return EMPTY_FORMAT_GROUP
            Return setOfProducts.ReadOnlyKeys
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the importer associated with the given <paramref name="typeTag"/>
    ''' and <paramref name="forFormat"/>.
    ''' </summary>
    ''' <param name="typeTag">The type tag that defines what model to serialize.</param>
    ''' <param name="forFormat">The format of the file the importer is designed to work with.</param>
    ''' <param name="args">Any arguments needed to create this importer.</param>
    ''' <returns>The importer found.</returns>
    ''' <exception cref="ApplicationError">Thrown if the importer for the given
    ''' <paramref name="typeTag"/>/<paramref name="forFormat"/> pair is not found or the type
    ''' is registered, but does not implement <see cref="IImporter"/>.</exception>
    ''' <exception cref="ArgumentNullException">Thrown if <paramref name="typeTag"/>/
    ''' <paramref name="forFormat"/> are null.</exception>
    Public Shared Function GetImporter(typeTag As Object, forFormat As FileFormat, ParamArray args() As Object) As IImporter
        ' These checks come before the lookup because a Nothing key would make TryGetValue throw,
        ' and the messages call ToString.
        If (typeTag Is Nothing) Then _
            Throw New ArgumentNullException($"An attempt was made to retrieve a importer for a null type tag.")

        If (forFormat Is Nothing) Then _
            Throw New ArgumentNullException($"An attempt was made to retrieve a importer for a null file format under the tag of ""{typeTag.ToString()}"".")

        Dim setOfImporters As Dictionary(Of FileFormat, Type) = Nothing
        If (Not REGISTERED_IMPORTERS.TryGetValue(typeTag, setOfImporters)) Then _
            Throw New ApplicationError($"An attempt was made to retrieve a importer for archives of type ""{forFormat.ToString()}"" under the tag of ""{typeTag.ToString()}"".  There is no importer set for that tag.")

        Dim seriaType As Type = Nothing
        If (Not setOfImporters.TryGetValue(forFormat, seriaType)) Then _
            Throw New ApplicationError($"An attempt was made to retrieve a importer for archives of type ""{forFormat.ToString()}"" under the tag of ""{typeTag.ToString()}"".  There is no importer associated with that group.")

        ' Every call builds a new importer, with args forwarded to its constructor.
        Return Common.Reflection.UtilFuncs.CreateObjectInstance(Of IImporter)(seriaType, args)
    End Function

    ''' <summary>
    ''' Creates a backup filename for a given input/output file that we're
    ''' preparing to modify.
    ''' </summary>
    ''' <param name="fileName">The file name that is already in place that's going
    ''' to be modified.</param>
    ''' <param name="bakExt">The backup extension to use.</param>
    ''' <returns>The updated filename of the form:
    ''' - <paramref name="filename"/><paramref name="bakExt"/>
    ''' - <paramref name="filename"/><paramref name="bakExt"/>.1
    ''' - <paramref name="filename"/><paramref name="bakExt"/>.2
    ''' - <paramref name="filename"/><paramref name="bakExt"/>.n+1
    ''' where n is the first integer to make the result not exist.</returns>
    Public Shared Function CreateBackupFilename(fileName As String, Optional bakExt As String = ".bak") As String
        ' Example: "data.csv" gives "<full path>\data.csv.bak", then "data.csv.bak.1",
        ' "data.csv.bak.2" while those exist.
        Dim output As String = My.Computer.FileSystem.GetFileInfo(fileName).FullName & bakExt
        Dim checkOut As String = output
        Dim i As Integer = 1

        While (My.Computer.FileSystem.FileExists(output))
            ' Suffixes are appended to the unsuffixed name, so they replace one another instead of
            ' accumulating.
            output = checkOut & "." & i
            i += 1
        End While

        Return output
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
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/><paramref name="bakExt"/>
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/><paramref name="bakExt"/>.1
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/><paramref name="bakExt"/>.2
    ''' - <paramref name="filename"/>.<paramref name="oldVersion"/><paramref name="bakExt"/>.n+1
    ''' where n is the first integer to make the result not exist.</returns>
    Public Shared Function CreateBackupFilename(fileName As String, oldVersion As Version, Optional bakExt As String = ".bak") As String
        ' Example: "data.csv" with version 2.0 gives "<full path>\data.csv.2.0.bak", then
        ' "...bak.1".
        Dim output As String = My.Computer.FileSystem.GetFileInfo(fileName).FullName & "." & oldVersion.ToString() & bakExt
        Dim checkOut As String = output
        Dim i As Integer = 1

        While (My.Computer.FileSystem.FileExists(output))
            output = checkOut & "." & i
            i += 1
        End While

        Return output
    End Function


    ''' <summary>
    ''' Takes a given archive and moves the data from it into the passed in
    ''' <paramref name="app"/>.
    ''' </summary>
    ''' <param name="typeTag">The model type tag to hydrate.</param>
    ''' <param name="fileName">The file name that was loaded from.</param>  
    ''' <param name="fromAr">The archive to load data from.</param>
    ''' <param name="app">The application object to put data into.</param>
    ''' <param name="errLog">An option log to put any serialization errors into.
    ''' If null, a new one is created.</param>
    Public Shared Function HydrateObjectModel(typeTag As Object, fileName As String, fromAr As Archive, app As ISerializable, Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim fileTypeRead As Object = fromAr.GlobalData.GetObject("FileType")

        ' A Nothing tag on either side counts as a mismatch. It is logged and returned without
        ' touching the model.
        If (typeTag Is Nothing OrElse fileTypeRead Is Nothing OrElse (Not typeTag.Equals(fileTypeRead))) Then
            Dim objName As String = "UNIDENTIFIED"
            Dim fileName2 As String = "UNIDENTIFIED"

            If (typeTag IsNot Nothing) Then objName = typeTag.ToString()
            If (fileTypeRead IsNot Nothing) Then fileName2 = fileTypeRead.ToString()

            errLog.AddEntry(LogCategories.Error, $"A request was made to load ""{objName}"" data from file ""{fileName}"" which holds ""{fileName2}"" data.  No information loaded.", Nothing)
            Return errLog
        Else
            ' This overload makes no backup and has no fallback version. A stored Nothing is
            ' passed to Deserialize as Nothing, and a non-Version value throws
            ' InvalidCastException.
            Dim version As Version = CType(fromAr.GlobalData.GetObject("ApplicationVersion"), Version)
            Dim topOfTree As ArchiveNodeImpl = fromAr.FirstNodeOfType(app.GetType, False)

            ' A missing top node throws rather than being logged.
            If (topOfTree Is Nothing) Then _
                Throw New ApplicationError($"Cannot find top level application node of type ""{app.GetType.Name}"" in the supplied archive.")

            app.Deserialize(typeTag, topOfTree, version, errLog)
            Return errLog
        End If
    End Function

#End Region

End Class
