' Keeps an ordered list of wizard tree entries, a tester for each and the last log each tester
' produced. Entries come from calls or from text lines of the form caption,content,depth, and
' every insert or removal raises AddedEntry or RemovedEntry followed by PropertyChanged for
' "Entries". Entries with empty content act as headings: navigation skips them and their test logs
' are not merged into the overall result. Nesting is positional, with an entry's children being
' the unbroken run of following entries that have a greater depth.
Option Strict On

Imports Common.Identified
Imports Common.Collections
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Util
Imports Common.GUI.Util
Imports Common.Exceptions
Imports System.IO

Public Class WizardTreeManager
  Implements System.ComponentModel.INotifyPropertyChanged

  Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
  Public Event AddedEntry As Events.UtilFuncs.EventHandler(Of WizardTreeManager, ModifiedListEventArgs(Of WizardTreeEntry))
  Public Event RemovedEntry As Events.UtilFuncs.EventHandler(Of WizardTreeManager, ModifiedListEventArgs(Of WizardTreeEntry))

  ''' <summary>
  ''' List order is display order, and the depths of neighbouring entries define the tree.
  ''' </summary>
  Private ReadOnly _entries As New List(Of WizardTreeEntry)(20)
  Private ReadOnly _testers As New Dictionary(Of WizardTreeEntry, IWizardGridEntryTester)(20, UniquelyIdentifiedComparer(Of WizardTreeEntry).INSTANCE)
  ''' <summary>
  ''' Filled by TestEntry; cleared whole by TestAllEntries and per entry when its tester changes or
  ''' it is removed.
  ''' </summary>
  Private ReadOnly _logCache As New Collections.Dictionary(Of WizardTreeEntry, Log)(20, UniquelyIdentifiedComparer(Of WizardTreeEntry).INSTANCE)
  Private _testingEnabled As Boolean = True

  '|--------------------------|
  '|    ENTRY MANIPULATION    |
  '\--------------------------/
  Public Function AddEntry(ByVal caption As String, ByVal content As String, depth As Integer, Optional ByVal tag As Object = Nothing, Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
    Return InsertEntry(caption, content, depth, _entries.Count, tag, tester)
  End Function
  Public Function AddEntry(entry As WizardTreeEntry, Optional tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
    Return InsertEntry(entry, _entries.Count, tester)
  End Function


  Public Function InsertEntry(ByVal caption As String, ByVal content As String, depth As Integer,
                              index As Integer, Optional ByVal tag As Object = Nothing,
                              Optional ByVal tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
    Return InsertEntry(New WizardTreeEntry(caption, content, depth, tag), index, tester)
  End Function
  Public Function InsertEntry(entry As WizardTreeEntry, index As Integer, Optional tester As IWizardGridEntryTester = Nothing) As WizardTreeEntry
    ' Insert throws for an index below 0 or above Count before anything else changes, so a bad
    ' index leaves no tester and raises no event.
    _entries.Insert(index, entry)

    'Establish a default tester if one is not given if necessary.
    'See what the purpose of the entry is in determining what the default tester should be.
    If tester Is Nothing Then
      ' Content entries default to a tester that does nothing, while heading entries get a
      ' categorical tester in INDICATE mode.
      If IsContentEntry(entry) Then
        tester = New NullEntryTester()
      Else
        tester = New CategoricalEntryTester(CategoricalEntryTester.BehaviorEnum.INDICATE)
      End If
    End If
    If tester Is Nothing Then tester = New NullEntryTester()
    'Set the tester to the one requested to be used.
    _testers(entry) = tester

    ' Raised only after the entry and its tester are both stored, so handlers can already read the
    ' tester.
    RaiseEvent AddedEntry(Me, New ModifiedListEventArgs(Of WizardTreeEntry)(index, entry))
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Entries"))
    Return entry
  End Function

  Public Function RemoveEntries(ByVal entries As IEnumerable(Of WizardTreeEntry)) As Integer
    If entries Is Nothing Then Return 0
    Dim toReturn As Integer = 0
    For Each ent As WizardTreeEntry In entries
      ' Counts only entries actually found; listing one present entry twice adds 1, because the
      ' second pass no longer finds it.
      toReturn += If(RemoveEntry(ent), 1, 0)
    Next
    Return toReturn
  End Function

  Public Function RemoveEntry(ByVal entry As WizardTreeEntry) As Boolean
    ' Nothing converts to start index 0, so the whole list is searched using Equals, which matches
    ' on GUID.
    Dim index As Integer = _entries.IndexOf(entry, Nothing)
    If (index >= 0) Then
      Return RemoveEntry(index)
    End If
    ' An entry missing from the list still has any stale tester and log dropped, but no event is
    ' raised.
    _testers.Remove(entry)
    _logCache.Remove(entry)
    Return False
  End Function
  Public Function RemoveEntry(ByVal atIndex As Integer) As Boolean
    ' An out-of-range index throws here before any state changes.
    Dim toRemove = _entries(atIndex)
    _entries.RemoveAt(atIndex)
    _testers.Remove(toRemove)
    _logCache.Remove(toRemove)
    RaiseEvent RemovedEntry(Me, New ModifiedListEventArgs(Of WizardTreeEntry)(atIndex, toRemove))
    RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Entries"))
    Return True
  End Function

  Public Sub ClearEntries()
    While _entries.Count > 0
      ' Removing from the end raises one RemovedEntry per entry, each with the current last index.
      RemoveEntry(_entries(_entries.Count - 1))
    End While
  End Sub

  Public ReadOnly Property Entries As IReadOnlyList(Of WizardTreeEntry)
    Get
      ' Returns the live list itself, so callers see later additions and removals.
      Return _entries
    End Get
  End Property


  ''' <summary>
  ''' Shared by all managers, and it is shown only while WillShow allows it.
  ''' </summary>
  Protected Shared ReadOnly MMEmptyCaption As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, _
                                                            "Empty caption detected:", String.Empty, 250, True, False, "Empty Caption")
  Protected Function ParseEntry(ByVal from As String, Optional ByVal delim As Char = ","c) As WizardTreeEntry
    ' Text after # is dropped, so a blank or comment-only line gives Nothing and a field cannot
    ' contain #.
    Dim commentIndex As Integer = from.IndexOf("#"c)
    If commentIndex >= 0 Then from = from.Substring(0, commentIndex)
    from = from.Trim()

    If String.IsNullOrEmpty(from) Then Return Nothing
    Dim parts() As String = from.Split(delim)
    ' A delimiter inside a field yields a fourth part and throws; e.g. "Intro, intro.txt, 0 # top"
    ' gives caption Intro, content intro.txt and depth 0.
    If parts.Length <> 3 Then Throw New ApplicationError("An incorrect number of fields was detected when parsing a string in an attempt to create a WizardTreeEntry.  Expected 3 and received " & parts.Length.ToString() & " (" & from & "). ")
    For i = 0 To parts.Length - 1
      parts(i) = parts(i).Trim()
    Next
    Dim depth As Integer = 0
    ' Any integer is accepted, negatives included.
    If Not Integer.TryParse(parts(2), depth) Then Throw New ApplicationError("Unable to interpret the 3rd field """ & parts(2).ToString() & """ as an integer when parsing the values for the creation of a new WizardTreeEntry.")

    ' An empty caption is allowed but warned about, while empty content simply makes a heading
    ' entry.
    If String.IsNullOrEmpty(parts(0)) AndAlso MMEmptyCaption.WillShow Then
      MMEmptyCaption.Show(New Log(LogCategories.Warning, "An empty caption was received for the wizard entry for content """ & parts(1) & """.  The associated entry in the wizard tree will be blank."))
    End If
    Return New WizardTreeEntry(parts(0), parts(1), depth, Nothing)
  End Function


  Public Sub ReadEntries(ByVal fromFile As String, Optional ByVal append As Boolean = False)
    If Not File.Exists(fromFile) Then Throw New ApplicationError("An attempt was made to open a wizard tree entry file """ & fromFile & """ that does not exist.")
    ' Using closes the file even when a line fails to parse and the exception propagates.
    Using tr As TextReader = File.OpenText(fromFile)
      ReadEntries(tr, append)
    End Using
  End Sub


  Public Function ReadEntries(ByVal tr As TextReader, Optional ByVal append As Boolean = False) As TextReader
    ' This clears the list through ClearEntries, so RemovedEntry events are raised and the old
    ' testers and logs are dropped.
    If Not append Then ClearEntries()
    Dim nextEntry As WizardTreeEntry
    ' Reads line by line while Peek reports another character; Peek returns -1 at end of input.
    While tr.Peek() > 0
      nextEntry = ParseEntry(tr.ReadLine())
      ' Each parsed entry gets the default tester and raises the usual add events.
      If nextEntry IsNot Nothing Then AddEntry(nextEntry)
    End While
    Return tr
  End Function


  '|----------------------------|
  '|    CHECKING AVAILABILITY   |
  '\----------------------------/
  Public Enum MoveDirection As Byte
    [Next] = 0
    Previous = 1
    ''' <summary>
    ''' Forward and Backwards are aliases with the same values as Next and Previous.
    ''' </summary>
    Forward = [Next]
    Backwards = Previous
  End Enum

  Public Function GetFirstAvailable(ByVal atOrAfter As WizardTreeEntry, ByVal moveDir As MoveDirection) As WizardTreeEntry
    ' "Available" means non-empty content; an available start entry is returned itself, otherwise
    ' the search moves past it.
    If atOrAfter IsNot Nothing AndAlso atOrAfter.Content.Length > 0 Then Return atOrAfter
    ' Value 0 is Next; with a Nothing start, Next scans from the first entry and Previous from the
    ' last.
    Return If(moveDir = 0, GetNextEntry(atOrAfter), GetPreviousEntry(atOrAfter))
  End Function

  Public Function GetFirstAvailable(ByVal atOrAfter As Integer, ByVal moveDir As MoveDirection) As WizardTreeEntry
    ' An out-of-range index gives Nothing, which makes the scan start at the beginning or the end.
    Return GetFirstAvailable(GetEntryAt(atOrAfter), moveDir)
  End Function

  Public Function GetFirstAvailableIndex(ByVal atOrAfter As WizardTreeEntry, ByVal moveDir As MoveDirection) As Integer
    Return GetIndexOf(GetFirstAvailable(atOrAfter, moveDir))
  End Function

  Public Function GetFirstAvailableIndex(ByVal atOrAfter As Integer, ByVal moveDir As MoveDirection) As Integer
    Return GetIndexOf(GetFirstAvailable(atOrAfter, moveDir))
  End Function

  Public Function GetFirstEntry() As WizardTreeEntry
    Return GetNextEntry(Nothing)
  End Function

  Public Function GetFirstEntryIndex() As Integer
    Return _entries.IndexOf(GetFirstEntry(), Nothing)
  End Function

  Public Function GetNextEntry(ByVal after As WizardTreeEntry) As WizardTreeEntry
    ' An entry not in the list gives IndexOf -1, plus 1 is 0, so it behaves like Nothing and the
    ' scan starts at the beginning.
    Dim index As Integer = If(after Is Nothing, 0, _entries.IndexOf(after, Nothing) + 1)
    If index = -1 OrElse index >= _entries.Count Then Return Nothing
    For i As Integer = index To _entries.Count - 1
      ' Headings are skipped; with contents "", "b", "", GetNextEntry(Nothing) returns the second
      ' entry and GetNextEntry of that entry returns Nothing.
      If _entries(i).Content.Length > 0 Then Return _entries(i)
    Next
    Return Nothing
  End Function

  Public Function GetNextEntryIndex(ByVal after As WizardTreeEntry) As Integer
    Dim toReturn As WizardTreeEntry = GetNextEntry(after)
    If toReturn Is Nothing Then Return -1
    Return _entries.IndexOf(toReturn, Nothing)
  End Function
  Public Function GetNextEntryIndex(ByVal after As Integer) As Integer
    ' An out-of-range index becomes Nothing, so the result is the index of the first content
    ' entry.
    Return GetNextEntryIndex(GetEntryAt(after))
  End Function


  Public Function GetLastEntry() As WizardTreeEntry
    Return GetPreviousEntry(Nothing)
  End Function


  Public Function GetLastEntryIndex() As Integer
    Dim toReturn As WizardTreeEntry = GetLastEntry()
    If toReturn Is Nothing Then Return -1
    Return _entries.IndexOf(toReturn, Nothing)
  End Function

  Public Function GetPreviousEntry(ByVal before As WizardTreeEntry) As WizardTreeEntry
    ' An unknown entry gives -1 minus 1 = -2 and returns Nothing, and a start at index 0 gives -1
    ' with the same result.
    Dim index As Integer = If(before Is Nothing, _entries.Count - 1, _entries.IndexOf(before, Nothing) - 1)
    If index < 0 Then Return Nothing
    For i = index To 0 Step -1
      If _entries(i).Content.Length > 0 Then Return _entries(i)
    Next
    Return Nothing
  End Function

  Public Function GetPreviousEntryIndex(ByVal before As WizardTreeEntry) As Integer
    Dim toReturn As WizardTreeEntry = GetPreviousEntry(before)
    If toReturn Is Nothing Then Return -1
    Return _entries.IndexOf(toReturn, Nothing)
  End Function
  Public Function GetPreviousEntryIndex(ByVal before As Integer) As Integer
    Return GetPreviousEntryIndex(GetEntryAt(before))
  End Function

  Public Function GetEntryAt(ByVal index As Integer) As WizardTreeEntry
    ' Bounds are checked so callers get Nothing instead of an exception.
    If index < 0 OrElse index >= _entries.Count Then Return Nothing
    Return _entries(index)
  End Function

  Public Function GetIndexOf(ByVal entry As WizardTreeEntry) As Integer
    If entry Is Nothing Then Return -1
    Return _entries.IndexOf(entry, Nothing)
  End Function


  Public Function GetSubEntries(ByVal ofEnt As WizardTreeEntry) As IReadOnlyList(Of WizardTreeEntry)
    Dim range As Util.Range(Of Integer) = GetSubEntryRange(ofEnt)
    ' Nothing means ofEnt is not in this manager.
    If range Is Nothing Then Return New List(Of WizardTreeEntry)()
    Dim toReturn As New List(Of WizardTreeEntry)(range.Upper - range.Lower + 1)
    ' A (-1,-1) range means the entry has no children, so the list stays empty.
    If range.Lower > -1 AndAlso range.Upper > -1 Then
      For i = range.Lower To range.Upper : toReturn.Add(_entries(i)) : Next
    End If
    Return toReturn
  End Function
  Public Function GetSubEntryRange(ByVal ofEnt As WizardTreeEntry) As Util.Range(Of Integer)
    ' With depths 0,1,2,1,0 the entry at index 0 has range 1..3 and the one at index 1 has range
    ' 2..2.
    Dim index As Integer = GetIndexOf(ofEnt)
    If index = -1 Then Return Nothing
    Dim thisDepth As Integer = ofEnt.Depth

    Dim subIndex As Integer = index + 1
    ' (-1,-1) marks an entry that is present but has no children, unlike Nothing, which marks an
    ' entry that is absent.
    If subIndex >= _entries.Count Then Return New Util.Range(Of Integer)(-1, -1, False)
    If _entries(subIndex).Depth <= thisDepth Then Return New Util.Range(Of Integer)(-1, -1, False)

    ' When no shallower entry follows, the loop ends with subIndex = Count, making Upper the last
    ' index.
    For subIndex = subIndex + 1 To _entries.Count - 1
      If _entries(subIndex).Depth <= thisDepth Then Exit For
    Next
    Return New Util.Range(Of Integer)(index + 1, subIndex - 1, False)
  End Function


  '|----------------------|
  '|    ENTRY TESTING:    |
  '\----------------------/
  Default Public Property Tester(ByVal ofEntry As WizardTreeEntry) As IWizardGridEntryTester
    Get
      Dim toReturn As IWizardGridEntryTester = Nothing
      ' Nothing when no tester is registered for the entry.
      If Not _testers.TryGetValue(ofEntry, toReturn) Then Return Nothing
      Return toReturn
    End Get
    Set(ByVal value As IWizardGridEntryTester)
      ' Only entries in the list can be given a tester; setting Nothing makes TestEntry return an
      ' empty log.
      If Not _entries.Contains(ofEntry) Then Throw New ArgumentException("Attempt to set tester of entry " & ofEntry.ToString() & " failed.  The entry is not present in this manager.")
      _testers(ofEntry) = value
      ' The cached log came from the old tester, so it is dropped.
      _logCache.Remove(ofEntry)
    End Set
  End Property

  Public Function TestAllEntries(Optional ByVal errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Clearing first means every entry is tested afresh; with testing disabled the cache is left
    ' empty.
    _logCache.Clear()
    If Not _testingEnabled Then Return errLog

    For Each ent As WizardTreeEntry In _entries
      Dim subLog As Log = Nothing
      If Not _logCache.TryGetValue(ent, subLog) Then subLog = TestEntry(ent)
      ' Headings are tested and cached too, but only the logs of content entries are merged.
      If IsContentEntry(ent) Then
        errLog.Merge(subLog)
      End If
    Next

    Return errLog
  End Function
  Public Function TestEntry(ByVal entry As WizardTreeEntry) As Log
    If Not _testingEnabled Then Return New Log()
    Dim tester As IWizardGridEntryTester = Me(entry)
    If tester Is Nothing Then Return New Log()
    Dim newLog As Log = tester.TestEntry(entry, Me)
    ' Cached so LastTestLog can return it without retesting.
    _logCache(entry) = newLog
    Return newLog
  End Function

  '|-----------------------------|
  '|    GENERAL SETTINGS/INFO    |
  '\-----------------------------/
  Public ReadOnly Property LastTestLog(ByVal ofEnt As WizardTreeEntry) As Log
    Get
      Dim toReturn As Log = Nothing
      ' Nothing when the entry has not been tested since the cache was last cleared.
      _logCache.TryGetValue(ofEnt, toReturn)
      Return toReturn
    End Get
  End Property

  ''' <summary>
  ''' When update is True a change reruns TestAllEntries, so disabling testing also empties the log
  ''' cache.
  ''' </summary>
  Public Property EnableTesting(Optional ByVal update As Boolean = True) As Boolean
    Get
      Return _testingEnabled
    End Get
    Set(ByVal value As Boolean)
      ' Setting the current value does nothing and triggers no retest.
      If value = _testingEnabled Then Return
      _testingEnabled = value
      If update Then TestAllEntries()
    End Set
  End Property


  Protected Function IsContentEntry(ByVal entry As WizardTreeEntry) As Boolean
    ' Null and empty content are both headings; the entry constructor already turns null into
    ' empty.
    Return (Not String.IsNullOrEmpty(entry.Content))
  End Function


End Class


''' <summary>
''' Testers receive the manager along with the entry, so a tester can look at other entries, such as
''' the entry's sub-entries.
''' </summary>
Public Interface IWizardGridEntryTester

  Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Log

End Interface
