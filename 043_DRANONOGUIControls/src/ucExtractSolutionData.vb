' Shows solution results in two C1FlexGrid grids. The data grid builds a tree for each solution,
' holding the configuration number, structure nodes, roadmaps and response values across the
' selected time periods. The show grid is a checklist of the response functions, transformed
' responses and annotations that can be displayed. Everything displayed is recorded in the single
' set _shownDat, which holds category sentinels, response function objects, transformed-response
' names and AnnotationTag entries. Property setters, checklist edits and view manager events
' change that set or set NeedIdleRefresh and _needShowReload; OnApplicationIdle rebuilds the
' checklist and RefreshContents reloads the data grid. The checklist must fill the set before the
' first data load, because every row loader returns early for items missing from it.
Imports C1.Win.C1FlexGrid
Imports Common.Collections
Imports Common.Databinding
Imports Common.Events
Imports C1Common.FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Partial Public Class ucExtractSolutionData
#Region " Definitions & Fields "
    ''' <summary>
    ''' Picks which of the view manager's solution collections ReloadDataGrid walks; ALL is the
    ''' first member, so a control built with the parameterless constructor starts in ALL mode.
    ''' </summary>
    Public Enum ViewTypeEnum
        ''' <summary>
        ''' Signifies that all solutions of the view manager are shown.
        ''' </summary>
        ''' <remarks></remarks>
        ALL
        ''' <summary>
        ''' Signifies that only the solutions that pass the view manager's visibility filters are shown.
        ''' </summary>
        ''' <remarks></remarks>
        VISIBLE_ONLY
        ''' <summary>
        ''' Signifies that only the solutions that pass the view manager's selection filters are shown.
        ''' </summary>
        ''' <remarks></remarks>
        SELECTED_ONLY
        ''' <summary>
        ''' Signifies that only the view manager's current solution is shown.
        ''' </summary>
        ''' <remarks></remarks>
        CURRENT_ONLY
    End Enum

    ''' <summary>
    ''' Wraps an entity so that its annotation row can be stored in _shownDat. Equals compares the
    ''' wrapped entities with GUIDEquals and GetHashCode defers to the entity, so LoadSolutionData
    ''' can build a fresh tag for each lookup instead of keeping the instance LoadShowGridRows
    ''' stored.
    ''' </summary>
    Private Class AnnotationTag
        Public Sub New(ByVal ent As Common.Entities.IEntity)
            _ent = ent
        End Sub
        Private _ent As Common.Entities.IEntity

        Public Overrides Function GetHashCode() As Integer
            Return _ent.GetHashCode
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim anTag As AnnotationTag = TryCast(obj, AnnotationTag)
            ' Any object that is not a tag, including Nothing, is unequal, which keeps tags apart
            ' from the sentinels, strings and response functions that share _shownDat.
            If anTag Is Nothing Then Return False
            Return _ent.GUIDEquals(anTag._ent)
        End Function
    End Class

    ''' <summary>
    ''' Seven distinct objects used only by reference as keys in _shownDat. Each marks one optional
    ''' category: configuration rows, improvement-type column, single-value column, cumulative rows,
    ''' per-period rows, roadmap rows and structure rows. No string or response function in the same
    ''' set can equal them.
    ''' </summary>
    Private Shared ReadOnly CONFIG_NUM As New Object, IMP_TYPE As New Object, SING_VAL As New Object, _
        CUMULATIVE As New Object, PERIOD As New Object, ROADMAPS As New Object, STRUCTURES As New Object
    ''' <summary>
    ''' Set directly by the second constructor and otherwise only through ViewType, whose setter
    ''' also flags a reload and syncs the radio buttons.
    ''' </summary>
    Dim _viewType As ViewTypeEnum
    ''' <summary>
    ''' Holds every item currently chosen for display: the category sentinels, ResponseFunction
    ''' objects, transformed-response name strings and AnnotationTag instances. Membership alone
    ''' decides whether a column, row group or response row appears.
    ''' </summary>
    Private ReadOnly _shownDat As HashSet(Of Object) = New HashSet(Of Object)(20)
    ''' <summary>
    ''' An array containing cell styles for the normal and alternate rows.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _styles(1) As CellStyle
#End Region

#Region " View Properties "
    ''' <summary>
    ''' Setting False always selects ALL, whatever mode is active; for example, setting
    ''' ShowVisibleOnly = False while in CURRENT_ONLY switches the view to ALL.
    ''' </summary>
    Public Property ShowVisibleOnly() As Boolean
        Get
            Return (_viewType = ViewTypeEnum.VISIBLE_ONLY)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ViewType = ViewTypeEnum.VISIBLE_ONLY
            Else
                ViewType = ViewTypeEnum.ALL
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ShowVisibleOnly: True selects SELECTED_ONLY and False falls back to ALL from
    ''' any mode.
    ''' </summary>
    Public Property ShowSelectedOnly() As Boolean
        Get
            Return (_viewType = ViewTypeEnum.SELECTED_ONLY)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ViewType = ViewTypeEnum.SELECTED_ONLY
            Else
                ViewType = ViewTypeEnum.ALL
            End If
        End Set
    End Property

    ''' <summary>
    ''' True selects CURRENT_ONLY and False falls back to ALL from any mode.
    ''' </summary>
    Public Property ShowCurrentOnly() As Boolean
        Get
            Return (_viewType = ViewTypeEnum.CURRENT_ONLY)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ViewType = ViewTypeEnum.CURRENT_ONLY
            Else
                ViewType = ViewTypeEnum.ALL
            End If
        End Set
    End Property

    Public Property ViewType() As ViewTypeEnum
        Get
            Return _viewType
        End Get
        Set(ByVal value As ViewTypeEnum)
            ' Returning on an unchanged value avoids flagging a reload when a radio handler
            ' reports the mode already in force.
            If value = _viewType Then Return
            _viewType = value
            NeedIdleRefresh = True
            ManageViewTypeRadios()
        End Set
    End Property

    Public Property ShowConfigurationNumber() As Boolean
        Get
            Return _shownDat.Contains(CONFIG_NUM)
        End Get
        Set(ByVal value As Boolean)
            ' Comparing with the getter first means the checkbox handler, which calls this setter,
            ' neither re-adds the sentinel nor flags a reload for a state already in force.
            If value = ShowConfigurationNumber Then Return
            If value Then
                _shownDat.Add(CONFIG_NUM)
            Else
                _shownDat.Remove(CONFIG_NUM)
            End If

            ' The configuration number is written into its own level-0 node row, so the rows must
            ' be rebuilt rather than a column hidden.
            ManageShowConfigNumCheck()
            NeedIdleRefresh = True
        End Set
    End Property

    Public Property ShowImprovementType() As Boolean
        Get
            Return _shownDat.Contains(IMP_TYPE)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowImprovementType Then Return
            If value Then
                _shownDat.Add(IMP_TYPE)
            Else
                _shownDat.Remove(IMP_TYPE)
            End If

            ' The improvement type is written into every response row whatever this flag says, so
            ' toggling only changes column visibility and flags no reload.
            ManageShowImpTypeCheck()
            gridData.Cols("ImprovementType").Visible = value
        End Set
    End Property

    Public Property ShowSingleValueResponse() As Boolean
        Get
            Return _shownDat.Contains(SING_VAL)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowSingleValueResponse Then Return
            If value Then
                _shownDat.Add(SING_VAL)
            Else
                _shownDat.Remove(SING_VAL)
            End If

            ' Single values are likewise always written when present, so only the column is shown
            ' or hidden here.
            ManageShowSingValRespCheck()
            gridData.Cols("SingleValueResponse").Visible = value
        End Set
    End Property

    Public Property ShowCumulativeResponse() As Boolean
        Get
            Return _shownDat.Contains(CUMULATIVE)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowCumulativeResponse Then Return
            If value Then
                _shownDat.Add(CUMULATIVE)
            Else
                _shownDat.Remove(CUMULATIVE)
            End If

            ' Cumulative values take extra rows under each response and need the time columns, so
            ' a full reload is flagged.
            ManageShowCumulativeRespCheck()
            NeedIdleRefresh = True
        End Set
    End Property

    Public Property ShowPerPeriodResponse() As Boolean
        Get
            Return _shownDat.Contains(PERIOD)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowPerPeriodResponse Then Return
            If value Then
                _shownDat.Add(PERIOD)
            Else
                _shownDat.Remove(PERIOD)
            End If

            ' Per-period values also add a row beneath each response, so a reload is flagged.
            ManageShowPeriodRespCheck()
            NeedIdleRefresh = True
        End Set
    End Property

    Public Property ShowRoadmaps() As Boolean
        Get
            Return _shownDat.Contains(ROADMAPS)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowRoadmaps Then Return
            If value Then
                _shownDat.Add(ROADMAPS)
            Else
                _shownDat.Remove(ROADMAPS)
            End If

            ' Roadmaps add one row per technology option, so the rows must be rebuilt.
            ManageShowRoadmapsCheck()
            NeedIdleRefresh = True
        End Set
    End Property

    Public Property ShowStructures() As Boolean
        Get
            Return _shownDat.Contains(STRUCTURES)
        End Get
        Set(ByVal value As Boolean)
            If value = ShowStructures Then Return
            If value Then
                _shownDat.Add(STRUCTURES)
            Else
                _shownDat.Remove(STRUCTURES)
            End If

            ' Structures need both steps: the Structure column is toggled now, and the structure
            ' node rows are added or dropped at the next reload.
            ManageShowStructuresCheck()
            gridData.Cols("Structure").Visible = value
            NeedIdleRefresh = True
        End Set
    End Property

