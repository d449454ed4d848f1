Imports MDT
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Command
Imports C1.Win.C1SuperTooltip
Imports Common.Entities
Imports Common.Events
Imports Common.Logging
Imports Common.Time
Imports Northwoods.Go
Imports Common.Identified
Imports Common.Collections
Imports DRANONO
Imports Common
Imports libFunctionalityDotNET.Application
Imports Common.Undoing
Imports MicroGridsDifferent.DecisionOptions
Imports Common.Events.UtilFuncs

  ''' <summary>User control for editing the diagram of a single microgrid</summary>
  ''' <remarks></remarks>
Partial Public Class ucDiagram
  Inherits MDTUserControl

#Region " Tool Tips "

  ''' <summary>Manually reset the mouse hover tool tip to the specified value</summary>
  ''' <param name="newTip">The new tool tip to use</param>
  ''' <remarks></remarks>
  Public Sub ResetToolTip(ByVal newTip As C1SuperTooltip)
    toolTip = newTip
    ' Sub-controls receive the same tooltip instance, so their hover text shows in this
    ' control's tooltip.
    ucDesOptSelector.ResetToolTip(newTip)
    ucDeps.ResetToolTip(newTip)
    ' newTip must not be Nothing, because FollowCursor is set on it directly.
    toolTip.FollowCursor = True
  End Sub

  ''' <summary>Manually set the mouse hover tool tip text for this app form based on the specified string</summary>
  ''' <param name="content">The text to display on mouse hover</param>
  ''' <remarks></remarks>
  Public Sub SetToolTip(ByVal content As String)
    If toolTip IsNot Nothing Then
      ' Comparing first skips redundant SetToolTip calls when the same text is requested
      ' repeatedly, for example on every hover.
      If toolTip.GetToolTip(Me) <> content Then
        toolTip.SetToolTip(Me, content)
      End If
    End If
  End Sub

#End Region

