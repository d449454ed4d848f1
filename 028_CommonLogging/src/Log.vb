Imports System.Drawing
Imports Common.Collections
Imports Common.Util.UtilFuncs
Imports Common.Collections.UtilFuncs

''' <summary> A collection(<seealso cref="IEnumerable"/>) of <seealso cref="LogEntry"/>'s and operations in validating, reading, writing, parsing and converting such. </summary>
<Serializable> Public Class Log : Implements IEnumerable(Of LogEntry), Runtime.Serialization.ISerializable
#Region "Common"
''' <summary>
''' One shared instance is returned for every empty query, so those calls allocate nothing.
''' </summary>
<NonSerialized>
Private Shared ReadOnly EMPTY_ENTRY_LIST As IReadOnlyCollection(Of LogEntry) = New List(Of LogEntry)
#End Region

''' <summary> Event raised when a new entry has been added to the log collection. </summary>
<NonSerialized>
Public Event AddedEntry As BinarySub(Of Log, LogEntryEventArgs)
''' <summary> Event raised when an entry has been removed from the log collection. </summary>
<NonSerialized>
Public Event RemovedEntry As BinarySub(Of Log, LogEntryEventArgs)
''' <summary> Event raised when the <see cref="Icon"/> has been changed. </summary>
<NonSerialized>
Public Event ChangedIcon As BinarySub(Of Log, ModifiedIconEventArgs)

#Region "locking"
<NonSerialized>
Private ReadOnly _entryLock As New System.Threading.ReaderWriterLockSlim(System.Threading.LockRecursionPolicy.SupportsRecursion)

''' <summary>
''' timeout is in milliseconds, and -1 waits indefinitely. ReaderWriterLockSlim is thread-affine, so
''' each lock must be released on the thread that took it.
''' </summary>
Public Sub LockForReading(Optional timeout As Integer = -1)
	If Not _entryLock.TryEnterReadLock(timeout) Then Throw New TimeoutException()
End Sub

Public Sub ReleaseReadingLock()
	_entryLock.ExitReadLock()
End Sub

Public Sub LockForWriting(Optional timeout As Integer = -1)
	If Not _entryLock.TryEnterWriteLock(timeout) Then Throw New TimeoutException()
End Sub

Public Sub ReleaseWritingLock()
	_entryLock.ExitWriteLock()
End Sub
#End Region

#Region "State Members"
Private _entries As LinkedList(Of LogEntry)()
Private _ico As Icon
<NonSerialized>
Private _img As Bitmap
Private _uData As Object
Private _defLevel As LoggingLevels = LoggingLevels.All
''' <summary>
''' _count must always equal the total number of entries across all category lists. Many members
''' check _count = 0 before touching _entries, because _entries stays Nothing until the first add.
''' </summary>
Private _count As Integer = 0
Private _customIcons As List(Of Icon)
#End Region

#Region "Misc"
''' <summary> A standard 16x16 blank icon that, if a custom blank icon is not provided, is used ambiguously when 
''' an image was expected but was not </summary>
<NonSerialized>
Public Shared ReadOnly BLANK_ICON As Icon = My.Resources.Blank16x16
<NonSerialized>
	Public Shared ReadOnly BLANK_IMG As Bitmap = My.Resources.Blank16x16.ToBitmap()
#End Region

#Region "Properties & logging checks"

Public Function WillLog(cat As LogCategories) As Boolean
	Return CSByte(cat) >= _defLevel
End Function

Public Function WillLog(who As Object, cat As LogCategories) As Boolean
	Return CSByte(cat) >= _defLevel
End Function

Public Function WillLog(level As LoggingLevels) As Boolean
	Return level >= _defLevel
End Function

Public Function WillLog(who As Object, level As LoggingLevels) As Boolean
	Return level >= _defLevel
End Function

Public Function WillLog(ent As LogEntry) As Boolean
	Return CSByte(ent.Category) >= _defLevel
End Function

Public Function WillLog(who As Object, ent As LogEntry) As Boolean
	Return CSByte(ent.Category) >= _defLevel
End Function

''' <summary> Wether or not to log if no logging levels are overriden with <see cref="DefaultLoggingLevel"/>
''' Models the default level of verbosity in logging. <br/>
''' Reccomend "Information" 
''' </summary>
Public Property DefaultLoggingLevel As LoggingLevels
	Get
		Return _defLevel
	End Get
	Set(value As LoggingLevels)
		_defLevel = value
	End Set
End Property

Public ReadOnly Property MostSeriousEntryCategory As LogCategories
	Get
		_entryLock.EnterReadLock()
		Try
			If _count = 0 Then Return LogCategories.Information
			' The order of LogEntry.Categories decides which category counts as most serious. The
			' first category with entries wins, and an empty log reports Information.
			For Each cat In LogEntry.Categories
				If Not Common.Collections.UtilFuncs.IsNullOrEmpty(_entries(cat)) Then Return cat
			Next
			Return LogCategories.Information
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property
#End Region

#Region "Display"
''' <summary> Returns, or sets, the single override icon to display, or null to return to default. </summary>
''' <seealso cref="IconImage"/>
Public Property Icon As Icon
	Get
		_entryLock.EnterReadLock()
		Try
			If _ico IsNot Nothing Then Return _ico
			If Me.IsEmpty() Then Return BLANK_ICON
			Return Me.Icon(MostSeriousEntryCategory)
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
	Set(value As Icon)
		_entryLock.EnterWriteLock()
		Try
			Dim was As Icon = Icon
			' The comparison is against the effective icon, override or derived, so ChangedIcon
			' fires only on a real change.
			If value Is was Then Return
			_ico = value
			_img = Nothing
			' Only the override is cached, at 16x16. Setting Nothing clears the cache so the icon
			' is derived from the entries again.
			If value IsNot Nothing Then _img = ToImage(value, 16, 16)
			RaiseEvent ChangedIcon(Me, New ModifiedIconEventArgs(was, value))
		Finally
			_entryLock.ExitWriteLock()
		End Try
	End Set
End Property

''' <summary> Returns either...<br/> 
''' 1.	The single override icon as a 16x16 bitmap if it was set and the 16x16 icon properly fetched<br/>
''' 2.	The best representation of the <see cref="Item"/> list, generally the highest <see cref="LogCategories.Category"/>'s icon 
''' in a 16x16 bitmap, or null if the log is empty(<seealso cref="IsEmpty"/>) (unless a custom BLANK_IMG class is set)</summary>
''' <seealso cref="Icon"/>
Public ReadOnly Property IconImage As Bitmap
	Get
		' An upgradeable read lock lets the getter take the write lock below to fill the _img
		' cache. Only one thread at a time can hold the upgradeable lock.
		_entryLock.EnterUpgradeableReadLock()
		Try
			' _img is only ever set while an override icon exists, so this cache never holds a
			' category-derived image.
			If _img IsNot Nothing Then Return _img ' Already have it
			If _ico Is Nothing Then
				If _count = 0 Then Return BLANK_IMG ' Nothing better to show
				Dim highestCat = MostSeriousEntryCategory
				' Not cached, so a later entry of a more serious category shows its own icon at
				' once.
				Return ToImage(Icon(highestCat), 16, 16) ' Return most serious icon, no caching
			Else
				_entryLock.EnterWriteLock() : _img = ToImage(Icon, 16, 16) : _entryLock.ExitWriteLock()
				Return _img
			End If
		Finally
			_entryLock.ExitUpgradeableReadLock()
		End Try
	End Get
