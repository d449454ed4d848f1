Imports System.IO

Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip

Imports Common
Imports Common.Collections
Imports Common.Events
Imports Common.GUI.Util
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util

''' <summary>
''' Imports and exports a whole project as one zip archive. The archive holds the binary model file
''' at its root and the external data files in folders named by a tag. Export writes the model with
''' MyBinSer and then zips it along with the data files gathered from the model. Import unpacks each
''' entry and loads the model into the Driver singleton after the archive is closed.
''' </summary>
Public Class MDTProjectImporterExporter
    Inherits Common.Serialization.BasicExporterImpl
    Implements Common.Serialization.IImporter

    ''' <summary>
    ''' Private implementation of the interface's user-input event. Its backing field
    ''' OnNeedImportUserInputEvent is Nothing when no handler is attached, and the class treats that
    ''' as running without a GUI.
    ''' </summary>
    Private Event OnNeedImportUserInput(impExp As IImporter, args As ImporterExporterInputArgs) _
        Implements IImporter.OnNeedUserInput

    ''' <summary>
    ''' Raised after the model file has been copied out of the archive to disk, carrying the full
    ''' path it was written to.
    ''' </summary>
    Public Event BinaryFileExtracted As Common.Events.UtilFuncs.EventHandler(Of MDTProjectImporterExporter, SingleValueEventArgs(Of String))

    ''' <summary>
    ''' Raised after the extracted model file has been loaded into Driver.INSTANCE, carrying that
    ''' file's path.
    ''' </summary>
    Public Event BinaryFileRead As Common.Events.UtilFuncs.EventHandler(Of MDTProjectImporterExporter, SingleValueEventArgs(Of String))


#Region " Class MyBinSer "

    ' Completely private nested class simply to expose a protected method
    Private Class MyBinSer
        Inherits BinarySerializer

        ''' <summary>
        ''' Gives the enclosing class access to the protected base extraction. It returns the native
        ''' object paired with an error log.
        ''' </summary>
        Public Function ExposeExtractNativeRepresentation(typeTag As Object,
                                                          Optional errLog As Log = Nothing) _
          As Pair(Of Object, Log)

            Return MyBase.ExtractNativeRepresentation(typeTag, errLog)

        End Function

        ''' <summary>
        ''' The file is opened with read access and read sharing. This instance is used both to save
        ''' the model during export and to load it during import.
        ''' </summary>
        Public Sub New(fName As String)
            MyBase.New(fName, FileAccess.Read, FileShare.Read)

            Me.SetMax(100, False)
            Me.WarnOfDifferentInnerFilename = False
            ' Uses the driver's custom binder, so the types stored in the model file are resolved
            ' through the Driver's own rules.
            Me.Binder = New Driver.CustomSerializationBinder()
        End Sub

    End Class

#End Region

    Public Shared ReadOnly PROJ_FORMAT As _
        New FileFormat("MDT Project Files", "mpf")

    Public Shared ReadOnly FORMAT_GROUP As _
        New FileFormatGroup("MDT Project Files", PROJ_FORMAT)

    ''' <summary>
    ''' Maps each of the seven folder tags to the local directory that data of that kind is unpacked
    ''' into. ReadResourceFile indexes it by the folder part of each zip entry name, so any entry
    ''' whose folder is not one of these tags throws KeyNotFoundException.
    ''' </summary>
    Private Shared ReadOnly DATA_DIRS As New Dictionary(Of String, String)(7)

    Const LOAD_FLDR_TAG As String = "load"
    Const WIND_FLDR_TAG As String = "wind"
    Const HYDRO_FLDR_TAG As String = "hydro"
    Const SOLAR_FLDR_TAG As String = "solar"
    Const THERM_FLDR_TAG As String = "thermal"
    Const WATER_FLDR_TAG As String = "water"
    Const RESVR_FLDR_TAG As String = "reservoir"

    ' Enables class to suppress asking user multiple times if files should be imported when they exist
    Private _lastOverwriteResp As OperationResult = OperationResult.NOTSHOWN

    ''' <summary>
    ''' Runs once, before the class is first used, so DATA_DIRS is filled before any import looks up
    ''' a folder.
    ''' </summary>
    Shared Sub New()
        DATA_DIRS.Add(WATER_FLDR_TAG, Driver.MakeDemandDataDirectory())
        DATA_DIRS.Add(LOAD_FLDR_TAG, Driver.MakeLoadDataDirectory())
        DATA_DIRS.Add(HYDRO_FLDR_TAG, Driver.MakeHydroDataDirectory())
        DATA_DIRS.Add(THERM_FLDR_TAG, Driver.MakeThermalLoadDataDirectory())
        DATA_DIRS.Add(SOLAR_FLDR_TAG, Driver.MakeSolarDataDirectory())
        DATA_DIRS.Add(WIND_FLDR_TAG, Driver.MakeWindDataDirectory())
        DATA_DIRS.Add(RESVR_FLDR_TAG, Driver.MakeReservoirDataDirectory())
    End Sub
    Public Sub New()
        MyBase.New(Nothing)
    End Sub


    ''' <summary>
    ''' Satisfies IImporter by handing back the exporter base's format group, so both directions
    ''' report the same format.
    ''' </summary>
    Private ReadOnly Property ImportFileFormatGroup As FileFormatGroup Implements IImporter.FileFormatGroup
        Get
            Return Me.FileFormatGroup
        End Get
    End Property

    ''' <summary>
    ''' Returns early with an empty log when there are no data files and the user declines.
    ''' Otherwise the model is saved before zipping, because ZipAllFiles reads the .mbf back from
    ''' disk.
    ''' </summary>
    Public Overloads Overrides Function Export(toFile As String) As Logging.Log

        Dim outLog As New Log
        Dim dataFiles = GatherAllDataFiles()

        Dim resp = CheckForUnnecessaryExport(dataFiles, outLog)
        If (resp <> OperationResult.YES) Then Return outLog

        Const BIN_EXT As String = ".mbf"
        ' The model file sits beside the target with the same base name, for example
        ' C:\work\site.mpf becomes C:\work\site.mbf.
        Dim binFilePath As String = IO.Path.ChangeExtension(toFile, BIN_EXT)

        ' 1) Export model file first
        Dim ser As New MyBinSer(binFilePath)
        ser.Save("INPUT", Driver.INSTANCE, Nothing)

        ' 2) Export everything else to zip
        ZipAllFiles(toFile, binFilePath, dataFiles)

        Return outLog

    End Function


    Public Function Import(fromFile As String) As Logging.Log _
    Implements Serialization.IImporter.Import

        Dim outLog As New Log()

        SetCurrent(0, "Importing from " + fromFile, True)

        Dim folder As String = ""

        ' Each import starts with a fresh overwrite answer. With no input handler, YESTOALL makes
        ' every existing data file be replaced without asking. With a handler, NOTSHOWN makes the
        ' first existing file prompt.
        _lastOverwriteResp =
            If(OnNeedImportUserInputEvent Is Nothing,
               OperationResult.YESTOALL,
               OperationResult.NOTSHOWN)

        ' FileMode.Open makes a missing archive throw here. The Using blocks close both streams
        ' even if an entry throws, for example from EnsureInsideFolder.
        Using zipToOpen As New FileStream(fromFile, FileMode.Open)
            Using zis As New ZipInputStream(zipToOpen)

                ' 1) Unpack model file first
                Dim fromZE As ZipEntry = zis.GetNextEntry()
                Do Until fromZE Is Nothing

                    ' The extension test is case-sensitive, so only entries ending exactly in
                    ' ".mbf" are treated as the model file. If the archive holds several, the path
                    ' of the last one is kept.
                    If (IO.Path.GetExtension(fromZE.Name) = ".mbf") Then
                        ' The model file goes into the archive's own directory, and its full path
                        ' comes back in folder. Loading is deferred, because the forward-only zip
                        ' stream must first be drained of the remaining entries.
                        folder = ExtractModelFile(zis, fromZE, IO.Path.GetDirectoryName(fromFile), outLog)
                    Else
                        ReadResourceFile(zis, fromZE, outLog)
                    End If

                    fromZE = zis.GetNextEntry()  ' next, please...
                Loop

            End Using
        End Using

        ' 2) Ensure we've located the model file
        If Not String.IsNullOrEmpty(folder) Then DeserializeModelFile(folder, outLog)

        SetCurrent(100, "Done", True)
        Return outLog

    End Function


    ''' <summary>
    ''' Any nonzero count returns YES without asking. With no data files the user is asked, and any
    ''' answer other than YES makes Export stop.
    ''' </summary>
    Protected Function CheckForUnnecessaryExport(dataFiles As Dictionary(Of String, HashSet(Of String)),
                                                 errLog As Log) As OperationResult

        If (Me.CountDataFiles(dataFiles) > 0) Then Return OperationResult.YES

        Dim msgLog = New Log(LogCategories.Information,
                 "Your model does not use any externally stored data files." &
                 "  Therefore it is not necessary to export a project to share your full model." +
                 "  Synchronization of your specifications is handled automatically in the model file." +
                 "  Do you want to export a project file anyway?")

        Return MyBase.RaiseNeedUserInput(msgLog,
                                  Style.YES_NO,
                                  "Project File Export is Unnecessary",
                                  errLog)

    End Function


    ''' <summary>
    ''' Without a handler the answer is YES, so command-line imports proceed unprompted. Otherwise
    ''' the handler sets args.Response, which is returned as given.
    ''' </summary>
    Protected Function RaiseNeedImportUserInput(msgLog As Log,
                                                allowedResponses As Style,
                                                message As String,
                                                errLog As Log) As OperationResult

        If (Not OnNeedImportUserInputEvent Is Nothing) Then

            Dim args As ImporterExporterInputArgs = New ImporterExporterInputArgs _
                                (msgLog, allowedResponses, message, errLog)

            RaiseEvent OnNeedImportUserInput(Me, args)
            Return args.Response

        Else
            Return OperationResult.YES
        End If

    End Function


    ''' <summary>
    ''' EnsureInsideFolder rejects names that climb out of fPath. For example, "..\other.mbf" under
    ''' C:\proj resolves to C:\other.mbf and throws InvalidDataException. An existing file of the
    ''' same name is replaced.
    ''' </summary>
    Protected Function ExtractModelFile(zipStream As ZipInputStream,
                                        fromZE As ZipEntry,
                                        fPath As String,
                                        errLog As Log) As String

        ' 1) Extract file, even overwriting per design
        Dim fileName As String = IO.Path.Combine(fPath, fromZE.Name)
        EnsureInsideFolder(fPath, fileName)
        ' 4096-byte buffer for StreamUtils.Copy. Copying stops at the end of the current zip
        ' entry.
        Dim buf() As Byte = New Byte(4095) {}

        Using fs As FileStream = File.Create(fileName)
            StreamUtils.Copy(zipStream, fs, buf)
        End Using

        RaiseEvent BinaryFileExtracted(Me, New SingleValueEventArgs(Of String)(fileName))

        Return fileName

    End Function


    ''' <summary>
    ''' Resolution errors are switched off while loading and switched back on in Finally, so a
    ''' failed Load does not leave the Driver ignoring them afterwards. The GUI is then given a
    ''' chance to handle unresolved specifications.
    ''' </summary>
    Protected Sub DeserializeModelFile(fileName As String,
                                       errLog As Log)

        Dim ser As New MyBinSer(fileName)
        ' No backup copy is made of the just-extracted file.
        ser.MakeBackups = False

        BindSubMonitorable(ser, 80, True)

        ' 1) Don't store resolution errors - just ignore and overwrite
        Driver.INSTANCE.StoreResolveErrors = False

        Try
            ' 2) Force whatever is on disk to Driver singleton
            ser.Load("INPUT", Driver.INSTANCE, errLog)
        Finally
            ' 3) Resume storing resolution errors
            Driver.INSTANCE.StoreResolveErrors = True
        End Try
        ManageUnresolvedSpecifications(errLog)

        RaiseEvent BinaryFileRead(Me, New SingleValueEventArgs(Of String)(fileName))
        errLog.AddEntry(LogCategories.Information,
                            "Unpacked binary input file " + fileName, Nothing)

    End Sub


    ''' <summary>
    ''' An entry named "wind/site.csv" splits into folder "wind" and file "site.csv", which lands at
    ''' DATA_DIRS("wind")\site.csv. This relies on the "tag/name" layout that ZipAllFiles writes.
    ''' </summary>
    Protected Sub ReadResourceFile(zipStream As ZipInputStream,
                                   fromZE As ZipEntry,
                                   errLog As Log)

        ' 0) Get file path from stored file name
        Dim di As String = IO.Path.GetDirectoryName(fromZE.Name)
        Dim fileName As String = IO.Path.GetFileName(fromZE.Name)
        Dim finalPath As String = IO.Path.Combine(DATA_DIRS(di), fileName)
        EnsureInsideFolder(DATA_DIRS(di), finalPath)

        Dim buf() As Byte = New Byte(4095) {}

        ' 1) Make sure file to imported does not exist *or* user allows overwrite
        Dim askAboutOverwrite As Boolean = _lastOverwriteResp <> OperationResult.YESTOALL
        Dim fileExists As Boolean = File.Exists(finalPath)
        Dim guiIsRunning As Boolean = Not OnNeedImportUserInputEvent Is Nothing

        ' If model is being imported via command line, we can overwrite by default,
        ' as the user would have already been consulted via the import file selection dialog
        If (askAboutOverwrite _
            AndAlso _lastOverwriteResp <> OperationResult.NOTOALL) Then

            If (fileExists) Then

                ' File exists on machine
                If (guiIsRunning) Then

                    Dim msgLog = New Log(LogCategories.Error,
                                "File " & fileName & " already exists on your computer.  Press ""Yes"" to replace or ""No"" to skip.")

                    _lastOverwriteResp = RaiseNeedImportUserInput(msgLog,
                                                                           Style.YES_NO_YESTOALL_NOTOALL,
                                                                           "Duplicate Data Files Found",
                                                                           errLog)

                End If

            End If

        End If

        ' 2) Write from stream
        If (Not fileExists OrElse (_lastOverwriteResp = OperationResult.YES) _
            OrElse _lastOverwriteResp = OperationResult.YESTOALL) Then

            Using fs As FileStream = File.Create(finalPath)
                StreamUtils.Copy(zipStream, fs, buf)
            End Using

            errLog.AddEntry(LogCategories.Information,
                                "Unpacked resource file " + finalPath, Nothing)

        Else ' Skip it
            errLog.AddEntry(LogCategories.Information,
                                "Skipped unpacking of resource file " + finalPath, Nothing)
        End If

    End Sub


    ''' <summary>
    ''' The model goes in at the archive root, under its file name and with a comment. Each data
    ''' file goes in as "tag/filename", which is the form ReadResourceFile expects when importing.
    ''' </summary>
    Protected Sub ZipAllFiles(toFile As String,
                           binFilePath As String,
                           dataFiles As Dictionary(Of String, HashSet(Of String)))

        Dim fswStream As New FileStream(toFile, FileMode.Create)
        Dim zipStream As New ZipOutputStream(fswStream)

        ' SharpZipLib compression level on its 0–9 scale.
        zipStream.SetLevel(6)

        Try

            ZipFile(zipStream, binFilePath, IO.Path.GetFileName(binFilePath), "Primary Model File")

            For Each dirEntry As KeyValuePair(Of String, HashSet(Of String)) In dataFiles
                For Each fPath As String In dirEntry.Value
                    ZipFile(zipStream, fPath, dirEntry.Key & "/" & IO.Path.GetFileName(fPath))
                Next
            Next

        Finally  ' Make sure these are done *no matter what*, otherwise zip file never releases
            zipStream.CloseEntry()
            zipStream.Flush()
            fswStream.Flush()
            zipStream.Close()
            fswStream.Close()
        End Try

    End Sub


    ''' <summary>
    ''' Totals the sizes of all sets. For example, load with 2 paths, wind with 1 and the rest empty
    ''' gives 3.
    ''' </summary>
    Protected Function CountDataFiles(dataFiles As Dictionary(Of String, HashSet(Of String))) As Integer

        Return dataFiles.Sum(Function(v) v.Value.Count)

    End Function


    ''' <summary>
    ''' Collects the stored file paths per folder tag. The load set takes files from the site's load
    ''' sections and from the microgrid sizing sections. Only five tags are filled here, although
    ''' DATA_DIRS knows seven.
    ''' </summary>
    Protected Function GatherAllDataFiles() As Dictionary(Of String, HashSet(Of String))

        Dim loadFiles As New HashSet(Of String)(24)
        Dim windFiles As New HashSet(Of String)(24)
        Dim solarFiles As New HashSet(Of String)(24)
        Dim hydroFiles As New HashSet(Of String)(24)
        Dim thermFiles As New HashSet(Of String)(24)

        Dim modelSite = Driver.INSTANCE.Site
        For Each loadSect As ILoadSection In modelSite.LoadSections(True)
            For Each load As LoadDataWithTier In loadSect.LoadDataSets
                StoreFilePath(load, loadFiles)
            Next
        Next

        For Each loadSect As ILoadSection In Driver.INSTANCE.MicrogridSizingCapability.LoadSections
            For Each load As LoadDataWithTier In loadSect.LoadDataSets
                StoreFilePath(load, loadFiles)
            Next
        Next

        ' Collect all site-stored data files
        For Each wind As WindResource In modelSite.WindResources()
            StoreFilePath(wind, windFiles)
        Next

        For Each solar As SolarResource In modelSite.SolarResources()
            StoreFilePath(solar, solarFiles)
        Next

        For Each hydro As HydroResource In modelSite.HydroResources()
            StoreFilePath(hydro, hydroFiles)
        Next

        For Each therm As ThermalLoad In modelSite.ThermalLoads()
            StoreFilePath(therm, thermFiles)
        Next

        ' Package data files into a hash table to zip up
        Dim dataFiles As New Dictionary(Of String, HashSet(Of String))(7)

        dataFiles.Add(LOAD_FLDR_TAG, loadFiles)
        dataFiles.Add(WIND_FLDR_TAG, windFiles)
        dataFiles.Add(HYDRO_FLDR_TAG, hydroFiles)
        dataFiles.Add(SOLAR_FLDR_TAG, solarFiles)
        dataFiles.Add(THERM_FLDR_TAG, thermFiles)

        Return dataFiles
    End Function

    ''' <summary>
    ''' Only raised when a handler exists. The response is not used, so the handler must do its work
    ''' during the event.
    ''' </summary>
    Private Sub ManageUnresolvedSpecifications(errLog As Log)

        If (Not OnNeedImportUserInputEvent Is Nothing) Then

            Dim msgLog = New Log(LogCategories.Information, "Process Unresolved Specs")
            RaiseNeedImportUserInput(msgLog, Style.OK, "Process Unresolved Specs", errLog)

        End If

    End Sub

