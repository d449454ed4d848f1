' Provides the base for entities that belong to a Site, holding that site in a protected field and
' sending changes made through the Site property to the undo manager. The constructors take the
' site from Driver.INSTANCE.Site, accept one explicitly, or copy another entity, optionally into a
' different site. A plain Site assignment wraps the change in a new UndoPack, while the indexed
' setter lets a caller gather it into its own pack. Subclasses must supply Install and Clone.
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.Util

Public MustInherit Class SiteEntity : Inherits Entity : Implements ISiteEntity

   ''' <summary>
   ''' Uses an empty name and takes the site from the Driver singleton's current Site.
   ''' </summary>
   Public Sub New(Optional ByVal needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)
      MyBase.New("", needUndoMgr, needMapMgr)
      Me.mySite = Driver.INSTANCE.Site
   End Sub

   Public Sub New(s As Site, name As String, Optional ByVal needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)
      MyBase.New(name, needUndoMgr, needMapMgr)
      Me.mySite = s
   End Sub

   ''' <summary>
   ''' Keeps the source entity's site and passes copyUID on to the base copy constructor.
   ''' </summary>
   Public Sub New(copy As SiteEntity, Optional ByVal copyUID As Boolean = False)
      Me.New(copy, copy.Site, copyUID)
   End Sub

   ''' <summary>
   ''' Sets the field directly, so binding a copy to forSite records no undo step and raises no site
   ''' events.
   ''' </summary>
   Public Sub New(copy As SiteEntity, forSite As Site, Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      Me.mySite = forSite
   End Sub


#Region "ISiteEntity Members"
   Public MustOverride Sub Install(into As Site, Optional undos As IUndoPack = Nothing) _
      Implements ISiteEntity.Install

   Public MustOverride Overloads Function Clone(forSite As Site, _
                                      Optional ByVal copyUID As Boolean = False) As ISiteEntity _
      Implements ISiteEntity.Clone

   ' Indicates the site this entity is in.
   Protected WithEvents mySite As Site
   Public Overridable Property Site As Site Implements ISiteEntity.Site
      Get
         Return Me.mySite
      End Get
      Set(s As Site)
         ' Uses a fresh, unnamed UndoPack so that a plain assignment still goes through the
         ' undoable path in the indexed setter.
         Me.Site(New UndoPack("")) = s
      End Set
   End Property
   Public Overridable WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
      Set(ns As Site)
         ' This compares references, so assigning the current site again does nothing and raises
         ' no events.
         If ns IsNot Me.Site Then
            ' Hands the four site events, the property-changed callback and a generated
            ' description to the undo manager. Reference equality makes two distinct Site objects
            ' count as different even if they compare equal by value.
            Me.UndoManager.ExecuteUndoablePropertyChange(Of ISiteEntity, Site)(Me,
                                                         Me.StringID,
                                                         "Site",
                                                         Me.mySite,
                                                         ns,
                                                         Me.ChangingSiteEvent,
                                                         Me.AfterChangingSiteEvent,
                                                         Me.ChangedSiteEvent,
                                                         Me.ChangeSiteCanceledEvent,
                                                         AddressOf MyBase.RaisePropertyChanged,
                                                         SITE_PROP,
                                                         "Site",
                                                         Common.Undoing.UtilFuncs.BuildChangeDescription(Of Site)("site", Me.TypeName, Me.Site, ns),
                                                         undos,
                                                         ReferenceEqualityComparer(Of Site).INSTANCE,
                                                         True)
         End If
      End Set
   End Property
   ''' <summary>
   ''' The class has two properties named Site. Asking for the overload with no index parameters
   ''' picks the plain one and avoids an ambiguous-match error.
   ''' </summary>
   Private Shared ReadOnly SITE_PROP As System.Reflection.PropertyInfo = _
      GetType(SiteEntity).GetProperty("Site", Type.EmptyTypes)

   Public Event ChangingSite(who As ISiteEntity, _
                             ev As ModifyingValueEventArgs(Of Site)) _
                 Implements ISiteEntity.ChangingSite
   Public Event AfterChangingSite(who As ISiteEntity, _
                             ev As ModifyingValueEventArgs(Of Site)) _
                  Implements ISiteEntity.AfterChangingSite
   Public Event ChangedSite(who As ISiteEntity, _
                            ev As ModifiedValueWithUndoEventArgs(Of Site)) _
                 Implements ISiteEntity.ChangedSite
   Public Event ChangeSiteCanceled(who As ISiteEntity, _
                                   ev As ModifyValueCanceledEventArgs(Of Site)) _
                Implements ISiteEntity.ChangeSiteCanceled

   ''' <summary>
   ''' Adds the base entity entries, then the site's StringID under "Location". This is Nothing when
   ''' no site is set.
   ''' </summary>
   Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) _
      Implements ISitePropertyProvider.LoadPropertyEntries
      UtilFuncs.GetEntityProperties(Me, pe)
      pe.AddSubProperty("Site", Me.Site?.StringID, "Location")
   End Sub

   ''' <summary>
   ''' Passes the caller's undo pack to OnRemoved handlers so that their reactions can join the same
   ''' undo step.
   ''' </summary>
   Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
      RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
   End Sub
   Public Event OnRemoved(who As ISiteEntity, e As UndoPackEventArgs) _
      Implements ISiteEntity.OnRemoved

#End Region

End Class
