Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Logging
Imports Common.Collections
Imports Common.Util
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Common.Exceptions

''' <summary>
''' Manages a technology option indicating what possible suboptions there are.
''' </summary>
<TypeNameAttribute("technology option")>
Public MustInherit Class TechnologyOption
	Inherits Entity
	Implements IOwned

#Region "Log String Constants"

	''' <summary>
	''' These members take implicit values 0 to 7 and serve as the integer keys of LOGENTMGR's
	''' prototypes, so reordering or inserting members changes the key under which each entry is
	''' registered.
	''' </summary>
	Private Enum ERRS
		NO_SUBOPTIONS
		NO_SELSUBOPTIONS
		NO_BASELINE
		CONST_PERIOD
		UNUSABLE_PERIOD
		SC_NO_CHOICE_NK
		SC_CONSTANT_BASELINE
		SC_CONSTANT_CHANGE
	End Enum  'ERRS

#End Region 'Log String Constants

#Region "Static Fields"

	''' <summary>
	''' Identifies the <see cref="IsSingleUpdate">single update property</see>.
	''' </summary>
	Private Shared ReadOnly SING_UPDATE_PROP As PropertyInfo = GetType(TechnologyOption).GetProperty("IsSingleUpdate", Type.EmptyTypes)

	''' <summary>Identifies the <see cref="IsSelected">is selected</see> property.</summary>
	Private Shared ReadOnly SELECTED_PROP As PropertyInfo = GetType(TechnologyOption).GetProperty("IsSelected", Type.EmptyTypes)

	''' <summary>For making log entries.</summary>
	Private Shared ReadOnly LOGENTMGR As LogEntryManager(Of Integer) = New LogEntryManager(Of Integer)(GetType(TechnologyOption), False)

	''' <summary>Characters that are not allowed in a string ID.</summary>
	Protected Shared ReadOnly FORBIDDEND_SID_CHARS() As Char

	Shared Sub New()
		'create the log entry prototypes
		Dim tmpAry = New List(Of Char)(DEF_FORBIDDEN_STRINGID_CHARS)
		' Line-break and other control characters are added to the default forbidden set,
		' because a StringID appears in single-line messages.
		tmpAry.Add(Microsoft.VisualBasic.ControlChars.Lf)
		tmpAry.Add(Microsoft.VisualBasic.ControlChars.Cr)
		tmpAry.Add(Microsoft.VisualBasic.ControlChars.VerticalTab)
		tmpAry.Add(Microsoft.VisualBasic.ControlChars.NullChar)
		tmpAry.Add(Microsoft.VisualBasic.ControlChars.FormFeed)
		' The array is built once and shared; ForbiddenStringIDChars returns this same
		' instance.
		FORBIDDEND_SID_CHARS = tmpAry.ToArray()

		LOGENTMGR.Prototype(ERRS.NO_BASELINE) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		   "{0} of {1} must have a baseline suboption.",
		   "A technology option must have a suboption that is identified as " &
		   "the baseline suboption.  It should not have been possible to " &
		   "achieve a state in which there is not one.  It may not be " &
		   "possible to repair this option in which case it will have to be " &
		   "removed and re-created.",
		   "The type and name of the technology option.",
		   "The type and name of the owner of the technology option.")

		LOGENTMGR.Prototype(ERRS.NO_SUBOPTIONS) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
			 "{0} of {1} must have at least 1 suboption.",
			   "A technology option must have at least 1 suboption.",
			   "The type and name of the technology option.",
			   "The type and name of the owner of the technology option.")

		LOGENTMGR.Prototype(ERRS.NO_SELSUBOPTIONS) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
			 "{0} of {1} must have at least 1 selected suboption.",
			   "A technology option must have at least 1 selected " &
			   "suboption.",
			   "The type and name of the technology option.",
			   "The type and name of the owner of the technology option.")

		LOGENTMGR.Prototype(ERRS.CONST_PERIOD) = Logging.UtilFuncs.MakePrototype(LogCategories.Information,
		   "There is only 1 usable suboption for {0} of {1} in range {2} . " &
		   "The option is thus a constant in that period ({3}).",
		   "There is only one suboption that can be used in the indicated " &
		   "date range.  Because of this, the optimizer has no decision to " &
		   "make at that time. It must use the single constant value. This " &
		   "is not a problem. This message is just to provide information " &
		   "in case this was not intended. This typically occurs because " &
		   "there is only 1 suboption in the option or because the " &
		   "probabilities are such that no other suboption is possible at " &
		   "the time.",
		   "The type and name of the technology option.",
		   "The type and name of the owner of the technology option.",
		   "The date range in which there is only 1 choice.",
		   "The constant that is the only choice in the indicated date " &
		   "range for this option.")

		LOGENTMGR.Prototype(ERRS.UNUSABLE_PERIOD) =
			Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		   "There are no selected suboptions for {0} of {1} that can be in " &
		   "use in range {2}.  The result is an ill-conditioned " &
		   "problem for which there can be no solution.",
		   "The selected states and probabilities are such that there are no " &
		   "suboptions that can be used in a given time block. Therefore, " &
		   "the optimizer has nothing to choose from in that time block.  " &
		   "TMO is formulated such that this is not a viable " &
		   "problem.  At the very least, a ""dummy"" suboption should " &
		   "be added for use in the offending time block that has no " &
		   "effects.",
		   "The type and name of the technology option.",
		   "The type and name of the owner of the technology option.",
		   "The date range in which there are no possible choices.")

		LOGENTMGR.Prototype(ERRS.SC_NO_CHOICE_NK) =
			Logging.UtilFuncs.MakePrototype(LogCategories.Error,
		   "There are no selected suboptions that can be implemented prior to, " &
		   "at, or immediately following the last allowable date for the " &
		   "baseline suboption ({0}) and kept for the duration of the " &
		   "modeling time frame for single change {1}.",
		   "This error means that there is no way to make a single change and fill " &
		   "the entire time frame with some choice.  It indicates that there is " &
		   "a date by which the baseline technology must be replaced but that there " &
		   "is no alternate technology that can be installed that can be used for " &
		   "the remainder of time.  Therefore, a second change would be required " &
		   "and as a single change option, that is not allowed.",
		   "The final time at which the baseline option can be used.",
		   "The type and name of the technology option.")

		LOGENTMGR.Prototype(ERRS.SC_CONSTANT_BASELINE) =
			Logging.UtilFuncs.MakePrototype(LogCategories.Information,
		   "Only the baseline suboption can be used for {0}.  The upgrade map " &
		   "for the option is thus a constant.",
		   "This message is informing that the only viable way to manage this " &
		   "technology given that it is a single change technology is to use " &
		   "the baseline throughout.  While there may be other suboptions defined, " &
		   "none of them can be used all the way to the end of the map and thus " &
		   "cannot be installed.",
		   "The type and name of the technology option.")

		LOGENTMGR.Prototype(ERRS.SC_CONSTANT_CHANGE) =
		Logging.UtilFuncs.MakePrototype(LogCategories.Information,
		   "There is only 1 selected suboption that can be implemented prior to, " &
		   "at, or immediately following the last allowable date for the " &
		   "baseline suboption ({0}) and kept for the duration of the " &
		   "modeling time frame for single change {1} and there is only 1 " &
		   "time at which that can happen.  The upgrade plan for this option is thus constant.",
		   "This message is informing that the only viable way to manage this " &
		   "technology given that it is a single change technology is to replace " &
		   "the baseline with a specific suboption at a specific time.  While there " &
		   "may be other suboptions defined, " &
		   "none of them can be used all the way to the end of the map and thus " &
		   "cannot be installed.",
		   "The final time at which the baseline option can be used.",
		   "The type and name of the technology option.")

		' Runs after every prototype above is set, so all entries exist when it is called.
		LOGENTMGR.AssertEntityType(GetType(TechnologyOption))
	End Sub  'New

