Imports System.Reflection
Imports Common
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util
''' <summary>
''' Represents a microgrid node entity that is unreliable and fragile.
''' </summary>
''' <typeparam name="SpecT">The type of specification used by the entity.</typeparam>
Public MustInherit Class SpecifiedUnreliableFragileMicrogridNodeEntity(Of SpecT As Specification)
    Inherits SpecifiedUnreliableFragileSiteNodeEntity(Of SpecT)
    Implements IMicrogridNode

#Region "Microgrid"

    ''' <summary>
    ''' Represents the property information for the "Microgrid" property.
    ''' </summary>
    Private Shared ReadOnly MG_PROP As PropertyInfo = GetType(SpecifiedUnreliableFragileMicrogridNodeEntity(Of SpecT)).GetProperty(NameOf(Microgrid), Type.EmptyTypes)

    ''' <summary>
    ''' Occurs before the microgrid value is changed.
    ''' </summary>
    Public Event ChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
        Implements IMicrogridEntity.ChangingMicrogrid

    ''' <summary>
    ''' Occurs after the microgrid value is changing but before the microgrid value is changed.
    ''' </summary>
    Public Event AfterChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
        Implements IMicrogridEntity.AfterChangingMicrogrid

    ''' <summary>
    ''' Occurs when the MicrogridProperty value has been successfully changed.
    ''' </summary>
    Public Event ChangedMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) _
        Implements IMicrogridEntity.ChangedMicrogrid

    ''' <summary>
    ''' Occurs when a change to the MicrogridProperty value is canceled.
    ''' </summary>
    Public Event ChangeMicrogridCanceled As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) _
        Implements IMicrogridEntity.ChangeMicrogridCanceled

    ''' <summary>
    ''' Represents the microgrid property for this microgrid entity.
    ''' </summary>
    Protected WithEvents myMicrogrid As Microgrid

    ''' <summary>
    ''' Gets or sets the microgrid to which this microgrid entity belongs.
    ''' </summary>
    Public Property Microgrid As Microgrid _
        Implements IMicrogridEntity.Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(mg As Microgrid)
            ' A setter without undo still goes through the undoable path with a fresh, unnamed
            ' pack, so the change events and property notification fire either way.
            Me.Microgrid(New UndoPack("")) = mg
        End Set
    End Property

    ''' <summary>
    ''' Sets the microgrid to which this microgrid entity belongs.
    ''' </summary>
    ''' <param name="undos">The undo pack that records the change.</param>
    Public WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
        Set(mg As Microgrid)
            ' Reference comparison, matching the comparer passed below: assigning the same
            ' instance adds no undo entry and raises no events, while a different but equal
            ' microgrid still counts as a change.
            If mg Is Microgrid Then Return
            ' The change description is built from Microgrid before the call, so it holds the old
            ' value next to the new one. The backing event fields are Nothing when no handler is
            ' attached.
            UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, NameOf(Microgrid), _
                myMicrogrid, mg, ChangingMicrogridEvent, AfterChangingMicrogridEvent, ChangedMicrogridEvent, _
                ChangeMicrogridCanceledEvent, AddressOf MyBase.RaisePropertyChanged, MG_PROP, NameOf(Microgrid), _
                Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", TypeName, Microgrid, mg), _
                undos, ReferenceEqualityComparer(Of Microgrid).INSTANCE, True)
        End Set
    End Property

    ''' <summary>
    ''' Installs this microgrid entity into the given microgrid.
    ''' </summary>
    ''' <param name="into">The microgrid to install into.</param>
    ''' <param name="undos">The undo pack that records the change.</param>
    Public MustOverride Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) _
        Implements IMicrogridNode.Install

#End Region

