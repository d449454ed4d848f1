Imports System.Collections.Generic
Imports System.Drawing
Imports System.ComponentModel
Imports Common
Imports Common.Identified
Imports Common.Entities
Imports Common.Exceptions
Imports Common.Events
Imports Common.Undoing
Imports Common.Util
Imports Common.Tuples
Imports Common.Collections
Imports Common.Logging
Imports Common.ManagedUnits
Imports DRANONO
''' <summary>
''' Types of microgrid constraints and metrics (i.e., ModelConstraints) should inherit from this class instead of ModelConstraint.
''' </summary>
<Util.TypeName("microgrid metric")>
Public MustInherit Class MicrogridConstraint
	Inherits ModelConstraint
	Implements IMicrogridEntity
	Implements IMDTConstraint

#Region "Standard Methods and Properties"

	''' <summary>
	''' Each concrete metric must supply its own clone for a target microgrid.
	''' </summary>
	Public MustOverride Overloads Function Clone(forMG As Microgrid, Optional copyUID As Boolean = False) As IMicrogridEntity _
			Implements IMicrogridEntity.Clone

	''' <summary>
	''' Gets the name of the type of this constraint.
	''' </summary>
	Public Overrides ReadOnly Property TypeName As String
		Get
			Return GetTypeName(Of MicrogridConstraint)(Me, "Name")
		End Get
	End Property

#Region "Property Entries (requires Profiles)"

	''' <summary>
	''' Loads properties into the property entry.
	''' </summary>
	''' <param name="upgConfig">The configuration of upgrade decisions for a microgrid that is used to determine feasibility.</param>
	''' <param name="pe">The property entry to add property entries to.</param>
	''' <param name="category">The default categories to which the properties are added.</param>
	''' <remarks>
	''' Add property entries, generally using the "UI" category, and always using the preferred
	''' format as the display format.
	''' </remarks>
	Public Overridable Overloads Sub LoadPropertyEntries(upgConfig As ResponseSet, pe As PropertyEntry, Optional category As String = "", Optional inHTML As Boolean = True,
																													Optional feasColor As System.Drawing.KnownColor = Drawing.KnownColor.LightGreen, Optional infeasColor As Drawing.KnownColor = Drawing.KnownColor.MistyRose) _
																													Implements IMDTConstraint.LoadPropertyEntries
		Dim feas As System.Drawing.Color = System.Drawing.Color.FromKnownColor(feasColor)
		Dim infeas As System.Drawing.Color = System.Drawing.Color.FromKnownColor(infeasColor)

		' The value comes from the given upgrade configuration's response. The same constraint
		' can therefore show different values and colors for different configurations.
		Dim res As Response = upgConfig.Response(Me)
		Dim resVal As Double = res.SingularValue

		' The background is the feasible color only when IsFullyFeasible holds for this
		' response. Otherwise it is the infeasible color, which defaults to MistyRose.
		Dim style As New PropertyStyle("",
			Me.PreferredFormat,
			If(Me.IsFullyFeasible(res), feas, infeas),
			Me.Units)

		' The description is the raw value, one line break and then the summary. The inHTML
		' flag decides whether that break is HTML or plain text.
		Dim desc As String = String.Concat(resVal.ToString, HTML.Newline(inHTML, 1), Me.Summary(inHTML))
		' The tooltip names the owner of the configuration, which is not necessarily this
		' constraint's microgrid.
		Dim tt As String = String.Concat("Owner: ", FirstCharUpper(upgConfig.Owner.GetTypeAndIDString))

		pe.AddSubProperty(Me.StringID, resVal, category, , style, desc, tt)
	End Sub

	''' <summary>
	''' Loads properties into the property entry.
	''' </summary>
	''' <param name="pe">The property entry to add property entries to.</param>
	''' <param name="sr">The site realization that can be used to look up other property values.</param>
	''' <remarks>
	''' Add property entries, generally using the "UI" category, and always using the preferred
	''' format as the display format.
	''' </remarks>
	Public Overridable Overloads Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) _
			Implements ISitePropertyProvider.LoadPropertyEntries
		' When there is no microgrid, CStr of Nothing passes Nothing as the value.
		pe.AddSubProperty("Microgrid", Microgrid?.StringID, "Location", String.Empty)
	End Sub
#End Region

#End Region

