' Handles what happens after the user draws a link on the diagram, shows the right object in the
' property grid when the selection changes, switches docking tabs on and off, and colors or
' highlights diagram objects. ApplyNewLink sorts out the kind of connection from the entities at
' the two ends and puts every change into one UndoPack. A water pipe is installed first if that
' applies; otherwise fuel-tank and thermal-load hookups are tried, and only if none applies is an
' electrical Line installed and the connection handed to the target node through reflection. The
' coloring and highlighting overloads turn dictionaries, collections and entities into GoObjects
' by looking up each GUID in _existingGoObjects, then style each node, link or group box. The
' hookups set NeedsRebuild, and the GetGoObjects overloads gather diagram objects for voltage
' areas, graphs, paths and design-option realizations.
Imports C1.Win.C1FlexGrid
Imports System.ComponentModel
Imports System.Reflection
Imports GO
Imports DRANONO
Imports DRANONO.UI

Imports MSG = System.Windows.Forms.MessageBox
Imports RESP = System.Windows.Forms.DialogResult
Imports MsgBoxButtons = System.Windows.Forms.MessageBoxButtons
Imports Northwoods.Go
Imports MDT.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Identified
Imports Common.Entities
Imports Common.Databinding
Imports Common.Undoing
Imports Common.Reflection
Imports Common.CustomControls
Imports Common.Distributions


