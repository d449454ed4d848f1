' Shows a WaterStorageTank as a node on the water diagram and keeps the node and the tank in step.
' Location changes flow from the tank to the node, and label edits flow from the node back to the
' tank's StringID. A change to the tank's Specifications refreshes the node text. Optional
' statistics control which result indicators appear. Editing, deleting and parameter studies all
' work on the tank and its owning network. The route table accepts links to pumps, reservoirs and
' other tanks, and rejects electrical node types.
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Northwoods.Go
Imports Common.Logging
Imports Common.Units
Imports Common.Util

Imports System.ComponentModel
Imports System.Drawing

Public Class WaterTankDiagramNode
	Inherits MDTWaterNode

#Region "Fields"

	''' <summary>
	''' WithEvents lets the location and property-change handlers receive this tank's events once
	''' the constructor assigns it.
	''' </summary>
	Private WithEvents myWT As WaterStorageTank

    ''' <summary>
    ''' Holds the spec passed to the constructor, which may be Nothing. GetSpecification returns it.
    ''' </summary>
    Private WithEvents mySpec As WaterStorageTankSpec
#End Region

#Region "Properties"

	'Don't update GUI with state setting
	Public Property [Statistics] As WaterTankStatistics

    Public ReadOnly Property WaterTank() As WaterStorageTank
		Get
			Return Me.myWT
		End Get
	End Property

    Public Overrides ReadOnly Property IsWaterNode As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Methods"

	Public Overrides Function GetSpecification() As Specification
        Return Me.mySpec
	End Function

    Public Overrides Function GetDisplayProperties(Optional ByVal sr As SiteRealization = Nothing) As PropertyEntry
        Dim baseEntry As New PropertyEntry("", Nothing, "", "", Nothing)
        Me.myWT.LoadPropertyEntries(baseEntry, sr)
        Return baseEntry
	End Function

    ''' <summary>
    ''' Without statistics, a read-only node gets only a StatlessIndicator. With statistics, an
    ''' UnreliableIndicator comes first when reliability failures exist, then a WaterTankIndicator.
    ''' Each one takes the next indicator location, so this order sets where they appear.
    ''' </summary>
    Public Overrides Sub CreateResultIndicators(ByVal forSol As SiteUpgradeConfiguration)
        MyBase.CreateResultIndicators(forSol)
        If Me.Statistics Is Nothing Then
            If Me.IsReadOnly Then Me.AddIndicator(New StatlessIndicator(Me.ComputeNextIndicatorLocation()))
        Else
            If Me.Statistics.HasReliabilityFailures Then
                Me.AddIndicator(New UnreliableIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation()))
            End If
            Me.AddIndicator(New WaterTankIndicator(Me.Statistics, Me.ComputeNextIndicatorLocation()))
        End If
    End Sub

    Public Overrides Function GetImageString() As String
        Return "WaterTank"
    End Function

    ''' <summary>
    ''' The base text comes from ExtractTooltipText. An elevation line is then added with the format
    ''' "0.## ", which keeps a trailing space before the unit: 123.456 becomes "123.46 " and 100
    ''' becomes "100 ".
    ''' </summary>
    Public Overrides Function GetTooltipText(ByVal dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Common.Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
        Dim baseTT As String = Me.ExtractTooltipText(Me.myWT, dgPt, realSite, unitSys, inHtml)
        If Me.myWT Is Nothing Then Return String.Empty
        Dim unitText As String = Me.myWT.ElevationUnits.ToUnitString(inHtml)

        baseTT &= HTML.Newline(inHtml) & HTML.Bold("Elevation: ", inHtml) & _
                    Me.myWT.Elevation.ToString("0.## ") & unitText
        Return baseTT
    End Function

    Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
        ' Both the tank and its network must exist. The tank is then removed from the network's
        ' Tanks with the undo pack.
        If Me.myWT IsNot Nothing AndAlso Me.myWT.WaterNetwork IsNot Nothing Then Me.myWT.WaterNetwork.Tanks.Remove(Me.myWT, undos)
	End Sub

    ''' <summary>
    ''' A tank that is not yet in a network gets an information message instead of an editor, and
    ''' Nothing is returned. Otherwise the form lists the network's tanks with this one preselected.
    ''' </summary>
    Public Overrides Function GetEditor(ByVal sfUtils As SubformUtilities) As System.Windows.Forms.Form
        If Me.myWT Is Nothing Then Return Nothing
        Dim fm As WaterNetwork
        If Me.myWT.WaterNetwork Is Nothing Then
            Dim msg As New Log(LogCategories.Information, "Cannot edit a water tank until it has been built into a water network.")
            MDTGoNode.MMEditFailed.Show(msg)
            Return Nothing
        Else
            fm = Me.myWT.WaterNetwork
        End If

        Dim dlg As New frmWaterTanks(fm, Nothing, sfUtils) With {.InitialSelection = Me.myWT, .ShowToolBar = True}
        dlg.MinimumSize = New Size(800, 400)
        dlg.Text = "Edit Water Tanks of " & fm.StringID
        Return dlg
	End Function

    ''' <summary>
    ''' Hands the tank and this node's EntityType to the shared entity helper, which builds the
    ''' selection form.
    ''' </summary>
    Protected Overrides Function GetParameterStudySelectionControl(ByVal sfUtils As SubformUtilities, ByVal type As PARAM_STUDY_TYPE) As System.Windows.Forms.Form
        If Me.myWT Is Nothing Then Return Nothing
        Return Me.GetParameterStudySelectionControlForEntity(Me.myWT, Me.EntityType, sfUtils, type)
    End Function

#Region "Route Table"

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterPumpDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WaterReservoirDiagramNode) As Log
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' A tank may link to another tank but not to itself.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As WaterTankDiagramNode) As Log
        If other Is Me Then Return GetRejectSelfConnectLog(Me)
        Return EMPTY_LOG
    End Function

    ''' <summary>
    ''' Errors from the complex-option check are returned at once. A clean result defers to the base
    ''' rule.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As MDTGoNode) As Log
        Dim test As Log = TestConnectionForComplexOptions(Me, other)
        If test.HasErrors Then Return test
        Return MyBase.CanBeConnectedTo(other)
    End Function

    ''' <summary>
    ''' This overload and the ones after it reject each electrical node type through the same
    ''' helper.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(ByVal other As BusDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NodeDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As BatteryDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As DieselGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As InverterDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As LoadSectionDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As NaturalGasGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SolarGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As SwitchDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As TransformerDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As UPSDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As WindGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

    Public Overrides Function CanBeConnectedTo(ByVal other As HydroGeneratorDiagramNode) As Log
        Return GetRejectUnconnectableTypes(other, Me)
    End Function

#End Region


    ''' <summary>
    ''' Any water drop rep may be dropped on a tank node.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterPumpDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return AllowAllPair()
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterValveDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return AllowAllPair()
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterTankDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)

        Return AllowAllPair()
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterReservoirDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return AllowAllPair()
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal droppable As WaterJunctionDropRep, ByVal evt As System.Windows.Forms.DragEventArgs) As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Return AllowAllPair()
    End Function

    Public Overrides ReadOnly Property IsDropEnabled() As Pair(Of System.Windows.Forms.DragDropEffects, Log)
        Get
            Return AllowAllPair()
        End Get
    End Property

    ''' <summary>
    ''' Renaming the node renames the tank, so the entity's StringID follows the label text.
    ''' </summary>
    Protected Overrides Sub OnLabelChanged(ByVal oldLabel As String)
        Me.myWT.StringID = Me.Label.Text
    End Sub

    Public Overrides Function LoadDisconnectableMenuEntries(ByVal into As Northwoods.Go.GoContextMenu) As Integer
		Return 0
	End Function

#End Region

#Region "Event Handlers"

    Private Sub myWT_ChangedLocation(ByVal sender As ILocated, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of System.Drawing.PointF)) Handles myWT.ChangedLocation
		If args.NewValue <> Me.Location Then
			Me.Location = args.NewValue
		End If
	End Sub

    ''' <summary>
    ''' Because And evaluates both operands, the property name is compared even when the node is not
    ''' in a document. ResetText is called only when both conditions hold.
    ''' </summary>
    Private Sub myWT_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myWT.PropertyChanged
        If Me.IsInDocument And e.PropertyName = NameOf(WaterStorageTank.Specifications) Then Me.ResetText()
	End Sub

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The tank, spec and statistics are stored before Initialize runs, so members that Initialize
    ''' may reach see them. Assigning myWT also connects both of its event handlers.
    ''' </summary>
    Public Sub New(ByVal forWT As WaterStorageTank, ByVal onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional ByVal spec As WaterStorageTankSpec = Nothing, Optional ByVal stats As WaterTankStatistics = Nothing)
        MyBase.New(forWT, onView, [readOnly])
        Me.myWT = forWT
        Me.mySpec = spec
        Me.Statistics = stats
		Me.Initialize()
    End Sub

#End Region

End Class
