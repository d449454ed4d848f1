Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input
Imports C1.Win.C1SuperTooltip
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Application.GUI
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.CustomControls
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Distributions.GUI
Imports Common.Entities
Imports Common.Entities.UtilFuncs
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Exceptions.UtilFuncs
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Logging.UtilFuncs
Imports Common.Serialization
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Units.Managed
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Northwoods.Go

''' <summary>
''' Holder for shared helpers only. The private constructor at the end of the class stops anyone
''' creating an instance.
''' </summary>
Public NotInheritable Class UtilFuncs

#Region "Diagramming"

    ''' <summary>
    ''' Resizes all the <see cref="GoHandle"/> objects of the given <see cref="GoObject"/> that
    ''' are in the indicated <see cref="GoView"/>.
    ''' </summary>
    ''' <param name="forObj">the GoObject whose handles are to be resized</param>
    ''' <param name="inView">the view to use in finding the handles</param>
    ''' <param name="toSize">the desired width or height for each of the selected handles, in
    ''' document coordinates.</param>
    ''' <remarks>This method <em>is not undoable</em>.</remarks>
    Public Shared Sub ResizeAllHandles(forObj As GoObject, inView As GoView, toSize As SizeF)
        ' The size is set directly, so the change bypasses any undo pack.
        For Each h In FindAllHandles(forObj, inView)
            h.Size = toSize
        Next
    End Sub

    ''' <summary>
    ''' Gets all the <see cref="GoHandle"/> objects for the given <see cref="GoObject"/> that
    ''' are shown in the given <see cref="GoView"/>.
    ''' </summary>
    ''' <param name="forObj">the GoObject whose GoHandles are to be returned</param>
    ''' <param name="inView">the view to search for the GoHandles in</param>
    ''' <returns>a list containing each of the matching GoHandles</returns>
    Public Shared Function FindAllHandles(forObj As GoObject, inView As GoView) As IEnumerable(Of GoHandle)
        ' Probes the eight usual handle positions, clockwise from the top-left: four corners
        ' and four edge midpoints. At most eight handles can be found.
        Dim retval As New List(Of GoHandle)(8)
        Dim midX = (forObj.Right + forObj.Left) / 2.0F
        Dim midY = (forObj.Bottom + forObj.Top) / 2.0F

        ' A position with no handle under it is skipped, so the result may hold fewer than
        ' eight.
        Dim tmp = FindHandle(New PointF(forObj.Left, forObj.Top), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(midX, forObj.Top), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(forObj.Right, forObj.Top), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(forObj.Right, midY), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(forObj.Right, forObj.Bottom), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(midX, forObj.Bottom), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(forObj.Left, forObj.Bottom), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        tmp = FindHandle(New PointF(forObj.Left, midY), inView)
        If tmp IsNot Nothing Then retval.Add(tmp)

        Return retval
    End Function

    ''' <summary>
    ''' Finds the <see cref="GoHandle"/> in the given view that is present at the given point.
    ''' </summary>
    ''' <param name="atPt">the point to check for a GoHandle</param>
    ''' <param name="inView">the view to do searching in</param>
    ''' <returns>the GoHandle at the indicated point in the given view, if one is found; 
    ''' otherwise, <b>Nothing</b>/<b>null</b>.</returns>
    Public Shared Function FindHandle(atPt As PointF, inView As GoView) As GoHandle
        ' Nothing when the point is empty or the object there is not a GoHandle.
        Dim retval = TryCast(inView.PickObject(False, True, atPt, True), GoHandle)
        Return retval
    End Function

    ''' <summary>
    ''' Finds the <see cref="GoHandle"/> present at the given point and resizes it.
    ''' </summary>
    ''' <param name="atPt">the point to check for a GoHandle</param>
    ''' <param name="inView">the view to find the GoHandle within</param>
    ''' <param name="newSize">the desired size for the found handle, in document
    ''' coordinates.</param>
    ''' <remarks>This method <em>is not undoable</em>.</remarks>
    Public Shared Sub ResizeHandle(atPt As PointF, inView As GoView, newSize As SizeF)
        Dim h = FindHandle(atPt, inView)
        If h IsNot Nothing Then
            h.Size = newSize
        End If
    End Sub

    ''' <summary>
    ''' Executes a "radial" scale operation on <see cref="GoObject">objects</see> in a
    ''' <see cref="GoView"/>.  A "radial" scaling alters the relative <em>distance</em> from
    ''' the center of the diagram for the objects in question, but not their relative positions
    ''' in the direction away from the center.
    ''' </summary>
    ''' <param name="objects">the non-<b>Nothing</b><c>/<b>null</b></c> enumerable collection of
    ''' objects that are to be scaled</param>
    ''' <param name="view">the view in which the <paramref name="objects"/> are present</param>
    ''' <param name="distScaleFunc">the <see cref="Func(Of Double, Double)">function</see> to
    ''' use in changing the <em>distance</em> of an object to the diagram center</param>
    ''' <param name="centroidFunc">the <see cref="Func(Of PointF)">function</see> to use in
    ''' finding the diagram center</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which details of changes
    ''' can be stored so that they can be un-done</param>
    ''' <param name="moveNodesOnly">If <b>True</b>, then the <see cref="GoObject.Location">
    ''' Location</see> of the indicated <paramref name="objects"/> will be changed to
    ''' effectuate the scale.  If <b>False</b>, the location of the <see cref="MDTGoNode.GetEntity">
    ''' entity</see> of the indicated <paramref name="objects"/> (in the case of
    ''' <see cref="MDTGoNode">nodes</see>) or the <see cref="NodeGroup"/> (in the case of
    ''' <see cref="MDTGoGroupBox">group boxes</see>) will be changed to scale.</param>
    Public Shared Sub ExecuteRadialScale(objects As IEnumerable(Of GoObject), view As GoView,
                                    distScaleFunc As Func(Of Double, Double),
                                    Optional centroidFunc As Func(Of PointF) = Nothing,
                                    Optional undos As IUndoPack = Nothing,
                                    Optional moveNodesOnly As Boolean = False)
        ' A NullUndoPack is used when none is given, so the undoable Location and Size setters
        ' below always receive a pack.
        If undos Is Nothing Then undos = New NullUndoPack(String.Empty)
        If centroidFunc Is Nothing Then
            ' By default the centre is the midpoint of the node extents. It is evaluated once,
            ' before any object moves, so earlier moves do not shift the centre used for later
            ' objects.
            centroidFunc = Function() view.ConvertViewToDoc(PointF2Point(FindCentroid(objects, view)))
        End If

        Dim centroid = centroidFunc()
        Dim diagCenterX = centroid.X
        Dim diagCenterY = centroid.Y
        For Each obj In objects
            ' Links are not moved directly.
            If TypeOf obj Is IGoLink Then
                ' Skip these
                Continue For
            End If

            Dim orig = obj.Location
            ' The angle is measured about the centroid against the horizontal line through the
            ' centroid's Y. Cosine and sine below therefore reproduce the original direction.
            ' Example: centroid (0, 0) and an object at (3, 4) give distance 5 and an angle of
            ' about 0.927 rad. A doubling function turns 5 into 10, and the new location is
            ' (6, 8).
            Dim angle = ComputeAngle(centroid, orig, diagCenterY)
            Dim dist = ComputeDistance(centroid, orig)
            Dim scaledDist = distScaleFunc(dist)
            ' Only the distance from the centroid changes; the direction does not, so objects
            ' move along rays through the centroid.
            Dim x = CSng(diagCenterX + (scaledDist * Math.Cos(angle)))
            Dim y = CSng(diagCenterY + (scaledDist * Math.Sin(angle)))

            '' Move the node or node group
            Dim goNode = TryCast(obj, MDTGoNode)
            If goNode IsNot Nothing Then
                ' moveNodesOnly moves only the diagram object and bypasses the undo pack.
                ' Otherwise the model entity is moved through the pack. A node whose entity is
                ' not an INode stays where it is.
                If moveNodesOnly Then
                    goNode.Location = New PointF(x, y)
                Else
                    Dim n = TryCast(goNode.GetEntity(), INode)
                    If n IsNot Nothing Then
                        n.Location(undos) = New PointF(x, y)
                    End If
                End If
            End If

            Dim gb = TryCast(obj, MDTGoGroupBox)
            ' The group box's width and height go through the same function as the distances.
            ' They are then rounded to Integer with CInt, which rounds halves to even (2.5
            ' becomes 2).
            If gb IsNot Nothing Then
                ' Find what the new location and size will need to be
                Dim newWidth As Integer = CInt(distScaleFunc(gb.Width))
                Dim newHeight As Integer = CInt(distScaleFunc(gb.Height))
                If moveNodesOnly Then
                    ' Move the GoGroupBox
                    gb.Location = New PointF(x, y)

                    ' Resize the GoGroupBox
                    gb.Size = New SizeF(newWidth, newHeight)
                Else
                    ' Move and resize the NodeGroup
                    gb.NodeGroup.Location(undos) = New PointF(x, y)
                    gb.NodeGroup.Size(undos) = New Size(newWidth, newHeight)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Executes a "rectilinear" scale operation on <see cref="GoObject">objects</see> in a
    ''' <see cref="GoView"/>.
    ''' </summary>
    ''' <param name="objects">the non-<b>Nothing</b>/<b>null</b> enumerable collection of
    ''' objects that are to be scaled</param>
    ''' <param name="view">the view in which the <paramref name="objects"/> are present</param>
    ''' <param name="xScaleFunc">the <see cref="Func(Of Double, Double)">function</see> to 
    ''' use in changing the <em>x-location</em> of the indicated 
    ''' <paramref name="objects"/> with respect to the <paramref name="baseLocFunc"/></param>
    ''' <param name="yScaleFunc">the <see cref="Func(Of Double, Double)">function</see> to 
    ''' use in changing the <em>y-location</em> of the indicated 
    ''' <paramref name="objects"/> with respect to the <paramref name="baseLocFunc"/></param>
    ''' <param name="baseLocFunc">the <see cref="Func(Of PointF)">function</see> that
    ''' identifies the base document location from which the scaling will occur</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which details of changes
    ''' can be stored so that they can be un-done</param>
    ''' <param name="moveNodesOnly">If <b>True</b>, then the <see cref="GoObject.Location">
    ''' Location</see> of the indicated <paramref name="objects"/> will be changed to
    ''' effectuate the scale.  If <b>False</b>, the location of the <see cref="MDTGoNode.GetEntity">
    ''' entity</see> of the indicated <paramref name="objects"/> (in the case of
    ''' <see cref="MDTGoNode">nodes</see>) or the <see cref="NodeGroup"/> (in the case of
    ''' <see cref="MDTGoGroupBox">group boxes</see>) will be changed to scale.</param>
    Public Shared Sub ExecuteRectilinearScale(objects As IEnumerable(Of GoObject), view As GoView,
                                              xScaleFunc As Func(Of Double, Double),
                                              yScaleFunc As Func(Of Double, Double), baseLocFunc As Func(Of PointF),
                                              Optional undos As IUndoPack = Nothing, Optional moveNodesOnly As Boolean = False)
        If undos Is Nothing Then undos = New NullUndoPack(String.Empty)

        ' The base point is read once, before any object moves.
        Dim basePoint As PointF = baseLocFunc()
        Dim baseX = basePoint.X
        Dim baseY = basePoint.Y
        For Each obj In objects
            If TypeOf obj Is IGoLink Then
                ' Skip these
                Continue For
            End If

            Dim orig = obj.Location
            ' Offsets from the base point are scaled per axis and added back to it. Example:
            ' base (100, 100), an object at (150, 80), and a doubling function on both axes.
            ' The offsets 50 and -20 become 100 and -40, giving (200, 60).
            Dim delX = xScaleFunc(orig.X - baseX)
            Dim delY = yScaleFunc(orig.Y - baseY)
            Dim x = CSng(baseX + delX)
            Dim y = CSng(baseY + delY)

            '' Move the node or node group
            Dim goNode = TryCast(obj, MDTGoNode)
            If goNode IsNot Nothing Then
                If moveNodesOnly Then
                    goNode.Location = New PointF(x, y)
                Else
                    Dim n = TryCast(goNode.GetEntity(), INode)
                    If n IsNot Nothing Then
                        n.Location(undos) = New PointF(x, y)
                    End If
                End If
            End If

            Dim gb = TryCast(obj, MDTGoGroupBox)
            ' Here the group box size stays in Single, so it is not rounded to whole units as
            ' in the radial scale.
            If gb IsNot Nothing Then
                ' Set the new relative location
                Dim newWidth As Single = CSng(xScaleFunc(gb.Width))
                Dim newHeight As Single = CSng(yScaleFunc(gb.Height))
                If moveNodesOnly Then
                    ' Move the GoGroupBox
                    gb.Location = New PointF(x, y)

                    ' Resize the GoGroupBox
                    gb.Size = New SizeF(newWidth, newHeight)
                Else
                    ' Move and resize the NodeGroup
                    gb.NodeGroup.Location(undos) = New PointF(x, y)
                    gb.NodeGroup.Size(undos) = New SizeF(newWidth, newHeight)
                End If
            End If
        Next
    End Sub

#End Region

#Region "Plugins"

    Public Shared Function GetGlobalPluginFolder() As String
        Const regKey As String = "SOFTWARE\Dravotix National Laboratories\Microgrid Design Toolkit"
        ' The key is opened read-only under HKEY_LOCAL_MACHINE. Nothing is returned when the
        ' key does not exist.
        Using key = My.Computer.Registry.LocalMachine.OpenSubKey(regKey, False)
            If key Is Nothing Then
                Return Nothing
            End If
            ' TryCast gives Nothing when the value is missing or is not a string.
            Dim pluginDir = TryCast(key.GetValue("mdt_pvlib_plugin_folder"), String)
            Return pluginDir
        End Using
    End Function

    Public Shared Function HavePVLibPlugin() As Boolean
        Dim pluginExe = GetPVLibExe()
        ' True only if a folder is configured and the executable exists there.
        Return (pluginExe IsNot Nothing) AndAlso System.IO.File.Exists(pluginExe)
    End Function

    Public Shared Function GetPVLibExe() As String
        Dim pluginDir = GetGlobalPluginFolder()
        If pluginDir Is Nothing Then Return Nothing
        ' The path is built even if the file does not exist; HavePVLibPlugin is the one that
        ' checks.
        Return System.IO.Path.Combine(pluginDir, "MDT-PVLIB.exe")
    End Function

#End Region

#Region "Grids"

    ''' <summary>
    ''' Sets the row style of rows at given index(es) in the given C1FlexGrid 
    ''' </summary>
    ''' <param name="propGrid">The grid to set styles on.</param>
    ''' <param name="catStyles">The collection of category styles to use, with each index
    ''' being the style to use for rows of categorical level index</param>
    ''' <remarks>Setting this to C1FlexGrid after binding will clear out binding of cells in 
    ''' those rows. These rows should only be used for displaying categorical data.</remarks>
    Public Shared Sub SetPropertyGridRowStyles(propGrid As C1FlexGrid, catStyles As List(Of CellStyle), Optional ignoreValueRows As Boolean = False)
        ' Painting is suspended for the loop and resumed at the end.
        propGrid.BeginUpdate()
        For Each gridRow As Row In propGrid.Rows
            If gridRow.Index >= propGrid.Rows.Fixed Then
                Dim style As CellStyle = propGrid.Styles.Normal
                Dim userData As Object = gridRow.UserData
                Dim propEntry As PropertyEntry = TryCast(userData, PropertyEntry)

                ' Only set category styles if the ignoreValueRows option is false or this is not 
                ' a property row.
                If gridRow.IsNode AndAlso gridRow.Node.FirstChild IsNot Nothing Then
                    ' Only nodes with children are categories, and leaf rows stay Normal. With
                    ' ignoreValueRows set, only rows with no Value take a category style.
                    If (Not ignoreValueRows) OrElse (propEntry.Value Is Nothing) Then
                        ' Category styles cover levels 0 to 5, and deeper categories keep
                        ' Normal. catStyles needs an entry for every level up to 5 that
                        ' occurs.
                        If gridRow.Node.Level < 6 Then
                            style = catStyles(gridRow.Node.Level)
                        End If
                    End If
                End If

                ' Nested rows take the style on the Name cell only. Level-0 rows and non-node
                ' rows take it across the whole row.
                If gridRow.IsNode AndAlso gridRow.Node.Level > 0 Then
                    propGrid.SetCellStyle(gridRow.Index, propGrid.Cols("Name").Index, style)
                Else
                    gridRow.Style = style
                End If
            End If
        Next
        propGrid.EndUpdate()
    End Sub

#End Region

    ''' <summary>
    ''' Places the given <see cref="ToolStrip"/> into the toolbar area of the given form on the 
    ''' right-most edge.
    ''' </summary>
    ''' <param name="strip">A <see cref="ToolStrip"/> to place into the toolbar area of the given form on the 
    ''' right-most edge.</param>
    ''' <param name="topForm">A form with a top <see cref="ToolStripPanel"/></param>
    Public Shared Sub PlaceToolStripRightMost(strip As ToolStrip, topForm As frmBase)
        Dim constrPnl = topForm.TopToolStripPanel
        ' Only controls whose exact type is ToolStrip count; subclasses of ToolStrip are
        ' ignored.
        Dim lastControl = FindRightmostChild(constrPnl, Function(c) c.[GetType]() Is GetType(ToolStrip))
        strip.Parent = constrPnl
        ' The strip goes 3 pixels to the right of the rightmost strip, level with its top.
        strip.Location = New Point(lastControl.Right + 3, lastControl.Top)
    End Sub

    ''' <summary>
    ''' Finds the right-most child on the given container that satisfies the given condition.
    ''' </summary>
    ''' <param name="inCont">A container to find the right-most child control on</param>
    ''' <param name="tester">A <see cref="Func(Of Control, Boolean)"/> specifying the condition
    ''' to meet for making a control a candidate for the right-most child.  If <c>TRUE</c>, 
    ''' then the tested control is a candidate; if <c>FALSE</c>, the tested control is not.  
    ''' <b>Nothing</b><c>/<b>null</b></c> indicates to use all children as candidates.</param>
    ''' <returns>The right-most child of the given control; <b>Nothing</b>/<b>null</b> if no
    ''' children currently exist; <b>Nothing</b>/<b>null</b> if no children meet the testing
    ''' criteria.</returns>
    Public Shared Function FindRightmostChild(inCont As Control, Optional tester As Func(Of Control, Boolean) = Nothing) As Control
        If inCont.Controls.Count = 0 Then Return Nothing
        If tester Is Nothing Then tester = Function(c) True

        Dim i As Integer = 0
        Dim lastControl As Control = Nothing

        ' Find the first valid control.
        For i = 0 To inCont.Controls.Count - 1
            Dim c = inCont.Controls(i)
            ' The first match sets the starting point. If nothing matches, i ends at Count,
            ' the second loop does not run, and Nothing is returned.
            If tester(c) Then
                lastControl = c
                Exit For
            End If
        Next

        ' Make sure all the other controls are farther to the right than the first valid
        ' control.
        For i = i To inCont.Controls.Count - 1
            Dim c = inCont.Controls(i)
            ' The strict comparison keeps the earliest of several controls that share the same
            ' right edge.
            If tester(c) AndAlso c.Right > lastControl.Right Then
                lastControl = c
            End If
        Next

        Return lastControl
    End Function

    ''' <summary>
    ''' Computes the axis-aligned bounding rectangle, in document coordinates, of a collection
    ''' of <see cref="GoObject">diagram objects</see>.
    ''' </summary>
    ''' <param name="forCol">the <see cref="GoObject">diagram objects</see>, in document
    ''' coordinates, for which the bounding rectangle is to be computed</param>
    ''' <returns>a <see cref="RectangleF"/> giving the axis-aligned bounding rectangle, in
    ''' document coordinates, containing all of the indicated <paramref name="forCol">diagram
    ''' objects</paramref></returns>
    ''' <remarks>at present, this method examines only the bounds of the objects; it assumes
    ''' that any non-orthogonal rotation angle has been factored into the bounds</remarks>
    Public Shared Function ComputeBounds(forCol As IEnumerable(Of GoObject)) As RectangleF
        Dim minX As Single = Single.MaxValue
        Dim maxX As Single = Single.MinValue
        Dim minY As Single = Single.MaxValue
        Dim maxY As Single = Single.MinValue

        For Each o In forCol
            Dim oBounds As RectangleF = o.Bounds
            minX = Math.Min(oBounds.X, minX)
            maxX = Math.Max(oBounds.X + oBounds.Width, maxX)
            minY = Math.Min(oBounds.Y, minY)
            maxY = Math.Max(oBounds.Y + oBounds.Height, maxY)
        Next

        ' With an empty collection the seeds are never replaced, and width and height overflow
        ' to negative infinity. At least one object is needed for a usable rectangle.
        Return New RectangleF(minX, minY, maxX - minX, maxY - minY)
    End Function

    Public Shared Function FindConnectedElectricLine(toNode As MDTGoNode) As Line
        ' Returns the line of the first electric link in the node's link order; other kinds of
        ' link are ignored.
        For Each gl In toNode.Links
            Dim egl = TryCast(gl, ElectricLineDiagramLink)
            If egl IsNot Nothing Then Return egl.Line
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks out from the remaining end of a broken link along each broken path and returns the
    ''' first terminal reached. Returns Nothing if the disconnected end is a Node, the link is
    ''' not an electric line, or no terminal is reached.
    ''' </summary>
    Public Shared Function FindRemainingAssetNode(rli As MDTGoLink.RelinkInfo, brokenPaths As IEnumerable(Of Path)) As IMicrogridNode
        ' A disconnected Node returns Nothing straight away.
        If TypeOf rli.DisconnectedEntity Is Node Then Return Nothing
        Dim remEnt = rli.RemainingEntity

        ' Find the line corresponding to the broken link
        Dim rliLine = TryCast(rli.Link, ElectricLineDiagramLink)?.Line
        ' Nothing here means the link is not an ElectricLineDiagramLink, so there is no line
        ' to trace.
        If rliLine Is Nothing Then Return Nothing

        ' Find which path the line was contained on.
        For Each brokenPath In brokenPaths
            ' Collect everything that's connected; if the search backtracks or finds a terminal 
            ' before finding all the lines, then the terminal must be on the asset side of the
            ' broken link.
            Dim connLines As New UIDHashSet(Of Line)(brokenPath.Lines.Count) From {
                rliLine
            }

            '' Now search the path to find the link
            Dim mgNode = TryCast(remEnt, IMicrogridNode)
            ' prevNode detects a pass over the lines that found no new node. The loop then
            ' stops instead of scanning the same lines again.
            Dim prevNode As Object = Nothing
            ' Each line adds at most two nodes, hence a capacity of twice the line count.
            Dim connNodes As New UIDHashSet(Of IMicrogridNode)(brokenPath.Lines.Count * 2) From {mgNode}
            ' The loop stops on a terminal, on a pass with no progress, or once every line of
            ' the path is visited. If the starting node is itself a terminal, that path gives
            ' no answer and the next path is tried.
            While prevNode IsNot mgNode AndAlso (Not mgNode.IsTerminal) AndAlso connLines.Count < brokenPath.Lines.Count
                prevNode = mgNode
                For Each ln In brokenPath.Lines
                    If connLines.Contains(ln) Then Continue For
                    If (connNodes.Contains(ln.FirstNode) OrElse connNodes.Contains(ln.SecondNode)) Then
                        ' The walk moves to the endpoint not yet visited. If both ends are
                        ' already in the set, the second node is taken.
                        mgNode = If(connNodes.Contains(ln.FirstNode), ln.SecondNode, ln.FirstNode)
                        ' The first terminal reached is the answer, so the walk never passes
                        ' through a terminal.
                        If mgNode.IsTerminal Then
                            Return mgNode
                        End If
                        connLines.Add(ln)
                        connNodes.Add(mgNode)
                    End If
                Next
            End While
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Walks from the disconnected asset along each broken path. Reaching a Node (a bus) first
    ''' means the asset is on the bus side. Reaching a terminal first means it is not.
    ''' </summary>
    Public Shared Function IsDisconnectedAssetOnBusSideOfPath(rli As MDTGoLink.RelinkInfo, brokenPaths As IEnumerable(Of Path)) As Boolean
        Dim disConn = rli.DisconnectedEntity
        ' A disconnected Node counts as being on the bus side.
        If TypeOf disConn Is Node Then Return True
        Dim remEnt = rli.RemainingEntity

        ' Find the line corresponding to the broken link
        Dim rliLine As Line = TryCast(rli.Link, ElectricLineDiagramLink)?.Line
        ' With no electric line there is nothing to trace, so the answer is False.
        If rliLine Is Nothing Then Return False

        ' Find which path the line was contained on.
        For Each brokenPath In brokenPaths
            ' Collect everything that's connected; if the search finds a bus before a 
            ' terminal, then the disconnected asset is on the bus side of the broken link.
            Dim connLines As New UIDHashSet(Of Line)(brokenPath.Lines.Count) From {
                rliLine
            }

            '' Now search the path to find the link
            Dim mgNode As IMicrogridNode = TryCast(disConn, IMicrogridNode)
            Dim connNodes As New UIDHashSet(Of IMicrogridNode)(brokenPath.Lines.Count * 2) From {mgNode}
            Dim prevLineCnt As Integer = -1
            While prevLineCnt < connLines.Count AndAlso (Not mgNode.IsTerminal) AndAlso connLines.Count < brokenPath.Lines.Count
                prevLineCnt = connLines.Count
                For Each ln In brokenPath.Lines
                    If connLines.Contains(ln) Then Continue For
                    If (connNodes.Contains(ln.FirstNode) OrElse connNodes.Contains(ln.SecondNode)) Then
                        mgNode = If(connNodes.Contains(ln.FirstNode), ln.SecondNode, ln.FirstNode)
                        ' Node is tested before IsTerminal, so a node that is both counts as a
                        ' bus.
                        If TypeOf mgNode Is Node Then Return True
                        If mgNode.IsTerminal Then Return False
                        connLines.Add(ln)
                        connNodes.Add(mgNode)
                    End If
                Next
            End While
        Next

        Return False
    End Function

#Region "Drag & Drop"

    ''' <summary>
    ''' Retrieves the "specified" <see cref="DragDropEffects"/> of the given 
    ''' <see cref="DragEventArgs"/>
    ''' </summary>
    ''' <param name="evt">the <see cref="DragEventArgs"/> whose "requested" drop effect
    ''' is to be retrieved.</param>
    ''' <returns>requested drop effect of the given <paramref name="evt"/></returns>
    ''' <remarks>This method expects the <see cref="DragEventArgs.AllowedEffect"/> to include
    ''' the returned drop effect.  If this requirement is not met, this method will return
    ''' <see cref="DragDropEffects.None">None</see>.</remarks>
    Public Shared Function GetSpecifiedEffect(evt As DragEventArgs) As DragDropEffects
        Return GetSpecifiedEffect(evt.AllowedEffect, evt.KeyState)
    End Function

    ''' <summary>
    ''' Retrieves the "specified" <see cref="DragDropEffects"/> that may be allowed given the
    ''' indicated values.
    ''' </summary>
    ''' <param name="allowedEffects">the permissible <see cref="DragDropEffects"/> that can be
    ''' specified; only the "specified" <see cref="DragDropEffects"/> will be returned if it
    ''' is contained in <paramref name="allowedEffects"/></param>
    ''' <param name="keyState">the <see cref="DragEventArgs.KeyState">key state</see> used to
    ''' determine the requested <see cref="DragDropEffects"/></param>
    ''' <returns><b>None</b>, if the requested <see cref="DragDropEffects"/> is not one of the
    ''' <paramref name="allowedEffects"/>; otherwise, the requested <see cref="DragDropEffects"/>.
    ''' </returns>
    Public Shared Function GetSpecifiedEffect(allowedEffects As DragDropEffects, keyState As Integer) As DragDropEffects
        ' Bit 4 of KeyState is the Shift key in Windows Forms drag events. Shift asks for Copy
        ' and anything else asks for Link; Move is never asked for.
        Dim retval = If((keyState And 4) = 4, DragDropEffects.Copy, DragDropEffects.Link)
        ' A requested effect outside the allowed set becomes None; there is no fallback to the
        ' other effect.
        If Not allowedEffects.HasFlag(retval) Then Return DragDropEffects.None
        Return retval
    End Function

#End Region

#Region "Distribution Chooser Control"

    Private Shared Function UpdateLabelWithUnits(lab As String, units As String) As String
        ' The suffix is appended only when the label does not already end with it, so repeated
        ' calls leave a single suffix. Example: "Mean" becomes "Mean (hrs)" and stays that way
        ' on a second call.
        If Not lab.EndsWith(units) Then Return (lab & units)
        Return lab
    End Function

    ''' <summary>
    ''' Performs GUI Modification to allow labels with units appended to them for a 
    ''' <see cref="DistributionChooserControl"/> by changing the label texts.
    ''' </summary>
    Public Shared Sub ModifyDistributionChooserLabels(dcc As DistributionChooserControl, Optional units As String = "hrs")
        ' If the chooser is Nothing or has no current distribution, the labels are not
        ' changed.
        Dim dist = dcc?.CurrentDistribution
        If dist IsNot Nothing Then
            ModifyDistributionChooserLabels(dcc, dist.GetType, units)
        End If
    End Sub

    ''' <summary>
    ''' Performs GUI Modification to allow labels with units appended to them for a 
    ''' <see cref="DistributionChooserControl"/> by changing the label texts.
    ''' </summary>
    Public Shared Sub ModifyDistributionChooserLabels(dcc As DistributionChooserControl, newType As Type, Optional units As String = "hrs")
        ' The default units become the suffix " (hrs)".
        units = " (" & units & ")"
        ' newType must match exactly, so subclasses of these distribution types get no suffix.
        ' Each branch also checks the current input control and leaves the labels alone if
        ' that control is of a different type.
        If newType Is GetType(Exponential) Then
            Dim eic = TryCast(dcc.CurrentDistributionInputControl, ExponentialInputControl)
            If eic IsNot Nothing Then
                eic.ControlMean = True
                eic.LambdaFieldLabel = UpdateLabelWithUnits(eic.LambdaFieldLabel, units)
                eic.LocationFieldLabel = UpdateLabelWithUnits(eic.LocationFieldLabel, units)
            End If
        ElseIf newType Is GetType(Triangular) Then
            Dim tic = TryCast(dcc.CurrentDistributionInputControl, TriangularInputControl)
            If tic IsNot Nothing Then
                tic.LowerLimitFieldLabel = UpdateLabelWithUnits(tic.LowerLimitFieldLabel, units)
                tic.ModeFieldLabel = UpdateLabelWithUnits(tic.ModeFieldLabel, units)
                tic.UpperLimitFieldLabel = UpdateLabelWithUnits(tic.UpperLimitFieldLabel, units)
            End If
        ElseIf newType Is GetType(Uniform) Then
            Dim uic = TryCast(dcc.CurrentDistributionInputControl, UniformInputControl)
            If uic IsNot Nothing Then
                uic.LowerBoundFieldLabel = UpdateLabelWithUnits(uic.LowerBoundFieldLabel, units)
                uic.UpperBoundFieldLabel = UpdateLabelWithUnits(uic.UpperBoundFieldLabel, units)
            End If
        ElseIf newType Is GetType(Normal) Then
            Dim nic = TryCast(dcc.CurrentDistributionInputControl, NormalInputControl)
            If nic IsNot Nothing Then
                nic.MeanFieldLabel = UpdateLabelWithUnits(nic.MeanFieldLabel, units)
                nic.StandardDeviationFieldLabel = UpdateLabelWithUnits(nic.StandardDeviationFieldLabel, units)
            End If
        ElseIf newType Is GetType(LogNormal) Then
            Dim lnic = TryCast(dcc.CurrentDistributionInputControl, LogNormalInputControl)
            If lnic IsNot Nothing Then
                lnic.LocationFieldLabel = UpdateLabelWithUnits(lnic.LocationFieldLabel, units)
            End If
        ElseIf newType Is GetType(Fixed) Then
            Dim ftic = TryCast(dcc.CurrentDistributionInputControl, FixedInputControl)
            If ftic IsNot Nothing Then
                ftic.FixedFieldLabel = UpdateLabelWithUnits(ftic.FixedFieldLabel, units)
            End If
        End If
    End Sub

#End Region

#Region "Event Handler methods"

    ''' <summary>
    ''' Adds all of the "standard" list change event handlers for the named properties to the
    ''' given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance to which the event handlers are to be
    ''' subscribed</typeparam>
    ''' <param name="inst">the instances whose events are to be handled.</param>
    ''' <param name="listener">the listener that is to handle the events</param>
    ''' <param name="propNames">the names of the property that raise list change events</param>
    Public Shared Sub AddAllListChangeEvents(Of LT, IT)(inst As IT, listener As LT, ParamArray propNames() As String)
        For Each pname In propNames
            AddListChangeEvents(inst, listener, pname)
        Next
    End Sub

    ''' <summary>
    ''' Removes all of the "standard" list change event handlers for the named properties from the
    ''' given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance from which the event handlers are to be
    ''' unsubscribed</typeparam>
    ''' <param name="inst">the instance whose events are not to be handled.</param>
    ''' <param name="listener">the listener that is not to handle the events</param>
    ''' <param name="propNames">the names of the property that raise list change events</param>
    Public Shared Sub RemoveAllListChangeEvents(Of LT, IT)(inst As IT, listener As LT, ParamArray propNames() As String)
        For Each pname In propNames
            RemoveListChangeEvents(inst, listener, pname)
        Next
    End Sub

    ''' <summary>
    ''' Adds all of the "standard" value change event handlers for the named properties to the
    ''' given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance to which the event handlers are to be
    ''' subscribed</typeparam>
    ''' <param name="inst">the instance whose events are to be handled.</param>
    ''' <param name="listener">the listener that is to handle the events</param>
    ''' <param name="propNames">the names of the property that raise a value change event.</param>
    Public Shared Sub AddAllValueChangeEvents(Of LT, IT)(inst As IT, listener As LT, ParamArray propNames() As String)
        For Each pname In propNames
            AddValueChangeEvents(inst, listener, pname)
        Next
    End Sub

    ''' <summary>
    ''' Adds <i>all</i> of the value-change-related events for all the properties on the
    ''' instance that are affiliated with a prefixed Property as specified by the
    ''' <see cref="AffiliatedValueChangeEventAttribute"/> to the given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance to which the event handlers are to be
    ''' subscribed</typeparam>
    ''' <param name="inst">the instances whose events are to be handled.</param>
    ''' <param name="listener">the listener that is to handle the events</param>
    Public Shared Sub AddAllAffiliatedValueEvents(Of LT, IT)(inst As IT, listener As LT)
        ' Wires all three value events for every property name that
        ' VisitAllAffiliatedValueEvents reports for the instance.
        VisitAllAffiliatedValueEvents(Of IT)(inst, Sub(name) AddValueChangeEvents(inst, listener, name))
    End Sub

    ''' <summary>
    ''' Removes all of the "standard" value change event handlers for the named properties from the
    ''' given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance from which the event handlers are to be
    ''' unsubscribed</typeparam>
    ''' <param name="inst">the instance whose events are not to be handled.</param>
    ''' <param name="listener">the listener that is not to handle the events</param>
    ''' <param name="propNames">the names of the property that raise value change events</param>
    Public Shared Sub RemoveAllValueChangeEvents(Of LT, IT)(inst As IT, listener As LT, ParamArray propNames() As String)
        For Each pname In propNames
            RemoveValueChangeEvents(inst, listener, pname)
        Next
    End Sub

    ''' <summary>
    ''' Removes <i>all</i> of the value-change-related events for all the properties on the
    ''' instance that are affiliated with a prefixed Property as specified by the
    ''' <see cref="AffiliatedValueChangeEventAttribute"/> from the given instance.
    ''' </summary>
    ''' <typeparam name="LT">the type of the listener</typeparam>
    ''' <typeparam name="IT">the type of the instance from which the event handlers are to be
    ''' unsubscribed</typeparam>
    ''' <param name="inst">the instances whose events are not to be handled.</param>
    ''' <param name="listener">the listener that is not to handle the events</param>
    Public Shared Sub RemoveAllAffiliatedValueEvents(Of LT, IT)(inst As IT, listener As LT)
        VisitAllAffiliatedValueEvents(Of IT)(inst, Sub(name) RemoveValueChangeEvents(inst, listener, name))
    End Sub

    ''' <summary>
    ''' Adds all of the "standard" list change event handlers to the indicated listener.
    ''' </summary>
    ''' <param name="afterAdding">If <b>True</b>, adds an event handler for the 
    ''' "AfterAdding&lt;propName&gt;" event.</param>
    ''' <param name="added">If <b>True</b>, adds an event handler for the 
    ''' "Added&lt;propName&gt;" event.</param>
    ''' <param name="addCanceled">If <b>True</b>, adds an event handler for the 
    ''' "Add&lt;propName&gt;Canceled" event.</param>
    ''' <param name="afterMoving">If <b>True</b>, adds an event handler for the 
    ''' "AfterMoving&lt;propName&gt;" event.</param>
    ''' <param name="moved">If <b>True</b>, adds an event handler for the 
    ''' "Moved&lt;propName&gt;" event.</param>
    ''' <param name="moveCanceled">If <b>True</b>, adds an event handler for the 
    ''' "Move&lt;propName&gt;Canceled" event.</param>
    ''' <param name="afterRemoving">If <b>True</b>, adds an event handler for the 
    ''' "AfterRemoving&lt;propName&gt;" event.</param>
    ''' <param name="removed">If <b>True</b>, adds an event handler for the 
    ''' "Removed&lt;propName&gt;" event.</param>
    ''' <param name="removeCanceled">If <b>True</b>, adds an event handler for the 
    ''' "Remove&lt;propName&gt;Canceled" event.</param>
    Public Shared Sub AddListChangeEvents(Of LT, IT)(inst As IT, listener As LT, propName As String,
            Optional afterAdding As Boolean = True, Optional added As Boolean = True,
            Optional addCanceled As Boolean = True,
            Optional afterMoving As Boolean = True, Optional moved As Boolean = True,
            Optional moveCanceled As Boolean = True,
            Optional afterRemoving As Boolean = True, Optional removed As Boolean = True,
            Optional removeCanceled As Boolean = True)
        ' Event names are built from propName. Example: "Tanks" wires AfterAddingTanks,
        ' AddedTanks and AddTanksCanceled. The add, move and remove families share three
        ' handler names. The listener must provide methods named entity_AfterChangingProp,
        ' EntityChangePropEventForAll and entity_ChangePropCanceled.
        If afterAdding Then _
            AddEventHandler(inst, listener, "AfterAdding" & propName, "entity_AfterChangingProp", True, Nothing)
        If added Then _
            AddEventHandler(inst, listener, "Added" & propName, "EntityChangePropEventForAll", True, Nothing)
        If addCanceled Then _
            AddEventHandler(inst, listener, "Add" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterMoving Then _
            AddEventHandler(inst, listener, "AfterMoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If moved Then _
            AddEventHandler(inst, listener, "Moved" & propName, "EntityChangePropEventForAll", True, Nothing)
        If moveCanceled Then _
            AddEventHandler(inst, listener, "Move" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterRemoving Then _
            AddEventHandler(inst, listener, "AfterRemoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If removed Then _
            AddEventHandler(inst, listener, "Removed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If removeCanceled Then _
            AddEventHandler(inst, listener, "Remove" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub

    ''' <summary>
    ''' Removes all of the "standard" list change event handlers from the indicated listener.
    ''' </summary>
    Public Shared Sub RemoveListChangeEvents(Of LT, IT)(inst As IT, listener As LT, propName As String,
            Optional afterAdding As Boolean = True, Optional added As Boolean = True,
            Optional addCanceled As Boolean = True,
            Optional afterMoving As Boolean = True, Optional moved As Boolean = True,
            Optional moveCanceled As Boolean = True,
            Optional afterRemoving As Boolean = True, Optional removed As Boolean = True,
            Optional removeCanceled As Boolean = True)
        ' Pass the same flags that were used when adding, so exactly the handlers that were
        ' attached are detached.
        If afterAdding Then _
            RemoveEventHandler(inst, listener, "AfterAdding" & propName, "entity_AfterChangingProp", True, Nothing)
        If added Then _
            RemoveEventHandler(inst, listener, "Added" & propName, "EntityChangePropEventForAll", True, Nothing)
        If addCanceled Then _
            RemoveEventHandler(inst, listener, "Add" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterMoving Then _
            RemoveEventHandler(inst, listener, "AfterMoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If moved Then _
            RemoveEventHandler(inst, listener, "Moved" & propName, "EntityChangePropEventForAll", True, Nothing)
        If moveCanceled Then _
            RemoveEventHandler(inst, listener, "Move" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
        If afterRemoving Then _
            RemoveEventHandler(inst, listener, "AfterRemoving" & propName, "entity_AfterChangingProp", True, Nothing)
        If removed Then _
            RemoveEventHandler(inst, listener, "Removed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If removeCanceled Then _
            RemoveEventHandler(inst, listener, "Remove" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub

    ''' <summary>
    ''' Adds all of the "standard" value change event handlers to the indicated listener.
    ''' </summary>
    ''' <param name="afterChanging">If <b>True</b>, adds an event handler for the 
    ''' "AfterChanging&lt;propName&gt;" event.</param>
    ''' <param name="changed">If <b>True</b>, adds an event handler for the 
    ''' "Changed&lt;propName&gt;" event.</param>
    ''' <param name="changeCanceled">If <b>True</b>, adds an event handler for the 
    ''' "Change&lt;propName&gt;Canceled" event.</param>
    Public Shared Sub AddValueChangeEvents(Of LT, IT)(inst As IT, listener As LT, propName As String,
               Optional afterChanging As Boolean = True, Optional changed As Boolean = True, Optional changeCanceled As Boolean = True)
        ' Example: "Size" wires AfterChangingSize, ChangedSize and ChangeSizeCanceled to the
        ' same three handler names the list events use.
        If afterChanging Then _
            AddEventHandler(inst, listener, "AfterChanging" & propName, "entity_AfterChangingProp", True, Nothing)
        If changed Then _
            AddEventHandler(inst, listener, "Changed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If changeCanceled Then _
            AddEventHandler(inst, listener, "Change" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub

    ''' <summary>
    ''' Removes all of the "standard" value change event handlers from the indicated listener.
    ''' </summary>
    Public Shared Sub RemoveValueChangeEvents(Of LT, IT)(inst As IT, listener As LT, propName As String,
               Optional afterChanging As Boolean = True, Optional changed As Boolean = True, Optional changeCanceled As Boolean = True)
        If afterChanging Then _
            RemoveEventHandler(inst, listener, "AfterChanging" & propName, "entity_AfterChangingProp", True, Nothing)
        If changed Then _
            RemoveEventHandler(inst, listener, "Changed" & propName, "EntityChangePropEventForAll", True, Nothing)
        If changeCanceled Then _
            RemoveEventHandler(inst, listener, "Change" & propName & "Canceled", "entity_ChangePropCanceled", True, Nothing)
    End Sub

#End Region

#Region "LocationAlignment"

    ''' <summary>
    ''' Finds the center for all of the nodes found in the given <see cref="IEnumerable(Of GoObject)"/>
    ''' as the middle of the x and y location extents of the nodes, relative to a given
    ''' <see cref="GoView"/>
    ''' </summary>
    ''' <param name="goCol">An <see cref="IEnumerable(Of GoObject)"/> containing the objects 
    ''' to find the center for.</param>
    ''' <param name="view">A <see cref="GoView"/> containing the items to find the center for.</param>
    ''' <returns>A <see cref="PointF"/> representing the center point in view coordinates.</returns>
    Public Shared Function FindCentroid(goCol As IEnumerable(Of GoObject), view As GoView) As PointF
        Dim xMin As Single = Single.MaxValue
        Dim xMax As Single = Single.MinValue
        Dim yMin As Single = Single.MaxValue
        Dim yMax As Single = Single.MinValue

        For Each goObj As GoObject In goCol
            If TypeOf goObj Is GoNode Then
                ' ConvertDocToView returns a whole-pixel Point, so the extents are whole
                ' numbers.
                Dim at As Point = view.ConvertDocToView(goObj.Location)
                xMin = Math.Min(xMin, at.X)
                xMax = Math.Max(xMax, at.X)
                yMin = Math.Min(yMin, at.Y)
                yMax = Math.Max(yMax, at.Y)
            End If
        Next

        ' This is the midpoint of the extents, not the mean of the points. Example: node X
        ' values 0, 10 and 100 give 50, while their mean is about 36.7. Only GoNode objects
        ' count. With none, the extremes keep their seed values and the result is not finite.
        Return New PointF(xMin + (xMax - xMin) / 2.0F, yMin + (yMax - yMin) / 2.0F)
    End Function

    ''' <summary>
    ''' Computes the angle formed by the given line segment originating at
    ''' <paramref name="pt1">first point</paramref>, in the direction of
    ''' the <paramref name="pt2">second point</paramref>.  If <paramref name="pt1"/> and
    ''' <paramref name="pt2"/> are the same point, then the returned value will be
    ''' <see cref="Double.NaN">NaN</see> (not a number) to indicate that the angle is 
    ''' undefined.
    ''' </summary>
    ''' <param name="pt1">the first <see cref="PointF">point</see>; considered to be the 
    ''' "origin" of the angle</param>
    ''' <param name="pt2">the second <see cref="PointF">point</see></param>
    ''' <returns>If <paramref name="pt1"/> and <paramref name="pt2"/> are the same point,
    ''' then <see cref="Double.NaN">NaN</see> (not a number); otherwise, the angle formed by 
    ''' the line segment originating <paramref name="pt1"/> and going in the direction of 
    ''' <paramref name="pt2"/></returns>
    Public Shared Function ComputeAngle(pt1 As PointF, pt2 As PointF, Optional horizY As Single = 0) As Double
        Dim dist = ComputeDistance(pt1, pt2)
        Dim delX = pt2.X - pt1.X

        ' Coincident points have no direction, so NaN is returned rather than an arbitrary
        ' angle.
        If dist = 0.0 Then
            Return Double.NaN
        Else
            ' Acos of the cosine delX/dist gives an angle in [0, pi] with no vertical
            ' direction. The ratio is clamped to [-1, 1] because rounding can push it just
            ' past 1, and Acos would then return NaN.
            Dim retval = Math.Acos(Math.Max(Math.Min(delX / dist, 1.0), -1.0))
            ' A point above the line y = horizY (smaller Y) gets the negated angle, and the
            ' next line moves negative angles into [pi, 2 pi). The line used is y = horizY,
            ' not pt1.Y. With the default of 0, the sign depends on where pt2 lies relative to
            ' y = 0, wherever pt1 is; ExecuteRadialScale passes the centroid's Y. Example: pt1
            ' = (0, 0) and pt2 = (0, -10) give Acos(0) = pi/2, negated to -pi/2, then 3pi/2.
            If pt2.Y < horizY Then retval = -retval
            If retval < 0 Then retval += (2 * Math.PI)
            Return retval
        End If
    End Function

    ''' <summary>
    ''' Computes the (linear) distance between two points.
    ''' </summary>
    ''' <param name="pt1">the first <see cref="PointF">point</see></param>
    ''' <param name="pt2">the second <see cref="PointF">point</see></param>
    ''' <returns>the (linear) distance between <paramref name="pt1">first point</paramref>
    ''' and <paramref name="pt2">second point</paramref></returns>
    Public Shared Function ComputeDistance(pt1 As PointF, pt2 As PointF) As Double
        ' The differences are taken in Single precision; only the square root is computed in
        ' Double.
        Dim delX As Single = (pt2.X - pt1.X)
        Dim delY As Single = (pt2.Y - pt1.Y)
        Return Math.Sqrt(delX * delX + delY * delY)
    End Function

#End Region

#Region "Row styling methods"

    ''' <summary>
    ''' Sets the style (<see cref="CellStyle"/>) of rows in a
    ''' <see cref="C1FlexGrid"/> bound to an ItemT so as to distinguish which objects
    ''' are displayed.
    ''' </summary>
    ''' <typeparam name="ItemT">the type of items in the list</typeparam>
    ''' <param name="inGrid">the grid whose rows are to potentially have their
    ''' <see cref="CellStyle"/> set</param>
    ''' <param name="correspondingTo">the collection of items to highlight</param>
    ''' <remarks>
    ''' <para>For this method to have effect, the standard Style names
    ''' "Highlight" and "Normal" should be present in the grid.
    ''' </para>
    ''' </remarks>
    Public Shared Sub HighlightAllItemRows(Of ItemT)(inGrid As C1FlexGrid, correspondingTo As IReadOnlyCollection(Of ItemT),
                                                     Optional highlightStyleName As String = "Highlight")
        inGrid.BeginUpdate()
        Try
            Dim rows = inGrid.Rows
            For i As Integer = rows.Fixed To rows.Count - 1
                Dim item = GetBoundRowItem(Of ItemT)(inGrid, i)
                If item IsNot Nothing Then
                    ' A row with no bound item keeps its current style. Both style names must
                    ' exist in the grid's style collection.
                    rows(i).Style = inGrid.Styles(If(correspondingTo.Contains(item), highlightStyleName, "Normal"))
                End If
            Next
            rows = Nothing
        Finally
            ' EndUpdate sits in Finally, so an exception cannot leave the grid with painting
            ' suspended.
            inGrid.EndUpdate()
        End Try
    End Sub

#End Region

#Region "Selection & Copy-down methods"

    ''' <summary>
    ''' Handles the <see cref="C1FlexGrid.UnboundValue"/> event to properly set
    ''' the failure mode count
    ''' </summary>
    ''' <param name="grid">the grid whose value is to be set</param>
    ''' <param name="e">the <see cref="UnboundValueEventArgs"/></param>
    ''' <returns><b>TRUE</b> if the event was a response to the Failure Mode count column; 
    ''' <b>FALSE</b>, otherwise.</returns>
    Public Shared Function GetUnboundFailureModeCellValue(Of SpecT As IUnreliable(Of FailureMode))(
            grid As C1FlexGrid, e As UnboundValueEventArgs) As Boolean
        Dim fmCol = grid.Cols.IndexOf("FailModes")
        ' IndexOf returns -1 when the grid has no such column.
        If fmCol < 0 Then Return False
        If e.Col <> fmCol Then Return False

        Dim tf = GetBoundRowItem(Of SpecT)(grid, e.Row)
        If tf IsNot Nothing Then e.Value = MakePluralPhrase("Failure Mode", tf.FailureModes.Count, False, True)
        ' True even when the row has no bound item. The event belonged to this column, and the
        ' value is left unset.
        Return True
    End Function

    Public Shared Function SpecGridBeforeEdit(Of SpecT As IUnreliable(Of FailureMode))(grid As C1FlexGrid, e As RowColEventArgs, fmEditor As ucEditFailureModes) As Boolean
        Dim fmCol = grid.Cols.IndexOf("FailModes")
        If fmCol < 0 Then Return False
        If e.Col <> fmCol Then Return False

        Dim tf = GetBoundRowItem(Of SpecT)(grid, e.Row)
        If tf Is Nothing Then
            ' Editing is cancelled on a row with no bound item.
            e.Cancel = True
            Return True
        End If

        ' The editor is pointed at this row's item before editing goes ahead.
        fmEditor.Unreliable = tf
        Return True
    End Function

    Public Shared Sub DoCopyDown(Of ObjectT, ValT)(currSpec As ObjectT, masterList As IReadOnlyList(Of ObjectT), currSel As CellRange,
                                                    forCol As Integer, li As Integer,
                                                    valGet As Func(Of ObjectT, ValT), specSet As Action(Of ObjectT, ValT))
        ' li is the index of currSpec in masterList. Nothing lies below the last item.
        If li = masterList.Count - 1 Then Return
        ' Values are copied only when the selection's column span includes forCol.
        If currSel.c1 <= forCol AndAlso currSel.c2 >= forCol Then
            ' The value is read once and applied to every later item, in list order.
            Dim valToSet As ValT = valGet(currSpec)
            For i As Integer = li + 1 To masterList.Count - 1
                specSet(masterList(i), valToSet)
            Next
        End If
    End Sub

    Public Shared Sub DoCopyUp(Of ObjectT, ValT)(currSpec As ObjectT, masterList As IReadOnlyList(Of ObjectT), currSel As CellRange,
                                                  forCol As Integer, li As Integer,
                                                  valGet As Func(Of ObjectT, ValT), specSet As Action(Of ObjectT, ValT))
        If li = 0 Then Return
        If currSel.c1 <= forCol AndAlso currSel.c2 >= forCol Then
            Dim valToSet As ValT = valGet(currSpec)
            ' Copies to earlier items, starting with the nearest.
            For i As Integer = li - 1 To 0 Step -1
                specSet(masterList(i), valToSet)
            Next
        End If
    End Sub

    Public Shared Function CheckShouldCopyDown(owner As Control, onGrid As C1FlexGrid) As Boolean
        Dim clientPt As Point = owner.PointToClient(Control.MousePosition)
        Dim hti As HitTestInfo = onGrid.HitTest(clientPt)
        Dim hitRow As Integer = hti.Row
        Dim gridRows As RowCollection = onGrid.Rows
        ' True only over a non-fixed row with at least one row below it.
        Return hitRow >= gridRows.Fixed AndAlso hitRow < gridRows.Count - 1
    End Function

#End Region

#Region "Tooltips & Sorting"

    Public Shared Function HandleAllToolTip(gb As ImageGroupBox, toolTip As C1SuperTooltip, e As MouseEventArgs,
                                            Optional setNothing As Boolean = True, Optional numErrs As Integer = 8) As Boolean
        Dim errLog = TryCast(gb.Tag, Log)
        ' A tooltip applies only when the group box shows an image and its Tag holds a
        ' non-empty Log.
        If gb.Image IsNot Nothing AndAlso errLog IsNot Nothing AndAlso Not errLog.IsEmpty Then
            If gb.ImageRect.Contains(e.X, e.Y) Then
                Dim tipText As String = HTMLTabularLogData(errLog, False, True, numErrs, True)
                ' The text is set only when it differs, so repeated mouse moves over the image
                ' do not reset the tooltip.
                If toolTip.GetToolTip(gb) <> tipText Then
                    toolTip.SetToolTip(gb, tipText)
                End If
                Return True
            End If
        End If

        ' Outside the image the tooltip is cleared, unless setNothing is False.
        If setNothing Then
            toolTip.SetToolTip(gb, Nothing)
        End If
        ' True only while the mouse is over the image and the log is not empty.
        Return False
    End Function

    Public Shared Sub BeforeGridSort(Of T)(grid As C1FlexGrid, ByRef undoable As UndoableSort(Of T), listName As String, caption As String)
        Dim sortable = TryCast(grid.DataSource, ISortable(Of T))
        If sortable IsNot Nothing Then
            ' The list is captured before the sort, and AfterGridSort completes the entry. If
            ' the DataSource is not an ISortable(Of T), undoable is left as passed in.
            undoable = New UndoableSort(Of T)(sortable, "Sort " & listName & " list by """ & caption & """")
        End If
    End Sub

    Public Shared Sub AfterGridSort(Of T)(grid As C1FlexGrid, undoable As UndoableSort(Of T), uStack As UndoStack)
        Dim sortable = TryCast(grid.DataSource, ISortable(Of T))
        If sortable IsNot Nothing Then
            ' This must follow BeforeGridSort on the same grid, with the undoable it produced.
            ' Without an undo stack the sort is not recorded.
            undoable.NewComparer = sortable.Comparer
            If uStack IsNot Nothing Then
                uStack.Push(undoable)
            End If
        End If
    End Sub

    Public Shared Function ComputeDropLocation(toDrop As INode, droppedOn As INode, view As MDTGoView) As PointF
        ' The test treats a location as occupied when any object lies there.
        Return MDT.UtilFuncs.ComputeDropLocation(toDrop, droppedOn, Function(loc) view.GetObjectAtPoint(loc, True, True, True, False) IsNot Nothing)
    End Function

#End Region

#Region "Alignment"

    Public Shared Sub AlignAllTops(goCol As GoCollection, Optional undos As IUndoPack = Nothing)
        ' With fewer than two objects there is nothing to align.
        If goCol.Count < 2 Then Return

        ' Find the first "proper" object
        Dim topY As Single = Single.NaN
        Dim i As Integer = 0
        ' The first object whose entity is ILocated sets the reference Y and is not moved
        ' itself. i keeps its index, so the next loop starts after it.
        For i = 0 To goCol.Count - 1
            Dim hasEnt = TryCast(goCol.ElementAtOrDefault(i), IHasEntity)
            If hasEnt Is Nothing Then Continue For

            Dim l = TryCast(hasEnt.GetEntity(), ILocated)
            If l Is Nothing Then Continue For

            topY = l.Location.Y
            Exit For
        Next

        ' No object qualified as a reference, so nothing moves and no undo pack is made.
        If Single.IsNaN(topY) Then Return

        ' Create an undo pack, if necessary
        If undos Is Nothing Then undos = New UndoPack("Align the tops of " & goCol.Count & " diagram items.")

        ' Align everything else
        For i = i + 1 To goCol.Count - 1
            ' Each later object keeps its own X, read from the diagram object (IHasLocation)
            ' rather than the entity, and takes the reference Y. Objects without a location,
            ' an entity, or an ILocated entity are skipped.
            Dim obj = goCol.ElementAtOrDefault(i)
            Dim hasLoc = TryCast(obj, IHasLocation)
            If hasLoc Is Nothing Then Continue For
            Dim hasEnt = TryCast(obj, IHasEntity)
            If hasEnt Is Nothing Then Continue For
            Dim l = TryCast(hasEnt.GetEntity(), ILocated)
            If l Is Nothing Then Continue For

            Dim newLoc As New PointF(hasLoc.Location.X, topY)
            l.Location(undos) = newLoc
        Next
    End Sub

    Public Shared Sub AlignAllLefts(goCol As GoCollection, Optional undos As IUndoPack = Nothing)
        If goCol.Count < 2 Then Return

        ' Find the first "proper" object
        Dim leftX As Single = Single.NaN
        Dim i As Integer = 0
        For i = 0 To goCol.Count - 1
            Dim hasEnt = TryCast(goCol.ElementAtOrDefault(i), IHasEntity)
            If hasEnt Is Nothing Then Continue For

            Dim l = TryCast(hasEnt.GetEntity(), ILocated)
            If l Is Nothing Then Continue For

            leftX = l.Location.X
            Exit For
        Next

        If Single.IsNaN(leftX) Then Return

        ' Create an undo pack, if necessary
        If undos Is Nothing Then undos = New UndoPack("Align the lefts of " & goCol.Count & " diagram items.")

        ' Align everything else
        For i = i + 1 To goCol.Count - 1
            ' Each later object keeps its own Y, read from the diagram object, and takes the
            ' reference X.
            Dim obj = goCol.ElementAtOrDefault(i)
            Dim hasLoc = TryCast(obj, IHasLocation)
            If hasLoc Is Nothing Then Continue For
            Dim hasEnt = TryCast(obj, IHasEntity)
            If hasEnt Is Nothing Then Continue For
            Dim l = TryCast(hasEnt.GetEntity(), ILocated)
            If l Is Nothing Then Continue For

            Dim newLoc As New PointF(leftX, hasLoc.Location.Y)
            l.Location(undos) = newLoc
        Next
    End Sub

    Public Shared Sub MatchAllSizes(goCol As GoCollection, Optional undos As IUndoPack = Nothing)
        If goCol.Count < 2 Then Return

        ' Find the first "proper" object
        Dim sz As SizeF
        Dim l As ISized = Nothing
        Dim i As Integer = 0
        For i = 0 To goCol.Count - 1
            Dim hasEnt = TryCast(goCol.ElementAtOrDefault(i), IHasEntity)
            ' Unlike the alignment methods, an object without an entity ends the method here
            ' instead of being skipped.
            If hasEnt Is Nothing Then Exit Sub

            l = TryCast(hasEnt.GetEntity(), ISized)
            If l IsNot Nothing Then Exit For
        Next

        If l Is Nothing Then Return
        sz = l.Size
        If undos Is Nothing Then undos = New UndoPack("Match the sizes of " & goCol.Count & " diagram items.")

        ' Size everything else
        For i = i + 1 To goCol.Count - 1
            Dim hasEnt = TryCast(goCol.ElementAtOrDefault(i), IHasEntity)
            ' Here too, an object without an entity, or whose entity is not ISized, ends the
            ' method, and the objects after it keep their size.
            If hasEnt Is Nothing Then Exit Sub

            Dim l2 = TryCast(hasEnt.GetEntity(), ISized)
            If l2 Is Nothing Then Exit Sub

            ' Every target is given the same SizeF value.
            l2.Size(undos) = sz
        Next
    End Sub

#End Region

#Region "Navigation"

    Public Shared Function FindControl(within As Control, byName As String) As Control
        If within Is Nothing Then Return Nothing
        ' Names are compared case-sensitively.
        If within.Name = byName Then Return within

        ' Depth-first search in pre-order; the first control whose Name matches is returned.
        For Each child As Control In within.Controls
            Dim found = FindControl(child, byName)
            Dim dropDown = TryCast(child, C1DropDownControl)
            ' A C1DropDownControl's drop-down form is not among its Controls, so it is
            ' searched separately. This happens only when the child's own subtree had no
            ' match.
            If found Is Nothing AndAlso dropDown IsNot Nothing Then
                found = FindControl(dropDown.DropDownForm, byName)
            End If
            If found IsNot Nothing Then Return found
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <em>Controls</em> using the indicated
    ''' <see cref="BasicNavigation"/> data
    ''' </summary>
    ''' <param name="within">
    ''' the <see cref="Control"/> containing the <em>Controls</em> to navigate to</param>
    ''' <param name="navDat">
    ''' the <see cref="IEnumerable(Of Pair(Of String, BasicNavigation))"/> specifying the 
    ''' names of the <em>Controls</em> to navigate to and how to navigate to them in order from 
    ''' outermost-nested to innermost nested.</param>
    ''' <returns><b>TRUE</b> if <em>all</em> the specified controls were found and navigated
    ''' to; <b>FALSE</b> if <paramref name="navDat"/> is empty or if one or more of the 
    ''' specified controls could not be navigated to.</returns>
    Public Shared Function TryNavigate(within As Control,
                                       navDat As IEnumerable(Of Pair(Of String, BasicNavigation))) As Boolean
        ' Nothing or an empty sequence is a failure, not an empty success.
        If IsNullOrEmpty(navDat) Then Return False

        Try
            Dim relativeRoot As Control = Nothing
            For Each nd In navDat
                ' If the current Control is expected to be nested within the previously-found
                ' Control, then search from that Control.
                If relativeRoot IsNot Nothing AndAlso nd.Second.Nested Then
                    ' A Nested step searches inside the control found by the step before it.
                    ' within stays reassigned, so a later non-nested step searches from the
                    ' most recent root, not from the original container.
                    within = relativeRoot
                End If

                ' Find the current Control.
                Dim navRslt = TryNavigate(within, nd)
                ' Navigation stops at the first step that fails; later steps are not tried.
                If Not navRslt.First Then Return False
                relativeRoot = navRslt.Second
            Next

            Return True
        Catch
            ' Any exception counts as failure. Steps already carried out (visibility, focus,
            ' selection) are not undone.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <em>Control</em> using the indicated
    ''' <see cref="BasicNavigation"/> data
    ''' </summary>
    ''' <param name="within">
    ''' the <see cref="Control"/> containing a <em>Control</em> with the indicated name</param>
    ''' <param name="navDat">the name of the <em>Control</em> to navigate to, and the 
    ''' <see cref="BasicNavigation"/> specifying how to navigate to it.</param>
    ''' <returns><b>TRUE</b> if the specified <em>Control</em> was found and navigated to; 
    ''' <b>FALSE</b> if not.</returns>
    Protected Shared Function TryNavigate(within As Control, navDat As Pair(Of String, BasicNavigation)) As Pair(Of Boolean, Control)
        Dim targControl = FindControl(within, navDat.First)
        If targControl Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)
        ' Hidden ancestors are shown first, because a control cannot take focus while it or
        ' any parent is hidden.
        MakeVisible(targControl)
        Return navDat.Second.Execute(targControl)
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <em>Control</em> using the indicated
    ''' <see cref="ControlNavigation"/> data.
    ''' </summary>
    ''' <param name="c">the <see cref="Control"/> to which navigation is to be attempted;
    ''' presumed to be non-<b>Nothing</b></param>
    ''' <param name="tbd">the <see cref="ControlNavigation"/> that contains the details of how
    ''' the indicated <em>Control</em> is to be navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    Public Shared Function NavigateToControl(c As Control, tbd As ControlNavigation) As Boolean
        c.Focus()
        Return True
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <em>TextBox</em> using the indicated
    ''' <see cref="TextBoxNavigation"/> data.
    ''' </summary>
    ''' <param name="tb">the <see cref="TextBox"/> to which navigation is to be attempted;
    ''' presumed to be non-<b>Nothing</b></param>
    ''' <param name="tbd">the <see cref="TextBoxNavigation"/> that contains the details of how
    ''' the indicated <em>TextBox</em> is to be navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    Public Shared Function NavigateToTextBox(tb As TextBox, tbd As TextBoxNavigation) As Boolean
        tb.Focus()
        tb.SelectAll()
        Return True
    End Function

    ''' <summary>
    ''' Try to navigate to a cell in the indicated <see cref="C1FlexGrid"/> using the indicated
    ''' <see cref="C1FlexGridRowColNavigation"/> data.
    ''' </summary>
    ''' <param name="fg">the <see cref="C1FlexGrid"/> to which navigation is to be attempted;
    ''' presumed to be non-<b>Nothing</b></param>
    ''' <param name="fgd">the <see cref="C1FlexGridRowColNavigation"/> that contains the 
    ''' details of how the indicated <paramref name="fg">C1FlexGrid</paramref> is to be 
    ''' navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    ''' <remarks>The <see cref="C1FlexGridRowColNavigation.Actions"/> are those defined on
    ''' <see cref="NavigateActions"/> enumeration.</remarks>
    Public Shared Function NavigateToFlexGrid(fg As C1FlexGrid, fgd As C1FlexGridRowColNavigation) As Boolean
        ' Row in the navigation data counts data rows only, so the fixed rows are added.
        ' Example: Row 0 in a grid with one fixed row targets grid row 1.
        Return ExecuteFlexGridNavigation(fg, fgd.Row + fg.Rows.Fixed, fgd)
    End Function

    ''' <summary>
    ''' Try to navigate to a cell in the indicated <see cref="C1FlexGrid"/> using the indicated
    ''' <see cref="C1FlexGridItemNavigation"/> data.
    ''' </summary>
    ''' <param name="fg">the <see cref="C1FlexGrid"/> to which navigation is to be attempted;
    ''' presumed to be non-<b>Nothing</b></param>
    ''' <param name="fgd">the <see cref="C1FlexGridItemNavigation"/> that contains the 
    ''' details of how the indicated <paramref name="fg">C1FlexGrid</paramref> is to be 
    ''' navigated to</param>
    ''' <param name="comparer">the <see cref="IEqualityComparer"/> to use in finding the object
    ''' named "Item" in <paramref name="fgd"/></param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    ''' <remarks>The <see cref="C1FlexGridItemNavigation.Actions"/> are those defined on
    ''' <see cref="NavigateActions"/> enumeration.</remarks>
    Public Shared Function NavigateToFlexGrid(fg As C1FlexGrid, fgd As C1FlexGridItemNavigation,
                                              Optional comparer As IEqualityComparer = Nothing) As Boolean
        Return ExecuteFlexGridNavigation(fg, FindGridItemRow(fg,
                                                             fgd.Item, comparer),
                                         fgd)
    End Function

    Private Shared Function FindGridItemRow(fg As C1FlexGrid, item As Object,
                                            Optional comparer As IEqualityComparer = Nothing) As Integer
        ' With no comparer, Object.Equals decides the match, so value equality applies where
        ' the item type overrides Equals.
        If comparer Is Nothing Then comparer = EqualityComparer(Of Object).Default
        For Each gridRow As Row In fg.Rows
            ' Compares each row's bound DataSource object, fixed rows included. Returns -1
            ' when no row matches.
            If comparer.Equals(gridRow.DataSource, item) Then Return gridRow.Index
        Next
        Return -1
    End Function

    Private Shared Function ExecuteFlexGridNavigation(fg As C1FlexGrid, r As Integer,
                                                      fgd As C1FlexGridNavigationBase) As Boolean
        Dim flags = fgd.Actions
        fg.Focus()
        Dim rowNum As Integer = r
        ' colNum stays -1 when the column name is empty or the grid has no such column. The
        ' row is still selected, but no column is set and no editing starts.
        Dim colNum As Integer = -1

        ' Get the column name
        If Not String.IsNullOrEmpty(fgd.Col) AndAlso fg.Cols.Contains(fgd.Col) Then
            colNum = fg.Cols(fgd.Col).Index
        End If

        ' Select the row
        If rowNum < fg.Rows.Count Then
            SelectRow(fg, rowNum)
            fg.ShowCell(rowNum, 0)
        End If

        ' Select the column
        If colNum >= 0 Then fg.Col = colNum

        ' Editing starts only when BeginEdit is requested and both row and column are valid. A
        ' drop-down editor is then opened so its choices show at once.
        If (flags And NavigateActions.BeginEdit) <> 0 AndAlso rowNum >= 0 AndAlso colNum >= 0 Then
            fg.StartEditing()
            Dim dropDown = TryCast(fg.Cols(colNum).Editor, C1DropDownControl)
            If dropDown IsNot Nothing Then
                dropDown.OpenDropDown()
            End If
        End If

        ' True once the grid is reached, even if the row or column could not be applied.
        Return True
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <see cref="IGridComponent"/> in the indicated
    ''' <see cref="ucDiagram"/> using the indicated
    ''' <see cref="DiagramComponentNavigation"/> data.
    ''' </summary>
    ''' <param name="diag">the <see cref="ucDiagram"/> to which navigation is to be 
    ''' attempted; presumed to be non-<b>Nothing</b></param>
    ''' <param name="nav">the <see cref="DiagramComponentNavigation"/> that contains the details of how
    ''' the indicated <paramref name="diag">ucDiagram</paramref> is to be navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    ''' <remarks>The <see cref="DiagramComponentNavigation.Actions"/> are those defined on
    ''' <see cref="NavigateActions"/> enumeration.</remarks>
    Public Shared Function NavigateToDiagramItem(diag As ucDiagram, nav As DiagramComponentNavigation) As Boolean
        Dim actions = nav.Actions ' Placeholder -- currently, do not "DO" anything
        diag.Focus()

        Dim o = diag.FindGoObject(nav.GridComponent)
        If o IsNot Nothing Then
            diag.gvDiagram.Selection.Clear()
            diag.gvDiagram.Selection.Add(o)
            diag.ScrollItemIntoView(o)
        End If

        '' If we want to do actions, we can do them over here.  Note that
        '' the code to handle input events is actually on the Go* class.
        Dim diagNode = TryCast(o, MDTGoNode)
        If diagNode IsNot Nothing Then
            ' Runs the item's own double-click handling, as if the user had double-clicked it
            ' in the view.
            diagNode.OnDoubleClick(New GoInputEventArgs(), diag.gvDiagram)
            Return True
        End If

        Dim diagLink = TryCast(o, MDTGoLink)
        If diagLink IsNot Nothing Then
            diagLink.OnDoubleClick(New GoInputEventArgs(), diag.gvDiagram)
            Return True
        End If

        ' True even when no diagram object matched the component.
        Return True
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <see cref="Path"/> in the indicated
    ''' <see cref="ucDiagram"/> using the indicated
    ''' <see cref="PathNavigation"/> data.
    ''' </summary>
    ''' <param name="diag">the <see cref="ucDiagram"/> to which navigation is to be 
    ''' attempted; presumed to be non-<b>Nothing</b></param>
    ''' <param name="nav">the <see cref="PathNavigation"/> that contains the details of how
    ''' the indicated <paramref name="diag">ucDiagram</paramref> is to be navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    ''' <remarks>The <see cref="NavigateActions"/> defines <em>no</em>
    ''' <see cref="BasicNavigation.Actions"/> that are applied <em>after</em> a path is
    ''' scrolled into view.  We keep the actions structure to maintain generality.</remarks>
    Public Shared Function NavigateToPath(diag As ucDiagram, nav As PathNavigation) As Boolean
        Dim actions = nav.Actions ' Placeholder -- currently, do not "DO" anything
        diag.Focus()
        diag.ScrollPathIntoView(nav.Path)
        Return True
    End Function

    ''' <summary>
    ''' Try to navigate to the specified <see cref="VoltageArea"/> in the indicated
    ''' <see cref="ucDiagram"/> using the indicated
    ''' <see cref="VoltageAreaNavigation"/> data.
    ''' </summary>
    ''' <param name="diag">the <see cref="ucDiagram"/> to which navigation is to be 
    ''' attempted; presumed to be non-<b>Nothing</b></param>
    ''' <param name="nav">the <see cref="VoltageAreaNavigation"/> that contains the details 
    ''' of how the indicated <paramref name="diag">ucDiagram</paramref> is to be navigated to</param>
    ''' <returns><b>TRUE</b> if the navigation was entirely successful; <b>FALSE</b>, otherwise.
    ''' </returns>
    ''' <remarks>The <see cref="NavigateActions"/> defines <em>no</em>
    ''' <see cref="BasicNavigation.Actions"/> that are applied <em>after</em> a Voltage Area 
    ''' is scrolled into view.  We keep the actions structure to maintain generality.</remarks>
    Public Shared Function NavigateToVoltageArea(diag As ucDiagram, nav As VoltageAreaNavigation) As Boolean
        Dim actions = nav.Actions ' Placeholder -- currently, do not "DO" anything
        diag.Focus()
        diag.ScrollVoltageAreaIntoView(nav.VoltageArea)
        Return True
    End Function

    Private Shared Sub MakeVisible(c As Control)
        ' Control.Visible reads False whenever any ancestor is hidden. The parents are
        ' therefore made visible first, from the outermost hidden one inward.
        If c.Visible Then Return
        ' The loop tests again after each recursive call; one call normally makes the parent
        ' visible.
        Do While c.Parent IsNot Nothing AndAlso Not c.Parent.Visible
            MakeVisible(c.Parent)
        Loop
        c.Visible = True
    End Sub

#End Region

#Region "Configuration Sets"

    Public Shared Sub ApplyStoredConfiguration(droppable As ThermalLoadDropRep, toDrop As ThermalLoad, Optional undos As IUndoPack = Nothing)
        Dim stc = droppable.StoredTierLoadConfiguration
        ' Nothing happens when the drop representation has no stored configuration.
        If stc IsNot Nothing Then
            If undos Is Nothing Then undos = New UndoPack("Apply stored configuration to " & toDrop.GetTypeAndIDString)
            stc.LoadConfigurationData(Nothing, True)
            stc.GivePeriodAndInterval(toDrop, undos, True)
            toDrop.StoredConfiguration = stc
        End If
    End Sub

    Public Shared Sub ApplyStoredConfiguration(droppable As WaterJunctionDropRep, toDrop As WaterJunction, Optional undos As IUndoPack = Nothing)
        Dim stc = droppable.StoredTierLoadConfiguration
        If stc IsNot Nothing Then
            If undos Is Nothing Then undos = New UndoPack("Apply stored configuration to " & toDrop.GetTypeAndIDString)
            stc.LoadConfigurationData(Nothing, True)
            stc.GivePeriodAndInterval(toDrop, undos, True)
            Dim wd = stc.MakeLoadDataWithTier(toDrop, Function(lc) New WaterDemand(lc), Nothing)
            toDrop.LoadDataSets.Add(wd, undos)
        End If
    End Sub

#End Region

#Region "Delete Selected"

    Public Shared Function DeleteSelectedItems(Of KeyT, T)(fromGrid As C1FlexGrid, fromCol As IKeyedCollectionWithUndo(Of KeyT, T), itemTag As String, ownerTag As String,
                                                           Optional undos As IUndoPack = Nothing, Optional wholeRowsOnly As Boolean = False) As Integer
        Dim selRows = GetSelectedBoundRowItems(Of T)(fromGrid, wholeRowsOnly)
        Dim itemCnt = selRows.Count
        Dim retval As Integer = 0
        ' Short-circuit condition
        If itemCnt > 1 Then
            ' Several items share one named undo pack and a single grid update. Updates resume
            ' in Finally even if a removal throws.
            If undos Is Nothing Then undos = New UndoPack("Remove " & MakePluralPhrase(itemTag, itemCnt, False, True) & " from " & ownerTag & ".", ICompoundUndoable.BehaviorType.Sequential)
            fromGrid.BeginUpdate()
            Try
                For Each item As T In selRows
                    ' Nothing entries in the selection are skipped.
                    If item IsNot Nothing Then
                        If fromCol.Remove(item, undos) Then
                            retval += 1
                        End If
                    End If
                Next
            Finally
                fromGrid.EndUpdate()
            End Try
        ElseIf itemCnt = 1 Then
            ' A single item is removed with the caller's pack as given, which may be Nothing.
            If fromCol.Remove(selRows.First(), undos) Then
                retval = 1
            End If
        End If

        ' Counts only removals that the collection reported as successful.
        Return retval
    End Function

#End Region

#Region "Images"

    Public Shared Function ResizeImage(img As Bitmap, sze As Size) As Bitmap
        Return ResizeImage(img, sze.Width, sze.Height)
    End Function

    Public Shared Function ResizeImage(img As Bitmap, wdth As Integer, hght As Integer) As Bitmap
        ' When the size already matches, the same Bitmap is returned. A caller that disposes
        ' the result therefore disposes the source too. Otherwise the new Bitmap belongs to
        ' the caller and the source is left alone.
        If img.Width = wdth AndAlso img.Height = hght Then Return img

        Dim resized As New Bitmap(wdth, hght)
        Using g As Graphics = Graphics.FromImage(resized)
            ' The whole image is stretched to the new size; the aspect ratio is not kept.
            g.DrawImage(img, 0, 0, wdth, hght)
        End Using
        Return resized
    End Function

#End Region

#Region "Notes"

    Public Shared Sub EditNotes(grid As C1FlexGrid, row As Integer, col As Integer, Optional notesColName As String = "Notes", Optional [readOnly] As Boolean = False)
        Dim notesCol As Integer = grid.Cols(notesColName).Index
        ' Clicks in any other column are ignored.
        If col <> notesCol Then Exit Sub
        Dim entity As IEntity = GetEntity(grid, row)
        If entity Is Nothing Then Exit Sub
        EditNotes(entity, [readOnly])
    End Sub

    Public Shared Function GetEntity(inGrid As C1FlexGrid, ofRow As Integer) As IEntity
        Return GetBoundRowItem(Of IEntity)(inGrid, ofRow)
    End Function

    Public Shared Function GetEntity(ofRow As Row) As IEntity
        Return GetBoundRowItem(Of IEntity)(ofRow)
    End Function

    Public Shared Function EditNotes(entity As IEntity, Optional [readOnly] As Boolean = False) As Boolean
        If entity Is Nothing Then Return False
        Dim tmp As String = If([readOnly], "View", "Edit")

        Dim uc As New ucTextEdit(entity.Notes, tmp & " the notes of " & entity.GetTypeAndIDString())
        Using dlg As New BasicDialog(Of ucTextEdit)(tmp & " Notes", uc, False, True)
            If [readOnly] Then
                dlg.Content.TextBox.ReadOnly = True
            End If
            ' The entity changes only on OK with different text, and True reports that change.
            ' In read-only mode the text box cannot be edited, so OK leaves the notes as they
            ' were.
            If dlg.ShowDialog() = DialogResult.OK AndAlso entity.Notes <> uc.Text Then
                entity.Notes = uc.Text
                Return True
            End If
        End Using
        Return False
    End Function

#End Region

#Region "Clipboard Paste"

    Public Shared Function ClipboardContains(Of T)(Optional archiveFormatName As String = "Archive", Optional strictType As Boolean = False) As Boolean
        Return ClipboardCount(Of T)(archiveFormatName, strictType) > 0
    End Function

    Public Shared Function ClipboardCount(Of T)(Optional archiveFormatName As String = "Archive", Optional strictType As Boolean = False) As Integer
        ' Only the named format is read; plain text on the clipboard counts as 0.
        Dim archiveData As Object = My.Computer.Clipboard.GetData(archiveFormatName)
        If archiveData Is Nothing Then Return 0

        Dim arc As Archive = TryCast(archiveData, Archive)
        If arc Is Nothing Then Return 0

        Return arc.NodesOfType(GetType(T), strictType).Count
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        ' Every short overload forwards to one of the two full overloads with these defaults:
        ' the "Archive" format, no version (the application version is then used), no log, and
        ' strictType False. Overloads without a grid cannot paste text.
        Return PasteItemsFromClipboard(Of T)(into, "Archive", Nothing, Nothing, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", Nothing, Nothing, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, Nothing, Nothing, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, Nothing, Nothing, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), ver As Version, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", ver, Nothing, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, ver As Version, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", ver, Nothing, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", Nothing, errLog, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", Nothing, errLog, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", Nothing, Nothing, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", Nothing, Nothing, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, ver As Version, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, ver, Nothing, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, ver As Version, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, ver, Nothing, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, Nothing, errLog, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, Nothing, errLog, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, Nothing, Nothing, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, Nothing, Nothing, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), ver As Version, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", ver, errLog, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, ver As Version, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", ver, errLog, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), ver As Version, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", ver, Nothing, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, ver As Version, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", ver, Nothing, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", Nothing, errLog, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", Nothing, errLog, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, ver As Version, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, ver, errLog, False, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, ver As Version, errLog As Log, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, ver, errLog, False, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, ver As Version, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, ver, Nothing, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, ver As Version, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, ver, Nothing, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, archiveFormatName, Nothing, errLog, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, archiveFormatName, Nothing, errLog, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), ver As Version, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, "Archive", ver, errLog, strictType, conArgs)
    End Function
    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, ver As Version, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        Return PasteItemsFromClipboard(Of T)(into, intoGrid, "Archive", ver, errLog, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), archiveFormatName As String, ver As Version, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        ' Passing no grid turns off the plain-text fallback, so only archive items can be
        ' pasted.
        Return PasteItemsFromClipboard(Of T)(into, Nothing, archiveFormatName, ver, errLog, strictType, conArgs)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of T As IEntity)(into As ICollection(Of T), intoGrid As C1FlexGrid, archiveFormatName As String, ver As Version, errLog As Log, strictType As Boolean, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        ValidateLog(errLog)
        ' The result is how much into grew, so items added before an exception are still
        ' counted. Text pasted into grid cells is counted only if the collection itself gained
        ' items.
        Dim itToCauseCnt = into.Count
        Try
            ' Get the text from the clipboard and parse out each of the rows
            Dim clip As IDataObject = Clipboard.GetDataObject()
            Dim archiveData As Object = clip.GetData(archiveFormatName)
            Dim text As Object = clip.GetData(DataFormats.Text)
            ' Neither an archive nor text is on the clipboard, so there is nothing to paste.
            If archiveData Is Nothing AndAlso text Is Nothing Then
                errLog.AddEntry(LogCategories.Error, "The clipboard is empty.", Nothing)
                Return MakePair(0, errLog)
            End If

            Dim arc As Archive = TryCast(archiveData, Archive)
            If arc Is Nothing Then
                ' Without a grid, data that is not an archive cannot be pasted. The method
                ' returns 0 and adds no log entry.
                If intoGrid Is Nothing Then Return MakePair(0, errLog)

                errLog.AddEntry(LogCategories.Information, "The clipboard does not contain an Archive.  Attempting to paste items from text.", Nothing)
                Dim strText As String = text.ToString()
                Dim rows() As String = strText.Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)

                Dim currRow As Integer = intoGrid.Row
                Dim currCol As Integer = intoGrid.Col
                intoGrid.BeginUpdate()
                Try
                    Dim nRows As Integer = Math.Min(rows.Count, intoGrid.Rows.Count - currRow)
                    ' The current selection is saved and restored after the paste. The paste
                    ' region runs from the current cell to the bottom-right corner, and the
                    ' text lands there through Clip.
                    Dim currSel As CellRange = intoGrid.Selection

                    ' Select the region to be pasted into
                    intoGrid.Select(currRow, currCol, intoGrid.Rows.Count - 1, intoGrid.Cols.Count - 1, False)
                    ' Trim drops leading and trailing white space, including a final line
                    ' break, so no empty trailing row is pasted.
                    intoGrid.Clip = strText.Trim
                    intoGrid.Select(currSel)
                Finally
                    intoGrid.EndUpdate()
                End Try
                ' Exit Try skips the archive path and goes straight to the count.
                Exit Try
            End If

            If ver Is Nothing Then ver = My.Application.Info.Version
            Dim itms = arc.NodesOfType(GetType(T), strictType)
            If itms.Count = 0 Then
                errLog.AddEntry(LogCategories.Error, "The clipboard contains an Archive with no items of the requested type (" & GetType(T).Name & ")", Nothing)
                Return MakePair(0, errLog)
            End If

            For Each arcNode As ArchiveNodeImpl In itms
                ' Each archive node is deserialized with the shared log and the caller's
                ' construction arguments.
                Dim p = arcNode.Deserialize(Of T)("INPUT", errLog, conArgs)
                Dim itm As T = p.First
                Dim testID As String = itm.StringID
                Dim tryCnt As Integer = 1
                ' GenerateTempName picks a StringID for the pasted item, checked against the
                ' items in into. If it differs from the pasted ID, the rename is logged as a
                ' result, not an error.
                Dim candID As String = GenerateTempName(Of T)(testID, tryCnt, into, True, False)
                If candID <> itm.StringID Then
                    errLog.AddEntry(LogCategories.Information, "Due to a naming conflict, the name of the item being pasted was changed from """ & itm.StringID & """ to """ & candID & """.", Nothing)
                End If
                itm.StringID = candID
                itm.ResolveAllReferences()

                ' The item added is a clone of the deserialized one, with references resolved
                ' again on the clone. The deserialized instance itself is not kept.
                itm = CType(itm.Clone(False), T)
                itm.ResolveAllReferences()

                into.Add(itm)
            Next
        Catch ex As Exception
            ' Errors are logged, not thrown. Items already added stay in the collection.
            errLog.AddEntry(LogCategories.Error, "An exception of type " & ex.GetType.Name & " was caught while pasting an item.  It reads: " & ExtractFullMessage(ex, True, False) & ".", Nothing)
        End Try

        Return MakePair(into.Count - itToCauseCnt, errLog)
    End Function

    Public Shared Function PasteItemsFromClipboard(Of KeyT, T As IEntity)(into As IKeyedCollectionWithUndo(Of KeyT, T), intoGrid As C1FlexGrid, strictType As Boolean, itemTag As String, ownerTag As String, peMgr As LogMessageManager, ParamArray conArgs() As Object) As Pair(Of Integer, Log)
        ' The clipboard count only names the undo pack. The pack is set as LastUndoPack for
        ' the duration of the paste and cleared afterwards.
        Dim selRowCnt = ClipboardCount(Of T)("Archive", False)

        ' Wrap everything in an undo pack
        into.LastUndoPack = New UndoPack("Pasting " & MakePluralPhrase(itemTag, selRowCnt, False, True) & " into " & ownerTag, ICompoundUndoable.BehaviorType.Sequential)

        ' Now paste the items from the clipboard into the list
        Dim retval = PasteItemsFromClipboard(Of T)(into, intoGrid, New Log(), strictType, conArgs)
        into.LastUndoPack = Nothing

        ' Show any logged results
        If retval.Second.HasErrors OrElse retval.Second.HasWarnings Then
            ' The log is shown only when it has errors or warnings. Results such as renames
            ' are not shown on their own.
            peMgr.Show(retval.Second)
        End If
        Return retval
    End Function

    Public Shared Function PasteMicrogridItemsFromClipboard(into As Microgrid, archiveFormatName As String, ver As Version, errLog As Log) As Pair(Of Integer, Log)
        ValidateLog(errLog)
        Dim itToCauseCnt = 0
        Try
            ' Get the text from the clipboard and parse out each of the rows
            Dim clip As IDataObject = Clipboard.GetDataObject()
            Dim archiveData As Object = clip.GetData(archiveFormatName)
            Dim text As Object = clip.GetData(DataFormats.Text)
            If archiveData Is Nothing AndAlso text Is Nothing Then
                errLog.AddEntry(LogCategories.Error, "The clipboard is empty.", Nothing)
                Return MakePair(0, errLog)
            End If

            Dim arc As Archive = TryCast(archiveData, Archive)
            If arc Is Nothing Then
                errLog.AddEntry(LogCategories.Error, "The clipboard does not contain an Archive.  No items can be pasted.", Nothing)
                Return MakePair(itToCauseCnt, errLog)
            End If

            If ver Is Nothing Then ver = My.Application.Info.Version
            Dim itms = arc.AllNodes
            If itms.Count = 0 Then
                errLog.AddEntry(LogCategories.Error, "The clipboard contains an Archive with no items in it.", Nothing)
                Return MakePair(0, errLog)
            End If

            For Each arcNode As ArchiveNodeImpl In itms
                Dim ss = arcNode.EntityType
                Dim p = arcNode.Deserialize(Of IEntity)("INPUT", errLog, into)
                Dim itm As IEntity = p.First
                ' ResetUID gives the pasted entity a new identity, so it does not share one
                ' with the original that was copied.
                itm.ResetUID()
                itm.ResolveAllReferences()

                Dim mgEntity = TryCast(itm, IMicrogridEntity)
                ' Only microgrid entities are installed. Other entities are deserialized but
                ' not placed in the microgrid.
                mgEntity?.Install(into, Nothing)
            Next
            ' References are resolved once more after every item is installed, so links
            ' between pasted items can find each other.
            into.ResolveAllReferences()
        Catch ex As Exception
            errLog.AddEntry(LogCategories.Error, "An exception of type " & ex.GetType.Name & " was caught while pasting an item.  It reads: " & ExtractFullMessage(ex, True, False) & ".", Nothing)
        End Try

        Return MakePair(0, errLog)
    End Function

#End Region

#Region "User prompts"

    Public Shared Function GetFileName(title As String, filter As String) As String
        Dim fileName As String = Nothing
        Using ofd As New OpenFileDialog()
            ofd.Title = title
            ofd.Filter = filter
            If ofd.ShowDialog() = DialogResult.OK Then
                fileName = ofd.FileName
            End If
        End Using
        ' Nothing when the dialog is cancelled.
        Return fileName
    End Function

    Public Shared Function DisplayChangeVerification(reason As ReasonedCancelEventArgs, mgr As LogMessageManager) As Boolean
        ' Both values are captured before Show runs. wasCanceled lets the result tell whether
        ' this call did the cancelling.
        Dim wasCanceled As Boolean = reason.Cancel
        Dim willShow As Boolean = mgr.WillShow
        ' Nothing to confirm if the event is already cancelled or there is nothing to report.
        If reason.Cancel OrElse reason.Log.IsEmpty Then Return False

        mgr.Show(reason.Log)
        If mgr.LastResponse = GraphicalMessageManager.OperationResult.Cancel Then
            ' If the manager was going to show the dialog, the cancel came from the user just
            ' now. Otherwise it came from an earlier response, and the log is kept.
            If willShow Then
                reason.Log.Clear()
                reason.CancelWithReason("User canceled.", LogCategories.Error)
            Else
                reason.CancelWithReason("Canceled based on prior user response.", LogCategories.Error)
            End If
        End If

        ' True only when this call turned an event that was not cancelled into a cancelled
        ' one.
        Return reason.Cancel AndAlso Not (reason.Cancel = wasCanceled)
    End Function

    Public Shared Sub DisplayCancellationReasons(reason As ReasonedCancelEventArgs, mgr As LogMessageManager, Optional checkReasonAlreadyShown As Boolean = True)
        ' BeenDisplayed stops the same reasons being shown twice. It is set only when the
        ' manager actually shows them.
        If checkReasonAlreadyShown AndAlso reason.BeenDisplayed Then Return

        If mgr.WillShow Then
            mgr.HeaderText = reason.CreateReasonHeader()
            mgr.Show(reason.Log)
            reason.BeenDisplayed = True
        End If
    End Sub

    Public Shared Sub PromptForAssetRemoval(remNode As IStringIdentified, undos As IUndoPack, assets As IEnumerable(Of IEntity), msgMgr As LogMessageManager)
        ' Nothing or no assets: no prompt.
        If IsNullOrEmpty(assets) Then Return

        Dim lbl As String = "The following assets are on paths connected to " & Common.Entities.UtilFuncs.GetTypeAndIDString(remNode) & " that are not also found on other paths:"
        For Each ent In assets
            lbl &= vbCrLf & vbTab & ent.GetTypeAndIDString
        Next
        lbl &= vbCrLf & vbCrLf & "Would you like to remove them from your model as well?"
        msgMgr.Show(New Log(LogCategories.Information, lbl))
        ' Any answer other than Yes keeps the assets.
        If msgMgr.LastResponse <> GraphicalMessageManager.OperationResult.Yes Then Return

        Dim uPack As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
        ' One nested pack is added to the caller's pack before any removal, so all the
        ' removals undo together.
        undos.Add(uPack)
        For Each ent In assets
            ' Only lines, transformers, switches and inverters are removed; other entity types
            ' in assets stay in the model. Inverters are removed from their bus, not from the
            ' microgrid.
            Dim l = TryCast(ent, Line)
            If l IsNot Nothing Then
                l.Microgrid.Lines.Remove(l, uPack)
                Continue For
            End If

            Dim xfmr = TryCast(ent, Transformer)
            If xfmr IsNot Nothing Then
                xfmr.Microgrid.Transformers.Remove(xfmr, uPack)
                Continue For
            End If

            Dim sw = TryCast(ent, [Switch])
            If sw IsNot Nothing Then
                sw.Microgrid.Switches.Remove(sw, uPack)
                Continue For
            End If

            Dim inv = TryCast(ent, Inverter)
            If inv IsNot Nothing Then
                inv.Bus.Inverters.Remove(inv, uPack)
                Continue For
            End If
        Next
    End Sub

#End Region

#Region "Delete Cell Contents"

    ''' <summary>
    ''' Clears the <see cref="Specification"/> values from the selected cells in a
    ''' <see cref="C1FlexGrid"/>.
    ''' </summary>
    ''' <typeparam name="SpecT">the type of specification that is bound</typeparam>
    ''' <typeparam name="T">the type of item on the grid</typeparam>
    ''' <param name="grid">the grid to clear</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which to place undo
    ''' details</param>
    ''' <returns>the number of items in the <see cref="C1FlexGrid.DataSource">data
    ''' source</see> who had relevant values cleared.</returns>
    Public Shared Function OnDeleteSpecificationCellContents(Of SpecT As Specification, T As {IEntity, ISpecified(Of SpecT)})(grid As C1FlexGrid,
                                                                                                            Optional undos As IUndoPack = Nothing) As Integer
        Dim selRows As IReadOnlyCollection(Of T) = GetSelectedBoundRowItems(Of T)(grid, False)
        ' With an empty selection nothing is cleared and no undo pack is made.
        If selRows.Count = 0 Then Return 0

        Dim t1 As T = selRows.First()
        Dim tstr As String = Pluralize(t1.TypeName, False, True)

        ' Create the undos
        If undos Is Nothing Then
            ' A single item gets an unnamed pack; only several items get a descriptive name.
            ' The count returned is the number of selected items, whether or not they had
            ' specifications.
            undos = New UndoPack(If(selRows.Count > 1, "Clear the specifications from multiple " & tstr & ".", String.Empty))
        End If

        For Each item As T In selRows
            item.Specifications.Clear(undos)
        Next
        Return selRows.Count
    End Function

    ''' <summary>
    ''' Clears the <see cref="FailureMode"/> values from the selected cells in a
    ''' <see cref="C1FlexGrid"/>.
    ''' </summary>
    ''' <typeparam name="T">the type of item on the grid</typeparam>
    ''' <param name="grid">the grid to clear</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which to place undo
    ''' details</param>
    ''' <returns>the number of items in the <see cref="C1FlexGrid.DataSource">data
    ''' source</see> who had relevant values cleared.</returns>
    Public Shared Function OnDeleteFailureModeCellContents(Of T As {IEntity, IUnreliable(Of FailureMode)})(grid As C1FlexGrid,
                                                                                                           Optional undos As IUndoPack = Nothing) As Integer
        Dim selRows As IReadOnlyCollection(Of T) = GetSelectedBoundRowItems(Of T)(grid, False)
        If selRows.Count = 0 Then Return 0

        Dim t1 As T = selRows.First()
        Dim tstr As String = Pluralize(t1.TypeName, False, True)

        ' Create the undos
        If undos Is Nothing Then
            undos = New UndoPack(If(selRows.Count > 1, "Clear the failure modes from multiple " & tstr & ".", String.Empty))
        End If

        For Each item As T In selRows
            item.FailureModes.Clear(undos)
        Next
        Return selRows.Count
    End Function

    ''' <summary>
    ''' Clears the <see cref="FragilityCurve"/> values from the selected cells in a
    ''' <see cref="C1FlexGrid"/>.
    ''' </summary>
    ''' <typeparam name="T">the type of item on the grid</typeparam>
    ''' <param name="grid">the grid to clear</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which to place undo
    ''' details</param>
    ''' <returns>the number of items in the <see cref="C1FlexGrid.DataSource">data
    ''' source</see> who had relevant values cleared.</returns>
    Public Shared Function OnDeleteFragilityCurveCellContents(Of T As {IEntity, IFragile})(grid As C1FlexGrid,
                                                                                           Optional undos As IUndoPack = Nothing) As Integer
        Dim selRows As IReadOnlyCollection(Of T) = GetSelectedBoundRowItems(Of T)(grid, False)
        If selRows.Count = 0 Then Return 0

        Dim t1 As T = selRows.First()
        Dim tstr As String = Pluralize(t1.TypeName, False, True)

        ' Create the undos
        If undos Is Nothing Then
            undos = New UndoPack(If(selRows.Count > 1, "Clear the fragility curves from multiple " & tstr & ".", String.Empty))
        End If

        For Each item As T In selRows
            item.FragilityCurves.Clear(undos)
        Next
        Return selRows.Count
    End Function

    ''' <summary>
    ''' Performs <see cref="C1FlexGrid"/> deletion for the case of a 
    ''' <see cref="ISpecified(Of SpecT)"/>
    ''' </summary>
    ''' <typeparam name="SpecT">the type of specification</typeparam>
    ''' <typeparam name="T">the type of the object</typeparam>
    ''' <param name="grid">the <see cref="C1FlexGrid"/> whose items are to be edited</param>
    ''' <param name="masterList">the <see cref="IKeyedCollectionWithUndo(Of Guid, T)"/> from which to remove</param>
    ''' <param name="itemTag">String used for undo purposes indicating the type being removed</param>
    ''' <param name="ownerTag">String used for undo purposes indicating the container from
    ''' which items are removed</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which details can be
    ''' placed so as to implement an undo</param>
    ''' <param name="specColName">the name of the column in which "Specifications" are
    ''' located</param>
    ''' <returns>the number of listed items that were removed from the list</returns>
    Public Shared Function OnDeleteFromSpecifiedObjectGrid(Of SpecT As Specification, T As {IEntity, ISpecified(Of SpecT)})(
                                                          grid As C1FlexGrid,
                                                          masterList As IKeyedCollectionWithUndo(Of Guid, T),
                                                          itemTag As String, ownerTag As String,
                                                          Optional undos As IUndoPack = Nothing,
                                                          Optional specColName As String = "SpecificationsCol") As Integer
        ' If whole rows are selected, the items are deleted. The cell contents are cleared
        ' only when nothing was deleted.
        Dim retval = DeleteSelectedItems(grid, masterList, itemTag, ownerTag, undos, True)
        If retval > 0 Then Return retval

        Return OnDeleteSpecificationCellContents(Of SpecT, T)(grid, undos)
    End Function

    ''' <summary>
    ''' Performs <see cref="C1FlexGrid"/> deletion for the case of a specified, unreliable
    ''' and fragile item
    ''' </summary>
    ''' <typeparam name="SpecT">the type of specification</typeparam>
    ''' <typeparam name="T">the type of the object</typeparam>
    ''' <param name="grid">the <see cref="C1FlexGrid"/> whose items are to be edited</param>
    ''' <param name="masterList">the <see cref="IKeyedCollectionWithUndo(Of Guid, T)"/> from which to remove</param>
    ''' <param name="itemTag">String used for undo purposes indicating the type being removed</param>
    ''' <param name="ownerTag">String used for undo purposes indicating the container from
    ''' which items are removed</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which details can be
    ''' placed so as to implement an undo</param>
    ''' <param name="specColName">the name of the column in which "Specifications" are
    ''' located</param>
    ''' <param name="fmColName">the name of the column in which Failure Modes are
    ''' located</param>
    ''' <param name="fcColName">the name of the column in which Fragility Curves are
    ''' located</param>
    ''' <returns>the number of listed items that were removed from the list</returns>
    Public Shared Function OnDeleteFromSpecifiedUnreliableGrid(Of SpecT As Specification, T As {IEntity, IUnreliable(Of FailureMode), ISpecified(Of SpecT), IFragile})(
                                                          grid As C1FlexGrid,
                                                          masterList As IKeyedCollectionWithUndo(Of Guid, T),
                                                          itemTag As String, ownerTag As String,
                                                          Optional undos As IUndoPack = Nothing,
                                                          Optional specColName As String = "SpecificationsCol",
                                                          Optional fmColName As String = "FailModes",
                                                          Optional fcColName As String = "FragCurves") As Integer
        Dim retval = DeleteSelectedItems(grid, masterList, itemTag, ownerTag, undos, True)
        If retval > 0 Then Return retval

        Dim selItems = GetSelectedBoundRowItems(Of T)(grid, False)
        If selItems.Count = 0 Then Return 0

        Dim t1 = selItems.First()
        Dim tstr As String = Pluralize(t1.TypeName, False, True)

        ' Let's find which cells were selected.
        Dim sel = grid.Selection
        Dim specCol As Integer = grid.Cols(specColName).Index
        Dim fmCol As Integer = grid.Cols(fmColName).Index
        Dim fcCol As Integer = grid.Cols(fcColName).Index

        ' What gets cleared depends on which of the three columns lie inside the selection's
        ' column range.
        Dim specSelected = sel.ContainsCol(specCol)
        Dim fmSelected = sel.ContainsCol(fmCol)
        Dim fcSelected = sel.ContainsCol(fcCol)

        If Not specSelected AndAlso Not fmSelected AndAlso Not fcSelected Then
            Return 0
        End If

        ' r1 <> r2 means several rows are selected; c1 <> c2 means several columns.
        Dim multiCellsSelected As Boolean = sel.r1 <> sel.r2
        Dim multiPropsSelected As Boolean = sel.c1 <> sel.c2

        If undos Is Nothing Then
            ' The name is chosen in this order: specifications, then failure modes, then
            ' fragility curves.
            Dim propStr As String = If(specSelected, "specifications",
                                    If(fmSelected, "failure modes",
                                    "fragility curves"))

            Dim propDesStr As String = If(multiPropsSelected, "multiple properties", propStr)
            Dim entDesStr As String = If(multiCellsSelected, "multiple " & tstr, selItems.First().GetTypeAndIDString)
            If Not multiPropsSelected AndAlso Not multiCellsSelected Then
                Dim specCnt As Integer = 0
                Dim pens As IEnumerable = Nothing
                If specSelected Then
                    pens = selItems.First().Specifications
                ElseIf fmSelected Then
                    pens = selItems.First().FailureModes
                ElseIf fcSelected Then
                    pens = selItems.First().FragilityCurves
                End If
                ' Counting stops at 2, because only "one or fewer" versus "more" matters.
                For Each p In pens
                    specCnt += 1
                    If specCnt > 1 Then Exit For
                Next

                ' A single cell holding at most one entry gets no named pack here; each
                ' clearing routine then makes its own.
                If specCnt <= 1 Then
                    propDesStr = Nothing
                    entDesStr = Nothing
                End If
            End If

            If Not String.IsNullOrEmpty(propDesStr) Then _
                undos = New UndoPack("Clear " & propDesStr & " from " & entDesStr & ".")

        End If

        Dim retSpec As Integer = 0
        Dim retOther As Integer = 0

        If specSelected Then
            retSpec = OnDeleteSpecificationCellContents(Of SpecT, T)(grid, undos)
        End If

        If fmSelected Then
            retOther = OnDeleteFailureModeCellContents(Of T)(grid, undos)
        End If

        If fcSelected Then
            retOther = OnDeleteFragilityCurveCellContents(Of T)(grid, undos)
        End If

        ' Each clearing routine returns the number of selected items, so the maximum equals
        ' that number whenever anything was cleared.
        Return Math.Max(retSpec, retOther)
    End Function

    ''' <summary>
    ''' Performs <see cref="C1FlexGrid"/> deletion for the case of an
    ''' <see cref="IUnreliable(Of FailureMode)"/>.
    ''' </summary>
    ''' <typeparam name="T">the type of the object</typeparam>
    ''' <param name="grid">the <see cref="C1FlexGrid"/> whose items are to be edited</param>
    ''' <param name="masterList">the <see cref="IKeyedCollectionWithUndo(Of Guid, T)"/>
    ''' from which to remove</param>
    ''' <param name="itemTag">String used for undo purposes indicating the type being removed</param>
    ''' <param name="ownerTag">String used for undo purposes indicating the container from
    ''' which items are removed</param>
    ''' <param name="undos">the <see cref="IUndoPack"/>, if any, in which details can be
    ''' placed so as to implement an undo</param>
    ''' <param name="fmColName">the name of the column in which "Failure Modes" are
    ''' located</param>
    ''' <returns>the number of listed items that were removed from the list</returns>
    Public Shared Function OnDeleteFromUnreliableGrid(Of T As {IEntity, IUnreliable(Of FailureMode)})(
                                                          grid As C1FlexGrid,
                                                          masterList As IKeyedCollectionWithUndo(Of Guid, T),
                                                          itemTag As String, ownerTag As String,
                                                          Optional undos As IUndoPack = Nothing,
                                                          Optional fmColName As String = "FailModes") As Integer
        Dim retval = DeleteSelectedItems(grid, masterList, itemTag, ownerTag, undos, True)
        If retval > 0 Then Return retval

        ' Find out whether the failure mode column is selected
        Dim sel = grid.Selection
        Dim fmCol As Integer = grid.Cols(fmColName).Index
        Dim fmSelected = sel.ContainsCol(fmCol)
        If Not fmSelected Then
            ' retval is 0 here, because a positive count already returned above.
            Return retval
        End If

        Dim selItems = GetSelectedBoundRowItems(Of T)(grid, False)
        If selItems.Count = 0 Then Return 0

        Dim t1 = selItems.First()
        Dim tstr As String = Pluralize(t1.TypeName, False, True)

        ' Gather some information here.
        Dim multiCellsSelected As Boolean = sel.r1 <> sel.r2
        Dim multiPropsSelected As Boolean = sel.c1 <> sel.c2

        ' Generate the undos
        If undos Is Nothing Then
            Dim propDesStr As String = If(multiPropsSelected, "multiple properties", "failure modes")
            Dim entDesStr As String = If(multiCellsSelected, "multiple " & tstr, selItems.First().GetTypeAndIDString)
            If Not multiPropsSelected AndAlso Not multiCellsSelected Then
                Dim specCnt As Integer = 0
                For Each p In selItems.First().FailureModes
                    specCnt += 1
                    If specCnt > 1 Then Exit For
                Next

                ' At most a single failure mode is being cleared, so no named undo is needed.
                If specCnt <= 1 Then
                    propDesStr = Nothing
                    entDesStr = Nothing
                End If
            End If

            If Not String.IsNullOrEmpty(propDesStr) Then _
                undos = New UndoPack("Clear " & propDesStr & " from " & entDesStr & ".")
        End If

        Return OnDeleteFailureModeCellContents(Of T)(grid, undos)
    End Function

    Public Shared Sub LoadPropertyDescriptions(forGrid As C1FlexGrid, fromType As Type,
                                               intoDict As IDictionary(Of String, String))
        For Each gridCol As Column In forGrid.Cols
            Dim cname As String = gridCol.Name
            Dim toolTipString As String = MDT.UtilFuncs.GetDisplayValue(fromType, cname)
            ' Columns without a display value are left out. IDictionary.Add throws if a column
            ' already has an entry.
            If Not String.IsNullOrEmpty(toolTipString) Then intoDict.Add(cname, toolTipString)
        Next
    End Sub

#End Region

#Region "Copy Down"

    Public Shared Sub CopySpecsDown(Of SpecT As Specification, ItemT As {IEntity, ISpecified(Of SpecT)})(
                                                      inList As IReadOnlyList(Of ItemT), fromItem As Integer, Optional clearFirst As Boolean = True,
                                                      Optional undos As IUndoPack = Nothing)
        ' Nothing to copy when the source is the last item or past the end.
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As ItemT = inList(fromItem)
        Dim specs = sourceSpec.Specifications
        If undos Is Nothing Then undos = New UndoPack("Copy all specifications from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As ItemT = inList(i)
            ' Targets whose list already matches by unique ID are skipped, so they get no undo
            ' entries.
            If AreSpecListsTheSame(Of SpecT, ItemT)(sourceSpec, targetSpec) Then Continue For
            ' With clearFirst False, the source specifications are added on top of the
            ' target's own.
            If clearFirst Then targetSpec.Specifications.Clear(undos)
            For Each s In specs
                ' Specifications and tanks are added as they are. Failure modes and fragility
                ' curves, by contrast, are cloned for each target.
                targetSpec.Specifications.Add(s, undos)
            Next
        Next
    End Sub

    Public Shared Sub CopyDieselTanksDown(inList As IReadOnlyList(Of DieselGenerator), fromItem As Integer, Optional clearFirst As Boolean = True, Optional undos As IUndoPack = Nothing)
        CopyTanksDown(Of DieselGenerator, DieselTank)(inList, fromItem, clearFirst, Function(dg) dg.Tanks, undos)
    End Sub

    Public Shared Sub CopyPropaneTanksDown(inList As IReadOnlyList(Of PropaneGenerator), fromItem As Integer, Optional clearFirst As Boolean = True, Optional undos As IUndoPack = Nothing)
        CopyTanksDown(Of PropaneGenerator, PropaneTank)(inList, fromItem, clearFirst, Function(pg) pg.Tanks, undos)
    End Sub

    Private Shared Sub CopyTanksDown(Of T As IEntity, TankT)(inList As IReadOnlyList(Of T), fromItem As Integer, clearFirst As Boolean, tanksGetter As Func(Of T, IKeyedCollectionWithUndo(Of Guid, TankT)), Optional undos As IUndoPack = Nothing)
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As T = inList(fromItem)
        Dim srcTanks = tanksGetter(sourceSpec)
        If undos Is Nothing Then undos = New UndoPack("Copy all tanks from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As T = inList(i)
            Dim targTanks = tanksGetter(targetSpec)
            ' Targets whose tank list already equals the source list are skipped, and tanks
            ' are added as they are.
            If Common.Collections.UtilFuncs.ItemListEquality(Of TankT, TankT)(srcTanks, targTanks, Nothing) Then Continue For
            If clearFirst Then targTanks.Clear(undos)
            For Each s In srcTanks
                targTanks.Add(s, undos)
            Next
        Next
    End Sub

    Public Shared Sub CopyLoadSectionDown(inList As IReadOnlyList(Of UninterruptiblePowerSupply), fromItem As Integer, Optional undos As IUndoPack = Nothing)
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As UninterruptiblePowerSupply = inList(fromItem)
        Dim ls = sourceSpec.LoadSection
        If undos Is Nothing Then undos = New UndoPack("Copy load section from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As UninterruptiblePowerSupply = inList(i)
            ' Every later item is given the same LoadSection value.
            targetSpec.LoadSection(undos) = ls
        Next
    End Sub

    Public Shared Sub CopyBaselineSpecDown(Of SpecT As Specification, ItemT As {IEntity, ISpecified(Of SpecT)})(
                                                     inList As IReadOnlyList(Of ItemT), fromItem As Integer,
                                                     Optional undos As IUndoPack = Nothing)
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As ItemT = inList(fromItem)
        Dim bSpec = sourceSpec.BaselineSpecification
        If undos Is Nothing Then undos = New UndoPack("Copy baseline specification from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As ItemT = inList(i)
            ' Every later item is given the same baseline specification.
            targetSpec.BaselineSpecification(undos) = bSpec
        Next
    End Sub

    Public Shared Sub CopyFailureModesDown(Of ItemT As {IEntity, IUnreliable(Of FailureMode)})(
                                                      inList As IReadOnlyList(Of ItemT), fromItem As Integer, Optional clearFirst As Boolean = True,
                                                      Optional undos As IUndoPack = Nothing)
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As ItemT = inList(fromItem)
        Dim fs = sourceSpec.FailureModes
        If undos Is Nothing Then undos = New UndoPack("Copy all failure modes from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As ItemT = inList(i)
            If clearFirst Then targetSpec.FailureModes.Clear(undos)
            For Each f In fs
                ' Each target gets its own clone of each failure mode. Unlike specifications,
                ' there is no equality check: every later item is cleared (when clearFirst is
                ' set) and filled again.
                targetSpec.FailureModes.Add(CType(f.Clone(False), FailureMode), undos)
            Next
        Next
    End Sub

    Public Shared Sub CopyFragilityCurvesDown(Of ItemT As {IEntity, IFragile})(
                                                      inList As IReadOnlyList(Of ItemT), fromItem As Integer, Optional clearFirst As Boolean = True,
                                                      Optional undos As IUndoPack = Nothing)
        If fromItem >= inList.Count - 1 Then Exit Sub

        Dim sourceSpec As ItemT = inList(fromItem)
        Dim fs = sourceSpec.FragilityCurves
        If undos Is Nothing Then undos = New UndoPack("Copy all fragility curves from " & sourceSpec.GetTypeAndIDString & " down.")
        For i As Integer = fromItem + 1 To inList.Count - 1
            Dim targetSpec As ItemT = inList(i)
            If clearFirst Then targetSpec.FragilityCurves.Clear(undos)
            For Each f In fs
                ' Curves keep their keys; only the values are cloned.
                targetSpec.FragilityCurves.Add(f.Key, CType(f.Value.Clone(False), FragilityCurve), undos)
            Next
        Next
    End Sub

    Private Shared Function AreSpecListsTheSame(Of SpecT As Specification, ItemT As {IEntity, ISpecified(Of SpecT)})(
                                                                 item1 As ItemT, item2 As ItemT) As Boolean
        ' The lists are compared by unique ID, not by content.
        Return Common.Collections.UtilFuncs.ItemListEquality(item1.Specifications, item2.Specifications, UniquelyIdentifiedComparer(Of SpecT).INSTANCE)
    End Function

#End Region

#Region "Forms & Tool Strips"

    Public Shared Sub LockToolStripToParent(ts As ToolStrip)
        ' The preventer is not stored anywhere. The BeginDrag and EndDrag handlers keep it
        ' alive as long as the tool strip holds them.
        Dim tspc As New ToolStripParentChangePreventer(ts)
    End Sub

    Public Shared Function FindFirstUndoForm(onCont As Control) As frmBase
        If onCont Is Nothing Then Return Nothing

        ' Returns the control itself or its nearest ancestor that is a frmBase.
        Return If(TryCast(onCont, frmBase), FindFirstUndoForm(onCont.Parent))
    End Function

    Public Shared Function FindSubformUtilities(forCont As Control) As SubformUtilities
        If forCont Is Nothing Then Return Nothing

        ' At each level MDTForm is checked before frmWizardBase, and the search then moves up
        ' to the parent.
        Dim frm = TryCast(forCont, MDTForm)
        If frm IsNot Nothing Then Return frm.Utilities

        Dim wiz = TryCast(forCont, frmWizardBase)
        If wiz IsNot Nothing Then Return wiz.Utilities

        Return FindSubformUtilities(forCont.Parent)
    End Function

    Public Shared Function GetParentSubformUtilites(ofCont As Control) As SubformUtilities
        ' Only the top-level form is examined, unlike FindSubformUtilities.
        Dim fParent As Form = TryCast(ofCont.TopLevelControl, Form)
        If fParent Is Nothing Then Return Nothing
        Dim frm = TryCast(fParent, MDTForm)
        If frm IsNot Nothing Then Return frm.Utilities

        Dim wiz = TryCast(fParent, frmWizardBase)
        If wiz IsNot Nothing Then Return wiz.Utilities

        Dim app = TryCast(fParent, frmMDT)
        If app IsNot Nothing Then
            ' For the main application form, a new SubformUtilities with new helper objects is
            ' built on every call.
            Dim changeSaver = New frmMDT.ChangeSaver(app)
            Dim changeDetector = New MDTForm.SerializedApplicationChangeDetector(Driver.INSTANCE)
            Dim saveSolveRunner = New frmMDT.SolverRunner(app)
            Return New SubformUtilities(app.UndoStack, changeSaver, changeDetector, saveSolveRunner, app.UIConfiguration)
        End If

        Return Nothing
    End Function

    Public Shared Function PointF2Point(pf As PointF, Optional offsetX As Integer = 0, Optional offsetY As Integer = 0) As Point
        ' CInt rounds to the nearest integer with halves going to even: 2.5 becomes 2 and 3.5
        ' becomes 4. The offsets are added after rounding.
        Return New Point(CInt(pf.X) + offsetX, CInt(pf.Y) + offsetY)
    End Function

#End Region

#Region "Grid formatting"

    ''' <summary>
    ''' Selects and scrolls to the row at the given index in a <see cref="C1FlexGrid"/> 
    ''' that has a DataSource list
    ''' </summary>
    ''' <param name="boundGrid">The <see cref="C1FlexGrid"/> instance to select 
    ''' and scroll to the given item</param>
    ''' <param name="itemNum">The index of the item to select and scroll to</param>
    Public Shared Sub SelectAndScrollToRow(boundGrid As C1FlexGrid, itemNum As Integer)
        ' itemNum counts data rows, so the fixed rows are added.
        Dim rowNum As Integer = itemNum + boundGrid.Rows.Fixed
        boundGrid.Row = rowNum
        boundGrid.Rows(rowNum).Selected = True
    End Sub

    ''' <summary>
    ''' Selects and scrolls to the row in a <see cref="C1FlexGrid"/> that has a DataSource 
    ''' list according to the given item
    ''' </summary>
    ''' <typeparam name="T">Generic type parameter of the type of items in the bound list</typeparam>
    ''' <param name="boundGrid">The <see cref="C1FlexGrid"/> instance to select and scroll to the given 
    ''' item</param>
    ''' <param name="item">The item to select and scroll to</param>
    Public Shared Sub SelectAndScrollToRow(Of T)(boundGrid As C1FlexGrid, item As T)
        Dim lik As IList(Of T) = TryCast(boundGrid.DataSource, IList(Of T))
        ' Only grids bound to an IList(Of T) are handled; any other data source leaves the
        ' selection unchanged.
        If lik IsNot Nothing Then
            Dim rowNum As Integer = lik.IndexOf(item) + boundGrid.Rows.Fixed

            boundGrid.Row = rowNum
            boundGrid.Rows(rowNum).Selected = True
        End If
    End Sub

    Public Shared Sub MergeAndFormatVoltageCells(inGrid As C1FlexGrid,
                                                        Optional realVoltColName As String = "RealVoltage",
                                                        Optional reactVoltColName As String = "ReactiveVoltage")
        ' Validate both column names are contained for sanity
        If Not inGrid.Cols.Contains(realVoltColName) OrElse Not inGrid.Cols.Contains(reactVoltColName) Then Exit Sub

        ' Store the row and column coordinates for the merging
        Dim fixedRows As Integer = inGrid.Rows.Fixed
        ' The grid needs at least two fixed rows: row 0 carries the merged header and the last
        ' fixed row the sub-headers. With a single fixed row, the sub-headers overwrite the
        ' merged one.
        Dim realColNum As Integer = inGrid.Cols(realVoltColName).Index
        Dim imagColNum As Integer = inGrid.Cols(reactVoltColName).Index

        ' Merge cells together
        Dim cr As CellRange = inGrid.GetCellRange(0, realColNum, 0, imagColNum)
        ' Row 0 is merged across both columns into one header. The two columns need to be
        ' adjacent, because the range also covers any columns in between.
        cr.Style = inGrid.Styles.Item("CenteredText")
        inGrid.MergedRanges.Add(cr)

        ' Add mid-level headers for the "Complex" type
        inGrid(fixedRows - 1, realColNum) = "Real"
        inGrid(fixedRows - 1, imagColNum) = "Reactive"

        ' Set mid-level headers to centered text
        inGrid.SetCellStyle(fixedRows - 1, realColNum, "CenteredText")
        inGrid.SetCellStyle(fixedRows - 1, imagColNum, "CenteredText")

        ' Make the "Imaginary" portion of the voltage header invisible
        inGrid.Cols(imagColNum).Visible = False
    End Sub

    Public Shared Sub MergeAndFormatImpedanceCells(inGrid As C1FlexGrid,
                                                          Optional resistColName As String = "Resistance",
                                                          Optional reactColName As String = "Reactance")
        ' Store the row and column coordinates for the merging
        Dim fixedRows As Integer = inGrid.Rows.Fixed
        ' Same layout as the voltage columns, except that the column names themselves become
        ' the sub-header text.
        Dim realColNum As Integer = inGrid.Cols(resistColName).Index
        Dim imagColNum As Integer = inGrid.Cols(reactColName).Index

        ' Merge cells together
        Dim CR As CellRange = inGrid.GetCellRange(0, realColNum, 0, imagColNum)
        CR.Style = inGrid.Styles.Item("CenteredText")
        inGrid.MergedRanges.Add(CR)

        ' Add mid-level headers for the "Complex" type
        inGrid(fixedRows - 1, realColNum) = resistColName
        inGrid(fixedRows - 1, imagColNum) = reactColName

        ' Set mid-level headers to centered text
        inGrid.SetCellStyle(fixedRows - 1, realColNum, "CenteredText")
        inGrid.SetCellStyle(fixedRows - 1, imagColNum, "CenteredText")

        ' Make the "Imaginary" portion of the impedance header invisible
        inGrid.Cols(imagColNum).Visible = False
    End Sub

    Public Shared Sub MergeDownAllHeaderCells(inGrid As C1FlexGrid, ParamArray exclusions As String())
        Dim cCol = inGrid.Cols
        For j As Integer = cCol.Fixed To cCol.Count - 1
            ' Exclusions match the exact column name, case-sensitively. Fixed columns are
            ' never merged.
            If Not exclusions.Contains(cCol(j).Name) Then
                MergeDownHeaderCells(inGrid, cCol(j).Name)
            End If
        Next
    End Sub

    Public Shared Sub MergeDownHeaderCells(inGrid As C1FlexGrid, colName As String)
        ' Store the row and column coordinates for the merging
        Dim fixedRows As Integer = inGrid.Rows.Fixed
        Dim realColNum As Integer = inGrid.Cols(colName).Index

        ' Merge cells together
        Dim CR As CellRange = inGrid.GetCellRange(0, realColNum, fixedRows - 1, realColNum)
        ' Merges the column's cells from row 0 through the last fixed row into one header
        ' cell.
        inGrid.MergedRanges.Add(CR)
    End Sub

#End Region

#Region "Drop results"

    Public Shared Function MakeNonePair(errLogMsg As String) As Pair(Of DragDropEffects, Log)
        Return MakePair(DragDropEffects.None, MDT.UtilFuncs.MakeErrorLog(errLogMsg))
    End Function

    Public Shared Function MakeNonePair(errLog As Log) As Pair(Of DragDropEffects, Log)
        Return MakePair(DragDropEffects.None, errLog)
    End Function

    Public Shared Function MakeAllowAllPair(Optional errLogMsg As String = "") As Pair(Of DragDropEffects, Log)
        ' An empty or Nothing message gives an empty log rather than an error log.
        Return MakeAllowAllPair(If(String.IsNullOrEmpty(errLogMsg), New Log(), MDT.UtilFuncs.MakeErrorLog(errLogMsg)))
    End Function

    Public Shared Function MakeAllowAllPair(errLog As Log) As Pair(Of DragDropEffects, Log)
        Return MakePair(DragDropEffects.All, errLog)
    End Function

#End Region

#Region "Specification selectors"

    Public Shared Sub GetUnboundSpecSelectorValue(grid As C1FlexGrid, e As UnboundValueEventArgs, specifiedEntity As ISpecifiedBase, selectingBaselineSpec As Boolean, Optional selColName As String = "Selected")
        Dim selCol As Integer = grid.Cols(selColName).Index
        If e.Col <> selCol Then Exit Sub
        ' With no entity, every row reads as unchecked.
        If specifiedEntity Is Nothing Then
            e.Value = False
            Return
        End If

        Dim spec = GetBoundRowItem(Of Specification)(grid, e.Row)
        If spec Is Nothing Then
            e.Value = False
            Return
        End If

        If selectingBaselineSpec Then
            ' The baseline is compared by reference; the allowed set is checked by GUID key.
            e.Value = specifiedEntity.BaseBaselineSpecification Is spec
        Else
            e.Value = specifiedEntity.BaseSpecifications.ContainsKey(spec.GUID)
        End If
    End Sub

    Public Shared Sub SetUnboundSpecSelectorValue(Of SpecT As Specification, EntT As ISpecified(Of SpecT))(grid As C1FlexGrid, e As UnboundValueEventArgs, specifiedEntity As EntT, selectingBaselineSpec As Boolean, nullSpec As SpecT, Optional selColName As String = "Selected")
        Dim selCol As Integer = grid.Cols(selColName).Index
        ' Unlike the getter, this checks the entity before the column.
        If specifiedEntity Is Nothing Then Exit Sub
        If e.Col <> selCol Then Exit Sub

        Dim spec = GetBoundRowItem(Of SpecT)(grid, e.Row)
        Dim setVal = CBool(e.Value)

        If selectingBaselineSpec Then
            If setVal Then
                specifiedEntity.BaselineSpecification = spec
            Else
                ' Unchecking the baseline sets nullSpec, not Nothing.
                specifiedEntity.BaselineSpecification = nullSpec
            End If
        Else
            If setVal Then
                specifiedEntity.Specifications.Add(spec)
            Else
                specifiedEntity.Specifications.Remove(spec)
            End If
        End If
        ' The whole column is repainted, because changing the baseline can change the check
        ' state of other rows.
        grid.Cols(selCol).Invalidate()
    End Sub

#End Region

#Region "Load tooltips"

    Public Shared Function BuildHTMLLoadTooltipTable(loadCont As ILoadContainer, Optional includeTierCol As Boolean = True) As String
        Dim incs = loadCont.LoadDataSets
        ' No load data sets: an empty string, not an empty table.
        If incs.Count = 0 Then Return String.Empty
        Dim retval As New System.Text.StringBuilder(1024)

        retval.AppendLine("<table border=""2"">")
        retval.AppendLine("<tr>")
        retval.Append("<th></th>")
        If includeTierCol Then
            retval.Append("<th><b>Tier</b></th>")
        End If
        retval.Append("<th><b>Min (kW)</b></th>")
        retval.Append("<th><b>Average (kW)</b></th>")
        retval.AppendLine("<th><b>Max (kW)</b></th>")
        retval.AppendLine("</tr>")
        ' The aggregated row appears only when there is more than one data set.
        If incs.Count > 1 Then
            WriteTableRow("Aggregated", String.Empty, loadCont.LoadValues, retval, includeTierCol)
        End If

        For Each dat In incs
            ' A data set without a tier shows an empty tier cell.
            Dim tierStr As String = If(dat.LoadTier Is Nothing, String.Empty, dat.LoadTier.StringID)
            WriteTableRow(dat.StringID, tierStr, dat.LoadValues, retval, includeTierCol)
        Next
        retval.AppendLine("</table>")
        Return retval.ToString()
    End Function

    Public Shared Function BuildHTMLLoadTooltipTable(loadConts As IEnumerable(Of ILoadContainer), Optional includeTierCol As Boolean = True) As String
        If IsNullOrEmpty(loadConts) Then Return String.Empty

        ' Data sets are grouped by tier, and the untiered ones are gathered separately.
        Dim incs As New UIDDictionary(Of LoadTier, List(Of LoadDataWithTier))(6)
        Dim noTier As New List(Of LoadDataWithTier)(4)
        For Each lcn In loadConts
            For Each dat In lcn.LoadDataSets
                Dim lst As List(Of LoadDataWithTier) = Nothing
                Dim key As LoadTier = dat.LoadTier

                If key Is Nothing Then
                    noTier.Add(dat)
                    Continue For
                End If

                If Not incs.TryGetValue(key, lst) Then
                    lst = New List(Of LoadDataWithTier)(3)
                    incs.Add(key, lst)
                End If
                lst.Add(dat)
            Next
        Next

        ' Distinct tiers plus untiered data sets, so two untiered sets alone still get an
        ' aggregated row. Example: tiers A and B plus one untiered set give 3.
        Dim cnt As Integer = incs.Count + noTier.Count

        If cnt = 0 Then Return String.Empty
        Dim retval As New System.Text.StringBuilder(1024)

        retval.AppendLine("<table border=""2"">")
        retval.AppendLine("<tr>")
        retval.Append("<th></th>")
        If includeTierCol Then
            retval.Append("<th><b>Tier</b></th>")
        End If
        retval.Append("<th><b>Min</b></th>")
        retval.Append("<th><b>Average</b></th>")
        retval.AppendLine("<th><b>Max</b></th>")
        retval.AppendLine("</tr>")
        If cnt > 1 Then
            Dim loadStats = MDT.UtilFuncs.ComputeLoadStats(loadConts)
            WriteTableRow("Aggregated", String.Empty, loadStats, retval, includeTierCol)
        End If

        Dim tierDats As New List(Of Pair(Of LoadTier, Tuple(Of Double, Double, Double)))(incs.Count)
        For Each kvp In incs
            Dim key = kvp.Key
            Dim loadStats = MDT.UtilFuncs.ComputeLoadStats(loadConts, key)
            tierDats.Add(MakePair(key, loadStats))
        Next

        ' Sorted by ascending Priority. List.Sort is not stable, so tiers with equal priority
        ' may come out in any order.
        tierDats.Sort(New LoadDataComparer())

        For Each dat In tierDats
            ' Tier rows leave the label empty and show the tier's StringID in the tier column.
            WriteTableRow(String.Empty, dat.First.StringID, dat.Second, retval, includeTierCol)
        Next

        If noTier.Count > 0 Then
            ' A single row covers all the untiered data.
            Dim loadStats = MDT.UtilFuncs.ComputeLoadStats(loadConts, Nothing)
            WriteTableRow(String.Empty, HTMLify("<unassigned>", True), loadStats, retval, includeTierCol)
        End If

        retval.AppendLine("</table>")
        Return retval.ToString()
    End Function

    Private Class LoadDataComparer
        Implements IComparer(Of Pair(Of LoadTier, Tuple(Of Double, Double, Double)))

        Public Function Compare(x As Pair(Of LoadTier, Tuple(Of Double, Double, Double)), y As Pair(Of LoadTier, Tuple(Of Double, Double, Double))) As Integer Implements IComparer(Of Pair(Of LoadTier, Tuple(Of Double, Double, Double))).Compare
            ' Orders tiers by ascending priority.
            Return x.First.Priority.CompareTo(y.First.Priority)
        End Function

    End Class

    ''' <summary>
    ''' Writes one row: the label, the tier when included, then First, Second and Third as min,
    ''' average and max.
    ''' </summary>
    Private Shared Sub WriteTableRow(label As String, tier As String, loadDat As Tuple(Of Double, Double, Double), into As System.Text.StringBuilder, Optional includeTierCol As Boolean = True)
        into.AppendLine("<tr>")
        into.Append("<td><b>").Append(label).Append("</b></td>")
        If includeTierCol Then
            into.Append("<td>").Append(tier).Append("</td>")
        End If
        into.Append("<td><center>")
        ' "0.###" gives at most three decimals and drops trailing zeros: 3.14159 prints 3.142,
        ' 12.5 prints 12.5, and 7 prints 7. The current culture's decimal separator is used.
        into.Append(loadDat.First.ToString("0.###"))
        into.Append("</center></td>")
        into.Append("<td><center>")
        into.Append(loadDat.Second.ToString("0.###"))
        into.Append("</center></td>")
        into.Append("<td><center>")
        into.Append(loadDat.Third.ToString("0.###"))
        into.Append("</center></td>")
        into.AppendLine("</tr>")
    End Sub

#End Region

#Region "Description Tooltip methods for Grids"

    ''' <summary>
    ''' Adds a tooltip description for a volume column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose volume is specified (e.g. "gasoline
    ''' tank")</param>
    ''' <param name="units">the units which the user can set</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddVolumeColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "Volume")
        ' Only Nothing picks the default unit string; an empty string is used as given.
        If units Is Nothing Then units = Driver.Units.CubicFoot.ToUnitString(True)
        ' IDictionary.Add throws when colName already has a description, so each column can be
        ' described only once per dictionary.
        toDict.Add(colName, "The volume of this type and size of " & assetType & " (" & units & ").")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a weight column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose weight is specified 
    ''' (e.g. "gasoline tank")</param>
    ''' <param name="units">the units which the user can set</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddWeightColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "Weight")
        If units Is Nothing Then units = Driver.Units.PoundForce.ToUnitString(True)
        toDict.Add(colName, "The weight of this type and size of " & assetType & " (" & units & ").")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a unit system column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose unit system is specified</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddUnitSystemColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "UnitSystem")
        toDict.Add(colName, "The system of units for all the " & Pluralize(assetType, False, True) & " of this type.")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a string id column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset that is named</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddStringIDColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "StringID")
        toDict.Add(colName, "The name of the " & assetType & ".")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a notes column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset the notes are for</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddNotesColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "Notes")
        toDict.Add(colName, "Any user supplied notes associated with the " & assetType & ".")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a specification failure modes column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset the failure modes are for</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddSpecificationFailureModeColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "FailModes")
        toDict.Add(colName, "The failure modes intrinsic to " & Pluralize(assetType, False, True) & " of this type.")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for an entity's failure mode and fragility curve columns to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip descriptions are to be added</param>
    ''' <param name="assetType">the type of asset the columns are for</param>
    Public Shared Sub AddUnreliableColumnDescriptions(toDict As IDictionary(Of String, String),
                                                             assetType As String)
        ' These column names match the defaults used by the deletion routines.
        AddFailureModeColumnDescription(toDict, assetType, "FailModes")
        AddFragilityCurveColumnDescription(toDict, assetType, "FragCurves")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for an entity's failure mode column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset the failure modes are for</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddFailureModeColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "FailModes")
        toDict.Add(colName, "The locational failure modes for this " & assetType & ".")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for an entity's fragility curve column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset the fragility curves are for</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddFragilityCurveColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String, Optional colName As String = "FragCurves")
        toDict.Add(colName, "The fragility curves for this " & assetType & ".")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a cost column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose cost is specified 
    ''' (e.g. "gasoline tank")</param>
    ''' <param name="units">the units which the user can set</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddCostColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "Cost")
        If units Is Nothing Then units = Driver.Units.Dollar.ToUnitString(True)
        toDict.Add(colName, "The purchase cost of this type and size of " & assetType & " (" & units & ").")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for an operational cost column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose operational cost is 
    ''' specified (e.g. "gasoline tank")</param>
    ''' <param name="units">the units which the user can set</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddOperationalCostColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "OperationalCost")
        If units Is Nothing Then units = Driver.Units.Dollar.ToUnitString(True)
        toDict.Add(colName, "The operational cost of this type and size of " & assetType & " (" & units & ").")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a retrofit cost column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>. Retrofit 
    ''' cost represents the cost associated with using the baseline specification (i.e.
    ''' existing equipment) in a microgrid solution.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset whose cost is specified 
    ''' (e.g. "gasoline tank")</param>
    ''' <param name="units">the units which the user can set</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddRetrofitCostColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "RetrofitCost")
        If units Is Nothing Then units = Driver.Units.Dollar.ToUnitString(True)
        toDict.Add(colName, "The cost associated with using the baseline specification " &
                   "(existing equipment) in a microgrid solution (" & units & ").")
    End Sub

    ''' <summary>
    ''' Adds a tooltip description for a baseline specification column to a
    ''' <see cref="IDictionary(Of String, String)">grid description dictionary</see>. Baseline 
    ''' specification represents the specification associated with the existing equipment at a given 
    ''' location.
    ''' </summary>
    ''' <param name="toDict">the dictionary to which the tooltip description is to be added</param>
    ''' <param name="assetType">the type of asset with a baseline specification
    ''' (e.g. "gasoline tank")</param>
    ''' <param name="colName">the name of the column the tooltip description is for</param>
    Public Shared Sub AddBaselineSpecificationColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional colName As String = "BaselineSpecCol")
        toDict.Add(colName, "The specification associated with the existing equipment at this location.")
    End Sub

    Public Shared Sub AddAllowableSpecificationsColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional colName As String = "SpecificationsCol")
        toDict.Add(colName, "The specifications describing the possible assets that could be used here " &
                   "(more than 1 indicates a decision variable).")
    End Sub

    Public Shared Sub AddRealVoltageColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "RealVoltage")
        If units Is Nothing Then units = UnitManager.Volt().ToUnitString(True)
        toDict.Add(colName, "The real part of voltage (Cartesian) for this " & assetType & " (" & units & ").")
    End Sub

    Public Shared Sub AddReactiveVoltageColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "ReactiveVoltage")
        If units Is Nothing Then units = UnitManager.Volt().ToUnitString(True)
        toDict.Add(colName, "The imaginary part of voltage (Cartesian) for this " & assetType & " (" & units & ").")
    End Sub

    Public Shared Sub AddVoltageColumnDescriptions(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing)
        ' Both parts use the same units.
        AddRealVoltageColumnDescription(toDict, assetType, units, "RealVoltage")
        AddReactiveVoltageColumnDescription(toDict, assetType, units, "ReactiveVoltage")
    End Sub

    Public Shared Sub AddImpedanceColumnDescriptions(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing)
        AddRealImpedanceColumnDescription(toDict, assetType, units, "Resistance")
        AddReactiveImpedanceColumnDescription(toDict, assetType, units, "Reactance")
    End Sub

    Public Shared Sub AddRealImpedanceColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "Resistance")
        If units Is Nothing Then units = Driver.Units.Ohm.ToUnitString(True)
        toDict.Add(colName, "The real part of impedance (Cartesian) for this " & assetType & " (" & units & ").")
    End Sub

    Public Shared Sub AddReactiveImpedanceColumnDescription(toDict As IDictionary(Of String, String),
                                                  assetType As String,
                                                  Optional units As String = Nothing,
                                                  Optional colName As String = "Reactance")
        If units Is Nothing Then units = Driver.Units.Ohm.ToUnitString(True)
        toDict.Add(colName, "The imaginary part of impedance (Cartesian) for this " & assetType & " (" & units & ").")
    End Sub

    Public Shared Sub AddEntityColumnDescriptions(toDict As IDictionary(Of String, String),
                                                  assetType As String)
        AddStringIDColumnDescription(toDict, assetType, "StringID")
        AddNotesColumnDescription(toDict, assetType, "Notes")
    End Sub

    Public Shared Sub AddSpecificationColumnDescriptions(toDict As IDictionary(Of String, String),
                                                          assetType As String)
        ' The StringID and Notes columns describe the specification, so "specification" is
        ' appended to the asset type. This method and AddSpecifiedColumnDescriptions both add
        ' StringID and Notes, so they cannot share one dictionary.
        AddEntityColumnDescriptions(toDict, assetType & " specification")
        AddCostColumnDescription(toDict, assetType, Nothing, "Cost")
        AddOperationalCostColumnDescription(toDict, assetType, Nothing, "OperationalCost")
        AddVolumeColumnDescription(toDict, assetType, Nothing, "Volume")
        AddWeightColumnDescription(toDict, assetType, Nothing, "Weight")
        AddUnitSystemColumnDescription(toDict, assetType, "UnitSystem")
    End Sub

    Public Shared Sub AddSpecifiedColumnDescriptions(toDict As IDictionary(Of String, String),
                                                     assetType As String)
        AddEntityColumnDescriptions(toDict, assetType)
        AddRetrofitCostColumnDescription(toDict, assetType, Nothing, "RetrofitCost")
        AddBaselineSpecificationColumnDescription(toDict, assetType, "BaselineSpecCol")
        AddAllowableSpecificationsColumnDescription(toDict, assetType, "SpecificationsCol")
    End Sub

    Public Shared Sub AddSpecifiedUnreliableColumnDescriptions(toDict As IDictionary(Of String, String),
                                                                     assetType As String)
        ' The specified and unreliable sets use different column names, so both fit in one
        ' dictionary.
        AddSpecifiedColumnDescriptions(toDict, assetType)
        AddUnreliableColumnDescriptions(toDict, assetType)
    End Sub

#End Region

    ''' <summary>
    ''' Private, so the class cannot be instantiated.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Nested Classes"

    ''' <summary>
    ''' One step of a navigation chain. Execute returns whether the step succeeded and the
    ''' control that the next Nested step searches within.
    ''' </summary>
    Public MustInherit Class BasicNavigation

        Public MustOverride Function Execute(cont As Control) As Pair(Of Boolean, Control)

        ''' <summary>
        ''' True by default, so each step searches inside the control the previous step found.
        ''' </summary>
        Public Property Nested As Boolean = True

        ''' <summary>
        ''' Bit flags from NavigateActions; 0 asks for no extra action.
        ''' </summary>
        Private _Actions As Integer = 0
        Public ReadOnly Property Actions As Integer
            Get
                Return _Actions
            End Get
        End Property

        Public Sub New(Optional actions As Integer = 0)
            _Actions = actions
        End Sub
    End Class

    Public Class ControlNavigation
        Inherits BasicNavigation

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            NavigateToControl(cont, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(Optional actions As Integer = 0)
            MyBase.New(actions)
        End Sub
    End Class

    Public MustInherit Class C1FlexGridNavigationBase
        Inherits ControlNavigation

        Private _Col As String = Nothing

        Public ReadOnly Property Col As String
            Get
                Return _Col
            End Get
        End Property

        Public Sub New(Optional c As String = Nothing, Optional actions As Integer = 0)
            MyBase.New(actions)
            _Col = c
        End Sub
    End Class

    Public Class C1FlexGridRowColNavigation
        Inherits C1FlexGridNavigationBase

        ''' <summary>
        ''' -1 by default. ExecuteFlexGridNavigation adds the fixed-row count to this value.
        ''' </summary>
        Private _Row As Integer = -1

        Public ReadOnly Property Row As Integer
            Get
                Return _Row
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim fg = TryCast(cont, C1FlexGrid)
            If fg Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToFlexGrid(fg, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(Optional r As Integer = -1, Optional c As String = Nothing, Optional actions As Integer = 0)
            MyBase.New(c, actions)
            _Row = r
        End Sub
    End Class

    Public Class C1FlexGridItemNavigation
        Inherits C1FlexGridNavigationBase

        Private _Item As Object = Nothing
        Private _Comparer As IEqualityComparer

        Public ReadOnly Property Item As Object
            Get
                Return _Item
            End Get
        End Property

        Public ReadOnly Property Comparer As IEqualityComparer
            Get
                Return _Comparer
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim fg = TryCast(cont, C1FlexGrid)
            If fg Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToFlexGrid(fg, Me, Comparer)
            Return MakePair(True, cont)
        End Function

        Public Sub New(Optional item As Object = Nothing, Optional c As String = Nothing, Optional actions As Integer = 0,
                       Optional comparer As IEqualityComparer = Nothing)
            MyBase.New(c, actions)
            _Item = item
            _Comparer = comparer
        End Sub
    End Class

    Public Class TextBoxNavigation
        Inherits ControlNavigation

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim tb = TryCast(cont, TextBox)
            If tb Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToTextBox(tb, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(Optional actions As Integer = 0)
            MyBase.New(actions)
        End Sub
    End Class

    Public Class ObjectNavigation
        Inherits BasicNavigation

        Private _Object As Object

        Public ReadOnly Property [Object] As Object
            Get
                Return _Object
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            ' No navigation is done here. The step succeeds and hands the control on to the
            ' next step.
            Return MakePair(True, cont)
        End Function

        Public Sub New(obj As Object, Optional actions As Integer = 0)
            MyBase.New(actions)
            _Object = obj
        End Sub

    End Class

    Public Class PathNavigation
        Inherits BasicNavigation

        Private _Path As Path

        Public ReadOnly Property Path As Path
            Get
                Return _Path
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim diag = TryCast(cont, ucDiagram)
            If diag Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToPath(diag, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(pth As Path, Optional actions As Integer = 0)
            MyBase.New(actions)
            _Path = pth
        End Sub
    End Class

    Public Class VoltageAreaNavigation
        Inherits BasicNavigation

        Private _VoltageArea As VoltageArea

        Public ReadOnly Property VoltageArea As VoltageArea
            Get
                Return _VoltageArea
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim diag = TryCast(cont, ucDiagram)
            If diag Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToVoltageArea(diag, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(va As VoltageArea, Optional actions As Integer = 0)
            MyBase.New(actions)
            _VoltageArea = va
        End Sub
    End Class

    Public Class DiagramComponentNavigation
        Inherits BasicNavigation

        Private _GridComponent As IGridComponent

        Public ReadOnly Property GridComponent As IGridComponent
            Get
                Return _GridComponent
            End Get
        End Property

        Public Overrides Function Execute(cont As Control) As Pair(Of Boolean, Control)
            Dim diag = TryCast(cont, ucDiagram)
            If diag Is Nothing Then Return New Pair(Of Boolean, Control)(False, Nothing)

            NavigateToDiagramItem(diag, Me)
            Return MakePair(True, cont)
        End Function

        Public Sub New(gridComp As IGridComponent, Optional actions As Integer = 0)
            MyBase.New(actions)
            _GridComponent = gridComp
        End Sub
    End Class

    ''' <summary>
    ''' Records a tool strip's parent and location when a drag starts. If the drag ends on a
    ''' different form, the strip is put back where it was.
    ''' </summary>
    Private Class ToolStripParentChangePreventer

        Private _prnt As Control
        Private _topPrnt As Control
        Private _prevLoc As Point

        Private Sub toolStrip_BeginDrag(sender As Object, args As EventArgs)
            Dim tolStrip As Control = TryCast(sender, Control)
            If tolStrip IsNot Nothing Then
                _topPrnt = FindFirstForm(tolStrip)
                _prnt = tolStrip.Parent
                _prevLoc = tolStrip.Location
            End If
        End Sub

        Private Sub toolStrip_EndDrag(sender As Object, args As EventArgs)
            ' No BeginDrag was recorded, so there is nothing to restore.
            If _prnt Is Nothing Then Return
            Dim tolStrip As Control = TryCast(sender, Control)
            ' Comparing top-level forms detects a strip dragged out to another window; moves
            ' within the same form are left alone.
            If tolStrip IsNot Nothing AndAlso FindFirstForm(tolStrip) IsNot _topPrnt Then
                _prnt.Controls.Add(tolStrip)
                tolStrip.Location = _prevLoc
            End If
        End Sub

        Private Shared Function FindFirstForm(ofCont As Control) As Form
            If ofCont Is Nothing Then Return Nothing

            Dim retval = TryCast(ofCont, Form)
            If retval IsNot Nothing Then
                Return retval
            Else
                Return FindFirstForm(ofCont.Parent)
            End If
        End Function

        Public Sub New(ts As ToolStrip)
            AddHandler ts.BeginDrag, AddressOf toolStrip_BeginDrag
            AddHandler ts.EndDrag, AddressOf toolStrip_EndDrag
        End Sub

    End Class

    ''' <summary>
    ''' Brings a rectangle into view with one or more ViewSizeAndScroller passes. The grid and
    ''' the group-box resize handles are hidden while it runs. Only one timer is active at a
    ''' time, and this object owns it.
    ''' </summary>
    Public Class ViewScrollManager

        Private ReadOnly _view As GoView
        Private ReadOnly _container As System.ComponentModel.IContainer

        Private WithEvents timerSizeAndScroll As ViewSizeAndScroller

        Private _turnGridOn As Boolean = False
        Private _hideGBHandles As Boolean = True

        Private _origDocScale As Single = -1.0F
        Private _iterations As Integer = 0
        Private _hiddenHandles As List(Of GoHandle) = Nothing

        ''' <summary>
        ''' Two passes at most. The first call runs pass 1. A Completed event with a changed
        ''' scale starts pass 2, and the call after that stops.
        ''' </summary>
        Private Const MAX_ITERS As Integer = 2

        Public Sub ScrollRectIntoView(rect As RectangleF, Optional padding As SizeF = Nothing,
                            Optional speed As ViewSizeAndScroller.SpeedEnum = ViewSizeAndScroller.SpeedEnum.Medium)
            ' OR-ing keeps the flag set when a new scroll starts while an earlier one has
            ' already hidden the grid. Without it, the grid would stay hidden after the second
            ' scroll ends.
            _turnGridOn = _turnGridOn OrElse _view.Grid.Visible
            ' The grid is restored when the passes finish or when Cancel is called.
            _view.Grid.Visible = False

            _hiddenHandles = New List(Of GoHandle)(24)
            ' Resize handles of selected group boxes are hidden for the scroll and remembered
            ' so they can be shown again. Their sizes are reset afterwards.
            If _hideGBHandles Then
                Dim tmp = CollectResizeHandles()
                _hiddenHandles.AddRange(tmp)
                For Each h In CollectResizeHandles()
                    h.Visible = False
                Next
            End If

            ' Every new request starts the pass count from zero.
            _iterations = 0
            ExecuteRectScroll(rect, True, padding, speed)
        End Sub

        Private Function CollectGroupBoxes() As List(Of MDTGoGroupBox)
            Dim retval As New List(Of MDTGoGroupBox)(24)
            For Each obj In _view.Selection
                Dim gb = TryCast(obj, MDTGoGroupBox)
                If gb IsNot Nothing Then retval.Add(gb)
            Next
            Return retval
        End Function

        Private Function CollectResizeHandles() As List(Of GoHandle)
            Dim retval As New List(Of GoHandle)(24)
            For Each gb In CollectGroupBoxes()
                retval.AddRange(UtilFuncs.FindAllHandles(gb, _view))
            Next
            Return retval
        End Function

        Private Sub ReshowResizeHandles()
            If _hideGBHandles Then
                If Not IsNullOrEmpty(_hiddenHandles) Then
                    For Each h In _hiddenHandles
                        h.Visible = True
                    Next
                End If

                For Each gb In CollectGroupBoxes()
                    ' Handle sizes are reset because the view's scale may have changed during
                    ' the scroll.
                    gb.ResetHandleSizes()
                Next
            End If

            ' Cleared so a later call does not show handles that are stale.
            _hiddenHandles = Nothing
        End Sub

        Private Sub ExecuteRectScroll(rect As RectangleF, sizeAfter As Boolean, padding As SizeF,
                            Optional speed As ViewSizeAndScroller.SpeedEnum = ViewSizeAndScroller.SpeedEnum.Medium)
            ' Any running scroller is stopped first, so two timers never drive the view at
            ' once.
            StopAllActions()
            ' The scale is rounded to four decimals so floating-point drift in DocScale is not
            ' taken for a real zoom change when Completed compares against it.
            _origDocScale = CSng(Math.Round(_view.DocScale, 4))

            _iterations += 1

            ' WE HAVE SIZED OR SCROLLED LONG ENOUGH
            If _iterations > MAX_ITERS Then
                ' Finished: drop the timer, show the grid again if it was visible before, and
                ' bring the handles back.
                timerSizeAndScroll = Nothing
                If _turnGridOn Then _view.Grid.Visible = True
                _turnGridOn = False

                ReshowResizeHandles()
                Return
            End If

            timerSizeAndScroll = New ViewSizeAndScroller(rect, _view, _container, padding, speed)
            timerSizeAndScroll.Start()
        End Sub

        Public Sub Cancel()
            StopAllActions()
            If _turnGridOn Then _view.Grid.Visible = True
            ReshowResizeHandles()
        End Sub

        Private Sub StopAllActions()
            If timerSizeAndScroll IsNot Nothing Then
                timerSizeAndScroll.Stop()
                timerSizeAndScroll.Dispose()
                timerSizeAndScroll = Nothing
            End If
        End Sub

        Private Sub timerSizeAndScroll_Completed(sender As ViewSizeAndScroller, args As EventArgs) Handles timerSizeAndScroll.Completed
            ' Ignore round-off
            If CSng(Math.Round(_view.DocScale, 4)) = _origDocScale Then
                ' The pass ended at the scale it started with, so no further pass is needed.
                ' The grid and the handles are restored.
                StopAllActions()
                If _turnGridOn Then _view.Grid.Visible = True
                _turnGridOn = False

                ReshowResizeHandles()
                Return
            End If

            ' The scale changed, so the extent and the aspect-corrected rectangle may differ.
            ' Another pass runs on the scroller's adjusted rectangle. Padding is empty here
            ' because that rectangle was already inflated.
            ExecuteRectScroll(timerSizeAndScroll.ScrollRectangle, False, SizeF.Empty, ViewSizeAndScroller.SpeedEnum.Medium)
        End Sub

        Public Sub New(view As GoView, container As System.ComponentModel.IContainer)
            _view = view
            _container = container
        End Sub

    End Class

    ''' <summary>
    ''' A Windows Forms timer that animates a GoView toward a target rectangle. Each tick steps
    ''' DocScale and DocPosition; Completed is raised when both are done. Ticks run on the UI
    ''' thread, so the view can be changed directly.
    ''' </summary>
    Public Class ViewSizeAndScroller
        Inherits System.Windows.Forms.Timer

        Public Enum SpeedEnum As Integer
            Slow = 0
            Medium = 1
            Fast = 2
            Infinite = 3
        End Enum

        Public Event Completed(sender As ViewSizeAndScroller, args As EventArgs)

        Private _toRect As RectangleF
        Private _scaleInc As Single
        Private _incing As Boolean

        Public ReadOnly Property ScrollRectangle As RectangleF
            Get
                Return _toRect
            End Get
        End Property

        Private ReadOnly _view As GoView
        Private _nTicks As Integer = 0
        Private _scaleDiv As Double = -1.0
        Private _speed As SpeedEnum = SpeedEnum.Medium

        Protected Overrides Sub OnTick(e As EventArgs)
            [Step]()
            _nTicks += 1
        End Sub

        Private Sub [Step]()
            ' Step everything
            Dim sizeDone As Boolean = False
            ' _incing selects zooming out. Each direction runs only when its user setting
            ' allows it; otherwise the size phase counts as done at once.
            If _incing Then
                If My.Settings.ZoomOutOnScroll Then
                    sizeDone = Not IncrementSize()
                Else
                    sizeDone = True
                End If
            Else
                If My.Settings.ZoomInOnScroll Then
                    sizeDone = Not DecrementSize()
                Else
                    sizeDone = True
                End If
            End If
            Dim locDone As Boolean = Not ModifyLoc()
            ' Kill the scroller if we're done..
            If sizeDone AndAlso locDone Then
                ' The timer stops before Completed is raised. A handler can then start another
                ' scroller without this one ticking again.
                [Stop]()
                RaiseEvent Completed(Me, EventArgs.Empty)
            ElseIf Not sizeDone Then
                ' Zooming changes DocExtent, so the increment and the aspect-corrected target
                ' are recomputed after every size step.
                CalculateScaleIncrement()
            End If

            _view.Invalidate()
        End Sub

        Private Function DecrementSize() As Boolean
            Dim cur As RectangleF = _view.DocExtent

            ' Don't faux zoom if we have already zoomed in far enough
            If Not ((cur.Width / _scaleInc > _toRect.Width) AndAlso (cur.Height / _scaleInc > _toRect.Height)) Then
                ' Zooming in stops once one more step would make the extent smaller than the
                ' target in some dimension. The view therefore never zooms past the target.
                ' Returning False reports the size phase as finished.
                Return False
            End If

            Dim oldScale As Single = _view.DocScale
            _view.DocScale *= _scaleInc

            ' An unchanged DocScale means the view did not take the new scale. That also ends
            ' the size phase, so the timer does not tick forever.
            Return oldScale <> _view.DocScale
        End Function

        Private Function IncrementSize() As Boolean
            Dim cur As RectangleF = _view.DocExtent

            ' Don't faux zoom if we have already zoomed out far enough
            If cur.Width >= _toRect.Width AndAlso cur.Height >= _toRect.Height Then
                ' The size phase ends once the visible extent covers the target in both
                ' dimensions.
                Return False
            End If

            Dim oldScale As Single = _view.DocScale
            _view.DocScale *= _scaleInc

            ' Same rule as in DecrementSize: no change in scale means no further zooming.
            Return oldScale <> _view.DocScale
        End Function

        Private Function ModifyLoc() As Boolean
            Dim pt As PointF = _view.DocPosition

            ' We'll take this as a "no op" since we'll probably be close enough
            If pt = _toRect.Location Then
                ' Only exact equality is caught here; the rounding case is handled after the
                ' assignment below.
                Return False
            End If

            Dim deltaX As Single = _toRect.X - pt.X
            Dim signX = Math.Sign(deltaX)
            ' Each tick moves 1/(15 - ticks) of the distance still remaining, so the view
            ' arrives by the fifteenth tick whatever the distance. Example: 150 units away at
            ' tick 0 moves 10, leaving 140. At tick 1 it moves 140/14 = 10 again, giving even
            ' steps. From tick 15 on, or at Infinite speed, the whole remaining distance is
            ' covered in one step.
            Dim incX As Single = If(_nTicks >= 15 OrElse _speed = SpeedEnum.Infinite, deltaX, CSng(deltaX / (15.0 - _nTicks)))

            Dim deltaY As Single = _toRect.Y - pt.Y
            Dim signY = Math.Sign(deltaY)
            Dim incY As Single = If(_nTicks >= 15 OrElse _speed = SpeedEnum.Infinite, deltaY, CSng(deltaY / (15.0 - _nTicks)))

            Dim finX As Boolean = False
            Dim finY As Boolean = False

            ' Modify X position
            If pt.X <> _toRect.X Then
                pt.X = pt.X + incX
                ' If the remaining distance changed sign, the step overshot. The axis snaps to
                ' the target and is marked done.
                If Math.Sign(_toRect.X - pt.X) <> signX Then
                    pt.X = _toRect.X
                    finX = True
                End If
            Else
                finX = True
            End If

            ' Modify Y position
            If pt.Y <> _toRect.Y Then
                pt.Y = pt.Y + incY
                If Math.Sign(_toRect.Y - pt.Y) <> signY Then
                    pt.Y = _toRect.Y
                    finY = True
                End If
            Else
                finY = True
            End If

            ' Make sure we're not done early because of rounding
            Dim curPos As PointF = _view.DocPosition
            _view.DocPosition = pt

            ' If assigning the position left DocPosition unchanged, the view did not accept
            ' the move. Both axes then count as finished, so the timer does not keep ticking
            ' without progress.
            If curPos = _view.DocPosition Then
                finX = True
                finY = True
            End If

            ' True while either axis still has distance to cover.
            Return Not finX OrElse Not finY
        End Function

        Private Function ViewIsTooSmall(forRect As RectangleF) As Boolean
            Dim oRect As RectangleF = _view.DocExtent
            Return ViewIsTooSmall(forRect.Width, oRect.Width, forRect.Height, oRect.Height)
        End Function

        Private Function ViewIsTooSmall(rectWidth As Single, viewWidth As Single, rectHeight As Single, viewHeight As Single) As Boolean
            Return viewWidth < rectWidth OrElse viewHeight < rectHeight
        End Function

        Private Function CenterRect(center As PointF, rect As RectangleF) As PointF
            Return New PointF(center.X - (rect.Width / 2.0F),
                              center.Y - (rect.Height / 2.0F))
        End Function

        Private Function CenterOf(rect As RectangleF) As PointF
            Return New PointF(rect.X + rect.Width / 2.0F,
                              rect.Y + rect.Height / 2.0F)
        End Function

        Public Sub New(toRect As RectangleF, view As GoView, container As System.ComponentModel.IContainer, Optional speed As SpeedEnum = SpeedEnum.Medium)
            ' The default padding leaves 20 document units around the target on each side.
            Me.New(toRect, view, container, New SizeF(20.0F, 20.0F), speed)
        End Sub

        Public Sub New(toRect As RectangleF, view As GoView, container As System.ComponentModel.IContainer, padding As SizeF, Optional speed As SpeedEnum = SpeedEnum.Medium)
            MyBase.New(container)
            ' A 5 ms interval asks for ticks as often as a Windows Forms timer allows. The
            ' real rate is limited by the system timer resolution.
            Interval = 5

            _view = view
            ' RectangleF.Inflate grows every side by the padding. Example: the default 20x20
            ' turns (0, 0, 100, 50) into (-20, -20, 140, 90).
            toRect.Inflate(padding)
            _toRect = toRect
            _speed = speed

            CalculateScaleIncrement()
        End Sub

        Private Sub CalculateScaleIncrement()
            Dim cur As RectangleF = _view.DocExtent

            ' We will get the ratio of the screen
            Dim curratio As Single = cur.Width / cur.Height
            ' The target is widened or heightened to match the view's aspect ratio, and its
            ' centre is kept. Example: a view of 800x600 (ratio 1.333) and a target of 300x300
            ' (ratio 1) keep the height of 300. The target widens to 400 and its X moves left
            ' by 50. Without this step, width and height would call for different scales, and
            ' the zoom tests in IncrementSize and DecrementSize could never both be met.
            Dim torect As Single = _toRect.Width / _toRect.Height

            ' We are either increasing or decreasing size
            If curratio > torect Then
                Dim newWidth = _toRect.Width
                _toRect.Width = curratio * _toRect.Height
                _toRect.X -= (_toRect.Width - newWidth) / 2.0F
            Else
                Dim newHeight = _toRect.Height
                _toRect.Height = _toRect.Width / curratio
                _toRect.Y -= (_toRect.Height - newHeight) / 2.0F
            End If

            ' True means the target is larger than the visible extent in some dimension, so
            ' the view has to zoom out. False means the target fits, so the view may zoom in.
            _incing = ViewIsTooSmall(_toRect)

            ' Determine if we want to do a faux zoom
            Dim zoomOut = My.Settings.ZoomOutOnScroll
            Dim zoomIn = My.Settings.ZoomInOnScroll
            ' If the user setting for the needed zoom direction is off, the target becomes a
            ' rectangle the size of the current extent, centred on the target's centre. The
            ' scale below is then 1, the increment is 1, and the animation only scrolls.
            If _incing Then
                If Not zoomOut Then
                    Dim center = CenterOf(_toRect)
                    Dim rectOrigin = CenterRect(center, cur)
                    _toRect = New RectangleF(rectOrigin, cur.Size)
                End If
            ElseIf Not zoomIn Then
                Dim center = CenterOf(_toRect)
                Dim rectOrigin = CenterRect(center, cur)
                _toRect = New RectangleF(rectOrigin, cur.Size)
            End If

            ' Above 1 the target is narrower than the view and the view zooms in; below 1 it
            ' zooms out.
            Dim scale As Single = cur.Width / _toRect.Width
            ' The starting divisor is set only once per scroller: 10 when zooming in (scale
            ' above 1) and 22 when zooming out. Later recalculations keep reducing that stored
            ' value.
            If _scaleDiv < 0 Then _scaleDiv = If(scale > 1, 10, 22)
            ' The speed adjustment runs on every recalculation, not only the first. Slow keeps
            ' doubling the divisor and Fast keeps halving it before the decrement below.
            ' Infinite fixes it at 1, so the whole remaining scale is applied at once.
            Select Case _speed
                Case SpeedEnum.Slow
                    _scaleDiv *= 2
                Case SpeedEnum.Fast
                    _scaleDiv /= 2
                Case SpeedEnum.Infinite
                    _scaleDiv = 1
            End Select

            ' The per-step zoom factor equals scale^(1/_scaleDiv), so applying it _scaleDiv
            ' times reaches the full scale. For example, a view twice as wide as the target
            ' gives scale 2. With a divisor of 10 the factor is 2^0.1, about 1.072 per tick,
            ' and ten ticks double DocScale. A scale below 1 gives a factor below 1, which
            ' zooms out.
            _scaleInc = CSng(10.0 ^ (Math.Log10(scale) / _scaleDiv))
            ' The divisor drops by one on each recalculation and never goes below 1. The
            ' remaining zoom is therefore covered in fewer, larger steps as the animation goes
            ' on. At 1, the whole remaining scale is applied in a single step.
            _scaleDiv = Math.Max(_scaleDiv - 1, 1)
        End Sub

    End Class

    ''' <summary>
    ''' Tested with And, so any further members need distinct powers of two.
    ''' </summary>
    Public Enum NavigateActions As Integer
        BeginEdit = 1
    End Enum

#End Region

End Class
