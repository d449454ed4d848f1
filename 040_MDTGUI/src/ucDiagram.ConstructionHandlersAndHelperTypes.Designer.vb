Option Strict On
Option Explicit On

Imports Common.GUI
Imports Common.GUI.CustomControls
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports Common.Undoing
Imports C1Common.FlexGrid

Partial Public Class ucDiagram
    Inherits MDTUserControl


#Region "Components"

    'Required by the Windows Form Designer

    Protected Friend WithEvents gridSubGrids As C1.Win.C1FlexGrid.C1FlexGrid

#End Region 'Components


#Region "Log Entry Managers"

    'The following are a set of message manager classes that have pre-set properties
    '  for use in showing log entries to the user.  makes code more concise later
    'On the other hand, modifications in one place leads to modifications for
    '  other code dependent on that.

    'show the following message manager if the used is attempting to edit the 
    '  diagram when it should not be able to be edited
    Protected Shared ReadOnly MMReadOnlyDiagram As New LogMessageManager(PROTO_PROVIDER, _
                                                                         LogMessageManager.Style.OK, _
                                                                         New Size(450, 175), Nothing, _
                                                                         "The following messages were reported while attempting to edit the diagram:", _
                                                                         String.Empty, , , , _
                                                                         "Edit Messages")

    'show the following message manager if there are dangling assets that should not be
    '  there, or the user is potentially disconnecting assets
    Protected Shared ReadOnly MMDanglingAssets As New LogMessageManager(PROTO_PROVIDER, _
                                                                        LogMessageManager.Style.OK_CANCEL, _
                                                                        New Size(500, 350), Nothing, String.Empty, _
                                                                        String.Empty, , , , _
                                                                        "Dangling Assets")

    'show if a complex option modification 
    Protected Shared ReadOnly MMDeleteComplex As New LogMessageManager(PROTO_PROVIDER, _
                                                                       LogMessageManager.Style.OK_CANCEL, _
                                                                       New Size(450, 100), Nothing, _
                                                                       "The following messages were reported while attempting to delete an item from a complex option:", _
                                                                       , , , , _
                                                                       "Complex Options")

    'show if there are factor errors when modifying the Site's UnitSystem property
    Protected Shared ReadOnly MMConvertValues As New LogMessageManager(PROTO_PROVIDER, _
                                                                       LogMessageManager.Style.OK_CANCEL, _
                                                                       New Size(450, 100), Nothing, _
                                                                       "The following messages were reported while changing the unit system:", _
                                                                       , , , , _
                                                                       "Unit System Change")

#End Region 'Log Entry Managers


#Region "Fields -- Local Constants"


#Region "Property Descriptions"

    'a simple dictionary to handle the description of paths
    Private Shared ReadOnly PATH_PROP_DESC As Common.Collections.IReadOnlyDictionary(Of String, String) = _
        New Common.Collections.Dictionary(Of String, String) From { _
         {"Node1Col", "The first terminal node of this path"}, _
         {"Node2Col", "The second terminal node of this path"}, _
         {"Priority", "The priority that was automatically assigned to this path based on its normally open state."}, _
         {"IsNormallyOpen", "Whether or not this path is normally open determined by the states of any switches that are on it."}, _
         {"Resistance", "The total resistance of this path computed from all components on it."} _
        }

    'a simple dicitonary to handle the description of voltage areas
    'For now we make it not Read-only b/c some unit conversions involve dynamic property updates
    Private Shared ReadOnly VOLT_AREA_PROP_DESC As Common.Collections.IDictionary(Of String, String) = _
        New Common.Collections.Dictionary(Of String, String)

    Shared Sub New()
        UtilFuncs.AddVoltageColumnDescriptions(VOLT_AREA_PROP_DESC, "area", Nothing)

        MMReadOnlyDiagram.Log = MDT.UtilFuncs.MakeErrorLog("Cannot delete items from a solution diagram.")
    End Sub

#End Region 'Property Descriptions


