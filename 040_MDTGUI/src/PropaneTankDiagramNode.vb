' Shows one PropaneTank as a node on the electric diagram. It keeps the tank and at most one
' displayed spec in WithEvents fields, so their change events update the node. The label is the
' tank's text plus the spec capacity in gallons when a spec is set, and the spec is refreshed from
' the tank's Specifications only when exactly one exists. Connections are allowed only to propane
' generator nodes that do not already list this tank. Every dropped item type is refused; a copy
' drag of another propane tank is first sent to RejectReplaceWithSame.
Option Explicit On
Option Infer Off
Option Strict On


Imports System.Windows.Forms
Imports System.ComponentModel

Imports Common
Imports Common.Logging
Imports Common.Util
Imports Common.Undoing
Imports Common.Units.Managed
Imports Common.Events
Imports Common.Databinding

Public Class PropaneTankDiagramNode
	Inherits MDTElectricNode

#Region "Fields"
	''' <summary>
	''' WithEvents ties the PropertyChanged and ChangedLocation handlers below to whichever tank is
	''' stored here, and assigning Nothing unhooks them.
	''' </summary>
	Private WithEvents myPTank As PropaneTank
	''' <summary>
	''' May be Nothing, and then GetLabelText leaves out the capacity. Reassigning it in the
	''' Specifications handler moves the PropertyChanged hookup to the new spec.
	''' </summary>
	Private WithEvents mySpec As PropaneTankSpec
#End Region 'Fields

#Region "Properties"
	Public Property Statistics() As PropaneTankStatistics
	Public ReadOnly Property PropaneTank() As PropaneTank
		Get
			Return Me.myPTank
		End Get
	End Property

	Public ReadOnly Property Specification() As PropaneTankSpec
		Get
			Return Me.mySpec
		End Get
	End Property
#End Region 'Properties

