Imports MDT
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Logging
Imports Common.Reflection
Imports Common.Serialization

Namespace Global.MDT
  ''' <summary>
  ''' Common base for both the stored load configurations
  ''' </summary>
  Public MustInherit Class StoredTimePeriodDataSet
    Inherits Common.Entities.Entity

#Region " EVENTS "

    ''' <summary>
    ''' Occurs when changing <see cref="FilePath"/> begins.
    ''' </summary>
    Public Event ChangingFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredTimePeriodDataSet, Common.Events.ModifyingValueEventArgs(Of String))
    ''' <summary>
    ''' Occurs after changing <see cref="FilePath"/> completes
    ''' but before the <see cref="ChangedFilePath"/> event is fired.
    ''' </summary>
    '''<remarks>This can be used by undo containers who need to perform "checkpointing" functions </remarks>
    Public Event AfterChangingFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredTimePeriodDataSet, Common.Events.ModifyingValueEventArgs(Of String))
    ''' <summary>
    ''' Occurs after  <see cref="FilePath"/> has changed.
    ''' </summary>
    Public Event ChangedFilePath As Common.Events.UtilFuncs.EventHandler(Of StoredTimePeriodDataSet, Common.Events.ModifiedValueWithUndoEventArgs(Of String))
    ''' <summary>
    ''' Occurs when an attempt to change <see cref="FilePath"/> is canceled.
    ''' </summary>
    Public Event ChangeFilePathCanceled As Common.Events.UtilFuncs.EventHandler(Of StoredTimePeriodDataSet, Common.Events.ModifyValueCanceledEventArgs(Of String))


#End Region

#Region " LOGGING DATA "

    ''' <inheritdoc/>
    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
      MyBase.GetEntryPrototypes(into)
      into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    Private Shared ReadOnly LOGENTMGR As New Common.Logging.LogEntryManager(Of Integer)(GetType(StoredTimePeriodDataSet), False)

    Private Enum ERRS As Integer
      FILE_NOT_FOUND_ERR
      FILE_NOT_FOUND_WARN
    End Enum

    ''' <summary>
    ''' Registers all log entry types of this class with <paramref name="reg"/>.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
      Entity.RegisterAllLogEntries(reg)
      LOGENTMGR.RegisterAllEntries(reg)

    End Sub

    Shared Sub New()
      'This is separate so that if future prototypes are added for new versions, the ordering will
      'be preserved.
      LOGENTMGR.Prototype(ERRS.FILE_NOT_FOUND_ERR) =
        MakePrototype(LogCategories.Error,
              "File {0} for {1} cannot be found.",
              "The data file for a stored load configuration cannot be found.  If this profile was created on a different machine then the indicated data file must be retrieved and put into the proper location on this machine.  Otherwise, if the data file was moved or removed, it must be retrieved for this profile to be usable.",
              New String() {"The file in which this load configuration is stored (which cannot be found).",
                            "The type and name of this stored load configuration."
                           })

      'This is separate so that if future prototypes are added for new versions, the ordering will
      'be preserved.
      LOGENTMGR.Prototype(ERRS.FILE_NOT_FOUND_WARN) =
        MakePrototype(LogCategories.Warning,
              "File {0} for {1} cannot be found.",
              "The data file for a stored load configuration cannot be found.  If this profile was created on a different machine then the indicated data file must be retrieved and put into the proper location on this machine.  Otherwise, if the data file was moved or removed, it must be retrieved for this profile to be usable.",
              New String() {"The file in which this load configuration is stored (which cannot be found).",
                            "The type and name of this stored load configuration."
                           })

      LOGENTMGR.AssertEntityType(GetType(StoredTimePeriodDataSet))

    End Sub

#End Region

#Region " STATIC MEMBER DECLARATIONS "

    Private Shared ReadOnly FILEPATH_PROP As Reflection.PropertyInfo = GetType(StoredTimePeriodDataSet).GetProperty(FILE_PATH_TAG, Type.EmptyTypes)

#End Region


#Region " CONST MEMBER DECLARATIONS "

#Region " serialization tags "

    Private Const FILE_PATH_TAG As String = "FilePath"
    Private Const NOTES_TAG As String = "Notes"
    Private Const LOAD_DAT_TAG As String = "LoadData"
    Private Const INTERVAL_TAG As String = "Interval"
    Private Const INT_UNITS_TAG As String = "IntervalUnits"
    Private Const PERIOD_TAG As String = "Period"
    Private Const PER_UNITS_TAG As String = "PeriodUnits"