End Property

''' <summary> Returns a scaled value of <see cref="IconImage"/> to the specifications </summary>
Public ReadOnly Property IconImage(width As Integer, height As Integer) As Bitmap
	Get
		' We won't try to cache something this infrequent
		'    N.B. - "IconImage" is preferably accessed at size 16x16 mostly for Forms/Controls, 
		'    ...but "IconImage(w, h)" we are accssing in a missc place for printing or maybe to convert to PDF or XML or somthing rare
		'    ...no ReadWaiting Upgrade-Writting lock needed
		If width = 16 AndAlso height = 16 Then Return Me.IconImage
		_entryLock.EnterReadLock()
		Try
			If _img IsNot Nothing Then Return ResizeImage(_img, width, height)
			If _ico Is Nothing Then
				If _count = 0 Then
					Return ResizeImage(BLANK_IMG, width, height)
				Else
					' Scales the 16x16 category bitmap rather than redrawing from the icon.
					Return ResizeImage(LogEntry.IconImage(MostSeriousEntryCategory, 16, 16), width, height)   ' Compute on the spot
				End If
			Else
					Return ToImage(Icon, width, height)   ' Compute on the spot
			End If
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property
#End Region

#Region "Custom Icons List stuffs"
Public Property Icon(forCat As LogCategories) As Icon
	Get
		If _customIcons Is Nothing Then Return LogEntry.Icon(forCat)
		' Slots are indexed by category value, and a Nothing slot falls back to the default icon.
		Return If(_customIcons(forCat), LogEntry.Icon(forCat))
	End Get
	Set(value As Icon)
		ValidateCustomIconList()
		_customIcons(forCat) = value
		_entryLock.EnterReadLock()
		Try
			' An icon equal to the category default is stored on the entries as Nothing rather
			' than as that default instance.
			Dim nwIco As Icon = If(value Is LogEntry.Icon(forCat), Nothing, value)
			For Each e In Entries(forCat) : e.Icon = nwIco : Next
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Set
End Property
#End Region

#Region "Read/Write"
''' <summary> Returns a list of all entries in this log of the given type. </summary>
''' <param name="ofType">The <seealso cref="Category"/> to return entries of.<br/></param>
''' <remarks>Guarenteed not to return null value. </remarks>
Public ReadOnly Property Entries(ofType As LogCategories) As IReadOnlyCollection(Of LogEntry)
	Get
		_entryLock.EnterReadLock()
		Try
			If _entries Is Nothing Then Return EMPTY_ENTRY_LIST
			' This is the stored list itself, not a snapshot. It reflects adds and removes made
			' after the lock is released.
			Entries = _entries(ofType)
			If Entries Is Nothing Then Return EMPTY_ENTRY_LIST
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns all entries in this log of the given types. </summary>
''' <param name="ofTypes">The <seealso cref="LogCategories"/>(s) to return entries of.<br/></param>
''' <remarks>Guarenteed not to return null value. </remarks>
Public ReadOnly Property Entries(ParamArray ofTypes As LogCategories()) As IEnumerable(Of LogEntry)
	Get
		Return Entries(DirectCast(ofTypes, IEnumerable(Of LogCategories)))
	End Get
