Imports System.ComponentModel

Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Common.Exceptions

''' <summary>
''' Args that support cancelling with a reason described by one or more
''' log entries in the form of string.
''' </summary>
''' <remarks>This contains a log of entries so that an arbitrary
''' number of reasons for the cancel operation can be contained and those compose
''' the reason header and reason string that are returned.</remarks>
Public Class ReasonedCancelEventArgs
  Inherits CancelEventArgs

#Region " Reason & Context "

  ''' <summary>
  ''' Subject that opens the reason header, ahead of " was canceled".
  ''' </summary>
  Public Property Context As String
  Public Property BeenDisplayed As Boolean = False

#End Region  ' Reason & Context

#Region " Log "

  ''' <summary> The underlying log where we store the reasons we were canceled </summary>
  Private _log As Log

  ''' <summary>
  ''' Reading this property creates an empty log when none exists, so even a read has a side
  ''' effect. ToString and the reason builders read the field directly for that reason.
  ''' </summary>
  Public ReadOnly Property Log As Log
    Get
      Return VerifyLog()
    End Get
  End Property ' Log

#End Region  ' Log

#Region " CancelWithReason "

  ''' <summary> 
  ''' Sets the Cancel flag and adds the given reason entry 
  ''' to the log with the given category
  ''' </summary>
  ''' <param name="reason">What is the reason we're canceling this</param>
  ''' <param name="cat">What is the category of this reason?</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelWithReason(
      ByVal reason As String, Optional ByVal cat As LogCategories = LogCategories.Error
  ) As ReasonedCancelEventArgs
    ' Wraps the text in a LogEntry and goes through the entry overload, which always sets
    ' Cancel.
    Return CancelWithReason(New LogEntry(cat, reason))
  End Function ' CancelWithReason ( string (, LogCategories-opt ) ) As ReasonedCancelEventArgs

#End Region  ' CancelWithReason

#Region " CancelIfError "

  ''' <summary> 
  ''' If the provided entry is or has an error, set the Cancel flag and 
  ''' stuff the error entry 
  ''' into the Log.
  ''' </summary>
  ''' <param name="reason">The reason we're attempting to cancel</param>
  ''' <param name="cat">What category is this entry?  Defaults to error</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelIfError(
      ByVal reason As String, Optional ByVal cat As LogCategories = LogCategories.Error
  ) As ReasonedCancelEventArgs
    ' Goes through the entry overload, so whether this cancels is decided by the entry's
    ' IsError, not by the category argument itself.
    Return CancelIfError(New LogEntry(cat, reason))
  End Function ' CancelIfError ( string (, LogCategories-opt ) ) As ReasonedCancelEventArgs

#End Region  ' CancelIfError

#Region " CancelWithReason "

  ''' <summary> Sets the Cancel flag and adds the given reason into the Log </summary>
  ''' <param name="entry">What is the reason we're canceling this</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelWithReason(ByVal entry As LogEntry) As ReasonedCancelEventArgs
    ' Cancel is set even for an entry whose IsNull is true, which is not logged. The result is a
    ' canceled args whose header says no reason was supplied.
    Cancel = True
    AddEntry(entry)
    Return Me
  End Function ' CancelWithReason ( LogEntry ) As ReasonedCancelEventArgs

#End Region  ' CancelWithReason

#Region " CancelIfError "

  ''' <summary> If the provided entry is or has an error set the Cancel flag and stuff the error entry into the Log </summary>
  ''' <param name="entry">What is the reason we're canceling this</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelIfError(ByVal entry As LogEntry) As ReasonedCancelEventArgs
    ' An entry whose IsNull is true changes neither Cancel nor the log.
    If entry.IsNull Then Return Me

    ' Non-error entries are still logged below but leave Cancel as it is. None of these methods
    ' ever sets Cancel back to False, so an earlier cancel persists.
    If entry.IsError Then Cancel = True

    AddEntry(entry)
    Return Me
  End Function ' CancelIfError ( LogEntry ) As ReasonedCancelEventArgs

