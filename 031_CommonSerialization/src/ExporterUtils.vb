' Keeps a shared registry that maps each type tag to a table linking FileFormat values to exporter
' types, and builds exporter instances from it. Callers register exporter types first.
' FindExporter turns an extension into a FileFormat through RegisteredFileFormats and
' FindFileFormat, then hands it to GetExporter, which creates the instance. DehydrateObjectModel
' separately serializes an ISerializable into a new Archive stamped with the tag and version. All
' state is held in shared fields, and the private constructor keeps the class from being
' instantiated.
Imports Common.[Event]
Imports Common.Collections
Imports Common.Exceptions
Imports Common.Reflection
Imports Common.Util

Public NotInheritable Class ExporterUtils

#Region "Fields"

    'TypeTag -> < (Archive, FileFormat) -> IExporterType >
    Private Shared ReadOnly REGISTERED_EXPORTERS As New Dictionary(Of Object, Dictionary(Of Serialization.FileFormat, Type))(5)

    ''' <summary>
    ''' Returned for unknown tags so that callers get an empty collection instead of Nothing.
    ''' </summary>
    Private Shared ReadOnly EMPTY_FORMATS As IReadOnlyCollection(Of FileFormat) = New List(Of FileFormat)

#End Region

#Region "Methods"

    Public Shared Sub RegisterExporter(typeTag As Object, forFormat As FileFormat, type As Type)
        If Not IsA(type, GetType(IExporter), False) Then : Throw New ApplicationError("An attempt was made to register an exporter of type """ & type.FullName & """ which does not inherit from IExporter.") : End If

        Dim exporters As Dictionary(Of FileFormat, Type) = Nothing
        ' A tag's table is created the first time an exporter is registered under that tag.
        If Not REGISTERED_EXPORTERS.TryGetValue(typeTag, exporters) Then : exporters = New Dictionary(Of FileFormat, Type)() : REGISTERED_EXPORTERS.Add(typeTag, exporters) : End If
        ' Dictionary.Add throws if this format is already registered under the tag, so replacing
        ' an exporter needs UnregisterExorter first.
        exporters.Add(forFormat, type)
    End Sub

    Public Shared Function UnregisterExorter(typeTag As Object, forFormat As FileFormat) As Boolean
        Dim exporters As Dictionary(Of FileFormat, Type) = Nothing
        ' An unknown tag reports False, the same as a format that was never registered.
        If Not REGISTERED_EXPORTERS.TryGetValue(typeTag, exporters) Then Return False
        Return exporters.Remove(forFormat)
    End Function

    Public Shared Function FindFileFormat(typeTag As Object, forExt As String) As FileFormat
        ' FileFormat stores its extension through the same PrepareExtension call, so both sides
        ' are compared in one form.
        forExt = PrepareExtension(forExt)

        ' The first format with a matching extension wins. Order follows the tag's dictionary
        ' keys, so when two formats share an extension only one of them can be found.
        For Each f In RegisteredFileFormats(typeTag)
            If f.Extension = forExt Then Return f
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Attempts to locate an exporter that has been registered that can handle archives with the given file extension.
    ''' </summary>
    Public Shared Function FindExporter(typeTag As Object, forExt As String, ParamArray args() As Object) As IExporter
        Dim fFmt = FindFileFormat(typeTag, forExt)
        ' An unrecognized extension gives Nothing here, while GetExporter throws for a format that
        ' has no registration.
        If fFmt Is Nothing Then Return Nothing
        Return GetExporter(typeTag, fFmt, args)
    End Function

    Public Shared ReadOnly Property RegisteredFileFormats(typeTag As Object) As IReadOnlyCollection(Of FileFormat)
        Get
            Dim exporters As Dictionary(Of Serialization.FileFormat, Type) = Nothing
            If Not REGISTERED_EXPORTERS.TryGetValue(typeTag, exporters) Then Return EMPTY_FORMATS
            Return exporters.ReadOnlyKeys
        End Get
    End Property

    Public Shared Function GetExporter(typeTag As Object, forFormat As FileFormat, ParamArray args() As Object) As IExporter
        If typeTag Is Nothing Then Throw New ArgumentNullException("An attempt was made to retrieve an exporter for a null type tag.")
        If forFormat Is Nothing Then Throw New ArgumentNullException("An attempt was made to retrieve an exporter for a null file format under the tag of """ & typeTag.ToString() & """.")

        Dim exporters As Dictionary(Of Serialization.FileFormat, Type) = Nothing
        If Not REGISTERED_EXPORTERS.TryGetValue(typeTag, exporters) Then Throw New ApplicationError("An attempt was made to retrieve an exporter for archives of type """ & forFormat.ToString() & """ under the tag of """ & typeTag.ToString() & """.  There is no exporter set for that tag.")

        Dim et As Type = Nothing
        ' The first throw is for an unknown tag, this one for a known tag lacking this format.
        If Not exporters.TryGetValue(forFormat, et) Then Throw New ApplicationError("An attempt was made to retrieve an exporter for archives of type """ & forFormat.ToString() & """ under the tag of """ & typeTag.ToString() & """.  There is no exporter associated with that group.")
        ' args go to CreateObjectInstance together with the registered type, so they must suit
        ' that type's construction.
        Return CreateObjectInstance(Of IExporter)(et, args)
    End Function

#Region "Core Methods"

    Public Shared Function DehydrateObjectModel(typeTag As Object, app As ISerializable, Optional asAppVersion As System.Version = Nothing, Optional errLog As Logging.Log = Nothing) As Util.Pair(Of Archive, Logging.Log)
        Logging.UtilFuncs.ValidateLog(errLog)

        ' Without an explicit version the running application's version is used. The same value is
        ' stored in the archive's global data and passed to Serialize.
        If asAppVersion Is Nothing Then asAppVersion = My.Application.Info.Version
        Dim arc = New Archive(asAppVersion)
        arc.GlobalData.AddObject("FileType", typeTag)
        arc.GlobalData.AddObject("ApplicationVersion", asAppVersion)

        ' The root node records the object's runtime type and is named App; Serialize writes the
        ' object model beneath it.
        Dim root = arc.AddEmptyNode(app.GetType(), "App")

        app.Serialize(typeTag, root, asAppVersion, errLog)

        Return New Pair(Of Archive, Logging.Log)(arc, errLog)
    End Function

#End Region

#End Region

#Region "Constructors"

    Private Sub New()
    End Sub

#End Region

End Class
