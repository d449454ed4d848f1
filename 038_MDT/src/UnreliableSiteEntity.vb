Imports DRANONO
Imports Common
Imports Common.Identified
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Entities
Imports Common.Util
Imports Common.DataManagement
Imports Common.Events
Imports Common.Logging

''' <summary>
''' Common abstraction for devices that can be installed/realized at a site in a particular configuration/set of Design Options.
''' </summary>
<TypeName("unreliable site entity")>
Public MustInherit Class UnreliableSiteEntity
    Inherits Unreliable(Of FailureMode)
    Implements ISiteEntity

#Region "Public Interface"

#Region "ISiteEntity Members"

#Region "Public Interface"

    Public Event ChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
    Public Event AfterChangingSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
    Public Event ChangedSite As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
    Public Event ChangeSiteCanceled As Common.Events.UtilFuncs.EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled
    Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved
#End Region

#Region "Protected Interface"
    ''' <summary>
    ''' Installs the site entity in the given site with the given set of variations/Options
    ''' </summary>
    ''' <param name="into">The site into which this item should be installed under the given variations</param>
    ''' <param name="undos">(Optional) If provided all net undo-able changes made to the given entity in the course of the requested
    ''' binding are registered (such that a single undo will undo all of these changes).</param>
    ''' <remarks>Installs this unreliable site entity (affixed, NOT clone) at the given site. </remarks>
    Public MustOverride Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install

    ''' <summary>
    ''' Clones this entity, but sets the site property to the given value (and thus does not copy and maintains a record of the site itself).
    ''' </summary>
    Public MustOverride Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone

#End Region
#End Region

#Region "Site-of-Installation Variable & Events"
    ''' <summary>
    ''' Type.EmptyTypes selects the non-indexed Site property. The class also declares an
    ''' indexed Site(undos), so a lookup by name alone would be ambiguous.
    ''' </summary>
    Private Shared ReadOnly SITE_PROP As System.Reflection.PropertyInfo = GetType(UnreliableSiteEntity).GetProperty("Site", Type.EmptyTypes)

    Protected WithEvents mySite As Site

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Me, "Name")
        End Get
    End Property

    Public Overridable Overloads Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries

        UtilFuncs.GetEntityProperties(Me, pe)
        pe.AddSubProperty("Site", [Site]?.StringID, "Location", "", Nothing, Nothing, Nothing)
        LoadUnreliablePropertyEntries(pe)
    End Sub

    Public Property [Site] As Site Implements ISiteEntity.Site
        Get
            Return mySite
        End Get
        Set(s As Site)
            ' A plain assignment still goes through the undoable path, with a fresh pack that
            ' holds just this change.
            Me.Site(New UndoPack("")) = s
        End Set
    End Property

    Public WriteOnly Property [Site](undos As IUndoPack) As Site Implements ISiteEntity.Site
        Set(ns As Site)
            ' Reassigning the current site, compared by reference, does nothing: no events
            ' fire and no undo entry is recorded.
            If (ns Is [Site]) Then Return

            ' The change description is built as an argument before the change runs, so Site
            ' still yields the old value. The backing event fields give the helper the
            ' handlers for the changing, after-changing, changed and canceled events.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf([Site]), mySite, ns,
                                                      ChangingSiteEvent, AfterChangingSiteEvent, ChangedSiteEvent, ChangeSiteCanceledEvent,
                                                      AddressOf MyBase.RaisePropertyChanged, SITE_PROP, NameOf([Site]),
                                                      Common.Undoing.UtilFuncs.BuildChangeDescription("site", TypeName, [Site], ns), undos, ReferenceEqualityComparer(Of Site).INSTANCE, True)
        End Set
    End Property

    Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
        ' Removal is only announced here. The undo pack travels with the event so handlers can
        ' record their own changes in it.
        RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
    End Sub

#Region "Serialization"

    Private Const SITE_ID_TAG As String = "SiteID"

    ''' <summary>
    ''' Saves this site entity to the given output with respect to the given type tag and using the given log
    ''' </summary>
    Public Overloads Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' Base fields are written first and the returned log is carried on, so entries from
        ' both levels end up in one log.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the site's GUID is stored, never the site itself. An entity without a site gets
        ' Guid.Empty.
        into.AddGuid(SITE_ID_TAG, If(mySite Is Nothing, Guid.Empty, mySite.GUID))
        Return errLog
    End Function

#End Region

#End Region

#End Region

#Region "Construction"

    ''' <summary>
    ''' Default constructor (provided to allow this to serve as parent class for parameterized construction)
    ''' </summary>
    Public Sub New()
        MyBase.New("")

        ' Without an explicit site, the entity starts at the driver's current site. The field
        ' is set directly, so no change event or undo entry arises.
        mySite = Driver.INSTANCE.Site

    End Sub

    ''' <summary>
    ''' Creates a new unreliable site entity for the given site.
    ''' </summary>
    ''' <param name="s">The site at which this unreliable realization/variation exists</param>
    Public Sub New(s As Site)
        Me.New(s, String.Empty)
    End Sub

    Public Sub New(s As Site, name As String)
        MyBase.New(name)
        ' Setting the field rather than the property keeps construction silent, with no site
        ' events and no undo.
        mySite = s
    End Sub

    Public Sub New(copy As UnreliableSiteEntity, Optional copyUID As Boolean = False)
        ' The copy shares the original's site reference; the site is not copied.
        Me.New(copy, copy.Site, copyUID)
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="s">The site for which this site entity should be copied</param>
    Public Sub New(copy As UnreliableSiteEntity, s As Site, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)
        mySite = s
    End Sub

#End Region

End Class
