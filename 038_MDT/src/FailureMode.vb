#Region "Imports statements"
Imports System.Reflection
Imports ICSharpCode.SharpZipLib.Zip
Imports Common
Imports Common.Distributions
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Entities
Imports Common.Collections
#End Region

''' <summary>
''' FailureMode represents a type of failure that can occur
''' with respect to a particular component
''' </summary>
''' <remarks>
''' A failure mode has a name
''' A failure mode has an MTBF (mean time between failures). An Exponential distribution is typically used
''' for this variable.
''' We also record the mean time (MTTR) that it takes to repair this failure mode.
''' A gamma distribution is typically used for the MTTR.
''' </remarks>
<Serializable, TypeName("failure mode")>
Public Class FailureMode

    Inherits Entity

    ''' <summary>
    ''' Each value keys a log prototype assigned in the shared constructor; a new value needs a
    ''' prototype there too, or it has no message text.
    ''' </summary>
    Private Enum ERRS

        ''' <summary>
        ''' There is no MTTR distribution
        ''' </summary>
        NO_MTTR

        ''' <summary>
        ''' There is no MTBF distribution
        ''' </summary>
        NO_MTBF

        '''<summary>
        '''The mean time to repair value may be negative.
        ''' </summary>
        MTTR_MAY_BE_NEG

        '''<summary>
        '''The mean time to repair cannot be positive.
        ''' </summary>
        MTTR_NON_POS

        '''<summary>
        '''The mean time to repair will always be negative
        ''' </summary>
        MTTR_WILL_BE_NEG

        ''' <summary>
        ''' The MTBF value may be negative.
        ''' </summary>
        MTBF_MAY_BE_NEG

        ''' <summary>
        ''' The MTBF value cannot be positive.
        ''' </summary>
        MTBF_NON_POS

        ''' <summary>
        ''' The MTBF value  is always negative.
        ''' </summary>
        MTBF_WILL_BE_NEG

        '''<summary>
        ''' Both the MTBF and MTTR values are non-positive
        ''' </summary>
        MTBF_AND_MTTR_NON_POS
    End Enum

    ''' <summary>
    ''' Tag used for the mttr
    ''' </summary>
    <NonSerialized> Private Const MTTR_TAG As String = "MTTR"

    ''' <summary>
    ''' Tag used for mtbf
    ''' </summary>
    <NonSerialized> Private Const MTBF_TAG As String = "MTBF"

    ''' <summary>
    ''' Property info for the MTTR property
    ''' </summary>
    <NonSerialized> Private Shared ReadOnly MTTR_PROP As PropertyInfo = GetType(FailureMode).GetProperty(MTTR_TAG, Type.EmptyTypes)

    ''' <summary>
    ''' Property info for the MTBF property
    ''' </summary>
    <NonSerialized> Private Shared ReadOnly MTBF_PROP As PropertyInfo = GetType(FailureMode).GetProperty(MTBF_TAG, Type.EmptyTypes)