#Region "Places and Layout"

    'an empty set of layouts
    Private Shared ReadOnly EMPTY_PLOCS As Common.Collections.IReadOnlyDictionary(Of Guid, PointF) = _
        New Common.Collections.Dictionary(Of Guid, PointF)(0)


    Private Shared ReadOnly NULL_LOC As New PointF(-1, -1)

    'the default amount of space between two unrelated nodes
    Private Shared ReadOnly DEF_PAD As New SizeF(20, 20)

#End Region 'Places and Layout


#End Region 'Fields -- Local Constants


#Region "Fields"

    'store the actual GoObjects that are on the screen in this map
    Private ReadOnly _existingGoObjects As New Common.Collections.Dictionary(Of Guid, Northwoods.Go.GoObject)(100)

    Private WithEvents myMicrogrid As Microgrid = Nothing, _
                       mySite As Site = Nothing

    'the configuration that is appropriate for the site that is in this diagram
    Private _upgConfig As SiteUpgradeConfiguration = Nothing

    'store the microgrid and site realizations presently in use here
    Private _mgr As MicrogridRealization = Nothing

    'store a toolstripseparator, usually hidden
    Private ReadOnly _tsSeparator As New ToolStripSeparator()

    Private _neededPortAdjustments As New Common.Collections.List(Of Object)(100)

#Region "Location Data"

    'mmm.  do we store location data and REALLY need the Site too?
    'store other user-settable locations
    Private ReadOnly _userSetLocs As New Common.Collections.Dictionary(Of Guid, PointF)(50)

    'maintains whether the diagram should reset the nodes to their default
    '  locaitons the next time it is rebuilt
    Private _repositionOnRebuild As Boolean = False

#End Region 'Location Data


    'config data for this component
    Private _config As New CustomSavedData

    'maintain the highlighted items here
    Private _findHighlights As IEnumerable(Of Northwoods.Go.GoObject) = Nothing


    'this is needed for getting the mgmt object from the parent control
    Public _currViewMgr As DRANONO.ResultViewManager = Nothing

    Private WithEvents myPRMSets As PRMSettings = Driver.INSTANCE.PRMSettings

    'try to convert the data if this is true
    Private _doPromptConvert As Boolean = True

    Private _hintShown As Boolean = False
    Private WithEvents tmrHint As New Timer

    Private WithEvents tmrSizeit As New Timer

    'remember the default layout
    Private _resetLayout As MDTGoView.LayoutStyle = MDTGoView.LayoutStyle.Tree

#End Region 'Fields


#Region "Constructors"

    Public Sub New()
        InitializeComponent()

        goOverview.Observed = gvDiagram
    End Sub

#End Region 'Constructors

