' Imports a water distribution network from an INP or JSON description into a WaterNetwork. An INP
' file can be turned into JSON by running an external Python script, and ParseWaterInputs then
' reads the JSON root in a fixed order: pattern timestep, curves, patterns, nodes, links. That
' order matters because later readers look up curves, patterns, the timestep and already-created
' nodes by name. Each pipe, pump, valve and tank is matched to an existing specification, and
' unmatched ones are queued in per-type dictionaries that CheckMissingSpecs hands on.
' RescaleWaterNetwork then spreads, moves and separates node locations so the network can be
' displayed beside the site's microgrids.
Imports System.Collections
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Text.Json
Imports System.Text.RegularExpressions
Imports MDT.WNTRSettings
Imports Common
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Numeric
Imports System.Diagnostics
Imports Common.Collections
Imports Common.Identified
Imports Common.Time
Imports Common.Undoing
Imports Common.Util
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Logging.UtilFuncs
Imports System.Text

''' <summary>
''' Keeps per-import state in instance fields: curve and pattern tables, the pattern time step, the
''' queues of unmatched specifications and the captured script output. None of these fields is
''' cleared in this class, so an instance carries whatever earlier reads left in them.
''' </summary>
Public Class INPImporter
    Inherits WNTRImporter

    Public Shared ReadOnly INP_FORMAT As New FileFormat("WNTR INP Files", "inp")
    Public Shared ReadOnly JSON_FORMAT As New FileFormat("WNTR JSON Files", "json")
    ''' <summary>
    ''' Groups both formats so the INP and JSON extensions can be offered together as water network
    ''' input files.
    ''' </summary>
    Public Shared ReadOnly FORMAT_GROUP As New FileFormatGroup("Water Network Input Files", INP_FORMAT, JSON_FORMAT)

    ''' <summary>
    ''' COND_OP_PAT lists two-character operators before "&lt;" and "&gt;", and each piece begins
    ''' with its own whitespace, so the pieces can be concatenated into one pattern.
    ''' </summary>
    Private Const COND_COMB_PAT As String = "\s*(AND|OR)"
    Private Const COND_OP_PAT As String = "\s+(=|<>|>=|<=|<|>|Above|Below|Is|Not|Below)"
    Private Const COND_OBJ_PAT As String = "\s*(NODE|LINK|JUNCTION|PIPE|RESERVOIR|PUMP|TANK|VALVE|SYSTEM)"
    Private Const COND_ATTR_PAT As String = "\s+(DEMAND|HEAD|PRESSURE|LEVEL|FILLTIME|DRAINTIME|FLOW|STATUS|SETTING|TIME|CLOCKTIME)"
    ''' <summary>
    ''' Capture groups are 1 combiner, 2 object type, 3 optional name, 4 attribute, 5 operator and 6
    ''' value. For " AND TANK T1 LEVEL &gt; 10" they are "AND", "TANK", " T1", "LEVEL", "&gt;" and
    ''' "10". Group 3 keeps its leading whitespace, and it stays empty for forms such as "SYSTEM
    ''' CLOCKTIME &gt;= 8", because the lazy name cannot be followed by an attribute there.
    ''' </summary>
    Private Const COND_PAT As String = "(?:" & COND_COMB_PAT & ")?" & COND_OBJ_PAT & "(\s+\S+?)?" & COND_ATTR_PAT & COND_OP_PAT & "\s+(\S+)"

    Private Const ACT_OP_PAT As String = "\s+(=|Is)"
    Private Const ACT_OBJ_PAT As String = "\s*(LINK|PIPE|PUMP|VALVE)"
    Private Const ACT_ATTR_PAT As String = "\s+(STATUS|SETTING)"

    ''' <summary>
    ''' Capture groups are 1 object type, 2 name, 3 attribute, 4 operator and 5 value. For example,
    ''' "PUMP P1 STATUS IS OPEN" gives "PUMP", "P1", "STATUS", "IS" and "OPEN".
    ''' </summary>
    Private Const ACTION_PAT As String = ACT_OBJ_PAT & "\s+(\S+?)" & ACT_ATTR_PAT & ACT_OP_PAT & "\s+(\S+)\s*"

    ''' <summary>
    ''' Store names/patterns in a dictionary by the pattern name.
    ''' </summary>
    Private ReadOnly _patterns As New Dictionary(Of String, List(Of Double))(24)

    ''' <summary>
    ''' Store names/curves in a dictionary by the curve name.
    ''' </summary>
    Private ReadOnly _curves As New Dictionary(Of String, List(Of Pair(Of Double, Double)))(24)

    ''' <summary>
    ''' ParseWaterInputs sets this from the JSON options before any node is read. ReadAllJunctions
    ''' then copies its primary-unit length and units into every junction, so reading junctions
    ''' before it is set would dereference Nothing.
    ''' </summary>
    Private _patternTime As TimeAccumulation

    Private _currUndos As IUndoPack

    ''' <summary>
    ''' Maps tanks, pipes, pumps and valves whose read-in parameters matched no existing
    ''' specification to the values needed to build one. The matching readers fill these maps, and
    ''' CheckMissingSpecs passes them on together.
    ''' </summary>
    Private ReadOnly _tankSpecs2Build As New UIDDictionary(Of WaterStorageTank, TankSpecInfo)(16)
    Private ReadOnly _pipeSpecs2Build As New UIDDictionary(Of WaterPipe, PipeSpecInfo)(16)
    Private ReadOnly _pumpSpecs2Build As New UIDDictionary(Of WaterPump, PumpSpecInfo)(16)
    Private ReadOnly _valveSpecs2Build As New UIDDictionary(Of WaterValve, ValveSpecInfo)(16)

    ''' <summary>
    ''' Collect the lines the converter script writes to its output and error streams, delivered by
    ''' the asynchronous Process events. ConvertToJSON logs their text after the script exits.
    ''' </summary>
    Private _stdOut As New StringBuilder(1024)
    Private _stdErr As New StringBuilder(1024)

    Protected Overrides Function Deserialize(fromFile As String, undos As IUndoPack) As Pair(Of WaterNetwork, Log)
        Dim errLog As New Log()

        Return MakePair(Of WaterNetwork, Log)(Nothing, errLog)
    End Function

    ''' <summary>
    ''' Runs on a thread-pool thread for each line the script writes to standard error once
    ''' BeginErrorReadLine is called. e.Data is Nothing when the stream ends.
    ''' </summary>
    Protected Sub process_ErrorDataReceived(sender As Object, e As DataReceivedEventArgs)
        _stdErr.AppendLine(e.Data)
    End Sub

    Protected Sub process_OutputDataReceived(sender As Object, e As DataReceivedEventArgs)
        _stdOut.AppendLine(e.Data)
    End Sub

    Private Sub ParseHydraulicSettings(jsonDoc As JsonElement, wn As WaterNetwork, errLog As Log)

    End Sub

    ''' <summary>
    ''' Determines the headloss model from the string read in from the input file.
    ''' </summary>
    ''' <param name="hlm">The real string from the input file to parse.</param>
    ''' <returns>The matching headloss model.</returns>
    Private Shared Function ResolveHeadlossModel(hlm As String) As WNTRSettings.HeadlossModelEnum
        ' The comparison is case-insensitive, so "H-W" and "h-w" both give HW. Any unrecognised
        ' text throws rather than falling back to a default model.
        Select Case hlm.ToLower
            Case "h-w"
                Return WNTRSettings.HeadlossModelEnum.HW
            Case "d-w"
                Return WNTRSettings.HeadlossModelEnum.DW
            Case "c-m"
                Return WNTRSettings.HeadlossModelEnum.CM
            Case Else
                Throw New Exception("Unable to determine water system headloss model from " & hlm)
        End Select
    End Function

    ''' <summary>
    ''' Case-insensitive like ResolveHeadlossModel: "DDA" or "pda" resolve, and anything else
    ''' throws.
    ''' </summary>
    Private Shared Function ResolveDemandModel(dm As String) As WNTRSettings.DemandModelEnum
        Select Case dm.ToLower
            Case "dda"
                Return WNTRSettings.DemandModelEnum.DDA
            Case "pda"
                Return WNTRSettings.DemandModelEnum.PDA
            Case Else
                Throw New Exception("Unable to determine water system demand model from " & dm)
        End Select
    End Function

    Private Sub ParseWaterInputs(fromFile As String, wn As WaterNetwork, retLog As Log, specLog As Log)
        ' The file is parsed as JSON directly, so an INP file must already have been converted by
        ' ConvertToJSON. The stream and document are disposed at the end of these blocks, which
        ' means no JsonElement may be kept beyond them. The readers therefore copy numbers and
        ' strings out immediately.
        Using jsonStrm = File.OpenRead(fromFile)
            Using jsonDoc = JsonDocument.Parse(jsonStrm)
                Dim jsonElem As JsonElement = jsonDoc.RootElement
                wn.StringID = GetProperty(jsonElem, "name").GetString

                ' The pattern step is needed to create new patterns going forward.
                _patternTime = GetPatternTimeAccumulation(jsonElem)

                ParseHydraulicSettings(jsonElem, wn, retLog)

                ' Curves and patterns go into lookup tables before any node or link is read,
                ' because tanks, pumps, valves and junction demands fetch them by name.
                ReadAllCurves(jsonElem, retLog)
                ReadAllPatterns(jsonElem, retLog)

                ' Nodes come before links because every link resolves its end nodes by name
                ' through FindWaterNode.
                ReadAllNodes(jsonElem, wn, retLog, specLog)
                ReadAllLinks(jsonElem, wn, retLog, specLog)

                ReadAllRules(jsonElem, wn, retLog)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Scaling happens first, about the network's own centroid. The whole network is then shifted
    ''' beside the microgrids, and only after that are nodes sharing a spot spread apart. This keeps
    ''' the spreading offsets in final display units instead of letting the scale factor stretch
    ''' them.
    ''' </summary>
    Private Sub RescaleWaterNetwork(dSite As Site, wn As WaterNetwork)
        Dim allNodes As IReadOnlyList(Of INode) = GetAllNodes(wn)

        'Loop through all nodes and get their x and y coordinates.
        ScaleForDisplay(allNodes)

        'Move all the water nodes to the right of the final microgrid
        PositionForDisplay(wn, dSite, allNodes)
    End Sub

    Private Sub CheckMissingSpecs(specLog As Log, undos As IUndoPack, errLog As Log)
        ' Hands over all four queues only when at least one element of any type is waiting for a
        ' specification.
        If _pipeSpecs2Build.Count + _pumpSpecs2Build.Count + _valveSpecs2Build.Count + _tankSpecs2Build.Count > 0 Then AskToCreateMissingSpecs(specLog, _pipeSpecs2Build, _pumpSpecs2Build, _valveSpecs2Build, _tankSpecs2Build, undos, errLog)
    End Sub

    Private Sub PositionForDisplay(wn As WaterNetwork, dSite As Site, allNodes As IReadOnlyList(Of INode))
        Dim mgList = dSite.Microgrids
        ' With no microgrids there is no reference area, so the network keeps the locations set by
        ' scaling.
        If mgList.Count = 0 Then Return

        Dim curBnds As RectangleF = mgList.First.ComputeBounds

        ' Starting from the first microgrid, each further microgrid's bounds are folded into
        ' curBnds so that it covers the whole microgrid area.
        For n As Integer = 1 To mgList.Count - 1
            Dim item = mgList(n)
            curBnds = ComputeBounds(curBnds, item.ComputeBounds)
        Next

        '  Have the bounds of the existing network right here ...
        Dim wnBnds As RectangleF = wn.ComputeBounds
        ' dx places the network's left edge 60 units right of the microgrids' right edge, and dy
        ' aligns its top with theirs. For example, microgrids spanning X 0 to 400 and a network
        ' starting at X 1000 give dx = 400 - 1000 + 60 = -540.
        Dim dx As Single = curBnds.Right - wnBnds.X + 60
        Dim dy As Single = curBnds.Top - wnBnds.Y
        MoveAllItems(wn, dx, dy)

        MoveNodesInSameLocations(wn, allNodes)
    End Sub

    ''' <summary>
    ''' Moves every node that shares the exact location of an earlier node in the list onto a ring
    ''' around that earlier node. pastNodesCnt restarts for each outer node, so each stack gets its
    ''' own 0, 1, 2 sequence. Earlier entries in GetAllNodes' order stay put and later ones move,
    ''' and a moved node can later serve as n1 from its new location.
    ''' </summary>
    Private Sub MoveNodesInSameLocations(wn As WaterNetwork, allNodes As IReadOnlyList(Of INode))
        For idx As Integer = 0 To allNodes.Count - 1
            Dim pastNodesCnt As Integer = 0

            For innerIdx As Integer = idx + 1 To allNodes.Count - 1
                Dim n1 = allNodes(idx)
                Dim n2 = allNodes(innerIdx)

                ' PointF equality is exact, so nodes a tiny distance apart are left where they
                ' are.
                If n1.Location = n2.Location Then
                    n2.Location = ComputeNextLocation(n1, pastNodesCnt)
                    pastNodesCnt += 1
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Places the nSoFar-th displaced node on rings of eight positions, 45 degrees apart, around
    ''' n1. The radius grows by 90 for each completed ring. For example, nSoFar = 0 gives offset
    ''' (90, 0) and nSoFar = 2 gives about (0, 90). nSoFar = 9 gives ring 1 with radius 180 at 9π/4,
    ''' which is about (127.3, 127.3).
    ''' </summary>
    Private Shared Function ComputeNextLocation(n1 As INode, nSoFar As Integer) As PointF
        Const ANG_INC As Double = Math.PI / 4.0

        ' 2π divided by π/4 is 8, the number of slots per ring.
        Dim edgeDist = 2 * Math.PI / ANG_INC
        Dim multiple = Math.Floor(nSoFar / edgeDist)
        Dim rad As Double = 90.0 + 90.0 * multiple

        Dim ang As Double = nSoFar * ANG_INC

        Dim pt As New SizeF(rad * Math.Cos(ang), rad * Math.Sin(ang))

        Return n1.Location + pt
    End Function

    ''' <summary>
    ''' Translates the five located element collections by the same offset, so their relative layout
    ''' is kept.
    ''' </summary>
    Private Shared Sub MoveAllItems(wn As WaterNetwork, dx As Single, dy As Single)
        MoveAllItems(wn.Pumps, dx, dy)
        MoveAllItems(wn.Valves, dx, dy)
        MoveAllItems(wn.Reservoirs, dx, dy)
        MoveAllItems(wn.Junctions, dx, dy)
        MoveAllItems(wn.Tanks, dx, dy)
    End Sub

    Private Shared Sub MoveAllItems(nodes As IEnumerable(Of ILocated), dx As Single, dy As Single)
        For Each n As ILocated In nodes
            n.Location = New PointF(n.Location.X + dx, n.Location.Y + dy)
        Next
    End Sub

    ''' <summary>
    ''' The spread measure is the square root from ComputeDistanceStdDev divided by 128. For
    ''' example, a root of 6400 gives 50, which is below 500, so all distances from the centroid are
    ''' multiplied by 500 / 50 = 10. A spread already at 500 or more leaves the layout untouched.
    ''' </summary>
    Private Sub ScaleForDisplay(allNodes As IReadOnlyList(Of INode))
        'Calculate mean of distance between nodes
        Dim mean As Double = ComputeDistanceMean(allNodes)

        'Calculate the standard deviation.
        Dim stdDev As Double = ComputeDistanceStdDev(allNodes, mean) / 128

        'The closest two nodes in distance should be 500 pixels apart.
        Dim minDist As Integer = 500

        'Need to redisplay all nodes in the network.
        If stdDev < minDist Then
            ' A NaN spread fails the comparison above, which also leaves locations unchanged.
            ExecuteScale(minDist / stdDev, allNodes)
        End If
    End Sub

    ''' <summary>
    ''' Sums the squared difference from the mean over every distinct pair of non-null nodes with a
    ''' nonzero distance, then returns the square root of that sum. The sum is not divided by the
    ''' number of pairs, so the result grows with the node count.
    ''' </summary>
    Private Shared Function ComputeDistanceStdDev(allNodes As IReadOnlyList(Of INode), mean As Double) As Double
        Dim stdDev As Double = 0

        For outer As Integer = 0 To allNodes.Count - 1
            Dim n1 As INode = allNodes(outer)

            If n1 Is Nothing Then Continue For

            For inner = outer + 1 To allNodes.Count - 1
                Dim n2 As INode = allNodes(inner)

                If n2 Is Nothing Then Continue For

                Dim dist As Double = Math.Abs(ComputeDistance(n1, n2))

                ' Don't want to divide by 0 and don't want to use weird elevations and locations for stuff.
                If dist > 0 Then stdDev += (dist - mean) ^ 2
            Next
        Next

        Return Math.Sqrt(stdDev)
    End Function

    ''' <summary>
    ''' Averages the distance over each unordered pair of non-null nodes, counting each pair once
    ''' because inner starts after outer. Coincident pairs are skipped. For example, nodes at (0,0),
    ''' (3,4) and (6,8) give distances 5, 10 and 5, so the mean is 20/3, about 6.67. If no pair is
    ''' apart, num stays 0 and the Double division yields NaN.
    ''' </summary>
    Private Shared Function ComputeDistanceMean(allNodes As IReadOnlyList(Of INode)) As Double
        Dim avg As Double = 0
        Dim num As Integer = 0

        Dim min As Double = Double.MaxValue

        For outer As Integer = 0 To allNodes.Count - 1
            Dim n1 As INode = allNodes(outer)

            If n1 Is Nothing Then Continue For

            For inner As Integer = outer + 1 To allNodes.Count - 1
                Dim n2 As INode = allNodes(inner)

                If n2 Is Nothing Then Continue For

                Dim dist As Double = Math.Abs(ComputeDistance(n1, n2))

                ' Don't want to divide by 0 and don't want to use weird elevations and locations for stuff.
                If dist <> 0 Then
                    avg += dist
                    num += 1

                    If dist < min Then min = dist
                End If
            Next
        Next

        Return avg / num
    End Function

    ''' <summary>
    ''' Pushes each node radially away from the bounding-box centre by scaleFac while keeping its
    ''' direction. For example, with the centroid at (0,0), a factor of 2 and a node at (3,-4), the
    ''' angle is 2π - 0.927 and the radius goes from 5 to 10, so the node lands at (6,-8).
    ''' </summary>
    Private Shared Sub ExecuteScale(scaleFac As Double, allNodes As IReadOnlyList(Of INode))
        Dim centroid As PointF = FindCentroid(allNodes)

        Dim cx As Single = centroid.X
        Dim cy As Single = centroid.Y

        For Each item As ILocated In allNodes
            Dim pt As PointF = item.Location
            ' Passing cy as horizY makes ComputeAngle measure the sign against the centroid's own
            ' Y. Nodes with smaller Y get an angle past π and keep their side after the move.
            Dim angle As Double = ComputeAngle(centroid, pt, cy)
            Dim rad As Double = ComputeDistance(centroid, pt) * scaleFac

            Dim x As Single = cx + rad * Math.Cos(angle)
            Dim y As Single = cy + rad * Math.Sin(angle)

            item.Location = New PointF(x, y)
        Next
    End Sub

    ''' <summary>
    ''' Returns the direction from pt1 to pt2 in radians in [0, 2π), or NaN when the points
    ''' coincide. Acos of the cosine dx/dist only covers 0 to π, so the sign is restored from
    ''' whether pt2 lies below horizY, and negative results are wrapped by adding 2π. The clamp
    ''' keeps rounding from pushing the ratio past ±1, where Acos returns NaN.
    ''' </summary>
    Public Shared Function ComputeAngle(pt1 As PointF, pt2 As PointF, Optional horizY As Single = 0) As Double
        Dim dist As Double = ComputeDistance(pt1, pt2)
        Dim dx As Single = pt2.X - pt1.X

        If dist = 0 Then Return Double.NaN

        Dim angle As Double = Math.Acos(Math.Max(Math.Min(dx / dist, 1), -1))
        ' This test compares pt2.Y with horizY, not with pt1.Y, so callers pass pt1's Y, as
        ' ExecuteScale does.
        If pt2.Y < horizY Then angle *= -1
        If angle < 0 Then angle = 2 * Math.PI + angle

        Return angle
    End Function

    ''' <summary>
    ''' Returns the centre of the nodes' axis-aligned bounding box, not the mean of their positions.
    ''' For example, nodes at X 0, 1 and 10 give a centre X of 5, not 3.67.
    ''' </summary>
    Private Shared Function FindCentroid(ofNodes As IEnumerable(Of INode)) As PointF
        Dim minx As Single = Single.MaxValue
        Dim maxx As Single = Single.MinValue
        Dim miny As Single = Single.MaxValue
        Dim maxy As Single = Single.MinValue

        For Each item As ILocated In ofNodes
            Dim pt As PointF = item.Location

            minx = Math.Min(minx, pt.X)
            maxx = Math.Max(maxx, pt.X)
            miny = Math.Min(miny, pt.Y)
            maxy = Math.Max(maxy, pt.Y)
        Next

        Return New PointF(minx + (maxx - minx) / 2, miny + (maxy - miny) / 2)
    End Function

    ''' <summary>
    ''' The list order (pumps, valves, reservoirs, junctions, tanks) decides which of two coincident
    ''' nodes MoveNodesInSameLocations leaves in place. Pipes are not included, so scaling and
    ''' spreading move only these kinds.
    ''' </summary>
    Private Shared Function GetAllNodes(ofWN As WaterNetwork) As IReadOnlyList(Of INode)
        Dim allNodes As New List(Of INode)(32)

        allNodes.AddRange(ofWN.Pumps)
        allNodes.AddRange(ofWN.Valves)
        allNodes.AddRange(ofWN.Reservoirs)
        allNodes.AddRange(ofWN.Junctions)
        allNodes.AddRange(ofWN.Tanks)

        Return allNodes
    End Function

    Private Shared Function ComputeDistance(n1 As INode, n2 As INode) As Double
        Return ComputeDistance(n1.Location, n2.Location)
    End Function

    Private Shared Function ComputeDistance(n1 As PointF, n2 As PointF) As Double
        ' The differences are taken in Single precision before squaring, so the distance carries
        ' PointF's precision.
        Dim dx As Single = n2.X - n1.X
        Dim dy As Single = n2.Y - n1.Y

        Return Math.Sqrt(dx * dx + dy * dy)
    End Function

    ''' <summary>
    ''' The first step in the conversion and migration process is to take the existing WNTR INP file and then convert it to JSON
    ''' using the python script provided by the WNTR project.
    ''' </summary>
    ''' <param name="inpFile">The file path to the WNTR INP file to be converted to a JSON.</param>
    ''' <returns>The file path to the JSON.</returns>
    Private Function ConvertToJSON(inpFile As String, errLog As Log) As String
        ' The JSON output path sits next to the INP file with the same base name and a .json
        ' extension, and it is handed to the script as its output argument.
        Dim folderName As String = IO.Path.GetDirectoryName(inpFile)
        Dim baseName As String = IO.Path.GetFileNameWithoutExtension(inpFile)
        Dim jsonFile As String = IO.Path.Combine(folderName, baseName) & ".json"

        ' The interpreter and the converter are looked up under a "python" folder beside the
        ' running assembly, not in the process's working directory.
        Dim cwd As String = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        Dim pythonDir As String = IO.Path.Combine(cwd, "python")

        'The location where the python converter can be found.
        Dim pyHome As String = IO.Path.Combine(IO.Path.Combine(pythonDir, "lib", "site-packages"), "inp2json.py")
        ' Both the script and the interpreter are checked before a process is started, so a
        ' missing file throws without running anything.
        If Not File.Exists(pyHome) Then Throw New ApplicationError("Unable to find the inp2json.py script at " & pyHome & ".  Cannot convert INP file to JSON for parsing.")

        'Determine where the python scripts are located.
        Dim pyScript As String = IO.Path.Combine(pythonDir, "python.exe")
        If Not File.Exists(pyScript) Then Throw New ApplicationError("Unable to find the python.exe file at " & pyScript & ".  Cannot convert INP file to JSON for parsing.")

        'Setup the python script to be executed.
        Dim startInfo As New ProcessStartInfo() With
        {
            .CreateNoWindow = True,
            .RedirectStandardError = True,
            .RedirectStandardOutput = True,
            .UseShellExecute = False,
            .Arguments = """" & pyHome & """ """ & inpFile & """ """ & jsonFile & """",
            .FileName = pyScript
        }

        'Execute the python script.
        Dim exitCode As Integer = 0

        ' Each path is quoted in Arguments, so folders with spaces reach the script as single
        ' arguments. Both streams are read asynchronously, so the child cannot block on a full
        ' pipe while this thread waits. The parameterless WaitForExit also waits for the
        ' redirected streams to drain, so both builders are complete when it returns.
        Using opener As New Process With {.StartInfo = startInfo}
            AddHandler opener.ErrorDataReceived, AddressOf process_ErrorDataReceived
            AddHandler opener.OutputDataReceived, AddressOf process_OutputDataReceived

            opener.Start()
            opener.BeginErrorReadLine()
            opener.BeginOutputReadLine()

            opener.WaitForExit()
            exitCode = opener.ExitCode
        End Using

        ' A nonzero exit code is only logged. The JSON path is returned either way, and the caller
        ' goes on to read that file.
        If exitCode <> 0 Then errLog.AddError("The INP to JSON conversion script exited with code " & CStr(exitCode), Nothing)

        ' Error-stream text is logged as an error and output-stream text as information. The
        ' builders are not cleared here, so text from earlier conversions by the same instance
        ' appears again.
        If Not String.IsNullOrEmpty(_stdErr.ToString) Then errLog.AddError(_stdErr.ToString, Nothing)
        If Not String.IsNullOrEmpty(_stdOut.ToString) Then errLog.AddInformation(_stdOut.ToString, Nothing)

        Return jsonFile
    End Function

    ''' <summary>
    ''' Pipes must be read before pumps and valves. A pump or valve between two temporary junctions
    ''' rewires the pipes already attached to those junctions and then removes the junctions.
    ''' </summary>
    Private Function ReadAllLinks(jsonDoc As JsonElement, intoNet As WaterNetwork, errLog As Log, _
                                  specLog As Log) As Log
        ValidateLog(errLog)

        Dim links As JsonElement = GetProperty(jsonDoc, "links")

        ' Start with the pipes.
        ReadAllPipes(links, intoNet, errLog, specLog)
        ReadAllPumps(links, intoNet, errLog, specLog)
        ReadAllValves(links, intoNet, errLog, specLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Each reader walks the whole nodes array and keeps only its own node_type, so the array is
    ''' enumerated three times. Only tanks take specLog, because only they are matched to
    ''' specifications here.
    ''' </summary>
    Private Function ReadAllNodes(jsonDoc As JsonElement, intoNet As WaterNetwork, errLog As Log, specLog As Log) As Log
        ValidateLog(errLog)
        Dim nodes As JsonElement = GetProperty(jsonDoc, "nodes")

        ReadAllJunctions(nodes, intoNet, errLog)
        ReadAllReservoirs(nodes, intoNet, errLog)
        ReadAllTanks(nodes, intoNet, errLog, specLog)

        Return errLog
    End Function

    Private Function ReadAllCurves(jsonDoc As JsonElement, errLog As Log) As Log
        ValidateLog(errLog)
        Dim curves As JsonElement = GetProperty(jsonDoc, "curves")

        For Each curveElem As JsonElement In curves.EnumerateArray
            Dim crvName As String = GetProperty(curveElem, "name").GetString

            Dim pnts As List(Of Pair(Of Double, Double)) = ReadNumericPairs(GetProperty(curveElem, "points"), errLog)
            ' Curves are stored with Add, so a duplicate curve name throws ArgumentException and
            ' stops the import. Patterns differ: a later duplicate replaces the earlier one.
            _curves.Add(crvName, pnts)
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Each array entry must be a JSON number, or GetDouble throws. The list is presized to the
    ''' array length.
    ''' </summary>
    Private Shared Function ReadNumericValues(jsonDoc As JsonElement, Optional errLog As Log = Nothing) As List(Of Double)
        Dim rtnList As New List(Of Double)(jsonDoc.GetArrayLength)

        For Each valElem As JsonElement In jsonDoc.EnumerateArray
            rtnList.Add(valElem.GetDouble())
        Next

        Return rtnList
    End Function

    Private Shared Function ReadNumericPairs(jsonDoc As JsonElement, Optional errLog As Log = Nothing) As List(Of Pair(Of Double, Double))
        Dim rtnList As New List(Of Pair(Of Double, Double))(jsonDoc.GetArrayLength)

        For Each valElem As JsonElement In jsonDoc.EnumerateArray
            rtnList.Add(ReadNumericPair(valElem, errLog))
        Next

        Return rtnList
    End Function

    ''' <summary>
    ''' The Double pair from "coordinates" is narrowed to Single for PointF.
    ''' </summary>
    Private Shared Function ReadCoordinates(jsonElem As JsonElement, Optional errLog As Log = Nothing) As PointF
        Dim pr = ReadNumericPair(GetProperty(jsonElem, "coordinates"), errLog)
        Return New PointF(pr.First, pr.Second)
    End Function

    ''' <summary>
    ''' Reads a two-element array such as [12.5, 40.0] into First = 12.5 and Second = 40.0. Any
    ''' other length logs an error with the element's JSON text and returns the pair as newly
    ''' constructed, without throwing. A non-array element makes GetArrayLength throw.
    ''' </summary>
    Private Shared Function ReadNumericPair(jsonElem As JsonElement, Optional errLog As Log = Nothing) As Pair(Of Double, Double)
        ValidateLog(errLog)

        Dim firstVal As Boolean = False
        Dim rtnPair As New Pair(Of Double, Double)

        If jsonElem.GetArrayLength <> 2 Then
            errLog.AddEntry(LogCategories.Error, "Element with other than two entries sent into method for reading a pair of values.  " & jsonElem.ToString, Nothing)
            Return rtnPair
        End If

        For Each valElem As JsonElement In jsonElem.EnumerateArray
            ' firstVal flips after the first entry, so the second entry completes the pair and
            ' returns at once.
            If firstVal Then
                rtnPair.Second = valElem.GetDouble()
                Return rtnPair
            Else
                rtnPair.First = valElem.GetDouble()
                firstVal = True
            End If
        Next

        Return rtnPair
    End Function

    Private Function ReadAllPatterns(jsonDoc As JsonElement, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)
        Dim patterns As JsonElement = GetProperty(jsonDoc, "patterns")

        For Each patElem As JsonElement In patterns.EnumerateArray
            Dim patName As String = GetProperty(patElem, "name").GetString
            Dim patVals As List(Of Double) = ReadNumericValues(GetProperty(patElem, "multipliers"), errLog)
            ' Index assignment means a repeated pattern name keeps the last multipliers read.
            _patterns.Item(patName) = patVals
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Each junction takes its period length and units from _patternTime, which is why the timestep
    ''' is read before nodes. The junction is added to the network before ReadJunctionDemands runs,
    ''' and that method sizes its pattern copy by the junction's hourly period count.
    ''' </summary>
    Private Function ReadAllJunctions(nodesElem As JsonElement, intoNet As WaterNetwork, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        For Each elem As JsonElement In nodesElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "node_type").GetString

            ' node_type is compared exactly and case-sensitively, so only "Junction" qualifies.
            If nodeType = "Junction" Then
                Dim juncName As String = GetProperty(elem, "name").GetString
                Dim junct As New WaterJunction(intoNet, juncName) With {
                    .Elevation = GetProperty(elem, "elevation").GetDouble,
                    .Period = _patternTime.InPrimaryUnits,
                    .PeriodUnits = _patternTime.PrimaryUnits,
                    .Location = ReadCoordinates(elem, errLog)
                }

                intoNet.Junctions.Add(junct)

                ReadJunctionDemands(elem, junct, errLog)
            End If
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Every required field in this file is read through this helper, which passes True. The
    ''' optional demand "category" instead calls TryGetJSONProperty directly with False and checks
    ''' the returned flag.
    ''' </summary>
    Private Shared Function GetProperty(fromNode As JsonElement, name As String) As JsonElement
        Return TryGetJSONProperty(fromNode, name, True).Item2
    End Function

    ''' <summary>
    ''' Creates one WaterDemand for each entry whose base_val is nonzero. Zero entries are skipped
    ''' and do not advance the counter, so base values [0, 0.5, 0.2] give "Demand 1" = 0.5 and
    ''' "Demand 2" = 0.2.
    ''' </summary>
    Private Function ReadJunctionDemands(junctElem As JsonElement, intoJunct As WaterJunction, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Dim demands As JsonElement = GetProperty(junctElem, "demand_timeseries_list")
        Dim demCnt = 1

        For Each demElem In demands.EnumerateArray
            Dim dem As Double = GetProperty(demElem, "base_val").GetDouble

            If dem <> 0.0 Then
                Dim wDem As New WaterDemand("Demand " & demCnt, intoJunct) With
                {
                    .BaseDemand = dem
                }

                Dim patName As String = GetProperty(demElem, "pattern_name").GetString

                ' A JSON null or empty pattern name skips the lookup, and an unknown name yields
                ' Nothing from FindPattern. Either way no multipliers are copied.
                Dim pattern = If(String.IsNullOrEmpty(patName), Nothing, FindPattern(patName))
                If pattern IsNot Nothing Then
                    ' Copies multipliers up to the shorter of the pattern and the junction's
                    ' hourly period count. Extra multipliers are dropped, and no pattern or an
                    ' unknown pattern name leaves the list as created.
                    For idx As Integer = 0 To Math.Min(pattern.Count, intoJunct.NumTimePeriods(TimeAccumulation.Units.Hours)) - 1
                        wDem.LoadDataList()(idx) = pattern(idx)
                    Next
                End If

                ' WNTR has in it "category" accessible from the demand.  Unsure from where it cames but suspect it is 
                ' both present in some cases and label it as per the option being used.
                Dim tier As New JsonElement
                ' A category naming a known load tier is used. An unknown or empty category leaves
                ' LoadTier unset so the fallback below can fill it.
                If TryGetJSONProperty(demElem, "category", tier, False) Then
                    Dim matchedTier = MatchTier(tier.GetString)
                    If matchedTier IsNot Nothing Then wDem.LoadTier = matchedTier
                End If

                ' If still not set then go and look for some existing tier to use in its place.
                If wDem.LoadTier Is Nothing Then wDem.LoadTier = FindDefaultJunctionTier()

                ' The demand is attached even when neither the category nor the fallback found a
                ' tier, in which case LoadTier stays Nothing.
                intoJunct.LoadDataSets.Add(wDem)

                demCnt += 1
            End If
        Next

        Return errLog
    End Function

    ''' <summary>
    ''' Tries five tier names in a fixed order of preference and returns the first one the driver
    ''' knows, or Nothing when it knows none of them.
    ''' </summary>
    Private Function FindDefaultJunctionTier() As LoadTier
        Dim loadTier = MatchTier("Commercial")
        If loadTier IsNot Nothing Then Return loadTier

        loadTier = MatchTier("Industrial")
        If loadTier IsNot Nothing Then Return loadTier

        loadTier = MatchTier("Residential")
        If loadTier IsNot Nothing Then Return loadTier

        loadTier = MatchTier("Priority")
        If loadTier IsNot Nothing Then Return loadTier

        loadTier = MatchTier("Non-Priority")
        If loadTier IsNot Nothing Then Return loadTier

        Return Nothing
    End Function

    ''' <summary>
    ''' Matches case-insensitively against the driver's load tiers, and the first equal StringID
    ''' wins. A null or empty name matches nothing.
    ''' </summary>
    Private Function MatchTier(fromName As String) As LoadTier
        If String.IsNullOrEmpty(fromName) Then Return Nothing

        fromName = fromName.ToLower

        For Each tier As LoadTier In Driver.INSTANCE.LoadTiers
            If tier.StringID.ToLower = fromName Then Return tier
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' pattern_timestep is read from options.time as whole seconds, so 3600 becomes a one-hour
    ''' TimeSpan. A value that does not fit an Int32 makes GetInt32 throw.
    ''' </summary>
    Private Function ReadPatternTimestep(jsonDoc As JsonElement) As TimeSpan
        Dim options As JsonElement = GetProperty(jsonDoc, "options")
        Dim times As JsonElement = GetProperty(options, "time")
        Dim timestep As Integer = GetProperty(times, "pattern_timestep").GetInt32

        Return New TimeSpan(0, 0, timestep)
    End Function

    ''' <summary>
    ''' Junctions later read InPrimaryUnits and PrimaryUnits from this value, so the units left
    ''' after ResetToMaxUnits become every junction's period units.
    ''' </summary>
    Private Function GetPatternTimeAccumulation(jsonDoc As JsonElement) As TimeAccumulation
        Dim ts As TimeSpan = ReadPatternTimestep(jsonDoc)
        Dim retVal As New TimeAccumulation(ts, TimeAccumulation.Units.Milliseconds)

        retVal.ResetToMaxUnits()
        Return retVal
    End Function

    ''' <summary>
    ''' This methdo simply reads in the reservoirs from WNTR and copies information from the file into WiNDC memory
    ''' Structures.
    ''' </summary>
    Private Function ReadAllReservoirs(nodesElem As JsonElement, intoNet As WaterNetwork, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        For Each elem As JsonElement In nodesElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "node_type").GetString

            ' Reservoirs take only a name, base head and coordinates from the element, and no
            ' specification is matched for them.
            If nodeType = "Reservoir" Then
                Dim resName As String = GetProperty(elem, "name").GetString
                Dim reservoir As New WaterReservoir(intoNet, resName) With {
                    .BaseHead = GetProperty(elem, "base_head").GetDouble,
                    .Location = ReadCoordinates(elem, errLog)
                }

                intoNet.Reservoirs.Add(reservoir)

                Dim patName As String = GetProperty(elem, "head_pattern_name").GetString
                ' Without a head pattern, the reservoir gets a one-hour period and interval with a
                ' single multiplier of 1, giving a constant base head.
                If String.IsNullOrEmpty(patName) Then
                    reservoir.SetPeriodAndInterval(1, TimeAccumulation.Units.Hours, 1, TimeAccumulation.Units.Hours, Nothing, True)
                    reservoir.LoadDataList()(0) = 1
                Else
                    Dim pattern As List(Of Double) = FindPattern(patName)

                    If pattern IsNot Nothing Then
                        For idx As Integer = 0 To Math.Min(reservoir.NumTimePeriods(TimeAccumulation.Units.Hours), pattern.Count) - 1
                            Dim newMult As Double = reservoir.LoadDataList()(idx)
                            Dim oldMult = pattern(idx)
                        Next
                    End If
                End If
            End If
        Next

        Return errLog
    End Function

    Private Sub ReadAllTanks(nodesElem As JsonElement, intoNet As WaterNetwork, errLog As Log, specLog As Log)
        For Each elem As JsonElement In nodesElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "node_type").GetString

            ' A tank is added to the network before its specification is matched, so an unmatched
            ' tank still appears and is queued rather than dropped.
            If nodeType = "Tank" Then
                Dim tankName As String = GetProperty(elem, "name").GetString
                Dim tank As New WaterStorageTank(intoNet, tankName) With {
                    .Elevation = GetProperty(elem, "elevation").GetDouble,
                    .Location = ReadCoordinates(elem, errLog),
                    .InitialLevel = GetProperty(elem, "init_level").GetDouble
                }

                intoNet.Tanks.Add(tank)

                Dim minLvl As Double = GetProperty(elem, "min_level").GetDouble
                Dim maxLvl As Double = GetProperty(elem, "max_level").GetDouble
                Dim diam As Double = GetProperty(elem, "diameter").GetDouble
                ' Round to nine so that the cylinders of the most common nature does not cause problems with specifications.
                diam = MathExt.Round(diam, 9)
                Dim minVolume As Double = GetProperty(elem, "min_vol").GetDouble
                Dim volCurveName As String = GetProperty(elem, "vol_curve_name").GetString

                Dim volCurve As List(Of Pair(Of Double, Double)) = Nothing
                Dim shape As WaterStorageTankSpec.Shapes = If(String.IsNullOrEmpty(volCurveName), WaterStorageTankSpec.Shapes.Cylindrical, WaterStorageTankSpec.Shapes.NonCylindrical)
                If shape = WaterStorageTankSpec.Shapes.NonCylindrical Then volCurve = FindCurve(volCurveName)

                ' Matching uses the shape, the rounded diameter, the curve, the min and max levels
                ' and the min volume. The same values go into TankSpecInfo when nothing matches,
                ' so a spec can be built later.
                Dim spec As WaterStorageTankSpec = MatchTankSpec(shape, diam, volCurve, False, minLvl, maxLvl, minVolume)
                If spec Is Nothing Then
                    specLog.AddEntry(LogCategories.Information, "Unable to match a specification to tank " & tankName & " read in from the import file.", Nothing)
                    _tankSpecs2Build.Add(tank, New TankSpecInfo(diam, shape, False, minLvl, maxLvl, minVolume, volCurve))
                Else
                    ' A matched spec becomes both the baseline and an entry in the tank's
                    ' specification list, as with pipes, pumps and valves.
                    tank.BaselineSpecification = spec
                    tank.Specifications.Add(spec)
                End If
            End If
        Next
    End Sub

    Private Sub ReadAllPumps(linksElem As JsonElement, intoNet As WaterNetwork, errLog As Log, specLog As Log)
        Dim mg As Microgrid = Nothing
        ' Pumps are assigned to a microgrid only when the site has exactly one. With none or
        ' several, Microgrid stays Nothing.
        If Driver.INSTANCE.Site.Microgrids.Count = 1 Then mg = Driver.INSTANCE.Site.Microgrids.First

        For Each elem As JsonElement In linksElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "link_type").GetString

            If nodeType = "Pump" Then
                Dim pumpName As String = GetProperty(elem, "name").GetString
                Dim pump As New WaterPump(intoNet, pumpName)
                intoNet.Pumps.Add(pump)

                pump.Microgrid = mg
                ' An initial_status naming no LinkStatusEnum member falls back to Open.
                pump.InitialStatus = FindEnumMemberByDisplayOrString(Of LinkStatusEnum)(GetProperty(elem, "initial_status").GetString, LinkStatusEnum.Open, "Name", True)

                ' Each pump starts with a single load data set named "Load Configuration" at 0.0.
                Dim loadConfig As New LoadDataWithTier("Load Configuration", pump, 0.0)
                pump.LoadDataSets.Add(loadConfig)

                Dim n1Name As String = GetProperty(elem, "start_node_name").GetString
                Dim n2Name As String = GetProperty(elem, "end_node_name").GetString

                ' Both end nodes must already be in the network, because their locations are read
                ' straight after.
                Dim n1 As IWaterNode = FindWaterNode(n1Name, intoNet, "")
                Dim n2 As IWaterNode = FindWaterNode(n2Name, intoNet, "")

                DetermineElevation(pump, n1, n2)

                Dim loc1 As PointF = n1.Location
                Dim loc2 As PointF = n2.Location

                ' The pump controls a flow and whether it is bi-di or uni-di is controlled by the valve status.  No need to force a 
                ' direction at the time of import.
                ' WNTR stores the closer node to the "from" reservoir/tank in node 1 in its WaterPump link class instance so put 
                ' node 1 (n1) as the water source node.
                pump.Location = New PointF(((loc1.X + loc2.X) / 2), ((loc1.Y + loc2.Y) / 2))

                ' Repair the links.  Can ignore replacing n1 and n2 in the loadConfig variable since nothing is listed there yet.
                If IsConnectedToTemporaryWaterJunctions(n1, n2) Then
                    ' The two temporary junctions are replaced by the pump itself. Every pipe end
                    ' on n1 or n2 moves to the pump, and the far end of a pipe that touched n1
                    ' becomes the water source. With several such pipes the last one visited wins,
                    ' and with none WaterSourceNode is not set here.
                    For Each pipe In intoNet.Pipes
                        If pipe.FirstNode Is n1 Then
                            pipe.FirstNode = pump
                            pump.WaterSourceNode = pipe.SecondNode
                        End If
                        If pipe.SecondNode Is n1 Then
                            pipe.SecondNode = pump
                            pump.WaterSourceNode = pipe.FirstNode
                        End If

                        If pipe.FirstNode Is n2 Then pipe.FirstNode = pump
                        If pipe.SecondNode Is n2 Then pipe.SecondNode = pump
                    Next

                    'Remove the temporary WaterJunctions
                    intoNet.Junctions.Remove(n1.GUID)
                    intoNet.Junctions.Remove(n2.GUID)
                Else
                    ' Create the link pipes.
                    Dim pipe1 As New WaterPipe(intoNet) With {
                        .FirstNode = n1,
                        .SecondNode = pump,
                        .Length = 1
                    }

                    ' Otherwise the pump is spliced between n1 and n2 with two length-1 stub pipes
                    ' running n1 to pump and pump to n2, so n1 is upstream and becomes the water
                    ' source.
                    Dim pipeSpec = FindLinkPipeReplacementSpec()

                    ' GenerateTempName derives each stub's name from its default name against the
                    ' pipes already in the network.
                    pipe1.StringID = GenerateTempName(pipe1.DefaultName, 1, intoNet.Pipes, False, False)
                    Dim pipe2 As New WaterPipe(intoNet) With {
                        .FirstNode = pump,
                        .SecondNode = n2,
                        .Length = 1
                    }
                    pipe2.StringID = GenerateTempName(pipe2.DefaultName, 1, intoNet.Pipes, False, False)

                    ' Stubs get the "Link Pipe Stub" specification when the driver has one.
                    ' Otherwise they keep no spec and are not queued in _pipeSpecs2Build.
                    If pipeSpec IsNot Nothing Then
                        pipe1.BaselineSpecification = pipeSpec
                        pipe1.Specifications.Add(pipeSpec)

                        pipe2.BaselineSpecification = pipeSpec
                        pipe2.Specifications.Add(pipeSpec)
                    End If

                    'Add the new link pipe and link junctions to the water network.
                    intoNet.Pipes.Add(pipe1)
                    intoNet.Pipes.Add(pipe2)

                    pump.WaterSourceNode = n1
                End If

                ' Now find or create an appropriate water pump spec for this guy
                Dim pmpTypeStr As String = GetProperty(elem, "pump_type").GetString()
                ' An unknown pump type defaults to Head. Power pumps are matched on their power
                ' with no curve, and every other type is matched on its named pump curve with
                ' power 0.
                Dim pmpType = FindEnumMemberByDisplayOrString(Of WaterPumpSpec.Types)(pmpTypeStr, WaterPumpSpec.Types.Head, "Name", True)

                Dim curve As List(Of Pair(Of Double, Double)) = Nothing
                Dim power As Double = 0

                If pmpType = WaterPumpSpec.Types.Power Then
                    power = GetProperty(elem, "power").GetDouble()
                Else
                    Dim curveName As String = GetProperty(elem, "pump_curve_name").GetString()
                    curve = FindCurve(curveName)
                End If

                Dim spec As WaterPumpSpec = MatchPumpSpec(pmpType, power, curve)

                ' An unmatched pump is logged in specLog and queued with its power, type and curve
                ' so a spec can be created later.
                If spec Is Nothing Then
                    specLog.AddEntry(LogCategories.Information, "Unable to match a specification to pump " & pumpName & " read in from the import file.", Nothing)
                    _pumpSpecs2Build.Add(pump, New PumpSpecInfo(power, pmpType, curve))
                Else
                    pump.BaselineSpecification = spec
                    pump.Specifications.Add(spec)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sets the link element's elevation from its end nodes, where NaN means an end has no
    ''' elevation. For example, 10 and 20 give 15, 10 and NaN give 10, and two NaNs give 0.
    ''' </summary>
    Private Sub DetermineElevation(n As IElevated, n1 As IWaterNode, n2 As IWaterNode)
        Dim elev1 = FindElevation(n1)
        Dim elev2 = FindElevation(n2)

        Dim hasElev1 = Not Double.IsNaN(elev1)
        Dim hasElev2 = Not Double.IsNaN(elev2)

        If hasElev1 AndAlso hasElev2 Then
            n.Elevation = (elev1 + elev2) / 2
        ElseIf hasElev1 Then
            n.Elevation = elev1
        ElseIf hasElev2 Then
            n.Elevation = elev2
        Else
            n.Elevation = 0
        End If
    End Sub

    ''' <summary>
    ''' Searches the driver's pipe specifications for the exact, case-sensitive name "Link Pipe
    ''' Stub" and returns Nothing if it is absent.
    ''' </summary>
    Private Function FindLinkPipeReplacementSpec() As WaterPipeSpec
        For Each spec In Driver.INSTANCE.WaterPipeSpecifications
            If spec.StringID = "Link Pipe Stub" Then Return spec
        Next
        Return Nothing
    End Function

    Private Function ReadAllRules(jsonDoc As JsonElement, intoNet As WaterNetwork, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Turns every COND_PAT match in the text before THEN into a condition, numbered from
    ''' "Condition 0". When the name group is empty, as for SYSTEM, the object word itself becomes
    ''' the target name passed to FindWaterEntity.
    ''' </summary>
    Private Sub ParseAllRuleConditions(intoNet As WaterNetwork, preThenStr As String, wr As WaterRule)
        Dim regex As New Regex(COND_PAT, RegexOptions.IgnoreCase)
        Dim condCaps As MatchCollection = regex.Matches(preThenStr)

        Dim condNum As Integer = 0
        For Each mtch As Match In condCaps
            Dim trgtNme = If(String.IsNullOrEmpty(mtch.Groups(3).ToString), mtch.Groups(2).ToString, mtch.Groups(3).ToString)

            Dim cond As New WaterCondition("Condition " & condNum) With {
                .Relation = FindEnumMemberByDisplayOrString(Of ConditionRelationEnum)(mtch.Groups(5).ToString, ConditionRelationEnum.[Is], "Name", True),
                .Target = FindWaterEntity(trgtNme, intoNet, mtch.Groups(2).ToString)
            }

            ' The attribute is resolved after the target because the lookup searches that target's
            ' own control attributes.
            cond.Attribute = FindControlAttribute(cond.Target, mtch.Groups(4).ToString)
            cond.Value = mtch.Groups(6).ToString

            wr.Conditions.Add(cond)

            ' Once read the rest of the values from the control and then to set the combining operator.
            Dim condOp As String = mtch.Groups(1).ToString
            ' Only a match that starts with AND or OR records a combining operator, stored against
            ' its condition through the rule's indexer. A condition without one gets no entry.
            If Not String.IsNullOrEmpty(condOp) Then
                Dim condOpEnum As ConditionOperators = FindEnumMemberByDisplayOrString(Of ConditionOperators)(condOp, ConditionOperators.[And], "Name", True)
                wr(cond) = condOpEnum
            End If

            condNum += 1
        Next
    End Sub

    ''' <summary>
    ''' Turns each ACTION_PAT match into an action whose target is looked up by name and object
    ''' type. The relation is always Is, whether the text used "=" or "IS", and the value is kept as
    ''' the raw captured text.
    ''' </summary>
    Private Function ParseAllActions(intoNet As WaterNetwork, inStr As String) As List(Of WaterAction)
        Dim actions As New List(Of WaterAction)(4)
        Dim regex As New Regex(ACTION_PAT, RegexOptions.IgnoreCase)
        Dim actCaps As MatchCollection = regex.Matches(inStr)

        Dim actNum As Integer = 0
        For Each mtch As Match In actCaps
            Dim act As New WaterAction("Action " & actNum) With
            {
                .Target = FindWaterEntity(mtch.Groups(2).ToString, intoNet, mtch.Groups(1).ToString),
                .Relation = ConditionRelationEnum.[Is],
                .Value = mtch.Groups(5).ToString
            }

            act.Attribute = FindControlAttribute(act.Target, mtch.Groups(3).ToString)

            actions.Add(act)
            actNum += 1
        Next

        Return actions
    End Function

    ''' <summary>
    ''' Matches the target's control attributes by name, ignoring case. When the target is Nothing
    ''' or has no such attribute, a new Double-typed attribute with that name is returned, so
    ''' callers never get Nothing.
    ''' </summary>
    Private Function FindControlAttribute(forTarget As IWaterEntity, forAttr As String) As WaterControlAttribute
        If forTarget Is Nothing Then Return New WaterControlAttribute(forAttr, GetType(Double))
        For Each attr In forTarget.ControlAttributes
            If attr.StringID.ToLower = forAttr.ToLower Then Return attr
        Next
        Return New WaterControlAttribute(forAttr, GetType(Double))
    End Function

    Private Sub ReadAllValves(linksElem As JsonElement, intoNet As WaterNetwork, errLog As Log, specLog As Log)
        For Each elem As JsonElement In linksElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "link_type").GetString

            ' Valves follow the same placement and splicing steps as pumps, but record the
            ' upstream side in OperationSourceNode.
            If nodeType = "Valve" Then
                Dim valveName As String = GetProperty(elem, "name").GetString
                Dim valve As New WaterValve(intoNet, valveName)
                intoNet.Valves.Add(valve)

                Dim n1Name As String = GetProperty(elem, "start_node_name").GetString
                Dim n2Name As String = GetProperty(elem, "end_node_name").GetString

                Dim n1 As IWaterNode = FindWaterNode(n1Name, intoNet, "")
                Dim n2 As IWaterNode = FindWaterNode(n2Name, intoNet, "")

                DetermineElevation(valve, n1, n2)

                Dim loc1 As PointF = n1.Location
                Dim loc2 As PointF = n2.Location
                Dim x As Single = ((loc1.X + loc2.X) / 2)
                Dim y As Single = ((loc1.Y + loc2.Y) / 2)

                valve.Location = New PointF(x, y)

                ' When both ends are temporary junctions, the valve takes their place on every
                ' attached pipe and both junctions are removed afterwards. Otherwise two length-1
                ' stub pipes connect n1 to the valve and the valve to n2.
                If IsConnectedToTemporaryWaterJunctions(n1, n2) Then
                    For Each pipe In intoNet.Pipes
                        If pipe.FirstNode Is n1 Then
                            pipe.FirstNode = valve
                            valve.OperationSourceNode = pipe.SecondNode
                        End If
                        If pipe.SecondNode Is n1 Then
                            pipe.SecondNode = valve
                            valve.OperationSourceNode = pipe.FirstNode
                        End If

                        If pipe.FirstNode Is n2 Then pipe.FirstNode = valve
                        If pipe.SecondNode Is n2 Then pipe.SecondNode = valve
                    Next

                    'Remove the temporary WaterJunctions
                    intoNet.Junctions.Remove(n1.GUID)
                    intoNet.Junctions.Remove(n2.GUID)
                Else
                    ' Create the link pipes.
                    Dim pipe1 As New WaterPipe(intoNet) With {
                            .FirstNode = n1,
                            .SecondNode = valve,
                            .Length = 1
                        }

                    Dim pipeSpec = FindLinkPipeReplacementSpec()

                    pipe1.StringID = GenerateTempName(pipe1.DefaultName, 1, intoNet.Pipes, False, False)
                    Dim pipe2 As New WaterPipe(intoNet) With {
                            .FirstNode = valve,
                            .SecondNode = n2,
                            .Length = 1
                        }
                    pipe2.StringID = GenerateTempName(pipe2.DefaultName, 1, intoNet.Pipes, False, False)

                    If pipeSpec IsNot Nothing Then
                        pipe1.BaselineSpecification = pipeSpec
                        pipe1.Specifications.Add(pipeSpec)

                        pipe2.BaselineSpecification = pipeSpec
                        pipe2.Specifications.Add(pipeSpec)
                    End If

                    'Add the new link pipe and link junctions to the water network.
                    intoNet.Pipes.Add(pipe1)
                    intoNet.Pipes.Add(pipe2)

                    valve.OperationSourceNode = n1
                End If

                Dim diam As Double = GetProperty(elem, "diameter").GetDouble
                ' Round to nine so that the cylinders of the most common nature does not cause problems with specifications.
                diam = MathExt.Round(diam, 9)
                Dim typeStr As String = GetProperty(elem, "valve_type").GetString
                ' Nothing links to this THING -- the type of the valve -- so make any unknown be a PRV (simply the typical default).
                Dim vType As WaterValveSpec.Types = FindEnumMemberByDisplayOrString(Of WaterValveSpec.Types)(typeStr, WaterValveSpec.Types.PRV, "Name", True)
                Dim minorLoss As Double = GetProperty(elem, "minor_loss").GetDouble
                ' GPV valves take no initial_setting from the file and use 0, matching on their
                ' headloss curve instead. All other types read initial_setting and match with no
                ' curve.
                Dim initSetting As Double = If(vType = WaterValveSpec.Types.GPV, 0, GetProperty(elem, "initial_setting").GetDouble)

                Dim curve As List(Of Pair(Of Double, Double)) = Nothing
                If vType = WaterValveSpec.Types.GPV Then
                    Dim curveName As String = GetProperty(elem, "headloss_curve_name").GetString
                    curve = FindCurve(curveName)
                End If

                ' Diameter, minor loss, type, setting and curve together form the matching key,
                ' and the same values are queued in ValveSpecInfo when no spec matches.
                Dim spec As WaterValveSpec = MatchValveSpec(diam, vType, minorLoss, initSetting, curve)
                If spec Is Nothing Then
                    specLog.AddEntry(LogCategories.Information, "Unable to match a specification to valve " & valveName & " read in from the import file.", Nothing)
                    _valveSpecs2Build.Add(valve, New ValveSpecInfo(diam, minorLoss, vType, initSetting, curve))
                Else
                    valve.BaselineSpecification = spec
                    valve.Specifications.Add(spec)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' True only when both ends are junctions whose names contain "TWJ" (case-sensitive) and which
    ''' have exactly the same elevation and location, making them a temporary pair standing for one
    ''' point.
    ''' </summary>
    Private Function IsConnectedToTemporaryWaterJunctions(n1 As IWaterNode, n2 As IWaterNode) As Boolean
        Dim j1 = TryCast(n1, WaterJunction)
        If j1 Is Nothing Then Return False

        Dim j2 = TryCast(n2, WaterJunction)
        If j2 Is Nothing Then Return False

        If Not j1.StringID.Contains("TWJ") Then Return False
        If Not j2.StringID.Contains("TWJ") Then Return False

        Return j1.Elevation = j2.Elevation AndAlso j1.Location = j2.Location
    End Function

    Private Sub ReadAllPipes(linksElem As JsonElement, intoNet As WaterNetwork, errLog As Log, specLog As Log)
        For Each elem As JsonElement In linksElem.EnumerateArray
            Dim nodeType As String = GetProperty(elem, "link_type").GetString

            If nodeType = "Pipe" Then
                Dim pipeName As String = GetProperty(elem, "name").GetString
                ' Pipe lengths are rounded to nine decimals like diameters. End nodes are resolved
                ' by name below without a check.
                Dim pipe As New WaterPipe(intoNet, pipeName) With {
                    .Length = MathExt.Round(GetProperty(elem, "length").GetDouble, 9)
                }

                intoNet.Pipes.Add(pipe)

                Dim n1Name As String = GetProperty(elem, "start_node_name").GetString
                Dim n2Name As String = GetProperty(elem, "end_node_name").GetString

                pipe.FirstNode = FindWaterNode(n1Name, intoNet, "")
                pipe.SecondNode = FindWaterNode(n2Name, intoNet, "")

                Dim diam As Double = GetProperty(elem, "diameter").GetDouble
                ' Round to nine so that the cylinders of the most common nature does not cause problems with specifications.
                diam = MathExt.Round(diam, 9)
                Dim roughness As Double = GetProperty(elem, "roughness").GetDouble
                Dim minorLoss As Double = GetProperty(elem, "minor_loss").GetDouble

                ' Diameter, roughness and minor loss form the matching key. An unmatched pipe is
                ' logged and queued with those three values.
                Dim spec As WaterPipeSpec = MatchPipeSpec(diam, roughness, minorLoss)

                If spec Is Nothing Then
                    specLog.AddEntry(LogCategories.Information, "Unable to match a specification to pipe " & pipeName & " read in from the import file.", Nothing)
                    _pipeSpecs2Build.Add(pipe, New PipeSpecInfo(diam, minorLoss, roughness))
                Else
                    pipe.BaselineSpecification = spec
                    pipe.Specifications.Add(spec)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns Nothing for an unknown name rather than throwing. A Nothing name, however, makes
    ''' TryGetValue throw ArgumentNullException.
    ''' </summary>
    Private Function FindPattern(patName As String) As List(Of Double)
        Dim pattern As List(Of Double) = Nothing

        _patterns.TryGetValue(patName, pattern)

        Return pattern
    End Function

    ''' <summary>
    ''' Behaves like FindPattern for curves: an unknown name gives Nothing, which the spec matchers
    ''' then receive as the curve.
    ''' </summary>
    Private Function FindCurve(curveName As String) As List(Of Pair(Of Double, Double))
        Dim curve As List(Of Pair(Of Double, Double)) = Nothing
        _curves.TryGetValue(curveName, curve)
        Return curve
    End Function

End Class
