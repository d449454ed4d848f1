' Shows a ThermalLoad as a node on the microgrid diagram and lets the user place new thermal loads
' by dragging. ThermalLoadDiagramNode provides the node's label, image, tooltip, property entries,
' editor form and result indicators, and decides what may connect to it and what may be dropped on
' it. Connection checks first limit the other end to diesel, propane or natural gas generator
' nodes, then apply the thermal line test and the base rules. The typed overloads then allow only
' a generator with no thermal load, unless the shared IsRelinkingGenerator flag turns that check
' off. ThermalLoadDropRep creates a new load when dropped on empty space, and passes drops onto an
' existing item to that item's handlers.
Imports MDT.GUI.UtilFuncs
Imports MDT
Imports Common
Imports Common.Events
Imports Common.Extensions
Imports Common.Logging
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Public Class ThermalLoadDiagramNode
    Inherits MDTElectricNode


    ''' <summary>
    ''' When True, the generator-specific CanBeConnectedTo overloads return EMPTY_LOG without
    ''' checking the generator's current load. Because the flag is Shared, it switches the check off
    ''' for every node until it is set back to False.
    ''' </summary>
    Public Shared Property IsRelinkingGenerator As Boolean = False

    Public Sub New(forTLoad As ThermalLoad, onView As MDTGoView, Optional ByVal [readOnly] As Boolean = False, Optional ByVal stats As ThermalLoadStatistics = Nothing)


        ' Initialize runs only after myThermLoad and Statistics are set, so anything it reads from
        ' them sees the values passed in.
        MyBase.New(forTLoad, onView, [readOnly])
        myThermLoad = forTLoad

        Me.Statistics = stats

        Initialize()

    End Sub

    ''' <summary>
    ''' Declared WithEvents so that myThermLoad_ChangedLocation receives the load's ChangedLocation
    ''' events. Setting it to Nothing in Dispose also detaches that handler.
    ''' </summary>
    Private WithEvents myThermLoad As ThermalLoad

    ''' <summary>
    ''' May be Nothing; CreateResultIndicators picks which indicator to add based on whether it is
    ''' set.
    ''' </summary>
    Public Property Statistics As ThermalLoadStatistics

    Public ReadOnly Property ThermalLoad As ThermalLoad
        Get
            Return myThermLoad
        End Get
    End Property

#Region "Diagrammable Overrides"

    Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        ' An empty root entry that LoadPropertyEntries fills from the load, using the site
        ' realization when one is given.
        Dim toRet As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        myThermLoad.LoadPropertyEntries(toRet, sr)
        Return toRet
    End Function

    Public Overrides Function GetLabelText() As String
        Return myThermLoad.ToString
    End Function

    Public Overrides Function GetImageString() As String
        Return "ThermalLoad"
    End Function

    ''' <summary>
    ''' Anything other than the three fossil generator node types is refused at once. For a
    ''' generator, a failing thermal line test is returned alone. Otherwise its log is merged with
    ''' the base class result, so messages from both checks are reported.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As MDTGoNode) As Log
        If Not TypeOf other Is DieselGeneratorDiagramNode AndAlso
            Not TypeOf other Is PropaneGeneratorDiagramNode AndAlso
                Not TypeOf other Is NaturalGasGeneratorDiagramNode Then
            Return MakeErrorLog("Thermal loads can only be connected to fossil generators.")
        End If
        Dim myLine = Me.TestForThermalLineConnection(other)
        If myLine.HasErrors Then
            Return myLine
        Else
            Return myLine.Merge(MyBase.CanBeConnectedTo(other))
        End If


    End Function

    ''' <summary>
    ''' Returns an empty log when relinking or when the diesel generator has no thermal load.
    ''' Otherwise it returns an error whose wording depends on the case: the generator is already
    ''' tied to this load, or it is tied to another load, which is refused because a generator takes
    ''' only one. The cast to FossilGenerator(Of DieselGeneratorSpec) is how its ThermalLoad is
    ''' read.
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As DieselGeneratorDiagramNode) As Log
        If IsRelinkingGenerator Then
            Return EMPTY_LOG
        End If
        Dim gen = other.DieselGenerator
        Dim load = CType(other.DieselGenerator, FossilGenerator(Of DieselGeneratorSpec)).ThermalLoad
        If load Is Nothing Then
            Return EMPTY_LOG
        End If
        If load Is myThermLoad Then
            Return MakeErrorLog(FirstCharUpper(myThermLoad.GetTypeAndIDString) + " is already connected to " + gen.GetTypeAndIDString + ".")
        End If
        Return MakeErrorLog(FirstCharUpper(gen.GetTypeAndIDString) + " is already connected to " + FirstCharUpper(load.GetTypeAndIDString) + " and cannot be connected to more than one.")
    End Function

    ''' <summary>
    ''' Applies the same one-load-per-generator rule as the diesel overload, reading the load
    ''' through FossilGenerator(Of NaturalGasGeneratorSpec).
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As NaturalGasGeneratorDiagramNode) As Log
        If IsRelinkingGenerator Then
            Return EMPTY_LOG
        End If
        Dim gen = other.NaturalGasGenerator
        Dim load = CType(other.NaturalGasGenerator, FossilGenerator(Of NaturalGasGeneratorSpec)).ThermalLoad
        If load Is Nothing Then
            Return EMPTY_LOG
        End If
        If load Is myThermLoad Then
            Return MakeErrorLog(FirstCharUpper(myThermLoad.GetTypeAndIDString) + " is already connected to " + gen.GetTypeAndIDString + ".")
        End If
        Return MakeErrorLog(FirstCharUpper(gen.GetTypeAndIDString) + " is already connected to " + FirstCharUpper(load.GetTypeAndIDString) + " and cannot be connected to more than one.")
    End Function

    ''' <summary>
    ''' Applies the same one-load-per-generator rule as the diesel overload, reading the load
    ''' through FossilGenerator(Of PropaneGeneratorSpec).
    ''' </summary>
    Public Overrides Function CanBeConnectedTo(other As PropaneGeneratorDiagramNode) As Log
        If IsRelinkingGenerator Then
            Return EMPTY_LOG
        End If
        Dim gen = other.PropaneGenerator
        Dim load = CType(other.PropaneGenerator, FossilGenerator(Of PropaneGeneratorSpec)).ThermalLoad
        If load Is Nothing Then
            Return EMPTY_LOG
        End If
        If load Is myThermLoad Then
            Return MakeErrorLog(FirstCharUpper(myThermLoad.GetTypeAndIDString) + " is already connected to " + gen.GetTypeAndIDString + ".")
        End If
        Return MakeErrorLog(FirstCharUpper(gen.GetTypeAndIDString) + " is already connected to " + FirstCharUpper(load.GetTypeAndIDString) + " and cannot be connected to more than one.")
    End Function

    Public Overrides Function GetTooltipText(dgPt As PointF, Optional ByVal realSite As SiteRealization = Nothing, Optional ByVal unitSys As Units.Managed.System = Nothing, Optional ByVal inHtml As Boolean = True) As String
        ' Any non-empty default tooltip wins outright. A node without a load gets an empty string.
        Dim toRet = Me.GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(toRet) Then
            Return toRet
        ElseIf myThermLoad Is Nothing Then
            Return String.Empty
        Else
            Dim tlComplexOpt = Me.EntityComplexOption
            toRet = HTML.Bold(EachWordUpper(myThermLoad.GetTypeAndIDString), inHtml) + ":" + HTML.Newline(inHtml, 1)
            ' Plain-text tooltips get only the heading line; the load table is built only for
            ' HTML.
            If inHtml Then toRet += BuildHTMLLoadTooltipTable(myThermLoad, False)
            ' A trailing "Part of" line is added only when the node belongs to an entity complex
            ' option.
            If tlComplexOpt Is Nothing Then
                Return toRet
            Else
                Return toRet + HTML.Newline(inHtml, 1) + "Part of " + EachWordUpper(tlComplexOpt.GetTypeAndIDString())
            End If
        End If
    End Function

    Public Overrides Sub DeleteEntity(undos As Undoing.IUndoPack)
        If myThermLoad Is Nothing Then
            Return
        End If
        ' Removal goes through the microgrid's ThermalLoads collection with the caller's undo
        ' pack, so it can be undone with the rest of the delete.
        myThermLoad.Microgrid.ThermalLoads.Remove(myThermLoad, undos)
    End Sub

    Public Overrides Function GetEditor(sfUtils As SubformUtilities) As Form
        If myThermLoad Is Nothing Then
            Return Nothing
        End If
        Dim mg = myThermLoad.Microgrid
        ' The editor lists all of the microgrid's thermal loads, preselects this one and shows the
        ' toolbar. It gets a fixed minimum size of 800 by 900.
        Dim toRet As New frmThermalLoads(mg, Nothing, sfUtils) With {.InitialSelection = myThermLoad, .ShowToolBar = True}
        toRet.MinimumSize = New Size(800, 900)
        Return toRet
    End Function

    Public Overrides Function LoadParameterStudyContextMenuEntries(into As Northwoods.Go.GoContextMenu) As Integer
        ' Adds no parameter study entries and reports zero added.
        Return 0
    End Function

    Public Overrides Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        ' Base indicators come first, then one more at the next free indicator location. With no
        ' Statistics, only a read-only node gets a StatlessIndicator and an editable node gets
        ' nothing extra. With Statistics, the node gets a service indicator built from them.
        MyBase.CreateResultIndicators(forSol)
        If Statistics Is Nothing Then
            If IsReadOnly Then
                Me.AddIndicator(New StatlessIndicator(ComputeNextIndicatorLocation))
            End If
        Else
            Dim indLoc = ComputeNextIndicatorLocation()
            Dim sysOpsInd As New ThermalLoadServiceIndicator(Statistics, indLoc)
            Me.AddIndicator(sysOpsInd)
        End If
    End Sub