#Region "Additional Properties"


	''' <summary>
	''' Gets summary text of the metric, showing its current value and its objective, constraint type, unit, etc.
	''' </summary>
	''' <param name="inHTML"></param>
	''' <returns>A one sentence summary of the metric.</returns>
	''' <remarks>The Summary should not show the value or (most of) the detail of the metric's individual record.
	'''</remarks>
	Public Overridable ReadOnly Property Summary(Optional inHTML As Boolean = True) As String
		Get
			' The base summary ignores inHTML and shows only the limit and objective in the
			' preferred format.
			Dim limitText As String = SingleValueLimit.ToString(PreferredFormat)
			Dim obj As String = SingleValueObjective.ToString(PreferredFormat)
			Return "Limit " & limitText & ", Objective " & obj
		End Get
	End Property

	''' <summary>
	''' Name is used in place of DisplayName to provide a complete description of this object.
	''' </summary>
	''' <returns></returns>
	Public Overridable ReadOnly Property DisplayName As String
		Get
			' Passing False means only a DisplayName attribute on the concrete type itself
			' counts, not one inherited from a base class.
			Dim displayNameAttributes As Object() = Me.GetType.GetCustomAttributes(GetType(DisplayNameAttribute), False)
			' Nothing is returned when the type carries no DisplayName attribute.
			If displayNameAttributes Is Nothing OrElse displayNameAttributes.Length = 0 Then Return Nothing
			Return DirectCast(displayNameAttributes.GetValue(0), DisplayNameAttribute).DisplayName
		End Get
	End Property

	''' <summary>
	''' Gets the mutable microgrid context within which this microgrid metric applies.
	''' </summary>
	''' <value>
	''' The microgrid on which to operate.
	''' </value>
	''' <returns>
	''' The microgrid for which this entity is used in to calculate metric responses.
	''' </returns>
	''' <remarks>
	''' While the Microgrid property can be set using entities that are owned by a microgrid,
	''' because microgrid entities exist only on one site, the Site cannot be modified for
	''' such entities.
	''' </remarks>
	Public Property Microgrid As Microgrid Implements IMicrogridEntity.Microgrid
		Get
			' The microgrid is the inherited Model, so this getter has no storage of its own.
			' A Model of another type makes the DirectCast throw, and a missing Model gives
			' Nothing.
			Return DirectCast(Model, Microgrid)
		End Get
		Set(value As Microgrid)
			' Reassignment is refused because the owning microgrid is the Model fixed at
			' construction. Moving a constraint means cloning it for the other microgrid
			' instead.
			Throw New ApplicationError("Cannot change the microgrid assignment of a constraint.")
		End Set
	End Property

	''' <summary>
	''' Sets the microgrid assignment for the constraint as part of a set of undoable changes.
	''' </summary>
	''' <param name="undos"></param>
	''' <remarks>
	''' Microgrid constraints and their associated records belong directly to a microgrid
	''' and cannot be reassigned to another microgrid.
	''' </remarks>
	Public WriteOnly Property Microgrid(undos As IUndoPack) As Microgrid Implements IMicrogridEntity.Microgrid
		Set(mg As Microgrid)
			' The undoable setter is refused for the same reason, so nothing is ever added to
			' the undo pack.
			Throw New ApplicationError("Cannot change the microgrid assignment of a constraint.")
		End Set
	End Property

	''' <summary>
	''' Gets an indicator of whether the associated microgrid constraint is (should be) part of path descriptions.
	''' </summary>
	''' <value><c>true</c> if the constraint is part of path descriptors (and thus should be hidden from navigators that want to filter them from the list) otherwise <c>false</c>.</value>
	''' <returns>For PathSummaryProvider constraints, <c>true</c> will be returned if the constraint is part of 
	''' the summary as reported through the GUI, and so should not be allowed to add/remove.</returns>
	''' <remarks>For non-PathSummaryProvider constraints this returns <c>false</c>.</remarks>
	Public Overridable ReadOnly Property IsPartOfPath As Boolean Implements IMicrogridEntity.IsPartOfPath
		Get
			Return False
		End Get
	End Property

	''' <summary>
	''' Gets or sets the Site the item is at or assigned to.
	''' </summary>
	''' <value>
	''' The new site for the item.
	''' </value>
	''' <returns>
	''' The current location where the item is at if the location is fixed, if a default location is available, and 
	''' if the milestone has been realized; otherwise the default location or site.
	''' </returns>
	''' <remarks>
	''' The reference to the microgrid can be changed, but the site cannot be changed.
	''' </remarks>
	Public Shadows Property Site As Site Implements ISiteEntity.Site
		Get
			' The site always follows the microgrid, and is Nothing when there is no
			' microgrid.
			Return Microgrid?.Site
		End Get
		Set(value As Site)
			' The site can only change by way of the microgrid, which is itself fixed.
			Throw New ApplicationError("Cannot reset the site on a microgrid constraint.")
		End Set
	End Property

	''' <summary>
	''' Sets the site on which the microgrid entity applies (as part of a set of undoable changes).
	''' </summary>
	''' <param name="undos"></param>
	''' <remarks></remarks>
	Public Shadows WriteOnly Property Site(undos As IUndoPack) As Site Implements ISiteEntity.Site
		Set(s As Site)
			Throw New ApplicationError("Cannot reset the site on a microgrid constraint.")
		End Set
	End Property

	''' <summary>
	''' Adds this microgrid entity to the given microgrid as part of a set of undoable changes.
	''' </summary>
	''' <param name="into">The microgrid the entity is to be added to.</param>
	''' <param name="undos">The UndoPack associated with these changes.</param>
	Public Overloads Sub Install(into As Microgrid, Optional undos As IUndoPack = Nothing) _
	Implements IMicrogridEntity.Install
		' The ID is regenerated against the target's Constraints before the Add, so the name
		' is chosen with the existing constraints in view. Swapping these two steps would add
		' the entity under its old ID.
		StringID = GenerateTempName(StringID, 1, into.Constraints)
		' The undos argument may be Nothing, as the optional parameter allows.
		into.Constraints.Add(Me, undos)
	End Sub

	Public Overloads Sub Install(into As Site, Optional undos As IUndoPack = Nothing) _
	Implements ISiteEntity.Install
		UtilFuncs.InstallMicrogridEntity(Me, into, "Constraint", undos)
	End Sub

	''' <summary>
	''' Clones this site entity for the given site.
	''' </summary>
	''' <param name="forSite"></param>
	''' <param name="copyUID"></param>
	''' <returns></returns>
	Public Overloads Function Clone(forSite As Site, Optional copyUID As Boolean = False) As ISiteEntity _
	Implements ISiteEntity.Clone
		' A site alone cannot identify the owning microgrid, so callers must use the Clone
		' overload that takes a Microgrid.
		Throw New ApplicationError("Microgrid metrics cannot be cloned using only a Site reference.")
	End Function

	Private Enum ERRS
		UNOWNED
	End Enum

	''' <summary>
	''' Entries are keyed by Integer, and the ERRS values serve as the keys. The log manager is
	''' shared by every metric type derived from this class.
	''' </summary>
	Protected Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(MicrogridConstraint), False)

	''' <summary>
	''' The manager this constraint's own checks log through; the operations and powerflow
	''' constraints set it in their constructors.
	''' </summary>
	Protected myLogEntMgr As LogEntryManager(Of Integer) = LOGENTMGR

	''' <summary>
	''' Verifies that this constraint is owned by a microgrid and logs any unowned constraints.
	''' </summary>
	''' <param name="errLog">The log that will record any issues.</param>
	''' <returns>The log describing any entities not owned by a microgrid.</returns>
	Public Overridable Overloads Function CheckIsOwned(Optional errLog As Log = Nothing) As Log Implements IMicrogridEntity.CheckIsOwned
		ValidateLog(errLog)

		' This reads Model directly rather than the Microgrid property, so Model must be set
		' before the check runs. The {0} slot of the warning prototype is filled with the
		' capitalized type-and-ID string.
		If Not Me.Model.Constraints.Contains(Me) Then myLogEntMgr.AddEntryIf(ERRS.UNOWNED, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(Me.GetTypeAndIDString))

		Return errLog
	End Function

