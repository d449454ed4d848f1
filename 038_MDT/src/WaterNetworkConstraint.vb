' Defines an abstract constraint tied to a water network model, adding the water-entity and
' site-entity contracts on top of ModelConstraint. Its network is read from the base Model and its
' site from that network. Every setter for either one throws, so ownership is fixed at
' construction. Install gives the constraint a new ID from GenerateTempName before adding it to
' the network's constraint list. LoadPropertyEntries turns a response set's value into a colored
' property row. The nested Prototype holds the name, units and response settings that one
' constructor copies into new instances.
Imports System.ComponentModel
Imports Common.Events
Imports Common.Exceptions
Imports Common.Units.Managed
Imports Common.Undoing
Imports DRANONO
Imports Common.Identified
Imports Common
Imports Common.Util

''' <summary>
''' Concrete subclasses must supply Clone for a target network. TypeName and DisplayName are
''' resolved from attributes on the runtime type.
''' </summary>
<TypeNameAttribute("water network metric")> Public MustInherit Class WaterNetworkConstraint
  Inherits ModelConstraint
  Implements IWaterEntity
  Implements IMDTConstraint

  Private Const WN_ID_TAG As String = "WaterNetworkID"

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Of WaterNetworkConstraint)(Me, "Name")
    End Get
  End Property

  ''' <summary>
  ''' This is the only working clone route, because the Site-only overload below always throws. The
  ''' copyUID default here is False.
  ''' </summary>
  Public MustOverride Overloads Function Clone(forWN As WaterNetwork, Optional copyUID As Boolean = False) As IWaterEntity Implements IWaterEntity.Clone

#Region "Events"


#Region "Changing WaterNetwork Event"

  Public Event ChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangingWaterNetwork

  Public Event AfterChangingWaterNetwork As EventHandler(Of IWaterEntity, ModifyingValueEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.AfterChangingWaterNetwork

  Public Event ChangedWaterNetwork As EventHandler(Of IWaterEntity, ModifiedValueWithUndoEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangedWaterNetwork

  Public Event ChangeWaterNetworkCanceled As EventHandler(Of IWaterEntity, ModifyValueCanceledEventArgs(Of WaterNetwork)) _
    Implements IWaterEntity.ChangeWaterNetworkCanceled

#End Region

#Region "Site Event"

  Public Event ChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
    Implements ISiteEntity.ChangingSite

  Public Event AfterChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) _
    Implements ISiteEntity.AfterChangingSite

  Public Event ChangedSite As EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) _
    Implements ISiteEntity.ChangedSite

  Public Event ChangeSiteCanceled As EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) _
    Implements ISiteEntity.ChangeSiteCanceled

#End Region

#End Region

