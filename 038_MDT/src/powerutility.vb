' PowerUtility models an unreliable entity bound to a single Site, whose failure modes are design
' basis threats. Changing the site goes through the undo manager, which raises the four site
' events and reports property changes. The check methods all write into one shared log: first
' whether any threats exist, then each threat's own validity, then the string ID and notes.
' Serialization adds the site's GUID after the base data, and deserialization wraps each failure
' mode it reads in a new DesignBasisThreat.
Imports Common.Logging
Imports Common.Serialization
Imports System.Reflection
Imports Common.Util
Imports Common
Imports Common.Exceptions
Imports Common.Structures
Imports Common.Collections
Imports Common.Asserts
Imports Common.Units
Imports Common.Random
Imports Common.Events
Imports Common.Entities
Imports Common.Databinding
Imports Common.Math
Imports Common.Undoing

''' <summary> A class that describes a vulnerable power utility, analogous to a <see cref="Deployment">Deployment</see>. </summary>
<TypeNameAttribute("power utility")> _
Public Class PowerUtility
    Inherits Unreliable(Of DesignBasisThreat)
    Implements ISiteEntity

#Region "Properties"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of PowerUtility)(Me, "Name")
        End Get
    End Property

#End Region

#Region "Assignment"

    ''' <summary> Assigned to indicate when changes are made to the members of this class. </summary>
    Public Event ChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    ''' <summary> Assigned to indicate when changes are made to the members of this class.  This occurs before the backing store is 
    ''' actually updated (immediately after has fired. </summary>
    Public Event AfterChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    ''' <summary> Assigned to indicate when changes to the members of this class have been made. </summary>
    Public Event ChangedSite As EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    Public Event ChangeSiteCanceled As EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

    ''' <summary>
    ''' Passing EmptyTypes selects the Site property that takes no index, which avoids ambiguity
    ''' with the indexed overload that takes an undo pack. The undo manager receives this reflected
    ''' property when it changes the site.
    ''' </summary>
    Private Shared ReadOnly SITE_PROP As PropertyInfo = GetType(PowerUtility).GetProperty("Site", System.Type.EmptyTypes)

#End Region

#Region "Site-related"

    ''' <summary>
    ''' Constructors assign this field directly, so setting the site there raises no change events
    ''' and records no undo step.
    ''' </summary>
    Protected WithEvents mySite As Site

    Public Property Site As Site Implements ISiteEntity.Site
        Get
            Return mySite
        End Get
        Set(s As Site)
            ' The plain setter builds a new UndoPack with an empty description and forwards to the
            ' indexed setter, so every assignment is undoable.
            Me.Site(New UndoPack("")) = s
        End Set
    End Property

    Public WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
        Set(ns As Site)
            ' This compares references, so assigning the current site again raises no events and
            ' records nothing.
            If ns IsNot Me.Site Then
                ' The manager receives the old value (mySite) and the new one, the four site
                ' events, a callback for property-changed notification, and a description of the
                ' change. It compares sites by reference.
                UndoManager.ExecuteUndoablePropertyChange(Of ISiteEntity, Site)(Me, StringID, NameOf(Site), mySite, ns,
                                                          ChangingSiteEvent, AfterChangingSiteEvent, ChangedSiteEvent, ChangeSiteCanceledEvent,
                                                          Sub(s) RaisePropertyChanged(s), SITE_PROP, NameOf(Site),
                                                          Common.Undoing.UtilFuncs.BuildChangeDescription(Of Site)("site", TypeName, Me.Site, ns), undos,
                                                          ReferenceEqualityComparer(Of Site).INSTANCE, True)
            End If
        End Set
    End Property

#End Region

#Region "Checks"

    Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
        ' The site appears by its StringID under "Location". The null-conditional operator yields
        ' Nothing when no site is set.
        pe.AddSubProperty(NameOf(Site), Me.Site?.StringID, "Location", "", Nothing, Nothing, Nothing)
        LoadUnreliablePropertyEntries(pe)
        ' Statistics entries are added only when a SiteRealization carrying power utility
        ' statistics is supplied. Otherwise only the site and unreliable entries are loaded.
        Dim stats = sr?.PowerUtilityStatistics
        If stats Is Nothing Then Return
        stats.LoadOperatingPropertyEntries(pe, "Operating Statistics")
        stats.LoadUnreliableStatProperties(Me, Nothing, pe, $"{UtilFuncs.DBTOrDeployment(False)} Durations")
    End Sub

    Private Enum ERRS
        NO_DBTS
    End Enum

    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(PowerUtility), False)

    Shared Sub New()
        ' The shared constructor registers the NO_DBTS message prototype once, before any instance
        ' can log it. The {0} placeholder is filled with the string from GetTypeAndIDString.
        LOGENTMGR.Prototype(ERRS.NO_DBTS) = Common.Logging.UtilFuncs.MakePrototypeWithBulk(LogCategories.Error, "{0} does not have any assigned design basis threats.",
            "The power utility must have DBTs in order for the islanded simulator to do anything.",
            "The type and name of the power utility.")
    End Sub

    ''' <summary>
    ''' Returns True as soon as one threat has at least one hazard. It returns False when there are
    ''' no threats, or when every threat has an empty hazard list.
    ''' </summary>
    Public Overridable ReadOnly Property HasAnyHazards As Boolean
        Get
            For Each dbt In DesignBasisThreats
                If dbt.Hazards.Count > 0 Then Return True
            Next
            Return False
        End Get
    End Property

    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' The entry is named NO_DBTS because FailureModes is the same collection exposed as
        ' DesignBasisThreats. An empty collection produces one error.
        If FailureModes.Count = 0 Then LOGENTMGR.AddEntryIf(ERRS.NO_DBTS, errLog, Me, Driver.LogEntryRegistry, GetTypeAndIDString())
        Return errLog
    End Function

    Public Overridable Function CheckDBTs(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' Each threat is verified in turn, and its problems are appended to the same log.
        Common.Entities.UtilFuncs.VerifyEntities(FailureModes, errLog, Nothing)
        Return errLog
    End Function

    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        ' All four checks run even after earlier ones report errors, so one call gathers every
        ' problem.
        CheckHasFailureModes(errLog)
        CheckDBTs(errLog)
        errLog.AddEntry(CheckStringID())
        errLog.AddEntry(CheckNotes())
        Return errLog
    End Function

#End Region

#Region "Management"

    Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
        RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
    End Sub

    Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
        ' Calling this always throws. A power utility gets its site from a constructor or from the
        ' Site property instead.
        Throw New ApplicationError("Cannot install a power utility into a site.")
    End Sub

#End Region

#Region "Design Basis Threats"

    Public ReadOnly Property DesignBasisThreats As IKeyedCollectionWithUndo(Of Guid, DesignBasisThreat)
        Get
            ' Returns the inherited FailureModes collection itself, not a copy, typed as threats
            ' through the generic base.
            Return FailureModes
        End Get
    End Property

#End Region

#Region "Deep Copy"

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        ' Builds the copy through the copy constructor, which keeps the same Site reference.
        Return New PowerUtility(Me, copyUID)
    End Function

    Public Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
        ' Same copy as above, except the copy is bound to forSite instead of the original site.
        Return New PowerUtility(Me, forSite, copyUID)
    End Function

#End Region

#Region "Construction"

    Public Sub New(name As String)
        MyBase.New(name)
    End Sub

    Public Sub New(s As Site)
        Me.New(s, String.Empty)
    End Sub

    Public Sub New(s As Site, name As String)
        MyBase.New(name)
        mySite = s
    End Sub

    Public Sub New(copy As PowerUtility, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        mySite = copy.mySite
    End Sub

    Public Sub New(copy As PowerUtility, forSite As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        mySite = forSite
    End Sub

#End Region

#Region "Deep Serialization"

    Private Const SITE_ID_TAG As String = "SiteID"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' Guid.Empty is written when no site is assigned.
        into.AddGuid(SITE_ID_TAG, If(mySite Is Nothing, Guid.Empty, mySite.GUID))
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' Failure modes are first read into a temporary list with initial capacity 2. Each one is
        ' then wrapped in a DesignBasisThreat before it joins the collection.
        Dim l As New Common.Collections.List(Of FailureMode)(2)
        Common.Entities.UtilFuncs.DeserializeEntities(Of FailureMode)(typeTag, from, errLog, l, True)
        For Each fm In l
            FailureModes.Add(New DesignBasisThreat(fm, False))
        Next
        Return errLog
    End Function

#End Region

End Class