#End Region


#Region "Drop Methods"


    ''' <summary>
    ''' Every drop type is refused with DragDropEffects.None and the shared message. The only
    ''' exception is the ThermalLoadDropRep overload below.
    ''' </summary>
    Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As ThermalLoadDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        ' A copy-drag of a thermal load onto this node is answered by RejectReplaceWithSame. Any
        ' other drag of a thermal load gets the generic rejection.
        If IsCopyAction(evt) Then
            Return RejectReplaceWithSame(evt)
        End If
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        Return MakeNonePair(GetRejectAllMethods)
    End Function

    ''' <summary>
    ''' Adds no disconnect menu entries and reports zero added.
    ''' </summary>
    Public Overrides Function LoadDisconnectableMenuEntries(into As Northwoods.Go.GoContextMenu) As Integer
        Return 0
    End Function

#End Region


#Region "Housekeeping Methods"

    Protected Overrides Sub OnLabelChanged(oldLabel As String)
        ' An edited label is written back to the load's StringID; the old label is not used.
        myThermLoad.StringID = Me.Label.Text
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base class is disposed first, then the load reference is released, which also ends
        ' event handling from it.
        MyBase.Dispose(disposing)
        Me.myThermLoad = Nothing
    End Sub

#End Region


#Region "Helper Functions"

    ''' <summary>
    ''' The single message used by every rejecting IsDropEffectAllowed overload.
    ''' </summary>
    Protected Shared Function GetRejectAllMethods() As Log
        Return MakeErrorLog("Nothing can be dropped onto a thermal load.")
    End Function

    Private Sub myThermLoad_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myThermLoad.ChangedLocation
        ' Keeps the node at the load's position when the load moves. The comparison skips the
        ' assignment when the node is already there.
        If Not args.NewValue = Me.Location Then
            Me.Location = args.NewValue
        End If
    End Sub