End Property
''' <summary> Returns all entries in this log of the given types. </summary>
''' <param name="ofTypes">The <seealso cref="LogCategories"/>(s) to return entries of.<br/></param>
''' <remarks>Guarenteed not to return null value. </remarks>
Public ReadOnly Property Entries(ofTypes As IEnumerable(Of LogCategories)) As IEnumerable(Of LogEntry)
	Get
		_entryLock.EnterReadLock()
		Try
			If _count = 0 Then Return EMPTY_ENTRY_LIST
			Dim rVal As New MultiCollectionView(Of LogEntry)
			For Each cat In ofTypes
				If _entries(cat) IsNot Nothing Then rVal.Add(_entries(cat))
			Next
			Entries = rVal
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns all entries in this log. </summary>
Public ReadOnly Property AllEntries As IReadOnlyCollection(Of LogEntry)
	Get
		_entryLock.EnterReadLock()
		Try
			If _count = 0 Then Return EMPTY_ENTRY_LIST
			Return New MultiCollectionView(Of LogEntry)(_entries.Where(Function(x) x IsNot Nothing))
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property
#End Region

#Region "Adding Entries"
''' <summary> Adds a new entry with the icon for the given category. </summary>
''' <returns> The created LogEntry, or LogEntry.NULL_ENTRY if adding was skipped because <paramref name="cat"/>
''' is less severe than <seealso cref="DefaultLoggingLevel"/>. </returns>
Public Function AddEntry(cat As LogCategories, msg As String, Optional tag As Object = Nothing) As LogEntry
	If Not WillLog(cat) Then Return LogEntry.NULL_ENTRY
	Return AddEntry(New LogEntry(cat, msg, Icon(cat), tag, Nothing))
