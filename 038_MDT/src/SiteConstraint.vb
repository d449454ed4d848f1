' SiteConstraint is an abstract constraint tied to one Site, held in mySite, which every
' constructor sets directly. Later site changes go through the undo manager, which raises the four
' site-change events and PropertyChanged. Install renames the constraint against the target site's
' Constraints collection and then adds it there. OnDeleted raises OnRemoved, and
' LoadPropertyEntries renders the constraint's response value, coloured by feasibility, into a
' property grid.
Imports System.Drawing
Imports Common.Events, Common.Undoing, Common.Util, TMO

''' <summary>
''' Represents a SoS LOCAL constraint, appilicable to a contained site
''' </summary>
<TypeName("microgrid metric")>
Public MustInherit Class SiteConstraint
  Inherits SOSConstraint
  Implements ISiteEntity, IMDTConstraint

  Public MustOverride Shadows Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity Implements ISiteEntity.Clone

  ''' <summary>
  ''' GetProperty with Type.EmptyTypes picks the parameterless Site overload, not the indexed one
  ''' taking undos; the undo manager receives this PropertyInfo.
  ''' </summary>
  Private Shared ReadOnly SITE_PROP As Reflection.PropertyInfo = GetType(SiteConstraint).GetProperty("Site", Type.EmptyTypes)

  Public Event ChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.ChangingSite
  Public Event AfterChangingSite As EventHandler(Of ISiteEntity, ModifyingValueEventArgs(Of Site)) Implements ISiteEntity.AfterChangingSite
  Public Event ChangedSite As EventHandler(Of ISiteEntity, ModifiedValueWithUndoEventArgs(Of Site)) Implements ISiteEntity.ChangedSite
  Public Event ChangeSiteCanceled As EventHandler(Of ISiteEntity, ModifyValueCanceledEventArgs(Of Site)) Implements ISiteEntity.ChangeSiteCanceled

  Public Event OnRemoved As ISiteEntity.OnRemovedEventHandler Implements ISiteEntity.OnRemoved

  Protected WithEvents mySite As Site = Nothing

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(Of SiteConstraint)(Me, "Name")
    End Get
  End Property

  Public Overridable Overloads ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
    Get
      ' The inHTML argument is not used here, so plain and HTML callers get the same text.
      Return $"Limit {Me.SingleValueLimit.ToString(Me.PreferredFormat)}, Objective {Me.SingleValueObjective.ToString(Me.PreferredFormat)}"
    End Get
  End Property

  Public Overridable Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
    ' The value is Nothing when no site is assigned, because of the null-conditional access.
    pe.AddSubProperty("Site", Me.Site?.StringID, "Location", "", Nothing, Nothing, Nothing)
  End Sub
  Public Overridable Sub LoadPropertyEntries(upgConfig As ResponseSet, pe As PropertyEntry, Optional category As String = "", Optional inHTML As Boolean = True, Optional feasColor As KnownColor = KnownColor.LightGreen, Optional infeasColor As KnownColor = KnownColor.MistyRose) Implements IMDTConstraint.LoadPropertyEntries
    Dim feas As Color = Color.FromKnownColor(feasColor)
    Dim infeas As Color = Color.FromKnownColor(infeasColor)
    ' The value shown is this constraint's response within the given response set; IsFullyFeasible
    ' on that same response picks the feasible or infeasible colour.
    Dim r As Response = upgConfig.Response(Me)
    Dim val As Double = r.SingularValue
    Dim style As New PropertyStyle("", Me.PreferredFormat, If(Me.IsFullyFeasible(r, True), feas, infeas), Me.Units)
    ' The value comes first, then a newline that depends on inHTML, then the summary, e.g. "12.5",
    ' newline, "Limit …, Objective …".
    Dim descStr As String = val.ToString & HTML.Newline(inHTML, 1) & Me.Summary(inHTML)
    Dim ownerStr As String = "Owner: " & FirstCharUpper(upgConfig.Owner.GetTypeAndIDString)
    pe.AddSubProperty(Me.StringID, val, category, "", style, descStr, ownerStr)
  End Sub

  Public Overridable ReadOnly Property DisplayName As String
    Get
      Return Common.Util.UtilFuncs.GetDisplayName(Me.GetType(), "DisplayName")
    End Get
  End Property

  Public Shadows Property Site As Site Implements ISiteEntity.Site
    Get
      Return Me.mySite
    End Get
    Set(s As Site)
      ' A plain assignment delegates to the undoable overload with a fresh, unlabelled UndoPack.
      Me.Site(New UndoPack("")) = s
    End Set
  End Property
  Public Shadows WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
    Set(ns As Site)
      ' This is a reference comparison, so assigning the current site records no undo step and
      ' raises no events.
      If ns IsNot Me.Site Then
        With Me.UndoManager
          ' The manager gets the old value (mySite), the new value and every change event, plus a
          ' callback for PropertyChanged; with reference equality, a distinct but equal Site still
          ' counts as a change.
          .ExecuteUndoablePropertyChange(Of ISiteEntity, Site)(Me, Me.StringID, "Site", mySite, ns, ChangingSiteEvent, AfterChangingSiteEvent, ChangedSiteEvent, ChangeSiteCanceledEvent, Sub(s As String) MyBase.RaisePropertyChanged(s), SITE_PROP, "Site", Common.Undoing.UtilFuncs.BuildChangeDescription(Of Site)("site", TypeName, Me.Site, ns), undos, ReferenceEqualityComparer(Of Site).INSTANCE, True)
        End With
      End If
    End Set
  End Property

  Public Sub Install(into As Site, Optional undos As IUndoPack = Nothing) Implements ISiteEntity.Install
    ' The StringID is regenerated against into.Constraints before Add, so the name is settled
    ' before the collection holds the constraint; Install does not assign mySite.
    Me.StringID = Common.Identified.UtilFuncs.GenerateTempName(Of SOSConstraint)(Me.StringID, 1, into.Constraints, True, False)
    into.Constraints.Add(Me, undos)
  End Sub

  Public Overridable Sub OnDeleted(undos As IUndoPack) Implements ISiteEntity.OnDeleted
    RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
  End Sub

  Public Sub New(ByVal forSite As Site)
    MyBase.New(forSite)
    mySite = forSite
  End Sub
  Public Sub New(ByVal forSite As Site, ByVal name As String, Optional units As String = "")
    ' This overload fixes Maximize, with period and cumulative responses on and single-value
    ' responses off.
    MyBase.New(forSite, name, units, ImprovementType.Maximize, True, True, False, ResponseFunction.EvaluationModeEnum.Internal)
    mySite = forSite
  End Sub
  Public Sub New(ByVal forProto As Prototype, forSite As Site)
    MyBase.New(forSite, forProto.StringID, forProto.Units, forProto.ImprovementType, forProto.UsePeriodResponses, forProto.UseCumulativeResponses, forProto.UseSingleValueResponse, ResponseFunction.EvaluationModeEnum.Internal)
    mySite = forSite
  End Sub
  ''' <summary>
  ''' The copy stays on the source's site; the overload below moves it to forSite, and by default
  ''' that one copies the UID too.
  ''' </summary>
  Public Sub New(ByVal copy As SiteConstraint, Optional copyUID As Boolean = False)
    MyBase.New(copy, copyUID)
    mySite = copy.Site
  End Sub
  Public Sub New(ByVal copy As SiteConstraint, ByVal forSite As Site, Optional copyUID As Boolean = True)
    MyBase.New(copy, forSite, copyUID)
    mySite = forSite
  End Sub

  Public Class Prototype
    Inherits ConstraintPrototype(Of SiteConstraint, Site)

    ''' <summary>
    ''' Prototypes default to Minimize, whereas the name-based constructor above uses Maximize.
    ''' </summary>
    Public Sub New(implType As Type, implName As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.Minimize, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
      MyBase.New(implType, implName, units, impType, evalMode)
    End Sub

  End Class

End Class