#Region "Mouse Button Handlers"

    Private Sub myMicrogrid_AddedDieselTank(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of DieselTank)) Handles myMicrogrid.AddedDieselTank
        If ShowDieselTanks Then
            NeedsRebuild = True
        End If

        PushUndo(args)
        AddNodeHandlers(args.Item)
    End Sub

    Private Sub myMicrogrid_RemovedDieselTank(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of DieselTank)) Handles myMicrogrid.RemovedDieselTank
        OnRemovedItem(sender, args)
    End Sub

    Private Sub myMicrogrid_AddedPropaneTank(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.AddedPropaneTank
        If ShowPropaneTanks Then
            NeedsRebuild = True
        End If

        PushUndo(args)
        AddNodeHandlers(args.Item)
    End Sub

    Private Sub myMicrogrid_RemovedPropaneTank(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of PropaneTank)) Handles myMicrogrid.RemovedPropaneTank
        OnRemovedItem(sender, args)
    End Sub

    Private Sub mdo_AddedThermalLoad(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad))
        OnAddedItem(sender, args)
    End Sub

    Private Sub mdo_RemovedThermalLoad(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad))
        OnRemovedItem(sender, args)
    End Sub

    Private Sub mdo_AddedNode(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Node))
        OnAddedItem(sender, args)
    End Sub

    Private Sub mdo_RemovedNode(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Node))
        OnRemovedItem(sender, args)
    End Sub

    Private Sub mdo_AddedLine(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Line))
        AddLineHandlers(args.Item)

        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True

        'it is ALWAYS possible that adding a line will imply changes to the realization
        'with looping and such.
        'so there is no conditional on this.
        NeedsRebuild = True

        PushUndo(args)
    End Sub

    Private Sub mdo_RemovedLine(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Line))
        RemoveLineHandlers(args.Item)

        NeedsPathReload = True
        NeedsVoltAreaReload = True
        NeedsSubGridReload = True

        'it is ALWAYS possible that removing a line will imply changes to the realization
        'with looping and such.
        'so there is no conditional on this.
        NeedsRebuild = True

        PushUndo(args)
    End Sub

    Private Sub mdo_AddedSwitch(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of [Switch]))
        OnAddedItem(sender, args)

        'hook the event in the new switch
        AddHandler args.Item.ChangedDefaultState, _
                   AddressOf OnSwitchChangedDefaultState
    End Sub

    Private Sub mdo_RemovedSwitch(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of [Switch]))
        OnRemovedItem(sender, args)

        'unhook the event in the new switch
        RemoveHandler args.Item.ChangedDefaultState, _
                      AddressOf OnSwitchChangedDefaultState
    End Sub

    Private Sub mdo_AddedTransformer(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Transformer))
        OnAddedItem(sender, args)
    End Sub

    Private Sub mdo_RemovedTransformer(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of Transformer))
        OnRemovedItem(sender, args)
    End Sub

    Private Sub mdo_AddedDieselTank(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of DieselTank))
        OnAddedItem(sender, args)
    End Sub

    Private Sub mdo_RemovedDieselTank(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of DieselTank))
        OnRemovedItem(sender, args)
    End Sub

    Private Sub mdo_AddedBusDesignOption(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of BusDesignOption))
        AddBusDesignOptionHandlers(args.Item)
    End Sub

    Private Sub mdo_RemovedBusDesignOption(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of BusDesignOption))
        RemoveBusDesignOptionHandlers(args.Item)
    End Sub

    Private Sub mdo_AddedPropaneTank(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of PropaneTank))
        OnAddedItem(sender, args)
    End Sub

    Private Sub mdo_RemovedPropaneTank(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of PropaneTank))
        OnRemovedItem(sender, args)
    End Sub

    Private Sub myMicrogrid_AddedThermalLoad(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.AddedThermalLoad
        OnAddedItem(sender, args)


    End Sub

    Private Sub myMicrogrid_RemovedThermalLoad(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.RemovedThermalLoad
        OnRemovedItem(sender, args)
    End Sub

    'define what to do when the microgrid adds a node group
    Private Sub myMicrogrid_AddedNodeGroup(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup)) Handles myMicrogrid.AddedNodeGroup
        NeedsRebuild = True
        PushUndo(args)

        AddAllAffiliatedValueEvents(args.Item, Me)
    End Sub
    'define what to do when the microgrid removes a node group
    Private Sub myMicrogrid_RemovedNodeGroup(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of MicrogridNodeGroup)) Handles myMicrogrid.RemovedNodeGroup
        NeedsRebuild = True
        PushUndo(args)

        RemoveAllAffiliatedValueEvents(args.Item, Me)
    End Sub

    'define what to do when the microgrid moves a node group
    Private Sub myMicrogrid_MovedNodeGroup(sender As Microgrid, args As Common.Databinding.MovedListItemWithUndoEventArgs(Of MicrogridNodeGroup)) Handles myMicrogrid.MovedNodeGroup
        NeedsRebuild = True
        PushUndo(args)
    End Sub

    'define what to do when the microgrid adds a node group
    Private Sub mySite_AddedNodeGroup(sender As Site, args As Common.Events.ModifiedListWithUndoEventArgs(Of SiteNodeGroup)) Handles mySite.AddedNodeGroup
        NeedsRebuild = True
        PushUndo(args)

        AddAllAffiliatedValueEvents(args.Item, Me)
    End Sub
    'define what to do when the microgrid removes a node group
    Private Sub mySite_RemovedNodeGroup(sender As Site, args As Common.Events.ModifiedListWithUndoEventArgs(Of SiteNodeGroup)) Handles mySite.RemovedNodeGroup
        NeedsRebuild = True
        PushUndo(args)

        RemoveAllAffiliatedValueEvents(args.Item, Me)
    End Sub

    'define what to do when the microgrid moves a node group
    Private Sub mySite_MovedNodeGroup(sender As Site, args As Common.Databinding.MovedListItemWithUndoEventArgs(Of SiteNodeGroup)) Handles mySite.MovedNodeGroup
        NeedsRebuild = True
        PushUndo(args)
    End Sub

    Private Sub gvDiagram_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles gvDiagram.PropertyChanged
        If _config IsNot Nothing Then
            Select Case e.PropertyName
                Case "DocScale"
                    _config("DocScale") = gvDiagram.DocScale
                Case "DocPosition"
                    _config("DocPosition") = gvDiagram.DocPosition
            End Select
        End If
    End Sub

    Private Shared Function MakeLinkComboEntry(strokeStyle As Northwoods.Go.GoStrokeStyle) As LinkComboEntry
        Return New LinkComboEntry(strokeStyle, LinkComboEntryText(strokeStyle))
    End Function

    Private Shared Function LinkComboEntryText(strokeStyle As Northwoods.Go.GoStrokeStyle) As String
        Select Case strokeStyle
            Case Northwoods.Go.GoStrokeStyle.Bezier : Return "Bezier"
            Case Northwoods.Go.GoStrokeStyle.Line : Return "Line"
            Case Northwoods.Go.GoStrokeStyle.RoundedLine : Return "Rounded Line"
            Case Northwoods.Go.GoStrokeStyle.RoundedLineWithJumpGaps : Return "Rounded Line w/ Jump Gaps"
            Case Northwoods.Go.GoStrokeStyle.RoundedLineWithJumpOvers : Return "Rounded Line w/ Jump Overs"
            Case Else : Return String.Empty
        End Select
    End Function

    'scroll everything into view
    Private Sub tsbZoomFull_Click(sender As Object, e As EventArgs) Handles tsbZoomFull.Click
        ScrollFullGraphIntoView()
    End Sub

    'helper function for set/showing a tab
    Private Sub ShowSet(value As Boolean, tabPage As C1.Win.C1Command.C1DockingTabPage, showGetFunc As Func(Of Boolean))
        Dim isShown As Boolean = showGetFunc.Invoke()

        If value Then
            '... then we should SHOW it
            If Not isShown Then
                cdtProperties.TabPages.Insert(0, tabPage)
            End If
        ElseIf isShown Then
            '... else we should NOT SHOW it
            cdtProperties.TabPages.Remove(tabPage)
        End If
    End Sub

    Private Sub gvDiagram_MouseLeave(sender As Object, e As EventArgs) Handles gvDiagram.MouseLeave
        SetToolTip(String.Empty)
    End Sub

    Private Sub myPRMSets_ChangedPowerflowType(sender As PRMSettings, args As Common.Events.ModifiedValueWithUndoEventArgs(Of PRMSettings.PowerflowTypeEnum)) _
        Handles myPRMSets.ChangedPowerflowType

        ShowVoltageAreasTab = (args.NewValue <> PRMSettings.PowerflowTypeEnum.None)
        ShowPathResistanceColumns = (args.NewValue <> PRMSettings.PowerflowTypeEnum.None)
    End Sub

    'make sure the checkbox gets displayed in the right place in the node locator toolstrip
    Private Sub ckbRTScroll_Move(sender As Object, e As EventArgs) Handles ckbRTScroll.Move
        If ckbRTScroll.Parent IsNot ucNodeFinder Then
            ckbRTScroll.Parent = ucNodeFinder
        End If

        Dim newLeft As Integer = ucNodeFinder.ckbMatchCase.Left
        If ckbRTScroll.Left <> newLeft Then
            ckbRTScroll.Left = newLeft
        End If

        Dim newTop As Integer = ucNodeFinder.ckbMatchCase.Bottom + 10
        If ckbRTScroll.Top <> newTop Then
            ckbRTScroll.Top = newTop
        End If

        Dim newAnchor As AnchorStyles = AnchorStyles.Left Or AnchorStyles.Top
        If ckbRTScroll.Anchor <> newAnchor Then
            ckbRTScroll.Anchor = newAnchor
        End If
    End Sub