#End Region

#Region "Events"

#Region "IMDTEntity"

#Region "Changing Microgrid"

	Public Event ChangingMicrogrid(sender As IMicrogridEntity, e As ModifyingValueEventArgs(Of Microgrid)) _
	Implements IMicrogridEntity.ChangingMicrogrid

	Public Event AfterChangingMicrogrid(sender As IMicrogridEntity, e As ModifyingValueEventArgs(Of Microgrid)) _
	Implements IMicrogridEntity.AfterChangingMicrogrid

	Public Event ChangedMicrogrid(sender As IMicrogridEntity, e As ModifiedValueWithUndoEventArgs(Of Microgrid)) _
			Implements IMicrogridEntity.ChangedMicrogrid

	Public Event ChangeMicrogridCanceled(sender As IMicrogridEntity, e As ModifyValueCanceledEventArgs(Of Microgrid)) _
	Implements IMicrogridEntity.ChangeMicrogridCanceled

#End Region

#Region "Changing Site"

	<Obsolete("This wraps functionality in the ChangingMicrogrid event.")>
	Public Event ChangingSite(sender As ISiteEntity, e As ModifyingValueEventArgs(Of Site)) _
	Implements ISiteEntity.ChangingSite

	<Obsolete("This wraps functionality in the AfterChangingMicrogrid event.")>
	Public Event AfterChangingSite(sender As ISiteEntity, e As ModifyingValueEventArgs(Of Site)) _
	Implements ISiteEntity.AfterChangingSite

	<Obsolete("This wraps functionality in the ChangedMicrogrid event.")>
	Public Event ChangedSite(sender As ISiteEntity, e As ModifiedValueWithUndoEventArgs(Of Site)) _
	Implements ISiteEntity.ChangedSite

	<Obsolete("This wraps functionality in the ChangeMicrogridCanceled event.")>
	Public Event ChangeSiteCanceled(sender As ISiteEntity, e As ModifyValueCanceledEventArgs(Of Site)) _
	Implements ISiteEntity.ChangeSiteCanceled

