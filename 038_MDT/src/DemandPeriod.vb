#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports Statements"

Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
Imports Common.Util.UtilFuncs

#End Region

#Region "Microgrid Sizing Capability/My IO Namespace"

'''<summary>A class for maintaining information about a demand period </summary>
'''
'''<remarks>Sep 20, 2013; modified Dec 11, 2018</remarks>
<Common.Util.TypeName("period")>
Public Class DemandPeriod : Inherits MonthHourInput

#Region "Events"

    '''<summary>Event that is raised to check whether a demand period change is about to take place</summary>
    Public Event ChangingDemandPeriod As Common.Events.UtilFuncs.EventHandler(Of DemandPeriod, ModifyingValueEventArgs(Of DemandPeriodEnum))

    '''<summary>Event that is raised after the demand period is changed</summary>
    Public Event AfterChangingDemandPeriod As Common.Events.UtilFuncs.EventHandler(Of DemandPeriod, ModifyingValueEventArgs(Of DemandPeriodEnum))

    '''<summary>Event that is raised when the demand period has been changed</summary>
    Public Event ChangedDemandPeriod As Common.Events.UtilFuncs.EventHandler(Of DemandPeriod, ModifiedValueWithUndoEventArgs(Of DemandPeriodEnum))

    '''<summary>Event that is raised when a requested demand period change has been canceled</summary>
    Public Event ChangeDemandPeriodCanceled As Common.Events.UtilFuncs.EventHandler(Of DemandPeriod, ModifyValueCanceledEventArgs(Of DemandPeriodEnum))

#End Region

#Region "Type Indentification; Overrides of IMSCEntity"

    '''<summary><para>Returns a string that represents the type of this object.  NOTE that this value is mapped to
    ''' the ProjectDataDB after being returned by this function</para>
    '''<para>Since this function is not used for deserialization, there is not a coupling between it's value and
    ''' the tag used to identify a serialized instance of this type (although they are both beautified here)</para>
    '''</summary>
    Public Overrides ReadOnly Property TypeName() As String
        Get
            Return GetTypeName(Of DemandPeriod)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Data"

    '''<summary>The demand period type of this instance</summary>
    Private _demandPeriod As DemandPeriodEnum = DemandPeriodEnum.MID_PEAK

#End Region

#Region "Data Access"

    '''<summary>Property for the literal value of demand period type corresponding to this instance</summary>
    <EventAffiliatedValue> _
    Public Property cfc() As DemandPeriodEnum
        Get
            Return _demandPeriod
        End Get
        Set(ByVal value As DemandPeriodEnum)
            ' Each plain assignment gets its own empty-named undo pack, so it is never grouped
            ' with other changes; callers that need grouping use cfd with a shared pack.
            Dim undos As IUndoPack = New UndoPack("")
            Me.cfd(undos) = value
        End Set
    End Property

#End Region

