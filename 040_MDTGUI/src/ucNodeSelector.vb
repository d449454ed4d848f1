' Shows a microgrid's equipment as a tree in a FlexGrid drop-down, with a "Selected" check column
' for picking one item or several. Setting Microgrid, IncludedDesignOptions or any Include flag
' calls RebuildNodeGrid, which clears the data rows and writes them again in a fixed order: the
' microgrid label, nodes, busses with their equipment, switches, transformers, then design-option
' sections. Event handlers on the microgrid, its busses and the included design options rebuild
' the whole grid on every add or remove. The _selections set holds the chosen items: each row's
' check is copied from it, and gridNodes_CellChecked writes user checks back to it and then
' re-syncs every row. The filter menu narrows the tree to a single category, and while exactly one
' category is included the section label rows are left out.
Imports System.ComponentModel
Imports Common
Imports Common.Collections
Imports Common.Concurrency
Imports Common.Databinding
Imports Common.Events
Imports Common.Structures
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid

''' <summary>
''' Control grid for selecting a single Node or Multiple Nodes from a Microgrid.
''' </summary>
''' <remarks></remarks>
Public Class ucNodeSelector
    Inherits C1.Win.C1Input.DropDownForm
    ''' <summary>
    ''' Each member's ordinal is an index into the _includeBools bit array. None also serves as
    ''' GetOnlyIncludedItems' answer when no single category is isolated, and GetOnlyIncludedItems
    ''' skips both None and WaterPumps when counting.
    ''' </summary>
    Private Enum IncludeBools
        Transformers
        Nodes
        Busses
        Switches
        DieselGenerators
        PropaneGenerators
        NaturalGasGenerators
        WindGenerators
        HydroGenerators
        SolarGenerators
        Batteries
        Inverters
        UPSs
        LoadSections
        WaterPumps
        None
    End Enum
    ''' <summary>
    ''' Only gridNodes_CellChecked reads this: in Single mode checking an item first clears the set,
    ''' so the new item replaces any earlier one; in Multiple mode it is added alongside.
    ''' </summary>
    Public Enum SelectionModeEnum
        [Single]
        Multiple
    End Enum


    ''' <summary>
    ''' Holds the label styles for tree depths 0 and 1, in depth order, as created by the
    ''' constructor. GetRowStyle indexes it by depth and falls back to the "Italic" style beyond it.
    ''' </summary>
    Private ReadOnly _rowStyles As New List(Of CellStyle)

#Region "Properties"
    ''' <summary>
    ''' Because the field is WithEvents, assigning it moves every Handles myMicrogrid.* subscription
    ''' below (bus add/remove, node, switch, transformer and design-option removal) to the new
    ''' instance. Bus and design-option handlers are attached by hand instead.
    ''' </summary>
    Protected WithEvents myMicrogrid As Microgrid
    Public Property Microgrid As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(value As Microgrid)
            ' The test compares references, so assigning the same microgrid again does nothing.
            ' Handlers must be removed before the field changes, because RemoveAllBusHandlers
            ' walks myMicrogrid.Busses and needs the old instance. They are then added for the new
            ' one, and only after that is the grid rebuilt.
            If value IsNot myMicrogrid Then
                RemoveMicrogridHandlers()
                myMicrogrid = value
                AddMicrogridHandlers()
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Private _selMode As SelectionModeEnum = SelectionModeEnum.Single
    Public Property SelectionMode As SelectionModeEnum
        Get
            Return _selMode
        End Get
        Set(value As SelectionModeEnum)
            ' _selections is not trimmed here, so items selected under Multiple stay selected
            ' after switching to Single until the next check in gridNodes_CellChecked clears them.
            If value <> _selMode Then
                _selMode = value
                AssertSelectionMode()
            End If
        End Set
    End Property
    ''' <summary>
    ''' This set is the source of truth for selection. Check cells are always written from it, by
    ''' UpdateCellCheck, and never read back into it except in gridNodes_CellChecked.
    ''' </summary>
    Private ReadOnly _selections As New UIDHashSet(Of IMicrogridNode)(25)
    ''' <summary>
    ''' The getter hands out the live set, typed as read-only. The setter needs a non-Nothing
    ''' collection, because For Each over Nothing throws. It copies every item without applying the
    ''' Single-mode limit. It then expands the tree to level 2 and re-syncs the checks with
    ''' makeSelsVisible, so the parents of each selected row are expanded and, in Single mode, the
    ''' grid scrolls to it.
    ''' </summary>
    Public Property Selections As IReadOnlyCollection(Of IMicrogridNode)
        Get
            Return _selections
        End Get
        Set(ByVal value As IReadOnlyCollection(Of IMicrogridNode))
            _selections.Clear()
            For Each n As IMicrogridNode In value
                _selections.Add(n)
            Next
            C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridNodes, 2, True)
            ResetSelectionChecks(True)
        End Set
    End Property

    ''' <summary>
    ''' These design options get their own sections after the microgrid's rows. While an option is
    ''' in this set it has rebuild handlers attached, so the set and the handler registrations must
    ''' change together.
    ''' </summary>
    Private ReadOnly _includedOpts As New UIDHashSet(Of MicrogridDesignOption)(1)
    ''' <summary>
    ''' This shared empty list stands in for Nothing, so the setter can still compare and copy
    ''' without a null check further down.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MDOS As IReadOnlyCollection(Of MicrogridDesignOption) = New List(Of MicrogridDesignOption)(0)
    Public Property IncludedDesignOptions As IReadOnlyCollection(Of MicrogridDesignOption)
        Get
            Return _includedOpts
        End Get
        Set(ByVal value As IReadOnlyCollection(Of MicrogridDesignOption))
            If value Is Nothing Then
                value = EMPTY_MDOS
            End If
            ' When the new contents match the current ones, handlers and grid are left alone.
            ' Otherwise handlers are detached while the old options are still in the set, because
            ' after Clear there would be no way to reach them. Handlers are then attached to the
            ' copied options before the rebuild.
            If Not Common.Collections.UtilFuncs.ItemListEquality(value, _includedOpts, Nothing) Then
                RemoveAllMGDesOptHandlers()
                _includedOpts.Clear()
                Common.Collections.UtilFuncs.CopyTo(value, _includedOpts)
                AddAllMGDesOptHandlers()
                RebuildNodeGrid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The array has one bit per IncludeBools member, 16 in all, and every bit starts True. Every
    ''' category is therefore shown by default, and GetOnlyIncludedItems returns None until a filter
    ''' is applied.
    ''' </summary>
    Private ReadOnly _includeBools As New BitArray([Enum].GetValues(GetType(IncludeBools)).Length, True)
    ''' <summary>
    ''' Each Include property reads and writes one bit of _includeBools. Its setter rebuilds the
    ''' grid only when the value actually changes, so assigning the current value costs nothing.
    ''' </summary>
    Public Property IncludeTransformers As Boolean
        Get
            Return _includeBools(IncludeBools.Transformers)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeTransformers Then
                _includeBools(IncludeBools.Transformers) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeNodes As Boolean
        Get
            Return _includeBools(IncludeBools.Nodes)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeNodes Then
                _includeBools(IncludeBools.Nodes) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeBusses As Boolean
        Get
            Return _includeBools(IncludeBools.Busses)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeBusses Then
                _includeBools(IncludeBools.Busses) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeSwitches As Boolean
        Get
            Return _includeBools(IncludeBools.Switches)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeSwitches Then
                _includeBools(IncludeBools.Switches) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property

    Public Property IncludeDieselGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.DieselGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeDieselGenerators Then
                _includeBools(IncludeBools.DieselGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludePropaneGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.PropaneGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludePropaneGenerators Then
                _includeBools(IncludeBools.PropaneGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeNaturalGasGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.NaturalGasGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeNaturalGasGenerators Then
                _includeBools(IncludeBools.NaturalGasGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeWindGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.WindGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeWindGenerators Then
                _includeBools(IncludeBools.WindGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeHydroGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.HydroGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeHydroGenerators Then
                _includeBools(IncludeBools.HydroGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeSolarGenerators As Boolean
        Get
            Return _includeBools(IncludeBools.SolarGenerators)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeSolarGenerators Then
                _includeBools(IncludeBools.SolarGenerators) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeBatteries As Boolean
        Get
            Return _includeBools(IncludeBools.Batteries)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeBatteries Then
                _includeBools(IncludeBools.Batteries) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeInverters As Boolean
        Get
            Return _includeBools(IncludeBools.Inverters)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeInverters Then
                _includeBools(IncludeBools.Inverters) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeUPSs As Boolean
        Get
            Return _includeBools(IncludeBools.UPSs)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeUPSs Then
                _includeBools(IncludeBools.UPSs) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property
    Public Property IncludeLoadSections As Boolean
        Get
            Return _includeBools(IncludeBools.LoadSections)
        End Get
        Set(ByVal value As Boolean)
            If value <> IncludeLoadSections Then
                _includeBools(IncludeBools.LoadSections) = value
                RebuildNodeGrid()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Sets all fourteen displayed categories with at most one rebuild, instead of one rebuild per
    ''' property setter. Every parameter defaults to True, so a call that names only some arguments
    ''' turns every other category back on. No bit is written and no rebuild happens when all values
    ''' already match.
    ''' </summary>
    Public Sub SetIncludeValues(Optional transformers As Boolean = True, Optional batteries As Boolean = True,
        Optional inverters As Boolean = True, Optional switches As Boolean = True, Optional nodes As Boolean = True,
        Optional busses As Boolean = True, Optional upss As Boolean = True, Optional dieselGenerators As Boolean = True,
        Optional propaneGenerators As Boolean = True, Optional natGasGenerators As Boolean = True,
        Optional windGenerators As Boolean = True, Optional hydroGenerators As Boolean = True,
        Optional solarGenerators As Boolean = True,
        Optional loadSections As Boolean = True, Optional waterPumps As Boolean = True)
        If IncludeTransformers <> transformers OrElse IncludeBatteries <> batteries OrElse IncludeInverters <> inverters OrElse
                IncludeSwitches <> switches OrElse IncludeNodes <> nodes OrElse IncludeBusses <> busses OrElse
                IncludeUPSs <> upss OrElse IncludeDieselGenerators <> dieselGenerators OrElse
                IncludePropaneGenerators <> propaneGenerators OrElse IncludeNaturalGasGenerators <> natGasGenerators OrElse
                IncludeWindGenerators <> windGenerators OrElse IncludeHydroGenerators <> hydroGenerators OrElse
                IncludeSolarGenerators <> solarGenerators OrElse
                IncludeLoadSections <> loadSections Then
            _includeBools(IncludeBools.Transformers) = transformers
            _includeBools(IncludeBools.Batteries) = batteries
            _includeBools(IncludeBools.Inverters) = inverters
            _includeBools(IncludeBools.Switches) = switches
            _includeBools(IncludeBools.Nodes) = nodes
            _includeBools(IncludeBools.Busses) = busses
            _includeBools(IncludeBools.UPSs) = upss
            _includeBools(IncludeBools.DieselGenerators) = dieselGenerators
            _includeBools(IncludeBools.PropaneGenerators) = propaneGenerators
            _includeBools(IncludeBools.NaturalGasGenerators) = natGasGenerators
            _includeBools(IncludeBools.WindGenerators) = windGenerators
            _includeBools(IncludeBools.HydroGenerators) = hydroGenerators
            _includeBools(IncludeBools.SolarGenerators) = solarGenerators
            _includeBools(IncludeBools.LoadSections) = loadSections
            RebuildNodeGrid()
        End If
    End Sub

#End Region

#Region " Public "
    ''' <summary>
    ''' InitializeComponent must run first, because it creates gridNodes, whose Styles collection
    ''' the rest of the constructor uses.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        ' Creates exactly two styles, "TreeNode0" and "TreeNode1", both based on "Normal", and
        ' stores them at _rowStyles indexes 0 and 1.
        For i = 0 To 1
            _rowStyles.Add(gridNodes.Styles.Add("TreeNode" & CStr(i), "Normal"))
        Next

        ' Set row styles:
        ' Microgrid
        Dim sty As CellStyle = Me.GetRowStyle(0)
        ' Depth 0 is the microgrid title row, shown in bold 10pt in the active-caption colour.
        ' Depth 1 holds the section labels, shown in regular 10pt dark green.
        sty.ForeColor = SystemColors.ActiveCaption
        sty.Font = New Font(sty.Font.FontFamily, 10.0F, FontStyle.Bold)
        sty = Me.GetRowStyle(1)
        sty.ForeColor = Color.DarkGreen
        sty.Font = New Font(sty.Font.FontFamily, 10.0F, FontStyle.Regular)

        ' Every label deeper than depth 1 uses this italic copy of "Normal", as chosen by
        ' GetRowStyle.
        sty = gridNodes.Styles.Add("Italic", "Normal")
        sty.Font = New Font(sty.Font.FontFamily, sty.Font.Size, FontStyle.Italic)
    End Sub
    Public Sub GrabFocus()
        gridNodes.Focus()
    End Sub
    ''' <summary>
    ''' Each filter menu item is tagged with its category. tsmiItem_CheckedChanged and
    ''' ExecuteFilterChange DirectCast the Tag of every ToolStripMenuItem in
    ''' tsbFilterNodes.DropDownItems back to IncludeBools, so any such item added to that menu needs
    ''' an IncludeBools Tag.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        tsmiBatsOnly.Tag = IncludeBools.Batteries
        tsmiBussesOnly.Tag = IncludeBools.Busses
        tsmiDieselGensOnly.Tag = IncludeBools.DieselGenerators
        tsmiPropaneGensOnly.Tag = IncludeBools.PropaneGenerators
        tsmiInvertersOnly.Tag = IncludeBools.Inverters
        tsmiLoadsOnly.Tag = IncludeBools.LoadSections
        tsmiNatGasGensOnly.Tag = IncludeBools.NaturalGasGenerators
        tsmiNodesOnly.Tag = IncludeBools.Nodes
        tsmiSolarGensOnly.Tag = IncludeBools.SolarGenerators
        tsmiSwitchesOnly.Tag = IncludeBools.Switches
        tsmiTransOnly.Tag = IncludeBools.Transformers
        tsmiUPSsOnly.Tag = IncludeBools.UPSs
        tsmiWindGensOnly.Tag = IncludeBools.WindGenerators
        tsmiHydroGensOnly.Tag = IncludeBools.HydroGenerators
    End Sub
    ''' <summary>
    ''' Closing the drop-down runs the same cleanup as disposal: handlers are detached and
    ''' myMicrogrid is cleared without a rebuild. The Microgrid property then returns Nothing while
    ''' the old rows stay on screen, and assigning Microgrid again attaches the handlers afresh.
    ''' </summary>
    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        MyBase.OnClosed(e)
        Me.me_Disposed(Me, e)
    End Sub
    ''' <summary>
    ''' Returns the depth-specific label style for depth 0 or 1 and the shared italic style for
    ''' anything deeper. For example, depth 3 gives "Italic".
    ''' </summary>
    Protected Function GetRowStyle(depth As Integer) As CellStyle
        If depth >= _rowStyles.Count Then
            Return gridNodes.Styles("Italic")
        Else
            Return _rowStyles(depth)
        End If
    End Function
#End Region

#Region " Protected "

    ''' <summary>
    ''' Attaches handlers to the included design options and to every bus of myMicrogrid. Calls must
    ''' pair with RemoveMicrogridHandlers so that no event is subscribed twice.
    ''' </summary>
    Protected Overridable Sub AddMicrogridHandlers()
        Me.AddAllMGDesOptHandlers()
        Me.AddAllBusHandlers()
    End Sub
    ''' <summary>
    ''' Must run while myMicrogrid still refers to the microgrid whose busses were subscribed.
    ''' Otherwise those busses would keep calling RebuildNodeGrid.
    ''' </summary>
    Protected Overridable Sub RemoveMicrogridHandlers()
        Me.RemoveAllMGDesOptHandlers()
        Me.RemoveAllBusHandlers()
    End Sub


#End Region

#Region " Private "

    ''' <summary>
    ''' Reads the category from the Tag assigned in OnLoad and hands off to ExecuteFilterChange,
    ''' which decides from the item's Checked state whether a filter is turning on or off.
    ''' </summary>
    Private Sub tsmiItem_CheckedChanged(sender As Object, e As EventArgs) Handles tsmiLoadsOnly.Click, tsmiWindGensOnly.Click, tsmiUPSsOnly.Click, tsmiTransOnly.Click, tsmiSwitchesOnly.Click, tsmiSolarGensOnly.Click, tsmiPropaneGensOnly.Click, tsmiNodesOnly.Click, tsmiNatGasGensOnly.Click, tsmiInvertersOnly.Click, tsmiHydroGensOnly.Click, tsmiDieselGensOnly.Click, tsmiBussesOnly.CheckedChanged, tsmiBatsOnly.Click
        Dim item As ToolStripMenuItem = DirectCast(sender, ToolStripMenuItem)
        Dim filter As IncludeBools = DirectCast(item.Tag, IncludeBools)
        ExecuteFilterChange(item, filter)
    End Sub
    ''' <summary>
    ''' When the item is unchecked, every filter item is unchecked and every category is included
    ''' again. When it is checked, every other item is unchecked and its category excluded, and this
    ''' item's category is included. That leaves one bit on, so GetOnlyIncludedItems returns it and
    ''' the section labels are dropped. For example, checking the Batteries item lists only battery
    ''' rows directly under their bus rows, fully expanded.
    ''' </summary>
    Private Sub ExecuteFilterChange(filterItem As ToolStripMenuItem, which As IncludeBools)
        If Not filterItem.Checked Then
            For Each item As Object In tsbFilterNodes.DropDownItems
                Dim mItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                If mItem IsNot Nothing Then SetShowOnlyValue(mItem, DirectCast(mItem.Tag, IncludeBools), True, False)
            Next
        Else
            For Each item As Object In tsbFilterNodes.DropDownItems
                If item IsNot filterItem Then
                    Dim mItem As ToolStripMenuItem = TryCast(item, ToolStripMenuItem)
                    If mItem IsNot Nothing Then SetShowOnlyValue(mItem, DirectCast(mItem.Tag, IncludeBools), False, False)
                End If
            Next
            _includeBools(DirectCast(filterItem.Tag, IncludeBools)) = True
        End If

        RebuildNodeGrid()
        If filterItem.Checked Then
            C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridNodes, True)
        End If
    End Sub
    ''' <summary>
    ''' Writes the include bit for the item's Tag. The CheckedChanged handler is detached while
    ''' Checked is set in code, so the change does not re-enter the filter logic.
    ''' </summary>
    Private Sub SetShowOnlyValue(filterItem As ToolStripMenuItem, which As IncludeBools, include As Boolean, checked As Boolean)
        _includeBools(DirectCast(filterItem.Tag, IncludeBools)) = include
        If filterItem.Checked <> checked Then
            RemoveHandler filterItem.CheckedChanged, AddressOf tsmiItem_CheckedChanged
            filterItem.Checked = checked
            AddHandler filterItem.CheckedChanged, AddressOf tsmiItem_CheckedChanged
        End If
    End Sub

    ''' <summary>
    ''' Detaches the bus and design-option handlers, then clears the WithEvents field, which also
    ''' drops its Handles subscriptions.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveMicrogridHandlers()
        myMicrogrid = Nothing
    End Sub


    ''' <summary>
    ''' Rows are rebuilt from scratch each time, never patched. The layout is the microgrid label at
    ''' depth 0 and section labels at depth 1. Nodes are at 2, bus rows at 2, each bus's equipment
    ''' labels at 3 and items at 4, and switches and transformers under depth-1 labels.
    ''' Design-option rows come last.
    ''' </summary>
    Private Sub RebuildNodeGrid()
        Const depth0 As Integer = 0
        gridNodes.BeginUpdate()
        Try

            'Clear the old node grid
            gridNodes.Rows.Count = gridNodes.Rows.Fixed

            ' With no microgrid the grid is left with only its fixed rows. The Return still passes
            ' through Finally, so EndUpdate runs.
            If myMicrogrid Is Nothing Then Return
            Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
            ' Data rows start right after the fixed header rows, and currRow always points at the
            ' next free row.
            Dim currRow = gridNodes.Rows.Fixed
            ' Add Microgrid row
            Dim onlyIncludeItems = GetOnlyIncludedItems()


            ' 0 - Microgrid
            AddLabelRow(currRow, depth0, Common.Util.UtilFuncs.FirstCharUpper(myMicrogrid.GetTypeAndIDString))
            currRow += 1

            ' Microgrid will always have Nodes directly
            ' Nodes
            If IncludeNodes AndAlso myMicrogrid.Nodes.Count > 0 Then
                ' Unlike the equipment sections, the "Nodes" label is added even when a
                ' single-category filter is active.
                AddLabelRow(currRow, 1, "Nodes")
                currRow += 1
                currRow += AddNodeRows(Of Node)(currRow, 2, myMicrogrid.Nodes)
            End If

            ' Add Bus, and its child nodes
            ' Busses must be handled differently
            If IncludeBusses AndAlso myMicrogrid.Busses.Count > 0 Then
                AddLabelRow(currRow, 1, "Busses")
                currRow += 1
            End If

            ' The loop runs even when busses are hidden, so that each bus's equipment is still
            ' listed.
            For Each bus In myMicrogrid.Busses
                ' When busses are shown, the bus row is written immediately and -1 marks that
                ' nothing needs inserting later. When busses are hidden, this records where the
                ' bus's equipment begins, so a bus row can be inserted above it if any equipment
                ' was added.
                Dim busInsertRow As Integer = If(IncludeBusses, -1, currRow)
                Dim addedNodes As Boolean = False
                If IncludeBusses Then
                    ' 1 - Bus (indent on?)
                    ' It will always have subnodes
                    AddNodeRow(currRow, 2, bus)
                    currRow += 1
                End If

                Dim nextRow As Integer

                ' Diesel Generators
                nextRow = AddAllNodeRows(IncludeBools.DieselGenerators, bus.DieselGenerators, "Diesel Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' Propane Generators
                nextRow = AddAllNodeRows(IncludeBools.PropaneGenerators, bus.PropaneGenerators, "Propane Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If

                ' Natural Gas Generators
                nextRow = AddAllNodeRows(IncludeBools.NaturalGasGenerators, bus.NaturalGasGenerators, "Natural Gas Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' Solar Generators
                nextRow = AddAllNodeRows(IncludeBools.SolarGenerators, bus.SolarGenerators, "Solar Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' Wind Generators
                nextRow = AddAllNodeRows(IncludeBools.WindGenerators, bus.WindGenerators, "Wind Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If

                ' Hydro Generators
                nextRow = AddAllNodeRows(IncludeBools.HydroGenerators, bus.HydroGenerators, "Hydro Generators", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If

                ' Batteries
                nextRow = AddAllNodeRows(IncludeBools.Batteries, bus.Batteries, "Batteries", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' Inverters
                nextRow = AddAllNodeRows(IncludeBools.Inverters, bus.Inverters, "Inverters", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' UPSs
                nextRow = AddAllNodeRows(IncludeBools.UPSs, bus.UninterruptiblePowerSupplies, "Uninterruptible Power Supplies", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' Load Sections
                nextRow = AddAllNodeRows(IncludeBools.LoadSections, bus.LoadSections, "Load Sections", currRow, onlyIncludeItems, 3)
                If nextRow <> currRow Then
                    addedNodes = True
                    currRow = nextRow
                End If
                ' For example, with busses hidden and the Batteries-only filter on, a bus with two
                ' batteries starting at row 12 writes batteries at rows 12 and 13. The bus row is
                ' then inserted at row 12, pushing them to 13 and 14, so currRow moves from 14 to
                ' 15. A bus with no shown equipment gets no row at all.
                If busInsertRow >= 0 Then
                    ' Insert the bus row if we are showing individual busses and there are nodes for that bus
                    If addedNodes Then
                        InsertNodeRow(busInsertRow, 2, bus)
                        currRow += 1
                    End If
                End If
            Next


            '******************
            '* Nodes Cascaded *
            '******************

            ' Switches
            currRow = AddAllNodeRows(IncludeBools.Switches, myMicrogrid.Switches, "Switches", currRow, onlyIncludeItems, 1)

            ' Transformers
            currRow = AddAllNodeRows(IncludeBools.Transformers, myMicrogrid.Transformers, "Transformers", currRow, onlyIncludeItems, 1)

            ' Design-option sections start at depth 1, after the switches and transformers. They
            ' reuse currRow as the next free row.
            LoadDesignOptionRows(currRow, 1)

            ' The tree is expanded to level 2 once all rows exist, so a rebuild resets any
            ' expansion the user made.
            C1Common.FlexGrid.UtilFuncs.ExpandTreeToLevel(gridNodes, 2, False)
        Finally
            ' EndUpdate sits in Finally, so painting resumes even after the early return or an
            ' exception during the rebuild.
            gridNodes.EndUpdate()
        End Try
    End Sub
    ''' <summary>
    ''' currRow is passed ByVal and its final value is not returned, which is fine only because
    ''' these rows are always the last ones written. With initDepth 1, the layout is the section
    ''' label at 1, each option at 2, Nodes and "Bus Design Options" labels at 3, each bus option
    ''' label at 4, and its bus and equipment labels at 5. Switches and transformers get labels at
    ''' depth 3.
    ''' </summary>
    Private Sub LoadDesignOptionRows(currRow As Integer, initDepth As Integer)
        If _includedOpts.Count <> 0 Then
            ' Recomputes the same single-category value that RebuildNodeGrid computed, since it is
            ' not passed in.
            Dim onlyIncludeItems = GetOnlyIncludedItems()
            AddLabelRow(currRow, initDepth, "Design Option Nodes")
            currRow += 1
            For Each dop As MicrogridDesignOption In _includedOpts
                Dim mg = dop.Microgrid
                AddLabelRow(currRow, initDepth + 1, dop.StringID)
                currRow += 1
                ' Load Nodes
                If IncludeNodes AndAlso dop.Nodes.Count > 0 Then
                    AddLabelRow(currRow, initDepth + 2, "Nodes")
                    currRow += 1
                    currRow += AddNodeRows(Of Node)(currRow, initDepth + 3, dop.Nodes)
                End If

                ' Load Busses
                If IncludeBusses AndAlso dop.BusOptions.Count > 0 Then
                    AddLabelRow(currRow, initDepth + 2, "Bus Design Options")
                    currRow += 1
                End If
                ' Each bus option gets a label row whether or not busses are included and whether
                ' or not it has any equipment.
                For Each bdo As BusDesignOption In dop.BusOptions
                    AddLabelRow(currRow, initDepth + 3, bdo.StringID)
                    currRow += 1

                    ' The bus itself is listed only when it is not already among the busses of the
                    ' option's own microgrid.
                    If IncludeBusses AndAlso bdo.Bus IsNot Nothing AndAlso Not mg.Busses.Contains(bdo.Bus) Then
                        AddNodeRow(currRow, initDepth + 4, bdo.Bus)
                        currRow += 1
                    End If
                    Dim nextRow As Integer
                    ' Load Diesel Generators
                    nextRow = AddAllNodeRows(IncludeBools.DieselGenerators, bdo.DieselGenerators, "Diesel Generators", currRow, onlyIncludeItems, initDepth + 4)
                    ' Here there is no bus row to insert afterwards, so the result is assigned
                    ' without tracking whether anything was added.
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.PropaneGenerators, bdo.PropaneGenerators, "Propane Generators", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.NaturalGasGenerators, bdo.NaturalGasGenerators, "Natural Gas Generators", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.SolarGenerators, bdo.SolarGenerators, "Solar Generators", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.WindGenerators, bdo.WindGenerators, "Wind Generators", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.HydroGenerators, bdo.HydroGenerators, "Hydro Generators", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    ' Load Batteries
                    nextRow = AddAllNodeRows(IncludeBools.Batteries, bdo.Batteries, "Batteries", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow
                    ' Load Inverters
                    nextRow = AddAllNodeRows(IncludeBools.Inverters, bdo.Inverters, "Inverters", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.UPSs, bdo.UninterruptiblePowerSupplies, "Uninterruptible Power Supplies", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow

                    nextRow = AddAllNodeRows(IncludeBools.LoadSections, bdo.LoadSections, "Load Sections", currRow, onlyIncludeItems, initDepth + 4)
                    If nextRow <> currRow Then currRow = nextRow
                Next

                '******************
                '* Nodes Cascaded *
                '******************

                ' Load Switches
                currRow = AddAllNodeRows(IncludeBools.Switches, dop.Switches, "Switches", currRow, onlyIncludeItems, initDepth + 2)

                ' Load Transformers
                currRow = AddAllNodeRows(IncludeBools.Transformers, dop.Transformers, "Transformers", currRow, onlyIncludeItems, initDepth + 2)

            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns the one IncludeBools flag that is set, ignoring None and WaterPumps. Returns None when no flag or
    ''' more than one flag is set. Example: only Batteries set gives Batteries; Batteries and
    ''' Inverters set gives None.
    ''' </summary>
    Private Function GetOnlyIncludedItems() As IncludeBools
        Dim foundOne As Boolean = False
        Dim which As IncludeBools = IncludeBools.None
        For Each ib As IncludeBools In [Enum].GetValues(GetType(IncludeBools))
            If ib = IncludeBools.None OrElse ib = IncludeBools.WaterPumps Then Continue For
            If _includeBools(ib) Then
                If foundOne Then Return IncludeBools.None
                foundOne = True
                which = ib
            End If
        Next
        ' Under the default all-True bits this returns None, so every section keeps its label row
        ' until a filter isolates one category.
        Return which
    End Function
#Region " Add Grid Rows "


#Region " Labels "
    ''' <summary>
    ''' A label row holds a string rather than an IMicrogridNode. That is why gridNodes_BeforeEdit
    ''' blocks checking it, and why gridNodes_CellChecked and ResetSelectionChecks skip it. Its
    ''' style depends on its tree level.
    ''' </summary>
    Private Sub AddLabelRow(currRow As Integer, level As Integer, label As String)
        Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
        Dim r As Row = AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level
        r(nodeColIdx) = label
        r.Style = GetRowStyle(level)
    End Sub
    ''' <summary>
    ''' Adds nothing and returns currRow unchanged when the category is excluded or the list is
    ''' empty. Callers rely on that to detect whether rows were added. For example, with currRow 10,
    ''' depth 3 and three items, the label goes at row 10 depth 3 and the items at rows 11 to 13
    ''' depth 4, and the call returns 14. Under a single-category filter the items take rows 10 to
    ''' 12 at depth 3, and the call returns 13.
    ''' </summary>
    Private Function AddAllNodeRows(Of ItemT As IMicrogridNode)(inclElem As IncludeBools, itemList As IReadOnlyCollection(Of ItemT),
            itemSectLabel As String, currRow As Integer, onlyIncludeItems As IncludeBools, depth As Integer) As Integer
        If _includeBools(inclElem) AndAlso itemList.Count > 0 Then
            If onlyIncludeItems = IncludeBools.None Then
                AddLabelRow(currRow, depth, itemSectLabel)
                currRow += 1
                depth += 1
            End If
            currRow += AddNodeRows(Of ItemT)(currRow, depth, itemList)
        End If
        Return currRow
    End Function
#End Region


#Region " Nodes "
    ''' <summary>
    ''' Unlike AddAllNodeRows, this returns the number of rows added, not the next row index, so
    ''' callers add it to currRow. An empty sequence gives 0.
    ''' </summary>
    Private Function AddNodeRows(Of NodeT As IMicrogridNode)(
          currRow As Integer,
          level As Integer, nodes As IEnumerable(Of NodeT)) As Integer
        Dim origRow As Integer = currRow
        For Each n As NodeT In nodes
            AddNodeRow(currRow, level, n)
            currRow += 1
        Next

        Return currRow - origRow
    End Function
    ''' <summary>
    ''' The node object itself is stored in the Nodes cell, and that object is what selection code
    ''' reads back. The check is copied from _selections as the row is written, so a rebuild keeps
    ''' existing selections. Every item row uses the Normal style at any depth.
    ''' </summary>
    Private Sub AddNodeRow(currRow As Integer,
        level As Integer, forNode As IMicrogridNode)
        Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
        Dim r As Row = AddRowIfNeeded(currRow)
        r.IsNode = True
        r.Node.Level = level
        r(nodeColIdx) = forNode
        UpdateCellCheck(currRow, forNode)
        r.Style = gridNodes.Styles.Normal
    End Sub
    ''' <summary>
    ''' Same as AddNodeRow, but inserts at currRow and pushes every later row down one, so callers
    ''' must advance their own next-row index by one.
    ''' </summary>
    Private Sub InsertNodeRow(currRow As Integer,
        level As Integer, forNode As IMicrogridNode)
        Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
        Dim r As Row = InsertRow(currRow)
        r.IsNode = True
        r.Node.Level = level
        r(nodeColIdx) = forNode
        UpdateCellCheck(currRow, forNode)
        r.Style = gridNodes.Styles.Normal
    End Sub
#End Region

#End Region

    ''' <summary>
    ''' Writes the Selected check from _selections and returns whether the node is selected.
    ''' ResetSelectionChecks uses that result to choose which rows to reveal.
    ''' </summary>
    Private Function UpdateCellCheck(r As Integer, n As IMicrogridNode) As Boolean
        Dim check = _selections.Contains(n)
        gridNodes.SetCellCheck(r, gridNodes.Cols("Selected").Index, If(check, C1.Win.C1FlexGrid.CheckEnum.Checked, C1.Win.C1FlexGrid.CheckEnum.Unchecked))
        Return check
    End Function
    ''' <summary>
    ''' Every caller advances one row at a time, so currRow is at most Rows.Count. When it equals
    ''' Rows.Count the computed argument is 1, and otherwise an existing row is reused.
    ''' </summary>
    Private Function AddRowIfNeeded(currRow As Integer) As Row
        If currRow >= gridNodes.Rows.Count Then gridNodes.Rows.Add(gridNodes.Rows.Count - currRow + 1)
        Return gridNodes.Rows(currRow)
    End Function
    ''' <summary>
    ''' An index inside the grid inserts a row and shifts the later ones down. An index at the end
    ''' appends instead.
    ''' </summary>
    Private Function InsertRow(index As Integer) As Row
        If index >= gridNodes.Rows.Count Then
            gridNodes.Rows.Add(gridNodes.Rows.Count - index + 1)
        Else
            gridNodes.Rows.Insert(index)
        End If
        Return gridNodes.Rows(index)
    End Function

    Private Sub AssertSelectionMode()
        Select Case _selMode
            Case SelectionModeEnum.Single
        End Select
    End Sub
    ''' <summary>
    ''' CellChecked is detached while checks are written in code. Otherwise each SetCellCheck would
    ''' fire gridNodes_CellChecked, which itself calls this method. Every data row is visited, and
    ''' rows whose Nodes cell is not an IMicrogridNode are skipped.
    ''' </summary>
    Private Sub ResetSelectionChecks(Optional makeSelsVisible As Boolean = False)
        RemoveHandler gridNodes.CellChecked, AddressOf gridNodes_CellChecked

        Dim selColIdx As Integer = gridNodes.Cols("Selected").Index
        Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
        Try
            gridNodes.BeginUpdate()
            With gridNodes.Rows
                For r As Integer = .Fixed To .Count - 1
                    Dim n As IMicrogridNode = TryCast(.Item(r)(nodeColIdx), IMicrogridNode)
                    If n IsNot Nothing AndAlso UpdateCellCheck(r, n) Then
                        ' Selected rows are always revealed by expanding their ancestors, and the
                        ' grid also scrolls only in Single mode, where at most one row is
                        ' expected.
                        If makeSelsVisible Then MakeVisible(r, _selMode = SelectionModeEnum.Single)
                    End If
                Next
            End With
        Finally
            gridNodes.EndUpdate()
        End Try
        AddHandler gridNodes.CellChecked, AddressOf gridNodes_CellChecked
    End Sub
    ''' <summary>
    ''' Walks up the parent chain, expanding each ancestor node, and scrolls only for the row first
    ''' asked for. The top row is set five rows above it, clamped at zero. For example, r = 20 gives
    ''' TopRow 15, and r = 3 gives 0.
    ''' </summary>
    Private Sub MakeVisible(r As Integer, Optional scroll As Boolean = False)
        Dim gridRow As Row = gridNodes.Rows(r)
        If gridRow.Node IsNot Nothing Then
            gridRow.Node.Expanded = True
            If gridRow.Node.Parent IsNot Nothing Then MakeVisible(gridRow.Node.Parent.Row.Index, False)
        End If
        If scroll Then gridNodes.TopRow = Math.Max(r - 5, 0)
    End Sub
    ''' <summary>
    ''' Editing the Selected column is cancelled on rows whose Nodes cell is not an IMicrogridNode,
    ''' so only item rows can be checked.
    ''' </summary>
    Private Sub gridNodes_BeforeEdit(sender As Object, e As RowColEventArgs) Handles gridNodes.BeforeEdit
        Dim colSel As Integer = gridNodes.Cols("Selected").Index
        If e.Col = colSel Then
            Dim colNode As Integer = gridNodes.Cols("Nodes").Index
            If TypeOf gridNodes.Rows(e.Row)(colNode) IsNot IMicrogridNode Then
                e.Cancel = True
            End If
        End If
    End Sub

#Region " Busses "
    Private Sub AddAllBusHandlers()
        If myMicrogrid IsNot Nothing Then
            For Each bus In myMicrogrid.Busses
                AddBusHandlers(bus)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Each event is bound to the same generic method, closed over the event's item type, so every
    ''' add or remove of bus equipment leads to a full rebuild. A Nothing bus is ignored.
    ''' </summary>
    Private Sub AddBusHandlers(forBus As Bus)
        If forBus Is Nothing Then Return
        AddHandler forBus.AddedDieselGenerator, AddressOf Me.bus_AddRemoveBusItem(Of DieselGenerator)
        AddHandler forBus.RemovedDieselGenerator, AddressOf Me.bus_AddRemoveBusItem(Of DieselGenerator)

        AddHandler forBus.AddedPropaneGenerator, AddressOf Me.bus_AddRemoveBusItem(Of PropaneGenerator)
        AddHandler forBus.RemovedPropaneGenerator, AddressOf Me.bus_AddRemoveBusItem(Of PropaneGenerator)

        AddHandler forBus.AddedNaturalGasGenerator, AddressOf Me.bus_AddRemoveBusItem(Of NaturalGasGenerator)
        AddHandler forBus.RemovedNaturalGasGenerator, AddressOf Me.bus_AddRemoveBusItem(Of NaturalGasGenerator)

        AddHandler forBus.AddedSolarGenerator, AddressOf Me.bus_AddRemoveBusItem(Of SolarGenerator)
        AddHandler forBus.RemovedSolarGenerator, AddressOf Me.bus_AddRemoveBusItem(Of SolarGenerator)

        AddHandler forBus.AddedWindGenerator, AddressOf Me.bus_AddRemoveBusItem(Of WindGenerator)
        AddHandler forBus.RemovedWindGenerator, AddressOf Me.bus_AddRemoveBusItem(Of WindGenerator)

        AddHandler forBus.AddedHydroGenerator, AddressOf Me.bus_AddRemoveBusItem(Of HydroGenerator)
        AddHandler forBus.RemovedHydroGenerator, AddressOf Me.bus_AddRemoveBusItem(Of HydroGenerator)

        AddHandler forBus.AddedBattery, AddressOf Me.bus_AddRemoveBusItem(Of Battery)
        AddHandler forBus.RemovedBattery, AddressOf Me.bus_AddRemoveBusItem(Of Battery)

        AddHandler forBus.AddedUninterruptiblePowerSupply, AddressOf Me.bus_AddRemoveBusItem(Of UninterruptiblePowerSupply)
        AddHandler forBus.RemovedUninterruptiblePowerSupply, AddressOf Me.bus_AddRemoveBusItem(Of UninterruptiblePowerSupply)

        AddHandler forBus.AddedInverter, AddressOf Me.bus_AddRemoveBusItem(Of Inverter)
        AddHandler forBus.RemovedInverter, AddressOf Me.bus_AddRemoveBusItem(Of Inverter)

        AddHandler forBus.AddedLoadSection, AddressOf Me.bus_AddRemoveBusItem(Of ILoadSection)
        AddHandler forBus.RemovedLoadSection, AddressOf Me.bus_AddRemoveBusItem(Of ILoadSection)
    End Sub
    Private Sub RemoveAllBusHandlers()
        If myMicrogrid IsNot Nothing Then
            For Each bus In myMicrogrid.Busses
                RemoveBusHandlers(bus)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Must list exactly the same event and method pairs as AddBusHandlers, because RemoveHandler
    ''' only detaches a delegate equal to the one that was added.
    ''' </summary>
    Private Sub RemoveBusHandlers(forBus As Bus)
        If forBus Is Nothing Then Return

        RemoveHandler forBus.AddedDieselGenerator, AddressOf Me.bus_AddRemoveBusItem(Of DieselGenerator)
        RemoveHandler forBus.RemovedDieselGenerator, AddressOf Me.bus_AddRemoveBusItem(Of DieselGenerator)

        RemoveHandler forBus.AddedPropaneGenerator, AddressOf Me.bus_AddRemoveBusItem(Of PropaneGenerator)
        RemoveHandler forBus.RemovedPropaneGenerator, AddressOf Me.bus_AddRemoveBusItem(Of PropaneGenerator)

        RemoveHandler forBus.AddedNaturalGasGenerator, AddressOf Me.bus_AddRemoveBusItem(Of NaturalGasGenerator)
        RemoveHandler forBus.RemovedNaturalGasGenerator, AddressOf Me.bus_AddRemoveBusItem(Of NaturalGasGenerator)

        RemoveHandler forBus.AddedSolarGenerator, AddressOf Me.bus_AddRemoveBusItem(Of SolarGenerator)
        RemoveHandler forBus.RemovedSolarGenerator, AddressOf Me.bus_AddRemoveBusItem(Of SolarGenerator)

        RemoveHandler forBus.AddedWindGenerator, AddressOf Me.bus_AddRemoveBusItem(Of WindGenerator)
        RemoveHandler forBus.RemovedWindGenerator, AddressOf Me.bus_AddRemoveBusItem(Of WindGenerator)

        RemoveHandler forBus.AddedHydroGenerator, AddressOf Me.bus_AddRemoveBusItem(Of HydroGenerator)
        RemoveHandler forBus.RemovedHydroGenerator, AddressOf Me.bus_AddRemoveBusItem(Of HydroGenerator)

        RemoveHandler forBus.AddedBattery, AddressOf Me.bus_AddRemoveBusItem(Of Battery)
        RemoveHandler forBus.RemovedBattery, AddressOf Me.bus_AddRemoveBusItem(Of Battery)

        RemoveHandler forBus.AddedUninterruptiblePowerSupply, AddressOf Me.bus_AddRemoveBusItem(Of UninterruptiblePowerSupply)
        RemoveHandler forBus.RemovedUninterruptiblePowerSupply, AddressOf Me.bus_AddRemoveBusItem(Of UninterruptiblePowerSupply)

        RemoveHandler forBus.AddedInverter, AddressOf Me.bus_AddRemoveBusItem(Of Inverter)
        RemoveHandler forBus.RemovedInverter, AddressOf Me.bus_AddRemoveBusItem(Of Inverter)

        RemoveHandler forBus.AddedLoadSection, AddressOf Me.bus_AddRemoveBusItem(Of ILoadSection)
        RemoveHandler forBus.RemovedLoadSection, AddressOf Me.bus_AddRemoveBusItem(Of ILoadSection)
    End Sub
    ''' <summary>
    ''' The type parameter lets one method match each bus event's argument type. Neither sender nor
    ''' args is used.
    ''' </summary>
    Private Sub bus_AddRemoveBusItem(Of T)(sender As Bus, args As ModifiedListWithUndoEventArgs(Of T))
        ' We are forced to rebuild after a remove because the order of nodes/busses in the corresponding base
        ' Node and Bus lists changes and we can't know where to put it back without looping back through the whole list.
        RebuildNodeGrid()
    End Sub


#End Region

    ''' <summary>
    ''' Handlers are attached to the new bus before the rebuild, so later equipment changes on it
    ''' also refresh the grid.
    ''' </summary>
    Private Sub myMicrogrid_AddedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles myMicrogrid.AddedBus
        AddBusHandlers(args.Item)
        RebuildNodeGrid()
    End Sub
    ''' <summary>
    ''' The removed bus is detached, so it no longer triggers rebuilds of a grid that does not show
    ''' it.
    ''' </summary>
    Private Sub myMicrogrid_RemovedBus(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of Bus)) Handles myMicrogrid.RemovedBus
        RemoveBusHandlers(args.Item)
        RebuildNodeGrid()
    End Sub


    ''' <summary>
    ''' Only rows whose Nodes cell holds an IMicrogridNode change the selection. For example, in
    ''' Single mode with A selected, checking B clears the set, adds B, and the re-sync unchecks A's
    ''' row. In either mode, unchecking a row removes its item from the set.
    ''' </summary>
    Private Sub gridNodes_CellChecked(sender As Object, e As RowColEventArgs) Handles gridNodes.CellChecked
        Dim checked As Boolean = gridNodes.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked
        Dim nodeColIdx As Integer = gridNodes.Cols("Nodes").Index
        Dim n As IMicrogridNode = TryCast(gridNodes(e.Row, nodeColIdx), IMicrogridNode)
        If n IsNot Nothing Then
            If checked Then
                If _selMode = SelectionModeEnum.Single Then _selections.Clear()
                _selections.Add(n)
            Else
                _selections.Remove(n)
            End If
            ResetSelectionChecks()
        End If
    End Sub

#Region " MGDesOpt "
    ''' <summary>
    ''' Each option's bus design options are subscribed too, inside AddMGDesOptHandlers.
    ''' </summary>
    Private Sub AddAllMGDesOptHandlers()
        For Each mdo As MicrogridDesignOption In _includedOpts
            AddMGDesOptHandlers(mdo)
        Next
    End Sub
    ''' <summary>
    ''' Transformer, switch and node changes simply rebuild. Bus-option changes go to dedicated
    ''' handlers, which also attach to or detach from that bus option before rebuilding.
    ''' </summary>
    Private Sub AddMGDesOptHandlers(desOpt As MicrogridDesignOption)
        AddHandler desOpt.AddedTransformer, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedSwitch, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedNode, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedBusDesignOption, AddressOf desOpt_AddedBusDesignOption

        AddHandler desOpt.RemovedTransformer, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedSwitch, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedNode, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedBusDesignOption, AddressOf desOpt_RemovedBusDesignOption

        For Each bus In desOpt.BusOptions
            AddBusDesOptHandlers(bus)
        Next
    End Sub
    Private Sub AddBusDesOptHandlers(desOpt As BusDesignOption)
        AddHandler desOpt.AddedDieselGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedPropaneGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedNaturalGasGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedSolarGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedWindGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedHydroGenerator, AddressOf Me.RebuildCallback

        AddHandler desOpt.AddedBattery, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedUninterruptiblePowerSupply, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedLoadSection, AddressOf Me.RebuildCallback
        AddHandler desOpt.AddedInverter, AddressOf Me.RebuildCallback

        AddHandler desOpt.RemovedDieselGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedPropaneGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedNaturalGasGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedSolarGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedWindGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedHydroGenerator, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedBattery, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedUninterruptiblePowerSupply, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedLoadSection, AddressOf Me.RebuildCallback
        AddHandler desOpt.RemovedInverter, AddressOf Me.RebuildCallback

    End Sub
    ''' <summary>
    ''' Must run while the options are still in _includedOpts, since this set is the only list of
    ''' what was subscribed.
    ''' </summary>
    Private Sub RemoveAllMGDesOptHandlers()
        For Each mdo As MicrogridDesignOption In _includedOpts
            RemoveMGDesOptHandlers(mdo)
        Next
    End Sub
    ''' <summary>
    ''' Mirrors AddMGDesOptHandlers pair for pair, including each bus design option, so that every
    ''' delegate it added is removed.
    ''' </summary>
    Private Sub RemoveMGDesOptHandlers(desOpt As MicrogridDesignOption)
        RemoveHandler desOpt.AddedTransformer, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedSwitch, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedNode, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedBusDesignOption, AddressOf desOpt_AddedBusDesignOption

        RemoveHandler desOpt.RemovedTransformer, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedSwitch, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedNode, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedBusDesignOption, AddressOf desOpt_RemovedBusDesignOption

        For Each bus In desOpt.BusOptions
            RemoveBusDesOptHandlers(bus)
        Next
    End Sub
    Private Sub RemoveBusDesOptHandlers(desOpt As BusDesignOption)
        RemoveHandler desOpt.AddedDieselGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedPropaneGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedNaturalGasGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedSolarGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedWindGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedHydroGenerator, AddressOf Me.RebuildCallback

        RemoveHandler desOpt.AddedBattery, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedUninterruptiblePowerSupply, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedLoadSection, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.AddedInverter, AddressOf Me.RebuildCallback

        RemoveHandler desOpt.RemovedDieselGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedPropaneGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedNaturalGasGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedSolarGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedWindGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedHydroGenerator, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedBattery, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedUninterruptiblePowerSupply, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedLoadSection, AddressOf Me.RebuildCallback
        RemoveHandler desOpt.RemovedInverter, AddressOf Me.RebuildCallback

    End Sub

    ''' <summary>
    ''' The new bus design option is subscribed before the rebuild, so that its equipment changes
    ''' refresh the grid too.
    ''' </summary>
    Private Sub desOpt_AddedBusDesignOption(sender As MicrogridDesignOption, args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        AddBusDesOptHandlers(args.Item)
        RebuildNodeGrid()
    End Sub
    Private Sub desOpt_RemovedBusDesignOption(sender As MicrogridDesignOption, args As ModifiedListWithUndoEventArgs(Of BusDesignOption))
        RemoveBusDesOptHandlers(args.Item)
        RebuildNodeGrid()
    End Sub
    ''' <summary>
    ''' One callback is shared by the microgrid's node, switch and transformer events, through
    ''' Handles, and by every design-option item event. VB's relaxed delegate conversion lets its
    ''' (Object, EventArgs) signature match them all.
    ''' </summary>
    Private Sub RebuildCallback(sender As Object, args As EventArgs) Handles myMicrogrid.AddedNode, myMicrogrid.RemovedNode, myMicrogrid.AddedSwitch, myMicrogrid.RemovedSwitch, myMicrogrid.AddedTransformer, myMicrogrid.RemovedTransformer
        RebuildNodeGrid()
    End Sub
    ''' <summary>
    ''' A design option removed from the microgrid is dropped from _includedOpts and detached, so
    ''' its section disappears on the rebuild that follows.
    ''' </summary>
    Private Sub myMicrogrid_RemovedDesignOption(sender As Microgrid, args As ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
        _includedOpts.Remove(args.Item)
        RemoveMGDesOptHandlers(args.Item)
        RebuildNodeGrid()
    End Sub
#End Region

#End Region

End Class