#Region "Property Entries"

    ''' <summary>
    ''' Loads the property entries of this microgrid entity into the provided PropertyEntry object.
    ''' </summary>
    ''' <param name="pe">The PropertyEntry object to load the property entries into.</param>
    ''' <param name="sr">The SiteRealization object representing the site realization.</param>
    Public Overrides Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
        MyBase.LoadPropertyEntries(pe, sr)

        ' The null-conditional gives an entry of Nothing rather than throwing when no microgrid is
        ' set. The entry is listed under the "Location" category.
        pe.AddSubProperty(NameOf(Microgrid), Microgrid?.StringID, "Location", "", Nothing, Nothing, Nothing)
    End Sub

#End Region

#Region "Microgrid Node Properties"

    ''' <summary>
    ''' Gets a value indicating whether this microgrid node is terminal.
    ''' </summary>
    Public Overridable ReadOnly Property IsTerminal As Boolean _
        Implements IMicrogridNode.IsTerminal
        Get
            ' This defaults to False. Terminal node types override it.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether this Microgrid node is blank.
    ''' </summary>
    ''' <value>
    ''' <c>True</c> if the Microgrid node is blank; otherwise, <c>False</c>.
    ''' </value>
    Public Overridable ReadOnly Property IsBlank As Boolean _
        Implements IMicrogridNode.IsBlank
        Get
            ' This defaults to False. Blank node types override it.
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating whether the microgrid node is part of a path.
    ''' </summary>
    ''' <returns>True if the microgrid node is part of a path, otherwise False.</returns>
    Public Overridable ReadOnly Property IsPartOfPath As Boolean _
        Implements IMicrogridNode.IsPartOfPath
        Get
            ' A node counts as part of a path only if a path through it is found in its own
            ' microgrid.
            Return FindFirstPath(Microgrid, Me, True) IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Tests whether this node can be connected to the given node by a path.
    ''' </summary>
    ''' <param name="other">The other microgrid node.</param>
    ''' <returns>A log of the reasons a connection is not possible.</returns>
    Public MustOverride ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log _
        Implements IMicrogridNode.TestCanBeConnectedToByPath

#End Region

#Region "Verification"

    ''' <summary>
    ''' Checks the retrofit cost for the microgrid entity.
    ''' </summary>
    ''' <param name="errLog">The error log to store any errors encountered during the check.</param>
    ''' <returns>The updated error log.</returns>
    Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log

        ' The microgrid's type and ID string, with its first letter raised, prefixes every
        ' message. Microgrid is dereferenced without a check, so it must be set before this runs.
        ' The same holds for the other checks below.
        Return CheckRetrofitCost(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    ''' <summary>
    ''' Checks if the microgrid entity has specifications.
    ''' </summary>
    ''' <param name="errLog">The error log.</param>
    ''' <returns>The updated error log.</returns>
    Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log

        Return CheckHasSpecifications(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    ''' <summary>
    ''' Checks whether the microgrid entity has a baseline specification.
    ''' </summary>
    ''' <param name="errLog">The error log.</param>
    ''' <returns>The error log.</returns>
    Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log

        Return CheckHasBaselineSpecification(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    ''' <summary>
    ''' Checks whether the microgrid node has any failure modes.
    ''' </summary>
    ''' <param name="errLog">The error log.</param>
    ''' <returns>The updated error log.</returns>
    Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log

        Return CheckHasFailureModes(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

    ''' <summary>
    ''' Checks whether this microgrid entity is owned by its microgrid.
    ''' </summary>
    ''' <param name="errLog">The error log.</param>
    ''' <returns>The updated error log.</returns>
    Public MustOverride Function CheckIsOwned(Optional errLog As Log = Nothing) As Log _
        Implements IMicrogridNode.CheckIsOwned

    ''' <summary>
    ''' Verifies the usability of the microgrid and site entity.
    ''' </summary>
    ''' <param name="errLog">The error log to store any verification errors.</param>
    ''' <returns>The updated error log.</returns>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log

        errLog = MyBase.VerifyUsability(errLog)
        ' The returned log is discarded, so CheckIsOwned must add its entries to the log it is
        ' given. It runs after the base checks, so ownership messages come after theirs.
        CheckIsOwned(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Always throws, since a microgrid entity cannot be cloned for a site alone.
    ''' </summary>
    ''' <param name="forSite">The site to which the cloned entity would belong.</param>
    ''' <param name="copyUID">Indicates whether the UID should be copied.</param>
    ''' <returns>Never returns.</returns>
    Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity

        ' This always throws, so a microgrid node can only be cloned through the Microgrid
        ' overload.
        Throw New ApplicationError("A Microgrid entity cannot be cloned without a microgrid.")
    End Function

    ''' <summary>
    ''' Clones the microgrid entity for the given microgrid.
    ''' </summary>
    ''' <param name="forMG">The microgrid to which the cloned entity belongs.</param>
    ''' <param name="copyUID">Indicates whether the UID should be copied.</param>
    ''' <returns>The cloned microgrid entity.</returns>
    Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity _
        Implements IMicrogridNode.Clone

    ''' <summary>
    ''' Represents a constant tag used for serialization of the microgrid entity ID.
    ''' </summary>
    Private Const MG_ID_TAG As String = "MicrogridID"

    ''' <summary>
    ''' Serializes the microgrid entity to the specified output archive node.
    ''' </summary>
    ''' <param name="typeTag">The type tag for the serialized data.</param>
    ''' <param name="into">The output archive node to serialize the data into.</param>
    ''' <param name="forAppVersion">The version of the application for which the serialization is being performed.</param>
    ''' <param name="errLog">The error log to store any serialization errors.</param>
    ''' <returns>The updated error log.</returns>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version,
                                        Optional errLog As Log = Nothing) As Log

        ' The base data is written first, and the microgrid ID is appended to the same node after
        ' it.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

        ' Only the microgrid's GUID is stored, under MG_ID_TAG, not the microgrid itself.
        ' myMicrogrid must be set here, since its GUID is read without a null check.
        into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)

        Return errLog
    End Function

    ''' <summary>
    ''' Verifies that all references in the microgrid entity are resolved.
    ''' </summary>
    ''' <param name="errLog">The error log to store any verification errors.</param>
    ''' <returns>
    ''' The updated error log.
    ''' </returns>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log

        Return VerifyAllReferencesResolved(FirstCharUpper(Microgrid.GetTypeAndIDString()), errLog)
    End Function

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the SpecifiedUnreliableFragileMicrogridNodeEntity class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the SpecifiedUnreliableFragileMicrogridNodeEntity class.
    ''' </summary>
    ''' <param name="mg">The microgrid.</param>
    Public Sub New(mg As Microgrid)
        ' The entity starts with an empty name.
        Me.New(mg, String.Empty)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the SpecifiedUnreliableFragileMicrogridNodeEntity class.
    ''' </summary>
    ''' <param name="mg">The microgrid.</param>
    ''' <param name="name">The name of the entity.</param>
    Public Sub New(mg As Microgrid, name As String)
        ' The site is derived from the microgrid so the two always agree. A Nothing microgrid
        ' yields a Nothing site instead of throwing.
        MyBase.New(mg?.Site, name)

        ' This assigns the field directly rather than the property, so no undo entry or change
        ' events are produced during construction.
        myMicrogrid = mg
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the SpecifiedUnreliableFragileMicrogridNodeEntity class.
    ''' </summary>
    ''' <param name="copy">The SpecifiedUnreliableFragileMicrogridNodeEntity object to copy.</param>
    ''' <param name="copyUID">Optional parameter indicating whether to copy the Unique ID. Default is False.</param>
    Public Sub New(copy As SpecifiedUnreliableFragileMicrogridNodeEntity(Of SpecT), Optional copyUID As Boolean = False)
        ' The copy stays in the same microgrid as its source.
        Me.New(copy, copy.Microgrid, copyUID)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the SpecifiedUnreliableFragileMicrogridNodeEntity class.
    ''' </summary>
    ''' <param name="copy">The SpecifiedUnreliableFragileMicrogridNodeEntity object to copy.</param>
    ''' <param name="forMG">The Microgrid object to associate with the new instance.</param>
    ''' <param name="copyUID">Optional parameter indicating whether to copy the Unique ID. Default is False.</param>
    Public Sub New(copy As SpecifiedUnreliableFragileMicrogridNodeEntity(Of SpecT), forMG As Microgrid,
                   Optional copyUID As Boolean = False)
        ' The site is taken from the target microgrid, not from the copied entity, so the clone
        ' sits on forMG's site. A Nothing forMG passes Nothing as the site.
        MyBase.New(copy, forMG?.Site, copyUID)

        ' The field is set directly, so constructing a copy records no undo entry and raises no
        ' microgrid events.
        myMicrogrid = forMG
    End Sub

#End Region

End Class
