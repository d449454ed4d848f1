' Defines three microgrid model types: an abstract footprint constraint, a necessitation
' dependency and an abstract base for nodes that belong to a microgrid. The footprint constraint
' adds only a type name and constructors that pass through to MicrogridConstraint. The
' necessitation dependency names itself uniquely when installed, clones and compares itself, and
' writes an English or HTML sentence stating that its target requires one of its terms. The node
' base keeps its owning microgrid in a field whose changes go through the undo manager with four
' events, and it adds that microgrid's GUID when serialized.
Imports Common
Imports Common.DataManagement
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

''' <summary>
''' Abstract constraint with no state of its own; every constructor forwards unchanged to
''' MicrogridConstraint.
''' </summary>
<TypeName("microgrid footprint metric")>
Public MustInherit Class MicrogridFootprintConstraint
 Inherits MicrogridConstraint

 Public Overrides ReadOnly Property TypeName As String
  Get
   Return GetTypeName(Of MicrogridFootprintConstraint)(Me, "Name")
  End Get
 End Property

#Region "CONSTRUCTION AND COPYING"
 Public Sub New(ByVal forMG As Microgrid)
  MyBase.New(forMG)
 End Sub
 Public Sub New(ByVal forMG As Microgrid,
                ByVal name As String,
                Optional ByVal units As String = "")
  MyBase.New(forMG, name, units)
 End Sub

 Public Sub New(ByVal forProto As MicrogridConstraint.Prototype,
                ByVal forMG As Microgrid)
  MyBase.New(forProto, forMG)
 End Sub

 ''' <summary>
 ''' The copy overloads differ in their default: copying within the same microgrid does not copy the
 ''' UID by default, while copying into a given microgrid does.
 ''' </summary>
 Public Sub New(ByVal copy As MicrogridFootprintConstraint,
                Optional ByVal copyUID As Boolean = False)
  Me.New(copy, copy.Microgrid, copyUID)
 End Sub
 Public Sub New(ByVal copy As MicrogridFootprintConstraint,
                ByVal forMG As Microgrid,
                Optional ByVal copyUID As Boolean = True)
  MyBase.New(copy, forMG, copyUID)
 End Sub
#End Region
End Class

<TypeName("microgrid necessitation dependency")>
Public Class MicrogridNecessitationDependency
 Inherits MicrogridDependency

#Region "STATE"
 Public Overrides ReadOnly Property TypeName As String
  Get
   Return GetTypeName(Of MicrogridNecessitationDependency)(Me, "Name")
  End Get
 End Property
#End Region

#Region "CONSTRUCTION AND COPYING"
 Public Sub New(ByVal mg As Microgrid)
  MyBase.New(mg)
 End Sub
 Public Sub New(ByVal mg As Microgrid,
                ByVal name As String)
  MyBase.New(mg, name)
 End Sub

 Public Sub New(ByVal copy As MicrogridNecessitationDependency,
                Optional ByVal copyUID As Boolean = False)
  Me.New(copy, copy.Microgrid, copyUID)
 End Sub
 ''' <summary>
 ''' Accepts any MicrogridDependency, so a general dependency can be copied as a necessitation
 ''' dependency; a MicrogridNecessitationDependency argument binds to the more specific overload
 ''' above.
 ''' </summary>
 Public Sub New(ByVal copy As MicrogridDependency,
                Optional ByVal copyUID As Boolean = False)
  Me.New(copy, copy.Microgrid, copyUID)
 End Sub
 Public Sub New(ByVal copy As MicrogridDependency,
                ByVal forMG As Microgrid,
                Optional ByVal copyUID As Boolean = False)
  MyBase.New(copy, forMG, copyUID)
 End Sub
 Public Sub New(ByVal copy As MicrogridNecessitationDependency,
                ByVal forMG As Microgrid,
                Optional ByVal copyUID As Boolean = False)
  MyBase.New(copy, forMG, copyUID)
 End Sub

 Private Enum ERRS
  UNOWNED
 End Enum
#End Region

#Region "GROUP INSTALLATION"
 ''' <summary>
 ''' The ID is regenerated from the current ID against the target microgrid's existing necessitation
 ''' dependencies before Add, so the collection receives the entry under its final ID.
 ''' </summary>
 Public Overrides Sub Install(ByVal into As Microgrid,
                              Optional ByVal undos As IUndoPack = Nothing)
  Me.StringID = GenerateTempName(Of MicrogridNecessitationDependency)(
   Me.StringID,
   1,
   into.NecessitationDependencies,
   True,
   False)
  into.NecessitationDependencies.Add(Me, undos)
 End Sub
 ''' <summary>
 ''' Installing into a site goes through the shared InstallMicrogridEntity helper, with the label
 ''' used for this kind of entity.
 ''' </summary>
 Public Overrides Sub Install(ByVal into As Site,
                              Optional ByVal undos As IUndoPack = Nothing)
  InstallMicrogridEntity(Me, into, "Necessitation Dependency", undos)
 End Sub
#End Region

#Region "CLONING"
 ''' <summary>
 ''' Both clone overloads use the copy constructors, so the copyUID default (False) applies in each.
 ''' </summary>
 Public Overrides Function Clone(Optional ByVal copyUID As Boolean = False) _
 As IEntity
  Return New MicrogridNecessitationDependency(Me, copyUID)
 End Function
 Public Overrides Function Clone(ByVal forMG As Microgrid,
                                 Optional ByVal copyUID As Boolean = False) _
 As IMicrogridEntity
  Return New MicrogridNecessitationDependency(Me, forMG, copyUID)
 End Function