#Region "Methods"
	Public Overrides Function GetSpecification() As Specification
		Return Me.mySpec
	End Function

	Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
		' Starts from an empty root entry, which the tank fills with its own entries for the given
		' realization.
		Dim atts As New PropertyEntry(String.Empty, Nothing, String.Empty, String.Empty, Nothing, Nothing, Nothing)
		Me.myPTank.LoadPropertyEntries(atts, sr)
		Return atts
	End Function

	Public Overrides Function GetLabelText() As String
		' Example: a tank whose text is "T1" with a spec of capacity 500 gives "T1", a new line,
		' then "(500 Gal)"; without a spec the label is just "T1".
		Return Me.myPTank.ToString() & If(Me.mySpec Is Nothing, String.Empty, ControlChars.NewLine & "(" & CStr(Me.mySpec.Capacity) & " Gal)")
	End Function

	Public Overrides Function GetImageString() As String
		Return "PropaneTank"
	End Function

	Public Overrides Function CanBeConnectedTo(ByVal other As MDTGoNode) As Common.Logging.Log
		' Any node other than a propane generator node is refused outright with an error log.
		If TypeOf other Is PropaneGeneratorDiagramNode Then
			' For a generator, TestForDieselFuelLineConnection runs first, and the base check is
			' reached only if that log holds no errors.
			Dim pd As Log = Me.TestForDieselFuelLineConnection(other)
			If pd.HasErrors Then
				Return pd
			Else
				Return MyBase.CanBeConnectedTo(other)
			End If
		Else
			Return MDT.UtilFuncs.MakeErrorLog("Propane tanks can only be connected to propane generators.")
		End If
	End Function

	''' <summary>
	''' Allowed (empty log) only while the generator's Tanks, keyed by GUID, does not yet hold this
	''' tank, so a second link gives an error naming both entities.
	''' </summary>
	Public Overrides Function CanBeConnectedTo(ByVal other As PropaneGeneratorDiagramNode) As Common.Logging.Log
		If Not other.PropaneGenerator.Tanks.ContainsKey(Me.myPTank.GUID) Then
			Return MDTGoNode.EMPTY_LOG
		Else
			Return MDT.UtilFuncs.MakeErrorLog(Util.UtilFuncs.FirstCharUpper(Me.myPTank.GetTypeAndIDString()) & " is already connected to " & other.PropaneGenerator.GetTypeAndIDString() & ".")
		End If
	End Function

	Public Overrides Function GetTooltipText(ByVal dgPt As System.Drawing.PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
		Return Me.ExtractTooltipText(Me.myPTank, dgPt, realSite, unitSys, inHtml)
	End Function

	Public Overrides Sub DeleteEntity(ByVal undos As Undoing.IUndoPack)
		' A node without a tank does nothing. Otherwise the tank leaves the microgrid's
		' PropaneTanks, with the undo pack passed along.
		If Me.myPTank IsNot Nothing Then Me.myPTank.Microgrid.PropaneTanks.Remove(Me.myPTank, undos)
	End Sub

	Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As Form
		If Me.myPTank Is Nothing Then
			Return Nothing
		Else
            ' The editor opens on the tank's whole microgrid, with this tank preselected and the
            ' toolbar shown.
            Return New frmPropaneTanks(Me.myPTank.Microgrid, Nothing, sfUtils) With {.InitialSelection = Me.myPTank, .ShowToolBar = True}
		End If
	End Function

	Protected Overrides Function GetParameterStudySelectionControl(ByVal sfUtils As SubformUtilities, ByVal type As MDTGoNode.PARAM_STUDY_TYPE) As Form
		If Me.myPTank Is Nothing Then
			Return Nothing
		Else
			Return GetParameterStudySelectionControlForEntity(Me.myPTank, "Propane Tank", sfUtils, type)
		End If
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As PropaneGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		' A generator dropped here is always refused, because no bus can be found for it; the
		' message names both entity types, the first with its first letter raised.
		Return UtilFuncs.MakeNonePair(Util.UtilFuncs.FirstCharUpper(droppable.AorAnEntityType) & " cannot be dropped on " & Me.AorAnEntityType & " because the bus assignment for the generator cannot be determined.")
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As BusDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As SwitchDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As TransformerDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As SolarGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As WindGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As HydroGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As NaturalGasGeneratorDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As NodeDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As PropaneTankDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
		' Only a copy drag of another tank gets the replace-with-same check; any other drag action
		' is refused like every other item type.
		If IsCopyAction(evt) Then
			Return Me.RejectReplaceWithSame(evt)
		Else
			Return GetRejectAllMethods()
		End If
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As InverterDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Common.Logging.Log)
		Return GetRejectAllMethods()
	End Function

	Public Overrides Function IsDropEffectAllowed(ByVal droppable As UPSDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of DragDropEffects, Log)
		Return GetRejectAllMethods()
	End Function

	''' <summary>
	''' No disconnect entries are added to the context menu, and the count of 0 reports that.
	''' </summary>
	Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
		Return 0
	End Function

	Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
		' Pushes the edited label text into the tank's StringID; the old label is not used.
		Me.myPTank.StringID = Me.Label.Text
		Return
	End Sub

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		MyBase.Dispose(disposing)
		' Clearing the WithEvents fields after the base dispose detaches the tank and spec
		' handlers.
		Me.myPTank = Nothing
		Me.mySpec = Nothing
	End Sub

	''' <summary>
	''' Shared so every rejecting overload returns the same message.
	''' </summary>
	Protected Shared Function GetRejectAllMethods() As Pair(Of DragDropEffects, Log)
		Return UtilFuncs.MakeNonePair("Nothing can be dropped onto a propane tank.")
	End Function

	Private Sub myDTank_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles myPTank.PropertyChanged
		' Reacts only while the node is in a document, and only to a change of the Specifications
		' property.
		If Me.IsInDocument AndAlso e.PropertyName = NameOf(PropaneTank.Specifications) Then
			Dim specs As IKeyedCollectionWithUndo(Of System.Guid, PropaneTankSpec) = Me.myPTank.Specifications
			' Exactly one spec becomes the displayed spec; zero or several clear it. For example,
			' adding a second spec makes the label lose its capacity line once the text is reset.
			Me.mySpec = If(specs.Count = 1, specs(0), Nothing)
			Me.ResetText()
		End If
	End Sub

	Private Sub mySpec_PropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs) Handles mySpec.PropertyChanged
		' Any property change on the current spec, such as its capacity, resets the label text.
		Me.ResetText()
	End Sub

	Private Sub myDTank_ChangedLocation(ByVal sender As ILocated, ByVal args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myPTank.ChangedLocation
		' The node moves only when the tank's new location really differs, so an equal value sets
		' nothing.
		If args.NewValue <> Me.Location Then Me.Location = args.NewValue
	End Sub
#End Region 'Methods

#Region "Constructor(s)"
	''' <summary>
	''' myPTank is set only after the base constructor returns, and Initialize is called only after
	''' the tank, spec and statistics are all stored.
	''' </summary>
	Public Sub New(ByVal forTank As PropaneTank, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional spec As PropaneTankSpec = Nothing, Optional stats As PropaneTankStatistics = Nothing)
		MyBase.New(forTank, onView, [readOnly])
		Me.myPTank = forTank
		Me.mySpec = spec
		Me.Statistics = stats
		Me.Initialize()
	End Sub
#End Region 'Constructors
End Class 'PropaneTankDiagramNode