#End Region  ' CancelIfError

#Region " CancelWithReason "

  ''' <summary> Sets the Cancel flag and adds the given reasons into the Log </summary>
  ''' <param name="reasons">What is the reason we're canceling this</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelWithReason(ByVal reasons As Log) As ReasonedCancelEventArgs
    ' Cancel is set even when reasons is Nothing or empty, in which case nothing is merged.
    Cancel = True
    AddEntry(reasons)
    Return Me
  End Function ' CancelWithReason ( Log ) As ReasonedCancelEventArgs

#End Region  ' CancelWithReason

#Region " CancelIfErrors "

  ''' <summary> If the provided entry has errors set the Cancel flag and stuff the error entry into the Log </summary>
  ''' <param name="reasons">What is the reason we're canceling this</param>
  ''' <returns> this type to allow chaining of calls </returns>
  Public Overridable Function CancelIfErrors(ByVal reasons As Log) As ReasonedCancelEventArgs
    ' Entries are merged whether or not any of them is an error, so warnings accumulate without
    ' canceling.
    If reasons.HasErrors Then Cancel = True

    AddEntry(reasons)
    Return Me
  End Function ' CancelIfErrors ( Log ) As ReasonedCancelEventArgs

#End Region  ' CancelIfErrors

#Region " AddEntry "

  ''' <summary>
  ''' Add the given string to the log with the given category. Defaults
  ''' to always considering this to be an error.
  ''' </summary>
  ''' <param name="reason">What is the reason we're canceling this</param>
  ''' <param name="cat">What is the category of this reason?</param>
  ''' <returns>A LogEntry containing what was added</returns>
  Public Overridable Function AddEntry(
      ByVal reason As String, Optional ByVal cat As LogCategories = LogCategories.Error
  ) As LogEntry
    ' Creates the log on first use.
    Return VerifyLog.AddEntry(cat, reason, Nothing)
  End Function ' AddEntry ( string (, LogCategories-opt ) ) As LogEntry

  ''' <summary> Add the given entry to the log </summary>
  ''' <param name="entry">What is the reason we're canceling this</param>
  ''' <returns>A reference to that LogEntry.</returns>
  Public Overridable Function AddEntry(ByVal entry As LogEntry) As LogEntry
    ' Entries whose IsNull is true come back unchanged and never cause the log to be created.
    If entry.IsNull Then Return entry

    Return VerifyLog.AddEntry(entry)
  End Function ' AddEntry ( LogEntry ) As LogEntry

  ''' <summary> Add the given entries to the log </summary>
  ''' <param name="reasons">What is the reason we're canceling this</param>
  ''' <returns>A reference to the Log</returns>
  Public Overridable Function AddEntry(ByVal reasons As Log) As Log
    ' Returns the field as it stands, which is Nothing when nothing was ever added.
    If reasons Is Nothing OrElse reasons.IsEmpty Then Return _log

    Return VerifyLog.Merge(reasons)
  End Function ' AddEntry ( Log ) As Log

#End Region  ' AddEntry

#Region " To String "

  ''' <summary> format this object for humans </summary>
  ''' <returns>a string that describes this object</returns>
  Public Overrides Function ToString() As String
    ' Uses the field rather than Log, so formatting never creates a log. No log gives an empty
    ' string.
    If _log Is Nothing Then Return String.Empty

    Return _log.ToString()
  End Function ' ToString () As String

#End Region  ' To String

