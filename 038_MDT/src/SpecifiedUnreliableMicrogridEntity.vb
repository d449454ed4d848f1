Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports Common
Imports Common.Events
Imports Common.Util
Imports Common.Undoing
Imports Common.Identified
Imports Common.Logging
Imports Common.Entities
Imports Common.Serialization
Imports Common.Exceptions

''' <summary>
''' Base class for entities that are a part of a microgrid and have retrofit and cost information.
''' </summary>
Public MustInherit Class SpecifiedUnreliableMicrogridEntity(Of SpecT As Specification)
  Inherits SpecifiedUnreliableSiteEntity(Of SpecT)
  Implements IMicrogridEntity

#Region "Event Members"

  ''' <summary>
  ''' Raised before the myMicrogrid field has been modified. Allows handlers to modify the new value (to correct it) 
  ''' or throw an exception to cancel the change.
  ''' </summary>
  Public Event ChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
    Implements IMicrogridEntity.ChangingMicrogrid

  ''' <summary>
  ''' Raised after the myMicrogrid field has been modified. Allows handlers to modify the new value, essentially 
  ''' responding to the change with subsequent changes.
  ''' </summary>
  Public Event AfterChangingMicrogrid As EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
    Implements IMicrogridEntity.AfterChangingMicrogrid

  ''' <summary>
  ''' Raised after the myMicrogrid field has been modified.
  ''' </summary>
  Public Event ChangedMicrogrid As EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) _
      Implements IMicrogridEntity.ChangedMicrogrid

  ''' <summary>
  ''' Raised when a change to the myMicrogrid field is cancelled by a handler of the ChangingMicrogrid event (e.g., 
  ''' because not allowed) by throwing a Veto exception. This usually requires updating views with the true field 
  ''' value.
  ''' </summary>
  Public Event ChangeMicrogridCanceled As EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) _
      Implements IMicrogridEntity.ChangeMicrogridCanceled

#End Region ' Event Members

#Region "Methods"

  ''' <summary>
  ''' Method to install this entity into the given microgrid. If this entity is already a part of a microgrid, then it is 
  ''' first removed from that microgrid.
  ''' </summary>
  ''' <param name="into">The microgrid into which this entity should be installed.</param>
  ''' <param name="undos">The undo pack to use for all changes imposed by this installation.</param>
  Public MustOverride Overloads Sub Install(ByVal into As Microgrid, Optional ByVal undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install

  ''' <summary>
  ''' Method to verify that this entity is owned by the current contract or design option, as appropriate.
  ''' </summary>
  ''' <param name="errLog">The log in which errors are logged.</param>
  ''' <returns>The log with the errors, if there were any.</returns>
  Public MustOverride Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned

  ''' <summary>
  ''' In inheriting classes, this method should return a clone of the callee.
  ''' </summary>
  ''' <param name="forMG">(optional) The new owner of the cloned (copied) model. </param>
  ''' <param name="copyUID">(optional) If True (not the default), then the cloned (copied) entity will have the same UID 
  ''' as the copied model. Should be used for local copies and rarely used for remote copies because UIDs must be 
  ''' unique.</param>
  ''' <returns>The copy.</returns>
  Public MustOverride Overloads Function Clone(ByVal forMG As Microgrid, Optional ByVal copyUID As Boolean = False) _
      As IMicrogridEntity Implements IMicrogridEntity.Clone

#End Region ' Methods

#Region "data members"

  ''' <summary>Backer for <see cref="Microgrid"/>.</summary>
  Protected WithEvents myMicrogrid As Microgrid

  ''' <summary>The property info of <see cref="Microgrid"/>.</summary>
  Private Shared ReadOnly MG_PROP As PropertyInfo =
    GetType(SpecifiedUnreliableMicrogridEntity(Of SpecT)).GetProperty("Microgrid", Type.EmptyTypes)

#End Region ' data members

#Region "Properties"

  ''' <summary>
  ''' Get or set the microgrid of which the entity is a part.
  ''' </summary>
  Public Property Microgrid() As Microgrid Implements IMicrogridEntity.Microgrid
    Get
      Return myMicrogrid
    End Get
    Set(ByVal mg As Microgrid)
      ' Without a caller-supplied undo pack, each assignment gets a new pack of its own, so the
      ' change is still undoable but is not grouped with other changes.
      Microgrid(New UndoPack("")) = mg
    End Set
  End Property

  ''' <summary>
  ''' Set the microgrid of which the entity is a
  ''' part.
  ''' </summary>
  Public WriteOnly Property Microgrid(ByVal undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(ByVal mg As Microgrid)
      ' Compares by reference. Assigning the instance already held, including Nothing over
      ' Nothing, returns before any event is raised or anything is recorded for undo.
      If mg Is Microgrid Then Return
      ' The ...Event names are the hidden delegate fields Visual Basic generates for the events
      ' declared above. They are read at call time and are Nothing when no handler is attached.
      ' The reference comparer makes two distinct microgrid instances count as a change even if
      ' they compare equal. The description is built from the current and new values before
      ' anything is modified.
      UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(
          Me, StringID, "Microgrid", myMicrogrid, mg, ChangingMicrogridEvent, AfterChangingMicrogridEvent,
          ChangedMicrogridEvent, ChangeMicrogridCanceledEvent, AddressOf MyBase.RaisePropertyChanged,
          MG_PROP, "Microgrid",
          Common.Undoing.UtilFuncs.BuildChangeDescription("microgrid", TypeName, Microgrid, mg), undos, ReferenceEqualityComparer(Of Microgrid).INSTANCE,
          True)
    End Set
  End Property

  ''' <summary>
  ''' Is this a part of a path?
  ''' </summary>
  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
    Get
      ' Only whether some path exists matters here; the path that is found is discarded.
      Return UtilFuncs.FindFirstPath(Microgrid, Me, True) IsNot Nothing
    End Get
  End Property

#End Region ' Properties

#Region "Validation"

  ''' <summary>
  ''' Overrides checking the retrofit cost--makes sure that a retrofit cost has been specified.
  ''' </summary>
  ''' <param name="errLog">(optional) Will contain the error entries upon return if there were errors.</param>
  ''' <returns>The passed log or a new log with the errors if there were any, else Nothing.</returns>
  Public Overrides Function CheckRetrofitCost(Optional ByVal errLog As Log = Nothing) As Log
    ' Microgrid must be set before this check runs, because its type and ID string is read first
    ' to label the logged errors.
    Return CheckRetrofitCost(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <summary>
  ''' Overrides checking the model type--makes sure that specifications have been specified.
  ''' </summary>
  ''' <param name="errLog">(optional) Will contain the error entries upon return if there were errors.</param>
  ''' <returns>The passed log or a new log with the errors if there were any, else Nothing.</returns>
  Public Overrides Function CheckHasSpecifications(Optional ByVal errLog As Log = Nothing) As Log
    ' Errors are labeled with the owning microgrid's type and ID, with the first character
    ' upper-cased.
    Return CheckHasSpecifications(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <summary>
  ''' Overrides checking the model type--makes sure that a baseline specification is specified.
  ''' </summary>
  ''' <param name="errLog">(optional) Will contain the error entries upon return if there were errors.</param>
  ''' <returns>The passed log or a new log with the errors if there were any, else Nothing.</returns>
  Public Overrides Function CheckHasBaselineSpecification(Optional ByVal errLog As Log = Nothing) As Log
    ' Errors are labeled with the owning microgrid's type and ID, with the first character
    ' upper-cased.
    Return CheckHasBaselineSpecification(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

  ''' <summary>
  ''' Overrides checking the model type--makes sure that failure modes are specified.
  ''' </summary>
  ''' <param name="errLog">(optional) Will contain the error entries upon return if there were errors.</param>
  ''' <returns>The passed log or a new log with the errors if there were any, else Nothing.</returns>
  Public Overrides Function CheckHasFailureModes(Optional ByVal errLog As Log = Nothing) As Log
    ' Errors are labeled with the owning microgrid's type and ID, with the first character
    ' upper-cased.
    Return CheckHasFailureModes(FirstCharUpper(Microgrid.GetTypeAndIDString), errLog)
  End Function

#End Region ' Validation

#Region "Clone"

  ''' <summary>
  ''' The Microgrid has to be resolved before cloning.
  ''' </summary>
  ''' <param name="forSite">The new owner of the cloned (copied) model. (ignored)</param>
  ''' <param name="copyUID">(optional) If True (not the default), then the cloned (copied) entity will have the same UID 
  ''' as the copied model. Should be used for local copies and rarely used for remote copies because UIDs must be 
  ''' unique.</param>
  ''' <returns>The copy.</returns>
  Public Overrides Function Clone(ByVal forSite As Site, Optional ByVal copyUID As Boolean = False) As ISiteEntity
    ' This overload always throws. Callers must use the Clone overload that takes a Microgrid,
    ' so the copy has a microgrid from which its site is derived.
    Throw New ApplicationError("A Microgrid entity cannot be cloned without a microgrid.")
  End Function

#End Region ' CLone

#Region "Serialization"

  ''' <summary>
  ''' The archive key under which the microgrid link is written. Code reading this attribute back
  ''' must use the same key.
  ''' </summary>
  Private Const MG_ID_TAG As String = "MicrogridID"

  ''' <summary>
  ''' Serialize this entity.
  ''' </summary>
  ''' <param name="into">The archive into which to serialize.</param>
  ''' <param name="forAppVersion">The version of the application for which serialization is being done (to avoid version
  ''' incompatibilities in serialization).</param>
  ''' <param name="errLog">(optional) Log to which errors are added, so that multiple errors can be detected in one 
  ''' pass.</param>
  ''' <returns>True if successful, false if there were errors.</returns>
  Public Overrides Function Serialize(ByVal typeTag As Object, ByVal into As IOutputArchiveNode, ByVal forAppVersion As Version,
                                      Optional ByVal errLog As Log = Nothing) As Log
    ' The base attributes are written first. The log it returns is carried forward, so errors
    ' from every level end up in one log.
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

    ' add my attributes (like a property)
    into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)

    ' Writing the microgrid GUID adds no entries, so the log returned is the one from the base
    ' serialization.
    Return errLog
  End Function

  ''' <summary>
  ''' Overrides verifying that all inter-model references have been resolved--makes sure that a microgrid is set.
  ''' </summary>
  ''' <param name="errLog">(optional) Will contain the error entries upon return if there were errors.</param>
  ''' <returns>The passed log or a new log with the errors if there were any, else Nothing.</returns>
  Public Overrides Function VerifyAllReferencesResolved(Optional ByVal errLog As Log = Nothing) As Log
    ' Errors are labeled with the owning microgrid's type and ID, or with this entity's type name
    ' when no microgrid is set, with the first character upper-cased.
    Return VerifyAllReferencesResolved(
        FirstCharUpper(If(Microgrid Is Nothing, TypeName, Microgrid.GetTypeAndIDString)), errLog)
  End Function