#End Region

 #End Region


#Region " MEMBER VARIABLES "

    Private _filePath As String

    Private _Interval As Integer = 1
    Private _IntervalUnits As Common.Time.TimeAccumulation.Units = Common.Time.TimeAccumulation.Units.MINUTES
    Private _Period As Integer = 15
    Private _PeriodUnits As Common.Time.TimeAccumulation.Units = Common.Time.TimeAccumulation.Units.DAYS
    Private _LoadData As IList(Of Double)

#End Region

#Region " PROPERTIES "

    ''' <summary>
    ''' Get/set interval
    ''' </summary>
    Public Property Interval As Integer
      Get
        Return _Interval
      End Get
      Set(value As Integer)
        _Interval = value
      End Set
    End Property

    ''' <summary>
    ''' Get/set interval units
    ''' </summary>
    Public Property IntervalUnits As Common.Time.TimeAccumulation.Units
      Get
        Return _IntervalUnits
      End Get
      Set(value As Common.Time.TimeAccumulation.Units)
        _IntervalUnits = value
      End Set
    End Property

    ''' <summary>
    ''' Get/set period
    ''' </summary>
    Public Property Period As Integer
      Get
        Return _Period
      End Get
      Set(value As Integer)
        _Period = value
      End Set
    End Property

    ''' <summary>
    ''' Get/set period units
    ''' </summary>
    Public Property PeriodUnits As Common.Time.TimeAccumulation.Units
      Get
        Return _PeriodUnits
      End Get
      Set(value As Common.Time.TimeAccumulation.Units)
        _PeriodUnits = value
      End Set
    End Property

    ''' <summary>
    ''' Get/Set load data
    ''' </summary>
    Public Property LoadData As IList(Of Double)
      Get
        Return _LoadData
      End Get
      Set(value As IList(Of Double))
        _LoadData = value
      End Set
    End Property

    ''' <summary>
    ''' Get/set load configuration file's path
    ''' </summary>
    <Common.Events.EventAffiliatedValue>
    Public Property FilePath As String
      Get
        Return Me._filePath
      End Get
      Set(value As String)
        Me.FilePath(New Common.Undoing.UndoPack("")) = value
      End Set
    End Property

    ''' <summary>
    ''' Get/set load configuration file's path
    ''' </summary>
    Public WriteOnly Property FilePath(undos As Common.Undoing.IUndoPack) As String
      Set(value As String)
        Me.UndoManager.ExecuteUndoablePropertyChange _
        (Me, "File Path", Me._filePath, value,
         Me.ChangingFilePathEvent,
         Me.AfterChangingFilePathEvent,
         Me.ChangedFilePathEvent,
         Me.ChangeFilePathCanceledEvent,
         Sub(s As String)
           Me.RaisePropertyChanged(s)
         End Sub, FILEPATH_PROP,
         "file path change",
         Common.Entities.UtilFuncs.BuildChangeDescription("File Path", Me, Me._filePath, value),
         undos, Nothing, True)
      End Set
    End Property


    ''' <summary>
    ''' True if any configuration data has been loaded from a file.
    ''' </summary>
    ''' <value>True if any configuration data has been loaded from a file, 
    ''' false otherwise</value>
    Public Overridable ReadOnly Property IsConfigurationDataLoaded As Boolean
      Get
        'the EnclosingFile is also a data member read in
        'but it's read when they directory listing is
        'constructed.
        Return Me.LoadData IsNot Nothing
      End Get
    End Property
#End Region

