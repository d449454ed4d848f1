' A node group that belongs to a microgrid and not only to a site, built on the microgrid's Site
' and keeping a separate microgrid reference. Changing the microgrid goes through the undo
' manager, which receives this type's four change events and the reflected Microgrid property.
' Ownership counts only when the referenced microgrid's NodeGroups collection contains this group.
' VerifyUsability adds this check after the base checks, logging through a shared log entry
' manager whose UNOWNED prototype is registered in the shared constructor. Cloning or installing
' against a bare Site throws, so placement must come from a microgrid.
Imports Common.Events
Imports Common.Logging
Imports Common.Undoing

Imports Common.Entities
Imports Common.Identified
Imports Common.Util

Imports ELog = Common.Exceptions.ApplicationError
Imports ELog_CatEnum = Common.Logging.LogCategories

Imports SER = Common.Serialization

Imports System.ComponentModel
Imports System.Reflection
''' <summary>
''' A nodegroup that is owned by a microgrid.
''' </summary>
<TypeName("microgrid node group")>
Public Class MicrogridNodeGroup
  Inherits NodeGroup
  Implements IMicrogridEntity

  ''' <summary>
  ''' Shadows hides any same-named base member, so handlers attached through IMicrogridEntity
  ''' receive these events.
  ''' </summary>
  Public Shadows Event ChangingMicrogrid(sender As IMicrogridEntity, evtData As ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangingMicrogrid
  Public Shadows Event AfterChangingMicrogrid(sender As IMicrogridEntity, evtData As ModifyingValueEventArgs(Of Microgrid)) Implements IMicrogridEntity.AfterChangingMicrogrid
  Public Shadows Event ChangedMicrogrid(sender As IMicrogridEntity, evtData As ModifiedValueWithUndoEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangedMicrogrid
  Public Shadows Event ChangeMicrogridCanceled(sender As IMicrogridEntity, evtData As ModifyValueCanceledEventArgs(Of Microgrid)) Implements IMicrogridEntity.ChangeMicrogridCanceled


#Region "Private Class Data"

  ''' <summary>
  ''' The log entry manager for this type.
  ''' </summary>
  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MicrogridNodeGroup), False)


#Region "Error and Warning Entries"

  Private Enum ERRS As Integer
    UNOWNED
  End Enum

  ''' <summary>
  ''' The shared constructor runs once before first use of the type. It registers the text for
  ''' UNOWNED, whose {0} gets the type-and-ID string, and then asserts that the manager was built
  ''' for this type.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Error,
                                                       "{0} has not been added to a Microgrid.",
                                                       "This can happen when a node group is created but not explicitly added to a microgrid.",
                                                       {"The type and name of this node group."})
    LOGENTMGR.AssertEntityType(GetType(MicrogridNodeGroup))
  End Sub

#End Region

#End Region

