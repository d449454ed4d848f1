' Populates the diagram with fuel tanks, thermal loads and the lines joining them to generators,
' then arranges node positions and link ports. Each Load routine runs in two passes. It first
' creates nodes, from myMicrogrid plus the current realization of each design option, or from
' _mgr's collected info when _mgr is set. It then looks those nodes up again through GetGoNode to
' draw lines, skipping any endpoint that has no node. DeterminePort picks one of eight ports from
' the angle between two node centres, and AdjustLinePorts puts that port and its opposite on the
' two ends of each link.
Imports Northwoods.Go

Partial Public Class ucDiagram
    Inherits MDTUserControl

    ''' <summary>
    ''' All tank nodes are created before any fuel line, because the line pass only finds endpoints
    ''' that already have a node; a generator or tank with no node gets no line.
    ''' </summary>
    Private Sub LoadDieselTanksToGraph()
        ' Without _mgr the tanks come from myMicrogrid; with it, _mgr's tank info replaces both
        ' the base list and the design-option tanks.
        If _mgr Is Nothing Then
            For Each t As DieselTank In myMicrogrid.DieselTanks
                Dim nodeTank As Microgrid.GNode = Nothing
                ' The spec handed to the node depends on the tank: with no specifications the
                ' two-argument constructor is used, a fixed tank takes its first specification,
                ' and any other tank passes Nothing as its spec.
                If t.Specifications.Count = 0 Then
                    nodeTank = New Microgrid.GNode(t, t.NullStatus)
                ElseIf t.IsFixed Then
                    nodeTank = New Microgrid.GNode(t, t.NullStatus, t.Specifications(0))
                Else
                    nodeTank = New Microgrid.GNode(t, t.NullStatus, Nothing)
                End If
                GetGoNode(nodeTank, True)
            Next
            ' Design-option tanks are added only when the complex-options box is checked, using
            ' the tank and spec chosen in the realization currently selected for each option; a
            ' selection whose spec IsNull gets no node.
            If cbShowComplexOptions.Checked Then
                For Each dOpt In myMicrogrid.DesignOptions
                    Dim rOpt As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(dOpt)
                    If rOpt IsNot Nothing Then
                        For Each pair In rOpt.DieselTankSelections
                            Dim dGN As Microgrid.GNode = Nothing
                            Dim t As DieselTank = pair.Key
                            Dim tSpec As DieselTankSpec = pair.Value
                            If Not tSpec.IsNull Then
                                dGN = New Microgrid.GNode(t, t.NullStatus, tSpec)
                                GetGoNode(dGN, True)
                            End If
                        Next
                    End If
                Next
            End If
        Else
            For Each pair In _mgr.AllDieselTankInfo
                ' When the value's First is Nothing, 0 is used as the null status; the whole value
                ' is passed to the node.
                Dim dGN = New Microgrid.GNode(pair.Key, If(pair.Value.First Is Nothing, 0, pair.Value.First.NullStatus), pair.Value)
                GetGoNode(dGN, True)
            Next
        End If

        ' Fuel lines are drawn for the generators on every bus and, when complex options are
        ' shown, for each current realization's generators; GetGoNode called without the create
        ' flag gives Nothing for objects that got no node, and those pairs are skipped.
        If _mgr Is Nothing Then
            For Each b As Bus In myMicrogrid.Busses
                For Each gen In b.DieselGenerators
                    Dim G = GetGoNode(gen)
                    If G IsNot Nothing Then
                        For Each t In gen.Tanks
                            Dim T2 = GetGoNode(t)
                            If T2 IsNot Nothing Then
                                CreateDieselFuelLine(G, T2)
                            End If
                        Next
                    End If
                Next
            Next
            If cbShowComplexOptions.Checked Then
                For Each dOpt In myMicrogrid.DesignOptions
                    Dim rOpt As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(dOpt)
                    If rOpt IsNot Nothing Then
                        For Each gen In rOpt.DieselGenerators(False)
                            Dim G = GetGoNode(gen)
                            If G IsNot Nothing Then
                                For Each t In gen.Tanks
                                    Dim T2 = GetGoNode(t)
                                    If T2 IsNot Nothing Then
                                        CreateDieselFuelLine(G, T2)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Else
            ' With _mgr, generators come from each bus realization instead of the buses and design
            ' options.
            For Each bR In _mgr.BusRealizations
                For Each gen In bR.DieselGenerators
                    Dim G = GetGoNode(gen)
                    If G IsNot Nothing Then
                        For Each t In gen.Tanks
                            Dim T2 = GetGoNode(t)
                            If T2 IsNot Nothing Then
                                CreateDieselFuelLine(G, T2)
                            End If
                        Next
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Follows the same two-pass scheme as the diesel routine, using propane tanks, propane
    ''' generators and CreatePropaneFuelLine.
    ''' </summary>
    Private Sub LoadPropaneTanksToGraph()
        If _mgr Is Nothing Then
            For Each t As PropaneTank In myMicrogrid.PropaneTanks
                Dim nodeTank As Microgrid.GNode = Nothing
                If t.Specifications.Count = 0 Then
                    nodeTank = New Microgrid.GNode(t, t.NullStatus)
                ElseIf t.IsFixed Then
                    nodeTank = New Microgrid.GNode(t, t.NullStatus, t.Specifications(0))
                Else
                    nodeTank = New Microgrid.GNode(t, t.NullStatus, Nothing)
                End If
                GetGoNode(nodeTank, True)
            Next
            If cbShowComplexOptions.Checked Then
                For Each dOpt In myMicrogrid.DesignOptions
                    Dim rOpt As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(dOpt)
                    If rOpt IsNot Nothing Then
                        For Each pair In rOpt.PropaneTankSelections
                            Dim pGN As Microgrid.GNode = Nothing
                            Dim t As PropaneTank = pair.Key
                            Dim tSpec As PropaneTankSpec = pair.Value
                            If Not tSpec.IsNull Then
                                pGN = New Microgrid.GNode(t, t.NullStatus, tSpec)
                                GetGoNode(pGN, True)
                            End If
                        Next
                    End If
                Next
            End If
        Else
            For Each pair In _mgr.AllPropaneTankInfo
                Dim pGN = New Microgrid.GNode(pair.Key, If(pair.Value.First Is Nothing, 0, pair.Value.First.NullStatus), pair.Value)
                GetGoNode(pGN, True)
            Next
        End If

        If _mgr Is Nothing Then
            For Each b As Bus In myMicrogrid.Busses
                For Each gen In b.PropaneGenerators
                    Dim G = GetGoNode(gen)
                    If G IsNot Nothing Then
                        For Each t In gen.Tanks
                            Dim T2 = GetGoNode(t)
                            If T2 IsNot Nothing Then
                                CreatePropaneFuelLine(G, T2)
                            End If
                        Next
                    End If
                Next
            Next
            If cbShowComplexOptions.Checked Then
                For Each dOpt In myMicrogrid.DesignOptions
                    Dim rOpt As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(dOpt)
                    If rOpt IsNot Nothing Then
                        For Each gen In rOpt.PropaneGenerators(False)
                            Dim G = GetGoNode(gen)
                            If G IsNot Nothing Then
                                For Each t In gen.Tanks
                                    Dim T2 = GetGoNode(t)
                                    If T2 IsNot Nothing Then
                                        CreatePropaneFuelLine(G, T2)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        Else
            For Each bR In _mgr.BusRealizations
                For Each gen In bR.PropaneGenerators
                    Dim G = GetGoNode(gen)
                    If G IsNot Nothing Then
                        For Each t In gen.Tanks
                            Dim T2 = GetGoNode(t)
                            If T2 IsNot Nothing Then
                                CreatePropaneFuelLine(G, T2)
                            End If
                        Next
                    End If
                Next
            Next
        End If

    End Sub

    ''' <summary>
    ''' Thermal load nodes are built with a fixed status of 2 in every branch.
    ''' </summary>
    Private Sub LoadThermalLoadsToGraph()
        If _mgr Is Nothing Then
            For Each l As ThermalLoad In myMicrogrid.ThermalLoads
                Dim nodeL As New Microgrid.GNode(l, 2, Nothing)
                GetGoNode(nodeL, True)
            Next
            ' Unlike the tank routines, loads from the current design-option realizations are
            ' added whether or not the complex-options box is checked.
            For Each dOpt In myMicrogrid.DesignOptions
                Dim rOpt As MicrogridDesignOptionRealization = ucDesOptSelector.GetCurrentRealization(dOpt)
                If rOpt IsNot Nothing Then
                    For Each l As ThermalLoad In rOpt.ThermalLoads
                        Dim nodeL As New Microgrid.GNode(l, 2, Nothing)
                        GetGoNode(nodeL, True)
                    Next
                End If
            Next
        Else
            For Each pair In _mgr.AllThermalLoadInfo
                Dim nodeL As New Microgrid.GNode(pair.Key, 2, pair.Value)
                GetGoNode(nodeL, True)
            Next
        End If
        ' Each bus or realization hands over its three generator lists as delegates.
        ' MakeAllThermalLines invokes them straight away, so a lambda that captures dot or rOpt
        ' reads the current iteration's value.
        If _mgr Is Nothing Then
            For Each dot As Bus In myMicrogrid.Busses
                MakeAllThermalLines(
                    Function() dot.DieselGenerators,
                    Function() dot.NaturalGasGenerators,
                    Function() dot.PropaneGenerators)
            Next
            For Each dOpt In myMicrogrid.DesignOptions
                Dim rOpt = ucDesOptSelector.GetCurrentRealization(dOpt)
                If rOpt IsNot Nothing Then
                    MakeAllThermalLines(
                        Function() rOpt.DieselGenerators(False),
                        Function() rOpt.NaturalGasGenerators(False),
                        Function() rOpt.PropaneGenerators(False))
                End If
            Next
        Else
            For Each bR In _mgr.BusRealizations
                MakeAllThermalLines(
                    Function() bR.DieselGenerators,
                    Function() bR.NaturalGasGenerators,
                    Function() bR.PropaneGenerators)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the generic line builder once for each fuel type, in the order diesel, natural gas,
    ''' propane.
    ''' </summary>
    Private Sub MakeAllThermalLines(getDGs As Func(Of IEnumerable(Of DieselGenerator)), getNGs As Func(Of IEnumerable(Of NaturalGasGenerator)), getPGs As Func(Of IEnumerable(Of PropaneGenerator)))
        MakeThermalLines(Of DieselGeneratorSpec, DieselGenerator)(getDGs())
        MakeThermalLines(Of NaturalGasGeneratorSpec, NaturalGasGenerator)(getNGs())
        MakeThermalLines(Of PropaneGeneratorSpec, PropaneGenerator)(getPGs())
    End Sub
    ''' <summary>
    ''' The constraints tie each generator type to its own spec type, so a single routine serves all
    ''' three fuel types.
    ''' </summary>
    Private Sub MakeThermalLines(Of SpecT As {FossilGeneratorSpec, IVoltageNode}, GenT As FossilGenerator(Of SpecT))(gens As IEnumerable(Of GenT))
        For Each gen In gens
            MakeThermalLine(Of SpecT, GenT)(gen)
        Next
    End Sub
    ''' <summary>
    ''' A thermal line is drawn only when the generator has a node, has a ThermalLoad, and that load
    ''' also has a node; in every other case nothing happens.
    ''' </summary>
    Private Sub MakeThermalLine(Of SpecT As {FossilGeneratorSpec, IVoltageNode}, GenT As FossilGenerator(Of SpecT))(gen As GenT)
        Dim G As MDTGoNode = GetGoNode(gen, False)
        If G IsNot Nothing AndAlso gen.ThermalLoad IsNot Nothing Then
            Dim LD As MDTGoNode = GetGoNode(gen.ThermalLoad, False)
            If LD IsNot Nothing Then
                CreateThermalLine(G, LD)
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns the model object behind a diagram element by testing GoNode, then GoLink, then
    ''' MDTGoGroupBox (which yields its NodeGroup), in that order; any other object, or Nothing,
    ''' gives Nothing.
    ''' </summary>
    Private Shared Function GetUserObject(fromObj As GoObject) As Object
        Dim fromN = TryCast(fromObj, GoNode)
        If fromN IsNot Nothing Then
            Return fromN.UserObject
        Else
            Dim fromL = TryCast(fromObj, GoLink)
            If fromL IsNot Nothing Then
                Return fromL.UserObject
            Else
                Dim fromGB = TryCast(fromObj, MDTGoGroupBox)
                If fromGB IsNot Nothing Then
                    Return fromGB.NodeGroup
                End If
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Each layout menu item stores its style in _resetLayout and then runs the
    ''' reset-node-locations handler with the same sender and arguments.
    ''' </summary>
    Private Sub tsMenuLayeredLayout_Click(sender As Object, e As EventArgs) Handles tsMenuLayeredLayout.Click
        _resetLayout = MDTGoView.LayoutStyle.Layered
        tsbItemResetNodeLocs_Click(sender, e)
    End Sub
    Private Sub tsMenuDirectedLayout_Click(sender As Object, e As EventArgs) Handles tsMenuDirectedLayout.Click
        _resetLayout = MDTGoView.LayoutStyle.ForceDirected
        tsbItemResetNodeLocs_Click(sender, e)
    End Sub
    Private Sub tsMenuTreeLayout_Click(sender As Object, e As EventArgs) Handles tsMenuTreeLayout.Click
        _resetLayout = MDTGoView.LayoutStyle.Tree
        tsbItemResetNodeLocs_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Lays the document out with _resetLayout; when _repositionOnRebuild is False, nodes are
    ''' afterwards put back at their stored entity locations.
    ''' </summary>
    Private Sub PerformLayout()
        gvDiagram.LayoutDocument(_resetLayout, _repositionOnRebuild)
        If Not _repositionOnRebuild Then
            ' A throwaway NullUndoPack is handed to OnMoveComplete for these moves, which the code
            ' makes rather than the user.
            Dim undo = New Common.Undoing.NullUndoPack("", True)
            For Each n In _existingGoObjects.Values
                Dim n2 = TryCast(n, MDTGoNode)
                If n2 IsNot Nothing Then
                    ' Only nodes whose EntityLocation still equals NULL_LOC get OnMoveComplete.
                    ' This pass runs before the loop below, so those nodes are handled before
                    ' every node is moved to its EntityLocation.
                    If n2.EntityLocation = NULL_LOC Then
                        n2.OnMoveComplete(undo)
                    End If
                End If
            Next
            For Each n In _existingGoObjects.Values
                Dim n2 = TryCast(n, MDTGoNode)
                If n2 IsNot Nothing Then
                    ' Location is written only when it differs from EntityLocation, so nodes
                    ' already in place are not moved.
                    If n2.Location <> n2.EntityLocation Then
                        n2.Location = n2.EntityLocation
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Reassigns ports on every link attached to the given node.
    ''' </summary>
    Private Sub AdjustLinePorts(n As GoNode)
        For Each l In n.Links
            AdjustLinePorts(l)
        Next
    End Sub
    ''' <summary>
    ''' The to-end gets the port of toN that faces fromN, and the from-end gets the port that
    ''' MDTGoNode.OppositePort pairs with that number; a link with either end not an MDTGoNode is
    ''' left unchanged.
    ''' </summary>
    Private Sub AdjustLinePorts(link As IGoLink)
        Dim toN = TryCast(link.ToNode, MDTGoNode)
        Dim fromN = TryCast(link.FromNode, MDTGoNode)
        If toN IsNot Nothing AndAlso fromN IsNot Nothing Then
            Dim pNum = DeterminePort(toN, fromN)
            link.ToPort = toN.GetPort(pNum)
            link.FromPort = fromN.GetPort(MDTGoNode.OppositePort(pNum))
        End If
    End Sub
    ''' <summary>
    ''' Returns a port 0 to 7 on n1 facing n2, read from the angle between the two centres. Ports
    ''' run clockwise from 0 at the top: 2 is right, 4 bottom, 6 left, and odd numbers are
    ''' diagonals. The left and right bands are 90 degrees wide, the top and bottom bands 45, and
    ''' each diagonal 22.5.
    ''' </summary>
    Private Shared Function DeterminePort(n1 As MDTGoNode, n2 As MDTGoNode) As Integer
        'Use mathematic trickery to determine the closest link port to rectangle N2, based off of the edges of rectangle N1.
        Dim x1 = n1.Position.X + n1.Size.Width / 2
        Dim y1 = n1.Position.Y + n1.Size.Height / 2
        Dim x2 = n2.Position.X + n2.Size.Width / 2
        Dim y2 = n2.Position.Y + n2.Size.Height / 2
        ' dY is taken as y1 - y2 because screen Y grows downward, which makes theta count
        ' counterclockwise with up as positive.
        Dim dX = x2 - x1
        Dim dY = y1 - y2
        Dim d = Math.Sqrt(dX * dX + dY * dY)
        Dim theta = Math.Acos(Math.Max(Math.Min(dX / d, 1), -1)) 'Due to rounding errors, dX/d might end up being incorrect; make sure it's low-bounded by -1 and up-bounded by 1, or else we can end up getting NaN results (out of the Math.ACos domain).
        ' Acos only gives 0 to pi, so a target below n1 (negative dY) is mirrored into pi to 2 pi.
        ' For example, n2 directly below at (0,10) from (0,0) gives theta pi/2, mirrored to 1.5
        ' pi, which is port 4; n2 at (10,-10) gives theta pi/4, which is port 1.
        If dY < 0 Then
            theta = 2 * Math.PI - theta
        End If

        ' Bands are tested in increasing angle. If both centres coincide, d is 0 and theta is NaN,
        ' so every test fails and the final Else returns 2.
        If theta < Math.PI / 4 Then
            Return 2
        ElseIf theta < 0.375 * Math.PI Then
            Return 1
        ElseIf theta < 0.625 * Math.PI Then
            Return 0
        ElseIf theta < 0.75 * Math.PI Then
            Return 7
        ElseIf theta < 1.25 * Math.PI Then
            Return 6
        ElseIf theta < 1.375 * Math.PI Then
            Return 5
        ElseIf theta < 1.625 * Math.PI Then
            Return 4
        ElseIf theta < 1.75 * Math.PI Then
            Return 3
        Else
            Return 2
        End If
    End Function
    ''' <summary>
    ''' Re-ports every link in the document with updates suspended. If a caller had already
    ''' suspended updates, the flag is left as it was both before and after, so this method does not
    ''' end that outer suspension.
    ''' </summary>
    Private Sub AdjustLinePorts()
        Dim doc = gvDiagram.Document
        Dim pauseState = doc.SuspendsUpdates
        If Not pauseState Then
            doc.SuspendsUpdates = True
        End If
        Try
            For Each l In doc
                Dim link = TryCast(l, GoLink)
                If link IsNot Nothing Then
                    AdjustLinePorts(link)
                End If
            Next
        Finally
            If Not pauseState Then
                doc.SuspendsUpdates = False
            End If
        End Try
    End Sub
    ''' <summary>
    ''' One ignore set is shared by all links in the document, so links recorded in it while
    ''' handling one link carry over to the rest; 40 is only the initial capacity.
    ''' </summary>
    Private Sub ManageDuplicateLinePorts()
        Dim ignoreLinks = New Common.Collections.HashSet(Of IGoLink)(40)
        For Each l In gvDiagram.Document
            Dim link = TryCast(l, GoLink)
            If link IsNot Nothing Then
                ManageDuplicateLinePorts(link, ignoreLinks)
            End If
        Next
    End Sub
    ''' <summary>
    ''' For a single link, the method starts with an empty ignore set of its own.
    ''' </summary>
    Private Sub ManageDuplicateLinePorts(link As GoLink)
        ManageDuplicateLinePorts(link, New Common.Collections.HashSet(Of IGoLink)(10))
    End Sub
End Class
