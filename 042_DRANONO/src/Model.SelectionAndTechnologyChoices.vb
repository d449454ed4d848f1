' Keeps the model's selection flag, the switches that turn suboption dependencies, technology
' options and technology areas on or off, and its start date, plus read-only queries over
' suboptions, constraints and responses. The four flags live in slots 3, 4, 6 and 7 of the shared
' _bools array. Each editable property has a plain setter that builds an undo pack describing the
' change and hands it to an indexed write-only setter, and that setter routes the change through
' UndoManager with a reset callback and the property's events. Each Check method passes the
' current value to its overridable Test method, which adds any rule violations to the log it
' returns.
#Region "Imports statements"

Option Explicit On
Option Strict On
Option Infer Off


Imports System.Resources
Imports System.Runtime.ExceptionServices

Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Time
Imports Common.Collections
Imports Common.Logging
Imports Common.Util
Imports Common.Util.XMLUtil
Imports Common.Serialization
Imports Common.Util.CollectionUtil
Imports Common.Undoing
Imports Common.Identified
Imports Common.Databinding
Imports Common.Tuples
Imports Common.Util.ReflectionUtil
Imports Common.Exceptions
Imports Common.Logging.LogMessageUtil
Imports Common.EPCRemoteDll
Imports Common.Time.TimeUnits
Imports Common.Progress.ProgressInformation

Imports EPCDLL = Common.EPCRemoteDll

Imports TMO.Classes
Imports TMO.Classes.UtilFuncs
Imports TMO.Classes.TechnologyOptionClasses
Imports TMO.Serialization
Imports TMO.Classes.Behaviors
Imports TMO.TemplateConstants
Imports TMO.Classes.XMLConstants
Imports TMO.XMLConstants
Imports TMO.ChangeTrackingCommand
Imports TMO.Responses
Imports TMO.UI


#End Region ' Imports statements

Partial Public Class Model
    Inherits Entity
    Implements ISOSEntity, ITimeframeProvider, IDisposable