Partial Public Class ucDiagram
    Inherits MDTUserControl

    ''' <summary>
    ''' Nothing happens unless both ends of the link are MDTGoNode. The order of checks sets the
    ''' kind of connection: a water pipe comes first, then a diesel tank, a propane tank and a
    ''' thermal load. Because of AndAlso, the first Try that returns True stops the chain. For
    ''' example, dragging a DieselTank onto a DieselGenerator makes TryConnectDieselTank return
    ''' True, Not makes it False, and no electrical Line is created.
    ''' </summary>
    Private Sub ApplyNewLink(link As GoLink)
        If link.FromNode IsNot Nothing AndAlso link.ToNode IsNot Nothing Then
            Dim fNode As MDTGoNode = TryCast(link.FromNode, MDTGoNode)
            If fNode IsNot Nothing Then
                Dim tNode As MDTGoNode = TryCast(link.ToNode, MDTGoNode)
                If tNode IsNot Nothing Then

                    Dim fromEnt As IEntity = fNode.GetEntity()
                    Dim fromMGNode As IMicrogridNode = TryCast(fromEnt, IMicrogridNode)
                    Dim fromWatrNode As IWaterNode = TryCast(fromEnt, IWaterNode)

                    Dim toEnt As IEntity = tNode.GetEntity()
                    Dim toMGNode As IMicrogridNode = TryCast(toEnt, IMicrogridNode)

                    Dim bIsWaterPipe As Boolean = TypeOf toEnt Is IWaterNode AndAlso
                        fromWatrNode IsNot Nothing

                    Dim bIsElecLine As Boolean = toMGNode IsNot Nothing AndAlso
                        fromMGNode IsNot Nothing

                    ' "Unknown" keeps the undo description readable when a node has no entity.
                    ' These strings are used only in that description.
                    Dim fromStr As String = If(fromEnt Is Nothing, "Unknown", fromEnt.GetTypeAndIDString())
                    Dim toStr As String = If(toEnt Is Nothing, "Unknown", toEnt.GetTypeAndIDString())

                    Dim undos As New UndoPack("Create new connection from " & fromStr & " to " & toStr & ".")
                    If bIsWaterPipe Then
                        ApplyNewWaterLink(link, undos)
                        ' Exit here so that a water connection never also gets an electrical Line.
                        Exit Sub
                    End If

                    If Not TryConnectDieselTank(fromMGNode, toMGNode, undos) AndAlso
                       Not TryConnectPropaneTank(fromMGNode, toMGNode, undos) AndAlso
                       Not TryConnectThermalLoad(fromMGNode, toMGNode, undos) Then

                        CheckForMGReconnections(fromEnt, toEnt, undos)
                        ApplyNewElectricalLink(link, undos)
                    End If

                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Acts only when exactly one endpoint belongs to a microgrid, and then gives both endpoints
    ''' that microgrid through the undo pack. For example, if the from-side is in grid A and the
    ''' to-side is in none, both end up in A. If both are already in microgrids (even different
    ''' ones), or neither is, nothing changes.
    ''' </summary>
    Private Sub CheckForMGReconnections(fromEnt As IEntity, toEnt As IEntity, undos As IUndoPack)

        Dim fromMgEnt As IMicrogridEntity = TryCast(fromEnt, IMicrogridEntity)
        Dim toMgEnt As IMicrogridEntity = TryCast(toEnt, IMicrogridEntity)

        Dim fromMG As Microgrid = If(fromMgEnt IsNot Nothing, fromMgEnt.Microgrid, Nothing)
        Dim toMg As Microgrid = If(toMgEnt IsNot Nothing, toMgEnt.Microgrid, Nothing)

        If fromMG Is Nothing OrElse toMg Is Nothing Then
            If fromMG IsNot Nothing OrElse toMg IsNot Nothing Then

                ' If() picks the microgrid that is not Nothing. The two conditions above ensure
                ' exactly one is.
                Dim mg As Microgrid = If(fromMG, toMg)
                If fromMgEnt IsNot Nothing Then
                    fromMgEnt.Microgrid(undos) = mg
                End If
                If toMgEnt IsNot Nothing Then
                    toMgEnt.Microgrid(undos) = mg
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Each role is looked up on both ends, so the direction the link was drawn does not matter.
    ''' Generators are tried in this order: diesel, natural gas, propane. The first match gets the
    ''' thermal load through the undo pack and sets NeedsRebuild. Returns False when there is no
    ''' thermal load or no matching generator, which lets ApplyNewLink go on to an electrical line.
    ''' </summary>
    Private Function TryConnectThermalLoad(fromMGNode As IMicrogridNode, toMGNode As IMicrogridNode,
                                           undos As IUndoPack) As Boolean

        Dim therml As ThermalLoad = TryCast(fromMGNode, ThermalLoad)
        If therml Is Nothing Then
            therml = TryCast(toMGNode, ThermalLoad)
        End If

        ' Stays False unless a generator takes the thermal load.
        Dim result As Boolean
        If therml IsNot Nothing Then

            Dim diesel As DieselGenerator = TryCast(fromMGNode, DieselGenerator)
            If diesel Is Nothing Then
                diesel = TryCast(toMGNode, DieselGenerator)
            End If

            If diesel IsNot Nothing Then
                diesel.ThermalLoad(undos) = therml
                NeedsRebuild = True
                result = True
            Else
                Dim ngas As NaturalGasGenerator = TryCast(fromMGNode, NaturalGasGenerator)
                If ngas Is Nothing Then
                    ngas = TryCast(toMGNode, NaturalGasGenerator)
                End If
                If ngas IsNot Nothing Then
                    ngas.ThermalLoad(undos) = therml
                    NeedsRebuild = True
                    result = True
                Else
                    Dim propane As PropaneGenerator = TryCast(fromMGNode, PropaneGenerator)
                    If propane Is Nothing Then
                        propane = TryCast(toMGNode, PropaneGenerator)
                    End If
                    If propane IsNot Nothing Then
                        propane.ThermalLoad(undos) = therml
                        NeedsRebuild = True
                        result = True
                    End If
                End If
            End If
        End If
        Return result
    End Function
    ''' <summary>
    ''' Works in either direction: the tank and the DieselGenerator can be at either end. The tank
    ''' is added to the generator's Tanks with undo, and NeedsRebuild is flagged. A tank linked to
    ''' anything else returns False.
    ''' </summary>
    Private Function TryConnectDieselTank(fromMGNode As IMicrogridNode, toMGNode As IMicrogridNode,
                                          undos As IUndoPack) As Boolean

        Dim tank As DieselTank = TryCast(fromMGNode, DieselTank)
        If tank Is Nothing Then
            tank = TryCast(toMGNode, DieselTank)
        End If

        Dim result As Boolean
        If tank IsNot Nothing Then
            Dim pg As DieselGenerator = TryCast(fromMGNode, DieselGenerator)
            If pg Is Nothing Then
                pg = TryCast(toMGNode, DieselGenerator)
            End If
            If pg IsNot Nothing Then
                pg.Tanks.Add(tank, undos)
                NeedsRebuild = True
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Works the same way as TryConnectDieselTank, but pairs a PropaneTank with a PropaneGenerator
    ''' through its Tanks collection.
    ''' </summary>
    Private Function TryConnectPropaneTank(fromMGNode As IMicrogridNode, toMGNode As IMicrogridNode, undos As IUndoPack) As Boolean

        Dim tank As PropaneTank = TryCast(fromMGNode, PropaneTank)
        If tank Is Nothing Then
            tank = TryCast(toMGNode, PropaneTank)
        End If

        Dim result As Boolean
        If tank IsNot Nothing Then
            Dim pg As PropaneGenerator = TryCast(fromMGNode, PropaneGenerator)
            If pg Is Nothing Then
                pg = TryCast(toMGNode, PropaneGenerator)
            End If
            If pg IsNot Nothing Then
                pg.Tanks.Add(tank, undos)
                NeedsRebuild = True
                result = True
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Each node stops observing its port while InstallPipe changes the model, so the nodes get no
    ''' port notifications during that time. Observation is restored afterwards.
    ''' </summary>
    Private Sub ApplyNewWaterLink(link As GoLink, undos As IUndoPack)

        Dim fNode As MDTGoNode = TryCast(link.FromNode, MDTGoNode)
        If fNode IsNot Nothing Then
            Dim tNode As MDTGoNode = TryCast(link.ToNode, MDTGoNode)
            If tNode IsNot Nothing Then
                Dim fromNode As IWaterNode = TryCast(fNode.GetEntity(), IWaterNode)
                Dim toNode As IWaterNode = TryCast(tNode.GetEntity(), IWaterNode)

                Dim fPort As GoPort = CType(link.FromPort, GoPort)
                Dim tPort As GoPort = CType(link.ToPort, GoPort)

                fPort.RemoveObserver(fNode)
                tPort.RemoveObserver(tNode)

                InstallPipe(fromNode, toNode, undos)

                fPort.AddObserver(fNode)
                tPort.AddObserver(tNode)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same observer bracketing as ApplyNewWaterLink around InstallLine. DispatchConnect
    ''' runs only after the observers are back, using the Line that was just created.
    ''' </summary>
    Private Sub ApplyNewElectricalLink(link As GoLink, undos As IUndoPack)

        Dim fNode As MDTGoNode = TryCast(link.FromNode, MDTGoNode)
        If fNode IsNot Nothing Then
            Dim tNode As MDTGoNode = TryCast(link.ToNode, MDTGoNode)
            If tNode IsNot Nothing Then
                Dim fromNode As IMicrogridNode = TryCast(fNode.GetEntity(), IMicrogridNode)
                Dim toNode As IMicrogridNode = TryCast(tNode.GetEntity(), IMicrogridNode)

                Dim fPort As GoPort = CType(link.FromPort, GoPort)
                Dim tPort As GoPort = CType(link.ToPort, GoPort)

                fPort.RemoveObserver(fNode)
                tPort.RemoveObserver(tNode)

                Dim newLine As Line = InstallLine(fromNode, toNode, undos)

                fPort.AddObserver(fNode)
                tPort.AddObserver(tNode)

                DispatchConnect(fNode, tNode, newLine, undos)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses an ExecuteConnect overload from the runtime type of the source node, for example a
    ''' solar node versus a generator. The search uses parameter types (source node type, MDTGoLink,
    ''' IUndoPack). If no public overload accepts these, nothing happens and no diagram link is
    ''' built.
    ''' </summary>
    Private Sub DispatchConnect(fromNode As MDTGoNode, toNode As MDTGoNode,
                                newLine As Line, undos As IUndoPack)

        Dim fType As Type = fromNode.GetType()
        Dim lType As Type = GetType(MDTGoLink)
        Dim pType As Type = GetType(IUndoPack)

        ' The method is looked up on MDTGoNode but invoked on toNode. The overload is chosen by
        ' the from-node's type, and an overridable method runs the to-node's override.
        Dim met As MethodInfo = GetType(MDTGoNode).GetMethod("ExecuteConnect", {fType, lType, pType})
        If met IsNot Nothing Then

            Dim link As ElectricLineDiagramLink =
                New ElectricLineDiagramLink(newLine, fromNode, toNode, gvDiagram, True, Nothing, Nothing, Nothing)

            met.Invoke(toNode, {fromNode, link, undos})
        End If
    End Sub

    ''' <summary>
    ''' Losing a selection runs the same property-grid refresh as finishing a selection.
    ''' </summary>
    Private Sub gvDiagram_ObjectLostSelection(sender As Object,
                                              e As GoSelectionEventArgs) Handles gvDiagram.ObjectLostSelection

        gvDiagram_SelectionFinished(sender, e)
    End Sub
    ''' <summary>
    ''' There are three cases. With nothing selected, the grid shows the microgrid-level object, or
    ''' the default wrapper when there is none. With several objects selected, it shows the whole
    ''' Selection collection. With exactly one, the single-click handler is reused.
    ''' </summary>
    Private Sub gvDiagram_SelectionFinished(ByVal sender As Object, ByVal e As EventArgs) Handles gvDiagram.SelectionFinished

        If gvDiagram.Selection.Count = 0 Then
            If _mgr Is Nothing Then
                RestToDefaultProperties()
            Else
                pgProperties.SelectedObject = _mgr
                ' -1 is shown when there is no upgrade configuration, giving captions like
                ' "Properties of Solution -1 of" followed by the microgrid ID.
                Dim solutionNumber As Integer = If(_upgConfig Is Nothing,
                                                   -1,
                                                   _upgConfig.EvaluationNumber)

                cdtpProperties.CaptionText = "Properties" &
                                             If(_mgr Is Nothing,
                                                String.Empty,
                                                " of Solution " & CStr(solutionNumber) &
                                                " of " & myMicrogrid.StringID)
            End If
        ElseIf gvDiagram.Selection.Count > 1 Then
            pgProperties.SelectedObject = gvDiagram.Selection
            cdtpProperties.CaptionText = "Properties of Selection"
        Else
            ' Builds click arguments with empty input data so that a single selection uses the
            ' same caption logic as a click.
            gvDiagram_ObjectSingleClicked(gvDiagram, New GoObjectEventArgs(gvDiagram.Selection.ElementAt(0), New GoInputEventArgs()))
        End If
    End Sub
    ''' <summary>
    ''' Shows a wrapper bound to the current microgrid instead of Nothing, so the property grid
    ''' always has an object to show.
    ''' </summary>
    Private Sub RestToDefaultProperties()
        Dim notNullSel As New GridWaterNetPropertyWrapper() With {.Microgrid = myMicrogrid}
        pgProperties.SelectedObject = notNullSel

        Dim capText As String = "Properties " &
                                If(myMicrogrid Is Nothing,
                                   String.Empty,
                                   " of " & myMicrogrid.StringID)

        cdtpProperties.CaptionText = capText
    End Sub

    ''' <summary>
    ''' TopLevelObject is used so that clicking a child part, such as a port or a label, shows the
    ''' whole node or link. The two specific link types are tested before MDTGoLink. So if a link
    ''' matches more than one cast, its entity's type-and-ID string is used rather than the tooltip
    ''' text. If nothing matches, the caption ends in " of " with an empty ID.
    ''' </summary>
    Private Sub gvDiagram_ObjectSingleClicked(ByVal sender As Object, ByVal e As GoObjectEventArgs) Handles gvDiagram.ObjectSingleClicked

        Dim sel As GoObject = e.GoObject.TopLevelObject
        pgProperties.SelectedObject = sel
        cdtpProperties.CaptionText = "Properties"
        If sel IsNot Nothing Then
            Dim propTypeAndID As String = ""

            Dim node As MDTGoNode = TryCast(sel, MDTGoNode)
            Dim eLink As ElectricLineDiagramLink = TryCast(sel, ElectricLineDiagramLink)
            Dim wLink As WaterPipeDiagramLink = TryCast(sel, WaterPipeDiagramLink)
            Dim link As MDTGoLink = TryCast(sel, MDTGoLink)
            Dim gb As MDTGoGroupBox = TryCast(sel, MDTGoGroupBox)

            If node IsNot Nothing Then
                propTypeAndID = node.GetEntity().GetTypeAndIDString()
            ElseIf eLink IsNot Nothing Then
                propTypeAndID = eLink.GetEntity().GetTypeAndIDString()
            ElseIf wLink IsNot Nothing Then
                propTypeAndID = wLink.GetEntity().GetTypeAndIDString()
            ElseIf link IsNot Nothing Then
                propTypeAndID = link.GetTooltipText(Point.Empty, Nothing, Nothing, True)
            ElseIf gb IsNot Nothing Then
                propTypeAndID = gb.NodeGroup.GetTypeAndIDString()
            End If

            cdtpProperties.CaptionText = "Properties" &
                                         If(sel Is Nothing,
                                            String.Empty,
                                            " of " & propTypeAndID)
        End If
    End Sub

