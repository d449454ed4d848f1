Imports System.Reflection
Imports Common.Entities.Specified
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' An abstract base class that can be extended to make unreliable microgrid
''' nodes in which uncertainty is specified explicitly according to a
''' particular Specification.
''' </summary>
''' <typeparam name="SpecT">The type of specification used to specify the
''' uncertainty model.</typeparam>
Public MustInherit Class SpecifiedUnreliableMicrogridNodeEntity(Of SpecT As Specification)
  Inherits SpecifiedUnreliableSiteNodeEntity(Of SpecT)
  Implements IMicrogridNode

#Region "Properties"

  ''' <summary>
  ''' Event that is raised before the <see cref="myMicrogrid">microgrid</see>
  ''' changes. It is expected that any clients registered to this event
  ''' will unregister as a handler when it is raised.
  ''' </summary>
  Public Event ChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
  ''' <summary>
  ''' Event that is raised before the <see cref="myMicrogrid">microgrid</see>
  ''' changes, that expects clients to remain registered, such as to account
  ''' for the loss of capacity when a node is uninstalled.
  ''' </summary>
  Public Event AfterChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
  ''' <summary>
  ''' Event that is raised when the <see cref="myMicrogrid">microgrid</see>
  ''' changes.
  ''' </summary>
  Public Event ChangedMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
  ''' <summary>
  ''' Event that is raised when a call to change the <see cref="myMicrogrid">
  ''' microgrid</see> is canceled.
  ''' </summary>
  Public Event ChangeMicrogridCanceled As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled

  ''' <summary>
  ''' Tag used for the microgrid id tag on serialization.
  ''' </summary>
  Const MG_ID_TAG As String = "MicrogridID"

  ''' <summary>
  ''' The microgrid in which this entity's node is or would be buried.
  ''' </summary>
  Protected WithEvents myMicrogrid As Microgrid

#Disable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <inheritdoc/>
#Enable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <summary>
  ''' Shadows hides any inherited member named Microgrid by name. Code that holds this object
  ''' through a base-class reference reaches the base member, not this one.
  ''' </summary>
  Public Shadows Property Microgrid As Microgrid Implements IMicrogridNode.Microgrid
    Get
      Return myMicrogrid
    End Get
    Set(mg As Microgrid)
      ' Without an undo pack from the caller, each plain assignment gets its own new pack with
      ' an empty description, so the change is still routed through the undo manager.
      Microgrid(New UndoPack("")) = mg
    End Set
  End Property

  ''' <summary>
  ''' Set the <see cref="Microgrid"/> to an expected value with the given
  ''' <paramref name="undos"/>.
  ''' </summary>
  ''' <param name="undos"></param>
  Public Shadows WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(mg As Microgrid)
      ' This is a reference comparison, matching the ReferenceEqualityComparer passed below.
      ' Assigning the same instance raises no events and records no undo step.
      If mg IsNot Microgrid Then
        ' The ChangingMicrogridEvent ... ChangeMicrogridCanceledEvent names are the backing
        ' delegate fields that VB generates for the events above. They are Nothing while no
        ' handler is attached. The old value is read from myMicrogrid before the change is
        ' applied, so the undo entry can restore it.
        UndoManager.ExecuteUndoablePropertyChange(Me,
                                                  StringID,
                                                  NameOf(Microgrid),
                                                  myMicrogrid,
                                                  mg,
                                                  ChangingMicrogridEvent,
                                                  AfterChangingMicrogridEvent,
                                                  ChangedMicrogridEvent,
                                                  ChangeMicrogridCanceledEvent,
                                                  AddressOf MyBase.RaisePropertyChanged,
                                                  MG_PROP,
                                                  NameOf(Microgrid),
                                                  Common.Undoing.UtilFuncs.BuildChangeDescription("microgrid", TypeName, Microgrid, mg),
                                                  undos,
                                                  ReferenceEqualityComparer(Of Microgrid).INSTANCE,
                                                  True)
      End If
    End Set
  End Property

  ''' <summary>
  ''' This recursion terminus indicator function returns false to indicate
  ''' this node is not a terminal node. This class cannot be instantiated with
  ''' a terminal node because doing so would preclude the possibility of
  ''' having a node site in the microgrid.
  ''' </summary>
  ''' <returns>False.</returns>
#Disable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <inheritdoc cref="IMicrogridNode.IsTerminal"/>
#Enable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <summary>
  ''' Subclasses may override this, but this base always reports a non-terminal node.
  ''' </summary>
  Public Overridable ReadOnly Property IsTerminal As Boolean Implements IMicrogridNode.IsTerminal
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' A node is "blank" if it is not a terminal and no mode has been
  ''' specified for it.
  ''' </summary>
  ''' <returns>By default, "False"</returns>
  ''' <seealso cref="IMicrogridNode.IsBlank"/>