#Region "Attributes"

    ''' <summary>
    ''' Response raised when the MTTR itself is going to be modified.
    ''' </summary>
    ''' <remarks>
    ''' Handlers can attempt to cancel <see cref="FailureMode"/> by throwing 
    ''' an exception.
    ''' </remarks>
    <NonSerialized> Public Event ChangingMTTR As EventHandler(Of FailureMode, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised after the MTTR is changing but before the value actually is changed.
    ''' </summary>
    <NonSerialized> Public Event AfterChangingMTTR As EventHandler(Of FailureMode, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised after the MTTR value is changed.
    ''' </summary>
    <NonSerialized> Public Event ChangedMTTR As EventHandler(Of FailureMode, ModifiedValueWithUndoEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised when something occurs that causes the change value to cancel.
    ''' </summary>
    <NonSerialized> Public Event ChangeMTTRCanceled As EventHandler(Of FailureMode, ModifyValueCanceledEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised when the MTBF itself is going to be modified.
    ''' </summary>
    ''' <remarks>
    ''' Handlers can attempt to cancel <see cref="FailureMode"/> by throwing 
    ''' an exception.
    ''' </remarks>
    <NonSerialized> Public Event ChangingMTBF As EventHandler(Of FailureMode, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised after the MTBF is changing but before the value actually is changed.
    ''' </summary>
    <NonSerialized> Public Event AfterChangingMTBF As EventHandler(Of FailureMode, ModifyingValueEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised after the MTBF value is changed.
    ''' </summary>
    <NonSerialized> Public Event ChangedMTBF As EventHandler(Of FailureMode, ModifiedValueWithUndoEventArgs(Of IDistribution))

    ''' <summary>
    ''' Response raised when something occurs that causes the change value to cancel.
    ''' </summary>
    <NonSerialized>
    Public Event ChangeMTBFCanceled As _
    EventHandler(Of FailureMode, ModifyValueCanceledEventArgs(Of IDistribution))

#End Region

#Region "Base class member overrides"

    ''' <summary>
    ''' Computed on each read, so it is left out of JSON output.
    ''' </summary>
    <Json.Serialization.JsonIgnore>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))

        ' The base prototypes are added first, then this class's.
        MyBase.GetEntryPrototypes(into)

        ' Add all log entries
        into.AddRange(LOGENTMGR.AllPrototypes)

    End Sub

#End Region

#Region "Log entries"

    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        ' Entity's entries are registered before this class's own.
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    ''' <summary>
    ''' Holds all the log entry prototypes
    ''' </summary>
    <NonSerialized> Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(FailureMode), False)

#End Region

#Region "Properties"

    ''' <summary>
    ''' Get/set the time to repair variable
    ''' </summary>
    <EventAffiliatedValueAttribute()>
    Public Property MTTR As IDistribution
        Get
            Return _mttrDist
        End Get
        Set(value As IDistribution)
            ' A setter with no undo pack still goes through the undoable path with a fresh
            ' pack, so events and undo recording always happen; callers that group several
            ' changes use the indexed setter with their own pack.
            MTTR(New UndoPack("")) = value
        End Set
    End Property
    Private _mttrDist As IDistribution

    ''' <summary>
    ''' This is the setter for the MTTR property (MTTR variable representing a probability
    ''' distribution).
    ''' </summary>
    ''' <param name="value">the probability distribution for time to repair the component.</param>
    <Json.Serialization.JsonIgnore>
    Public WriteOnly Property MTTR(undos As IUndoPack) As IDistribution
        Set(value As IDistribution)
            ' Wrap if the distribution is a user-defined type native to the
            ' database
            value = WrapCustomDistributionIfNeeded(value)
            ' MTTR_PROP was looked up with Type.EmptyTypes so it resolves to the parameterless
            ' MTTR property; the indexed setter shares the name, and a lookup by name alone
            ' would be ambiguous. Wrapping runs before this call, so the change description,
            ' the events and the undo record all see the wrapped distribution rather than the
            ' raw one.
            UndoManager.ExecuteUndoablePropertyChange(Me, MTTR_TAG, _mttrDist, value,
                ChangingMTTREvent, AfterChangingMTTREvent, ChangedMTTREvent, ChangeMTTRCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged, MTTR_PROP, "MTTR change",
                Common.Entities.UtilFuncs.BuildChangeDescription(MTTR_TAG, Me, _mttrDist, value), undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Get/set the time between failures variable
    ''' </summary>
    <EventAffiliatedValueAttribute>
    Public Property MTBF As IDistribution
        Get
            Return _mtbfDist
        End Get
        Set(value As IDistribution)
            ' Like the MTTR setter, this always routes through the undoable indexed setter.
            MTBF(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' This is the setter for the MTBF property (MTBF variable representing a probability
    ''' distribution).
    ''' </summary>
    ''' <param name="dist">the probability distribution for time to failure for the component.</param>
    <Json.Serialization.JsonIgnore>
    Public WriteOnly Property MTBF(undos As IUndoPack) As IDistribution
        Set(dist As IDistribution)
            ' Check to see if this is automatically a custom distribution specific
            ' to the database and wrap it if needed
            dist = WrapCustomDistributionIfNeeded(dist)
            ' Same steps as the MTTR setter: wrap first, then build the description from the
            ' current field and the new value before the change is applied, so the undo text
            ' names both the old and the new distribution.
            UndoManager.ExecuteUndoablePropertyChange(Me, MTBF_TAG, _mtbfDist, dist,
                ChangingMTBFEvent, AfterChangingMTBFEvent, ChangedMTBFEvent, ChangeMTBFCanceledEvent,
                AddressOf MyBase.RaisePropertyChanged, MTBF_PROP, "MTBF change",
                Common.Entities.UtilFuncs.BuildChangeDescription(MTBF_TAG, Me, _mtbfDist, dist), undos, Nothing, True)
        End Set
    End Property
    Private _mtbfDist As IDistribution

    ''' <summary>
    ''' Lists a list of probability distribution names that can be used for MTBF values.
    ''' </summary>
    <NonSerialized> Public Shared ReadOnly MTBF_DISTS As String()

    ''' <summary>
    ''' Lists a list of probability distribution names that can be used for MTTR values.
    ''' </summary>
    <NonSerialized> Public Shared ReadOnly MTTR_DISTS As String()

#End Region

#Region "Methods"

    ''' <summary>
    ''' Fills all entries needed to load all base properties into the grid
    ''' </summary>
    ''' <param name="pe">The property entry</param>
    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry)

        ' A missing distribution is shown as an empty string, not as an error; MTBF is listed
        ' before MTTR.
        pe.AddSubProperty(MTBF_TAG, If(MTBF Is Nothing, "", MTBF.ToString()),
                          "", "", Nothing, Nothing, Nothing)

        pe.AddSubProperty(MTTR_TAG, If(MTTR Is Nothing, "", MTTR.ToString()),
                          "", "", Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Checks the distribution to make sure it properly infuses it with the repair time 
    ''' </summary>
    ''' <param name="owner">The name of the owner</param>
    ''' <param name="errLog">An error log </param>
    ''' <returns>The error log </returns>
    Public Overridable Function CheckMTTR(owner As String,
                                          Optional errLog As Log = Nothing) As Log

        ' Validate
        ValidateLog(errLog)

        ' Make sure there is a distribution
        If _mttrDist Is Nothing Then

            ' Add to the error log
            LOGENTMGR.AddEntryIf(ERRS.NO_MTTR, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

        Else

            ' If we don't already know we're going to have problems with it in a moment
            Dim distLog As Log = _mttrDist.CheckDistribution()

            ' Associate us to all logged messages
            ProcessDistributionMessages(Me, owner, MTTR_TAG, distLog)

            ' Bubble up messages from distribution
            errLog.Merge(distLog)

            ' If there's already an error in the distribution
            If distLog.HasErrors Then Return errLog

            ' If this is a custom distribution and someone doesn't know, let them
            ' know that custom distributions aren't supported when not run in the 
            ' context of the database
            If IsACustomDistribution(_mttrDist) AndAlso Not Driver.INSTANCE.IsPyMDT Then
                ' Only reached when CheckDistribution found no errors, so Support and CDF are
                ' never asked of a distribution already known to be invalid. The custom
                ' warning is merged in and the range checks still run after it.
                errLog.Merge(CreateCustomDistributionWarning(Me, owner, MTTR_TAG))
            End If

            ' Get the min and max of the distribution
            Dim suppLimits As Pair(Of Double, Double) = _mttrDist.Support()

            ' Warn the user if the MTTR is always negative
            If suppLimits.Second < 0 Then

                ' Warn the user
                LOGENTMGR.AddEntryIf(ERRS.MTTR_WILL_BE_NEG, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

                ' MTTR can never be positive
            ElseIf suppLimits.Second = 0 Then

                ' Warn the user
                LOGENTMGR.AddEntryIf(ERRS.MTTR_NON_POS, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

                ' Can generate negative numbers
            ElseIf suppLimits.First < 0 Then

                ' Warn the user if the MTTR can generate negative
                ' Compute the likelihood of negative numbers
                Dim probOfNeg As Double = _mttrDist.CDF(0.0)

                ' If it is greater than a certain tolerance,
                If probOfNeg >= 0.000001 Then

                    ' Warn the user
                    LOGENTMGR.AddEntryIf(ERRS.MTTR_MAY_BE_NEG, errLog, Me, Driver.LogEntryRegistry,
                                              GetTypeAndIDString(), owner, FormatAsPercentage(probOfNeg))

                End If

            End If

        End If

        ' The MTTR range checks follow the same order as for MTBF. A chance of a negative
        ' value below 0.000001 (one in a million) adds no entry, even when the lower bound is
        ' negative.
        Return errLog

    End Function

    ''' <summary>
    ''' Checks the mtbf distribution
    ''' </summary>
    ''' <param name="owner">The name of the owner</param>
    ''' <param name="errLog">the error log to fill</param>
    ''' <returns>the error log</returns>
    Public Overridable Function CheckMTBF(owner As String,
                                          Optional errLog As Log = Nothing) As Log

        ' Validate
        ValidateLog(errLog)

        ' Make sure there is a distribution
        If _mtbfDist Is Nothing Then

            ' Add to the error log
            LOGENTMGR.AddEntryIf(ERRS.NO_MTBF, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

        Else

            ' If we don't already know we're going to have problems with it in a moment
            Dim distLog As Log = _mtbfDist.CheckDistribution()

            ' Associate us to all logged messages
            ProcessDistributionMessages(Me, owner, MTBF_TAG, distLog)

            ' Bubble up messages from distribution
            errLog.Merge(distLog)

            ' If there's already an error in the distribution
            If distLog.HasErrors Then Return errLog

            ' If this is a custom distribution and someone doesn't know, let them
            ' know that custom distributions aren't supported when not run in the 
            ' context of the database
            If IsACustomDistribution(_mtbfDist) AndAlso Not Driver.INSTANCE.IsPyMDT Then
                errLog.Merge(CreateCustomDistributionWarning(Me, owner, MTBF_TAG))
            End If

            ' Get the min and max of the distribution
            Dim suppLimits As Pair(Of Double, Double) = _mtbfDist.Support()

            ' Warn the user if the MTBF is always negative
            If suppLimits.Second < 0 Then

                ' Warn the user
                LOGENTMGR.AddEntryIf(ERRS.MTBF_WILL_BE_NEG, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

            ElseIf suppLimits.Second = 0 Then

                ' Only one range entry is added per distribution, because the branches are
                ' checked in order: an upper bound below 0 wins, then an upper bound of
                ' exactly 0, then a lower bound below 0. A Fixed value of 0 has support (0, 0)
                ' and lands here. A Normal with mean 5 and standard deviation 2 reaches the
                ' last branch, and CDF(0) is about 0.0062, which is logged as "0.62%".
                LOGENTMGR.AddEntryIf(ERRS.MTBF_NON_POS, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString(), owner)

                ' Can generate negative values
            ElseIf suppLimits.First < 0 Then

                ' Compute the likelihood of negative numbers
                Dim probOfNeg As Double = _mtbfDist.CDF(0.0)

                ' If it is greater than a certain tolerance,
                If probOfNeg >= 0.000001 Then
                    ' Warn the user
                    LOGENTMGR.AddEntryIf(ERRS.MTBF_MAY_BE_NEG, errLog, Me, Driver.LogEntryRegistry,
                                              GetTypeAndIDString(), owner, FormatAsPercentage(probOfNeg))

                End If

            End If

        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Checks both the MTBF and MTTR relationship
    ''' </summary>
    ''' <param name="owner">The owner</param>
    ''' <param name="errLog">The error log </param>
    ''' <returns>The error log </returns>
    Public Overridable Function CheckMTBFAndMTTRRelationship(owner As String,
                                                             Optional errLog As Log = Nothing) As Log

        ' Validate
        ValidateLog(errLog)

        ' Make sure both distributions are available
        If _mttrDist Is Nothing OrElse _mtbfDist Is Nothing Then Return errLog

        ' If neither can generate values greater than 0 which allows a simulation to potentially get
        ' "stuck"
        If _mtbfDist.Support().Second <= 0 Then
            ' An entry is added only when both upper bounds are at most 0; if either
            ' distribution can produce a positive time, the pair is accepted. Unlike the
            ' single checks, this runs even if a distribution reported errors, so two Fixed
            ' values of 0 give MTBF_NON_POS, MTTR_NON_POS and this entry together.
            If _mttrDist.Support().Second <= 0 Then

                ' Bubble an error to the user
                LOGENTMGR.AddEntryIf(ERRS.MTBF_AND_MTTR_NON_POS, errLog, Me, Driver.LogEntryRegistry,
                                          GetTypeAndIDString(), owner)

            End If
        End If

        Return errLog

    End Function

    ''' <summary>
    ''' Checks the MTTR and MTTF distributions to make sure they are within limits
    ''' or are generally appopriate
    ''' </summary>
    ''' <param name="owner">The name of the owner</param>
    ''' <param name="errLog">An error log</param>
    ''' <returns>The error log</returns>
    Public Overridable Overloads Function VerifyUsability(owner As String,
                                                          Optional errLog As Log = Nothing) As Log

        ' The base checks run first and their log is reused. The results of the three checks
        ' below are discarded, so each must add to this same log object. Entries appear in the
        ' order MTTR, MTBF, relationship.
        errLog = MyBase.VerifyUsability(errLog)

        ' Check the MTTR distribution to make sure it can
        ' Not simulate problems
        CheckMTTR(owner, errLog)

        ' Check the MTBF distribution, to make sure it can
        ' not simulate problems
        CheckMTBF(owner, errLog)

        ' Check the interrelationship
        CheckMTBFAndMTTRRelationship(owner, errLog)

        Return errLog

    End Function

    ''' <summary>
    ''' Checks the MTTR and MTTF distributions to make sure they are within limits
    ''' or are generally appopriate
    ''' </summary>
    ''' <param name="errLog">The error log to add to</param>
    ''' <returns>The error log</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

        ' "unspecified" stands in as the owner text when no owner is given.
        Return VerifyUsability("unspecified", errLog)

    End Function

    ''' <summary>
    ''' Checks the various textual notes for keywords that may indicate to do items.
    ''' </summary>
    ''' <param name="toDoLog">The log to which error entries will be made.</param>
    ''' <param name="ignoreCase">If true ignore case in string comparisons.</param>
    ''' <returns>toDoLog</returns>
    Public Overridable Function CheckFailureModeNotesForToDos(Optional toDoLog As Log = Nothing,
                                                              Optional ignoreCase As Boolean = True) As Log

        ' Only the shared entity notes are scanned; this class adds no text fields of its own.
        Return CheckEntityNotesForToDos(toDoLog, ignoreCase)

    End Function
#End Region

#Region "Equality"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Uses the copy constructor, so the distributions are cloned as well.
        Return New FailureMode(Me, copyUID)
    End Function

    Public Overrides Overloads Function Equals(obj As Object) As Boolean

        ' If same reference
        If obj Is Me Then Return True

        ' Otherwise use polymorphic equality method
        Dim other As FailureMode = TryCast(obj, FailureMode)
        ' Goes through the = operator, so Equals and = always agree.
        Return other IsNot Nothing AndAlso Me = other

    End Function

    ''' <summary>
    ''' The id map is passed only to the entity-level comparison; distributions are compared
    ''' with no map.
    ''' </summary>
    Public Overrides Overloads Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean

        ' If the same ref
        If other Is Me Then Return True

        ' If the entity level check fails
        If Not MyBase.Equals(other, idMap) Then Return False

        Dim oOther As FailureMode = TryCast(other, FailureMode)
        ' A non-FailureMode entity is never equal, even if the entity-level fields match.
        If oOther Is Nothing Then Return False

        ' Compare w/ mapping -- distributions
        Return  _
            EqualsMaybeNull(_mtbfDist, oOther._mtbfDist, Nothing) AndAlso
        EqualsMaybeNull(_mttrDist, oOther._mttrDist, Nothing)

    End Function

    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean

        ' If the same ref
        If other Is Me Then Return True

        ' If the Identified Level Check fails
        If Not MyBase.NonGUIDEquals(other) Then Return False

        Dim oOther As FailureMode = TryCast(other, FailureMode)
        ' Same distribution comparison as Equals, but after the non-GUID identity check, so
        ' two copies with different ids can still match.
        If oOther Is Nothing Then Return False

        ' Compare Values -- distributions
        Return _
            EqualsMaybeNull(_mtbfDist, oOther._mtbfDist, Nothing) AndAlso
        EqualsMaybeNull(_mttrDist, oOther._mttrDist, Nothing)

    End Function

    ''' <summary>
    ''' Two Nothing references are equal through the reference check.
    ''' </summary>
    Public Shared Operator =(o1 As FailureMode, o2 As FailureMode) As Boolean

        ' If the same ref
        If o1 Is o2 Then Return True

        ' If the Identified Level Check fails
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False

        ' Compare Values -- distributions
        Return _
            EqualsMaybeNull(o1._mtbfDist, o2._mtbfDist, Nothing) AndAlso
        EqualsMaybeNull(o1._mttrDist, o2._mttrDist, Nothing)

    End Operator

    Public Shared Operator <>(o1 As FailureMode, o2 As FailureMode) As Boolean
        ' Defined as the negation of =, so the two can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Serialize the object to the output
    ''' </summary>
    ''' <param name="typeTag">The tag</param>
    ''' <param name="into">The output</param>
    ''' <param name="forAppVersion">The version of the app</param>
    ''' <param name="errLog">An error log</param>
    ''' <returns>the error log</returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log
        ' The base entity data is written before the two distributions.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The getters return the fields, so a Nothing distribution is passed as Nothing.
        into.AddObject(MTTR_TAG, MTTR)
        into.AddObject(MTBF_TAG, MTBF)
        Return errLog
    End Function

    ''' <summary>
    ''' Deserialize from the input
    ''' </summary>
    ''' <param name="typeTag">the tag</param>
    ''' <param name="from">the input</param>
    ''' <param name="forAppVersion">app version</param>
    ''' <param name="errLog">An error log</param>
    ''' <returns>The error log</returns>
    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version,
                                          Optional errLog As Log = Nothing) As Log
        ' The base entity data is read first, matching Serialize.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Fields are set directly, not through the MTTR and MTBF setters, so loading raises no
        ' change events, records no undo step and skips custom-distribution wrapping. Each
        ' value is found by its tag, so the read order need not match the write order.
        _mttrDist = from.ExtractObject(Of IDistribution)(MTTR_TAG, StringID)
        _mtbfDist = from.ExtractObject(Of IDistribution)(MTBF_TAG, StringID)
        Return errLog
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Formats a distribution value as a percentage
    ''' </summary>
    ''' <param name="val">The distribution value</param>
    ''' <returns>The percentage string</returns>
    Private Shared Function FormatAsPercentage(val As Double) As String

        ' The probability (0 to 1) is scaled to a percent and shown with up to 8 decimals,
        ' trailing zeros dropped. For example 0.0123 becomes "1.23" and the threshold 0.000001
        ' becomes "0.0001".
        val = val * 100.0
        Dim fmt As String = "0.########"
        Dim result As String = val.ToString(fmt)
        For num As Integer = 2 To 9
            If result.IndexOfAny({"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}) <> -1 Then Exit For
            fmt = fmt & "0"
            result = val.ToString(fmt)
        Next

        ' The percent sign is added after formatting, so it is never scaled or rounded with
        ' the number.
        Return result & "%"

    End Function

    ''' <summary>
    ''' Shared field initializers, including LOGENTMGR, run before this body, so the manager
    ''' exists when prototypes are assigned here.
    ''' </summary>
    Shared Sub New()

        ' Fill the lists of allowed distributions
        MTBF_DISTS = {GetTypeName(Of Discrete)("Name"), GetTypeName(Of Exponential)("Name"),
            GetTypeName(Of Triangular)("Name"), GetTypeName(Of Normal)("Name"), GetTypeName(Of LogNormal)("Name"),
            GetTypeName(Of Fixed)("Name"), GetTypeName(Of Uniform)("Name"), GetTypeName(Of PlacementDistribution)("Name"),
            GetTypeName(Of TimeOfYearBiasDistribution)("Name")}
        ' The MTTR list is the first seven names of the MTBF list; PlacementDistribution and
        ' TimeOfYearBiasDistribution are offered only for MTBF.
        MTTR_DISTS = {GetTypeName(Of Discrete)("Name"), GetTypeName(Of Exponential)("Name"),
            GetTypeName(Of Triangular)("Name"), GetTypeName(Of Normal)("Name"), GetTypeName(Of LogNormal)("Name"),
            GetTypeName(Of Fixed)("Name"), GetTypeName(Of Uniform)("Name")}

        ' Assign log entries
        LOGENTMGR.Prototype(ERRS.NO_MTTR) =
            MakePrototype(LogCategories.Error,
                          "An MTTR distribution has not been defined for {0} of {1}.",
                          "A mean time to repair distribution must be supplied for all failure modes even if" &
                          " it is a fixed value or infinite.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        LOGENTMGR.Prototype(ERRS.NO_MTBF) =
            MakePrototype(LogCategories.Error,
                          "An MTBF distribution has not been defined for {0} of {1}.",
                          "A mean time between failures distribution must be supplied for all failure modes.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        ' In every prototype, {0} is the type and ID string, {1} the owner and {2} the
        ' formatted percentage, matching the argument order passed to AddEntryIf in the
        ' checks.
        LOGENTMGR.Prototype(ERRS.MTBF_MAY_BE_NEG) =
            MakePrototype(LogCategories.Error,
                          "The MTBF distribution for {0} of {1} can produce negative values (~{2} chance).",
                          "A mean time between failures value must be greater than or equal to 0 " &
                          "and should generally be greater than 0.  " &
                          "Any negative values produced during simulations will be replaced " &
                          "with the value 0.",
                          {"The type and name of this failure mode.", "The owner of this failure mode.",
                           "The likelihood of a negative MTBF value being produced."})

        LOGENTMGR.Prototype(ERRS.MTBF_NON_POS) =
            MakePrototype(LogCategories.Error,
                          "The MTBF distribution for {0} of {1} cannot produce values greater than 0.",
                          "A mean time between failures value must be greater than or equal to 0 and " &
                          "should generally be greater than 0.  As such, it should be possible to " &
                          "generate values that are greater than zero.  " &
                          "Otherwise, the component can never operate.  It simply fails immediately upon " &
                          "activation. If this is the desired behavior then you can safely ignore this warning.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        LOGENTMGR.Prototype(ERRS.MTBF_WILL_BE_NEG) =
            MakePrototype(LogCategories.Error,
                          "The MTBF distribution for {0} of {1} can only produce negative values.",
                          "A mean time between failures value must be greater than or equal to 0 and " &
                          "should generally be greater than 0.  As such, it should be possible to " &
                          "generate values that are greater than zero.  Since negative values are raised " &
                          "to 0, the net effect is an inability to produce positive values.  " &
                          "Therefore, the component can never operate.  It simply fails " &
                          "immediately upon activation. If this is the desired behavior then you can safely " &
                          "ignore this warning.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        LOGENTMGR.Prototype(ERRS.MTTR_MAY_BE_NEG) =
            MakePrototype(LogCategories.Error,
                          "The MTTR distribution for {0} of {1} can produce negative values (~{2} chance).",
                          "A mean time to repair value must be greater than or equal to 0 and should generally " &
                          "be greater " &
                          "than 0.  " &
                          "Any negative values produced during simulations will be replaced with the value 0.",
                          {"The type and name of this failure mode.", "The owner of this failure mode.",
                           "The likelihood of a negative MTTR value being produced."})
        LOGENTMGR.Prototype(ERRS.MTTR_NON_POS) =
            MakePrototype(LogCategories.Error,
                          "The MTTR distribution for {0} of {1} cannot produce values greater than 0.",
                          "A mean time to repair value must be greater than or equal to 0 and should generally " &
                          "be greater than 0.  As such, it should be possible to generate values that " &
                          "are greater than zero.  Otherwise, the component is instantly repaired upon " &
                          "failure.  If this is the desired behavior " &
                          "then you can safely ignore this warning.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        LOGENTMGR.Prototype(ERRS.MTTR_WILL_BE_NEG) =
            MakePrototype(LogCategories.Error,
                          "The MTTR distribution for {0} of {1} can only produce negative values.",
                          "A mean time to repair value must be greater than or equal to 0 and should generally " &
                          "be greater than 0.  As such, it should be possible to generate values that " &
                          "are greater than zero.  Since negative values are raised to 0, " &
                          "the net effect is an inability to produce positive values.  " &
                          "Therefore, the component is instantly repaired upon " &
                          "failure.  If this is the desired behavior then you can safely ignore this warning.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        ' Filed under Definition, not Usage like the single-distribution entries, since the
        ' pair together can stall a simulation.
        LOGENTMGR.Prototype(ERRS.MTBF_AND_MTTR_NON_POS) =
            MakePrototype(LogCategories.Error,
                          "Neither the MTBF or MTTR distributions for {0} of {1} can produce positive (greater " &
                          "than 0) values.",
                          "Noting that " &
                          "negative values produced by an MTTR or MTBF distribution are replaced by 0, " &
                          "if neither the MTTR or MTBF distributions can produce strictly positive values, " &
                          "then there is a high risk of a simulation getting ""stuck"" forever failing and " &
                          "repairing a component without passing any time.",
                          {"The type and name of this failure mode.", "The owner of this failure mode."})

        ' Runs after every prototype above has been assigned.
        LOGENTMGR.AssertEntityType(GetType(FailureMode))

    End Sub

    ''' <summary>
    ''' Normal constructor
    ''' </summary>
    Public Sub New()
        MyBase.New(String.Empty, True, True)
    End Sub

    ''' <summary>
    ''' Initializes the name
    ''' </summary>
    ''' <param name="name">The name</param>
    Public Sub New(name As String)
        MyBase.New(name, True, True)
    End Sub

    ''' <summary>
    ''' Create a failure mode that is a copy of another
    ''' </summary>
    ''' <param name="copy">the other failure mode</param>
    Public Sub New(copy As FailureMode, Optional copyUID As Boolean = False)

        ' Copy generic entity info
        MyBase.New(DirectCast(copy, Entity), copyUID)

        ' Copy properties
        _mttrDist = If(copy._mttrDist Is Nothing, Nothing, copy._mttrDist.Clone())
        ' Each distribution is cloned so the copy never shares a distribution object with the
        ' source; Nothing stays Nothing.
        _mtbfDist = If(copy._mtbfDist Is Nothing, Nothing, copy._mtbfDist.Clone())

    End Sub

#End Region

End Class