#End Region 'Mouse Button Handlers, and other event handlers


#Region "Methods"


    Private Class FeederDragDropMarker
    End Class

    Private Class LoadGenBusDragDropMarker
    End Class

    'uses the FindHighlight color as a background when checked
    Private Class HighlightButtonRenderer
        Inherits ToolStripProfessionalRenderer

        Protected Overrides Sub OnRenderButtonBackground(e As ToolStripItemRenderEventArgs)
            Dim tsb As ToolStripButton = TryCast(e.Item, ToolStripButton)
            If tsb IsNot Nothing AndAlso _
            tsb.CheckOnClick AndAlso _
            tsb.Checked Then
                Dim r As Rectangle = New Rectangle(Point.Empty, tsb.Size)
                e.Graphics.FillRectangle(Brushes.LightYellow, r)
                e.Graphics.DrawRectangle(Pens.Blue, Rectangle.Inflate(r, -1, -1))
            Else
                MyBase.OnRenderButtonBackground(e)
            End If
        End Sub
    End Class

    Private Class ComboEntry
        Public ReadOnly Property DisplayName As String

        Public Overrides Function ToString() As String
            Return DisplayName
        End Function

        Public Sub New(dispName As String)
            Me.DisplayName = dispName
        End Sub
    End Class

    Private Class LinkComboEntry
        Inherits ComboEntry

        Public ReadOnly Property StrokeStyle As Northwoods.Go.GoStrokeStyle

        Public Sub New(strokeTypes As Northwoods.Go.GoStrokeStyle, displayName As String)
            MyBase.New(displayName)
            Me.StrokeStyle = strokeTypes
        End Sub
    End Class

    Private MustInherit Class BasicMatcher
        Implements IStringMatcher

        Public Sub New(mCase As Boolean)
            Me.MatchCase = mCase
        End Sub

        Public ReadOnly Property MatchCase As Boolean

        Public Function Matches(toSearch As String, toFind As String) As Boolean Implements IStringMatcher.Matches
            'if needed, match the case
            If toSearch Is Nothing OrElse _
                toFind Is Nothing Then
                Return False
            Else
                If Not MatchCase Then
                    toSearch = toSearch.ToUpper()
                    toFind = toFind.ToUpper()
                End If

                Return ExecuteMatch(toSearch, toFind)
            End If
        End Function

        Protected MustOverride Function ExecuteMatch(toSearch As String, toFind As String) As Boolean
    End Class

    Private Class ContainsMatcher
        Inherits BasicMatcher

        Public Sub New(mCase As Boolean)
            MyBase.New(mCase)
        End Sub

        Protected Overrides Function ExecuteMatch(toSearch As String, toFind As String) As Boolean
            Return toSearch.Contains(toFind)
        End Function
    End Class

    Private Class BeginsWithMatcher
        Inherits BasicMatcher

        Public Sub New(mCase As Boolean)
            MyBase.New(mCase)
        End Sub

        Protected Overrides Function ExecuteMatch(toSearch As String, toFind As String) As Boolean
            Return toSearch.StartsWith(toFind)
        End Function
    End Class

    Private Class EndsWithMatcher
        Inherits BasicMatcher

        Public Sub New(mCase As Boolean)
            MyBase.New(mCase)
        End Sub

        Protected Overrides Function ExecuteMatch(toSearch As String, toFind As String) As Boolean
            Return toSearch.EndsWith(toFind)
        End Function
    End Class

    Private Class WholeWordMatcher
        Inherits BasicMatcher

        Public Sub New(mCase As Boolean)
            MyBase.New(mCase)
        End Sub

        Protected Overrides Function ExecuteMatch(toSearch As String, toFind As String) As Boolean
            Return toSearch = toFind
        End Function
    End Class

    'define a class that will wrap this.  Not very useful except for the typer...
    'All sites extend the Microgrid as they do now...
    Private Class GridWaterNetPropertyWrapper
        Implements ISitePropertyProvider


        Private _Microgrid As Microgrid

        Public Property Microgrid As Microgrid
            Get
                Return _Microgrid
            End Get
            Set(value As Microgrid)
                _Microgrid = value
            End Set
        End Property

        Public Sub LoadPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing) Implements ISitePropertyProvider.LoadPropertyEntries
            If Microgrid IsNot Nothing Then Microgrid.LoadPropertyEntries(pe, sr)
        End Sub

        Public Sub LoadSinglePropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
            If Microgrid IsNot Nothing Then Microgrid.LoadPropertyEntries(pe, sr)
        End Sub

        Public Sub LoadBothPropertyEntries(pe As PropertyEntry, Optional sr As SiteRealization = Nothing)
            Dim mgPE As PropertyEntry = pe.AddSubProperty("Microgrid", Microgrid, "", "", Nothing, Nothing, Nothing)

            Microgrid.LoadPropertyEntries(mgPE, Nothing)
        End Sub
    End Class