#Region " Diagram Options "

  ''' <summary>Get/set whether the diagram is showing diesel tanks</summary>
  ''' <remarks></remarks>
  Public Property ShowDieselTanks() As Boolean
    Get
      Return tsbShowDieselTanks.Checked
    End Get
    Set(ByVal value As Boolean)
      tsbShowDieselTanks.Checked = value
      ' The rebuild is only flagged here and happens on the next application idle pass, so
      ' several option changes cost one rebuild.
      NeedsRebuild = True
    End Set
  End Property

  ''' <summary>Get/set whether the diagram is showing propane tanks</summary>
  ''' <remarks></remarks>
  Public Property ShowPropaneTanks() As Boolean
    Get
      Return True
    End Get
    Set(ByVal value As Boolean)
      NeedsRebuild = True
    End Set
  End Property

  ''' <summary>Get the microgrid being modeled in this control</summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property Microgrid() As Microgrid
    Get
      Return myMicrogrid
    End Get
  End Property

  ''' <summary>Convenience property providing access to this control's managed microgrid object's site object</summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <System.ComponentModel.Browsable(False)>
  Public Shadows ReadOnly Property Site() As Site
    Get
      Return mySite
    End Get
  End Property

  ''' <summary>Configure all of this diagram's diagram options based on an app config entry.</summary>
  ''' <param name="dgConfig">Contains the app config information for the diagram options to set.</param>
  ''' <remarks></remarks>
  Public Sub ApplyDiagramConfig(ByVal dgConfig As CustomSavedData)
    If Me.gvDiagram IsNot Nothing Then
      If dgConfig IsNot Nothing Then
        _config = dgConfig
      End If
      ' This runs whether or not a config is supplied. myMicrogrid must be set before this
      ' method is called.
      Me.ShowGroupBoxPropertiesTab = (Me.myMicrogrid.NodeGroups.Count > 0)
      ' Scrolling to full view is deferred to the idle pass through NeedScrollFullView, after
      ' the graph has been rebuilt.
      If dgConfig Is Nothing OrElse dgConfig.IsEmpty Then
        ' Default to full view if config is empty
        Me.NeedScrollFullView = True
      Else
        ' Set the diagram scale and position from the config
        Me.gvDiagram.DocScale = GetConfigEntry(Of Single)(dgConfig, "DocScale", 1)
        ' When no DocPosition is stored, PointF.Empty places the view at document origin (0, 0).
        Me.gvDiagram.DocPosition = GetConfigEntry(Of System.Drawing.PointF)(dgConfig, "DocPosition", System.Drawing.PointF.Empty)
        Me.btnShowGrid.Checked = Not GetConfigEntry(Of Boolean)(dgConfig, "ShowGrid", True)
        Dim showDieselsSetting As Boolean = GetConfigEntry(Of Boolean)(dgConfig, "ShowDiesels", True)
        ' The value is only assigned when it differs, because the ShowDieselTanks setter always
        ' sets NeedsRebuild. Assigning an unchanged value would still force a full rebuild on
        ' the next idle pass.
        If Me.ShowDieselTanks <> showDieselsSetting Then Me.ShowDieselTanks = showDieselsSetting
        Me.tsComboLinkType.SelectedItem = GetConfigEntry(Of GoStrokeStyle)(dgConfig, "StrokeStyle", GoStrokeStyle.RoundedLine)
      End If
    End If
  End Sub

#End Region

#Region " GetObjectAtPoint "

  ''' <summary>Gets the nearest non-link object to the point</summary>
  ''' <param name="docPt">Point in document coordinates.</param>
  ''' <param name="docObjects">Whether to check objects in the document layer.</param>
  ''' <param name="viewObjects">Whether to check objects in the view layer.</param>
  ''' <param name="selectableOnly">Whether to check only for selectable objects.</param>
  ''' <param name="groupBoxes">Whether to check groupbox objects too</param>
  ''' <returns>The GoObject at the given point or nothing if no objects were found.</returns>
  ''' <remarks>Calls Me.gvDiagram.View.GetObjectAtPoint().</remarks>
  Public Function GetObjectAtPoint(ByVal docPt As System.Drawing.PointF,
                                   Optional ByVal docObjects As Boolean = True,
                                   Optional ByVal viewObjects As Boolean = True,
                                   Optional ByVal selectableOnly As Boolean = True,
                                   Optional ByVal groupBoxes As Boolean = False) As GoObject
    Return Me.gvDiagram.GetObjectAtPoint(docPt, docObjects, viewObjects, selectableOnly, groupBoxes)
  End Function

  ''' <summary>Returns all objects under a point</summary>
  ''' <param name="docPt">Point in document coordinates.</param>
  ''' <param name="docObjects">Whether to check objects in the document layer.</param>
  ''' <param name="viewObjects">Whether to check objects in the view layer.</param>
  ''' <param name="selectableOnly">Whether to check only for selectable objects.</param>
  ''' <param name="groupBoxes">Whether to check groupbox objects too</param>
  ''' <returns>The IGoCollection containing each GoObject that is at the given point or an empty IGoCollection if no objects were found.</returns>
  ''' <remarks>Calls Me.gvDiagram.View.GetObjectsAtPoint()</remarks>
  Public Function GetObjectsAtPoint(ByVal docPt As System.Drawing.PointF,
                                    Optional ByVal docObjects As Boolean = True,
                                    Optional ByVal viewObjects As Boolean = True,
                                    Optional ByVal selectableOnly As Boolean = True,
                                    Optional ByVal groupBoxes As Boolean = False) As IGoCollection
    Return Me.gvDiagram.GetObjectsAtPoint(docPt, docObjects, viewObjects, selectableOnly, groupBoxes)
  End Function

#End Region

#Region " FindGoObject(s) "

  ''' <summary>Find the node/link on the Diagram object that holds the specified microgrid item, if any such item exists in this diagram</summary>
  ''' <param name="forItem">Node/Link to search for</param>
  ''' <returns>The GoObject (e.g., MDTGoNode or MDTGoLink) that holds forItem</returns>
  ''' <remarks></remarks>
  Public Function FindGoObject(ByVal forItem As IUniquelyIdentified) As GoObject
    If (forItem Is Nothing) Then Return Nothing

    Dim g As GoObject = Nothing
    ' TryGetValue leaves g as Nothing when the GUID is absent, so an item that isn't on this
    ' diagram returns Nothing rather than throwing.
    Me._existingGoObjects.TryGetValue(forItem.GUID, g)
    Return g
  End Function

  ''' <summary>
  ''' Items with no diagram object are skipped, so the result can be shorter than the input. A
  ''' Nothing or empty input gives an empty list, never Nothing.
  ''' </summary>
  Public Function FindGoObjects(ByVal forItems As IEnumerable(Of IUniquelyIdentified)) As Common.Collections.IList(Of GoObject)
    Dim result As New Common.Collections.List(Of GoObject)(8)
    If Common.Collections.UtilFuncs.IsNullOrEmpty(forItems) Then Return result

    For Each item As IUniquelyIdentified In forItems
      Dim goEnt As GoObject = FindGoObject(item)
      If (goEnt IsNot Nothing) Then result.Add(goEnt)
    Next item

    Return result
  End Function

#End Region

#Region " Config Stuff "

  ''' <summary>Add all relevant toolstrip items to the toolstrip</summary>
  ''' <param name="configToolItems"></param>
  ''' <remarks></remarks>
  Public Sub AddConfigToTS(ByVal configToolItems As SolConfigToolStripItems)
    If configToolItems IsNot Nothing Then
      ' The same separator instance is added here and removed in RemoveConfigFromTS, so both
      ' calls must pass items belonging to the same configuration.
      Me.tsMain.Items.Add(Me._tsSeparator)
      Me.tsMain.Items.Add(configToolItems.ConfigLabel)
      Me.tsMain.Items.Add(configToolItems.ConfigCombobox)
    End If
  End Sub

  ''' <summary>Remove relevant toolstrip items from the toolstrip</summary>
  ''' <param name="configToolItems"></param>
  ''' <remarks></remarks>
  Public Sub RemoveConfigFromTS(ByVal configToolItems As SolConfigToolStripItems)
    If configToolItems IsNot Nothing Then
      Me.tsMain.Items.Remove(Me._tsSeparator)
      Me.tsMain.Items.Remove(configToolItems.ConfigLabel)
      Me.tsMain.Items.Remove(configToolItems.ConfigCombobox)
    End If
  End Sub

  ''' <summary>Select the properties tab for this diagram control</summary>
  ''' <remarks></remarks>
  Public Sub DisplayPropertiesTab()
    ' The properties page may have been docked into another C1DockingTab. That tab is used when
    ' present, and cdtProperties is used otherwise.
    Dim dTab As C1DockingTab = TryCast(cdtpProperties.Parent, C1DockingTab)
    If (dTab Is Nothing) Then dTab = cdtProperties
    dTab.SelectedTab = cdtpProperties
  End Sub

#End Region

#Region " Initialization/Reset "

  ''' <summary>Reinitialize this control for the specified microgrid</summary>
  ''' <param name="microgrid">The new microgrid to diagram with this control</param>
  ''' <remarks></remarks>
  Public Sub Initialize(Optional ByVal microgrid As Microgrid = Nothing)
    'WARNING:  THIS STUFF STOPS VARSUMMARY FROM DRAWING SOLUTIONS
    ShowVariableSummaryTab = True
    ShowVariableSelectionTab = False
    ShowPreDefLoadsTab = True

    ' Handlers are detached before myMicrogrid and mySite are replaced and attached again only
    ' afterwards. Reversing the order would leave the old microgrid and site raising events into
    ' this control, or attach twice to the new ones.
    Me.RemoveMicrogridHandlers()
    Me.RemoveSiteHandlers()
    Me.myMicrogrid = microgrid
    Me.mySite = If(microgrid Is Nothing, Nothing, microgrid.Site)
    Me.AddMicrogridHandlers()
    Me.AddSiteHandlers()
    Me.ucDesOptSelector.Microgrid = Me.myMicrogrid
    ' The complex options tab is shown only when the microgrid has at least one design option.
    Me.ShowComplexOptionsTab = (Me.TotalNumberDesignOptions > 0)
    Me.ReloadComplexDesignOptionsPanel()
    Me.RebuildGraph(Nothing, Nothing)
    ' Paths, voltage areas and sub-grids are reloaded lazily by OnApplicationIdle, not here.
    Me.NeedsPathReload = True
    Me.NeedsVoltAreaReload = True
    Me.NeedsSubGridReload = True
    Me.cmsDiagram.Enabled = True
    Me.pgProperties.Reset()
    Me.RestToDefaultProperties()
    Me.ucVarSummary.Microgrid = Me.myMicrogrid
    Me.ucVarSel.MicrogridRealization = Nothing
    Me.ucPreDefLoads.Microgrid = Me.myMicrogrid
    Me.ucDeps.Site = Me.mySite
    Me.ucDeps.IsReadOnly = False
    Me.gvDiagram.IsReadOnly = False
    Me.ucDesOptSelector.AllowSelection = True
    Me.NeedsErrorCheck = True
    Me.tsbResetDiagram.Enabled = True
  End Sub

  ''' <summary>Reinitialize this control for viewing the specified microgrid in the specified solution</summary>
  ''' <param name="upgConfig">The solution configuration to display</param>
  ''' <param name="forMG">The microgrid in the solution (could actually be an unmodified microgrid from the original site)</param>
  ''' <remarks></remarks>
  Public Sub Initialize(ByVal upgConfig As SiteUpgradeConfiguration, ByVal forMG As Microgrid)
    Me._hintShown = True
    Me.tsComboWaterNetUnits.Enabled = False
    Dim siteReal As SiteRealization = upgConfig.RealizedSite

    ' The early return comes after the hint flag and the units combo are set, so those two
    ' always apply. Otherwise nothing is rebuilt when the same microgrid and realization are
    ' shown again. upgConfig and its RealizedSite must not be Nothing, because both are
    ' dereferenced before this check.
    If (Me.myMicrogrid Is forMG) AndAlso (Me._mgr Is siteReal.MicrogridRealization(forMG)) Then Return

    ShowVariableSummaryTab = False
    ShowComplexOptionsTab = False
    ShowVariableSelectionTab = True
    ShowPreDefLoadsTab = False

    ' Set new solution, microgrid objects
    Me._upgConfig = upgConfig
    Me.myMicrogrid = forMG
    Me.mySite = upgConfig.MainSite

    ' Remove old handlers to avoid mess
    Me.RemoveMicrogridRealizationHandlers()
    Me._mgr = siteReal.MicrogridRealization(Me.myMicrogrid)
    Me.AddMicrogridRealizationHandlers()

    ' Inform sub-controls of the microgrid to initialize for
    Me.ucDesOptSelector.Microgrid = forMG

    ' Rebuild graph and all relevant controls based on new objects
    Me.RebuildGraph(Nothing, Nothing)
    Me.NeedsPathReload = True
    Me.NeedsVoltAreaReload = True
    Me.NeedsSubGridReload = True
    Me.cmsDiagram.Enabled = False
    Me.pgProperties.Reset(siteReal)
    Me.pgProperties.SelectedObject = Me._mgr
    ' When a realization exists, upgConfig must be a TMO.SOSUpgradeConfiguration, because CType
    ' throws an InvalidCastException for any other subtype.
    Me.cdtpProperties.CaptionText = "Properties" & If(Me._mgr Is Nothing, String.Empty, " of Solution " & CType(upgConfig, DRANONO.SOSUpgradeConfiguration).EvaluationNumber & " of " & Me.Microgrid.StringID)
    Me.ucVarSummary.Microgrid = Nothing
    Me.ucVarSummary.WaterNetwork = Nothing
    Me.ucVarSel.MicrogridRealization = Me._mgr
    Me.ucDeps.Site = Me.mySite
    Me.ucDeps.IsReadOnly = True
    Me.gvDiagram.IsReadOnly = True
    Me.ucDesOptSelector.AllowSelection = False
    Me.tsbResetDiagram.Enabled = False
    Me.tsbSimplifyNetwork.Enabled = False
  End Sub