#Region "DataProperties"

  ''' <summary>
  ''' Shadows hides the base member of the same name. DirectCast throws if Model holds some other
  ''' kind of model, while a Nothing Model simply yields Nothing.
  ''' </summary>
  Public Shadows Property WaterNetwork As WaterNetwork Implements IWaterEntity.WaterNetwork
    Get
      Return DirectCast(Me.Model, WaterNetwork)
    End Get
    Set(value As WaterNetwork)
      ' Both this setter and the undo-aware overload throw, so a constraint's network can only be
      ' chosen through a constructor.
      Throw New ApplicationError("Cannot change the water network assignment of a constraint.")
    End Set
  End Property

  Public Shadows WriteOnly Property WaterNetwork(undos As IUndoPack) As WaterNetwork Implements IWaterEntity.WaterNetwork
    Set(wn As WaterNetwork)
      Throw New ApplicationError("Cannot change the water network assignment of a constraint.")
    End Set
  End Property

  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
  End Sub

  Public Overridable Sub ConvertAllUnits(fromSys As Common.Units.Managed.System, toSys As Common.Units.Managed.System, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.ConvertAllUnits
    'nothing much to convert
  End Sub

  Public Overridable ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
    Get
      ' Both values use PreferredFormat. This base version ignores inHTML, so the text is the same
      ' for plain and HTML output unless a subclass overrides it.
      Return "Limit " & Me.SingleValueLimit.ToString(Me.PreferredFormat) & ", Objective " & Me.SingleValueObjective.ToString(Me.PreferredFormat)
    End Get
  End Property

  Public Overridable ReadOnly Property DisplayName As String
    Get
      ' Passing False means only attributes declared directly on the concrete type count, not
      ' inherited ones. A subclass marked DisplayName("X") returns "X", and an unmarked one
      ' returns Nothing.
      Dim attrs As Object() = Me.GetType().GetCustomAttributes(GetType(System.ComponentModel.DisplayNameAttribute), False)
      If attrs Is Nothing OrElse attrs.Length = 0 Then Return Nothing
      Return DirectCast(attrs.GetValue(0), System.ComponentModel.DisplayNameAttribute).DisplayName
    End Get
  End Property

  Public Shadows Property Site As Site Implements ISiteEntity.Site
    Get
      ' The null-conditional returns Nothing instead of throwing when there is no network.
      Return Me.WaterNetwork?.[Site]
    End Get
    Set(value As Site)
      Throw New ApplicationError("Cannot reset the site on a water network constraint.")
    End Set
  End Property

  Public Shadows WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(s As Site)
      Throw New ApplicationError("Cannot reset the site on a water network constraint.")
    End Set
  End Property

  Public Sub Install(into As WaterNetwork, Optional undos As IUndoPack = Nothing) Implements IWaterEntity.Install
    ' The ID must be replaced before the Add, so the entry goes into the list under the name
    ' GenerateTempName produced from the current StringID and the target's constraints.
    Me.StringID = GenerateTempName(Of ModelConstraint)(Me.StringID, 1, into.Constraints, True)
    ' When undos is given, the add is recorded in that pack.
    into.Constraints.Add(Me, undos)
  End Sub

  Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
    ' Installing on a site is handed to the shared helper, labelled "Constraint".
    UtilFuncs.InstallWaterNetEntity(Me, into, "Constraint", undos)
  End Sub

  Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
    ' Deletion is reported only through OnRemoved. Handlers receive the same undo pack wrapped in
    ' UndoPackEventArgs.
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

  Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

  'used to get all attributes in the class
  Public ReadOnly Property ControlAttributes As IEnumerable(Of WaterControlAttribute) Implements IWaterEntity.ControlAttributes
    Get
      ' A new empty array is returned on each call, so this constraint exposes no control
      ' attributes.
      Return New WaterControlAttribute() {}
    End Get
  End Property

  Public Overridable ReadOnly Property WNTRTypeName As String Implements IWaterEntity.WNTRTypeName
    Get
      Return "Constraint"
    End Get
  End Property

  Public Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone
    ' A Site alone is not enough to copy the constraint, so use the WaterNetwork overload.
    Throw New ApplicationError("Water network metrics cannot be cloned using only a Site reference")
  End Function

  'added to load into property tables
#Disable Warning BC42301 ' XML comment block is not well-formed.
  ''' <summary>
  ''' Loads property entries that need to be added to property tables.
  ''' </summary>
  ''' <param name="upgConfig"></param>
  ''' <param name="pe"></param>
  ''' <remarks></remarks>
#Enable Warning BC42301 ' XML comment block is not well-formed.
  Public Overridable Sub LoadPropertyEntries(upgConfig As ResponseSet,
                                             pe As PropertyEntry, Optional category As String = "",
                                             Optional inHTML As Boolean = True,
                                             Optional feasColor As System.Drawing.KnownColor = System.Drawing.KnownColor.LightGreen,
                                             Optional infeasColor As System.Drawing.KnownColor = System.Drawing.KnownColor.MistyRose) Implements IMDTConstraint.LoadPropertyEntries

    ' The feasColor default is LightGreen and the infeasColor default is MistyRose. Exactly one of
    ' the two colors ends up in the row style.
    Dim pcolor As System.Drawing.Color = System.Drawing.Color.FromKnownColor(feasColor)
    Dim npcolor As System.Drawing.Color = System.Drawing.Color.FromKnownColor(infeasColor)
    ' The response is looked up for this constraint and used without a null check, so upgConfig
    ' must hold one.
    Dim r As Response = upgConfig.Response(Me)
    Dim v As Double = r.SingularValue

    ' IsFullyFeasible(r, True) picks the color. A feasible response gets pcolor and anything else
    ' gets npcolor.
    Dim psr As New PropertyStyle("", PreferredFormat, If(Me.IsFullyFeasible(r, True), pcolor, npcolor), Units)
    ' The tooltip text is the raw value, then a line break (HTML or plain, depending on inHTML),
    ' then Summary. For example, 3.5 followed by "Limit ..., Objective ...".
    Dim sum As String = v.ToString & HTML.Newline(inHTML) &
        Me.Summary(inHTML)
    Dim info As String = "Owner: " & FirstCharUpper(upgConfig.Owner.GetTypeAndIDString())
    ' The row is keyed by StringID, so the value shown is v under this constraint's current ID.
    pe.AddSubProperty(Me.StringID, v, category, "", psr, sum, info)
  End Sub
  Public Sub New(forWN As WaterNetwork)
    MyBase.New(forWN)
  End Sub

  Public Sub New(forWN As WaterNetwork, name As String, Optional units As String = "")
    ' Named constraints take the base class's default improvement type (ImprovementType has no
    ' None member).
    MyBase.New(forWN, name, units)
  End Sub

  Public Sub New(forProto As Prototype, forWN As WaterNetwork)
    ' The prototype's name, units, improvement type and three response flags are passed straight
    ' to the base constructor.
    MyBase.New(forWN, forProto.StringID, forProto.Units, forProto.ImprovementType, forProto.UsePeriodResponses,
               forProto.UseCumulativeResponses, forProto.UseSingleValueResponse)
  End Sub

  'copy constructors
  Public Sub New(copy As WaterNetworkConstraint, Optional copyUID As Boolean = False)
    ' A plain copy does not keep the UID by default.
    MyBase.New(copy, copyUID)
  End Sub

  Public Sub New(copy As WaterNetworkConstraint, forWN As WaterNetwork, Optional copyUID As Boolean = True)
    ' When the copy is attached to a given network, the UID is kept by default.
    MyBase.New(copy, forWN, copyUID)
  End Sub
#End Region


#Region "Nested Classes"
  ''' <summary>
  ''' Pairs a concrete constraint type with its name and defaults for use by the generic
  ''' ConstraintPrototype base.
  ''' </summary>
  Public Class Prototype
    Inherits DRANONO.ConstraintPrototype(Of WaterNetworkConstraint, WaterNetwork)

    ''' <summary>
    ''' Unless overridden, a prototype minimizes and uses the Internal evaluation mode.
    ''' </summary>
    Public Sub New(implType As Type, implName As String, Optional units As String = "",
                   Optional impType As ImprovementType = ImprovementType.Minimize,
                   Optional evalMode As EvaluationModeEnum = EvaluationModeEnum.Internal)
      MyBase.New(implType, implName, units, impType, evalMode)
    End Sub

  End Class


#End Region

End Class