#End Region 'Static Fields

#Region "Events"

	''' <summary>
	''' Event that is raised right before the IsSingleUpdate property changes for this and any owned entities.
	''' </summary>
	Public Event ChangingIsSingleUpdate As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised right after the IsSingleUpdate property changes for this and any owned entities.
	''' </summary>
	Public Event AfterChangingIsSingleUpdate As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised after the IsSingleUpdate property change has been completed for this and any owned entities.
	''' </summary>
	Public Event ChangedIsSingleUpdate As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised when a property change has been canceled by a <see cref="ModifyValueCanceledEventArgs.Cancel">RecordEventArgs.Cancel</see> call or an exception on the <see cref="ChangingIsSingleUpdate">ChangingIsSingleUpdate</see> event.
	''' </summary>
	Public Event ChangeIsSingleUpdateCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyValueCanceledEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised right before the IsSelected property changes for this and any owned entities.
	''' </summary>
	Public Event ChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised right after the IsSelected property changes for this and any owned entities.
	''' </summary>
	Public Event AfterChangingIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyingValueEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised after the IsSelected property change has been completed for this and any owned entities.
	''' </summary>
	Public Event ChangedIsSelected As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifiedValueWithUndoEventArgs(Of Boolean))

	''' <summary>
	''' Event that is raised when a property change has been canceled by a <see cref="ModifyValueCanceledEventArgs.Cancel">RecordEventArgs.Cancel</see> call or an exception on the <see cref="ChangingIsSelected">ChangingIsSelected</see> event.
	''' </summary>
	Public Event ChangeIsSelectedCanceled As Common.Events.UtilFuncs.EventHandler(Of TechnologyOption, ModifyValueCanceledEventArgs(Of Boolean))

#End Region 'Events