#End Region ' View Properties

#Region " Constructors "
    ''' <summary>
    ''' Constructor for the designer; no view manager is passed, so no time columns are built here
    ''' and _viewType stays ALL.
    ''' </summary>
    Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Sets the mode directly instead of through ViewType, so no reload is flagged and the radios
    ''' are synced only later in OnLoad. RebuildDataGridColumns then adds one heading per time step
    ''' of the manager's system of systems.
    ''' </summary>
    Sub New(ByVal viewMgr As ResultViewManager, ByVal viewType As ViewTypeEnum)
        MyBase.New(viewMgr)

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _viewType = viewType
        RebuildDataGridColumns()
    End Sub

#End Region ' Constructors

#Region " Protected Overrides "
    ''' <summary>
    ''' Rebuilds only the data grid; the checklist grid is rebuilt separately in OnApplicationIdle
    ''' when _needShowReload is set.
    ''' </summary>
    Public Overrides Sub RefreshContents()
        ' Re-load the data grid
        ReloadDataGrid()
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Returning in the designer keeps handler wiring, data maps and view-manager reads out of
        ' design-time rendering.
        If Me.DesignMode Then Return

        ' Add my event handlers
        AddHandler gridData.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices

        ' Maps the stored ImprovementType values to their enum names for display in that column.
        gridData.Cols("ImprovementType").DataMap = GetEnumDataMap(Of ImprovementType)("Name")

        ' Captures the two styles that ReloadDataGrid alternates between for successive solutions.
        _styles(0) = gridData.Styles("Normal")
        _styles(1) = gridData.Styles("Alternate")

        ' I want to be able to view all data initially
        _shownDat.Add(CONFIG_NUM)
        _shownDat.Add(IMP_TYPE)
        _shownDat.Add(SING_VAL)
        _shownDat.Add(CUMULATIVE)
        _shownDat.Add(PERIOD)
        _shownDat.Add(ROADMAPS)
        _shownDat.Add(STRUCTURES)

        ' Order matters here. ReloadShowGrid(True) first adds every listed response function,
        ' transformed-response name and annotation tag to _shownDat. Only then can ReloadDataGrid
        ' produce response rows, because each loader skips items that are not in the set.
        ReloadShowGrid(True)

        ReloadDataGrid()

        ' Copies the initial all-shown state into the checkboxes while their handlers are
        ' detached.
        ManageShowConfigNumCheck()
        ManageShowImpTypeCheck()
        ManageShowSingValRespCheck()
        ManageShowCumulativeRespCheck()
        ManageShowPeriodRespCheck()
        ManageShowRoadmapsCheck()
        ManageShowStructuresCheck()

        ' Checks the radio that matches the mode given to the constructor.
        ManageViewTypeRadios()

    End Sub

    Protected Overrides Sub OnApplicationIdle()
        ' The checklist is rebuilt before the base idle processing. The flag is cleared only after
        ' the rebuild returns, so if the rebuild throws, the flag stays set for the next idle
        ' pass.
        If _needShowReload Then
            ReloadShowGrid()
            _needShowReload = False
        End If
        MyBase.OnApplicationIdle()
    End Sub

    Protected Overrides Sub OnViewManagerChanged(ByVal prevMgr As ResultViewManager)
        MyBase.OnViewManagerChanged(prevMgr)

        ' The show items may need to be updated, so set the need show reload flag to true.
        _needShowReload = True
    End Sub
#End Region ' Protected Overrides

#Region " Private Helper Functions "
    ''' <summary>
    ''' Each Manage...Check function copies one display property into its checkbox with the
    ''' CheckedChanged handler detached, so setting Checked does not call back into the property
    ''' setter. Finally reattaches the handler even if the assignment throws. The return value is
    ''' the property's current state.
    ''' </summary>
    Protected Function ManageShowConfigNumCheck() As Boolean
        RemoveHandler ckbShowConfigNum.CheckedChanged, AddressOf ckbShowConfigNum_CheckedChanged
        Try
            ckbShowConfigNum.Checked = ShowConfigurationNumber()
            Return ShowConfigurationNumber()
        Finally
            AddHandler ckbShowConfigNum.CheckedChanged, AddressOf ckbShowConfigNum_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowImpTypeCheck() As Boolean
        RemoveHandler ckbShowImpType.CheckedChanged, AddressOf ckbShowImpType_CheckedChanged
        Try
            ckbShowImpType.Checked = ShowImprovementType()
            Return ShowImprovementType()
        Finally
            AddHandler ckbShowImpType.CheckedChanged, AddressOf ckbShowImpType_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowSingValRespCheck() As Boolean
        RemoveHandler ckbShowSVR.CheckedChanged, AddressOf ckbShowSVR_CheckedChanged
        Try
            ckbShowSVR.Checked = ShowSingleValueResponse()
            Return ShowSingleValueResponse()
        Finally
            AddHandler ckbShowSVR.CheckedChanged, AddressOf ckbShowSVR_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowPeriodRespCheck() As Boolean
        RemoveHandler ckbShowPerPeriod.CheckedChanged, AddressOf ckbShowPerPeriod_CheckedChanged
        Try
            ckbShowPerPeriod.Checked = ShowPerPeriodResponse()
            Return ShowPerPeriodResponse()
        Finally
            AddHandler ckbShowPerPeriod.CheckedChanged, AddressOf ckbShowPerPeriod_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowRoadmapsCheck() As Boolean
        RemoveHandler ckbShowRoadmaps.CheckedChanged, AddressOf ckbShowRoadmaps_CheckedChanged
        Try
            ckbShowRoadmaps.Checked = ShowRoadmaps()
            Return ShowRoadmaps()
        Finally
            AddHandler ckbShowRoadmaps.CheckedChanged, AddressOf ckbShowRoadmaps_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowCumulativeRespCheck() As Boolean
        RemoveHandler ckbShowCumulative.CheckedChanged, AddressOf ckbShowCumulative_CheckedChanged
        Try
            ckbShowCumulative.Checked = ShowCumulativeResponse()
            Return ShowCumulativeResponse()
        Finally
            AddHandler ckbShowCumulative.CheckedChanged, AddressOf ckbShowCumulative_CheckedChanged
        End Try
    End Function

    Protected Function ManageShowStructuresCheck() As Boolean
        RemoveHandler ckbShowStructures.CheckedChanged, AddressOf ckbShowStructures_CheckedChanged
        Try
            ckbShowStructures.Checked = ShowStructures()
            Return ShowStructures()
        Finally
            AddHandler ckbShowStructures.CheckedChanged, AddressOf ckbShowStructures_CheckedChanged
        End Try
    End Function

    ''' <summary>
    ''' Set by view manager events and read in OnApplicationIdle. True means gridResps2Show must be
    ''' rebuilt because the manager, its selected structures or its time periods changed.
    ''' </summary>
    Dim _needShowReload As Boolean = False
#End Region ' Private Helper Functions

#Region " Load Data Grid Functions "
    ''' <summary>
    ''' Rebuilds the data grid from scratch. Hosted annotation boxes are detached, then the grid is
    ''' cut back to its heading and five data columns. Time columns are added for the selected
    ''' periods, and each solution of the chosen collection is loaded. rowIndex is passed by
    ''' reference, so every loader writes below the rows before it.
    ''' </summary>
    Protected Sub ReloadDataGrid()
        gridData.BeginUpdate()
        ' Hosted text boxes are tied to row and column positions, so they are removed before the
        ' rows are reset and reused.
        DetachOldHosts()

        Dim n As Integer = 0
        Try
            gridData.Cols("Configuration").Visible = ShowConfigurationNumber
            gridData.Cols("Response").Visible = True
            gridData.Cols("ImprovementType").Visible = ShowImprovementType
            gridData.Cols("Structure").Visible = ShowStructures
            gridData.Cols("SingleValueResponse").Visible = ShowSingleValueResponse
            ' Leaves only the heading row, so GetRow appends new rows or reuses reserved rows from
            ' there.
            gridData.Rows.Count = 1

            ' Keeps the five data columns after the fixed ones and discards any time columns from
            ' a previous load.
            gridData.Cols.Count = gridData.Cols.Fixed + 5

            ' Time columns are needed only when some row type writes per-period values, and only
            ' when the manager has a system of systems to give the timeframe ranges.
            If ShowCumulativeResponse OrElse ShowPerPeriodResponse OrElse ShowRoadmaps Then
                If myViewMgr IsNot Nothing AndAlso myViewMgr.SystemOfSystems IsNot Nothing Then
                    With myViewMgr.SystemOfSystems
                        ' i starts at the first of the columns about to be added.
                        Dim i As Integer = gridData.Cols.Count
                        Dim selTimes = myViewMgr.SelectedTimePeriods
                        ' Adds one column per selected period, and the loop names them in
                        ' timeframe order, skipping ranges that are not selected. For example,
                        ' with ranges A, B, C and D and only B and D selected, two columns are
                        ' added, named by the short date strings of B's and D's lower bounds.
                        gridData.Cols.Add(selTimes.Count)
                        For Each d In .EnumerateTimeframeRanges
                            If Not selTimes.Contains(d) Then Continue For
                            With (gridData.Cols(i))
                                .Caption = d.Lower.ToShortDateString
                                ' Naming the column after its caption lets LoadResponseFctnData
                                ' address it by d.Lower.ToShortDateString.
                                .Name = .Caption
                            End With
                            i += 1
                        Next
                    End With
                End If
            End If

            If myViewMgr IsNot Nothing Then
                ' The first data row follows the fixed rows; rowIndex is advanced by every loader
                ' and so tracks the next free row across all solutions.
                Dim rowIndex As Integer = gridData.Rows.Fixed
                Dim assignedNodeLevel As Boolean = False
                Dim n2 As Integer = 0
                Dim solTree As IReadOnlyCollection(Of IReadOnlyCollection(Of SOSUpgradeConfiguration)) = Nothing
                With myViewMgr
                    ' Only one of these modes can be True, so the order only decides the fallback:
                    ' ALL when none applies.
                    If ShowVisibleOnly Then
                        solTree = .AllCurrentVisibleViewSolutions.Values
                    ElseIf ShowSelectedOnly Then
                        solTree = .AllCurrentSelectedViewSolutions.Values
                    ElseIf ShowCurrentOnly Then
                        ' If no current solution is available, set the solutions to a
                        ' empty collection.
                        Dim t = New List(Of IReadOnlyCollection(Of SOSUpgradeConfiguration))(1)
                        If .CurrentSolution IsNot Nothing Then
                            Dim r As New List(Of SOSUpgradeConfiguration)(1)
                            r.Add(.CurrentSolution)
                            t.Add(r)
                        End If
                        solTree = t
                    Else
                        solTree = .AllCurrentViewSolutions.Values
                    End If

                    ' n2 toggles between 0 and 1 so that consecutive solutions alternate between
                    ' the two entries of _styles, across set boundaries too.
                    For Each solSet In solTree
                        For Each sol In solSet
                            LoadSolutionData(sol, _styles(n2), rowIndex)

                            n2 = n2 Xor 1

                            ' After the first solution is loaded, reserve rows for the remaining solutions of the set.
                            If Not assignedNodeLevel Then
                                ' Runs only once, after the very first solution: the rows it used
                                ' are multiplied by the remaining members of its set and added.
                                ' For example, with one fixed row, a first solution using 6 rows
                                ' leaves rowIndex at 7, so nRootRows is 6 and a set of 4 adds 18
                                ' rows, 24 data rows in all. GetRow reuses these rows and appends
                                ' past them when more are needed.
                                Dim nRootRows As Integer = rowIndex - gridData.Rows.Fixed
                                gridData.Rows.Count += nRootRows * (solSet.Count - 1)
                                assignedNodeLevel = True
                            End If
                        Next
                    Next

                    ' The count shown is the manager's NumVisibleSolutions in every view mode.
                    n += .NumVisibleSolutions
                End With
            End If
        Finally
            ' Placed in Finally so the count box and EndUpdate always run; n stays 0 when there is
            ' no view manager or loading throws before it is set.
            txtNumSols.Text = n.ToString()
            gridData.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Annotation text boxes hosted in the current data grid, kept so that DetachOldHosts can
    ''' remove them at the start of the next reload.
    ''' </summary>
    Private _currentHosts As List(Of HostedControlManager(Of TextBox)) = New List(Of HostedControlManager(Of TextBox))(24)

    ''' <summary>
    ''' Loads the data for a particular Solution while tagging the rows according to where they belong.
    ''' </summary>
    ''' <param name="sosConfig"></param>
    ''' <param name="cStyle"></param>
    ''' <param name="currRowIndex"></param>
    ''' <remarks></remarks>
    Protected Sub LoadSolutionData(ByVal sosConfig As SOSUpgradeConfiguration, ByVal cStyle As CellStyle, ByRef currRowIndex As Integer)
        ' Rows come out in a fixed order. First the configuration node at level 0, then the
        ' system-of-systems node at level 1 with its roadmaps, responses, transformed responses
        ' and annotation. After that, each echelon and each selected model gets a level-2 node
        ' followed by its own rows. Every row added advances currRowIndex by one.
        Dim configNumber As Integer = sosConfig.EvaluationNumber()
        Dim sosStruct As SystemOfSystems
        Dim sosSelected As Boolean

        ' Enter in the configuration number label and value.
        If ShowConfigurationNumber Then
            Dim top = GetRow(currRowIndex, 0)
            currRowIndex += 1
            top.Style = cStyle

            top.Item("Configuration") = configNumber
        End If

        sosStruct = sosConfig.SystemOfSystems
        ' Selection of the system of systems gates only its own structure row, roadmaps, responses
        ' and annotation; echelons and models are checked separately below, so their rows can
        ' appear even when it is not selected.
        sosSelected = myViewMgr.IsSelected(sosStruct)
        If ShowStructures AndAlso sosSelected Then
            Dim s = GetRow(currRowIndex, 1)
            currRowIndex += 1
            s.Style = cStyle

            s.Item("Structure") = sosStruct
        End If

        ' Active technologies
        If ShowRoadmaps AndAlso sosSelected Then
            ' Each option/roadmap pair from GetBaseUpgradeMaps becomes one row.
            For Each ur In sosConfig.GetBaseUpgradeMaps()
                LoadOptionRoadmapData(ur.Key, ur.Value, sosStruct, cStyle, currRowIndex)
            Next
        End If

        If sosSelected Then
            ' Predefined constraints come first, then user-defined ones; each gives rows only if
            ' it is in _shownDat.
            For Each con In sosStruct.PreDefinedConstraints
                LoadResponseFctnData(con, sosConfig.Response(con), cStyle, currRowIndex)
            Next

            For Each con In sosStruct.UserDefinedConstraints
                LoadResponseFctnData(con, sosConfig.Response(con), cStyle, currRowIndex)
            Next

            For Each tr In sosConfig.TransformedResponses
                LoadTransResponseData(tr, cStyle, currRowIndex)
            Next

            ' The tag is built fresh and matches the stored one through AnnotationTag.Equals.
            If _shownDat.Contains(New AnnotationTag(sosStruct)) Then
                Dim annot As Row = GetRow(currRowIndex, -1)

                ' The row index is taken before currRowIndex advances, because the hosted box must
                ' sit on the annotation row itself, in the single-value column.
                Dim tbRow = currRowIndex, tbCol = gridData.Cols("SingleValueResponse").Index
                currRowIndex += 1
                annot.Style = cStyle

                ' A read-only multiline box lets longer annotation text for the system of systems
                ' be read in place; echelon and model annotations below are written as plain cell
                ' text instead.
                Dim annotTB As New TextBox()
                annotTB.Text = sosConfig.Annotations
                annotTB.ReadOnly = True
                annotTB.Multiline = True
                annotTB.BackColor = System.Drawing.Color.White
                annotTB.BorderStyle = System.Windows.Forms.BorderStyle.None

                ' Registered in _currentHosts so that the next ReloadDataGrid detaches it before
                ' the rows are reused.
                Dim hcm As New HostedControlManager(Of TextBox)(gridData, annotTB, tbRow, tbCol, 1, 1, -1)
                _currentHosts.Add(hcm)
                annot.Item("Response") = "Annotations"

            End If
        End If


        ' Echelons with no response set in this configuration are skipped entirely, including
        ' their structure row.
        For Each ecSet In sosStruct.Subechelons
            Dim echSet As EchelonResponseSet = sosConfig.EchelonResponse(ecSet)

            If echSet Is Nothing Then Continue For
            Dim echSelected As Boolean = myViewMgr.IsSelected(ecSet)

            If ShowStructures AndAlso echSelected Then
                ' Echelon nodes sit at level 2, the same as model nodes.
                Dim s = GetRow(currRowIndex, 2)
                currRowIndex += 1
                s.Style = cStyle

                s.Item("Structure") = ecSet
            End If

            If echSelected Then
                For Each con In ecSet.PreDefinedConstraints
                    LoadResponseFctnData(con, echSet.Response(con), cStyle, currRowIndex)
                Next

                For Each con In ecSet.UserDefinedConstraints
                    LoadResponseFctnData(con, echSet.Response(con), cStyle, currRowIndex)
                Next

                For Each tr In echSet.TransformedResponses
                    LoadTransResponseData(tr, cStyle, currRowIndex)
                Next

                If _shownDat.Contains(New AnnotationTag(ecSet)) Then
                    Dim annot As Row = GetRow(currRowIndex, -1)
                    currRowIndex += 1
                    annot.Style = cStyle

                    annot.Item("Response") = "Annotations"
                    annot.Item("SingleValueResponse") = echSet.Annotations

                End If
            End If
        Next

        ' Only the structure's SelectedModels are walked, and a model with no upgrade
        ' configuration here is skipped.
        For Each mdl In sosStruct.SelectedModels
            Dim mdlCfg As ModelUpgradeConfiguration = sosConfig.ModelUpgradeConfig(mdl)

            If mdlCfg Is Nothing Then Continue For
            Dim mdlSelected As Boolean = myViewMgr.IsSelected(mdl)

            If ShowStructures AndAlso mdlSelected Then
                Dim s = GetRow(currRowIndex, 2)
                currRowIndex += 1
                s.Style = cStyle

                s.Item("Structure") = mdl
            End If

            ' Active technologies
            If ShowRoadmaps AndAlso mdlSelected Then
                For Each ur In mdlCfg.GetBaseUpgradeMaps()
                    LoadOptionRoadmapData(ur.Key, ur.Value, mdl, cStyle, currRowIndex)
                Next
            End If

            If mdlSelected Then
                For Each con In mdl.PreDefinedConstraints
                    LoadResponseFctnData(con, mdlCfg.Response(con), cStyle, currRowIndex)
                Next

                For Each con In mdl.UserDefinedConstraints
                    LoadResponseFctnData(con, mdlCfg.Response(con), cStyle, currRowIndex)
                Next

                ' Necessitation and obviation dependencies are loaded like constraints; each is
                ' converted to SuboptionDependency to look up its response in the model
                ' configuration.
                For Each dep In mdl.NecessitationSuboptionDependencies
                    LoadResponseFctnData(dep, mdlCfg.Response(CType(dep, SuboptionDependency)), cStyle, currRowIndex)
                Next

                For Each dep In mdl.ObviationSuboptionDependencies
                    LoadResponseFctnData(dep, mdlCfg.Response(CType(dep, SuboptionDependency)), cStyle, currRowIndex)
                Next

                For Each tr In mdlCfg.TransformedResponses
                    LoadTransResponseData(tr, cStyle, currRowIndex)
                Next

                If _shownDat.Contains(New AnnotationTag(mdl)) Then
                    Dim annot As Row = GetRow(currRowIndex, -1)
                    currRowIndex += 1
                    annot.Style = cStyle

                    annot.Item("Response") = "Annotations"
                    annot.Item("SingleValueResponse") = mdlCfg.Annotations

                End If
            End If
        Next
    End Sub