#Region "Constructors"

  Public Sub New(forMg As Microgrid)
    MyClass.New(forMg, String.Empty)
  End Sub

  Public Sub New(forMG As Microgrid, name As String)
    ' forMG?.Site yields Nothing for a null microgrid instead of throwing, so a group can be built
    ' unowned and later reported by CheckIsOwned.
    MyBase.New(forMG?.Site, name)
    myMicrogrid = forMG
  End Sub

  Public Sub New(copy As MicrogridNodeGroup, Optional copyUID As Boolean = False)
    MyClass.New(copy, copy.Microgrid, copyUID)
  End Sub

  Public Sub New(copy As MicrogridNodeGroup, forMG As Microgrid, Optional copyUID As Boolean = False)
    ' The base copy is placed on the target microgrid's site, not the source's.
    MyBase.New(copy, forMG?.Site, copyUID)
    myMicrogrid = forMG
    'NOTE: the microgrid is copied and added through the AddNodeGroup call.
  End Sub

  ''' <summary>
  ''' This overload promotes a plain NodeGroup into a microgrid-owned one under the given microgrid.
  ''' </summary>
  Public Sub New(copy As NodeGroup, forMG As Microgrid, Optional copyUID As Boolean = False)
    MyBase.New(copy, forMG?.Site, copyUID)
    myMicrogrid = forMG
  End Sub

#End Region

#Region "Properties"

  Protected WithEvents myMicrogrid As Microgrid

  ''' <summary>
  ''' Ownership is reported as the microgrid, so a group on a site but without a microgrid has no
  ''' owner.
  ''' </summary>
  Public Overrides ReadOnly Property Owner As IEntity
    Get
      Return Microgrid
    End Get
  End Property

  Public Overridable Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
    Get
      Return myMicrogrid
    End Get
    Set(mg As Microgrid)
      ' The plain setter wraps the change in a fresh UndoPack with an empty description and
      ' delegates to the indexed setter.
      Microgrid(New UndoPack("")) = mg
    End Set
  End Property

  Public Overridable WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
    Set(mg As Microgrid)
      ' Reassigning the same microgrid reference does nothing: no events, no undo entry.
      If mg IsNot Me.Microgrid Then
        ' The undo manager receives the current myMicrogrid and the new value, the four event
        ' delegates, a callback that raises PropertyChanged through the base, and MG_PROP. The
        ' change description is built from the old and new microgrid.
        UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(Me, StringID, "Microgrid", myMicrogrid, mg,
                                                                                   ChangingMicrogridEvent,
                                                                                   AfterChangingMicrogridEvent,
                                                                                   ChangedMicrogridEvent,
                                                                                   ChangeMicrogridCanceledEvent,
                                                                                   Sub(s As String) MyBase.RaisePropertyChanged(s),
                                                                                   MG_PROP, "Microgrid",
                                                                                   Common.Undoing.UtilFuncs.BuildChangeDescription("microgrid", TypeName, Me.Microgrid, mg),
                                                                                   undos, Nothing, True)
      End If
    End Set
  End Property

#End Region

#Region "Public functions"

  Public Overridable Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
    ValidateLog(errLog)

    ' OrElse keeps Microgrid.NodeGroups from being read when there is no microgrid. A microgrid
    ' set by a constructor but not followed by Install still fails here, because its collection
    ' lacks this group.
    If Microgrid Is Nothing OrElse Not Microgrid.NodeGroups.Contains(Me) Then
      LOGENTMGR.AddEntryIf(ERRS.UNOWNED, errLog,
                           Me,
                           Driver.LogEntryRegistry,
                           FirstCharUpper(GetTypeAndIDString))
    End If

    Return errLog
  End Function

  Public Overridable Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity Implements IMicrogridEntity.Clone
    ' The result is placed on forMG's site; the three-argument copy constructor defaults copyUID
    ' to False.
    Return New MicrogridNodeGroup(Me, forMG, copyUID)
  End Function

  Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) As IEntity
    Return New MicrogridNodeGroup(Me, copyUID)
  End Function

  Public Overrides Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity
    ' Site-only cloning cannot supply a microgrid, so it always throws.
    Throw New ELog("A MicrogridNodeGroup cannot be cloned without a microgrid.")
  End Function

  Public Overridable Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) Implements IMicrogridEntity.Install
    ' The StringID is made unique against the target's NodeGroups before Add, so the add does not
    ' meet a name already present there. into must not be Nothing, because its collection is read
    ' first.
    StringID = GenerateTempName(StringID, 1, into.NodeGroups, True, False)
    into.NodeGroups.Add(Me, undos)
  End Sub

  ''' <summary>
  ''' Gets a value indicating whether this is a "part" of a path.
  ''' Paths can contain more than just nodes and links: they
  ''' can also contain other things like nodegroups.
  ''' This base class returns False;
  ''' derived classes may override to return certain values.
  ''' </summary>
  <TypeConverter(GetType(BooleanConverter))>
  Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
    Get
      Return False
    End Get
  End Property

  Public Overrides Sub Install(into As Site, Optional undos As IUndoPack = Nothing)
    '//Mgnodegroups require a microgrid context to declare them:
    '//      they cannot be installed into a Site directly.
    Throw New ELog("A MicrogridNodeGroup cannot be installed directly into a Site.")
  End Sub

  Public Overrides Function VerifyUsability(Optional ByVal errLog As Log = Nothing) As Log
    ' Base checks run first; the ownership check then writes into the same log object, and its
    ' return value is not needed.
    errLog = MyBase.VerifyUsability(errLog)

    '//Check that currently owned:
    CheckIsOwned(errLog)

    Return errLog
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    If obj Is Me Then Return True
    Dim other As MicrogridNodeGroup = TryCast(obj, MicrogridNodeGroup)
    Return other IsNot Nothing AndAlso Me = other
  End Function

  Public Overrides Function Equals(other As IEntity,
                                   ByVal idMap As GUIDMapManager) _
                                    As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridNodeGroup Then Return False

    ' The type check keeps a plain NodeGroup with equal content from comparing equal to a
    ' microgrid node group.
    Return MyBase.Equals(other, idMap)
  End Function

  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    '//Validate type:
    If Not TypeOf other Is MicrogridNodeGroup Then Return False

    Return MyBase.NonGUIDEquals(other)
  End Function

  Public Overloads Shared Operator =(ByVal o1 As MicrogridNodeGroup,
                                     ByVal o2 As MicrogridNodeGroup) As Boolean
    'NOTE: compared as NodeGroup -- comparing un-cast would loop
    Return CType(o1, NodeGroup) = CType(o2, NodeGroup)
  End Operator
  Public Overloads Shared Operator <>(ByVal o1 As MicrogridNodeGroup,
                                      ByVal o2 As MicrogridNodeGroup) As Boolean
    Return Not o1 = o2
  End Operator

  Public Overrides Function Serialize(typeTag As Object, into As SER.IOutputArchiveNode, forAppVersion As Version, Optional ByVal errLog As Log = Nothing) As Log
    errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    ' The owning microgrid is recorded by GUID under MG_ID_TAG after the base fields, so
    ' myMicrogrid must be set when serializing.
    into.AddGuid(MG_ID_TAG, myMicrogrid.GUID)
    Return errLog
  End Function

  Private Const MG_ID_TAG As String = "MicrogridID"

#End Region

#Region "IMicrogridEntity reflection"

  ''' <summary>
  ''' Two Microgrid properties exist, one indexed by an undo pack. EmptyTypes selects the
  ''' parameterless one, avoiding an ambiguous match; the result is passed to the undo manager in
  ''' the indexed setter.
  ''' </summary>
  Private Shared ReadOnly MG_PROP As PropertyInfo = GetType(MicrogridNodeGroup).GetProperty("Microgrid", System.Type.EmptyTypes)

#End Region

End Class