End Function

Public Function AddCritical(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Critical, msg, tag)
End Function
Public Function AddError(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Error, msg, tag)
End Function
Public Function AddWarning(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Warning, msg, tag)
End Function
Public Function AddInformation(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Information, msg, tag)
End Function
Public Function AddRecommendation(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Recommendation, msg, tag)
End Function
Public Function AddTask(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Task, msg, tag)
End Function
Public Function AddVerbose(msg As String, Optional tag As Object = Nothing) As LogEntry
	Return AddEntry(LogCategories.Verbose, msg, tag)
End Function

''' <summary> Adds a new entry with the icon for the given category. </summary>
''' <returns> The created LogEntry, or LogEntry.NULL_ENTRY if adding was skipped because <paramref name="cat"/>
''' is less severe than <seealso cref="DefaultLoggingLevel"/>. </returns>
Public Function AddEntry(who As Object, cat As LogCategories, msg As String, Optional tag As Object = Nothing) As LogEntry
	If Not WillLog(who, cat) Then Return LogEntry.NULL_ENTRY
	Return AddEntry(New LogEntry(cat, msg, Icon(cat), tag, Nothing))
End Function

''' <summary> Adds this entry into the log's listing. Validation for null-ness and typeE differentation is also
''' performed before attempting an entry. </summary>
''' <returns> The entry if it was valid(not null and meet logging levels) and added, LogEntry.NULL_ENTRY otherwise. </returns>
Public Function AddEntry(entry As LogEntry) As LogEntry
	Return AddEntry(Nothing, entry)
End Function

''' <summary> Adds this entry into the log's listing. Validation for null-ness and typeE differentation is also
''' performed before attempting an entry. </summary>
''' <returns> The entry if it was valid(not null and meet logging levels) and added, LogEntry.NULL_ENTRY otherwise. </returns>
Public Function AddEntry(who As Object, entry As LogEntry) As LogEntry
	' Explicit entries are filtered by level too. NULL_ENTRY is returned instead of Nothing so the
	' result can always be dereferenced.
	If entry Is Nothing OrElse entry.IsNull OrElse Not WillLog(who, entry) Then Return LogEntry.NULL_ENTRY
	_entryLock.EnterWriteLock()
	Try
		ValidateEntryList(entry.Category).AddLast(entry)
		_count += 1
		' Handlers run on the adding thread while the write lock is still held. They may call back
		' into this log through recursion, but other threads wait until the handlers return.
		RaiseEvent AddedEntry(Me, New LogEntryEventArgs(entry))
		Return entry
	Finally
		_entryLock.ExitWriteLock()
	End Try
End Function

''' <summary> Merges the <paramref name="other"/> log into this log and returns this log </summary>
Public Function AddEntry(other As Log) As Log
	Return Merge(other)
End Function