#End Region

#Region " Error Testing "

  ''' <summary>Updates the error log for each GUI element in the form.</summary>
  ''' <param name="errLog">Optional current log to merge new entries into.</param>
  ''' <returns>The log with all entries reflecting the current state of the data.</returns>
  ''' <remarks></remarks>
  Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
    ' Reset all path caches stored on the microgrid if they exist
    If Me.myMicrogrid IsNot Nothing Then
      ' Path caches are reset before the checks and cleared in the Finally block. An exception
      ' in any indicator update therefore never leaves cached paths on the microgrid.
      Me.myMicrogrid.ResetPathCacheWithOptions(False)
      Me.myMicrogrid.ResetDefaultAssetPathCache(False)
    End If

    Try
      errLog = MyBase.UpdateAllErrorIndicators(errLog)

      ' Paths are only updated if the diagram is in edit mode
      If Me._mgr Is Nothing Then errLog.Merge(Me.UpdateAllPathErrors())

      errLog.Merge(Me.UpdateAllVoltageAreaErrors())

      ' Update each node's and link's error log
      For Each obj As GoObject In Me._existingGoObjects.Values
        Dim ent As MDTGoNode = TryCast(obj, MDTGoNode)
        If ent IsNot Nothing Then
          Dim goLog As Log = ent.TestUsability(Nothing)
          ' This is a reference comparison, so the diagram is only invalidated when
          ' TestUsability hands back a different log object. An empty log is stored as Nothing,
          ' so an error-free node carries no log.
          If goLog IsNot ent.ErrorLog Then
            ent.ErrorLog = If(goLog.IsEmpty, Nothing, goLog)
            Me.gvDiagram.Invalidate()
          End If
        Else
          Dim lnk As MDTGoLink = TryCast(obj, MDTGoLink)
          If lnk IsNot Nothing Then
            Dim goLog As Log = lnk.TestUsability(Nothing)
            ' Same rule as for nodes: an empty log becomes Nothing, and a repaint is requested
            ' only when the log object changes.
            If goLog IsNot lnk.ErrorLog Then
              lnk.ErrorLog = If(goLog.IsEmpty, Nothing, goLog)
              Me.gvDiagram.Invalidate()
            End If
          End If
        End If
      Next obj

      Dim newLog As Log = Me.ucDeps.UpdateAllErrorIndicators(Nothing)
      ' An ImageIndex of -1 shows no icon on the tab. Otherwise the numeric value of the most
      ' serious entry category is used as the image index.
      Me.cdtpDependencies.ImageIndex = If(newLog.IsEmpty, -1, CInt(newLog.MostSeriousEntryCategory))
      errLog.Merge(newLog)
    Finally
      If Me.myMicrogrid IsNot Nothing Then
        Me.myMicrogrid.ClearPathCacheWithOptions()
        Me.myMicrogrid.ClearDefaultAssetPathCache()
      End If
    End Try

    Return errLog
  End Function

  ''' <summary>Clear all error values from GUI objects this level controls.</summary>
  ''' <remarks></remarks>
  Public Overrides Sub ClearErrorIndicators()
    MyBase.ClearErrorIndicators()
    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridPaths, True, False)
    C1Common.FlexGrid.UtilFuncs.ClearRowErrors(Me.gridVoltageAreas, True, False)
    For Each obj As GoObject In Me._existingGoObjects.Values
      Dim ent As MDTGoNode = TryCast(obj, MDTGoNode)
      If ent IsNot Nothing Then
        ent.ErrorLog = Nothing
        Me.gvDiagram.Invalidate()
      Else
        Dim lnk As MDTGoLink = TryCast(obj, MDTGoLink)
        If lnk IsNot Nothing Then
          lnk.ErrorLog = Nothing
          Me.gvDiagram.Invalidate()
        End If
      End If
    Next obj
    Me.ucDeps.ClearErrorIndicators()
  End Sub

