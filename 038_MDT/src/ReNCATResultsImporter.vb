' Reads a JSON grid-solution file and builds its contents into a microgrid model on the current
' site, adding busses, load sections, generators, tanks and lines, and optionally missions. Import
' picks the target microgrid and Deserialize checks that the file exists. ParseReNCATFile then
' parses the document, caches each infrastructure section by id, chooses one grid configuration
' and hands it to ParseMicrogrids and ParseServices. The cached dictionaries, the parsed document,
' _mg, _lineSpec and _lineIdMap are shared instance state, so the sections must be read before the
' microgrid pass. Problems go into the returned Log instead of being thrown.
Imports System.Text.Json
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util.ParsingUtils
Imports System.Text.Json.JsonElement

''' <summary>
''' Prompts go through RaiseNeedUserInput, and each prompt's Answer or Response is read back as soon
''' as the event returns. The prompts choose the solution, the generator types and whether services
''' become missions. An import runs as one pass over the instance fields below.
''' </summary>
Public Class ReNCATResultsImporter : Inherits BasicImporterImpl

    ''' <summary>
    ''' Prompt texts: the first goes with the solution list, the second with the generator list, and
    ''' the third is a yes/no question asked before services are turned into missions.
    ''' </summary>
    Public Const INPUT_MSG As String = "Please choose a ReNCAT solution to read."
    Public Const GEN_TYPE_MSG As String = "Please select the type for each generator."
    Public Const READ_MISSION_MSG As String = "Would you like to read ReNCAT services in as MDT Missions?"

    ''' <summary>
    ''' Values are parsed by name from each switch's "state" string with Enum.Parse, which is
    ''' case-sensitive. Any text other than "Open" or "Closed" throws, and that ends the whole
    ''' import with a warning.
    ''' </summary>
    Private Enum SwitchStateEnum
        'Start at the default
        Open
        Closed
    End Enum

    ''' <summary>
    ''' The target microgrid, set by Import before parsing starts; every bus, line and tank created
    ''' later is added to it.
    ''' </summary>
    Private _mg As Microgrid = Nothing
    ''' <summary>
    ''' Holds the directory of the imported file, not the full path, and is used only in log
    ''' messages.
    ''' </summary>
    Private _filePath As String = String.Empty

    ''' <summary>
    ''' Every cached JsonElement below points into this document, so it must stay alive and
    ''' undisposed while those elements are read.
    ''' </summary>
    Private _jDoc As JsonDocument
    ''' <summary>
    ''' Parsed from fileMetadata/schemaVersion; a string that Version.Parse rejects throws and ends
    ''' the import.
    ''' </summary>
    Private _version As Version

    ''' <summary>
    ''' The five caches are keyed by each item's "id" string and are replaced wholesale in
    ''' ParseReNCATFile; 48 is only an initial capacity.
    ''' </summary>
    Private _allSwitches As New Dictionary(Of String, JsonElement)(48)
    Private _allPowSources As New Dictionary(Of String, JsonElement)(48)
    Private _allLines As New Dictionary(Of String, JsonElement)(48)
    Private _allFacilities As New Dictionary(Of String, JsonElement)(48)
    Private _allServices As New Dictionary(Of String, JsonElement)(48)
    ''' <summary>
    ''' Maps a line id to the GUID of the bus made for that line. Facilities, closed switches and
    ''' power sources use it to find their bus. A line id listed in two subgrids makes Add throw and
    ''' stops the import.
    ''' </summary>
    Private _lineIdMap As New Dictionary(Of String, Guid)(64)

    ''' <summary>
    ''' One line specification shared by every line this importer creates, set by FindLineSpec.
    ''' </summary>
    Private _lineSpec As LineSpec = Nothing

    ''' <summary>
    ''' File filter for the open dialog, grouped under a single entry.
    ''' </summary>
    Public Shared ReadOnly JSON_FORMAT As New FileFormat("Open ReNCAT Result Files", "json")
    Public Shared ReadOnly FORMAT_GROUP As New FileFormatGroup("ReNCAT Result Files", JSON_FORMAT)

    Public Sub New()
        MyBase.New(Nothing)
    End Sub

    ''' <summary>
    ''' Reuses the site's first microgrid when one exists. Otherwise it creates one named after the
    ''' file and records that addition in the undo pack, which is then passed on to the parse.
    ''' </summary>
    Public Overrides Function Import(fromFile As String) As Log
        _filePath = IO.Path.GetDirectoryName(fromFile)
        ' Sequential, so undoing replays the recorded steps in order.
        Dim undos As New UndoPack($"Install imported microgrids from ""{fromFile}"".", ICompoundUndoable.BehaviorType.Sequential)
        _mg = Driver.INSTANCE.Site.Microgrids.FirstOrDefault
        If _mg Is Nothing Then
            _mg = New Microgrid(Driver.INSTANCE.Site, IO.Path.GetFileName(fromFile))
            Driver.INSTANCE.Site.Models.Add(_mg, undos)
        End If

        Return Deserialize(fromFile, undos)
    End Function

    ''' <summary>
    ''' A missing file yields a log with one error and no parsing. Otherwise every problem met while
    ''' parsing is written into the same log that is returned.
    ''' </summary>
    Protected Overridable Function Deserialize(fromFile As String, undos As IUndoPack) As Log
        Dim errLog As New Log
        If Not IO.File.Exists(fromFile) Then
            errLog.AddEntry(LogCategories.Error, $"Unable to find ReNCAT file ""{fromFile}"".")
            Return errLog
        End If

        ParseReNCATFile(fromFile, undos, errLog)

        Return errLog
    End Function

    ''' <summary>
    ''' Looks for an existing spec whose StringID is "ReNCAT Line". If none is found it builds a
    ''' fresh one with that ID, which this class does not add to the driver's specification list.
    ''' </summary>
    Private Sub FindLineSpec()
        _lineSpec = Driver.INSTANCE.LineSpecifications.FirstOrDefault(Function(spec As LineSpec) spec.StringID = "ReNCAT Line")
        If _lineSpec Is Nothing Then
            _lineSpec = New LineSpec("ReNCAT Line")
        End If
    End Sub

    ''' <summary>
    ''' Order matters here. The document is parsed first, then all sections are cached, then one
    ''' configuration is chosen, and only then are objects built. Any exception inside the Try
    ''' becomes a single warning, and objects already added before the failure stay in the model.
    ''' </summary>
    Private Sub ParseReNCATFile(fromFile As String, undos As IUndoPack, errLog As Log)
        Try
            Dim defaultMinVersion As New Version(1, 0, 0, 0)

            Dim solnName As String = ""
            Dim s = Driver.INSTANCE.Site
            FindLineSpec()

            ' JsonDocument.Parse reads the whole stream, so the file can be closed here while the
            ' document stays usable.
            Using stream As IO.FileStream = IO.File.OpenRead(fromFile)
                _jDoc = JsonDocument.Parse(stream)
            End Using

            ' Parse the minimum needed
            ' Starting with just UP1 as it is unlikey to change much from that
            ' model version
            ' Sites
            Dim fileSchemaVersion = GetProperty(GetProperty(_jDoc.RootElement, "fileMetadata"), "schemaVersion")
            ' The version needs two to four numeric parts, so "1.0" parses while "1" or "v1"
            ' throws.
            _version = Version.Parse(fileSchemaVersion.GetString())

            'For now, this is being ignored.

            _allLines = ReadAllLines(errLog)
            _allSwitches = ReadAllSwitches(errLog)
            _allPowSources = ReadAllPowerSources(errLog)
            _allFacilities = ReadAllFacilities(errLog)
            _allServices = ReadAllServices(errLog)

            'Currently, all solutions are physically identical, with different switch states
            'So currently, we can only create microgrids for one solution because the different solutions are all identical.

            'Read in the solutions as a dictionary
            Dim solnCandidates As Dictionary(Of String, JsonElement) = ExtractConfigurationList(errLog)

            'Pick which solution should be exported (if not the default, if that's defined - I'm not sure it is)
            Dim selectedSoln As New KeyValuePair(Of String, JsonElement)
            ' No configurations means nothing is built and services are not offered; only a
            ' warning is left.
            If solnCandidates.Count = 0 Then
                errLog.AddEntry(LogCategories.Warning, $"No Microgrid solutions found in {_filePath}")
                Return
            ElseIf solnCandidates.Count > 1 Then
                ' With two or more configurations the user picks one, and the answer's ToString is
                ' used as the key, so the answer must render as one of the configuration names.
                Dim key = GetSolutionFromUser(solnCandidates, errLog)
                If key Is Nothing Then
                    Return
                End If

                Dim value As JsonElement = Nothing
                If Not solnCandidates.TryGetValue(key.ToString(), value) Then
                    errLog.AddEntry(LogCategories.Warning, $"The chosen solution {key.ToString()}is not one of the options.  Exiting.")
                    Return
                End If

                selectedSoln = New KeyValuePair(Of String, JsonElement)(key.ToString(), value)
            Else
                ' Exactly one configuration is taken directly, without a prompt.
                selectedSoln = solnCandidates.FirstOrDefault
            End If

            'Then, parse that solution PoweredSubgrids to figure out how many micorgrids should be created...
            ParseMicrogrids(selectedSoln, errLog)

            'And the parse the purchased generators to create the appropriate number of generators.
            'For each, prompt the user to determine if it should be put on lines, and if so, what type
            'They are currently all onsite.
            'It'd be nice to have a table that allows you to quantify this.
            'Maybe have it default to same as the next megrid down if any


            'Services related to microgrids are read into MDT Missions as the best reasonable translation
            ParseServices(errLog, undos)
        Catch ex As Exception
            ' Turns any failure in the steps above into one warning holding the full exception
            ' message, so Import still returns a log.
            errLog.AddEntry(LogCategories.Warning, $"Failed to import ReNCAT File.  Error encountered is ""{Exceptions.UtilFuncs.ExtractFullMessage(ex, True, False)}"".")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the configuration names as a log and returns the raw Answer object. Nothing means no
    ''' choice was made, and a warning has already been logged for it.
    ''' </summary>
    Private Function GetSolutionFromUser(configs As Dictionary(Of String, JsonElement), errLog As Log) As Object
        Dim lookupArgs As New ImporterExporterInputArgs(MakeSolutionNameLog(configs), GUI.Util.GraphicalMessageManager.Style.OK, INPUT_MSG, errLog)
        RaiseNeedUserInput(lookupArgs)

        Dim answer = lookupArgs.Answer
        If answer Is Nothing Then
            errLog.AddEntry(LogCategories.Warning, $"No solution was selected.  Exiting.")
            Return Nothing
        End If
        Return answer
    End Function

    ''' <summary>
    ''' Adds one Information entry per configuration name, in the dictionary's enumeration order,
    ''' for the user to pick from.
    ''' </summary>
    Private Shared Function MakeSolutionNameLog(fromConfigs As Dictionary(Of String, JsonElement)) As Log
        Dim rv As New Log

        For Each kvp As KeyValuePair(Of String, JsonElement) In fromConfigs
            rv.AddEntry(LogCategories.Information, kvp.Key)
        Next

        Return rv
    End Function

    ''' <summary>
    ''' Builds the list the user assigns generator types to. Each entry's Tag is "Subgrid n" and its
    ''' Message is the generator name, and GetGenTypesFromUser and ParseMicrogrids rebuild the same
    ''' "Tag/Message" keys. For example, subgrids with zero and one purchase option, where the
    ''' option is "Gen A" with quantity 2, give "Gen A (1 of 2)" and "Gen A (2 of 2)", both tagged
    ''' "Subgrid 2".
    ''' </summary>
    Private Function MakeGeneratorNameLog(purchGenOpts As Dictionary(Of JsonElement, List(Of JsonElement)),
                                          Optional inclPowSrcs As Boolean = True) As Log
        Dim rv As New Log
        Dim curSubGrid As Integer = 1

        For Each kvp In purchGenOpts
            'We don't need to add subgrids with no gens
            If kvp.Value.Count = 0 Then
                ' The counter still advances for a subgrid with no generators, so each number
                ' matches the subgrid's position in the array and the numbering used later.
                curSubGrid += 1
                Continue For
            End If

            Dim sgPrefix As String = $"Subgrid {curSubGrid}"
            curSubGrid += 1

            'Add all gens, with an iterator as the prefix, one for each quantity
            For Each gMap In kvp.Value
                ' The quantity is parsed from the element's text, so a quantity of 0 adds no
                ' entries and a non-integer such as "2.0" throws.
                Dim genQty = Integer.Parse(GetProperty(gMap, "quantity").ToString())
                Dim genName As String = GetProperty(gMap, "name").ToString()

                For i = 1 To genQty
                    ' Uses the same "(i of n)" format as MakeGenName, so the user's choices can be
                    ' found again under the generated names.
                    Dim msg As String = If(genQty > 1, $"{genName} ({i} of {genQty})", genName)
                    rv.AddEntry(LogCategories.Information, msg, sgPrefix)
                Next
            Next
        Next

        ' Existing power sources are listed as well unless the caller opts out; they have no
        ' quantity suffix.
        If Not inclPowSrcs Then Return rv

        'Now we find all the power sources
        For Each kvp In _allPowSources
            Dim psName As String = GetProperty(kvp.Value, "name").ToString()
            Dim psLine As String = GetProperty(kvp.Value, "line").ToString()
            ' A source whose line lies in no subgrid is tagged "Subgrid -1".
            Dim psSubGrid As Integer = FindSubgrid(purchGenOpts.Keys, psLine)
            rv.AddEntry(LogCategories.Information, psName, $"Subgrid {psSubGrid}")
        Next

        Return rv
    End Function

    ''' <summary>
    ''' Returns the 1-based position of the first subgrid whose powerLines array holds the given
    ''' line id, compared as text. Returns -1 when no subgrid holds it. For example, a line listed
    ''' only in the third element gives 3.
    ''' </summary>
    Private Function FindSubgrid(poweredSubgridElem As JsonElement, containingLine As String) As Integer
        Dim curSubGrid As Integer = 1

        Dim subGridEnumerator = poweredSubgridElem.EnumerateArray()
        For Each pSGE In subGridEnumerator
            Dim lines = GetProperty(pSGE, "powerLines")
            For Each lineElem In lines.EnumerateArray()
                If lineElem.ToString() = containingLine Then
                    Return curSubGrid
                End If
            Next

            curSubGrid += 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Same search, but over subgrid elements already collected, here taken from the keys of the
    ''' purchase-option dictionary.
    ''' </summary>
    Private Function FindSubgrid(subGridElems As IEnumerable(Of JsonElement), containingLine As String) As Integer
        Dim curSubGrid As Integer = 1

        For Each pSGE In subGridElems
            Dim lines = GetProperty(pSGE, "powerLines")
            For Each lineElem In lines.EnumerateArray()
                If lineElem.ToString() = containingLine Then
                    Return curSubGrid
                End If
            Next

            curSubGrid += 1
        Next

        Return -1
    End Function

    ''' <summary>
    ''' Keys each entry of gridConfigurations by its "name". Two configurations with the same name
    ''' make Add throw, which ends the import.
    ''' </summary>
    Private Function ExtractConfigurationList(errLog As Log) As Dictionary(Of String, JsonElement)
        'Parse the configuration list
        Dim cl = GetProperty(_jDoc.RootElement, "gridConfigurations")
        Dim solns As New Dictionary(Of String, JsonElement)(24)

        For Each rootElem As JsonElement In cl.EnumerateArray
            solns.Add(GetProperty(rootElem, "name").ToString(), rootElem)
        Next

        Return solns
    End Function

    ''' <summary>
    ''' Returns Item2, the element found, and ignores the success flag in Item1. Callers therefore
    ''' get whatever element comes back for a missing name, and they fail later when they read it.
    ''' </summary>
    Private Shared Function GetProperty(fromNode As JsonElement, name As String) As JsonElement
        'Strictly speaking, this is an optional property, but we're going to say something if we don't find it.
        Return UtilFuncs.TryGetJSONProperty(fromNode, name, True).Item2
    End Function

    ''' <summary>
    ''' Builds the selected configuration's subgrids into _mg. For each subgrid it adds busses for
    ''' its lines, load sections for its powered facilities and purchased generators on its first
    ''' bus. It then turns closed switches into lines and hangs existing power sources on their
    ''' mapped busses. Switches and power sources are handled after all subgrids, so a switch can
    ''' join busses from different subgrids.
    ''' </summary>
    Private Sub ParseMicrogrids(fromElem As KeyValuePair(Of String, JsonElement), errLog As Log)
        'Begin with getting list of all microgrids
        Dim psg = GetProperty(fromElem.Value, "poweredSubgrids")
        ' Switch states come from this configuration, while the switch details (line1, line2,
        ' name) come from the infrastructure cache.
        Dim switchStates = ReadSwitchStates(fromElem.Value, errLog)
        Dim switches = ResolveSwitches(switchStates.Keys, errLog)
        ' Purchase options live under infrastructure/generatorPurchaseOptions/discrete and are
        ' keyed by id; each purchased generator's "id" is looked up here.
        Dim pgoElems As Dictionary(Of String, JsonElement) = ReadAllInfItems("generatorPurchaseOptions", errLog, "discrete")
        ' Generator types are asked for once, before anything is built, and the answers are keyed
        ' by "Subgrid n/generator name".
        Dim genTypes = GetGenTypesFromUser(psg, errLog)

        Dim psgCounter As Integer = 1
        For Each psgx In psg.EnumerateArray

            ' The numbering restarts at 1 and follows array order, matching the tags
            ' MakeGeneratorNameLog produced for the prompt.
            Dim psgName As String = $"Subgrid {psgCounter}"
            psgCounter += 1

            'Start with the microgrid so I can then check if that bus already exists - should check existence of the switch instead?
            Dim mg1 As Microgrid = Driver.INSTANCE.Site.Microgrids.First

            'Create all the busses first.
            Dim pLines As List(Of String) = ReadLines(psgx, errLog)
            ' Throws KeyNotFoundException if the subgrid names a line id missing from the cached
            ' lines section.
            Dim pLineElems As Dictionary(Of String, JsonElement) = ResolveLines(pLines, errLog)
            Dim pBus As Bus = Nothing
            For Each kvp In pLineElems
                Dim nameElem As JsonElement = GetProperty(kvp.Value, "name")
                Dim name As String = nameElem.ToString()
                ' One bus per line. The line id is kept in Notes, and the bus GUID is mapped from
                ' that id just below.
                Dim b As New Bus(_mg, name) With {.Notes = $"ReNCAT Line ID={kvp.Key}"}

                ' The first bus of the subgrid becomes the attachment point for its purchased
                ' generators.
                If pBus Is Nothing Then
                    pBus = b
                End If
                _mg.Busses.Add(b)
                _lineIdMap.Add(kvp.Key, b.GUID)
            Next

            'Add all the facilities
            Dim pFacs As List(Of String) = ReadFacilities(psgx, errLog)
            Dim pFacElems As Dictionary(Of String, JsonElement) = ResolveFacilities(pFacs, errLog)
            For Each kvp In pFacElems
                Dim conLineElem As JsonElement = GetProperty(kvp.Value, "line")
                Dim conLine As String = conLineElem.ToString()

                Dim loadElem As JsonElement = GetProperty(kvp.Value, "load_kW")
                ' GetDouble throws if load_kW is not a JSON number.
                Dim load As Double = loadElem.GetDouble()

                Dim nameElem As JsonElement = GetProperty(kvp.Value, "name")
                Dim name As String = nameElem.ToString()

                Dim facElem = _allFacilities.Item(kvp.Key)
                ' The facility's line must already be mapped, by this subgrid or an earlier one;
                ' otherwise Item throws and the import stops.
                Dim containingBus = _mg.Busses.Item(_lineIdMap.Item(conLine))

                Dim lSection As New LoadSection(containingBus, name) With {.Notes = $"ReNCAT Facility ID={kvp.Key}"}

                ' The load section covers a one-year period sampled once a year, which matches the
                ' single load value stored below.
                With lSection
                    .Period = 1
                    .Interval = 1
                    .PeriodUnits = Common.Time.TimeAccumulation.Units.Years
                    .IntervalUnits = Common.Time.TimeAccumulation.Units.Years
                End With

                containingBus.LoadSections.Add(lSection)
                ' The new data set uses the driver's load tier at index 1, and only the first slot
                ' of its list receives the facility's load_kW.
                Dim loadData = New LoadDataWithTier("Total Load", lSection, 0) With {
                    .LoadTier = Driver.INSTANCE.LoadTiers(1)
                }
                lSection.LoadDataSets.Add(loadData)
                loadData.LoadDataList()(0) = load

                'Add a line between the bus and the LoadSection
                Dim nLine As New Line(_mg) With {
                    .FirstNode = containingBus,
                    .SecondNode = lSection,
                    .Length = 100,
                    .BaselineSpecification = _lineSpec
                }
                ' The shared spec serves both as the baseline and as the only entry in the list.
                ' The default name is reset after both nodes are set.
                nLine.Specifications.Add(_lineSpec)
                nLine.ResetToDefaultName(Nothing)
                _mg.Lines.Add(nLine)
            Next

            Dim purchGens As List(Of JsonElement) = ReadPurchasedGenerators(psgx, errLog)

            ' A subgrid without lines still gets a bus, "Bus 1", so its purchased generators have
            ' something to attach to. This bus is not in _lineIdMap, so switches and power sources
            ' never reach it.
            If pBus Is Nothing Then
                pBus = New Bus(_mg, "Bus 1")
                _mg.Busses.Add(pBus)
            End If

            'Add the purchased generators and find the tap line (Line now)
            For Each pGenIter In purchGens
                'Get the purchased gen info
                Dim pGenID As JsonElement = GetProperty(pGenIter, "id")
                Dim pGen As String = pGenID.ToString()

                ' quantity
                Dim quantityCount As JsonElement = GetProperty(pGenIter, "quantity")
                ' The quantity gives the number of separate generators made from this purchase
                ' option.
                Dim pGenQty As Integer = Integer.Parse(quantityCount.ToString())

                'name
                Dim pGenNm As JsonElement = GetProperty(pGenIter, "name")
                Dim defaultName As String = pGenNm.ToString()

                'Look up generator spec
                Dim genSpecElem As JsonElement = pgoElems.Item(pGen)
                Dim pCap As JsonElement = GetProperty(genSpecElem, "capacity_kW")
                ' Capacity and cost are parsed from the raw element text with the invariant
                ' culture, so "12.5" reads the same under any locale.
                Dim cap As Double = Double.Parse(pCap.ToString(), System.Globalization.CultureInfo.InvariantCulture)
                Dim pCost As JsonElement = GetProperty(genSpecElem, "cost")
                Dim cost As Double = Double.Parse(pCost.ToString(), System.Globalization.CultureInfo.InvariantCulture)
                For i = 1 To pGenQty
                    'Create the Generator
                    'create the purchased generator
                    Dim genBaseName As String = MakeGenName(defaultName, i, pGenQty)
                    ' The base name, which carries an "(i of n)" suffix when the quantity exceeds
                    ' 1, goes through GenerateTempName against the bus's diesel generators.
                    Dim gen = Identified.UtilFuncs.GenerateTempName(genBaseName, 1, pBus.DieselGenerators, True, False)

                    ' The key repeats the prompt's "Tag/Message" form, for example "Subgrid 2/Gen
                    ' A (1 of 2)". A missing key falls back to "Natural Gas".
                    Dim genType As String = $"{psgName}/{genBaseName}"
                    Dim sGenType As String = Nothing
                    If Not genTypes.TryGetValue(genType, sGenType) Then
                        sGenType = "Natural Gas"
                    End If

                    ' Passing True marks the generator as purchased, so its spec is listed but not
                    ' set as the baseline. Notes record the source id and the unit's index.
                    Dim g = MakeGenerator(sGenType, pBus, gen, cap, cost, True, $"ReNCAT Power Source ID={pGen} ({i} of {pGenQty})")

                    'Add the line between the bus
                    Dim nLine As New Line(_mg) With {
                        .FirstNode = pBus,
                        .SecondNode = g,
                        .Length = 100,
                        .BaselineSpecification = _lineSpec
                    }

                    'Set the line spec
                    nLine.Specifications.Add(_lineSpec)

                    'Set the line name
                    nLine.ResetToDefaultName(Nothing)
                    _mg.Lines.Add(nLine)
                Next
            Next
        Next

        'Now handle the switches
        For Each kvp In switches
            'Skip open switches
            If switchStates.Item(kvp.Key) = SwitchStateEnum.Open Then Continue For
            ' Open switches were skipped just above. A closed switch becomes a line joining the
            ' busses of its two line ids.
            Dim conLine1 As JsonElement = GetProperty(kvp.Value, "line1")
            Dim l1 As String = conLine1.ToString()
            Dim conLine2 As JsonElement = GetProperty(kvp.Value, "line2")
            Dim l2 As String = conLine2.ToString()

            ' CType(Nothing, Guid) is Guid.Empty, and TryGetValue leaves Guid.Empty on a miss, so
            ' an empty GUID here means "line not mapped to a bus".
            Dim b1Guid As Guid = CType(Nothing, Guid)

            Dim b2Guid As Guid = CType(Nothing, Guid)
            _lineIdMap.TryGetValue(l1, b1Guid)
            _lineIdMap.TryGetValue(l2, b2Guid)

            'Can't skip first bus for path if it doesn't exist yet
            If b1Guid = Nothing AndAlso b2Guid = Nothing Then
                'Skip the line as there are no busses yet...we need to create both
                Continue For
            End If

            'Create the Line
            Dim nameElem As JsonElement = GetProperty(kvp.Value, "name")
            Dim name As String = nameElem.ToString()
            ' The line is added when at least one end is mapped, and an unmapped end is simply
            ' left unset.
            Dim n As New Line(_mg, name) With {.Notes = $"ReNCAT Switch ID={kvp.Key}", .Length = 100, .BaselineSpecification = _lineSpec}
            n.Specifications.Add(_lineSpec)

            _mg.Lines.Add(n)

            If b1Guid <> Nothing Then
                n.FirstNode = _mg.Busses.Item(b1Guid)
            End If
            If b2Guid <> Nothing Then
                n.SecondNode = _mg.Busses.Item(b2Guid)
            End If
        Next

        'parse the power sources to:
        'create their own busses,
        'create their own generators of the appropriate name,
        For Each kvp In _allPowSources
            ' Existing power sources are built only on lines mapped in this import, and any other
            ' source is skipped without a log entry.
            Dim lineElem As JsonElement = GetProperty(kvp.Value, "line")
            Dim line As String = lineElem.ToString()
            Dim lGuid As Guid = CType(Nothing, Guid)
            If (Not _lineIdMap.TryGetValue(line, lGuid)) Then
                'line isn't in map, skip
                Continue For
            End If
            Dim bus As Bus = Nothing
            ' The GUID came from _lineIdMap, and this second check also skips the source if that
            ' bus is no longer in the microgrid.
            If (Not _mg.Busses.TryGetItem(lGuid, bus)) Then
                'Bus doesn't exist, skip
                Continue For
            End If

            'Add the generator
            Dim genName As JsonElement = GetProperty(kvp.Value, "name")
            Dim genNameStr As String = genName.ToString()
            Dim genCapJson As JsonElement = GetProperty(kvp.Value, "capacity_kW")
            Dim genCap As Double = Double.Parse(genCapJson.ToString(), System.Globalization.CultureInfo.InvariantCulture)

            'Get the subgrid index for purchasing options
            Dim psgInd = FindSubgrid(psg, line)

            ' The subgrid comes from the configuration array, so the key matches the unsuffixed
            ' name the prompt listed for this source.
            Dim genType As String = $"Subgrid {psgInd}/{genNameStr}"
            Dim sGenType As String = Nothing
            If Not genTypes.TryGetValue(genType, sGenType) Then
                sGenType = "Natural Gas"
            End If

            ' False makes the new spec the baseline, and the cost is 0 because the source already
            ' exists.
            Dim g As IMicrogridNode = MakeGenerator(sGenType, [bus], genNameStr, genCap, 0, False, $"ReNCAT Power Source ID={kvp.Key}")

            'Add the line between the bus
            Dim nLine As New Line(_mg) With {
                    .FirstNode = bus,
                    .SecondNode = g,
                    .Length = 100,
                    .BaselineSpecification = _lineSpec
                }

            'Set the line spec
            nLine.Specifications.Add(_lineSpec)

            'Set the line name
            nLine.ResetToDefaultName(Nothing)
            _mg.Lines.Add(nLine)
        Next
    End Sub

    ''' <summary>
    ''' Chooses the generator class from the exact type text. The static type of dg selects the
    ''' matching MakeGenSpec and MakeDayTank overloads. Diesel and Propane also get a day tank
    ''' registered with the microgrid. Any other text returns Nothing and adds nothing to the bus.
    ''' </summary>
    Private Function MakeGenerator(genType As String, forBus As Bus, genName As String,
                                   genCap As Double, genCost As Double, isPurchGen As Boolean,
                                   notes As String) As IMicrogridNode
        Select Case genType
            Case "Diesel"
                Dim dg As New DieselGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)
                ' The tank must be made after the spec, since MakeDayTankSpec sizes the tank from
                ' the generator's first spec.
                Dim dt = MakeDayTank(dg)
                _mg.DieselTanks.Add(dt)
                dg.Tanks.Add(dt)

                forBus.DieselGenerators.Add(dg)
                Return dg
            Case "Natural Gas"
                Dim dg As New NaturalGasGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)

                forBus.NaturalGasGenerators.Add(dg)
                Return dg
            Case "Propane"
                Dim dg As New PropaneGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)
                Dim dt = MakeDayTank(dg)
                _mg.PropaneTanks.Add(dt)
                dg.Tanks.Add(dt)

                forBus.PropaneGenerators.Add(dg)
                Return dg
            Case "Hydro"
                Dim dg As New HydroGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)

                forBus.HydroGenerators.Add(dg)
                Return dg
            Case "Solar"
                Dim dg As New SolarGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)

                forBus.SolarGenerators.Add(dg)
                Return dg
            Case "Wind"
                Dim dg As New WindGenerator(forBus, genName) With {.Notes = notes}

                'Set the generator specs
                Dim gs = MakeGenSpec(dg, genCap, genCost, isPurchGen)

                forBus.WindGenerators.Add(dg)
                Return dg
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Each MakeGenSpec overload follows the same shape. It makes a spec with the given capacity
    ''' and cost, named from the generator's StringID through GenerateTempName against the driver's
    ''' list for that type. It adds the spec to the generator's list and makes it the baseline only
    ''' for generators that were not purchased.
    ''' </summary>
    Private Function MakeGenSpec(forGen As HydroGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As HydroGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.HydroGeneratorSpecifications, False, False)
        Dim newSpec As New HydroGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Same as the other overloads, for wind generators.
    ''' </summary>
    Private Function MakeGenSpec(forGen As WindGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As WindGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.WindGeneratorSpecifications, False, False)
        Dim newSpec As New WindGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Same as the other overloads, for solar generators.
    ''' </summary>
    Private Function MakeGenSpec(forGen As SolarGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As SolarGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.SolarGeneratorSpecifications, False, False)
        Dim newSpec As New SolarGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Same as the other overloads, for natural gas generators.
    ''' </summary>
    Private Function MakeGenSpec(forGen As NaturalGasGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As NaturalGasGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.NaturalGasGeneratorSpecifications, False, False)
        Dim newSpec As New NaturalGasGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Same as the other overloads, for diesel generators.
    ''' </summary>
    Private Function MakeGenSpec(forGen As DieselGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As DieselGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.DieselGeneratorSpecifications, False, False)
        Dim newSpec As New DieselGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Same as the other overloads, for propane generators.
    ''' </summary>
    Private Function MakeGenSpec(forGen As PropaneGenerator, cap As Double, cost As Double, isPurchGen As Boolean) As PropaneGeneratorSpec
        Dim defSpecName = $"Spec for ReNCAT {forGen.StringID}"
        Dim specName As String = Identified.UtilFuncs.GenerateTempName(defSpecName, 1, Driver.INSTANCE.PropaneGeneratorSpecifications, False, False)
        Dim newSpec As New PropaneGeneratorSpec(specName) With {.Capacity = cap, .Cost = cost}
        If Not isPurchGen Then
            forGen.BaselineSpecification = newSpec
        End If
        forGen.Specifications.Add(newSpec)

        Return newSpec
    End Function

    ''' <summary>
    ''' Makes a tank named after the generator, with a sized spec set as both its baseline and its
    ''' only specification.
    ''' </summary>
    Private Function MakeDayTank(forGen As DieselGenerator) As DieselTank
        Dim dt As New DieselTank(_mg, $"Day Tank for {forGen.StringID}")
        Dim dts As DieselTankSpec = MakeDayTankSpec(forGen)
        dt.BaselineSpecification = dts
        dt.Specifications.Add(dts)
        Return dt
    End Function

    ''' <summary>
    ''' Propane version of the diesel day tank.
    ''' </summary>
    Private Function MakeDayTank(forGen As PropaneGenerator) As PropaneTank
        Dim dt As New PropaneTank(_mg, $"Day Tank for {forGen.StringID}")
        Dim dts As PropaneTankSpec = MakeDayTankSpec(forGen)
        dt.BaselineSpecification = dts
        dt.Specifications.Add(dts)
        Return dt
    End Function

    ''' <summary>
    ''' Returns Nothing when the generator has no spec yet, and MakeDayTank then assigns that
    ''' Nothing as the tank's baseline.
    ''' </summary>
    Private Function MakeDayTankSpec(forGen As DieselGenerator) As DieselTankSpec
        Dim genSpec As GeneratorSpec = forGen.GeneratorSpecifications.FirstOrDefault
        If genSpec Is Nothing Then
            'Exciting because they didn't add this properly?  Warn
            Return Nothing
        End If

        'compute a default capacity
        Dim cap = Math.Round(DieselGeneratorSpec.GetDefaultFuelUseValue(genSpec.Capacity, 0.8) * (genSpec.Capacity * 0.8) * 24, 0)
        Dim specName As String = Identified.UtilFuncs.GenerateTempName($"Day Tank for ReNCAT {forGen.StringID}", 1, Driver.INSTANCE.DieselTankSpecifications, False, False)
        Return New DieselTankSpec(specName) With {.Capacity = cap}
    End Function

    Private Function MakeDayTankSpec(forGen As PropaneGenerator) As PropaneTankSpec
        Dim genSpec As GeneratorSpec = forGen.GeneratorSpecifications.FirstOrDefault
        If genSpec Is Nothing Then
            'Exciting because they didn't add this properly?  Warn
            Return Nothing
        End If

        'compute a default capacity
        Dim cap = Math.Round(PropaneGeneratorSpec.GetDefaultFuelUseValue(genSpec.Capacity, 0.8) * (genSpec.Capacity * 0.8) * 24, 0)
        Dim specName As String = Identified.UtilFuncs.GenerateTempName($"Day Tank for ReNCAT {forGen.StringID}", 1, Driver.INSTANCE.PropaneTankSpecifications, False, False)
        Return New PropaneTankSpec(specName) With {.Capacity = cap}
    End Function

    ''' <summary>
    ''' A quantity of 1 or less keeps the plain name; index 2 of quantity 3 gives "name (2 of 3)".
    ''' This must stay in step with the format in MakeGeneratorNameLog.
    ''' </summary>
    Private Shared Function MakeGenName(name As String, index As Integer, qty As Integer) As String
        Return If(qty <= 1, name, $"{name} ({index} of {qty})")
    End Function

    ''' <summary>
    ''' Collects each subgrid's purchased generators, shows them together with the existing power
    ''' sources, and expects back a Dictionary(Of String, String) keyed "Tag/Message". With no
    ''' answer it maps every listed entry to "Natural Gas". Two listed entries with the same tag and
    ''' name make that fallback's Add throw.
    ''' </summary>
    Private Function GetGenTypesFromUser(psElem As JsonElement, errLog As Log) As System.Collections.Generic.Dictionary(Of String, String)
        ' Each subgrid element keys its own list of purchased generators, which
        ' MakeGeneratorNameLog walks in order.
        Dim purchGenOpts As New Dictionary(Of JsonElement, List(Of JsonElement))(psElem.GetArrayLength())
        For Each pSGE In psElem.EnumerateArray()
            purchGenOpts.Add(pSGE, ReadPurchasedGenerators(pSGE, errLog))
        Next

        Dim msgArgs As New ImporterExporterInputArgs(MakeGeneratorNameLog(purchGenOpts), GUI.Util.GraphicalMessageManager.Style.OK, GEN_TYPE_MSG, errLog)
        RaiseNeedUserInput(msgArgs)

        Dim answer = msgArgs.Answer
        If answer Is Nothing Then
            errLog.AddEntry(LogCategories.Error, "No generator type selections were made.  Using the default of natural gas for all generators.")
            Dim rv As New System.Collections.Generic.Dictionary(Of String, String)(msgArgs.Messages.Count)

            For Each logEnt In msgArgs.Messages
                rv.Add($"{logEnt.Tag}/{logEnt.Message}", "Natural Gas")
            Next

            answer = rv
        End If

        Return TryCast(answer, System.Collections.Generic.Dictionary(Of String, String))
    End Function

    ''' <summary>
    ''' Runs only when services were found and the user answers Yes. Each service key becomes a
    ''' Mission and a MissionFunction of the same name, both added to the site. Only the
    ''' parent-child link is recorded in the undo pack.
    ''' </summary>
    Private Sub ParseServices(errLog As Log, undos As IUndoPack)
        If _allServices.Count = 0 Then Return
        Dim msgArgs As New ImporterExporterInputArgs(New Log, GUI.Util.GraphicalMessageManager.Style.YES_NO, READ_MISSION_MSG, errLog)
        RaiseNeedUserInput(msgArgs)

        Dim answer = msgArgs.Response
        If Not answer = GUI.Util.GraphicalMessageManager.OperationResult.Yes Then
            Return
        End If

        ' ReNCAT services are read in as missions as a best reasonable translation,
        ' then they will be manually transformed into the appropriate service later.
        Dim s As Site = Driver.INSTANCE.Site

        For Each serviceEntry In _allServices
            Dim m As New Mission(s, serviceEntry.Key)
            Dim f As New MissionFunction(s, serviceEntry.Key)
            s.Missions.Add(m)
            s.MissionFunctions.Add(f)
            m.MissionFunctions.AddChild(f, undos)
        Next
    End Sub


    ''' <summary>
    ''' The three Resolve wrappers select entries from the matching cache by id.
    ''' </summary>
    Private Function ResolveSwitches(switches As IEnumerable(Of String), errLog As Log) As Dictionary(Of String, JsonElement)
        Return ResolveAllItems(switches, _allSwitches)
    End Function

    Private Function ResolveLines(lines As IEnumerable(Of String), errLog As Log) As Dictionary(Of String, JsonElement)
        Return ResolveAllItems(lines, _allLines)
    End Function

    Private Function ResolveFacilities(lines As IEnumerable(Of String), errLog As Log) As Dictionary(Of String, JsonElement)
        Return ResolveAllItems(lines, _allFacilities)
    End Function


    ''' <summary>
    ''' Returns the requested ids with their cached elements. An unknown id throws
    ''' KeyNotFoundException and a repeated id throws ArgumentException, and both surface as the
    ''' import-level warning.
    ''' </summary>
    Private Function ResolveAllItems(items As IEnumerable(Of String), allItems As Dictionary(Of String, JsonElement)) As Dictionary(Of String, JsonElement)
        Dim sw As New Dictionary(Of String, JsonElement)(items.Count())

        For Each lk In items
            sw.Add(lk, allItems(lk))
        Next

        Return sw
    End Function

    ''' <summary>
    ''' Maps each switch id in the configuration to its parsed state; an unknown state text or a
    ''' repeated id throws.
    ''' </summary>
    Private Function ReadSwitchStates(fromSE As JsonElement, errLog As Log) As Dictionary(Of String, SwitchStateEnum)
        Dim sws = GetProperty(fromSE, "switches")
        Dim swStates As New Dictionary(Of String, SwitchStateEnum)(24)

        For Each sw In sws.EnumerateArray
            Dim swstate As String = GetProperty(sw, "state").GetString()
            Dim swStateEnumValue = CType([Enum].Parse(GetType(SwitchStateEnum), swstate), SwitchStateEnum)
            swStates.Add(GetProperty(sw, "id").ToString(), swStateEnumValue)
        Next

        Return swStates
    End Function

    ''' <summary>
    ''' These wrappers each read one array under "infrastructure".
    ''' </summary>
    Private Function ReadAllLines(errLog As Log) As Dictionary(Of String, JsonElement)
        Return ReadAllInfItems("lines", errLog)
    End Function

    Private Function ReadAllSwitches(errLog As Log) As Dictionary(Of String, JsonElement)
        Return ReadAllInfItems("switches", errLog)
    End Function

    Private Function ReadAllPowerSources(errLog As Log) As Dictionary(Of String, JsonElement)
        Return ReadAllInfItems("powerSources", errLog)
    End Function


    Private Function ReadAllFacilities(errLog As Log) As Dictionary(Of String, JsonElement)
        Return ReadAllInfItems("facilities", errLog)
    End Function

    ''' <summary>
    ''' Keys each property of serviceModel/serviceLevels by its name. On any exception it logs a
    ''' warning and returns an empty dictionary, so ParseServices then does nothing.
    ''' </summary>
    Private Function ReadAllServices(errLog As Log) As Dictionary(Of String, JsonElement)
        Dim lines = New Dictionary(Of String, JsonElement)(48)

        Try
            Dim sm = GetProperty(GetProperty(_jDoc.RootElement, "serviceModel"), "serviceLevels")

            For Each lineData In sm.EnumerateObject
                lines.Add(lineData.Name, lineData.Value)
            Next
        Catch ex As Exception
            ' A missing service model is logged and an empty dictionary is returned.
            errLog.AddEntry(LogCategories.Warning, $"Unable to find ""/serviceModel/serviceLevels"" in the provided JSON file {_filePath}")
            Return New Dictionary(Of String, JsonElement)
        End Try

        Return lines
    End Function

    ''' <summary>
    ''' Reads the array at infrastructure/itemTag, or at infrastructure/itemTag/subTag when subTag
    ''' is given, and keys each entry by its "id". Any failure logs a warning and yields an empty
    ''' dictionary instead of a partial one.
    ''' </summary>
    Private Function ReadAllInfItems(itemTag As String, errLog As Log, Optional subTag As String = Nothing) As Dictionary(Of String, JsonElement)
        Dim lines = New Dictionary(Of String, JsonElement)(48)

        Try
            Dim lm = GetProperty(GetProperty(_jDoc.RootElement, "infrastructure"), itemTag)
            Dim sm = If(subTag Is Nothing, lm, GetProperty(lm, subTag))

            For Each lineData In sm.EnumerateArray()
                ' GetString requires the id to be a JSON string, so a numeric id throws and the
                ' whole section comes back empty.
                lines.Add(GetProperty(lineData, "id").GetString(), lineData)
            Next
        Catch ex As Exception
            errLog.AddEntry(LogCategories.Warning, $"Unable to find ""/infrastructures/{itemTag}"" in the provided JSON file {_filePath}")
            ' A missing section is logged and an empty dictionary is returned.
            Return New Dictionary(Of String, JsonElement)
        End Try

        Return lines
    End Function

    ''' <summary>
    ''' Returns the subgrid's powerLines as strings, in file order; a non-string entry throws.
    ''' </summary>
    Private Function ReadLines(fromPSG As JsonElement, errLog As Log) As List(Of String)
        Dim jlns = GetProperty(fromPSG, "powerLines")
        Dim lines As New List(Of String)(jlns.GetArrayLength)

        For Each jln In jlns.EnumerateArray()
            lines.Add(jln.GetString())
        Next

        Return lines
    End Function

    ''' <summary>
    ''' Only facilities listed under facilities/powered are returned and built into load sections.
    ''' </summary>
    Private Function ReadFacilities(fromPSG As JsonElement, errLog As Log) As List(Of String)
        Dim jfacs = GetProperty(GetProperty(fromPSG, "facilities"), "powered")
        Dim facilities As New List(Of String)(jfacs.GetArrayLength)

        For Each jfac In jfacs.EnumerateArray()
            facilities.Add(jfac.GetString())
        Next

        Return facilities
    End Function

    ''' <summary>
    ''' The purchasedGenerators property is optional, so its absence gives an empty list without a
    ''' log entry.
    ''' </summary>
    Private Function ReadPurchasedGenerators(fromPSG As JsonElement, errLog As Log) As List(Of JsonElement)
        Dim result = UtilFuncs.TryGetJSONProperty(fromPSG, "purchasedGenerators", False)

        If Not result.Item1 Then
            'No purchased generators, return an empty list
            Return New List(Of JsonElement)
        End If

        Dim jGens = result.Item2
        Dim gens As New List(Of JsonElement)(jGens.GetArrayLength)

        For Each jgen In jGens.EnumerateArray()
            gens.Add(jgen)
        Next

        Return gens
    End Function

End Class