#End Region ' Load Data Grid Functions

#Region " Load Show Grid Functions "
    ''' <summary>
    ''' Detaches each hosted control from the previous load and empties the list, so every reload
    ''' starts with no hosts.
    ''' </summary>
    Private Sub DetachOldHosts()
        For Each hcm In _currentHosts
            hcm.Detach()
        Next
        _currentHosts.Clear()
    End Sub

    ''' <summary>
    ''' Reuses the row at rowIndex when it already exists, otherwise appends one. A nodeLevel of -1
    ''' asks for a plain row, and 0 or more for a tree node at that level. Reused rows are reset
    ''' either way; for example, a plain row reserved by ReloadDataGrid becomes a level-2 node when
    ''' a model row lands on it.
    ''' </summary>
    Private Function GetRow(ByVal rowIndex As Integer, ByVal nodeLevel As Integer) As Row
        If gridData.Rows.Count <= rowIndex Then
            If nodeLevel >= 0 Then
                Return AddNodeRow(gridData, nodeLevel)
            End If

            Return gridData.Rows.Add()

        End If

        Dim r = gridData.Rows(rowIndex)
        r.IsNode = (nodeLevel >= 0)
        If r.IsNode Then r.Node.Level = nodeLevel
        Return r
    End Function

    ''' <summary>
    ''' Rebuilds the checklist of what can be shown, using one solution as the template for which
    ''' structures and response functions exist. With addShowItems, every listed item is added to
    ''' _shownDat and checked. Otherwise each row's check follows current membership, so the user's
    ''' choices survive a rebuild.
    ''' </summary>
    Protected Sub ReloadShowGrid(Optional ByVal addShowItems As Boolean = False, Optional ByVal sosConfig As SOSUpgradeConfiguration = Nothing)
        gridResps2Show.BeginUpdate()
        Dim r = gridResps2Show.Rows
        ' A grid holding only fixed rows is treated as a first fill, so every listed item starts
        ' out shown.
        addShowItems = addShowItems OrElse (r.Count = r.Fixed)
        Try
            ' Removes all data from the grid (but keeps the column headings).
            gridResps2Show.Rows.Count = gridResps2Show.Rows.Fixed

            ' If no solution was given, take any solution of the view manager.
            If sosConfig Is Nothing Then sosConfig = GetAnySolution()

            ' With no solution there is nothing to list; Finally still ends the update, leaving
            ' the grid empty.
            If sosConfig Is Nothing Then Return



            Dim sSoS = sosConfig.SystemOfSystems

            ' Load the system of systems
            If myViewMgr.IsSelected(sSoS) Then LoadShowGridRows(sSoS, sosConfig, addShowItems)

            ' Echelons and models come from the configuration's own response collections, and only
            ' those selected in the view manager get rows.
            For Each ec In sosConfig.EchelonResponses.Values
                Dim e As Echelon = ec.Echelon
                ' Echelon constraints, response functions and objectives
                If myViewMgr.IsSelected(e) Then LoadShowGridRows(e, ec, addShowItems)
            Next

            ' Models
            For Each mr In sosConfig.ModelUpgradeConfigs.Values
                ' Model constraints, response functions and objectives
                Dim m As Model = mr.Model
                If myViewMgr.IsSelected(m) Then LoadShowGridRows(m, mr, addShowItems)
            Next
        Finally
            gridResps2Show.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Writes a bold node row naming the structure. It is followed by rows for the structure's
    ''' constraints, suboption dependencies and transformed responses, and last by an annotation
    ''' toggle row. Column 1 holds the check state and column 2 the label. UserData keeps the object
    ''' that the edit handlers add to or remove from _shownDat.
    ''' </summary>
    Private Sub LoadShowGridRows(ByVal forStruct As Common.Entities.IEntity, ByVal forRespSet As ResponseSet, ByVal addShowItems As Boolean)
        Dim s = gridResps2Show.Rows.Add()
        s.IsNode = True
        s(2) = forStruct
        s.Style = gridResps2Show.Styles("NormalBold")

        LoadShowGridRows(Of Constraint)(forRespSet.Constraints, addShowItems)
        LoadShowGridRows(Of SuboptionDependency)(forRespSet.SuboptionDependencies, addShowItems)
        LoadShowGridRows(forRespSet.TransformedResponses.Keys, addShowItems)
        ' Add a row to show or hide annotations
        Dim r = gridResps2Show.Rows.Add()
        Dim annTag As New AnnotationTag(forStruct)
        r.UserData = annTag
        r(2) = "Annotations"

        ' On a first fill the annotation is shown; otherwise its check follows the stored tag.
        If addShowItems Then
            If Not _shownDat.Contains(annTag) Then _shownDat.Add(annTag)
            r(1) = True
        Else
            r(1) = _shownDat.Contains(annTag)
        End If
    End Sub

    ''' <summary>
    ''' Detaches all four radio handlers before checking one. Checking a radio unchecks the others,
    ''' and each change would otherwise call back into ViewType. The handlers are reattached
    ''' afterwards.
    ''' </summary>
    Private Sub ManageViewTypeRadios()
        ' Unattach events
        RemoveHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
        RemoveHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
        RemoveHandler rbShowAll.CheckedChanged, AddressOf rbShowAll_CheckedChanged
        RemoveHandler rbCurrOnly.CheckedChanged, AddressOf rbCurrOnly_CheckedChanged
        If ShowVisibleOnly Then
            rbVisOnly.Checked = True
        ElseIf ShowSelectedOnly Then
            rbSelOnly.Checked = True
        ElseIf ShowCurrentOnly Then
            rbCurrOnly.Checked = True
        Else
            rbShowAll.Checked = True
        End If
        ' Attach events
        AddHandler rbCurrOnly.CheckedChanged, AddressOf rbCurrOnly_CheckedChanged
        AddHandler rbSelOnly.CheckedChanged, AddressOf rbSelOnly_CheckedChanged
        AddHandler rbVisOnly.CheckedChanged, AddressOf rbVisOnly_CheckedChanged
        AddHandler rbShowAll.CheckedChanged, AddressOf rbShowAll_CheckedChanged
    End Sub

    ''' <summary>
    ''' Returns the first solution of the first non-empty set in AllCurrentViewSolutions in every
    ''' view mode, or Nothing when there is no manager or no solution.
    ''' </summary>
    Private Function GetAnySolution() As SOSUpgradeConfiguration
        If myViewMgr Is Nothing Then Return Nothing

        For Each sl In myViewMgr.AllCurrentViewSolutions.Values
            For Each cSol In sl
                Return cSol
            Next
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' One row per transformed-response name. The name string is both the _shownDat key and the
    ''' UserData, and the label "Fitness of " plus the name matches the label LoadTransResponseData
    ''' writes in the data grid.
    ''' </summary>
    Private Sub LoadShowGridRows(ByVal resps As IReadOnlyCollection(Of String), ByVal addShowItems As Boolean)
        For Each s In resps
            Dim r As Row = Nothing
            If (addShowItems) Then
                If Not _shownDat.Contains(s) Then _shownDat.Add(s)
                r = gridResps2Show.Rows.Add()
                r(1) = True
            Else
                r = gridResps2Show.Rows.Add()
                r(1) = _shownDat.Contains(s)
            End If

            r(2) = "Fitness of " & s
            r.UserData = s

        Next
    End Sub

    ''' <summary>
    ''' Same as the string overload, but keyed by the response function object and labelled with its
    ''' type-and-ID string; used for both constraints and suboption dependencies.
    ''' </summary>
    Private Sub LoadShowGridRows(Of RFT As ResponseFunction)(ByVal rfs As IReadOnlyCollection(Of RFT), ByVal addShowItems As Boolean)
        For Each rf In rfs
            Dim r As Row = Nothing
            If (addShowItems) Then
                If Not _shownDat.Contains(rf) Then _shownDat.Add(rf)

                r = gridResps2Show.Rows.Add()
                r(1) = True
            Else
                r = gridResps2Show.Rows.Add()
                r(1) = _shownDat.Contains(rf)
            End If

            r(2) = rf.GetTypeAndIDString()
            r.UserData = rf

        Next
    End Sub

    ''' <summary>
    ''' Load the data (timeframe by timeframe) of any response function.
    ''' </summary>
    ''' <param name="rf"></param>
    ''' <param name="resp"></param>
    ''' <param name="cStyle"></param>
    ''' <remarks></remarks>
    Private Sub LoadResponseFctnData(ByVal rf As ResponseFunction, ByVal resp As Response, ByVal cStyle As CellStyle, ByRef currRowIndex As Integer)

        ' Hidden response functions add no rows and leave currRowIndex unchanged.
        If Not _shownDat.Contains(rf) Then Return

        Dim tmFrm As IReadOnlySortedIndexSet(Of DateRange) = rf.TimeframeProvider.EnumerateTimeframeRanges()
        Dim selTimes = myViewMgr.SelectedTimePeriods
        ' The main row carries the label, the improvement type and, when the response has one, its
        ' single value.
        Dim mainRow As Row = GetRow(currRowIndex, -1)
        currRowIndex += 1

        mainRow.Style = cStyle

        mainRow.Item("Response") = rf.GetTypeAndIDString
        mainRow.Item("ImprovementType") = rf.ImprovementType
        If resp.HasSingleValue Then
            mainRow.Item("SingleValueResponse") = resp.SingularValue.ToString()
        End If

        ' Load the response or objective value for each time period
        If Me.ShowPerPeriodResponse AndAlso resp.PeriodValues.Count > 0 Then
            mainRow = GetRow(currRowIndex, -1)

            currRowIndex += 1
            mainRow.Style = cStyle
            gridData.Cols("Response").Item(mainRow.Index) = "     Per-Period"
            For Each d In selTimes
                ' t starts at 0 and stays 0 when a period has no entry. For example, with three
                ' selected periods and values for only two, the third cell shows 0 rather than
                ' staying blank.
                Dim t As Double = 0
                resp.PeriodValues.TryGetValue(d.Lower, t)
                ' Looking the column up by name relies on ReloadDataGrid having added and named a
                ' column for each selected period.
                gridData.Cols(d.Lower.ToShortDateString)(mainRow.Index) = t
            Next
        End If

        ' Load the cumulative response or objective value for each time period
        If Me.ShowCumulativeResponse AndAlso resp.CumulativeValues.Count > 0 Then
            mainRow = GetRow(currRowIndex, -1)

            currRowIndex += 1
            mainRow.Style = cStyle
            gridData.Cols("Response").Item(mainRow.Index) = "     Cumulative"
            For Each d In selTimes
                Dim t As Double = 0
                resp.CumulativeValues.TryGetValue(d.Lower, t)
                gridData.Cols(d.Lower.ToShortDateString)(mainRow.Index) = t
            Next
        End If

    End Sub

    ''' <summary>
    ''' Loads a transformed response into the grid.
    ''' </summary>
    ''' <param name="tr">A key-value pair with the string ID as the Key and the value
    ''' as the Value.</param>
    ''' <param name="cStyle">The style to use for new cells in the data grid (used for alternating rows white/grey).</param>
    ''' <param name="currRowIndex">The current row index in the grid.  This is incremented
    ''' by this function only to enable the caller to easily keep the value current.</param>
    ''' <remarks></remarks>
    Private Sub LoadTransResponseData(ByVal tr As KeyValuePair(Of String, Double), _
                                      ByVal cStyle As CellStyle, _
                                      ByRef currRowIndex As Integer)

        ' Transformed responses are keyed by their name string, the same key the checklist stores.
        If Not _shownDat.Contains(tr.Key) Then Return
        Dim mainRow As Row = GetRow(currRowIndex, -1)
        currRowIndex += 1

        mainRow.Style = cStyle

        ' The label matches the checklist label built in LoadShowGridRows.
        mainRow.Item("Response") = "Fitness of " & tr.Key
        mainRow.Item("SingleValueResponse") = tr.Value.ToString


    End Sub

    Private Sub LoadOptionRoadmapData(ByVal tecOpt As TechnologyOption, _
                                ByVal roadmap As IReadOnlyDateRangeMap(Of TechnologySuboption), _
                                ByVal tfp As ITimeframeProvider, _
                                ByVal cStyle As CellStyle, _
                                ByRef currRowIndex As Integer)

        ' One plain row per technology option. Each selected period with an entry in the roadmap
        ' shows that suboption's StringID, and periods without an entry stay empty, unlike
        ' response rows, which show 0.
        Dim mainRow As Row = GetRow(currRowIndex, -1)
        mainRow.Style = cStyle

        mainRow.Item("Response") = tecOpt.StringID

        Dim selTimes = myViewMgr.SelectedTimePeriods
        For Each d In selTimes
            Dim t As TechnologySuboption = Nothing
            If Not roadmap.TryGetValue(d.Lower, t) Then Continue For
            mainRow.Item(d.Lower.ToShortDateString) = t.StringID
        Next
        ' Advanced after the row is filled rather than just after GetRow, but with the same net
        ' effect of one row used.
        currRowIndex += 1
    End Sub

    Private Sub LoadVariableRoadmapData(ByVal tecVar As TechnologyVariable, _
                            ByVal roadmap As IReadOnlyDateRangeMap(Of Double), _
                            ByVal tfp As ITimeframeProvider, _
                            ByVal cStyle As CellStyle, _
                            ByRef currRowIndex As Integer)
        Dim mainRow As Row = GetRow(currRowIndex, -1)
        mainRow.Style = cStyle

        mainRow.Item("Response") = tecVar.StringID

        Dim selTimes = myViewMgr.SelectedTimePeriods
        For Each d In selTimes
            Dim t As Double = 0.0
            If Not roadmap.TryGetValue(d.Lower, t) Then Continue For
            mainRow.Item(d.Lower.ToShortDateString) = t.ToString
        Next
    End Sub

    ''' <summary>
    ''' Assigns all of the column headings in the DataGrid
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RebuildDataGridColumns()
        ' Sets the column count to the fixed columns plus five data columns, plus one per time
        ' step when the view manager has a system of systems. For example, 1 fixed column and 12
        ' time steps give 18 columns, with the dates in columns 6 to 17.
        Dim sosStruct As SystemOfSystems = If(myViewMgr Is Nothing, Nothing, myViewMgr.SystemOfSystems)
        Dim fcs As Integer = gridData.Cols.Fixed

        If sosStruct IsNot Nothing Then
            Dim timeSteps As IReadOnlySortedIndexSet(Of Date) = sosStruct.EnumerateTimeframe()
            ' For each time step for the system of systems
            gridData.Cols.Count = fcs + 5 + timeSteps.Count
            Dim col As Integer = fcs + 5
            For Each d In timeSteps
                ' Writes the heading straight into row 0; the format shows values to five decimals
                ' and centres the heading text.
                gridData.Item(0, col) = d.ToShortDateString()

                With gridData.Cols(col)
                    .Format = "0.00000"
                    .TextAlignFixed = TextAlignEnum.CenterCenter
                End With

                col += 1

            Next
        Else
            gridData.Cols.Count = fcs + 5
        End If

    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Each checkbox handler copies Checked into the matching property; the setters ignore values
    ''' that have not changed.
    ''' </summary>
    Private Sub ckbShowConfigNum_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowConfigNum.CheckedChanged
        ShowConfigurationNumber = ckbShowConfigNum.Checked
    End Sub

    Private Sub ckbShowImpType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowImpType.CheckedChanged
        ShowImprovementType = ckbShowImpType.Checked
    End Sub

    Private Sub ckbShowSVR_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowSVR.CheckedChanged
        ShowSingleValueResponse = ckbShowSVR.Checked
    End Sub

    Private Sub ckbShowCumulative_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowCumulative.CheckedChanged
        ShowCumulativeResponse = ckbShowCumulative.Checked
    End Sub

    Private Sub ckbShowPerPeriod_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowPerPeriod.CheckedChanged
        ShowPerPeriodResponse = ckbShowPerPeriod.Checked
    End Sub

    Private Sub ckbShowRoadmaps_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowRoadmaps.CheckedChanged
        ShowRoadmaps = ckbShowRoadmaps.Checked
    End Sub

    Private Sub ckbShowStructures_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ckbShowStructures.CheckedChanged
        ShowStructures = ckbShowStructures.Checked
    End Sub

    ''' <summary>
    ''' Only the check column of rows carrying a response function, a transformed-response name or
    ''' an annotation tag can be edited. Structure heading rows carry no such UserData, so their
    ''' edit is cancelled.
    ''' </summary>
    Private Sub gridResps2Show_BeforeEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridResps2Show.BeforeEdit
        If e.Col <> 1 Then Return
        Dim row As C1.Win.C1FlexGrid.Row = gridResps2Show.Rows(e.Row)
        Dim d = row.UserData
        Dim rf As ResponseFunction = TryCast(d, ResponseFunction)
        If rf IsNot Nothing Then Return
        Dim s As String = TryCast(d, String)
        If s IsNot Nothing Then Return
        Dim c As AnnotationTag = TryCast(d, AnnotationTag)
        If c IsNot Nothing Then Return
        e.Cancel = True
    End Sub
    ''' <summary>
    ''' Adds or removes the row's item in _shownDat to match the new check state and flags a reload;
    ''' the checklist itself is not rebuilt.
    ''' </summary>
    Private Sub gridResps2Show_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridResps2Show.AfterEdit
        If e.Col <> 1 Then Return

        Dim row As C1.Win.C1FlexGrid.Row = gridResps2Show.Rows(e.Row)
        ' Row types:
        '   The user data needs to be of type ResponseFunction, String, or AnnotationTag

        Dim d = row.UserData
        Dim rf As ResponseFunction = TryCast(d, ResponseFunction)
        Dim s As String = TryCast(d, String)
        Dim c As AnnotationTag = TryCast(d, AnnotationTag)

        Dim shw As Boolean = (CBool(gridResps2Show(e.Row, e.Col)))
        If rf IsNot Nothing Then
            If shw Then
                _shownDat.Add(rf)
            Else
                _shownDat.Remove(rf)
            End If
        ElseIf s IsNot Nothing Then
            If shw Then
                _shownDat.Add(s)
            Else
                _shownDat.Remove(s)
            End If
        ElseIf c IsNot Nothing Then
            If shw Then
                _shownDat.Add(c)
            Else
                _shownDat.Remove(c)
            End If
        Else
            ' Reached only if a row without valid UserData gets past BeforeEdit.
            Throw New Common.Exceptions.ApplicationError("Row " & e.Row & " was edited and does not have the proper user data " & _
                "for use as a ""show item"" row.")
        End If
        NeedIdleRefresh = True
    End Sub
#End Region


    Private Sub btnExpandAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpandAll.Click
        ' Expands every node of the tree formed by the levels GetRow assigns.
        ExpandAllTreeNodes(gridData, True)

    End Sub

    Private Sub btnCollapseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollapseAll.Click
        CollapseAllTreeNodes(gridData, True)
    End Sub

    Private Sub btnAutosizeCols_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAutosizeCols.Click
        ' BeginUpdate suppresses repainting while each column is sized, and Finally ensures
        ' painting resumes.
        With gridData
            .BeginUpdate()
            Try
                .AutoSizeCols()
            Finally
                .EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Radios raise CheckedChanged on both check and uncheck; acting only on the newly checked one
    ''' sets the mode once per click.
    ''' </summary>
    Private Sub rbShowAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbShowAll.CheckedChanged
        If rbShowAll.Checked Then
            ViewType = ViewTypeEnum.ALL
        End If
    End Sub

    Private Sub rbVisOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVisOnly.CheckedChanged
        If rbVisOnly.Checked Then
            ViewType = ViewTypeEnum.VISIBLE_ONLY
        End If
    End Sub

    Private Sub rbSelOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSelOnly.CheckedChanged
        If rbSelOnly.Checked Then
            ViewType = ViewTypeEnum.SELECTED_ONLY
        End If
    End Sub

    Private Sub rbCurrOnly_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCurrOnly.CheckedChanged
        If rbCurrOnly.Checked Then
            ViewType = ViewTypeEnum.CURRENT_ONLY
        End If
    End Sub


    ''' <summary>
    ''' Changes to the time periods matter only when per-period, cumulative or roadmap rows are
    ''' shown, and then both grids are flagged.
    ''' </summary>
    Private Sub myViewMgr_ChangedSelectedTimePeriods(ByVal sender As ResultViewManager, ByVal args As ModifiedListWithUndoEventArgs(Of DateRange)) Handles myViewMgr.AddedSelectedTimePeriod, myViewMgr.RemovedSelectedTimePeriod
        If (Not ShowCumulativeResponse AndAlso Not ShowPerPeriodResponse) AndAlso Not ShowRoadmaps Then Return
        _needShowReload = True
        NeedIdleRefresh = True
    End Sub

    ''' <summary>
    ''' The current solution matters only in CURRENT_ONLY mode.
    ''' </summary>
    Private Sub myViewMgr_CurrentSolutionChanged(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.CurrentSolutionChanged
        If Not ShowCurrentOnly Then Return
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedVisibilityFilters(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.AddedVisibilityFilter, _
        myViewMgr.RemovedVisibilityFilter, myViewMgr.VisibilityFilterUpdated
        ' Visibility filters matter only in VISIBLE_ONLY mode.
        If Not ShowVisibleOnly Then Return
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectionFilters(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.AddedSelectionFilter, _
        myViewMgr.RemovedSelectionFilter, myViewMgr.SelectionFilterUpdated
        ' Selection filters matter only in SELECTED_ONLY mode.
        If Not ShowSelectedOnly Then Return
        NeedIdleRefresh = True
    End Sub

    Private Sub myViewMgr_ChangedSelectedRunInfos(ByVal sender As ResultViewManager, ByVal args As EventArgs) Handles myViewMgr.AddedSelectedRunInfo, _
    myViewMgr.RemovedSelectedRunInfo
        ' Run info changes flag a data reload in every mode.
        NeedIdleRefresh = True
    End Sub

    Private Sub cmsItemCopySel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopySel.Click
        ' Copies the selected cells without headings; the handler below copies them with headings.
        CopyGridData(gridData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
    End Sub


    Private Sub cmsItemCopyAllWHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyAllWHead.Click
        ' Copies the whole grid with column headings; cmsItemCopyAll does the same without them.
        CopyAllGridData(gridData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders, True)
    End Sub

    Private Sub cmsItemCopyAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopyAll.Click
        CopyAllGridData(gridData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly, True)
    End Sub

    Private Sub cmsItemCopySelWHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemCopySelWHead.Click
        CopyGridData(gridData, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub


    ''' <summary>
    ''' Flags the grids for reloading when a structure is added to or removed from the selection.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="args"></param>
    ''' <remarks></remarks>
    Private Sub myViewMgr_AddedSelectedStructure(ByVal sender As ResultViewManager, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of Common.Entities.IEntity)) Handles myViewMgr.AddedSelectedStructure, myViewMgr.RemovedSelectedStructure
        ' The checklist lists only selected structures, so it is rebuilt as well as the data grid.
        NeedIdleRefresh = True
        _needShowReload = True
    End Sub

    ''' <summary>
    ''' Sizes the fixed panel to fit its widest child. maxX is the largest right edge, widened by
    ''' the system scroll bar width when the panel's vertical scroll bar is visible, plus a 2-pixel
    ''' margin. For example, children ending at 150 and 210 with no scroll bar give a width of 212.
    ''' </summary>
    Private Sub splitDatSels_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles splitDatSels.MouseDoubleClick
        ' Get the maximum x-coordinate of all items in the fixed panels
        Dim maxX As Integer = 0
        For Each ctrl As Windows.Forms.Control In panFixedChecks.Controls
            maxX = Math.Max(ctrl.Right, maxX)
        Next
        If panFixedChecks.VerticalScroll.Visible Then
            maxX += Windows.Forms.SystemInformation.VerticalScrollBarWidth
        End If
        panFixedChecks.Width = maxX + 2
    End Sub
End Class