#Region "Fields"

	''' <summary>
	''' Gets, sets and internally changes the parent entity of this entity.
	''' </summary>
	Protected WithEvents myOwner As IEntity

	''' <summary>
	''' Indicates if this technology change is a single change.
	''' </summary>
	Private _singleUpdate As Boolean = False

	''' <summary>
	''' Indicates if this <see cref="TechnologyOption">technology option</see> is selected.
	''' </summary>
	Private _selected As Boolean = True

#End Region 'Fields

#Region "Constructors"

	''' <summary>Creates an unnamed option for the given owner.</summary>
	''' <param name="ownerEntity">The owner of this option.</param>
	Protected Sub New(ByVal ownerEntity As IEntity)
		' Defaults match the field initializers: not a single change and selected.
		Me.New(ownerEntity, String.Empty, False, True)
	End Sub  'New

	''' <summary>Creates an option for the given owner.</summary>
	''' <param name="ownerEntity">The owner of this option.</param>
	''' <param name="name">The name of the option.</param>
	''' <param name="singleUpdate">True if the option is a single change.</param>
	''' <param name="selected">True if the option is selected.</param>
	Protected Sub New(ByVal ownerEntity As IEntity, ByVal name As String,
			Optional ByVal singleUpdate As Boolean = False, Optional ByVal selected As Boolean = True)
		MyBase.New(name, True, True)
		Me.myOwner = ownerEntity
		Me._singleUpdate = singleUpdate
		Me._selected = selected
	End Sub  'New

	''' <summary>Copies an option for the given owner.</summary>
	''' <param name="copy">The option to copy.</param>
	''' <param name="forOwner">The owner of the copy.</param>
	''' <param name="copyUID">True to copy the UID and false to give the copy a new UID.</param>
	Protected Sub New(ByVal copy As TechnologyOption, ByVal forOwner As IEntity, Optional ByVal copyUID As Boolean = True)
		' Only the two flags are copied here; suboptions are duplicated by inheriting classes,
		' for example through DuplicateAll.
		MyBase.New(copy, copyUID)
		Me.myOwner = forOwner
		Me._singleUpdate = copy._singleUpdate
		Me._selected = copy._selected
	End Sub  'New

	''' <summary>Copies an option for the same owner.</summary>
	''' <param name="copy">The option to copy.</param>
	''' <param name="copyUID">True to copy the UID and false to give the copy a new UID.</param>
	Protected Sub New(ByVal copy As TechnologyOption, Optional ByVal copyUID As Boolean = False)
		' Unlike the overload that takes an owner, the default here gives the copy a new UID.
		Me.New(copy, copy.myOwner, copyUID)
	End Sub  'New

#End Region 'Constructors

#Region "Properties"

#Region "Overrides"

#Region "Entity"

	''' <summary><inheritdoc/></summary>
	Public Overrides ReadOnly Property TypeName() As String
		Get
			Return Util.UtilFuncs.GetTypeName(Of TechnologyOption)(Me, "Name")
		End Get
	End Property

#End Region 'Entity

#End Region 'Overrides

	''' <summary>
	''' Gets all the suboptions in this <see cref="TechnologyOption">technology option</see>.
	''' </summary>
	Public MustOverride ReadOnly Property Suboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)

	''' <summary>
	''' Gets the selected <see cref="TechnologySuboption">suboptions</see> in this <see cref="TechnologyOption">technology
	''' option</see>.
	''' </summary>
	Public MustOverride ReadOnly Property SelectedSuboptions() As IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)

	''' <summary>
	''' Gets the baseline <see cref="TechnologySuboption">technology suboption</see> of this <see cref="TechnologyOption">technology option</see> to use prior to any
	''' change.
	''' </summary>
	Public MustOverride ReadOnly Property BaselineSuboption() As TechnologySuboption

	''' <summary>
	''' Gets the UID of the <see cref="BaselineSuboption"/>.
	''' </summary>
	Friend MustOverride ReadOnly Property BaselineSuboptionID() As Guid

#End Region 'Properties

#Region "Methods"

#Region "Overrides"

#Region "Entity"

	''' <summary> Returns the log entry prototypes minimally including prototypes for log entries from this class and inheriting
	''' classes.</summary>
	Public Overrides Sub GetEntryPrototypes(ByVal into As List(Of LogEntryPrototype))
		' Base prototypes come first, then this class's, so the list covers the whole
		' hierarchy.
		MyBase.GetEntryPrototypes(into)
		into.AddRange(LOGENTMGR.AllPrototypes)
	End Sub

	''' <summary>Registers all <see cref="LogEntryPrototype">log entry prototypes</see> in the <paramref name="reg"/> to
	''' include those from this class, the <see cref="Entity">Entity Base class</see> and all inheriting classes.</summary>
	Public Shared Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
		' The Entity entries are registered before this class's own entries.
		Entity.RegisterAllLogEntries(Of String)(reg)
		LOGENTMGR.RegisterAllEntries(reg)
	End Sub

#End Region 'Entity