#Region "Visibility Configuration"

    ''' <summary>
    ''' A tab counts as shown while its page is parented to a C1DockingTab. The setter passes
    ''' ShowSet the value, the page and a getter that repeats this same test.
    ''' </summary>
    Private Property ShowComplexOptionsTab As Boolean
        Get
            Return TypeOf cdtpComplexOptions.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpComplexOptions,
                    Function() ShowComplexOptionsTab)
        End Set
    End Property
    Private Property ShowVoltageAreasTab As Boolean
        Get
            Return TypeOf cdtpVoltageAreas.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpVoltageAreas,
                    Function() ShowVoltageAreasTab)
        End Set
    End Property
    Private Property ShowSubGridsTab As Boolean
        Get
            Return TypeOf cdtpSubGrids.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpSubGrids,
                    Function() ShowSubGridsTab)
        End Set
    End Property

    Private Property ShowPathResistanceColumns As Boolean
        Get
            ' Only Resistance is read, because the setter always keeps Reactance the same.
            Return gridPaths.Cols("Resistance").Visible
        End Get
        Set(value As Boolean)
            gridPaths.Cols("Resistance").Visible = value
            ' Reactance follows the same value, so both impedance columns toggle together.
            gridPaths.Cols("Reactance").Visible = value
        End Set
    End Property


    Private Property ShowGroupBoxPropertiesTab As Boolean
        Get
            Return TypeOf cdtpGroupBoxProps.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpGroupBoxProps,
                    Function() ShowGroupBoxPropertiesTab)
        End Set
    End Property

    Private Property ShowVariableSummaryTab As Boolean
        Get
            Return TypeOf cdtpVariables.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpVariables,
                    Function() ShowVariableSummaryTab)
        End Set
    End Property
    Private Property ShowVariableSelectionTab As Boolean
        Get
            Return TypeOf cdtpVarSel.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpVarSel,
                    Function() ShowVariableSelectionTab)
        End Set
    End Property
    Private Property ShowPreDefLoadsTab As Boolean
        Get
            Return TypeOf cdtpPreDefLoads.Parent Is C1.Win.C1Command.C1DockingTab
        End Get
        Set(value As Boolean)
            ShowSet(value,
                    cdtpPreDefLoads,
                    Function() ShowPreDefLoadsTab)
        End Set
    End Property