#End Region

#Region "EQUALITY"
 ''' <summary>
 ''' After the reference check and type test, comparison goes through the = operator below, which
 ''' defers to MicrogridDependency's operator.
 ''' </summary>
 Public Overrides Function Equals(ByVal obj As Object) As Boolean
  If obj Is Me Then Return True

  Dim copy As MicrogridNecessitationDependency =
   TryCast(obj, MicrogridNecessitationDependency)
  Return Not copy Is Nothing AndAlso Me = copy
 End Function
 ''' <summary>
 ''' TryCast accepts this class or a subclass; anything else is unequal before the base comparison
 ''' with the GUID map runs.
 ''' </summary>
 Public Overrides Function Equals(ByVal other As IEntity,
                                  ByVal idMap As GUIDMapManager) As Boolean
  If other Is Me Then Return True

  Dim otherEntity As MicrogridNecessitationDependency =
   TryCast(other, MicrogridNecessitationDependency)
  If otherEntity Is Nothing Then Return False

  Return MyBase.Equals(otherEntity, idMap)
 End Function
 Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) _
 As Boolean
  If other Is Me Then Return True

  Dim otherEntity As MicrogridNecessitationDependency =
   TryCast(other, MicrogridNecessitationDependency)
  If otherEntity Is Nothing Then Return False

  Return MyBase.NonGUIDEquals(otherEntity)
 End Function

 ''' <summary>
 ''' "o1 Is o2" is True when both are Nothing, so that case never reaches the base operator.
 ''' </summary>
 Public Shared Operator =(ByVal o1 As MicrogridNecessitationDependency,
                          ByVal o2 As MicrogridNecessitationDependency) As Boolean
  If o1 Is o2 Then Return True

  Return DirectCast(o1, MicrogridDependency) = DirectCast(o2, MicrogridDependency)
 End Operator
 Public Shared Operator <>(ByVal o1 As MicrogridNecessitationDependency,
                           ByVal o2 As MicrogridNecessitationDependency) As Boolean
  Return Not o1 = o2
 End Operator
#End Region

#Region "DESCRIPTION"
 ''' <summary>
 ''' With one term A the result reads: "X" requires the presence of A. With terms A and B, plain
 ''' text gives: "X" requires the presence of :, then "(", a tab and A, ")", " or", then "(", a tab
 ''' and B, ")" and ".", each part separated by newlines. In HTML, "presence" and "or" are bold
 ''' italic and the whole is wrapped in html tags.
 ''' </summary>
 Public Overrides Function Describe(Optional ByVal inHTML As Boolean = False) _
 As String
  Dim description As New System.Text.StringBuilder(255)

  Dim nl As String = HTML.Newline(inHTML, 1)

  If inHTML Then description.Append("<html>")

  ' Whether there is more than one term decides the layout: parenthesised blocks on separate
  ' lines, or a single inline term.
  Dim hasMultipleTerms As Boolean = Me.Terms.Count > 1

  Dim describeMe As String =
   FirstCharUpper(Me.GetTargetTypeAndIDString(inHTML))
  description.Append(""""c).Append(describeMe).Append(
   """ requires the " & HTML.Bold(HTML.Italic("presence", inHTML), inHTML) & " of ")
  If hasMultipleTerms _
  Then description.Append(":"c).Append(nl) Else description.Append(" "c)
  Dim allTerms As IKeyedCollectionWithUndo(Of Guid, DependencyTerm) = Me.Terms
  For curTermIndex As Integer = 0 To allTerms.Count - 1
   If hasMultipleTerms Then description.Append("("c).Append(nl)

   Dim describeTerm As String =
    Me.GetTermTypeAndIDString(allTerms(curTermIndex), inHTML)
   If hasMultipleTerms _
   Then description.Append(HTML.Tab(inHTML, 1))
   description.Append(describeTerm)

   ' The separator and "or" are added only between terms, never after the last one; with no terms,
   ' the loop adds nothing and the sentence closes right after "of".
   If curTermIndex <> allTerms.Count - 1 Then
    If hasMultipleTerms _
    Then description.Append(nl).Append(")"c)
    description.Append(" "c)
    description.Append(HTML.Italic(HTML.Bold("or", inHTML), inHTML))
    description.Append(nl)
   End If
  Next
  ' Closes the parenthesis of the last term, which the loop leaves open.
  If hasMultipleTerms Then description.Append(nl).Append(")")

  description.Append("."c)

  If inHTML Then description.Append("</html>")

  Return description.ToString
 End Function
#End Region
End Class

''' <summary>
''' Abstract node that belongs to a microgrid; its site comes from that microgrid, and it supplies
''' default node behaviour that subclasses may override.
''' </summary>
Public MustInherit Class MicrogridNodeEntity
 Inherits SiteNodeEntity
 Implements IMicrogridNode

#Region "ENTITY FIELDS, PROPERTIES AND EVENTS"
 ''' <summary>
 ''' These four events are handed to the undo manager in this order: changing, after changing,
 ''' changed, canceled.
 ''' </summary>
 Public Event ChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
  Implements IMicrogridEntity.ChangingMicrogrid
 Public Event AfterChangingMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyingValueEventArgs(Of Microgrid)) _
  Implements IMicrogridEntity.AfterChangingMicrogrid
 Public Event ChangedMicrogrid As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifiedValueWithUndoEventArgs(Of Microgrid)) _
  Implements IMicrogridEntity.ChangedMicrogrid
 Public Event ChangeMicrogridCanceled As Common.Events.UtilFuncs.EventHandler(Of IMicrogridEntity, ModifyValueCanceledEventArgs(Of Microgrid)) _
  Implements IMicrogridEntity.ChangeMicrogridCanceled

 '''<summary>The microgrid to which this object belongs.</summary>
 Protected WithEvents myMicrogrid As Microgrid
 Public Property Microgrid() As Microgrid _
 Implements IMicrogridEntity.Microgrid
  Get
   Return Me.myMicrogrid
  End Get
  Set(ByVal mg As Microgrid)
   ' Setting without an undo pack still goes through the undoable path, using a fresh UndoPack.
   Me.Microgrid(New UndoPack("")) = mg
  End Set
 End Property
 Public WriteOnly Property Microgrid(ByVal undos As IUndoPack) As Microgrid _
 Implements IMicrogridEntity.Microgrid
  Set(ByVal mg As Microgrid)
   ' Assigning the same microgrid returns at once, with no events and no undo entry.
   If mg Is Me.Microgrid Then Exit Property

   ' The change description is built from the current and new microgrids before the call, and
   ' MG_PROP identifies the property for the change notification.
   Me.UndoManager.ExecuteUndoablePropertyChange(Of IMicrogridEntity, Microgrid)(
    Me,
    Me.StringID,
    "Microgrid",
    Me.myMicrogrid,
    mg,
    Me.ChangingMicrogridEvent,
    Me.AfterChangingMicrogridEvent,
    Me.ChangedMicrogridEvent,
    Me.ChangeMicrogridCanceledEvent,
    AddressOf MyBase.RaisePropertyChanged,
    MicrogridNodeEntity.MG_PROP,
    "Microgrid",
    Common.Undoing.UtilFuncs.BuildChangeDescription(Of Microgrid)("microgrid", Me.TypeName, Me.Microgrid, mg),
    undos,
    Nothing,
    True)
  End Set
 End Property

 ''' <summary>
 ''' Key under which Serialize writes the owning microgrid's GUID; changing it changes the archive
 ''' content.
 ''' </summary>
 Private Const MG_ID_TAG As String = "MicrogridID"

 ''' <summary>
 ''' Type.EmptyTypes selects the parameterless Microgrid property; without it GetProperty would find
 ''' both the plain and the indexed overload and throw AmbiguousMatchException.
 ''' </summary>
 Private Shared ReadOnly MG_PROP As System.Reflection.PropertyInfo =
  GetType(MicrogridNodeEntity).GetProperty("Microgrid", Type.EmptyTypes)
