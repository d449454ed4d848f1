Imports Common
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing

''' <summary>
''' A Site entity living within a microgrid
''' </summary>
Public MustInherit Class MicrogridEntity
    Inherits SiteEntity
    Implements IMicrogridEntity

#Region "Events"

    Public Event ChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid

    Public Event AfterChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid

    Public Event ChangedMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid

    Public Event ChangeMicrogridCanceled As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

#End Region 'Events

#Region "Microgrid"

    ''' <summary>
    ''' Key under which the owning microgrid's GUID is saved. Saved archives carry this exact
    ''' string.
    ''' </summary>
    Private Const MG_ID_TAG As String = "MicrogridID"

    ''' <summary> The microgrid containing this entity </summary>
    Protected WithEvents myMicrogrid As Microgrid

    ''' <inheritdoc/>
    Public MustOverride Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install

    ''' <inheritdoc/>
    Public MustOverride Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned

#End Region 'Microgrid

    ''' <inheritdoc/>
    Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone

#Region "Cloning"

    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless Microgrid property. A lookup by name alone would
    ''' match the indexed overload too and throw AmbiguousMatchException.
    ''' </summary>
    Private Shared ReadOnly MG_PROP As System.Reflection.PropertyInfo = GetType(MicrogridEntity).GetProperty(NameOf(Microgrid), Type.EmptyTypes) 'Faster lookup for re-use

#End Region 'Cloning

#Region "Microgrid Overrides"

    ''' <summary>
    ''' Microgrid this entity belongs to.
    ''' NOTE: This Property is NOT recorded in undo/redo stack.
    ''' </summary>
    Public Overridable Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(mg As Microgrid)
            ' The fresh pack is dropped after this call, so the caller gets no way to reverse
            ' the change. Use the indexed setter to keep the reversing steps.
            Me.Microgrid(New UndoPack()) = mg
        End Set
    End Property

    ''' <summary>
    ''' Set this entity's Microgrid object.
    ''' </summary>
    ''' <param name="undos">The undo pack to store reversing operations into.</param>
    Public Overridable WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
        Set(mg As Microgrid)
            ' Reference comparison: reassigning the current microgrid returns here, so it adds
            ' no undo step and raises no events.
            If mg Is Me.Microgrid Then Exit Property

            ' The old value is the backing field, not the overridable getter. The four event
            ' fields and MG_PROP go to the undo manager, which raises the events; this setter
            ' raises none itself.
            UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, NameOf(Microgrid), myMicrogrid, mg,
                                                                                      ChangingMicrogridEvent, AfterChangingMicrogridEvent, ChangedMicrogridEvent, ChangeMicrogridCanceledEvent,
                                                                                      Sub(s As String) MyBase.RaisePropertyChanged(s), MG_PROP, NameOf(Microgrid), Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", TypeName, Me.Microgrid, mg), undos)
        End Set
    End Property

    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)
        ' The null-conditional yields Nothing when no microgrid is set, so the entry gets an
        ' empty value instead of throwing.
        pe.AddSubProperty(NameOf(Microgrid), CType(Me.Microgrid, Entities.Entity)?.StringID, , "Location")
    End Sub

    Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
        Get
            ' True when FindFirstPath finds a path for this entity inside its own microgrid.
            Return FindFirstPath(Me.Microgrid, Me) IsNot Nothing
        End Get

    End Property

#Region "Clone"

    ''' <inheritdoc/>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
        ' A microgrid entity always needs a microgrid owner. Use Clone(forMG, copyUID)
        ' instead.
        Throw New ApplicationError("A MicrogridEntity cannot be cloned without a microgrid.")
    End Function

#End Region 'Clone


#Region "Serialization"

    ''' <inheritdoc/>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' The base entries are written before the microgrid ID.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the microgrid's GUID is written, not the microgrid. myMicrogrid must be set
        ' before saving, since the GUID is read from it directly.
        into.AddGuid(MG_ID_TAG, CType(myMicrogrid, BasicStringAndUniquelyIdentified).GUID)

        Return errLog
    End Function

#End Region

#End Region 'Microgrid Overrides

    ''' <summary>
    '''Ctor to use when you know this object will be owned by a microgrid upon creation.
    ''' </summary>
    ''' <param name="mg">Microgrid this entity belongs to.</param>
    ''' <param name="needUndoMgr"></param>
    ''' <param name="needMapMgr"></param>
    Public Sub New(mg As Microgrid, Optional needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)
        ' No name given, so the entity starts with an empty name.
        Me.New(mg, String.Empty, needUndoMgr, needMapMgr)
    End Sub

    ''' <summary>
    '''Ctor to use when you know this object will be owned by a microgrid upon creation.
    ''' </summary>
    ''' <param name="mg">Microgrid this entity belongs to.</param>
    ''' <param name="name">Name for the new entity.</param>
    ''' <param name="needUndoMgr"></param>
    ''' <param name="needMapMgr"></param>
    Public Sub New(mg As Microgrid, name As String, Optional needUndoMgr As Boolean = True, Optional needMapMgr As Boolean = True)
        ' The site comes from the microgrid. A Nothing microgrid passes a Nothing site rather
        ' than failing here.
        MyBase.New(mg?.Site, name, needUndoMgr, needMapMgr)
        ' Set after the base constructor, so code running in the base constructor sees no
        ' microgrid yet.
        myMicrogrid = mg
    End Sub

    ''' <summary>
    '''Ctor to use when cloning.
    ''' </summary>
    ''' <param name="copy">Entity to copy.</param>
    ''' <param name="copyUID">Whether or not we should should copy <paramref name="copy"></paramref>'s UID (GUID).</param>
    Public Sub New(copy As MicrogridEntity, Optional copyUID As Boolean = False)
        ' The clone stays in the copy's microgrid. copy must not be Nothing.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Ctor to use when constructing the clone of the given copy with the given parent
    ''' </summary>
    ''' <param name="copy">Entity to copy.</param>
    ''' <param name="forMG"></param>
    ''' <param name="copyUID">Whether or not we should should copy <paramref name="copy"></paramref>'s UID (GUID).</param>
    Public Sub New(copy As MicrogridEntity, forMG As Microgrid, Optional copyUID As Boolean = False)
        ' The site follows the target microgrid, not the copy's, so a clone can move to
        ' another microgrid's site.
        MyBase.New(copy, forMG?.Site, copyUID)
        myMicrogrid = forMG
    End Sub

End Class
