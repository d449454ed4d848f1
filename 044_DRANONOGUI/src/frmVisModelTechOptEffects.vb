' Displays, in a tree grid, one chart per technology suboption of a model, grouped under option
' rows for the model's local options followed by its shared options. RebuildGrid is the single
' path that fills the grid: it detaches every hosted chart, truncates the grid to its fixed rows
' and calls LoadRowsFor for each option list. Model, option and suboption events all lead back to
' RebuildGrid or a row repaint, so listeners must be added and removed in pairs. The _hosted list
' is shared state that rebuilding, closing and scroll syncing all walk.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports DRANONO.GUI.Controls
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1Common.FlexGrid
Imports Common.Entities
Imports Common.Identified
Imports Common.Events

''' <summary>Form to display a set of ucTechOptEffectsPlots for a TMO Model 
''' </summary>
Partial Public Class frmVisModelTechOptEffects
    Inherits TMOModelForm


#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so that renaming the entity refreshes the caption, and setting it to
    ''' Nothing on close drops that handler.
    ''' </summary>
    Private WithEvents myEntity As IEntity
    ''' <summary>
    ''' The three toolbar buttons are created in OnLoad at run time, not by the designer, so their
    ''' Handles clauses only fire once OnLoad has assigned them.
    ''' </summary>
    Protected Friend WithEvents tsbExpandAll As ToolStripButton
    Protected Friend WithEvents tsbCollapseAll As ToolStripButton
    Protected Friend WithEvents tsbToggleShowAll As ToolStripButton


#End Region  'Properties

#Region "Data Testing"

#Region "Create a ModelDataTester - Allows users to double-check data"

    ''' <summary>
    ''' The data-tester chain runs GetModelDataTester, then this factory, then MyModelDataTester,
    ''' whose TestEntry passes its own Model to the shared Test.
    ''' </summary>
    Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function
    Private Class MyModelDataTester
        Inherits ModelDataTester
        Public Shared Function Test(ByVal m As Model) As Common.Logging.Log
            ' Returns a new Log without reading the model.
            Return New Common.Logging.Log
        End Function
        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry, mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return Test(Me.Model)
        End Function
        Public Sub New(ByVal m As Model)
            MyBase.New(m)
        End Sub
    End Class
    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

#End Region

#End Region

#Region "Population Procedures"

    ''' <summary>
    ''' Holds one manager per hosted chart, in the order the rows were added; RebuildGrid and
    ''' OnFormClosed detach and clear it.
    ''' </summary>
    Private ReadOnly _hosted As New Common.Collections.LinkedList(Of HostedControlManager(Of ucTechOptEffectsPlot))
    Public Sub RebuildGrid()
        For Each hosted As HostedControlManager(Of ucTechOptEffectsPlot) In _hosted
            ' Charts are detached before the rows are removed so that none is left hosted on a row
            ' that no longer exists.
            hosted.Detach()
        Next
        _hosted.Clear()
        ' Cutting the count back to the fixed rows keeps the header row and deletes every data
        ' row.
        gridEffects.Rows.Count = gridEffects.Rows.Fixed
        ' Local options are loaded before shared ones, so they always sit above them in the grid.
        LoadRowsFor(myModel.LocalTechnologyOptions)
        LoadRowsFor(myModel.SharedTechnologyOptions)
    End Sub
#End Region

#Region "On-Form Closed"

    ''' <summary>Raised when this Form Loads.  Fills the Options tree-list with suboptions
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            Me.tsbExpandAll = New ToolStripButton With {
                .Image = My.Resources.TreeExpandAll,
                .ImageTransparentColor = Color.Magenta,
                .ToolTipText = "Expand All Options"}
            Me.tsbCollapseAll = New ToolStripButton With {
                .Image = My.Resources.TreeCollapseAll,
                .ImageTransparentColor = Color.Magenta,
                .ToolTipText = "Collapse All Options"}
            Me.tsbToggleShowAll = New ToolStripButton With {
                .Image = My.Resources.ShowAllCommentsHS,
                .ImageTransparentColor = Color.White,
                .ToolTipText = "Toggle Show Only Effective"}

            With Me.tsMain.Items
                ' Places five new items ahead of the toolbar's last two, e.g. with 6 items n = 4,
                ' the new items take indices 4 to 8 and the old items 4 and 5 move to 9 and 10.
                ' The toolbar needs at least two items, or n is negative and Insert throws.
                Dim n As Integer = .Count - 2
                .Insert(n + 0, New ToolStripSeparator)
                .Insert(n + 1, Me.tsbExpandAll)
                .Insert(n + 2, Me.tsbCollapseAll)
                .Insert(n + 3, New ToolStripSeparator)
                .Insert(n + 4, Me.tsbToggleShowAll)
            End With

            ' Raises the header row to 35 so the caption set by ManageCaption fits.
            gridEffects.Rows(0).Height = 35

            ManageCaption()

            RebuildGrid()
        End If
    End Sub

    ''' <summary>Raised after This Form closes.  Sets myEntity to Nothing and clears my HAdler
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        For Each hosted As HostedControlManager(Of ucTechOptEffectsPlot) In _hosted
            hosted.Detach()
        Next
        _hosted.Clear()
        MyBase.OnFormClosed(e)
        myEntity = Nothing
    End Sub