''' <summary> Merges the <paramref name="other"/> log into this log and returns this log </summary>
Public Function AddEntry(who As Object, other As Log) As Log
	Return Merge(who, other)
End Function
#End Region

#Region "Removing Entries"

''' <summary> Removes the log entry </summary>
''' <remarks> Best to be used directly after querying </remarks>
Public Function RemoveEntry(entry As LogEntry) As Boolean
	_entryLock.EnterWriteLock()
	Try
		If _count = 0 Then Return False
		' A category's list exists only after its first entry is added.
		If _entries(entry.Category) Is Nothing Then Return False
		' LinkedList.Remove drops only the first entry equal to the argument.
		Dim didRem = _entries(entry.Category).Remove(entry)
		If didRem Then
			_count -= 1
			RaiseEvent RemovedEntry(Me, New LogEntryEventArgs(entry))
		End If
		Return didRem
	Finally
		_entryLock.ExitWriteLock()
	End Try
End Function

#End Region

Public Property UserData As Object
	Get
		Return _uData
	End Get
	Set(value As Object)
		_uData = value
	End Set
End Property

#Region "Merging."
Public Function Merge(ParamArray other As Log()) As Log
	' Nothing elements in the array are skipped by Merge(who, other).
	For Each l In other : Merge(who:=Nothing, other:=l) : Next
	Return Me
End Function

Public Function Merge(who As Object, other As Log) As Log
	' Merging a log into itself would enumerate a LinkedList while AddLast appends to it.
	' LinkedList enumeration throws when the list changes underneath it.
	If other Is Nothing OrElse other Is Me Then Return Me
	' The other log's entries are gathered under its read lock, which is released before this
	' log's write lock is taken.
	Dim gathered As New List(Of LogEntry)
	other._entryLock.EnterReadLock()
	Try
		If other._count = 0 Then Return Me
		For Each cat In LogEntry.Categories
			If other._entries(cat) Is Nothing Then Continue For
			gathered.AddRange(other._entries(cat))
		Next
	Finally
		other._entryLock.ExitReadLock()
	End Try
	_entryLock.EnterWriteLock()
	Try
		' Entries are shared by reference with the other log, unlike the copy constructor,
		' which clones them. Each entry still passes this log's WillLog filter and raises
		' AddedEntry.
		For Each e In gathered : AddEntry(who, e) : Next
		Return Me
	Finally
		_entryLock.ExitWriteLock()
	End Try
End Function
#End Region

#Region "Size and validation of size"
''' <summary> Returns the number of log entries in this list. </summary>
Public ReadOnly Property Count() As Integer
	Get
		_entryLock.EnterReadLock()
		Try
			Return _count
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns the number of entries in this list whose <seealso cref="Category"/> is 
''' <paramref name="ofType"/>. </summary>
Public ReadOnly Property Count(ofType As LogCategories) As Integer
	Get
		_entryLock.EnterReadLock()
		Try
			If _count = 0 OrElse _entries(ofType) Is Nothing Then Return 0
			Return _entries(ofType).Count
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns true if this log, ergo, has no entries(not including children) </summary>
Public ReadOnly Property IsEmpty As Boolean
	Get
		_entryLock.EnterReadLock()
		Try
			Return _count = 0
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns true if this log has critical or error(<seealso cref="LogEntry.Error"/>) entries </summary>
Public ReadOnly Property HasErrors As Boolean
	Get
		_entryLock.EnterReadLock()
		Try
			Return Me.HasEntriesOfType(LogCategories.Critical) OrElse
				Me.HasEntriesOfType(LogCategories.Error)
		Finally
			_entryLock.ExitReadLock()
		End Try
	End Get
End Property

''' <summary> Returns true if this log has warning entries. </summary>
Public ReadOnly Property HasWarnings As Boolean
	Get
		Return Me.HasEntriesOfType(LogCategories.Warning)
	End Get
End Property