#End Region 'Methods

    Private Sub tsbZoomWaterNet_Click(sender As Object, e As EventArgs) Handles tsbZoomWaterNet.Click
        ScrollWaterNetworkIntoView()
    End Sub

    Private Sub tsbZoomMicrogrid_Click(sender As Object, e As EventArgs) Handles tsbZoomMicrogrid.Click
        ScrollMicrogridIntoView()
    End Sub

    Private Sub gridVoltageAreas_VisibleChanged(sender As Object, e As EventArgs) Handles gridVoltageAreas.VisibleChanged
        If gridVoltageAreas.Visible Then
            'make this look good
            UtilFuncs.MergeAndFormatVoltageCells(gridVoltageAreas, "RealVoltage", "ReactiveVoltage")

            gridVoltageAreas.Cols(1).Caption = "Voltage"
        End If
    End Sub

    Private Sub tmrSizeit_Tick(sender As Object, e As EventArgs) Handles tmrSizeit.Tick
        ' Mono's tool strip panel does not bound its strips, so each is bounded by the panel, and
        ' what does not fit goes to its overflow button.
        tsHighlights.MaximumSize = tscDiagram.LeftToolStripPanel.Size
        tsWaterNodes.MaximumSize = tscDiagram.LeftToolStripPanel.Size
        tsHighlights.PerformLayout()
        tsWaterNodes.PerformLayout()

        tmrSizeit.Stop()
    End Sub

    Private Sub tmrHint_Tick(sender As Object, e As EventArgs) Handles tmrHint.Tick
        ShowBusHint()
        tmrHint.Stop()
        tmrHint = Nothing
    End Sub

    Private Sub mySite_AddedModel(sender As DRANONO.SystemOfSystems, args As Common.Events.ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.AddedModel
        If TypeOf args.Item Is WaterNetwork Then
            NeedsRebuild = True
        End If
    End Sub

    Private Sub mySite_RemovedModel(sender As DRANONO.SystemOfSystems, args As Common.Events.ModifiedListWithUndoEventArgs(Of DRANONO.Model)) Handles mySite.RemovedModel
        'check to see if the removed model is the one we have
        If args.Item Is myMicrogrid Then
            Initialize(Nothing)
        End If
    End Sub

    Private Sub cmsItemSelectSubGridItems_Click(sender As Object, e As EventArgs) Handles cmsItemSelectSubGridItems.Click
        'determine what microgrids to show the user
        Dim row As Integer = gridSubGrids.Row
        Dim rowColl As C1.Win.C1FlexGrid.RowCollection = gridSubGrids.Rows
        Dim fixed As Integer = rowColl.Fixed

        'only do the rest if the row is valid
        If row >= fixed AndAlso row < rowColl.Count Then
            Dim g As Microgrid.Graph = _
                TryCast(rowColl(row).UserData, Microgrid.Graph)

            If g IsNot Nothing Then
                SelectGraphItems(g)
            End If
        End If
    End Sub

    Private Sub cmsItemSelectVoltAreaItems_Click(sender As Object, e As EventArgs) Handles cmsItemSelectVoltAreaItems.Click
        'determine what microgrids to show the user
        Dim row As Integer = gridVoltageAreas.Row
        Dim rowColl As C1.Win.C1FlexGrid.RowCollection = gridVoltageAreas.Rows
        Dim fixed As Integer = rowColl.Fixed

        'only do the rest if the row is valid
        If row >= fixed AndAlso row < rowColl.Count Then
            Dim va As VoltageArea = _
                gridVoltageAreas.GetBoundRowItem(Of VoltageArea)(row)

            If va IsNot Nothing Then
                SelectVoltageAreaItems(va)
            End If
        End If
    End Sub

    Private Sub cmsItemSelectPathItems_Click(sender As Object, e As EventArgs) Handles cmsItemSelectPathItems.Click
        'determine what microgrids to show the user
        Dim row As Integer = gridPaths.Row
        Dim rowColl As C1.Win.C1FlexGrid.RowCollection = gridPaths.Rows
        Dim fixed As Integer = rowColl.Fixed

        'only do the rest if the row is valid
        If row >= fixed AndAlso row < rowColl.Count Then
            Dim p As Path = _
                gridPaths.GetBoundRowItem(Of Path)(row)

            If p IsNot Nothing Then
                SelectPathItems(p)
            End If
        End If
    End Sub

#Region "Highlight Code"

    Private Sub tsMenuItemSelectAll_Click(sender As Object, e As EventArgs) Handles tsMenuItemSelectAll.Click
        gvDiagram.SelectAll()
    End Sub

    Private Sub tsMenuItemSelectPower_Click(sender As Object, e As EventArgs) Handles tsMenuItemSelectPower.Click
        gvDiagram.Selection.Clear()
        gvDiagram.Selection.AddRange(GetAllMicrogridAssets(False))
    End Sub

    Private Sub tsMenuItemSelectWater_Click(sender As Object, e As EventArgs) Handles tsMenuItemSelectWater.Click

    End Sub

#End Region 'Highlight Code

#Region "Actual Selection Code"

    Private Sub ucDiagram_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        tmrSizeit.Start()
    End Sub

#End Region 'Actual Selection Code

    Private Sub PushUndo(args As Common.Events.UndoPackEventArgs)
        PushUndo(args.UndoPack)
    End Sub

    'push the specified undo pack to the stack, do NOT blindly throw an exception
    '  if the pack is null
    Private Sub PushUndo(undos As IUndoPack)
        If UndoStack IsNot Nothing Then
            UndoStack.Push(undos)
        End If
    End Sub

    Private Sub SelectGraphItems(g As Microgrid.Graph)
        SelectItems(GetGoObjects(g))
    End Sub

    Private Sub SelectItems(goObjs As Common.Collections.ICollection(Of Northwoods.Go.GoObject), Optional inclTanks As Boolean = True)
        Dim goObjsToSelect As New Northwoods.Go.GoCollection

        For Each goObj In goObjs
            goObjsToSelect.Add(goObj)

            If inclTanks Then
                'see if it has tanks
                Dim dieselGenDiagramNode As DieselGeneratorDiagramNode = TryCast(goObj, DieselGeneratorDiagramNode)
                If dieselGenDiagramNode IsNot Nothing Then
                    'this is a diesel gen

                    Dim DieselGen As DieselGenerator = dieselGenDiagramNode.DieselGenerator

                    For Each tank In DieselGen.Tanks
                        'add all the tanks too
                        Dim tankGoObj As Northwoods.Go.GoObject = FindGoObject(tank)
                        If tankGoObj IsNot Nothing Then
                            goObjsToSelect.Add(tankGoObj)
                        End If
                    Next
                Else
                    'this is possibly a propane gen
                    Dim propaneGenDiagramNode As PropaneGeneratorDiagramNode = TryCast(goObj, PropaneGeneratorDiagramNode)
                    If propaneGenDiagramNode IsNot Nothing Then
                        'this is a propane gen

                        Dim PropaneGen As PropaneGenerator = propaneGenDiagramNode.PropaneGenerator

                        For Each tank In PropaneGen.Tanks
                            'add all the tanks too
                            Dim tankGoObj As Northwoods.Go.GoObject = FindGoObject(tank)
                            If tankGoObj IsNot Nothing Then
                                goObjsToSelect.Add(tankGoObj)
                            End If
                        Next
                    End If
                End If
            End If
        Next

        gvDiagram.Selection.AddRange(goObjsToSelect)
        gvDiagram.Focus()
    End Sub

    Private Sub SelectVoltageAreaItems(va As VoltageArea)
        SelectItems(GetGoObjects(va))
    End Sub

    Private Sub SelectPathItems(p As Path)
        SelectItems(GetGoObjects(p))
    End Sub

End Class