#Region " CONSTRUCTORS "

    Public Sub New()
      MyBase.New("", True, True)
    End Sub

    Public Sub New(fPath As String)
      MyBase.New(IO.Path.GetFileNameWithoutExtension(fPath), True, True)
      Me._filePath = fPath
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy">object to copy</param>
    ''' <param name="copyUID">True to copy <paramref name="copy">s</paramref> UUID,
    '''  False otherwise.</param>
    Public Sub New(copy As StoredTimePeriodDataSet, Optional copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      Me._filePath = copy._filePath
      Me.Interval = copy.Interval
      Me.IntervalUnits = copy.IntervalUnits
      Me.Period = copy.Period
      Me.PeriodUnits = copy.PeriodUnits
      Me.LoadData = copy.LoadData
    End Sub


#End Region

#Region " METHODS "

    ''' <summary>
    ''' Copies the period and interval settings of <paramref name="fromLS"/> into this.
    ''' </summary>
    Public Sub TakePeriodAndInterval(fromLS As ILoadContainer)
      Me.Interval = fromLS.Interval
      Me.IntervalUnits = fromLS.IntervalUnits
      Me.Period = fromLS.Period
      Me.PeriodUnits = fromLS.PeriodUnits
    End Sub

    ''' <summary>
    ''' Copies the period and interval settings of this into <paramref name="toLS"/>.
    ''' </summary>
    Public Sub GivePeriodAndInterval(toLS As ILoadContainer, Optional undos As Common.Undoing.IUndoPack = Nothing,
                                     Optional fireResizeAtEnd As Boolean = True)
      toLS.SetPeriodAndInterval(Me.Period, Me.PeriodUnits, Me.Interval, Me.IntervalUnits, undos, fireResizeAtEnd)
    End Sub

    ''' <summary>
    ''' Copies the period and interval settings of this into <paramref name="toLS"/>.
    ''' </summary>
    Public Sub GivePeriodAndInterval(toLS As ThermalLoad, Optional undos As Common.Undoing.IUndoPack = Nothing,
                                     Optional fireResizeAtEnd As Boolean = True)
      toLS.SuspendPropertyChangeEvents()
      toLS.SuspendDataResizing()
      Try
        toLS.Interval(undos) = Me.Interval
        toLS.IntervalUnits(undos) = Me.IntervalUnits
        toLS.Period(undos) = Me.Period
        toLS.PeriodUnits(undos) = Me.PeriodUnits
      Finally
        toLS.ResumePropertyChangeEvents(New String() {INTERVAL_TAG, INT_UNITS_TAG, PERIOD_TAG, PER_UNITS_TAG})
        toLS.ResumeDataResizing(fireResizeAtEnd)
      End Try
    End Sub

#Region " EQUALITY "

    Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim other As StoredTimePeriodDataSet = TryCast(obj, StoredTimePeriodDataSet)
      Return other IsNot Nothing AndAlso Me = other
    End Function

    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      Dim otherSet As StoredTimePeriodDataSet = TryCast(other, StoredTimePeriodDataSet)
      If otherSet Is Nothing Then Return False
      If Not MyBase.Equals(other, idMap) Then Return False
      If Me._filePath <> otherSet._filePath OrElse
        Me.Interval <> otherSet.Interval OrElse
        Me.IntervalUnits <> otherSet.IntervalUnits OrElse
        Me.Period <> otherSet.Period OrElse
        Me.PeriodUnits <> otherSet.PeriodUnits Then
        Return False
      End If
      Return Common.Collections.UtilFuncs.ItemListEquality(Me.LoadData, otherSet.LoadData, Nothing)
    End Function

    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      Dim otherSet As StoredTimePeriodDataSet = TryCast(other, StoredTimePeriodDataSet)
      If otherSet Is Nothing Then Return False
      If Not MyBase.NonGUIDEquals(other) Then Return False
      If Me._filePath <> otherSet._filePath OrElse
        Me.Interval <> otherSet.Interval OrElse
        Me.IntervalUnits <> otherSet.IntervalUnits OrElse
        Me.Period <> otherSet.Period OrElse
        Me.PeriodUnits <> otherSet.PeriodUnits Then
        Return False
      End If
      Return Common.Collections.UtilFuncs.ItemListEquality(Me.LoadData, otherSet.LoadData, Nothing)
    End Function

    Public Shared Operator =(o1 As StoredTimePeriodDataSet, o2 As StoredTimePeriodDataSet) As Boolean
      If o1 Is o2 Then Return True
      If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
      If o1._filePath <> o2._filePath OrElse
        o1.Interval <> o2.Interval OrElse
        o1.IntervalUnits <> o2.IntervalUnits OrElse
        o1.Period <> o2.Period OrElse
        o1.PeriodUnits <> o2.PeriodUnits Then
        Return False
      End If
      Return Common.Collections.UtilFuncs.ItemListEquality(o1.LoadData, o2.LoadData, Nothing)
    End Operator

    Public Shared Operator <>(o1 As StoredTimePeriodDataSet, o2 As StoredTimePeriodDataSet) As Boolean
      Return Not (o1 = o2)
    End Operator

#End Region

#Region " SERIALIZATION "
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      into.AddString(FILE_PATH_TAG, Me._filePath)

      'notice we do not serialize the load data since this is done in a separate
      'file

      Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      Me._filePath = ExtractString(from, FILE_PATH_TAG, "", errLog, Me.StringID, "")

      Return errLog

    End Function

    ''' <summary>
    ''' Loads only the notes of this stored load configuration from the file
    ''' denoted by <see cref="FilePath"/>.
    ''' </summary>
    Public Function LoadNotesOnly(Optional errLog As Log = Nothing,
                          Optional treatAsError As Boolean = True) As Log
      ValidateLog(errLog)

      Dim result As Log = Me.CheckFileExists(, treatAsError)
      errLog.Merge(result)

      If result.IsEmpty = False Then Return errLog


      Dim lastArchive As Common.Serialization.Archive = New Archive
      Try
        'first, serialize in the load resources archive
        'unfortunately we have to serialize the entire 
        'formatted file into an archive, then
        'extract out the data we want.  The reason being
        'is that the SiteData object is embedded in
        'serialized 'form in the data file and in addition
        'to wanting to load the data, we also need to 
        'know what exactly was serialized -- especially
        'when the type does not match the type in the app
        Dim outputFile As New IO.FileStream(Me.FilePath, IO.FileMode.Open, IO.FileAccess.Read)
        Dim bfSer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

        Try
          bfSer.Binder = New Driver.CustomSerializationBinder
          lastArchive.ReadFormatted(bfSer, outputFile)
        Finally
          outputFile.Close()
        End Try

        'The stored load configuration is written to file as a 
        'ArchiveNodeImpl with a SiteDataResource child 

        Dim profileROA As ArchiveNodeImpl = lastArchive.FirstNodeOfType(GetType(StoredTimePeriodDataSet), False)
        If profileROA Is Nothing Then
          Throw New Exception("No stored load configuration node found in " & Me.FilePath)
        End If

        Return Me.LoadNotesOnly(profileROA, errLog)

      Catch ex As Exception
        errLog.AddEntry(LogCategories.Error, "An error occurred when opening " & Me.FilePath &
                        " reading " & Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False), Nothing)

      End Try

      Return errLog
    End Function


    ''' <summary>
    ''' Deserializes the notes for the  stored load profile from the archive output
    ''' node 'arcFile' into this
    ''' </summary>
    Public Function LoadNotesOnly(from As IInputArchiveNode, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      Me.Notes = ExtractString(from, NOTES_TAG, String.Empty, Nothing, "", "")

      Return errLog

    End Function


    ''' <summary>
    ''' True to fail to with an error if the file denoted by <see cref="FilePath"/>
    ''' cannot be found, false to count such a failure as just a warning.
    ''' </summary>
    Public Function LoadConfigurationData(Optional errLog As Log = Nothing,
                                          Optional treatAsError As Boolean = True) As Log
      ValidateLog(errLog)

      If Me.IsConfigurationDataLoaded = True Then Return errLog

      Dim result As Log = Me.CheckFileExists(, treatAsError)
      errLog.Merge(result)

      If result.IsEmpty Then
        Dim outputFile As New IO.FileStream(Me.FilePath, IO.FileMode.Open, IO.FileAccess.Read)
        Dim bfSer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim lastArchive As New Common.Serialization.Archive
        Dim profileROA As IInputArchiveNode

        Try
          bfSer.Binder = New Driver.CustomSerializationBinder
          lastArchive.ReadFormatted(bfSer, outputFile)
        Finally
          outputFile.Close()
        End Try

        'The stored load configuration is written to file as a 
        'ArchiveNodeImpl with a SiteDataResource child 

        profileROA = lastArchive.FirstNodeOfType(GetType(StoredTimePeriodDataSet), False)
        If profileROA Is Nothing Then
          Throw New Exception("No stored load configuration node found in " & Me.FilePath)
        End If

        Dim sda As IInputArchiveNode =
          profileROA.FirstChildOfType(GetType(SiteDataResource), False)
        If sda IsNot Nothing Then profileROA = sda

        Return LoadConfigurationData(profileROA, errLog)
      End If

      Return errLog
    End Function

    ''' <summary>
    ''' This either checks to see that the file denoted by <see cref="FilePath"/> exists.
    ''' </summary>
    ''' <returns>errLog</returns>
    Public Overridable Function CheckFileExists(Optional errLog As Log = Nothing,
                                                 Optional treatAsError As Boolean = True) As Log
      ValidateLog(errLog)

      Dim errToUse As ERRS = If(treatAsError, ERRS.FILE_NOT_FOUND_ERR, ERRS.FILE_NOT_FOUND_WARN)

      If String.IsNullOrEmpty(Me.FilePath) OrElse
        IO.File.Exists(Me.FilePath) = False Then
        LOGENTMGR.AddEntryIf(errToUse, errLog, Me, Driver.LogEntryRegistry, Me.FilePath, GetTypeAndIDString)
      End If

      Return errLog
    End Function

    ''' <summary>
    ''' This either checks to see that the file denoted by <see cref="FilePath"/> exists.
    ''' </summary>
    ''' <returns>errLog</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
      errLog = MyBase.VerifyUsability(errLog)

      Me.CheckFileExists(errLog, True)

      Return errLog
    End Function

    ''' <summary>
    ''' Deserializes the data for this stored load profile from the archive
    ''' node 'from'.
    ''' </summary>
    Public Overridable Function LoadConfigurationData(from As IInputArchiveNode,
                                                      Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      If Me.IsConfigurationDataLoaded = True Then Return errLog

      Me.Notes = ExtractString(from, NOTES_TAG, String.Empty, Nothing, "", "")

      Dim dat As IEnumerable(Of Double) = Nothing
      For Each tg As String In RegularPeriodDataEntity.DATA_TAGS
        dat = ExtractObject(Of IEnumerable(Of Double))(from, tg,
                                    Nothing, Nothing, "", "")
        If dat IsNot Nothing Then Exit For
      Next
      If dat Is Nothing Then dat = New List(Of Double)
      Me.LoadData = New ObservableBindingListWithUndo(Of Double)(dat, 0, SortType.AUTO)

      Me.Interval = ExtractInt32(from, INTERVAL_TAG, 1, errLog, Me.StringID, "")
      Me.IntervalUnits = ExtractByte(from, INT_UNITS_TAG, Common.Time.TimeAccumulation.Units.MINUTES, errLog, Me.StringID, "")
      Me.Period = ExtractInt32(from, PERIOD_TAG, 15, errLog, Me.StringID, "")
      Me.PeriodUnits = ExtractByte(from, PER_UNITS_TAG, Common.Time.TimeAccumulation.Units.DAYS, errLog, Me.StringID, "")


      Return errLog
    End Function

    ''' <summary>
    ''' This loads configuration data from a thoroughly deserialized <see cref="SiteDataResource"/>.
    ''' </summary>
    ''' <param name="from">The source from which we get the data.</param>
    Public Overridable Function LoadConfigurationData(from As SiteDataResource, Optional errLog As Log = Nothing) As Log
      Me.Notes = from.Notes
      Me.LoadData = from.LoadDataList
      Me.Interval = from.Interval
      Me.IntervalUnits = from.IntervalUnits
      Me.Period = from.Period
      Me.PeriodUnits = from.PeriodUnits

      Return ValidateLog(errLog)
    End Function

    Public Overridable Function SaveConfigurationData(into As IOutputArchiveNode, Optional errLog As Log = Nothing) As Log
      ValidateLog(errLog)

      If String.IsNullOrEmpty(Me.Notes) = False Then
        into.AddString(NOTES_TAG, Me.Notes)
      End If

      If Common.Collections.UtilFuncs.IsNullOrEmpty(Me.LoadData) = False Then
        into.AddObject(LOAD_DAT_TAG, Me.LoadData)
      End If

      into.AddInt32(INTERVAL_TAG, Me.Interval)
      into.AddByte(INT_UNITS_TAG, CByte(Me.IntervalUnits))
      into.AddInt32(PERIOD_TAG, Me.Period)
      into.AddByte(PER_UNITS_TAG, CByte(Me.PeriodUnits))


      Return errLog
    End Function

#End Region


#End Region

  End Class

End Namespace