#End Region ' Serialization

#Region "Constructors"

  ''' <summary>
  ''' Empty constructor for use in deserialization only.
  ''' </summary>
  Public Sub New()
  End Sub

  ''' <summary>
  ''' Create a microgrid entity and add to 'me' as an owned non-containment reference.
  ''' </summary>
  ''' <param name="mg">The microgrid of which this entity is a part.</param>
  Public Sub New(ByVal mg As Microgrid)
    ' Delegates with an empty name.
    Me.New(mg, String.Empty)
  End Sub

  ''' <summary>
  ''' Create a microgrid entity and add to 'me' as an owned non-containment reference.
  ''' </summary>
  ''' <param name="mg">The microgrid of which this entity is a part.</param>
  ''' <param name="name">The name for this entity.</param>
  Public Sub New(ByVal mg As Microgrid, ByVal name As String)
    ' The site always follows the microgrid. The null-conditional passes Nothing as the site
    ' when mg is Nothing, instead of throwing. The base constructor runs before myMicrogrid is
    ' assigned, so Microgrid reads Nothing during base construction.
    MyBase.New(mg?.Site, name)
    ' Assigned to the backer directly rather than through the property, so construction raises
    ' no change events and records nothing for undo.
    myMicrogrid = mg
  End Sub

  ''' <summary>
  ''' Create a microgrid entity from another. Note that the Type must be copied and so must be a reference to the same
  ''' type held by the copied entity.
  ''' WARNING: If copyUID is False, the derived class must make certain it is registered in any collections in which it belongs!
  ''' </summary>
  ''' <param name="copy">The entity being copy constructed from.</param>
  ''' <param name="copyUID">(optional) If True (not the default), then the cloned (copied) entity will have the same UID 
  ''' as the copied model. Should be used for local copies and rarely used for remote copies because UIDs must be 
  ''' unique.</param>
  Public Sub New(ByVal copy As SpecifiedUnreliableMicrogridEntity(Of SpecT), Optional ByVal copyUID As Boolean = False)
    ' The copy stays in the same microgrid as its source. The copy argument must not be Nothing,
    ' because its Microgrid is read here.
    Me.New(copy, copy.Microgrid, copyUID)
  End Sub

  ''' <summary>
  ''' Copy constructor. 
  ''' WARNING: If copyUID is False, the derived class must make certain it is registered in any collections in which it belongs!
  ''' </summary>
  ''' <param name="copy">The to-be copy source.</param>
  ''' <param name="forMG">The Microgrid of which this entity is new part.</param>
  ''' <param name="copyUID">(optional) If True (not the default), then the copied entity will have the same UID 
  ''' as the copy source. Should be used for local copies and rarely used for remote copies because UIDs must be 
  ''' unique.</param>
  Public Sub New(ByVal copy As SpecifiedUnreliableMicrogridEntity(Of SpecT), ByVal forMG As Microgrid,
                 Optional ByVal copyUID As Boolean = False)
    ' The site comes from forMG, not from the source entity, so a copy placed in another
    ' microgrid gets that microgrid's site.
    MyBase.New(copy, forMG?.Site, copyUID)
    ' Assigned to the backer directly, as in the other constructor, so no change events or undo
    ' entries are produced.
    myMicrogrid = forMG
  End Sub

#End Region ' Constructors

End Class ' class SpecifiedUnreliableMicrogridEntity