''' <summary> Returns true if this log has entries of given type </summary>
Public ReadOnly Property HasEntriesOfType(eType As LogCategories) As Boolean
	Get
		Return Count(eType) > 0
	End Get
End Property
#End Region

#Region "Clearing."
Public Sub Clear()
	_entryLock.EnterWriteLock()
	Try
		If _count = 0 Then Return
		' The loop walks the array rather than the list, and removes from the tail through
		' RemoveEntry. This way RemovedEntry fires for each entry and _count stays in step. A For
		' Each over ll itself would throw when entries are removed.
		For Each ll In _entries
			If ll Is Nothing Then Continue For
			Do Until ll.Count = 0
				Me.RemoveEntry(ll.Last.Value)
			Loop
		Next
	Finally
		_entryLock.ExitWriteLock()
	End Try
End Sub
#End Region

#Region "Coverters"

Public Overrides Function ToString() As String
	Return ToString(False, -1)
End Function

Public Overloads Function ToString(maxEntries As Integer) As String
	Return ToString(False, maxEntries)
End Function

Public Overloads Function ToString(includeTags As Boolean) As String
	Return ToString(includeTags, -1)
End Function

Public Overloads Function ToString(includeTags As Boolean, maxEntries As Integer) As String
	If Count = 0 Then Return String.Empty
	' -1 means no limit. Any other negative value yields an empty string, and 0 prints only the "N
	' More ..." line.
	If maxEntries = -1 Then maxEntries = Integer.MaxValue
	If maxEntries < 0 Then Return String.Empty
	Dim rVal As New System.Text.StringBuilder
	Dim triggeredMax = False
	Dim remainingEnts = 0
	_entryLock.EnterReadLock()
	Try
		Dim cnt = 0
		For Each cat In LogEntry.Categories
			If _entries(cat) Is Nothing Then Continue For
			If triggeredMax Then remainingEnts += _entries(cat).Count : Continue For
			Dim catCount = 0
			For Each e In _entries(cat)
				' With maxEntries 3, two Error and four Warning entries give this result: both
				' errors and one warning are printed, then 4 - 1 = 3 is added, so the text ends
				' with "3 More ...".
				If cnt >= maxEntries Then _
				triggeredMax = True : remainingEnts += (_entries(cat).Count - catCount) : Exit For
				' Each entry is followed by a blank line. The final trim below removes the last
				' two line breaks, each Environment.NewLine long, when nothing is appended after
				' them.
				rVal.AppendLine(e.ToString(includeTags)).AppendLine()
				cnt += 1 : catCount += 1
			Next
		Next
	Finally
		_entryLock.ExitReadLock()
	End Try
	If remainingEnts > 0 Then
		rVal.Append(remainingEnts).Append(" More ...")
	ElseIf rVal.Length > 2 * Environment.NewLine.Length Then
		rVal.Length -= 2 * Environment.NewLine.Length
	End If
	Return rVal.ToString()
End Function
#End Region

#Region "Infra"
#Region "Serialization"
Public Sub GetObjectData(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext) Implements Runtime.Serialization.ISerializable.GetObjectData
	_entryLock.EnterReadLock()
	Try
		' These key names must match the ones read by the deserializing constructor. The lock,
		' events and cached bitmap are not written; _img is rebuilt on demand.
		info.AddValue("Entries", _entries, GetType(LinkedList(Of LogEntry)()))
		info.AddValue("Icon", _ico, GetType(Icon))
		info.AddValue("UserData", _uData, GetType(Object))
		info.AddValue("DefaultLevel", _defLevel, GetType(LoggingLevels))
		info.AddValue("Count", _count, GetType(Integer))
		info.AddValue("Icons", _customIcons, GetType(List(Of Icon)))
	Finally
		_entryLock.ExitReadLock()
	End Try
End Sub
#End Region
#End Region

#Region "IEnum Impl"
''' <summary>
''' Change detection relies on the AddedEntry and RemovedEntry events, because the log's lock is
''' held only briefly inside each Entries call, not across the whole enumeration.
''' </summary>
<Serializable> Private Class EntryEnumerator : Implements IEnumerator(Of LogEntry)
	<NonSerialized>
	Private _inUse As Boolean = False
	<NonSerialized>
	Private _listChanged As Boolean = False
	<NonSerialized>
	Private WithEvents myLog As Log
	<NonSerialized>
	Private _currCatEnum As IEnumerator(Of LogCategories)
	<NonSerialized>
	Private _currListEnum As IEnumerator(Of LogEntry)

	Public ReadOnly Property Current As LogEntry Implements IEnumerator(Of LogEntry).Current
		Get
			ValidateOperation()
			Return _currListEnum.Current
		End Get
	End Property

	''' <summary>
	''' _inUse stays True from the first MoveNext until the categories run out. Only changes made
	''' during that span make Current or MoveNext throw.
	''' </summary>
	Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
		ValidateOperation()
		_inUse = True
		Do Until _currListEnum.MoveNext()
			If Not _currCatEnum.MoveNext() Then _inUse = False : Return False
			' Entries never returns Nothing, so a category without a list yields an empty
			' enumerator and the loop moves on to the next category.
			_currListEnum = myLog.Entries(_currCatEnum.Current).GetEnumerator()
		Loop
		Return True
	End Function

	Public Sub Reset() Implements IEnumerator.Reset
		_inUse = False
		_listChanged = False
		_currCatEnum = LogEntry.Categories.GetEnumerator()
		If Not _currCatEnum.MoveNext() Then _currListEnum = Nothing : Return
		_currListEnum = myLog.Entries(_currCatEnum.Current).GetEnumerator()
	End Sub

	Private Sub ValidateOperation()
		If _inUse AndAlso _listChanged Then _
		Throw New InvalidOperationException("The list of entries in a log was modified during an active enumeration session.")
	End Sub

	Private ReadOnly Property Current_ As Object Implements IEnumerator.Current
		Get
			Return _currListEnum.Current
		End Get
	End Property

	''' <summary>
	''' Fires on whichever thread modified the log. Changes outside an active enumeration are
	''' ignored.
	''' </summary>
	Private Sub myLog_ChangedEntries(who As Log, what As LogEntryEventArgs) Handles myLog.AddedEntry, myLog.RemovedEntry
		If _inUse Then _listChanged = True
	End Sub

#Region "IDisposable Support"
	<NonSerialized>
	Private _disposedValue As Boolean = False ' To detect redundant calls

	' IDisposable
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not Me._disposedValue Then
			myLog = Nothing
		End If
		Me._disposedValue = True
	End Sub

	''' <summary>
	''' This code added by Visual Basic to correctly implement the disposable pattern.
	''' </summary>
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region

	Public Sub New(forLog As Log)
		' Assigning the WithEvents field subscribes the handler below. It must happen before any
		' enumeration starts, or changes would go unnoticed.
		myLog = forLog
		Reset()
	End Sub