#End Region 'Overrides

	''' <summary>Gets or sets whether this technology option is a single change.</summary>
	''' <remarks>Setting the value builds its own undo pack.</remarks>
	Public Property IsSingleUpdate() As Boolean
		Get
			Return Me._singleUpdate
		End Get
		Set(ByVal value As Boolean)
			' Returning on an unchanged value keeps an empty undo pack and events from being
			' produced.
			If (value = Me.IsSingleUpdate) Then Return
			' Builds a pack that describes this one change, then routes through the indexed
			' setter so both paths share the same undo and event handling.
			Me.IsSingleUpdate(CType(Entities.UtilFuncs.BuildChangeUndoPack(Of Boolean)("single update status", Me,
				Me.IsSingleUpdate, value), IUndoPack)) = value
		End Set
	End Property

	''' <summary><inheritdoc cref="IsSingleUpdate"/></summary>
	''' <param name="undos">The <see cref="IUndoPack">undo pack</see> to
	''' build.</param>
	''' <seealso cref="IsSingleUpdate"/>
	''' <remarks>Calling this method does result in a call to <see cref="Entity.CreateUndo">CreateUndo</see> for this entity
	''' and for this specific property.</remarks>
	<IndexerName("IsSingleUpdate")>
	Public WriteOnly Property IsSingleUpdate(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			' The same check is repeated because callers may use this indexed setter directly
			' with their own pack.
			If (value = Me.IsSingleUpdate) Then Return
			' ResetIsSingleUpdate is handed over as the raw writer, so it must stay free of
			' events and undo recording. The manager raises the Changing, AfterChanging,
			' Changed and Canceled events and records the change into undos.
			Me.UndoManager.ExecuteUndoablePropertyChange(Me, Me.StringID, "IsSingleUpdate",
				Me._singleUpdate, value, Sub(v) Me.ResetIsSingleUpdate(v),
			  Me.ChangingIsSingleUpdateEvent, Me.AfterChangingIsSingleUpdateEvent,
			  Me.ChangedIsSingleUpdateEvent, Me.ChangeIsSingleUpdateCanceledEvent,
				Sub(s) MyBase.RaisePropertyChanged(s), SING_UPDATE_PROP, "Is single update",
			  String.Empty, undos, Nothing, True)
		End Set
	End Property

	''' <summary>	Gets the characters that are not allowed to be in the StringID.</summary>
	Public Overrides ReadOnly Property ForbiddenStringIDChars As Char()
		Get
			Return FORBIDDEND_SID_CHARS
		End Get
	End Property  'ForbiddenStringIDChars

	''' <summary>Tests to see if this <see cref="IsSingleUpdate">single update state</see> is valid.</summary>
	''' <param name="potential">The new value to set the is single update property to.</param>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The <paramref name="errLog"/>, created if none was given.</returns>
	Public Overridable Function TestIsSingleUpdate(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
		' The base accepts either value and adds nothing; inheriting classes override this to
		' test a proposed value before it is set.
		Return Logging.UtilFuncs.ValidateLog(errLog)
	End Function

	''' <summary>Checks to see if this <see cref="IsSingleUpdate">single update state</see> is valid.</summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The log holding any errors found.</returns>
	Public Overridable Function CheckIsSingleUpdate(Optional ByVal errLog As Log = Nothing) As Log
		Return Me.TestIsSingleUpdate(Me.IsSingleUpdate, errLog)
	End Function  'CheckIsSingleUpdate

	''' <summary>Gets or sets whether this technology option is selected.</summary>
	''' <remarks>Setting the value builds its own undo pack.</remarks>
	Public Property IsSelected() As Boolean
		Get
			Return Me._selected
		End Get
		Set(ByVal value As Boolean)
			' An unchanged value returns before any undo pack is built or events are raised.
			If (value = Me.IsSelected) Then Return
			Me.IsSelected(CType(Entities.UtilFuncs.BuildChangeUndoPack(Of Boolean)("selected status", Me,
				Me.IsSelected, value), IUndoPack)) = value
		End Set
	End Property

	''' <summary>
	''' <inheritdoc cref="IsSelected"/>
	''' </summary>
	''' <param name="undos">The <see cref="IUndoPack">undo pack</see> to
	''' build.</param>
	''' <seealso cref="IsSelected"/>
	''' <remarks>Calling this method does result in a call to <see cref="Entity.CreateUndo">CreateUndo</see> for this entity
	''' and for this specific property.</remarks>
	Public WriteOnly Property IsSelected(ByVal undos As IUndoPack) As Boolean
		Set(ByVal value As Boolean)
			If (value = Me.IsSelected) Then Return
			' ResetIsSelected is the raw writer the undo manager uses to apply and revert the
			' value. It must not raise events or record undo.
			Me.UndoManager.ExecuteUndoablePropertyChange(Me, Me.StringID, "IsSelected",
				Me._selected, value, Sub(v) Me.ResetIsSelected(v),
			  Me.ChangingIsSelectedEvent, Me.AfterChangingIsSelectedEvent,
			  Me.ChangedIsSelectedEvent, Me.ChangeIsSelectedCanceledEvent,
				Sub(s) MyBase.RaisePropertyChanged(s), SELECTED_PROP, "Is selected",
			  String.Empty, undos, Nothing, True)
		End Set
	End Property

	''' <summary>Tests to see if this <see cref="IsSelected">selection</see> state is valid.</summary>
	''' <param name="potential">The new value to set the is selected property to.</param>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The <paramref name="errLog"/>, created if none was given.</returns>
	Public Overridable Function TestIsSelected(ByVal potential As Boolean, Optional ByVal errLog As Log = Nothing) As Log
		' The base accepts either value and adds nothing; inheriting classes override this to
		' test a proposed value before it is set.
		Return Logging.UtilFuncs.ValidateLog(errLog)
	End Function  'TestIsSelected

	''' <summary>Checks to see if this <see cref="IsSelected">selection</see> state is valid.</summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The log holding any errors found.</returns>
	Public Overridable Function CheckIsSelected(Optional ByVal errLog As Log = Nothing) As Log
		Return Me.TestIsSelected(Me.IsSelected, errLog)
	End Function  'CheckIsSelected

	''' <summary>Checks to see if the <see cref="TechnologyOption">option</see> owns <see cref="TechnologySuboption">suboptions</see>
	''' .</summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The <paramref name="errLog"/> with an error added if the option does not own any suboptions or any selected suboptions.</returns>
	Public Overridable Function CheckHasSuboptions(Optional ByVal errLog As Log = Nothing) As Log
		Logging.UtilFuncs.ValidateLog(errLog)

		' At most one of the two entries is added per call: the selected-suboption check
		' applies only when suboptions exist.
		If (Me.Suboptions.Count() = 0) Then
			LOGENTMGR.AddEntryIf(ERRS.NO_SUBOPTIONS, errLog, Me, TMODriver.LogEntryRegistry,
			 Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me.Owner.GetTypeAndIDString())
		ElseIf (Me.SelectedSuboptions.Count() = 0) Then
			LOGENTMGR.AddEntryIf(ERRS.NO_SELSUBOPTIONS, errLog, Me, TMODriver.LogEntryRegistry,
			 Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me.Owner.GetTypeAndIDString())
		End If

		Return errLog
	End Function  'CheckHasSuboptions

	''' <summary>Checks to see if the <see cref="TechnologyOption">option</see> and all <see cref="TechnologySuboption">suboption</see> are valid.</summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The log holding any errors found.</returns>
	Public Overridable Function CheckSuboptions(Optional ByVal errLog As Log = Nothing) As Log
		' The presence check comes first so its entry comes before those from each suboption's
		' own verification.
		errLog = Me.CheckHasSuboptions(errLog)

		Entities.UtilFuncs.VerifyEntities(Me.Suboptions, errLog, Nothing)

		Return errLog
	End Function  'CheckSuboptions

	''' <summary>Checks the upgrade status of the technology to make sure it can be modeled, whether single or multi change.</summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Only informative entries are added to the log by this function.</param>
	''' <returns>The log holding any errors found.</returns>
	Public Overridable Function CheckManageableAtAllTimes(Optional ByVal errLog As Log = Nothing) As Log
		Dim [retval] As Log
		' Single-change and multi-change options are judged by different rules; only one of
		' the two checks runs.
		If (Me.IsSingleUpdate) Then
			[retval] = Me.CheckSingleChangeManageable(errLog)
		Else : [retval] = Me.CheckMultiChangeManageable(errLog)
		End If  'single update else multi-update
		Return [retval]
	End Function  'CheckManageableAtAllTimes

	''' <summary>Clears any ID maps such as ensuring the non-persistent maps for all children are cleared too. See <see cref="Entity.ClearIDMaps">method in base class</see> for more info. </summary>
	Public Overrides Sub ClearIDMaps()
		MyBase.ClearIDMaps()
		' The suboption collection is wrapped as the single element of an array so that its
		' children's ID maps are cleared as well.
		Entities.UtilFuncs.ClearAllIDMaps(New IEnumerable(Of IEntity)() {Me.Suboptions})
	End Sub  'ClearIDMaps

	''' <summary>Checks the <see cref="Entity.Notes">notes</see> of this option for the embedded strings "uncertain", "to do", "do not save", and "not to be saved" and adds log entries when found.</summary>
	''' <param name="toDoLog">A <see cref="Log">log for to do notes</see>. Only informative entries are added to the log by this function.</param>
	''' <param name="ignoreCase">True to ignore case on the search.</param>
	''' <returns>The log holding any entries found.</returns>
	Public Overridable Function CheckTechOptNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
		Return Me.CheckEntityNotesForToDos(toDoLog, ignoreCase)
	End Function  'CheckTechOptNotesForToDos

	''' <summary>Checks the <see cref="Entity.Notes">notes</see> of the suboptions for the embedded strings "uncertain", "to do", "do not save", and "not to be saved" and adds log entries when found.</summary>
	''' <param name="toDoLog">A <see cref="Log">log for to do notes</see>. Only informative entries are added to the log by this function.</param>
	''' <param name="ignoreCase">True to ignore case on the search.</param>
	''' <returns>The log holding any entries found.</returns>
	Public Overridable Function CheckSuboptNotesForToDos(Optional ByVal toDoLog As Log = Nothing, Optional ByVal ignoreCase As Boolean = True) As Log
		Return Entities.UtilFuncs.CheckNotesForToDos(Me.Suboptions, toDoLog, ignoreCase)
	End Function  'CheckSuboptNotesForToDos

	''' <summary><inheritdoc/></summary>
	''' <param name="toDoLog">A <see cref="Log">log for to do notes</see>. Only informative entries are added to the log by this function.</param>
	''' <param name="ignoreCase">True to ignore case on the search.</param>
	Public Overrides Function CheckNotesForToDos(Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
		' The option's own notes are scanned first, and the suboptions' notes are added to the
		' same log.
		toDoLog = MyBase.CheckNotesForToDos(toDoLog, ignoreCase)
		Return Me.CheckSuboptNotesForToDos(toDoLog, ignoreCase)
	End Function

	''' <summary>
	''' Determines if this technology option has the information needed to be optimized.
	''' </summary>
	''' <returns>The log holding any errors found.</returns>
	''' <remarks>Only a selected option is checked. It checks to see that an optimizable combination of suboptions is present.</remarks>
	Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
		Logging.UtilFuncs.ValidateLog(errLog)

		' An unselected option skips every check and returns the log unchanged.
		If (Me.IsSelected) Then
			MyBase.VerifyUsability(errLog)

			' Suboption checks run before the manageability analysis, which reads
			' SelectedSuboptions and BaselineSuboption.
			CheckSuboptions(errLog)
			CheckManageableAtAllTimes(errLog)

			CheckHasBaselineSuboption(errLog)
			CheckIsSingleUpdate(errLog)
			CheckIsSelected(errLog)
		End If  'is selected

		Return errLog
	End Function

	''' <summary>
	''' Checks to see that this technology option has a baseline suboption and raises an error if it does not.
	''' </summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>.
	''' Only informative entries are added to the log by this function.</param>
	''' <returns>The <paramref name="errLog"/> with an error added if there is no <see cref="BaselineSuboption"/>.</returns>
	Public Overridable Function CheckHasBaselineSuboption(Optional ByVal errLog As Log = Nothing) As Log
		Logging.UtilFuncs.ValidateLog(errLog)

		If (Me.BaselineSuboption Is Nothing) Then
			LOGENTMGR.AddEntryIf(ERRS.NO_BASELINE, errLog, TMODriver.LogEntryRegistry,
			 Util.UtilFuncs.FirstCharUpper(Me.GetTypeAndIDString()), Me.Owner.GetTypeAndIDString())
		End If

		Return errLog
	End Function  'CheckHasBaselineSuboption

#Region "IOwned"

	''' <summary>Gets the parent entity of this entity.</summary>
	Public ReadOnly Property Owner() As IEntity Implements IOwned.Owner
		Get
			' Nothing after Detach.
			Return Me.myOwner
		End Get
	End Property  'Owner

#End Region 'IOwned

#Region "Entity"

	''' <summary>
	''' Sets references appropriately for deletion.</summary>
	Public Overrides Sub Detach()
		' The owner reference is dropped before the base detach runs.
		Me.myOwner = Nothing
		MyBase.Detach()
	End Sub  'Detach

	''' <inheritdoc/>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Dim typed = TryCast(obj, TechnologyOption)
		' Delegates to the typed operator, so both flags take part in equality.
		Return (typed IsNot Nothing) AndAlso (Me = typed)
	End Function  'Equals

	''' <inheritdoc/>
	Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
		If (other Is Me) Then Return True
		Dim typed = TryCast(other, TechnologyOption)
		' Only another TechnologyOption can be equal; the comparison itself is left to the
		' base.
		Return (typed IsNot Nothing) AndAlso MyBase.Equals(other, idMap)

	End Function  'Equals

	''' <inheritdoc/>
	Public Overrides Function NonGUIDEquals(ByVal other As Identified.IUniquelyIdentified) As Boolean
		If (other Is Me) Then Return True
		Dim typed = TryCast(other, TechnologyOption)
		Return (typed IsNot Nothing) AndAlso MyBase.NonGUIDEquals(other)
	End Function  'NonGUIDEquals

#Region "Operators"

	''' <summary>Checks to see if two <see cref="TechnologyOption">technology options</see> are equal.</summary>
	''' <param name="o1">The first option to compare.</param>
	''' <param name="o2">The second option to compare.</param>
	''' <returns>True if the options are the same</returns>
	Public Shared Operator =(ByVal o1 As TechnologyOption, ByVal o2 As TechnologyOption) As Boolean
		' Covers the same instance and two Nothing values before any member access.
		If (o1 Is o2) Then Return True
		' Entity-level equality is checked first; the two flags declared here are then
		' compared.
		If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
		' any property value check should go here
		If (o1._singleUpdate <> o2._singleUpdate) OrElse Not (o1._selected = o2._selected) Then Return False
		Return True
	End Operator

	''' <inheritdoc cref="op_Equality(TechnologyOption, TechnologyOption)"/>
	Public Shared Operator <>(ByVal o1 As TechnologyOption, ByVal o2 As TechnologyOption) As Boolean
		Return Not (o1 = o2)
	End Operator

#End Region 'Operators

	''' <summary> Saves this to an <see cref="IOutputArchiveNode">archive</see>.</summary>
	Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
			ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
		' The key names must match those read in Deserialize.
		into.AddBoolean("IsSingleUpdate", Me.IsSingleUpdate)
		into.AddBoolean("IsSelected", Me.IsSelected)
		Return errLog
	End Function  'Serialize

	''' <summary> Loads this from the archive.</summary>
	Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
			ByVal forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
		errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
		' The defaults, false and true, match the field initializers and the short
		' constructor, so an archive without these keys loads as a selected option that is not
		' a single change.
		Me._singleUpdate = from.ExtractBoolean("IsSingleUpdate", False, errLog, Me.StringID, "")
		Me._selected = from.ExtractBoolean("IsSelected", True, errLog, Me.StringID, "")
		Return errLog
	End Function  'Deserialize

#End Region 'Entity

	''' <summary>Duplicates the <paramref name="from"/> collection into the <paramref name="into"/> collection and stores the duplicate of the <paramref name="uid2Match"/> in the <paramref name="uid2Assign"/>.</summary>
	''' <typeparam name="SuboptT">The type of the <see cref="TechnologySuboption">suboptions</see> stored in the collections.</typeparam>
	''' <param name="from">The <see cref="IReadOnlyCollection(Of T)">collection</see> to duplicate from.</param>
	''' <param name="into">The <see cref="IKeyedCollection(Of TKey, T)">collection</see> to duplicate to.</param>
	''' <param name="copyUID">True to copy and false to give the clone a new UID.</param>
	''' <param name="uid2Match">The <see cref="TechnologySuboption.GUID">UID</see> to match.</param>
	''' <param name="uid2Assign">This is assigned the UID of the cloned suboption whose original UID matches the <paramref name="uid2Match"/>.</param>
	Protected Sub DuplicateAll(Of SuboptT As TechnologySuboption)(
			ByVal from As IReadOnlyCollection(Of SuboptT), ByVal into As IKeyedCollection(Of Guid, SuboptT),
			ByVal copyUID As Boolean, ByVal uid2Match As Guid, ByRef uid2Assign As Guid)
		For Each c In from
			' Each clone is created with this option as its owner, not the owner of the source
			' suboption.
			Dim cc = CType(c.Clone(Me, copyUID), SuboptT)
			into.Add(cc)

			' uid2Assign is written only when a matching suboption is found; otherwise the
			' caller's value is left as it was.
			If (c.GUID = uid2Match) Then
				uid2Assign = cc.GUID
			End If  'found a match for current selected
			If (Not copyUID) Then
				' With new UIDs, the clone's own ID map is merged and the old suboption is
				' mapped to the clone's new UID, so references to the original can be remapped
				' later.
				MyBase.IDMapManager.AbsorbFrom(cc)
				MyBase.IDMapManager(c) = cc.GUID
			End If  'UIDs differ
		Next c  'each suboption
	End Sub  'DuplicateAll

#Region "IsSingleUpdate"
	''' <summary>
	''' Resets the value of the <see cref="IsSingleUpdate"/> value without raising events or adding undo/redo information.
	''' </summary>
	''' <param name="toVal">The value to set it to.</param>
	Protected Sub ResetIsSingleUpdate(ByVal toVal As Boolean)
		Me._singleUpdate = toVal
	End Sub  'ResetIsSingleUpdate

#End Region 'IsSingleUpdate

#Region "IsSelected"

	''' <summary>
	''' Resets the <see cref="IsSelected"/> value without raising events or adding undo/redo information.
	''' </summary>
	''' <param name="toVal">The value to set it to.</param>
	Protected Sub ResetIsSelected(ByVal toVal As Boolean)
		Me._selected = toVal
	End Sub  'ResetIsSelected

#End Region 'IsSelected

#Region "Check Manageable"

	''' <summary>
	''' Check if the <see cref="TechnologyOption">option</see> is manageable as a <see cref="TechnologyOption.IsSingleUpdate">single change</see> and report any
	''' errors in <paramref name="errLog"/>.
	''' </summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>. Errors are reported to the <paramref name="errLog"/>.</param>
	''' <returns>The log holding any errors found.</returns>
	Protected Overridable Function CheckSingleChangeManageable(Optional ByVal errLog As Log = Nothing) As Log
		Logging.UtilFuncs.ValidateLog(errLog)

		' With nothing selected there is nothing to analyse; CheckHasSuboptions reports that
		' case.
		If (Me.SelectedSuboptions.Count() = 0) Then
			Return errLog
		End If  'no entries

		' The timeframe and its ranges are taken from the first suboption's time provider
		' only.
		Dim tp As ITimeframeProvider = Me.Suboptions(0).InnerTimeProvider
		Dim dateAry As IReadOnlySortedIndexSet(Of Date) = tp.EnumerateTimeframe()
		Dim rangeAry = tp.EnumerateTimeframeRanges()
		' Default for the baseline's last usable date: the start of the final range, meaning
		' it stays usable to the end unless the loop below finds a date with zero usability.
		Dim prevDate = rangeAry(rangeAry.Count - 1).Lower
		'by default, assume no change is possible

		Dim baseline = Me.BaselineSuboption
		' A missing baseline is reported by CheckHasBaselineSuboption.
		If (baseline Is Nothing) Then Return errLog
		' The single-change analysis assumes the baseline is among the selected suboptions;
		' the loop below skips it by reference.
		If (Not baseline.IsSelected) Then
			Throw New ApplicationError("The baseline suboption " &
																 baseline.GetTypeAndIDString(True) & "is not selected.  This should not be possible.")

		End If  'baseline is not selected
		'Which is the last date the current technology is usable
		For Each d In dateAry
			' The first date with zero usability ends the baseline; prevDate becomes the step
			' before it. For dates d1 to d5 with zero usability first at d4, prevDate is d3.
			If (baseline.UsabilityProbability(d) = 0) Then
				prevDate = tp.IncrementDate(d, -1)
				Exit For
			End If  'not usable beyond this date
		Next d  'each date
		' True when the baseline never reaches zero usability in the timeframe, because
		' prevDate then keeps its default of the last range's lower bound. It is also true if
		' the last usable date before the first zero happens to equal that bound.
		Dim isUsableAtEnd As Boolean = (prevDate = rangeAry(rangeAry.Count - 1).Lower)

		'Search all selected alternate possibilities to see if they are usable immediately AFTER that date
		Dim nxtDate As Date = tp.IncrementDate(prevDate, 1)
		Dim numAlts As Integer = 0
		Dim maxCountInDateRange As Integer = 0
		For Each subo In Me.SelectedSuboptions
			If (subo Is baseline) Then Continue For
			Dim rangeCount = 0
			Dim i = 0
			' Counts the installable dates, with usability and implementability above zero,
			' since the latest unusable date up to and including nxtDate. An unusable date
			' resets the count, so only a run that reaches nxtDate counts. A usable date with
			' zero implementability neither adds to nor resets it. For example, usable and
			' implementable at d1, unusable at d2, and usable and implementable at d3 =
			' nxtDate gives 1.
			While (i < dateAry.Count) AndAlso (dateAry(i) <= nxtDate)
				Dim d = dateAry(i)
				Dim u = subo.UsabilityProbability(d)
				If (u = 0) Then
					rangeCount = 0
				Else
					Dim tole = subo.ImplementabilityProbability(d)
					If (tole > 0) Then rangeCount += 1
				End If  'usable but not yet installable else not usable
				i += 1
			End While
			' The alternate must then stay usable on every remaining date to the end of the
			' timeframe; a single zero disqualifies it, since a second change is not allowed.
			If (rangeCount > 0) Then
				While i < dateAry.Count
					Dim d = dateAry(i)
					Dim u = subo.UsabilityProbability(d)
					If (u = 0) Then
						rangeCount = 0
						Exit While
					End If  'not usable
					i += 1
				End While
			End If  'usable starting with nextDate
			If (rangeCount > 0) Then
				numAlts += 1

				' maxCountInDateRange above 1 means at least one alternate has more than one
				' possible install date.
				maxCountInDateRange = Math.Max(maxCountInDateRange, rangeCount)
			End If  'usable starting with nextDate
			' Once there are two alternates, or one with several install dates, no branch
			' below can match any more, so scanning the rest cannot change the outcome.
			If (numAlts > 1) OrElse (maxCountInDateRange > 1) Then Exit For
		Next subo  'each suboption exept the baseline

		' Only three cases are reported: no replacement while the baseline runs out, the
		' baseline kept throughout, or exactly one alternate with exactly one install date.
		' Every other combination adds no entry.
		If (numAlts = 0) AndAlso (Not isUsableAtEnd) Then
			LOGENTMGR.AddEntryIf(ERRS.SC_NO_CHOICE_NK, errLog, TMODriver.LogEntryRegistry, prevDate.ToShortDateString(),
		   Me.GetTypeAndIDString())
		ElseIf (numAlts = 0) AndAlso (isUsableAtEnd) Then
			LOGENTMGR.AddEntryIf(ERRS.SC_CONSTANT_BASELINE, errLog, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString())
		ElseIf (numAlts = 1) AndAlso (maxCountInDateRange = 1) AndAlso (Not isUsableAtEnd) Then
			LOGENTMGR.AddEntryIf(ERRS.SC_CONSTANT_CHANGE, errLog, TMODriver.LogEntryRegistry, prevDate.ToShortDateString(),
			   Me.GetTypeAndIDString())
		End If  'no alternates possible else something possible

		Return errLog
	End Function  'CheckSingleChangeManageable

	''' <summary>
	''' Check if the <see cref="TechnologyOption">option</see> is manageable as a multi change option and report
	''' periods with only one or no usable suboption in <paramref name="errLog"/>.
	''' </summary>
	''' <param name="errLog">A <see cref="Log">log for error tracking</see>.</param>
	''' <returns>The log holding any entries found.</returns>
	Protected Overridable Function CheckMultiChangeManageable(Optional ByVal errLog As Log = Nothing) As Log
		Logging.UtilFuncs.ValidateLog(errLog)
		' With nothing selected no range can be classified; CheckHasSuboptions reports that
		' case.
		If (Me.SelectedSuboptions.Count() = 0) Then
			Return errLog
		End If  'no entries

		Dim tp As ITimeframeProvider = Me.Suboptions(0).InnerTimeProvider
		Dim rangeAry = tp.EnumerateTimeframeRanges()
		Dim multi As New DateRangeMap(Of IEntity)(rangeAry.Count,
																				 Identified.UniquelyIdentifiedComparer(Of IEntity).INSTANCE)
		Dim none As New DateRangeMap(Of Object)(rangeAry.Count, True)
		' Each range is classified by the number of selected suboptions usable at its lower
		' bound only. Counting stops at 2, because only the 0 and 1 cases are reported.
		For Each rng In rangeAry
			'Search each suboption along the map to check for usability
			Dim count As Integer = 0
			Dim firstUsefulSubo As TechnologySuboption = Nothing
			For Each subo In Me.SelectedSuboptions
				Dim u = subo.UsabilityProbability(rng.Lower)
				If (u > 0) Then
					count += 1
					firstUsefulSubo = subo
					If (count > 1) Then Exit For
				End If  'usable
			Next subo  'each suboption
			' A range with no usable suboption goes to none and one with exactly one goes to
			' multi, together with that suboption. Ranges with two or more are not recorded.
			If (count = 0) Then
				none.AddLastNoConflict(rng, Nothing, False)
			ElseIf (count = 1) Then
				multi.AddLastNoConflict(rng, firstUsefulSubo, False)
			End If  'count
		Next rng  'each date range

		For Each range In multi
			LOGENTMGR.AddEntryIf(ERRS.CONST_PERIOD, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString(),
				  Me.Owner.GetTypeAndIDString(),
			   range.Key.ToString(), CType(range.Value, Identified.IStringIdentified).StringID)
		Next range
		For Each r In none
			LOGENTMGR.AddEntryIf(ERRS.UNUSABLE_PERIOD, errLog, Me, TMODriver.LogEntryRegistry, Me.GetTypeAndIDString(),
			   Me.Owner.GetTypeAndIDString(), r.Key.ToString())
		Next r

		Return errLog
	End Function  'CheckMultiChangeManageable

#End Region 'Check Manageable

#End Region 'Methods

End Class  'TechnologyOption