#End Region

#Region "CONSTRUCTION AND COPYING"
 Public Sub New(ByVal mg As Microgrid)
  Me.New(mg, String.Empty)
 End Sub
 Public Sub New(ByVal mg As Microgrid,
                ByVal name As String)
  ' A Nothing microgrid gives a Nothing site and leaves myMicrogrid as Nothing.
  MyBase.New(mg?.Site, name)
  Me.myMicrogrid = mg
 End Sub

 Public Sub New(ByVal copy As MicrogridNodeEntity,
                Optional ByVal copyUID As Boolean = False)
  Me.New(copy, copy.Microgrid, copyUID)
 End Sub
 Public Sub New(ByVal copy As MicrogridNodeEntity,
                ByVal forMG As Microgrid,
                Optional ByVal copyUID As Boolean = False)
  ' Unlike the plain constructor, forMG is read without a null check, so copying needs a
  ' non-Nothing microgrid or a NullReferenceException is thrown.
  MyBase.New(copy, forMG.Site, copyUID)
  Me.myMicrogrid = forMG
 End Sub
#End Region

#Region "GROUP INSTALLATION AND UNINSTALLATION"
 ''' <summary>
 ''' Each concrete node decides how it joins a microgrid's collections.
 ''' </summary>
 Public MustOverride Overloads Sub Install(ByVal into As Microgrid,
                                           Optional ByVal undos As IUndoPack = Nothing) _
  Implements IMicrogridEntity.Install

 Public MustOverride Function CheckIsOwned(Optional ByVal errLog As Log = Nothing) As Log _
 Implements IMicrogridEntity.CheckIsOwned
#End Region

#Region "PROPERTY MANAGEMENT"

 Public Overrides Sub LoadPropertyEntries(ByVal pe As PropertyEntry,
                                          Optional ByVal sr As SiteRealization = Nothing)
  MyBase.LoadPropertyEntries(pe, sr)

  ' The owning microgrid's ID is listed under "Location"; it is Nothing when the node has no
  ' microgrid.
  pe.AddSubProperty("Microgrid",
                    Me.Microgrid?.StringID,
                    "Location",
                    "")
 End Sub
#End Region

#Region "NODE"
 Public Overridable ReadOnly Property IsTerminal() As Boolean _
 Implements IMicrogridNode.IsTerminal
  Get
   Return False
  End Get
 End Property

 Public Overridable ReadOnly Property IsBlank() As Boolean _
 Implements IMicrogridNode.IsBlank
  Get
   Return False
  End Get
 End Property

 Public Overridable ReadOnly Property TestCanBeConnectedToByPath(
 ByVal other As IMicrogridNode) As Log _
 Implements IMicrogridNode.TestCanBeConnectedToByPath
  Get
   ' The default rejects only a connection to itself; every other node gets EMPTY_LOG, and
   ' subclasses may add stricter rules.
   If other IsNot Me Then Return EMPTY_LOG

   Return GetRejectSelfConnectLog(Me)
  End Get
 End Property

 Public Overridable ReadOnly Property IsPartOfPath() As Boolean _
 Implements IMicrogridEntity.IsPartOfPath
  Get
   ' True when FindFirstPath finds a path for this node within its own microgrid.
   Return Not FindFirstPath(Me.Microgrid, Me, True) Is Nothing
  End Get
 End Property
#End Region

#Region "CLONING AND EQUALITY"
 Public Overrides Function Clone(ByVal forSite As Site,
                                 Optional ByVal copyUID As Boolean = False) As ISiteEntity
  ' Cloning by site alone always throws; callers must use the overload that takes a microgrid.
  Throw New ApplicationError(
   String.Concat("A ",
                 GetType(MicrogridNodeEntity).Name,
                 " cannot be cloned without a microgrid."))
 End Function
 Public MustOverride Overloads Function Clone(ByVal forMG As Microgrid,
                                              Optional ByVal copyUID As Boolean = False) As IMicrogridEntity _
 Implements IMicrogridEntity.Clone
#End Region

#Region "SERIALIZATION"
 Public Overrides Function Serialize(ByVal typeTag As Object,
                                     ByVal into As IOutputArchiveNode,
                                     ByVal forAppVersion As Version,
                                     Optional ByVal errLog As Log = Nothing) _
 As Log
  ' The log returned by the base is carried forward, so the base's errors are returned together
  ' with any from this level.
  errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

  ' Runs after the base has written its fields; an empty GUID is written when there is no
  ' microgrid.
  Call into.AddGuid(MG_ID_TAG, If(Me.myMicrogrid Is Nothing, Guid.Empty, Me.myMicrogrid.GUID))

  Return errLog
 End Function
#End Region

End Class