#Disable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <inheritdoc cref="IMicrogridNode.IsBlank"/>
#Enable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  Public Overridable ReadOnly Property IsBlank As Boolean Implements IMicrogridNode.IsBlank
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' This parameter is false unless this node is set to be <see
  ''' cref="Microgrid"/> <see cref="ISiteNodeEntity.Node">node</see> of a
  ''' <see cref="Connection"/> that is part of a path in the <see
  ''' cref="Microgrid">microgrid</see> of this node.
  ''' </summary>
  ''' <remarks>Clients may register to the <see
  ''' cref="MicrogridNodeEvents.ChangedNodeIsPartOfPath"/> event to be
  ''' notified when this property changes.</remarks>
  ''' <seealso cref="UtilFuncs.FindFirstPath"/>
#Disable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <inheritdoc cref="IMicrogridNode.IsPartOfPath"/>
#Enable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridNode.IsPartOfPath
    Get
      ' The path search runs again on every read; nothing is cached. Avoid reading this in tight
      ' loops.
      Return UtilFuncs.FindFirstPath(Microgrid, Me, True) IsNot Nothing
    End Get
  End Property

  ''' <summary>
  ''' A node cannot be connected to itself with another path node
  ''' </summary>
  ''' <param name="other">The node to which a connection would be made for
  ''' which connection should be tested.</param>
  ''' <returns>A log denoting the failure statement if this node is 
  ''' <paramref name="other"/>, or an empty log otherwise.</returns>
#Disable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  ''' <inheritdoc cref="IMicrogridNode.TestCanBeConnectedToByPath(IMicrogridNode)"/>
#Enable Warning BC42301 ' XML comment tag 'inheritdoc' is not permitted on a 'Property' language element.
  Public Overridable ReadOnly Property TestCanBeConnectedToByPath(other As IMicrogridNode) As Log Implements IMicrogridNode.TestCanBeConnectedToByPath
    Get
      ' This is a reference check. Any other node, including Nothing, gives the empty log; only
      ' this node itself is rejected.
      If other IsNot Me Then
        Return UtilFuncs.EMPTY_LOG
      End If
      Return UtilFuncs.GetRejectSelfConnectLog(Me)
    End Get
  End Property

#End Region 'Properties