#End Region

#Region " Solution Helpers "

  ''' <summary>Get the configuration object to which this control is attached (if any)</summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property CurrentSolution() As SiteUpgradeConfiguration
    Get
      Return Me._upgConfig
    End Get
  End Property

  <System.ComponentModel.Browsable(False)>
  Public ReadOnly Property CurrentRealization() As SiteRealization
    Get
      ' This is Nothing in edit mode, when no solution configuration has been loaded.
      Return If(Me._upgConfig Is Nothing, Nothing, Me._upgConfig.RealizedSite)
    End Get
  End Property

  ''' <summary>Retrieve the realized-site design option object for the given decision option.</summary>
  ''' <param name="mdo">Complex design option to get the realization for.</param>
  ''' <returns>The realization this diagram is using.</returns>
  ''' <remarks></remarks>
  Public Function GetCurrentDesignOptionRealization(ByVal mdo As MicrogridDesignOption) As MicrogridDesignOptionRealization
    Return Me.ucDesOptSelector.GetCurrentRealization(mdo)
  End Function

#End Region

#Region " Scroll Helpers "

  ''' <summary>Set the scroll buttons to bring the water network assets into view (may not show the entire network, but at least shows part of it).</summary>
  ''' <remarks></remarks>
  Public Sub ScrollWaterNetworkIntoView()
    Dim wAssets As IGoCollection = Me.GetAllWaterAssets(False)
    If (wAssets.Count > 0) Then Me.ScrollRectIntoView(UtilFuncs.ComputeBounds(wAssets), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
  End Sub

  ''' <summary>Set the scroll buttons to bring the microgrid assets into view (may not show the entire microgrid, but at least shows part of it).</summary>
  ''' <remarks></remarks>
  Public Sub ScrollMicrogridIntoView()
    Dim mgAssets As IGoCollection = Me.GetAllMicrogridAssets(False)
    If (mgAssets.Count > 0) Then Me.ScrollRectIntoView(UtilFuncs.ComputeBounds(mgAssets), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
  End Sub

  ''' <summary>Set the scroll buttons to bring the entire diagram into view.</summary>
  ''' <remarks></remarks>
  Public Sub ScrollFullGraphIntoView()
    Me.ScrollRectIntoView(Me.gvDiagram.Document.ComputeBounds(), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
  End Sub

  Public Sub SetDiagramToFullView()
    Me.ScrollRectIntoView(Me.gvDiagram.Document.ComputeBounds(), Nothing, UtilFuncs.ViewSizeAndScroller.SpeedEnum.Medium)
  End Sub

#End Region

#Region " Overrides "

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

    ' Pass solution info to properties grid
    Me.pgProperties.Reset(If(Me._upgConfig Is Nothing, Nothing, Me._upgConfig.RealizedSite))
    If (Me.pgProperties.SelectedObject Is Nothing) Then
      If Me._mgr IsNot Nothing Then
        Me.pgProperties.SelectedObject = Me._mgr
        Dim soln As Integer = If(Me._upgConfig Is Nothing, -1, CType(Me._upgConfig, DRANONO.SOSUpgradeConfiguration).EvaluationNumber)
        Me.cdtpProperties.CaptionText = "Properties" & If(Me._mgr Is Nothing, String.Empty, " of Solution " & soln & " of " & Me.Microgrid.StringID)
      Else
        Me.RestToDefaultProperties()
      End If
    End If

    ' The scroll manager receives the components container, which Dispose disposes when
    ' disposing is True.
    Me._viewScrollMgr = New UtilFuncs.ViewScrollManager(Me.gvDiagram, Me.components)

    ' Init Path grid
    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridPaths, True, True)
    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSubGrids, True, True)
    DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridVoltageAreas, True, True)

    ' These column names are looked up by the merge and format helpers below, so they must be
    ' assigned before those calls.
    Me.gridVoltageAreas.Cols(1).Name = "RealVoltage"
    Me.gridVoltageAreas.Cols(2).Name = "ReactiveVoltage"

    UtilFuncs.MergeDownAllHeaderCells(Me.gridVoltageAreas, "RealVoltage", "ReactiveVoltage")
    UtilFuncs.MergeAndFormatVoltageCells(Me.gridVoltageAreas, "RealVoltage", "ReactiveVoltage")

    ' Rendering the toolstrip as standard allows for gradients behind visible buttons
    Me.tsHighlights.Renderer = New HighlightButtonRenderer()

    ' Prevent highlights toolstrip from being moved off site
    UtilFuncs.LockToolStripToParent(Me.tsMain)
    UtilFuncs.LockToolStripToParent(Me.tsHighlights)

    Me.cdtProperties.SelectedTab = Me.cdtpProperties

    ' Allow drag and drop
    Me.gvDiagram.AllowDrop = True

    ' Initialize Undo stack 
    Dim dummy = Me.UndoStack

    ' Add link types to combobox
    Me.tsComboLinkType.Items.Add(MakeLinkComboEntry(GoStrokeStyle.RoundedLine))
    Me.tsComboLinkType.Items.Add(MakeLinkComboEntry(GoStrokeStyle.Straight))
    Me.tsComboLinkType.Items.Add(MakeLinkComboEntry(GoStrokeStyle.Bezier))
    Me.tsComboLinkType.Items.Add(MakeLinkComboEntry(GoStrokeStyle.RoundedLineWithJumpOvers))
    Me.tsComboLinkType.Items.Add(MakeLinkComboEntry(GoStrokeStyle.LineWithJumpOvers))

    ' Display the default link style
    ' Removing IndexChanged handler is critical to preventing inadvertent caching of default 
    ' link style in the config file;  simply configuring the toolStripCombo would result in a
    ' config entry if TMO and GUI default link types were different.
    RemoveHandler Me.tsComboLinkType.SelectedIndexChanged, AddressOf Me.tsComboLinkType_SelectedIndexChanged
    Dim defEntry As LinkComboEntry = Nothing
    For Each item As Object In Me.tsComboLinkType.Items
      Dim entry As LinkComboEntry = TryCast(item, LinkComboEntry)
      If entry IsNot Nothing AndAlso MDTGoLink.DEFAULT_STYLE = entry.StrokeStyle Then
        defEntry = entry
        Exit For
      End If
    Next item
    C1Common.UtilFuncs.InstallErrorIcons(Me.ilErrors)
    ' Note that OnLoad will always overwrite whatever stroke is specified in _config with the default stroke style
    Me.tsComboLinkType.SelectedItem = defEntry
    If Me._config IsNot Nothing Then Me._config.ConfigurationEntry("StrokeStyle") = CInt(defEntry.StrokeStyle)
    AddHandler Me.tsComboLinkType.SelectedIndexChanged, AddressOf Me.tsComboLinkType_SelectedIndexChanged

    ' Use the default ortho setting by default
    ' Removing CheckChange handler is critical to prevent inadvertent caching of default 
    ' ortho link settings in the config file
    RemoveHandler Me.tsbOrthogonal.CheckedChanged, AddressOf Me.tsbOrthogonal_CheckedChanged
    ' The handler is detached while the default is set, so applying the default ortho setting
    ' writes nothing to the config.
    Me.tsbOrthogonal.Checked = MDTGoLink.DEFAULT_ORTHO
    AddHandler Me.tsbOrthogonal.CheckedChanged, AddressOf Me.tsbOrthogonal_CheckedChanged

    Me.cdtOverview.Height = 175
    Me.cdtpGroupBoxProps.Visible = True
    ' The move handler is called directly so the scroll checkbox is positioned once before the
    ' user moves anything.
    ckbRTScroll_Move(Me.ckbRTScroll, EventArgs.Empty)
    Me.tsHighlights.BackColor = SystemColors.Control
    Me.tsWaterNodes.Visible = False
    Me.tsbZoomWaterNet.Visible = False
    Me.tsbZoomMicrogrid.Visible = False
    Me.tsComboWaterNetUnits.Visible = False
    Me.tsMenuItemSelectPower.Visible = False
    Me.tsMenuItemSelectWater.Visible = False
    ' Timer intervals are in milliseconds: the hint timer fires after 0.5 s, and the sizing
    ' timer fires every 10 ms.
    Me.tmrHint.Interval = 500
    Me.tmrSizeit.Interval = 10

    Me.mySite = Driver.INSTANCE.Site
    ' My.Settings lives for the whole application, so this handler keeps the control reachable
    ' until Dispose removes it.
    AddHandler My.Settings.PropertyChanged, AddressOf Me.settings_PropertyChanged

    If Me.tmrSizeit IsNot Nothing Then Me.tmrSizeit.Start()
  End Sub

  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    ' The document is only walked while the view is alive, and each node's EntityPropertyChanged
    ' handler is detached so nodes stop calling into this control.
    If Not Me.gvDiagram.IsDisposed Then
      For Each obj As GoObject In Me.gvDiagram.Document
        Dim mdtObj As MDTGoNode = TryCast(obj, MDTGoNode)
        If mdtObj IsNot Nothing Then
          RemoveHandler mdtObj.EntityPropertyChanged, AddressOf Me.node_EntityPropertyChanged
        End If
      Next obj
    End If

    ' Handlers are removed before myMicrogrid is cleared, because the removal needs the current
    ' microgrid and site references.
    Me.RemoveSiteHandlers()
    Me.RemoveMicrogridHandlers()
    Me.myMicrogrid = Nothing
    Me.toolTip = Nothing
    Me.myPRMSets = Nothing
    RemoveHandler My.Settings.PropertyChanged, AddressOf Me.settings_PropertyChanged

    If disposing AndAlso (components IsNot Nothing) Then
      components.Dispose()
    End If
    MyBase.Dispose(disposing)
  End Sub

  Protected Overrides Sub OnUndoStackChanged()
    ' An undo or redo only flags the variable summary and properties grid. Both are refreshed on
    ' the next idle pass.
    Me.NeedsVariableSummaryReload = True
    Me.NeedsPropertyListReset = True

    MyBase.OnUndoStackChanged()
  End Sub

  Protected Overrides Sub OnApplicationIdle()
    ' Deferred work is skipped in the designer, where no microgrid or site is loaded.
    If (Not Me.DesignMode) Then
      MyBase.OnApplicationIdle()

      If Me.NeedsPathErrorChecks Then
        ' The flag is cleared even when real-time error checking is off, so a skipped check is
        ' not retried on later idle passes.
        If My.Settings.RealTimeErrorCheck Then Me.UpdateAllPathErrors()
        Me.NeedsPathErrorChecks = False
      End If

      ' A rebuild also clears any pending NeedsErrorCheck. The remaining steps run in the listed
      ' order within the same idle pass.
      If Me.NeedsRebuild Then
        Me.RebuildGraph(Nothing, Nothing)
        Me.NeedsRebuild = False
        Me.NeedsErrorCheck = False
      End If

      If Me.NeedsPathReload Then
        Me.ReloadPaths()
        Me.NeedsPathReload = False
      End If

      If Me.NeedsVoltageAreaErrorChecks Then
        Me.UpdateAllVoltageAreaErrors()
        Me.NeedsVoltageAreaErrorChecks = False
      End If

      If Me.NeedsVoltAreaReload Then
        Me.ReloadVoltageAreas()
        Me.NeedsVoltAreaReload = False
      End If

      If Me.NeedsSubGridReload Then
        Me.ReloadSubGrids()
        Me.NeedsSubGridReload = False
      End If

      If Me.NeedScrollFullView Then
        Me.SetDiagramToFullView()
        Me.NeedScrollFullView = False
      End If

      If Me.NeedsVariableSummaryReload Then
        Me.ucVarSummary.Reload()
        Me.NeedsVariableSummaryReload = False
      End If

      If Me.NeedsPropertyListReset Then
        Me.ResetPropertiesGrid()
        Me.NeedsPropertyListReset = False
      End If

      ' The queue is cleared only after AdjustPorts has processed every entry, so each port is
      ' adjusted at most once per idle pass.
      If Me._neededPortAdjustments.Count > 0 Then
        Me.AdjustPorts(Me._neededPortAdjustments)
        Me._neededPortAdjustments.Clear()
      End If
    End If
  End Sub

#End Region

#Region " Node helpers "

  ''' <summary>Add listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="n">Node that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddLoadSectionHandlers(ByVal n As ILoadSection)
    ' Add handlers to listen for changes to the item put on the diagram
    ' so the change can be reflected in the diagram
    AddHandler DirectCast(n, ILocated).ChangedLocation, AddressOf Me.node_ChangedLocation
    ' The property names are matched as strings and must equal those on ILoadSection.
    ' RemoveLoadSectionHandlers must pass the same list, or some handlers stay attached.
    UtilFuncs.AddAllValueChangeEvents(Of ucDiagram, ILoadSection)(n, Me, "Voltage", "Bus", "Location", "Microgrid", "Location", "Site", "StringID")
  End Sub

  ''' <summary>Remove listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="n">Node that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemoveLoadSectionHandlers(ByVal n As ILoadSection)
    ' Stop listening for changes to the item put on the diagram
    ' so the change can be reflected in the diagram
    RemoveHandler DirectCast(n, ILocated).ChangedLocation, AddressOf Me.node_ChangedLocation
    ' This list must mirror the one in AddLoadSectionHandlers exactly for every event to be
    ' detached.
    UtilFuncs.RemoveAllValueChangeEvents(Of ucDiagram, ILoadSection)(n, Me, "Voltage", "Bus", "Location", "Microgrid", "Location", "Site", "StringID")
  End Sub

  ''' <summary>Add listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="n">Node that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddNodeHandlers(ByVal n As ILocated)
    ' Add handlers to listen for changes to the item put on the diagram
    ' so the change can be reflected in the diagram
    AddHandler n.ChangedLocation, AddressOf Me.node_ChangedLocation
    UtilFuncs.AddAllAffiliatedValueEvents(Of ucDiagram, ILocated)(n, Me)
  End Sub

  ''' <summary>Remove listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="n">Node that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemoveNodeHandlers(ByVal n As ILocated)
    ' Stop listening for changes to the item put on the diagram
    ' so the change can be reflected in the diagram
    RemoveHandler n.ChangedLocation, AddressOf Me.node_ChangedLocation
    UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucDiagram, ILocated)(n, Me)
  End Sub

  ''' <summary>Add listeners for the line being added to this diagram that could change the diagram</summary>
  ''' <param name="line">Line that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddLineHandlers(ByVal line As Line)
    UtilFuncs.AddAllAffiliatedValueEvents(Of ucDiagram, Line)(line, Me)
    ' Both endpoints share one handler, so a change to either end of the line is handled the
    ' same way.
    AddHandler line.ChangedFirstNode, AddressOf Me.OnLineChangedNode
    AddHandler line.ChangedSecondNode, AddressOf Me.OnLineChangedNode
  End Sub

  ''' <summary>Remove listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="line">Line that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemoveLineHandlers(ByVal line As Line)
    UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucDiagram, Line)(line, Me)
    RemoveHandler line.ChangedFirstNode, AddressOf Me.OnLineChangedNode
    RemoveHandler line.ChangedSecondNode, AddressOf Me.OnLineChangedNode
  End Sub

  ''' <summary>Add listeners for the pipe being added to this diagram that could change the diagram</summary>
  ''' <param name="pipe">Pipe that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddPipeHandlers(ByVal pipe As WaterPipe)
    UtilFuncs.AddAllAffiliatedValueEvents(Of ucDiagram, WaterPipe)(pipe, Me)
    ' As with lines, both pipe endpoints report through one handler.
    AddHandler pipe.ChangedFirstNode, AddressOf Me.OnPipeChangedNode
    AddHandler pipe.ChangedSecondNode, AddressOf Me.OnPipeChangedNode
  End Sub

  ''' <summary>Remove listeners for the node being added to this diagram that could change the diagram</summary>
  ''' <param name="pipe">Pipe that is being added to the diagram</param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemovePipeHandlers(ByVal pipe As WaterPipe)
    UtilFuncs.RemoveAllAffiliatedValueEvents(Of ucDiagram, WaterPipe)(pipe, Me)
    RemoveHandler pipe.ChangedFirstNode, AddressOf Me.OnPipeChangedNode
    RemoveHandler pipe.ChangedSecondNode, AddressOf Me.OnPipeChangedNode
  End Sub

  ''' <summary> Add listeners for the diesel generator being added to this diagram </summary>
  ''' <param name="gen"> diesel generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddDieselGeneratorHandlers(ByVal gen As DieselGenerator)
    ' Generators also get the general node handlers. The matching Remove method must call
    ' RemoveNodeHandlers as well.
    Me.AddNodeHandlers(gen)
    AddHandler gen.AddedTank, AddressOf Me.OnDieselGeneratorAddedTank
    AddHandler gen.RemovedTank, AddressOf Me.OnDieselGeneratorRemovedTank
    ' The generic handler is bound to a specific spec type. The Remove method must use the same
    ' type argument for RemoveHandler to match this delegate.
    AddHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of DieselGeneratorSpec))
  End Sub

  ''' <summary> Remove listeners for the diesel generator being added to this diagram </summary>
  ''' <param name="gen"> diesel generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemoveDieselGeneratorHandlers(ByVal gen As DieselGenerator)
    Me.RemoveNodeHandlers(gen)
    RemoveHandler gen.AddedTank, AddressOf Me.OnDieselGeneratorAddedTank
    RemoveHandler gen.RemovedTank, AddressOf Me.OnDieselGeneratorRemovedTank
    RemoveHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of DieselGeneratorSpec))
  End Sub

  ''' <summary> Add listeners for the propane generator being added to this diagram </summary>
  ''' <param name="gen"> propane generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddPropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
    Me.AddNodeHandlers(gen)
    AddHandler gen.AddedTank, AddressOf Me.OnPropaneGeneratorAddedTank
    AddHandler gen.RemovedTank, AddressOf Me.OnPropaneGeneratorRemovedTank
    AddHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of PropaneGeneratorSpec))
  End Sub

  ''' <summary> Remove listeners for the propane generator being added to this diagram </summary>
  ''' <param name="gen"> propane generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemovePropaneGeneratorHandlers(ByVal gen As PropaneGenerator)
    Me.RemoveNodeHandlers(gen)
    RemoveHandler gen.AddedTank, AddressOf Me.OnPropaneGeneratorAddedTank
    RemoveHandler gen.RemovedTank, AddressOf Me.OnPropaneGeneratorRemovedTank
    RemoveHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of PropaneGeneratorSpec))
  End Sub

  ''' <summary> Add listeners for the natural gas generator being added to this diagram </summary>
  ''' <param name="gen"> natural gas generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub AddNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
    Me.AddNodeHandlers(gen)
    ' Natural gas generators have no tank events, so only node handlers and thermal load changes
    ' are tracked.
    AddHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of NaturalGasGeneratorSpec))
  End Sub

  ''' <summary> Remove listeners for the natural gas generator being added to this diagram </summary>
  ''' <param name="gen"> natural gas generator being added to the diagram </param>
  ''' <remarks></remarks>
  Protected Overridable Sub RemoveNaturalGasGeneratorHandlers(ByVal gen As NaturalGasGenerator)
    Me.RemoveNodeHandlers(gen)
    RemoveHandler gen.ChangedThermalLoad, AddressOf Me.OnGeneratorChangedThermalLoad(Of FossilGenerator(Of NaturalGasGeneratorSpec))
  End Sub

#End Region

End Class