#End Region


    ''' <summary>
    ''' Does nothing without a microgrid. The selector is reloaded before the count is read, and the
    ''' tab is shown only when at least one design option exists.
    ''' </summary>
    Private Sub ReloadComplexDesignOptionsPanel()
        If myMicrogrid Is Nothing Then
            Exit Sub
        End If

        ucDesOptSelector.Reload()

        Dim cplxCnt As Integer = TotalNumberDesignOptions

        ShowComplexOptionsTab = cplxCnt > 0
    End Sub

    Private Sub ColorAllComplexOptions()
        If myMicrogrid Is Nothing Then
            Exit Sub
        End If

        ' Every design option is recolored, whether or not it is currently selected.
        For Each cdo As MicrogridDesignOption In myMicrogrid.DesignOptions
            ColorComplexOption(cdo)
        Next
    End Sub
    ''' <summary>
    ''' The selector's default property is True for an option whose own color should be used.
    ''' Otherwise Color.Empty is passed, which the link overloads turn into black.
    ''' </summary>
    Private Sub ColorComplexOption(cdo As IComplexOption)

        Dim re As IComplexOptionRealization = ucDesOptSelector.GetCurrentRealization(cdo)
        Dim finalPropColor As Color = If(ucDesOptSelector(cdo),
                                         cdo.Color,
                                         Color.Empty)

        ColorAllDiagramElements(re, finalPropColor)
    End Sub

    ''' <summary>
    ''' Color.Empty becomes black. DashStyle is read before PenColor is set and written back
    ''' afterwards, so the link keeps its dash pattern when its color changes. Objects that are not
    ''' MDTGoLink are ignored.
    ''' </summary>
    Private Sub ColorDiagramElement(goLink As IGoLink, withColor As Color, Optional lineWdth As Integer = 1)
        Dim LinkElem As MDTGoLink = TryCast(goLink, MDTGoLink)
        If LinkElem IsNot Nothing Then

            Dim oldPenStyle As System.Drawing.Drawing2D.DashStyle = LinkElem.Pen.DashStyle

            LinkElem.PenColor = If(withColor = Color.Empty, Color.Black, withColor)
            LinkElem.Pen.DashStyle = oldPenStyle
            LinkElem.Pen.Width = lineWdth
        End If
    End Sub
    ''' <summary>
    ''' Handles Nothing and empty input the same way: nothing is colored.
    ''' </summary>
    Private Sub ColorDiagramElements(goLinks As IEnumerable(Of IGoLink), withColor As Color)
        If goLinks IsNot Nothing AndAlso goLinks.Count <> 0 Then
            For Each gl As IGoLink In goLinks
                ColorDiagramElement(gl, withColor)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Nodes take the color as BackColor directly, including Color.Empty. Links turn Empty into
    ''' black and take the width. Anything else is left unchanged.
    ''' </summary>
    Private Sub ColorDiagramElement(goObj As GoObject, withColor As Color, Optional lineWdth As Integer = 1)
        Dim nde As MDTGoNode = TryCast(goObj, MDTGoNode)
        If nde IsNot Nothing Then
            nde.BackColor = withColor
        End If
        Dim LinkElem As MDTGoLink = TryCast(goObj, MDTGoLink)
        If LinkElem IsNot Nothing Then
            LinkElem.PenColor = If(withColor = Color.Empty, Color.Black, withColor)
            LinkElem.PenWidth = lineWdth
        End If
    End Sub

    ''' <summary>
    ''' Finds the diagram object by the entity's GUID. Entities with no drawn object are skipped
    ''' without error.
    ''' </summary>
    Private Sub ColorDiagramElement(obj As IUniquelyIdentified, withColor As Color,
                                    Optional lineWdth As Integer = 1)
        Dim key As Guid = obj.GUID

        Dim goObj As GoObject = Nothing
        If _existingGoObjects.TryGetValue(key, goObj) Then
            ColorDiagramElement(goObj, withColor, lineWdth)
        End If
    End Sub
    ''' <summary>
    ''' Only the keys are used; the SpecT values do not affect coloring.
    ''' </summary>
    Private Sub ColorDiagramElements(Of EntT As IUniquelyIdentified, SpecT)(inDict As IReadOnlyDictionary(Of EntT, SpecT),
                                                                            withColor As Color,
                                                                            Optional lineWdth As Integer = 1)
        If inDict IsNot Nothing AndAlso inDict.Count <> 0 Then
            For Each kvp As KeyValuePair(Of EntT, SpecT) In inDict
                ColorDiagramElement(kvp.Key, withColor, lineWdth)
            Next
        End If
    End Sub
    Private Sub ColorDiagramElements(inCol As IEnumerable(Of IUniquelyIdentified), withColor As Color)
        If inCol IsNot Nothing AndAlso inCol.Count <> 0 Then
            For Each obj As IUniquelyIdentified In inCol
                ColorDiagramElement(obj, withColor)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Color.Empty turns the highlight off and any other color turns it on. penStyle is accepted
    ''' but not used for links.
    ''' </summary>
    Private Sub HighlightDiagramElement(goLink As IGoLink, withColor As Color,
                                        Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)

        Dim LinkElem As MDTGoLink = TryCast(goLink, MDTGoLink)
        If LinkElem IsNot Nothing Then
            If withColor <> Color.Empty Then
                LinkElem.HighlightColor = withColor
                LinkElem.IsHighlighted = True
            Else
                LinkElem.IsHighlighted = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' goLinks must not be Nothing, because it is enumerated without a check.
    ''' </summary>
    Private Sub HighlightDiagramElements(goLinks As IEnumerable(Of IGoLink), withColor As Color,
                                         Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)

        For Each gl As IGoLink In goLinks
            HighlightDiagramElement(gl, withColor, penStyle)
        Next
    End Sub

    Private Sub HighlightDiagramElements(goObjs As IEnumerable(Of GoObject), withColor As Color,
                                         Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        If Not goObjs.IsNullOrEmpty Then
            For Each gl As GoObject In goObjs
                HighlightDiagramElement(gl, withColor, penStyle)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each cast is tested separately. Nodes and group boxes take the color and dash style as
    ''' given, even Color.Empty, while links use Empty to switch the highlight off.
    ''' </summary>
    Private Sub HighlightDiagramElement(goObj As GoObject, withColor As Color,
                                        Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        Dim nde As MDTGoNode = TryCast(goObj, MDTGoNode)
        If nde IsNot Nothing Then
            nde.OutlineColor = withColor
            nde.OutlineDashStyle = penStyle
        End If
        Dim lnk As MDTGoLink = TryCast(goObj, MDTGoLink)
        If lnk IsNot Nothing Then
            If withColor <> Color.Empty Then
                lnk.HighlightColor = withColor
                lnk.IsHighlighted = True
            Else
                lnk.IsHighlighted = False
            End If
        End If
        Dim grb As MDTGoGroupBox = TryCast(goObj, MDTGoGroupBox)
        If grb IsNot Nothing Then
            grb.HighlightColor = withColor
            grb.OutlineDashStyle = penStyle
        End If
    End Sub

    ''' <summary>
    ''' If a GUID has no diagram object of its own, it may be a design option. In that case its
    ''' current realization is highlighted through HighlightAllDiagramElements. Other unmatched
    ''' entities are ignored.
    ''' </summary>
    Private Sub HighlightDiagramElement(obj As IUniquelyIdentified, withColor As Color,
                                        Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        Dim key As Guid = obj.GUID

        Dim goObj As GoObject = Nothing
        If _existingGoObjects.TryGetValue(key, goObj) Then
            HighlightDiagramElement(goObj, withColor, penStyle)
        Else
            Dim dopt As MicrogridDesignOption = TryCast(obj, MicrogridDesignOption)
            If dopt IsNot Nothing Then
                Dim re As MicrogridDesignOptionRealization = GetCurrentDesignOptionRealization(dopt)
                If re IsNot Nothing Then
                    HighlightAllDiagramElements(re, withColor, penStyle)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' As with the coloring overload, the dictionary's values are ignored and each key is
    ''' highlighted.
    ''' </summary>
    Private Sub HighlightDiagramElements(Of EntT As IUniquelyIdentified, SpecT)(inDict As IReadOnlyDictionary(Of EntT, SpecT),
                                                                                withColor As Color,
                                                                                Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        If inDict IsNot Nothing AndAlso inDict.Count <> 0 Then
            For Each kvp As KeyValuePair(Of EntT, SpecT) In inDict
                HighlightDiagramElement(kvp.Key, withColor, penStyle)
            Next
        End If
    End Sub
    Private Sub HighlightDiagramElements(inCol As IEnumerable(Of IUniquelyIdentified), withColor As Color,
                                         Optional penStyle As Drawing2D.DashStyle = Drawing2D.DashStyle.Solid)
        If inCol IsNot Nothing AndAlso inCol.Count <> 0 Then
            For Each obj As IUniquelyIdentified In inCol
                HighlightDiagramElement(obj, withColor, penStyle)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns whether the object was added. The callers in this file do not use the result.
    ''' </summary>
    Private Function AddIfNotNull(toAdd As GoObject, toColl As ICollection(Of GoObject)) As Boolean
        Dim result As Boolean
        If toAdd Is Nothing Then
            result = False
        Else
            toColl.Add(toAdd)
            result = True
        End If
        Return result
    End Function
    ''' <summary>
    ''' Assets with no diagram object are left out, so intoCol may grow by fewer items than inCol
    ''' has.
    ''' </summary>
    Private Sub LoadGoObjects(Of AssetT As IGridComponent)(inCol As IEnumerable(Of AssetT),
                                                           intoCol As ICollection(Of GoObject))

        For Each dNode As AssetT In inCol
            AddIfNotNull(FindGoObject(dNode), intoCol)
        Next
    End Sub

    ''' <summary>
    ''' Reserves four slots per path as a first guess; 3 paths give capacity 12, and the list grows
    ''' if more are needed. A node shared by two paths is added once for each path, so the result
    ''' can contain duplicates.
    ''' </summary>
    Private Function GetGoObjects(fromVA As VoltageArea) As ICollection(Of GoObject)

        Dim paths As IKeyedCollectionWithUndo(Of Guid, Path) = fromVA.Paths
        Dim result As New List(Of GoObject)(paths.Count * 4)

        For Each pth As Path In paths
            result.AddRange(GetGoObjects(pth))
        Next

        Return result
    End Function
    ''' <summary>
    ''' Skips null graph nodes, nodes without an MGNode, and GUIDs with no diagram object. fndNde is
    ''' reused, since TryGetValue overwrites it on each call.
    ''' </summary>
    Private Function GetGoObjects(g As Microgrid.Graph) As ICollection(Of GoObject)
        Dim result As New List(Of GoObject)(g.Count)

        Dim fndNde As GoObject = Nothing
        For Each n As Microgrid.GNode In g
            If n IsNot Nothing AndAlso n.MGNode IsNot Nothing AndAlso
               _existingGoObjects.TryGetValue(n.MGNode.GUID, fndNde) Then
                result.Add(fndNde)
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Assets that are not IGridComponent reach FindGoObject as Nothing, and only a non-null result
    ''' is kept. Both end nodes are added after the assets.
    ''' </summary>
    Private Function GetGoObjects(fromPth As Path) As ICollection(Of GoObject)

        Dim assets As IReadOnlyKeyedCollection(Of Guid, IEntity) = fromPth.AllAssets
        Dim result As New List(Of GoObject)(assets.Count)

        For Each asst As IEntity In assets
            AddIfNotNull(FindGoObject(TryCast(asst, IGridComponent)), result)
        Next

        AddIfNotNull(FindGoObject(TryCast(fromPth.Node1, IGridComponent)), result)
        AddIfNotNull(FindGoObject(TryCast(fromPth.Node2, IGridComponent)), result)

        Return result
    End Function
    ''' <summary>
    ''' Count enumerates fromSet once to set the capacity, and the loop enumerates it again.
    ''' </summary>
    Private Function GetGoObjects(fromSet As IEnumerable(Of IUniquelyIdentified)) As ICollection(Of GoObject)

        Dim result As New List(Of GoObject)(fromSet.Count)

        For Each elem As IUniquelyIdentified In fromSet
            AddIfNotNull(FindGoObject(TryCast(elem, IGridComponent)), result)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Only MicrogridDesignOptionRealization is handled. Any other realization, or Nothing, returns
    ''' an empty list.
    ''' </summary>
    Private Function GetGoObjects(real As IComplexOptionRealization) As ICollection(Of GoObject)
        Dim reDO As MicrogridDesignOptionRealization = TryCast(real, MicrogridDesignOptionRealization)
        If reDO IsNot Nothing Then
            Return GetGoObjects(reDO)
        Else
            Return New List(Of GoObject)(0)
        End If
    End Function
End Class