#Region " Helper Methods "

    ''' <summary>
    ''' Both paths are made absolute, and a trailing separator is added to the base so that
    ''' "C:\data" does not accept "C:\database\x". An empty base means the current directory. The
    ''' prefix comparison ignores case.
    ''' </summary>
    Private Shared Sub EnsureInsideFolder(baseDir As String, filePath As String)

        Dim baseFull As String = IO.Path.GetFullPath(If(String.IsNullOrEmpty(baseDir), ".", baseDir))
        If Not baseFull.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) Then
            baseFull &= IO.Path.DirectorySeparatorChar
        End If

        Dim targetFull As String = IO.Path.GetFullPath(filePath)
        If Not targetFull.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) Then
            Throw New InvalidDataException("Project file entry " & filePath & " lies outside of " & baseFull)
        End If

    End Sub

    ''' <summary>
    ''' Each entry is stamped with the current time. The source file is copied in 4096-byte chunks
    ''' and closed after the copy.
    ''' </summary>
    Private Shared Sub ZipFile(zipStream As ZipOutputStream,
                               fPath As String,
                               entryName As String,
                               Optional comment As String = "")

        Dim buf() As Byte = New Byte(4095) {}
        Dim e As New ZipEntry(entryName)

        e.DateTime = DateTime.Now
        e.Comment = comment

        zipStream.PutNextEntry(e)

        Using fsWtr As FileStream = File.OpenRead(fPath)
            StreamUtils.Copy(fsWtr, zipStream, buf)
        End Using

    End Sub

    ''' <summary>
    ''' Resources with no stored configuration are skipped, so only externally stored data
    ''' contributes paths.
    ''' </summary>
    Private Shared Sub StoreFilePath(from As SiteDataResource,
                                     into As HashSet(Of String))

        If from IsNot Nothing AndAlso from.StoredConfiguration IsNot Nothing Then

            into.Add(from.StoredConfiguration.FilePath)
        End If

    End Sub

    ''' <summary>
    ''' Same rule for load data sets. The overload exists because LoadDataWithTier is a separate
    ''' type from SiteDataResource.
    ''' </summary>
    Private Shared Sub StoreFilePath(from As LoadDataWithTier,
                                     into As HashSet(Of String))

        If from IsNot Nothing AndAlso from.StoredConfiguration IsNot Nothing Then
            into.Add(from.StoredConfiguration.FilePath)
        End If

    End Sub

#End Region

End Class