#End Region

#Region "OnDeleted"

	Public Event OnRemoved(sender As ISiteEntity, e As UndoPackEventArgs) Implements ISiteEntity.OnRemoved

	''' <summary>
	''' Tracks when this microgrid entity is deleted.
	''' </summary>
	''' <param name="undos">
	''' The UndoPack associated with these changes.
	''' </param>
	Protected Overridable Overloads Sub OnDeleted(undos As IUndoPack)
		RaiseEvent OnRemoved(Me, New UndoPackEventArgs(undos))
	End Sub

	''' <summary>
	''' The interface call is routed to the overridable OnDeleted, so subclasses can extend
	''' deletion handling and still raise OnRemoved.
	''' </summary>
	Private Sub ISiteEntity_OnDeleted(undos As IUndoPack) _
	Implements ISiteEntity.OnDeleted
		Me.OnDeleted(undos)
	End Sub

#End Region

#End Region

#End Region

#Region "Microgrid Constraint Prototype Implementation"

	' This is only a suggestion to implementers of new TransformationConstraints
	Public Class Prototype
		Inherits ConstraintPrototype(Of MicrogridConstraint, Microgrid)

		Public Sub New(implType As Type, implName As String, Optional units As String = "", Optional impType As ImprovementType = ImprovementType.Maximize, Optional evalMode As ResponseFunction.EvaluationModeEnum = ResponseFunction.EvaluationModeEnum.Internal)
			MyBase.New(implType, implName, units, impType, evalMode)
		End Sub

	End Class

#Region "Constructors"

	''' <summary>
	''' The shared constructor registers the UNOWNED prototype before any instance can call
	''' CheckIsOwned, so the log manager has a message to use for that key.
	''' </summary>
	Shared Sub New()
		LOGENTMGR.Prototype(ERRS.UNOWNED) = MakePrototype(LogCategories.Warning, "{0} has not been added to the Microgrid.", "This can happen when a metric instance is created but not explicitly added to a microgrid.", New String() {"The type and name of this metric."})
		LOGENTMGR.AssertEntityType(GetType(MicrogridConstraint))
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="MicrogridConstraint"/> class.
	''' </summary>
	Public Sub New(forMG As Microgrid)
		MyBase.New(forMG)

	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="MicrogridConstraint"/> class.
	''' </summary>
	''' <param name="name">The name of the new microgrid constraint.</param>
	Public Sub New(forMG As Microgrid, name As String, Optional units As String = "")
		MyBase.New(forMG, name, units)

	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="MicrogridConstraint"/> class from a prototype.
	''' </summary>
	''' <param name="forProto">The prototype from which the constraint is built.</param>
	Public Sub New(forProto As Prototype, forMG As Microgrid)
		' The prototype's StringID becomes the name of the new constraint, and its response
		' settings are passed through unchanged.
		MyBase.New(forMG, forProto.StringID, forProto.Units, forProto.ImprovementType, forProto.UsePeriodResponses, forProto.UseCumulativeResponses, forProto.UseSingleValueResponse)

	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="MicrogridConstraint"/> class, cloning the given constraint.
	''' </summary>
	''' <param name="copy">The constraint to clone.</param>
	''' <param name="copyUID">Whether or not to creates the copy with a new unique ID (UID), which is the default.</param>
	Public Sub New(copy As MicrogridConstraint, Optional copyUID As Boolean = False)
		' Here copyUID defaults to False, while the overload that takes a target microgrid
		' defaults to True.
		MyBase.New(copy, copyUID)
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="MicrogridConstraint"/> class, cloning the given constraint.
	''' </summary>
	''' <param name="copy">The constraint to clone.</param>
	''' <param name="forMG">The new microgrid for which this constraint will be used.</param>
	''' <param name="copyUID">Whether or not to creates the copy with a new unique ID (UID), which is the default.</param>
	Public Sub New(copy As MicrogridConstraint, forMG As Microgrid, Optional copyUID As Boolean = True)
		' The copy is built for forMG rather than for the source constraint's microgrid.
		MyBase.New(copy, forMG, copyUID)
	End Sub

#End Region

#End Region

End Class