#End Region

End Class


''' <summary>
''' The drag-and-drop form of a thermal load. Its StringID serves as the base name for loads created
''' by a drop.
''' </summary>
Public Class ThermalLoadDropRep
    Inherits DroppableDiagramItemRep

    ''' <summary>
    ''' Applied to a newly dropped load through ApplyStoredConfiguration. It stays Nothing when the
    ''' one-argument constructor is used.
    ''' </summary>
    Public Property StoredTierLoadConfiguration As StoredTierLoadConfiguration

    Public ReadOnly Property ThermalLoadName As String
        Get
            Return MyBase.StringID
        End Get
    End Property

    Public Overrides Sub DoDrop(onto As ucDiagram, evt As System.Windows.Forms.DragEventArgs)
        ' Hit-tests the last input point in document coordinates. Empty space creates a new load
        ' there; an item under the point gets the drop dispatched to it.
        Dim location = onto.gvDiagram.LastInput.DocPoint
        Dim item = onto.GetObjectAtPoint(location, True, True, True, False)
        If item Is Nothing Then
            Dim mg = onto.Microgrid
            Dim bus = MakeItem(mg)
            bus.Location = location
            ' The undo pack is made before the add, so the add and the stored configuration below
            ' are recorded in the same pack and undo together.
            Dim undos = MakeDropOnMicrogridUndoPack(bus)
            mg.ThermalLoads.Add(bus, undos)

            UtilFuncs.ApplyStoredConfiguration(Me, bus, undos)

        Else
            DispatchDropAction(Of ThermalLoadDropRep)(onto, Me, item, evt)
        End If
    End Sub

    Public Function MakeItem(mg As Microgrid) As ThermalLoad
        Dim basename = ThermalLoadName
        Dim number As Integer = 1
        ' Generates a name from ThermalLoadName that is checked against the microgrid's existing
        ' thermal loads, starting from number 1.
        Dim newName = Identified.UtilFuncs.GenerateTempName(basename, number,
                                                             mg.ThermalLoads,
                                                             True, False)
        ' The new load is only constructed here; DoDrop is what adds it to the microgrid's
        ' collection.
        Dim toRet As New ThermalLoad(mg, newName)
        Return toRet
    End Function

    Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject,
                                                 evt As System.Windows.Forms.DragEventArgs) As Util.Pair(Of System.Windows.Forms.DragDropEffects, Common.Logging.Log)
        ' Looks up the node under the drag and lets its type-specific IsDropEffectAllowed overload
        ' decide.
        Return DispatchAllowedDropEffects(Of ThermalLoadDropRep)(Me, onNode, evt, Nothing)
    End Function


    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.ThermalLoad
    End Function

    Public Overrides ReadOnly Property EntityType As String
        Get
            ' The entity type is read from the ThermalLoad type's "Name" entry, not hard-coded.
            Return GetTypeName(GetType(ThermalLoad), "Name")
        End Get
    End Property

    Public Sub New(newTLName As String)
        MyBase.New(newTLName)
    End Sub

    ''' <summary>
    ''' Carries a stored tier load configuration that DoDrop applies after adding the new load.
    ''' </summary>
    Public Sub New(newTLName As String, stlConfig As StoredTierLoadConfiguration)
        MyBase.New(newTLName)
        Me.StoredTierLoadConfiguration = stlConfig
    End Sub

End Class