End Class
#End Region

	Public Sub New()
		_entries = Nothing : _uData = Nothing
	End Sub

	Public Sub New(userData As Object)
		_entries = Nothing
		_uData = userData
	End Sub

	Public Sub New(defLogLev As LoggingLevels, Optional userData As Object = Nothing)
		_entries = Nothing
		_defLevel = defLogLev : _uData = userData
	End Sub

	Public Sub New(userData As Object, ParamArray initEntries As LogEntry())
		Me.New()
		_uData = userData
		For Each e In initEntries : Me.AddEntry(e) : Next
	End Sub

	Public Sub New(ParamArray initEntries As LogEntry())
		Me.New()
		For Each e In initEntries : Me.AddEntry(e) : Next
	End Sub

	Public Sub New(defLogLev As LoggingLevels, ParamArray initEntries As LogEntry())
		' The level is set before the initial entries are added, so they are filtered by it.
		Me.New(defLogLev)
		For Each e In initEntries : Me.AddEntry(e) : Next
	End Sub

	Public Sub New(userData As Object, defLogLev As LoggingLevels, ParamArray initEntries As LogEntry())
		Me.New(defLogLev, userData)
		For Each e In initEntries : Me.AddEntry(e) : Next
	End Sub

	Public Sub New(firstEntryCat As LogCategories, firstEntryTxt As String)
		Me.New : Me.AddEntry(firstEntryCat, firstEntryTxt)
	End Sub

	Public Sub New(userData As Object, firstEntryCat As LogCategories, firstEntryTxt As String)
		Me.New : _uData = userData : Me.AddEntry(firstEntryCat, firstEntryTxt)
	End Sub

	Public Sub New(defLogLev As LoggingLevels, firstEntryCat As LogCategories, firstEntryTxt As String)
		Me.New(defLogLev)
		Me.AddEntry(firstEntryCat, firstEntryTxt)
	End Sub

	Public Sub New(userData As Object, defLogLev As LoggingLevels, firstEntryCat As LogCategories, firstEntryTxt As String)
		Me.New(defLogLev, userData)
		Me.AddEntry(firstEntryCat, firstEntryTxt)
	End Sub

	''' <summary> Exact Copy </summary>
	Public Sub New(copy As Log)
		' Each entry is added as a clone, so the two logs do not share LogEntry objects.
		_entries = New LinkedList(Of LogEntry)(LogEntry.Categories.Count) {}
		If copy._customIcons IsNot Nothing Then
			ValidateCustomIconList()
			CopyTo(copy._customIcons, _customIcons)
		End If
		copy._entryLock.EnterReadLock()
		Try
			_uData = copy._uData
			_ico = copy._ico
			_defLevel = copy.DefaultLoggingLevel
			_count = copy._count
			If copy._count > 0 Then
				_entries = New LinkedList(Of LogEntry)(LogEntry.Categories.Count) {}
				For i = 0 To _entries.Length - 1
					If copy._entries(i) Is Nothing OrElse copy._entries(i).Count = 0 Then Continue For
					_entries(i) = New LinkedList(Of LogEntry)
					For Each e In copy._entries(i) : _entries(i).AddLast(e.Clone()) : Next
				Next
			End If
		Finally
			copy._entryLock.ExitReadLock()
		End Try
	End Sub

	''' <summary>
	''' Field initializers also run in this constructor, so the lock exists again. Each value is
	''' read on its own, so a missing or unreadable one falls back to a default instead of failing
	''' the whole object.
	''' </summary>
	Public Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
		Try : _entries = DirectCast(info.GetValue("Entries", GetType(LinkedList(Of LogEntry)())), LinkedList(Of LogEntry)())
		Catch
			_entries = New LinkedList(Of LogEntry)(LogEntry.Categories.Count) {}
		End Try
		Try
			_ico = DirectCast(info.GetValue("Icon", GetType(Icon)), Icon)
		Catch : _ico = Nothing : End Try
		Try
			_uData = info.GetValue("UserData", GetType(Object))
		Catch : _uData = Nothing : End Try
		Try
			_defLevel = DirectCast(info.GetValue("DefaultLevel", GetType(LoggingLevels)), LoggingLevels)
		Catch : _defLevel = LoggingLevels.All : End Try
		Try
			' When Count is absent it is rebuilt from the lists, to keep the _count invariant.
			_count = info.GetInt32("Count")
		Catch
			_count = 0
			For Each e In _entries : _count += e.Count : Next
		End Try
		Try
			_customIcons = DirectCast(info.GetValue("Icons", GetType(List(Of Icon))), List(Of Icon))
		Catch : End Try
	End Sub

	''' <summary> Returns a validated entry list to the given category. </summary>
	Private Function ValidateEntryList(cat As LogCategories) As LinkedList(Of LogEntry)
		' VB array bounds are upper bounds, so this allocates Count + 1 slots. Category values are
		' used directly as indexes.
		If _entries Is Nothing Then ReDim _entries(LogEntry.Categories.Count)
		If _entries(cat) Is Nothing Then _entries(cat) = New LinkedList(Of LogEntry)
		Return _entries(cat)
	End Function

	''' <summary> Asserts that <see cref="_customIcons"/> is initialized and large enough to hold all values. </summary>
	Private Sub ValidateCustomIconList()
		If _customIcons Is Nothing Then
			' Capacity alone does not allow indexing, so the list is filled with Nothing. A
			' Nothing slot means the category uses LogEntry's default icon.
			_customIcons = New List(Of Icon)(LogEntry.Categories.Count)
			For i = 1 To LogEntry.Categories.Count : _customIcons.Add(Nothing) : Next
		End If
	End Sub

	Private Shared Function ToImage(ico As Icon, width As Integer, height As Integer) As Bitmap
		' ToBitmap produces a new bitmap even when no scaling is needed.
		If ico.Height = height AndAlso ico.Width = width Then Return ico.ToBitmap()
		Dim rVal As New Bitmap(width, height)
		Using src = ico.ToBitmap(), g = Graphics.FromImage(rVal) : g.DrawImage(src, 0, 0, width, height) : End Using
		Return rVal
	End Function
	Private Shared Function ResizeImage(img As Bitmap, width As Integer, height As Integer) As Bitmap
		' At a matching size the same instance is returned. Callers may therefore receive the
		' cached _img or the shared BLANK_IMG itself.
		If img.Height = height AndAlso img.Width = width Then Return img
		Dim rVal As New Bitmap(width, height)
		Using g = Graphics.FromImage(rVal) : g.DrawImage(img, 0, 0, width, height) : End Using
		Return rVal
	End Function

	Public Shared Function IsNullOrEmpty(l As Log) As Boolean
		Return l Is Nothing OrElse l.Count = 0
	End Function

#Region "IEnumerable(Of LogEntry)"

	Public Function GetEnumerator() As IEnumerator(Of LogEntry) Implements IEnumerable(Of LogEntry).GetEnumerator
		Return New EntryEnumerator(Me)
	End Function

	Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
		Return GetEnumerator()
	End Function

#End Region

End Class