#Region "Advanced Getters/Setters"

    '''<summary>Sets the _demandPeriod value corresponding to this instance</summary>
    '''<param name="undos">the IUndoPack object on which to register any undo/redo information that is generated (or
    ''' modified) within this function</param>
    '''<value>
    ''' the new demand period value corresponding to this instance
    '''</value>
    Default Public WriteOnly Property cfd(ByVal undos As IUndoPack) As DemandPeriodEnum
        Set(value As DemandPeriodEnum)
            ' An assignment of the current value does nothing: no events, no undo entry and no
            ' property-changed notification.
            If value <> _demandPeriod Then
                ' The change description is built before this call runs, while cfc still
                ' returns the old value, so it names the old and new periods in that order.
                UndoManager.ExecuteUndoablePropertyChange(Of DemandPeriod, DemandPeriodEnum)(Me, DEM_PER_TAG, _
                            _demandPeriod, value, _
                            ChangingDemandPeriodEvent, AfterChangingDemandPeriodEvent, ChangedDemandPeriodEvent, ChangeDemandPeriodCanceledEvent, _
                            New Common.Util.UtilFuncs.UnarySub(Of String)(AddressOf MyBase.RaisePropertyChanged), DEMAND_PERIOD_PROP, "demand period change", _
                            Common.Entities.UtilFuncs.BuildChangeDescription(Of String)("Demand Period", Me, GetEnumDisplayValue(Of DemandPeriodEnum)(Me.cfc, "Name"), GetEnumDisplayValue(Of DemandPeriodEnum)(value, "Name")), undos)
            End If
        End Set
    End Property

#End Region

#Region "Installation"

    '''<summary>checks the validity of this object and throws an exception if any prohibit an
    ''' installation onto the specified MSC</summary>
    '''<param name="into">the EnterpriseSizing object into which to install this object</param>
    '''<param name="undos">the IUndoPack to use in creating undo/redo information for the
    ''' installation</param>
    '''<exception cref="ApplicationError">always</exception>
    '''<remarks>May 13, 2013; modified Dec 10, 2018</remarks>
    Public Overrides Sub Install(ByVal into As MicrogridSizingCapability, Optional undos As IUndoPack = Nothing)
        ' Always throws, whatever undos holds; no undo information is registered.
        Throw New ApplicationError("Cannot install a demand period directly into an MSC.")
    End Sub

    '''<summary>checks the validity of this object and throws an exception if any prohibit an
    ''' installation onto tbe specified site</summary>
    '''<param name="into">the site into which to install this object</param>
    '''<param name="undos">the IUndoPack to use in creating undo/redo information for the
    ''' installation</param>
    '''<exception cref="ApplicationError">always</exception>
    '''<remarks>May 13, 2013; modified Dec 10, 2018</remarks>
    Public Overrides Sub Install(ByVal into As Site, Optional undos As IUndoPack = Nothing)
        ' Always throws, whatever undos holds; no undo information is registered.
        Throw New ApplicationError("Cannot install a demand period directly into a site.")
    End Sub

#End Region

#Region "Cloning"

    '''<summary>Creates a new instance of this object in the specified microgrid sizing capability</summary>
    '''<returns>the clone</returns>
    '''<remarks>May 22, 2013; modified Jan 10, 2018</remarks>
    Public Overrides Function Clone(ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False) As IMSCEntity
        ' The copy constructor carries the period over; with copyUID False the clone gets its
        ' own ID.
        Return New DemandPeriod(Me, forMG, copyUID)
    End Function

    '''<summary>Creates a new instance of this object as an Entity</summary>
    '''<returns>the clone</returns>
    '''<remarks>Aug 15, 2013; modified Jun 7, 2018</remarks>
    Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
        ' With copyUID False the clone gets its own ID, while the period is copied as is.
        Return New DemandPeriod(Me, copyUID)
    End Function

#End Region

#Region "Outputting"

    '''<summary>Reports prototypes for all log entries that can be reported by this class and it's parents</summary>
    '''<param name="into">the set to which prototyped should be added</param>
    '''<remarks>sep 23, 2013</remarks>
    Public Overrides Sub GetEntryPrototypes(ByVal into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        ' Parent prototypes are added first, then this class's own, so the set covers the
        ' whole hierarchy.
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

#End Region

#Region "Logging"

    '''<summary>A key for the ErrLogEntryTypes for this entity</summary>
    '''<remarks>sep 23, 2013</remarks>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DemandPeriod), False)

    '''<summary>The property information used when reporting demand period changes</summary>
    Private Shared ReadOnly DEMAND_PERIOD_PROP As System.Reflection.PropertyInfo = GetType(DemandPeriod).GetProperty(DEM_PER_TAG, Type.EmptyTypes)

#End Region

#Region "Registering Log Entries"

    '''<summary>Called to register all log entries applicable to this entity, whether directly or indirectly</summary>
    '''<param name="reg">The registry into which to register this</param>
    '''<remarks>Oct 16, 2014</remarks>
    Public Shared Shadows Sub RegisterAllLogEntries(ByVal reg As LogEntryRegistry(Of Integer, String))
        ' Shared methods are not virtual, so the parent's entries must be registered
        ' explicitly; a call made through MonthHourInput does not reach this Shadows version.
        MonthHourInput.RegisterAllLogEntries(reg)
        LOGENTMGR.RegisterAllEntries(Of String)(reg)
    End Sub

#End Region

#Region "Validation"

    '''<summary>Tests the current demand period for validity</summary>
    '''<param name="errLog">a Loggable to which any verification errors/warnings are recorded (or nothing to
    ''' throw an exception)</param>
    '''<remarks>Jun 5, 2013; modified May 18, 2016</remarks>
    Public Overridable Function CheckDemandPeriod(Optional ByVal errLog As Log = Nothing) As Log
        Return TestDemandPeriod(_demandPeriod, errLog)
    End Function

    '''<summary>Tests the given demand period for validity</summary>
    '''<param name="potential">the potential demand period</param>
    '''<param name="errLog">a Loggable to which any verification errors/warnings are recorded (or nothing to
    ''' throw an exception)</param>
    '''<remarks>Dec 5, 2016</remarks>
    Public Overridable Function TestDemandPeriod(ByVal potential As DemandPeriodEnum, _
                                          Optional ByVal errLog As Log = Nothing) As Log
        ' The base version never inspects potential, so every enum value passes here; only an
        ' override can reject one.
        ValidateLog(errLog)
        Return errLog
    End Function

    '''<summary>verifies that this object is usable</summary>
    '''<param name="errLog">a Loggable to which any verification errors/warnings are recorded (or nothing to
    ''' throw an exception)</param>
    '''<remarks>may 14, 2010; modified Jun 5, 2013</remarks>
    Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
        ' Base verification runs first and its log is handed on, so demand-period findings
        ' land in the same log.
        Return CheckDemandPeriod(MyBase.VerifyUsability(errLog))
    End Function

#End Region

#Region "Cloning"

    '''<summary>Performs a logical compare of this object with another object</summary>
    '''<param name="obj">the object to which to compare this instance</param>
    '''<returns>True if the values of the two instances are the same; False otherwise</returns>
    '''<remarks>Jan 22, 2014</remarks>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Me Then Return True
        'the following cast handles the nothing case as well
        Dim other As DemandPeriod = TryCast(obj, DemandPeriod)
        If other Is Nothing Then Return False
        ' Delegates to the = operator, which compares both the inherited data and the demand
        ' period.
        Return Me = other
    End Function

    '''<summary>Verifies that all data stored in this instance that ultimately references another IEntity is merely
    ''' the entity mapped from the given other for terms of the given ID map.
    '''If not, an ApplicationError if thrown</summary>
    '''<param name="other">the object to which to compare this instance</param>
    '''<param name="idMap">a GUIDMapManager that can be used to help assess equality between references of this
    ''' instance and testEqAgainst</param>
    '''<remarks>May 14, 2013</remarks>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        'the following cast handles the nothing case as well
        Dim otherMWI As DemandPeriod = TryCast(other, DemandPeriod)
        If otherMWI Is Nothing Then Return False
        ' The period holds no entity references, so only the inherited data needs the ID map;
        ' the period is then compared directly.
        If Not MyBase.Equals(other, idMap) Then Return False
        Return (Me._demandPeriod = otherMWI._demandPeriod)
    End Function

    '''<summary>Performs a logical compare of this object with another object based on their non-guid information</summary>
    '''<param name="other">the other data object to which to compare this instance</param>
    '''<returns>False if the non-GUID values in the compared objects are different; True otherwise</returns>
    '''<remarks>Jun 24, 2013</remarks>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True
        'the following cast handles the nothing case as well
        Dim otherMWI As DemandPeriod = TryCast(other, DemandPeriod)
        If otherMWI Is Nothing Then Return False
        ' The inherited non-GUID data is compared first; the period itself carries no GUID.
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Return (Me._demandPeriod = otherMWI._demandPeriod)
    End Function

#End Region

#Region "Operator Overrides"

    Public Overloads Shared Operator =(ByVal o1 As DemandPeriod, ByVal o2 As DemandPeriod) As Boolean
        ' Both references being Nothing, or the same instance, count as equal without
        ' comparing any data.
        If o1 Is o2 Then Return True
        ' The cast makes this call the MonthHourInput operator for the inherited data; without
        ' it the call would resolve to this same operator and recurse without end.
        If (CType(o1, MonthHourInput) = CType(o2, MonthHourInput)) = False Then Return False
        Return o1._demandPeriod = o2._demandPeriod
    End Operator
    Public Overloads Shared Operator <>(ByVal o1 As DemandPeriod, ByVal o2 As DemandPeriod) As Boolean
        ' Defined through the = operator so the two operators can never disagree.
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "Serializing"

    '''<summary>The tag used to serialize a DemandPeriod</summary>
    Private Const DEM_PER_TAG As String = "DemandPeriod"

    '''<summary>Writes the information for this object to the given XmlTextWriter</summary>
    '''<param name="typeTag">the tag used to write the type of the object</param>
    '''<param name="into">the archive into which this object should be serialized</param>
    Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode,
                                        forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base data is written before the period, in the same order Deserialize reads it
        ' back.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' The period is stored as a single byte, so every DemandPeriodEnum value must fit in 0
        ' to 255 or CByte throws an OverflowException.
        into.AddByte(DEM_PER_TAG, CByte(_demandPeriod))

        Return errLog
    End Function

    '''<summary>Extracts the information for this class from the given with the given reader</summary>
    '''<param name="typeTag">the tag used to write the type of the Serializable to the archive</param>
    '''<param name="from">the archive from which to deserialize this Serializable</param>
    Public Overrides Function Deserialize(ByVal typeTag As Object, ByVal from As IInputArchiveNode,
                                          forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
        ' The base data is read before the period, matching the order Serialize writes it.
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion:=forAppVersion, errLog:=errLog)

        ' If the tag is absent, the fallback is the enum value cast from byte 2, not the field
        ' initializer; changing one does not change the other.
        _demandPeriod = CType(ExtractByte(from, DEM_PER_TAG, CByte(2), errLog, Me.StringID,
                                       GetEnumDisplayValue(Of DemandPeriodEnum)(CType(CByte(2), DemandPeriodEnum), "Name")), DemandPeriodEnum)

        Return errLog
    End Function

#End Region

#Region "Changing"

    '''<summary>Resets the demand period in this instance to the specified value</summary>
    '''<param name="toVal">the value to which to reset the demand period</param>
    '''<remarks>
    '''<para>May 13, 2013; modified Jun 5, 2013</para>
    '''</remarks>
    Protected Sub ResetDemandPeriod(ByVal toVal As DemandPeriodEnum)
        ' This bypasses cfd, so it raises no events, records no undo information and does no
        ' validation.
        _demandPeriod = toVal
    End Sub

    '''<summary>Handles the Changing event by cancelling the change if needed</summary>
    '''<param name="sender">the object raising the event</param>
    '''<param name="args">a ChangingValueEventArgs(DemandPeriodEnum) object containing the event parameters</param>
    '''<remarks>May 14, 2013; modified Jun 5, 2013</remarks>
    Private Sub me_ChangingDemandPeriod(ByVal sender As DemandPeriod, ByVal args As ModifyingValueEventArgs(Of DemandPeriodEnum)) Handles Me.ChangingDemandPeriod
        ' Since the base TestDemandPeriod accepts any value, this cancels a change only when
        ' an override reports errors.
        args.CancelIfErrors(TestDemandPeriod(args.NewValue, Nothing))
    End Sub

#End Region

#Region "Constructors"

    '''<summary>Completes the static initialization of this type</summary>
    Shared Sub New()
        ' Runs once before any shared member of this type is used, confirming that LOGENTMGR
        ' was built for DemandPeriod.
        LOGENTMGR.AssertEntityType(GetType(DemandPeriod))
    End Sub

    '''<summary>Creates a blank new DemandPeriod</summary>
    '''<remarks>Jan 21, 2014</remarks>
    Public Sub New()
        ' Creates an instance with no microgrid and an empty name.
        Me.New(Nothing, String.Empty)
    End Sub

    '''<summary>Creates a blank new DemandPeriod to be installed in the given microgrid</summary>
    '''<param name="mg">the MicrogridSizingCapability to which this instance belongs</param>
    '''<remarks>Jan 21, 2014</remarks>
    Public Sub New(ByVal mg As MicrogridSizingCapability)
        ' The name is left empty.
        Me.New(mg, String.Empty)
    End Sub

    '''<summary>Creates a blank new DemandPeriod with the given name</summary>
    '''<param name="mg">the MicrogridSizingCapability to which this instance belongs</param>
    '''<param name="name">the name of this instance</param>
    '''<remarks>Jan 21, 2014</remarks>
    Public Sub New(ByVal mg As MicrogridSizingCapability, ByVal name As String)
        MyBase.new(mg, name)
    End Sub

    '''<summary>Creates a deep copy of the given DemandPeriod</summary>
    '''<param name="copy">the DemandPeriod to be copied</param>
    '''<param name="copyUID">True to copy the Unique ID of copy; False otherwise</param>
    '''<remarks>
    '''<para>May 13, 2013; modified Jan 24, 2014</para>
    '''</remarks>
    Public Sub New(ByVal copy As DemandPeriod, Optional ByVal copyUID As Boolean = False)
        MyBase.new(copy, copyUID:=copyUID)

        ' The period is an enum held by value, so the copy and the source never share it.
        Me._demandPeriod = copy._demandPeriod
    End Sub

    '''<summary>Creates a deep copy of the given DemandPeriod to the given microgrid</summary>
    '''<param name="copy">the DemandPeriod to be copied</param>
    '''<param name="forMG">the microgrid that is being built to which this object will belong</param>
    '''<param name="copyUID">True to copy the Unique ID of copy; False otherwise</param>
    '''<remarks>
    '''<para>May 13, 2013; modified Jan 24, 2014</para>
    '''</remarks>
    Public Sub New(ByVal copy As DemandPeriod, ByVal forMG As MicrogridSizingCapability, Optional ByVal copyUID As Boolean = False)
        MyBase.new(copy, forMG, copyUID)

        ' The period is an enum held by value, so the copy and the source never share it.
        Me._demandPeriod = copy._demandPeriod
    End Sub

#End Region

End Class

#End Region