#Region " Reason "

  ''' <summary> Given the entries in the log build the first line of the reason </summary>
  ''' <returns>
  ''' The reason header string in the form:
  ''' "Context was canceled for the following {count} reasons:"
  ''' </returns>
  Public Function CreateReasonHeader() As String

    ' A missing log and an empty one give the same sentence, ending in a period.
    ' CreateReasonString uses that trailing period to tell it from the colon-ending header.
    If _log Is Nothing Then Return Context & " was canceled but no reason was supplied."

    Dim count As Integer = _log.Count
    If count = 0 Then Return Context & " was canceled but no reason was supplied."

    ' The entry count is worded through PluralizeIf. The trailing colon introduces the listing
    ' that CreateReasonString appends.
    Return Context & " was canceled for the following " & Util.UtilFuncs.PluralizeIf("reason", count, False, True) & ":"

  End Function ' CreateReasonHeader () As String

  ''' <summary> Given the entries in the log build a user readable reason string </summary>
  ''' <returns>
  ''' If the log is null, or empty then just the reason header.
  ''' Otherwise, the header with the log following.
  ''' </returns>
  ''' <remarks>This must be called sequentially.  So no changes to the Log can occur while
  ''' it is being built or assumed to be completed</remarks>
  Public Function CreateReasonString() As String

    ' With no log there is nothing to lock, and the header alone reports that no reason was
    ' supplied.
    If _log Is Nothing Then Return CreateReasonHeader() ' has its own Empty test in it too.

    ' The read lock spans both the count in the header and the listing, so both describe the
    ' same set of entries. The Finally releases it even when formatting throws.
    _log.LockForReading(-1)
    Try

      Dim header As String = CreateReasonHeader()
      ' A trailing period marks the no-reason header, so no listing follows it.
      If header.Chars(header.Length() - 1) = "."c Then Return header

      ' A blank line separates the header from the entries.
      Return (header & vbCrLf & vbCrLf & _log.ToString())
    Finally
      _log.ReleaseReadingLock()
    End Try

  End Function ' CreateReasonString () As String

#End Region  ' Reason

#Region " Utility Functions "

  ''' <summary> Verify that the log object has been created.  Returns the verified log object. </summary>
  Private Function VerifyLog() As Log

    ' Lazy creation shared by every path that adds entries.
    If _log Is Nothing Then _log = New Log()

    Return _log
  End Function ' VerifyLog() As Log

#End Region  ' Utility Functions

#Region " Constructors "

  ''' <summary>
  ''' Constructor that generates a context string for the arguments.
  ''' </summary>
  ''' <param name="context">What is the Subject of the event we're canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      Optional ByVal context As String = "", Optional ByVal initCanceled As Boolean = False
  )
    ' The log stays Nothing until an entry is added or Log is read.
    MyBase.New(initCanceled)

    Me.Context = context
    _log = Nothing
  End Sub ' New()

  ''' <summary>
  ''' Constructor that uses the given Log as the reason log and optionally
  ''' generates a context string for the arguments.
  ''' </summary>
  ''' <param name="l">The log as to why we're creating these args</param>
  ''' <param name="context">[""(default)|any string] what are we canceling</param>
  ''' <param name="initCanceled">[false(default)|true]True to initialize this as canceled,
  ''' false to not.</param>
  Public Sub New(
      ByVal l As Log,
      Optional ByVal context As String = "",
      Optional ByVal initCanceled As Boolean = False
  )
    MyBase.New(initCanceled)

    ' The given log is held by reference, not copied, so entries added here appear wherever else
    ' it is held. Nothing is accepted and is replaced lazily on first use.
    _log = l
    Me.Context = context
  End Sub ' New ( Log (, as string-opt) )

  ''' <summary>
  ''' Copy constructor, this creates a reference to the original event
  ''' arg's reason log, so be careful to copy from a non-canceled event
  ''' args and to not modify the log after you have made the copy.
  ''' </summary>
  ''' <param name="copy">What are we copying?</param>
  Public Sub New(ByVal copy As ReasonedCancelEventArgs)
    MyBase.new(copy.Cancel)

    Context = copy.Context
    ' The log reference is shared, so a reason added to either args shows in both. If the source
    ' had no log yet, each args later creates its own.
    _log = copy._log
  End Sub ' New ( ReasonedCancelEventArgs )

#End Region  ' Constructors

End Class ' ReasonedCancelEventArgs