#Region "Properties"

    Public ReadOnly Property SystemOfSystems As SystemOfSystems Implements ISOSEntity.SystemOfSystems
        Get
            Return mySOS
        End Get
    End Property

    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of Model)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' Adds the base entity's log entry prototypes first, then every prototype LOGENTMGR knows, so
    ''' the list covers both levels.
    ''' </summary>
    Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the base Entity's log entries before this class's entries from LOGENTMGR, keeping
    ''' the two sets in one registry.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)

        LOGENTMGR.RegisterAllEntries(reg)
    End Sub


    Public Property IsSelected() As Boolean
        Get
            Return _bools(7)
        End Get
        Set(value As Boolean)
            ' Builds an undo pack only for a real change, with the current and new values as the
            ' undo description's before and after.
            If value <> IsSelected Then
                Dim cmd As IUndoPack = BuildChangeUndoPack(Of Boolean)("selected status", Me, IsSelected, value)
                IsSelected(cmd) = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets the 'IsSelected' flag for current instance.
    ''' </summary>
    ''' <param name="undos">Undo pack for undo/redo/mod history (if none, pass NO_UNDO).</param>
    ''' <param name="value">Whether 'IsSelected' should be true (T) or false (F).</param>
    Public WriteOnly Property IsSelected(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            ' Repeats the no-op check because callers may use this indexed setter directly, for
            ' example with NO_UNDO, and skip the public setter's check.
            If value = IsSelected Then Return
            Dim oldVal As Boolean = IsSelected
            ' Passes the old and new values, a reset callback, the changing, after-changing,
            ' changed and canceled events, the property-changed raiser, the property key, a
            ' display label and the undo pack. UndoManager sequences the events and records the
            ' change in the pack.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "IsSelected", oldVal, value, Sub(e) ResetIsSelected(e), ChangingIsSelectedEvent, AfterChangingIsSelectedEvent, ChangedIsSelectedEvent, ChangeIsSelectedCanceledEvent, Sub(s) RaisePropertyChanged(s), SELECTED_PROP, "Is selected", String.Empty, undos)
            _bools(7) = oldVal
        End Set
    End Property

    ''' <summary>
    ''' Validates the value the model holds now by sending it through the same overridable test used
    ''' for proposed values.
    ''' </summary>
    Public Overridable Function CheckIsSelected(Optional errLog As Log = Nothing) As Log
        Return TestIsSelected(IsSelected, errLog)
    End Function

    ''' <summary>
    ''' Accepts any value and only prepares the log. Subclasses can override it to add rules, which
    ''' CheckIsSelected then picks up.
    ''' </summary>
    Public Overridable Function TestIsSelected(potential As Boolean, Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

#End Region ' Properties

#Region "Sub-class members"

#Region "Timeframe"

    ''' <summary>
    ''' Reads and writes go to _timeframeHelper, while the range that TestStartDate checks comes
    ''' from mySOS.
    ''' </summary>
    Public Property StartDate As DateTime Implements ITimeframeProvider.StartDate
        Get
            Return _timeframeHelper.StartDate
        End Get
        Set(value As DateTime)
            ' Formats both dates with the short-date pattern "d" for the undo description. Unlike
            ' the boolean setters, there is no equality check here, so assigning the same date
            ' still builds a pack and goes through UndoManager.
            StartDate(BuildChangeUndoPack(Of String)("start date", Me, StartDate.ToString("d"), value.ToString("d"))) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets 'System of Systems' start date.
    ''' </summary>
    ''' <param name="undos">Undo pack for undo/redo/mod history (if none, pass NO_UNDO).</param>
    ''' <param name="value">New start date.</param>
    Public WriteOnly Property StartDate(undos As IUndoPack) As DateTime
        Set(value As DateTime)
            ' Reads the old value straight from the helper, not from the public getter, and hands
            ' it to UndoManager as the before value.
            Dim oldVal As DateTime = _timeframeHelper.StartDate
            UndoManager.ExecuteUndoablePropertyChange(Of ITimeframeProvider, DateTime)(Me, StringID, "StartDate", oldVal, value, Sub(d) ResetStartDate(d), ChangingStartDateEvent, AfterChangingStartDateEvent, ChangedStartDateEvent, ChangeStartDateCanceledEvent, Sub(s) RaisePropertyChanged(s), START_DATE_PROP, "Start date", String.Empty, undos)
            _timeframeHelper.StartDate = oldVal
        End Set
    End Property

    Public ReadOnly Property EndDate As DateTime Implements ITimeframeProvider.EndDate
        Get
            Return _timeframeHelper.EndDate
        End Get
    End Property

    Public Overridable Function CheckStartDate(Optional errLog As Log = Nothing) As Log
        Return TestStartDate(StartDate, errLog)
    End Function

    ''' <summary>
    ''' Leaves validity entirely to _timeframeHelper.
    ''' </summary>
    Public Function IsValidDate(d As DateTime) As Boolean Implements ITimeframeProvider.IsValidDate
        Return _timeframeHelper.IsValidDate(d)
    End Function

    ''' <summary>
    ''' Checks a proposed start date against the system of systems' window, which runs from its
    ''' start to its start plus Duration. Both bounds are strict, so a date exactly on the start or
    ''' the end passes. For example, with a 10-day duration, a date 10 days after the start passes
    ''' and one 11 days after fails.
    ''' </summary>
    Public Overridable Function TestStartDate(potential As DateTime, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim timeframeStart As DateTime = mySOS.StartDate
        Dim timeframeEnd As DateTime = timeframeStart + mySOS.Duration

        'Check if date before timeframe start:
        If potential < timeframeStart Then
            ' Returns right after logging, so a date is never reported both before and after the
            ' window, and the interval test is skipped.
            LOGENTMGR.AddEntryIf(Of String)(ERRS.STRT_DT_BEFORE_SOS, errLog, Me, TMODriver.LogEntryRegistry, GetTypeAndIDString, mySOS.GetTypeAndIDString, timeframeStart.ToShortDateString)
            Return errLog
        End If

        'Check if date after timeframe end:
        If potential > timeframeEnd Then
            LOGENTMGR.AddEntryIf(Of String)(ERRS.STRT_DT_AFTER_SOS, errLog, Me, TMODriver.LogEntryRegistry, GetTypeAndIDString, mySOS.GetTypeAndIDString, timeframeEnd.ToShortDateString)
            Return errLog
        End If

        ' Counts time intervals from the system of systems' start to the proposed date. The true
        ' argument and the Integer.MinValue result below control whether the date lands on an
        ' acceptable interval.
        Dim intervalOfNewDate As Integer = mySOS.NumTimeIntervals(mySOS.StartDate, potential, True)

        'Check interval of new date:
        If intervalOfNewDate = Integer.MinValue Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.STRT_DT_BAD_INCS, errLog, Me, TMODriver.LogEntryRegistry,
                                                                    GetTypeAndIDString, mySOS.TimeUnits.ToString, mySOS.GetTypeAndIDString, timeframeStart.ToShortDateString)

        ' Returns the same log that was passed in, so callers can chain several Test and Check
        ' calls into one log.
        Return errLog
    End Function

#End Region ' Timeframe

#Region "Technology choices"

    ''' <summary>
    ''' Stored in slot 3 of _bools. The flag is a master switch for suboption dependencies on this
    ''' model.
    ''' </summary>
    Public Property UseSuboptionDependencies() As Boolean
        Get
            Return _bools(3)
        End Get
        Set(value As Boolean)
            If value = UseSuboptionDependencies Then Return
            ' Like the other boolean setters, this skips no-op assignments and otherwise builds an
            ' undo pack labelled with the current and new value.
            Me.UseSuboptionDependencies(BuildChangeUndoPack(Of Boolean)("suboption dependency use", Me, UseSuboptionDependencies, value)) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets whether there are suboption dependencies in this instance or not (T/F).
    ''' </summary>
    ''' <param name="undos">Undo pack for undo/redo/mod history (if none, pass NO_UNDO).</param>
    ''' <param name="value">True or false value representing master switch to toggle suboption  dependencies for this instance.</param>
    Public WriteOnly Property UseSuboptionDependencies(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If value = UseSuboptionDependencies Then Return
            Dim oldVal As Boolean = _bools(3)
            ' Uses the same UndoManager sequence as IsSelected, keyed by USE_SUBOPT_DEPS_PROP,
            ' with ResetUseSuboptionDependencies as the callback.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "UseSuboptionDependencies", oldVal, value, Sub(d) ResetUseSuboptionDependencies(d), ChangingUseSuboptionDependenciesEvent, AfterChangingUseSuboptionDependenciesEvent, ChangedUseSuboptionDependenciesEvent, ChangeUseSuboptionDependenciesCanceledEvent, Sub(s) RaisePropertyChanged(s), USE_SUBOPT_DEPS_PROP, "Use suboption dependencies", String.Empty, undos)
            _bools(3) = oldVal
        End Set
    End Property

    Public Overridable Function CheckUseSuboptionDependencies(Optional errLog As Log = Nothing) As Log
        Return TestUseSuboptionDependencies(UseSuboptionDependencies, errLog)
    End Function

    ''' <summary>
    ''' No rule restricts this flag yet, so only the log is prepared.
    ''' </summary>
    Public Overridable Function TestUseSuboptionDependencies(potential As Boolean, Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function


    ''' <summary>
    ''' Stored in slot 4 of _bools. CheckUsingOptionsOrVariables also reads this flag.
    ''' </summary>
    Public Property UseTechnologyOptions() As Boolean
        Get
            Return _bools(4)
        End Get
        Set(value As Boolean)
            If value = UseTechnologyOptions Then Return
            Me.UseTechnologyOptions(BuildChangeUndoPack(Of Boolean)("technology options use", Me, UseTechnologyOptions, value)) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets whether there are technology options in this instance or not (T/F).
    ''' </summary>
    ''' <param name="undos">Undo pack for undo/redo/mod history (if none, pass NO_UNDO).</param>
    ''' <param name="value">True or false value representing master switch to toggle technology options for this instance.</param>
    Public WriteOnly Property UseTechnologyOptions(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If value = UseTechnologyOptions Then Return
            Dim oldVal As Boolean = _bools(4)
            ' Uses the same UndoManager sequence keyed by USE_TEC_OPTS_PROP, with
            ' ResetUseTechnologyOptions as the callback.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "UseTechnologyOptions", oldVal, value, Sub(d) ResetUseTechnologyOptions(d), ChangingUseTechnologyOptionsEvent, AfterChangingUseTechnologyOptionsEvent, ChangedUseTechnologyOptionsEvent, ChangeUseTechnologyOptionsCanceledEvent, Sub(s) RaisePropertyChanged(s), USE_TEC_OPTS_PROP, "Use technology options", String.Empty, undos)
            _bools(4) = oldVal
        End Set
    End Property

    Public Overridable Function CheckUseTechnologyOptions(Optional errLog As Log = Nothing) As Log
        Return TestUseTechnologyOptions(UseTechnologyOptions, errLog)
    End Function

    Public Overridable Function TestUseTechnologyOptions(potential As Boolean, Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Stored in slot 6 of _bools. Slot 5 is not used in this part of the class.
    ''' </summary>
    Public Property UseTechnologyAreas() As Boolean
        Get
            Return _bools(6)
        End Get
        Set(value As Boolean)
            If value = UseTechnologyAreas Then Return
            Me.UseTechnologyAreas(BuildChangeUndoPack(Of Boolean)("technology areas use", Me, UseTechnologyAreas, value)) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets whether there are technology areas in this instance or not (T/F).
    ''' </summary>
    ''' <param name="undos">Undo pack for undo/redo/mod history (if none, pass NO_UNDO).</param>
    ''' <param name="value">True or false value representing master switch to toggle technology areas for this instance.</param>
    Public WriteOnly Property UseTechnologyAreas(undos As IUndoPack) As Boolean
        Set(value As Boolean)
            If value = UseTechnologyAreas Then Return
            Dim oldVal As Boolean = _bools(6)
            ' Uses the same UndoManager sequence keyed by USE_TEC_AREAS_PROP, with
            ' ResetUseTechnologyAreas as the callback.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, "UseTechnologyAreas", oldVal, value, Sub(d) ResetUseTechnologyAreas(d), ChangingUseTechnologyAreasEvent, AfterChangingUseTechnologyAreasEvent, ChangedUseTechnologyAreasEvent, ChangeUseTechnologyAreasCanceledEvent, Sub(s) RaisePropertyChanged(s), USE_TEC_AREAS_PROP, "Use technology areas", String.Empty, undos)
            _bools(6) = oldVal
        End Set
    End Property

    Public Overridable Function CheckUseTechnologyAreas(Optional errLog As Log = Nothing) As Log
        Return TestUseTechnologyAreas(UseTechnologyAreas, errLog)
    End Function

    Public Overridable Function TestUseTechnologyAreas(potential As Boolean, Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function


    ''' <summary>
    ''' Logs NOT_USING_OPTS_OR_VARS when neither technology options nor variables are in use.
    ''' Because usingVars is always False here, the entry depends only on UseTechnologyOptions being
    ''' off.
    ''' </summary>
    Public Overridable Function CheckUsingOptionsOrVariables(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim usingVars As Boolean = False

        'If we are not using options and not using variables....:
        If Not UseTechnologyOptions AndAlso Not usingVars Then _
            LOGENTMGR.AddEntryIf(Of String)(ERRS.NOT_USING_OPTS_OR_VARS, errLog, Me, TMODriver.LogEntryRegistry)

        Return errLog
    End Function

#End Region ' Technology choices

#Region "Suboptions"

#Region "Queries"

    ''' <summary>
    ''' By default only selected options and their selected suboptions count. Passing False scans
    ''' every suboption. The scan stops at the first suboption with imperfect probabilities and
    ''' returns False when there are no options.
    ''' </summary>
    Public Overridable ReadOnly Property HasImperfectSuboptionProbabilities(Optional selectedOnly As Boolean = True) As Boolean
        Get
            For Each opt As ModelTechnologyOption In LocalTechnologyOptions
                If selectedOnly AndAlso Not opt.IsSelected Then Continue For

                For Each sub_i As TechnologySuboption In opt.Suboptions
                    If selectedOnly AndAlso Not sub_i.IsSelected Then Continue For

                    If sub_i.HasImperfectProbabilities Then Return True
                Next
            Next

            Return False
        End Get
    End Property

#End Region ' Queries

#End Region ' Suboptions

#Region "Constraints"

    ''' <summary>
    ''' Scans constraints first, then necessitation dependencies, then obviation dependencies, and
    ''' stops at the first item with any hard limit. It returns False when all three collections are
    ''' empty.
    ''' </summary>
    Public Overridable ReadOnly Property HasHardLimits As Boolean
        Get
            For Each con As ModelConstraint In myCons
                If con.HasAnyHardLimits Then Return True
            Next

            For Each dep As NecessitationModelSuboptionDependency In myNecSuboptDeps
                If dep.HasAnyHardLimits Then Return True
            Next

            For Each dep As ObviationModelSuboptionDependency In myObvSuboptDeps
                If dep.HasAnyHardLimits Then Return True
            Next

            Return False
        End Get
    End Property

#Region "Single-suboption constraints"

#End Region ' Single-suboption constraints

#Region "Multi-suboption constraints"

#End Region ' Multi-suboption constraints

#End Region ' Constraints

#Region "Responses"

#Region "Queries"

    ''' <summary>
    ''' Counts only whether any dependency or constraint exists, not what it contains. A model with
    ''' one constraint that has no limits still returns True.
    ''' </summary>
    Public Overridable ReadOnly Property HasResponses As Boolean
        Get
            If myNecSuboptDeps.Count > 0 OrElse myObvSuboptDeps.Count > 0 Then Return True

            If myCons.Count > 0 Then Return True

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Each of the three mode queries delegates to HasResponsesOfType with one evaluation mode:
    ''' Indirect, Direct or Internal.
    ''' </summary>
    Public Overridable ReadOnly Property HasIndirectResponses As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Indirect)
        End Get
    End Property

    Public Overridable ReadOnly Property HasDirectResponses As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Direct)
        End Get
    End Property

    Public Overridable ReadOnly Property HasInternalResponses As Boolean
        Get
            Return HasResponsesOfType(ResponseFunction.EvaluationModeEnum.Internal)
        End Get
    End Property

#End Region ' Queries

#End Region ' Responses

#End Region ' Sub-class members

End Class
