' Exposes the diagram control's display options and deferred-work flags, and scrolls model items
' into view. The Needs* properties only store flags in backing fields, so a caller records pending
' work (rebuild, path, voltage-area, sub-grid or variable-summary reloads, error checks) without
' doing it here. The Show* properties read and write the visibility of the control's panels and
' toolstrips; two of them then re-lay out the command dock. Each scroll method turns a model
' object into the diagram objects that draw it, unions their bounds, and scrolls that rectangle
' into view with padding at medium speed.
#Region " Imports "

Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports C1.Win.C1Command
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports Microsoft.VisualBasic.ApplicationServices
Imports Northwoods.Go
Imports DRANONO
Imports DRANONO.TMOPersistency
Imports DRANONO.UI.Controls
Imports MDT.GUI.My.Resources
#End Region

Partial Public Class ucDiagram
  Inherits MDTUserControl

#Region " Class Members "

  ' flag for when hint was shown so we don't keep showing it

#End Region

  ''' <summary>
  ''' WithEvents lets handlers elsewhere in the class bind to these menu items, context menus, the
  ''' sub-grid tab page and the refresh button through Handles clauses.
  ''' </summary>
  Protected Friend WithEvents tsMenuItemSelectWater As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents ToolStripSeparator16 As System.Windows.Forms.ToolStripSeparator
  Protected Friend WithEvents cdtpSubGrids As C1.Win.C1Command.C1DockingTabPage
  Protected Friend WithEvents btnRefreshSubGrids As System.Windows.Forms.Button

  Protected Friend WithEvents cmsSelectSubGrid As System.Windows.Forms.ContextMenuStrip
  Protected Friend WithEvents cmsItemSelectSubGridItems As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents cmsSelectVoltArea As System.Windows.Forms.ContextMenuStrip
  Protected Friend WithEvents cmsItemSelectVoltAreaItems As System.Windows.Forms.ToolStripMenuItem
  Protected Friend WithEvents cmsSelectPath As System.Windows.Forms.ContextMenuStrip
  Protected Friend WithEvents cmsItemSelectPathItems As System.Windows.Forms.ToolStripMenuItem

  ''' <summary>
  ''' Browsable(False) hides the flag from the designer's property grid. The setter only records the
  ''' request and does no work itself.
  ''' </summary>
  <Browsable(False)>
  Public Property NeedsPathErrorChecks As Boolean
    Get
      Return _NeedsPathErrorChecks
    End Get
    Set(value As Boolean)
      _NeedsPathErrorChecks = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsVoltageAreaErrorChecks As Boolean
    Get
      Return _NeedsVoltageAreaErrorChecks
    End Get
    Set(value As Boolean)
      _NeedsVoltageAreaErrorChecks = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsVariableSummaryReload As Boolean
    Get
      Return _NeedsVariableSummaryReload
    End Get
    Set(value As Boolean)
      _NeedsVariableSummaryReload = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsPropertyListReset As Boolean
    Get
      Return _NeedsPropertyListReset
    End Get
    Set(value As Boolean)
      _NeedsPropertyListReset = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsRebuild As Boolean
    Get
      Return _NeedsRebuild
    End Get
    Set(value As Boolean)
      _NeedsRebuild = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsPathReload As Boolean
    Get
      Return _NeedsPathReload
    End Get
    Set(value As Boolean)
      _NeedsPathReload = value
    End Set
  End Property

  <Browsable(False)>
  Public Property NeedsVoltAreaReload As Boolean
    Get
      Return _NeedsVoltAreaReload
    End Get
    Set(value As Boolean)
      _NeedsVoltAreaReload = value
    End Set
  End Property

  Public Property NeedsSubGridReload As Boolean
    Get
      Return _NeedsSubGridReload
    End Get
    Set(value As Boolean)
      _NeedsSubGridReload = value
    End Set
  End Property

  Public Property NeedScrollFullView As Boolean
    Get
      Return _NeedScrollFullView
    End Get
    Set(value As Boolean)
      _NeedScrollFullView = value
    End Set
  End Property

  ''' <summary>
  ''' The getter reads the live grid visibility rather than a stored field. The setter also writes
  ''' the ShowGrid configuration entry so the choice persists; with no configuration attached, only
  ''' the view changes.
  ''' </summary>
  Public Property ShowDiagramGrid As Boolean
    Get
      Return gvDiagram.Grid.Visible
    End Get
    Set(value As Boolean)
      gvDiagram.Grid.Visible = value
      If _config IsNot Nothing Then _config.ConfigurationEntry("ShowGrid") = value
    End Set
  End Property

  Public Property ShowHighlightToolstrip As Boolean
    Get
      Return tsHighlights.Visible
    End Get
    Set(value As Boolean)
      tsHighlights.Visible = value
    End Set
  End Property

  Public Property ShowOverview As Boolean
    Get
      Return cdtpOverview.Visible
    End Get
    Set(value As Boolean)
      cdtpOverview.Visible = value
      ' Only ShowOverview and ShowProperties re-lay out the dock after a visibility change; the
      ' other Show* properties just toggle the control.
      ManageCommandDock()
    End Set
  End Property

  Public Property ShowProperties As Boolean
    Get
      Return cdtProperties.Visible
    End Get
    Set(value As Boolean)
      cdtProperties.Visible = value
      ManageCommandDock()
    End Set
  End Property

  Public Property ShowControls As Boolean
    Get
      Return ccdControls.Visible
    End Get
    Set(value As Boolean)
      ccdControls.Visible = value
    End Set
  End Property

  Public Property ShowMainToolstrip As Boolean
    Get
      Return tsMain.Visible
    End Get
    Set(value As Boolean)
      tsMain.Visible = value
    End Set
  End Property

  Public Property ShowDependencyPanel As Boolean
    Get
      Return ccdDeps.Visible
    End Get
    Set(value As Boolean)
      ccdDeps.Visible = value
    End Set
  End Property

  ''' <summary>
  ''' Shows the hint at most once per control instance. A non-empty microgrid marks the hint as
  ''' shown, so it stays suppressed even if the grid is later emptied. With no microgrid loaded,
  ''' nothing happens and the flag is left unset, so the hint can still appear on a later call.
  ''' </summary>
  Public Sub ShowBusHint()
    If myMicrogrid Is Nothing Then Exit Sub
    If Not myMicrogrid.IsEmpty Then
      _hintShown = True
    End If
    If Not _hintShown Then
      ' The tooltip is anchored just below the bottom-left corner of the bus highlight button
      ' inside the highlights toolstrip.
      cstHints.Show("<p style=""font-size:18px;""><b>Try starting with a Bus!</b></p><b>* </b>Click with the mouse and drag onto the diagram", tsHighlights, New Point(tsbHighlightBusses.Bounds.Left, tsbHighlightBusses.Bounds.Bottom), 10000)
      _hintShown = True
    End If
  End Sub

  <Browsable(False)>
  Public Property CurrentViewManager As ResultViewManager
    Get
      Return _currViewMgr
    End Get
    Set(value As ResultViewManager)
      ' Pushing the manager into the property grid keeps both working with the same instance.
      _currViewMgr = value
      pgProperties.ViewManager = _currViewMgr
    End Set
  End Property

  Public Sub ResetDiagram(Optional reposition As Boolean = False)
    ' Nothing is rebuilt here; the call only records the request. A later call with the default
    ' False overwrites an earlier True before the rebuild runs.
    _repositionOnRebuild = reposition
    NeedsRebuild = True
  End Sub
  Public Sub ScrollPathIntoView(pth As Path)

    Dim gos As Common.Collections.ICollection(Of GoObject) = GetGoObjects(pth)
    ' If the path has no drawn objects, the count check skips the call and leaves the view
    ' unchanged.
    If gos.Count > 0 Then ScrollRectIntoView(ComputeBounds(gos), DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)

  End Sub
  Public Sub ScrollVoltageAreaIntoView(va As VoltageArea)

    Dim gos As Common.Collections.ICollection(Of GoObject) = GetGoObjects(va)
    If gos.Count > 0 Then ScrollRectIntoView(ComputeBounds(gos), DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)

  End Sub

  Public Sub ScrollGraphIntoView(g As Microgrid.Graph)

    Dim gos As Common.Collections.ICollection(Of GoObject) = GetGoObjects(g)
    If gos.Count > 0 Then ScrollRectIntoView(ComputeBounds(gos), DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)

  End Sub

  ''' <summary>
  ''' Uses the single object's own bounds, with no ComputeBounds step; Nothing is ignored.
  ''' </summary>
  Public Sub ScrollItemIntoView(ByVal item As Northwoods.Go.GoObject)

    If item Is Nothing Then Exit Sub
    ScrollRectIntoView(item.Bounds, DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)

  End Sub

  Public Sub ScrollSelectionIntoView()

    Dim sel As GoSelection = gvDiagram.Selection
    ' An empty selection leaves the view as it is.
    If sel.Count <= 0 Then Exit Sub
    ScrollRectIntoView(ComputeBounds(sel), DEF_PAD, ViewSizeAndScroller.SpeedEnum.Medium)

  End Sub

  ''' <summary>
  ''' Delegates to the design-option selector so every caller draws colors from its one sequence.
  ''' </summary>
  Public Function GetNextComplexOptionColor() As Color
    Return ucDesOptSelector.GetNextComplexOptionColor()
  End Function

End Class