#End Region  'Load / Close

#Region " Menu Item Procedures "
    ''' <summary>
    ''' LoadRowsFor calls this once per suboption and hosts whatever it returns; this base version
    ''' returns Nothing, so the plot comes from an override.
    ''' </summary>
    Protected Overridable Function BuildEffectsPlot(ByVal forSubOpt As TechnologySuboption) As ucTechOptEffectsPlot
        Return Nothing
    End Function

    Protected Function ManageCaption() As String
        ' The caption goes on the first non-fixed column, which is the column that holds the
        ' hosted charts.
        Dim c As C1.Win.C1FlexGrid.Column = gridEffects.Cols(gridEffects.Cols.Fixed)
        c. _
            Caption = "Suboption Effects on " & Common.Entities.UtilFuncs.TypeNameUpper(myEntity, "{0} ""{1}""") & "."
        Return c.Caption
    End Function
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "VisualizeSuboptionEffects.html"
        End Get
    End Property

#End Region  'Menu item procedures

#Region "Event Handlers & Support"

    Protected Overrides Sub AddModelListeners()
        MyBase.AddModelListeners()
        If myModel IsNot Nothing Then
            ' Local and shared options are walked separately because each list has its own element
            ' type; both pass through the same AddOptionListeners.
            For Each tecOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                AddOptionListeners(tecOpt)
            Next
            For Each tecOpt As SharedModelTechnologyOption In myModel.SharedTechnologyOptions
                AddOptionListeners(tecOpt)
            Next
        End If
    End Sub
    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()
        If myModel IsNot Nothing Then
            For Each tecOpt As ModelTechnologyOption In myModel.LocalTechnologyOptions
                RemoveOptionListeners(tecOpt)
            Next
            For Each tecOpt As SharedModelTechnologyOption In myModel.SharedTechnologyOptions
                RemoveOptionListeners(tecOpt)
            Next
        End If
    End Sub

    Private Sub LoadRowsFor(Of OptT As ModelTechnologyOption)(ByVal opts As Common.Collections.IReadOnlyCollection(Of OptT))
        ' ix follows the grid index of the next row to be added, and it must stay equal to that
        ' index because the chart's host manager is tied to row ix.
        Dim ix As Integer = gridEffects.Rows.Count
        gridEffects.BeginUpdate()
        Dim ms As CellStyle = gridEffects.Styles("OptionRow")
        For Each tecOpt As OptT In opts
            ' Option rows are level-0 tree nodes holding the option itself in column 0, and get
            ' the "OptionRow" style for both the row and its first cell.
            With gridEffects.AddNodeRow(0)
                .Item(0) = tecOpt
                .Height = 27
                .Style = ms
                gridEffects.SetCellStyle(ix, 0, ms)
                ix += 1
                For Each subOpt As TechnologySuboption In tecOpt.Suboptions
                    Dim chart As ucTechOptEffectsPlot = BuildEffectsPlot(subOpt)
                    ' With show-all off, a suboption whose chart shows no effects gets no row, and
                    ' ix is not advanced because no row was added.
                    If Not _showAll AndAlso Not chart.ShowsEffects Then Continue For
                    With gridEffects.AddNodeRow(1)
                        ' Binds the chart to row ix, column 1; the row height is set to 200 to
                        ' match the 200 passed here.
                        Dim hosted As New HostedControlManager(Of ucTechOptEffectsPlot)(gridEffects, chart, ix, 1, 1, 1, 200)
                        AddHandler chart.Chart.Scroll, AddressOf chart_UserScroll
                        _hosted.AddLast(hosted)
                        .Item(0) = subOpt
                        .Height = 200
                    End With
                    ix += 1
                Next
            End With
        Next
        ' Sizes column 0 to the longest option or suboption name once all rows are in place.
        gridEffects.AutoSizeCol(0)
        gridEffects.EndUpdate()
    End Sub

    Private Sub myEntity_ChangedStringID(ByVal who As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String)) Handles myEntity.ChangedStringID
        ManageCaption()
    End Sub
    Private Sub gridItem_ChangedStringID(ByVal who As IStringIdentified, ByVal args As ModifiedValueWithUndoEventArgs(Of String))
        With gridEffects.Rows
            ' Finds the row or rows whose column 0 holds this exact object by reference and
            ' repaints them so the new name shows.
            For n As Integer = .Fixed To .Count - 1
                If gridEffects(n, 0) Is who Then .Item(n).Invalidate()
            Next
        End With
    End Sub
    Private Sub myModel_RemovedTechnologyOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.RemovedTechnologyOption
        ' The grid is rebuilt first, then listeners for the removed option are detached, so it
        ' stops raising events to this form.
        RebuildGrid()
        RemoveOptionListeners(args.Item)
    End Sub
    Private Sub myModel_AddedTechnologyOption(ByVal who As Model, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologyOption)) Handles myModel.AddedTechnologyOption
        RebuildGrid()
        AddOptionListeners(args.Item)
    End Sub
    Private Sub tecOpt_AddedSuboption(ByVal who As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        RebuildGrid()
        AddSuboptionListeners(args.Item)
    End Sub
    Private Sub tecOpt_RemovedSuboption(ByVal who As ModelTechnologyOption, ByVal args As ModifiedListWithUndoEventArgs(Of ModelTechnologySuboption))
        RebuildGrid()
        RemoveSuboptionListeners(args.Item)
    End Sub

    ''' <summary>
    ''' Does nothing for Nothing; otherwise hooks the option's suboption add/remove and rename
    ''' events, and the rename event of each current suboption.
    ''' </summary>
    Private Sub AddOptionListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt Is Nothing Then Exit Sub
        AddHandler tecOpt.AddedSuboption, AddressOf tecOpt_AddedSuboption
        AddHandler tecOpt.RemovedSuboption, AddressOf tecOpt_RemovedSuboption
        AddHandler tecOpt.ChangedStringID, AddressOf gridItem_ChangedStringID
        AddAllSuboptionListeners(tecOpt)
    End Sub
    ''' <summary>
    ''' Mirrors AddOptionListeners handler for handler so that each AddHandler has a matching
    ''' RemoveHandler.
    ''' </summary>
    Private Sub RemoveOptionListeners(ByVal tecOpt As ModelTechnologyOption)
        If tecOpt Is Nothing Then Exit Sub
        RemoveHandler tecOpt.AddedSuboption, AddressOf tecOpt_AddedSuboption
        RemoveHandler tecOpt.RemovedSuboption, AddressOf tecOpt_RemovedSuboption
        RemoveHandler tecOpt.ChangedStringID, AddressOf gridItem_ChangedStringID
        RemoveAllSuboptionListeners(tecOpt)
    End Sub

    Private Sub AddSuboptionListeners(ByVal subOpt As ModelTechnologySuboption)
        If subOpt Is Nothing Then Exit Sub
        AddHandler subOpt.ChangedStringID, AddressOf gridItem_ChangedStringID
    End Sub
    Private Sub AddAllSuboptionListeners(ByVal ofOpt As ModelTechnologyOption)
        For Each subOpt As ModelTechnologySuboption In ofOpt.Suboptions
            AddSuboptionListeners(subOpt)
        Next
    End Sub
    Private Sub RemoveSuboptionListeners(ByVal subOpt As ModelTechnologySuboption)
        If subOpt Is Nothing Then Exit Sub
        RemoveHandler subOpt.ChangedStringID, AddressOf gridItem_ChangedStringID
    End Sub
    Private Sub RemoveAllSuboptionListeners(ByVal ofOpt As ModelTechnologyOption)
        For Each subOpt As ModelTechnologySuboption In ofOpt.Suboptions
            RemoveSuboptionListeners(subOpt)
        Next
    End Sub
    Private Sub tsbExpandAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbExpandAll.Click
        gridEffects.ExpandAllTreeNodes(True)
    End Sub

    Private Sub tsbCollapseAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbCollapseAll.Click
        gridEffects.CollapseAllTreeNodes(True)
    End Sub

    ''' <summary>
    ''' Starts True, so every suboption is shown; the toolbar button flips it and rebuilds the grid.
    ''' </summary>
    Private _showAll As Boolean = True
    Private Sub tsbToggleShowAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbToggleShowAll.Click
        _showAll = Not _showAll
        RebuildGrid()
    End Sub

    Private Sub chart_UserScroll(ByVal who As Object, ByVal e As ScrollEventArgs)
        ' Only horizontal scrolling is mirrored: the new position of the scrolled chart is copied
        ' to the X-axis scroll bar of every other hosted chart, and the chart that raised the
        ' event is skipped.
        If e.ScrollOrientation = ScrollOrientation.HorizontalScroll Then
            Dim n As Integer = e.NewValue
            For Each hosted As HostedControlManager(Of ucTechOptEffectsPlot) In _hosted
                Dim chart As C1Chart = hosted.HostedControl.Chart
                If who IsNot chart Then chart.ChartArea.AxisX.ScrollBar.Value = n
            Next
        End If
    End Sub

#End Region  'Event Handlers

#Region " Constructors / Destructor "

    ''' <summary>
    ''' Builds only the components; myEntity stays Nothing.
    ''' </summary>
    Protected Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal ent As IEntity, ByVal model As Model, ByVal parent As Form, ByVal utils As Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
        ' The entity is stored after InitializeComponent; OnLoad later uses it to build the
        ' caption.
        myEntity = ent
    End Sub
#End Region  'Constructors / Destructor

End Class