#Region "Methods"

  ''' <summary>
  ''' Install this entity into the given microgrid.
  ''' </summary>
  ''' <param name="into">The microgrid into which to install.</param>
  ''' <param name="undos">[optional, default = Nothing] The undo pack to
  ''' which the changes are added.</param>
  Public MustOverride Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install

  ''' <summary>
  ''' Verify that this entity is owned by the microgrid's site.
  ''' </summary>
  ''' <param name="errLog">[optional, default = Nothing] A log to which
  ''' failure information is written.</param>
  ''' <returns>
  ''' A log containing information about the failure of this condition, 
  ''' if it failed.
  ''' </returns>
  Public MustOverride Overloads Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned

  ''' <summary>
  ''' Clone this entity for the given microgrid.
  ''' </summary>
  ''' <param name="forMG">The microgrid to which the clone will belong.</param>
  ''' <param name="copyUID">[optional, default=False] True to copy the UID
  ''' from the original entity, or false to issue a new UID to the copy.</param>
  Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone

  ''' <inheritdoc/>
  Public Overrides Function CheckRetrofitCost(Optional errLog As Log = Nothing) As Log
    ' The check messages are prefixed with the microgrid's type and ID, first letter
    ' capitalized. This dereferences Microgrid, so the entity must already belong to a microgrid
    ' before any of these checks run.
    Return CheckRetrofitCost(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function CheckHasSpecifications(Optional errLog As Log = Nothing) As Log
    Return CheckHasSpecifications(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function CheckHasBaselineSpecification(Optional errLog As Log = Nothing) As Log
    Return CheckHasBaselineSpecification(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <inheritdoc/>
  Public Overrides Function CheckHasFailureModes(Optional errLog As Log = Nothing) As Log
    Return CheckHasFailureModes(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <summary>
  ''' This overload always throws, because the site alone does not say which microgrid the clone
  ''' belongs to. Callers must use Clone(forMG, copyUID) instead.
  ''' </summary>
  Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
    Throw New ApplicationError("A Microgrid entity cannot be cloned without a microgrid.")
  End Function

  ''' <inheritdoc cref="SiteEntity.Serialize"/>
  ''' <remarks>This method serializes the Microgrid guid under tag <see
  ''' cref="MG_ID_TAG"/>.</remarks>
  Public Overrides Function Serialize(ByVal typeTag As Object,
                                      ByVal into As IOutputArchiveNode,
                                      ByVal forAppVersion As Version,
                                      Optional ByVal errLog As Log = Nothing) As Log
    ' The base content is written first, then the microgrid GUID is appended under MG_ID_TAG.
    ' myMicrogrid must be set here, because its GUID is read directly.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)
    Return errLog
  End Function

  ''' <summary>
  ''' Verify that all references of this entity have been resolved.
  ''' </summary>
  ''' <param name="errLog">[optional, default = Nothing] A log to which
  ''' failure information is written and to which the failure output is
  ''' returned if specified. If unspecified or Nothing, a <see
  ''' cref="EMPTY_LOG">computation log</see> is allocated within the
  ''' function.</param>
  ''' <returns>
  ''' A log containing information about the failure of this condition, 
  ''' if it failed.
  ''' </returns>
  Public Overrides Function VerifyAllReferencesResolved(
      Optional ByVal errLog As Log = Nothing) As Log
    ' This reads the same microgrid prefix as the Check functions, so it also requires Microgrid
    ' to be set.
    Return VerifyAllReferencesResolved(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

#End Region 'Methods

#Region "Constructors"

  ''' <summary>
  ''' Create a new SpecifiedUnreliableMicrogridNodeEntity instance with all
  ''' default settings. 
  ''' </summary>
  ''' <remarks>This initialization pattern is required for the <see
  ''' cref="ClassSerializer"/> to work.</remarks>
  Public Sub New()
    ' myMicrogrid stays Nothing here. It must be assigned later, before any member that reads
    ' Microgrid.
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Create a new SpecifiedUnreliableMicrogridNodeEntity instance that is
  ''' populated within the given inputs.
  ''' </summary>
  ''' <param name="mg">The microgrid in which this node is buried.</param>
  Public Sub New(mg As Microgrid)
    Me.New(mg, "")
  End Sub

  ''' <summary>
  ''' Create a new SpecifiedUnreliableMicrogridNodeEntity instance that is
  ''' populated within the given inputs.
  ''' </summary>
  ''' <param name="mg">The microgrid in which this node is buried.</param>
  ''' <param name="name">A name for the entity.</param>
  Public Sub New(mg As Microgrid, name As String)
    ' If mg is Nothing, the base is built with no site. myMicrogrid is assigned directly,
    ' outside the undo manager, so construction raises no microgrid events and records no undo
    ' step.
    MyBase.New(mg?.Site, name)
    ' This runs only after the base constructor returns. Any overridable member the base
    ' constructor calls still sees myMicrogrid as Nothing.
    Me.myMicrogrid = mg
  End Sub

  ''' <inheritdoc cref="New(SpecifiedUnreliableSiteNodeEntity(Of SpecT))"/>
  Public Sub New(ByVal copy As SpecifiedUnreliableMicrogridNodeEntity(Of SpecT),
                 Optional ByVal copyUID As Boolean = False)
    ' The copy goes into the same microgrid as the source. copy is dereferenced before anything
    ' else runs, so it must not be Nothing.
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub

  ''' <summary>
  ''' Assign the properties of a new SpecifiedUnreliableMicrogridNodeEntity
  ''' instance as copied from a source instance.
  ''' </summary>
  ''' <param name="copy">The instance to copy.</param>
  ''' <param name="forMG">The microgrid to which this cloned entity will belong.</param>
  ''' <param name="copyUID">[optional, default=False] True to copy the UID
  ''' from the original entity, or false to issue a new UID to the copy.</param>
  Public Sub New(ByVal copy As SpecifiedUnreliableMicrogridNodeEntity(Of SpecT),
                 forMG As Microgrid,
                 Optional ByVal copyUID As Boolean = False)
    ' As in the other constructor, a Nothing forMG gives the base no site. The microgrid is
    ' stored directly, without undo or events.
    MyBase.New(copy, forMG?.Site, copyUID)
    myMicrogrid = forMG
  End Sub

#End Region 'Constructors

  ''' <summary>
  ''' Type.EmptyTypes selects the property with no index parameters. Looking it up by name alone
  ''' would also match the indexed WriteOnly Microgrid(undos), and reflection would raise an
  ''' AmbiguousMatchException. This PropertyInfo is passed as MG_PROP to the undo manager for
  ''' property-change notification.
  ''' </summary>
  Private Shared ReadOnly MG_PROP As PropertyInfo = GetType(SpecifiedUnreliableMicrogridNodeEntity(Of SpecT)).GetProperty(NameOf(Microgrid), Type.EmptyTypes)

End Class
