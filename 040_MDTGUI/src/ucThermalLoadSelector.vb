''' <summary>
''' A drop-down picker that shows, in one grid, the thermal loads of a microgrid and, optionally, of
''' a microgrid design option, with an owner column telling which of the two each load belongs to.
''' Setting Microgrid or MicrogridDesignOption rebuilds a local copy of the loads and rebinds the
''' grid. Setting SelectedThermalLoad highlights the matching row. A mouse-up on a data row stores
''' that row's load and closes the drop-down. The WithEvents fields wire removal handlers that clear
''' the selection when the selected load is removed, and closing the form sets both fields to
''' Nothing, which detaches those handlers.
''' </summary>
Public Class ucThermalLoadSelector
    Inherits C1.Win.C1Input.DropDownForm

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private WithEvents myMicrogrid As Microgrid
    Private WithEvents myMDO As MicrogridDesignOption
    Public Property Microgrid() As Microgrid
        Get
            Return Me.myMicrogrid
        End Get
        Set(ByVal newMG As Microgrid)
            Me.myMicrogrid = newMG

            Me.ReloadThermalLoadGrid()
        End Set
    End Property
    Public Property MicrogridDesignOption() As MicrogridDesignOption
        Get
            Return Me.myMDO
        End Get
        Set(ByVal newMDO As MicrogridDesignOption)
            Me.myMDO = newMDO

            If (Me.myMDO IsNot Nothing) Then
                ' The design option also replaces the microgrid with its own, so the list combines
                ' loads from that pair. If the option is Nothing, the earlier microgrid is kept.
                Me.myMicrogrid = Me.myMDO.Microgrid
            End If

            Me.ReloadThermalLoadGrid()
        End Set
    End Property
    Private _selThermalLoad As ThermalLoad
    Public Property SelectedThermalLoad As ThermalLoad
        Get
            Return _selThermalLoad
        End Get
        Set(value As ThermalLoad)
            Me._selThermalLoad = value
            Me.SelectLoadInGrid(Me._selThermalLoad)
        End Set
    End Property

    Public Sub GrabFocus()
        Me.gridThermalLoads.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        If (Not Me.DesignMode) Then
            ' The setter may have run before the grid was shown, so the highlight is applied again
            ' here.
            Me.SelectLoadInGrid(Me._selThermalLoad)

            AddHandler Me.gridThermalLoads.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Assigning Nothing detaches the RemovedThermalLoad handlers of the microgrid and the design option.
        Me.myMicrogrid = Nothing
        Me.myMDO = Nothing
    End Sub

    Private Sub gridThermalLoads_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridThermalLoads.GetUnboundValue
        Dim ownerCol As Int32 = Me.gridThermalLoads.Cols.Item("OwnerCol").Index
        If (e.Col = ownerCol) Then
            Dim tl As ThermalLoad = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ThermalLoad)(Me.gridThermalLoads, e.Row)

            If (tl IsNot Nothing) Then
                ' Loads flagged as part of a complex option show the design option as owner, and
                ' all other loads show the microgrid. The grid decides how either object is
                ' displayed.
                If (tl.IsInComplexOption) Then
                    e.Value = Me.myMDO
                Else
                    e.Value = Me.myMicrogrid
                End If
            End If
        End If
    End Sub

    Private Sub gridThermalLoads_MouseUp(sender As Object, e As MouseEventArgs) Handles gridThermalLoads.MouseUp
        Dim gridRow As Int32 = Me.gridThermalLoads.MouseRow
        If (gridRow >= Me.gridThermalLoads.Rows.Fixed AndAlso gridRow < Me.gridThermalLoads.Rows.Count) Then
            Me._selThermalLoad = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of ThermalLoad)(Me.gridThermalLoads, gridRow)
            Me.CloseDropDown()
        End If
    End Sub


    Private Sub myMicrogrid_RemovedThermalLoad(sender As Microgrid, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMicrogrid.RemovedThermalLoad
        ' This is a reference comparison, so only removal of the exact selected instance clears
        ' the selection.
        If (args.Item Is Me._selThermalLoad) Then
            Me._selThermalLoad = Nothing
        End If
    End Sub

    Private Sub myMDO_RemovedThermalLoad(sender As MicrogridDesignOption, args As Common.Events.ModifiedListWithUndoEventArgs(Of ThermalLoad)) Handles myMDO.RemovedThermalLoad
        If (args.Item Is Me._selThermalLoad) Then
            Me._selThermalLoad = Nothing
        End If
    End Sub

    Private Sub SelectLoadInGrid(tl As ThermalLoad)
        ' No row is highlighted unless a microgrid is set, even when the data source holds loads.
        If (Me.myMicrogrid IsNot Nothing) Then
            Dim fRows As Int32 = Me.gridThermalLoads.Rows.Fixed
            Dim dSrc As Object = Me.gridThermalLoads.DataSource
            If (dSrc IsNot Nothing) Then
                Dim gridIndex As Int32 = 0
                ' The scan counts positions in the bound list: the third load (gridIndex 2) with
                ' one fixed row selects grid row 3. If no load matches, the current row is
                ' unchanged.
                For Each curObj As Object In CType(dSrc, System.Collections.IEnumerable)
                    Dim curTL As ThermalLoad = TryCast(curObj, ThermalLoad)
                    If (curTL Is tl) Then
                        Me.gridThermalLoads.Row = gridIndex + fRows
                        Return
                    End If
                    gridIndex += 1
                Next
            End If
        End If
    End Sub

    Private Sub ReloadThermalLoadGrid()
        Me.gridThermalLoads.BeginUpdate()
        Try
            ' The grid is pointed at a shared empty list before _tlSrc is cleared and refilled, so
            ' it is not bound to the list while it changes. BeginUpdate and EndUpdate, kept in
            ' Finally, hold back repainting even if a copy throws.
            Me.gridThermalLoads.DataSource = ucThermalLoadSelector.EMPTY_TL_SRC
            Me._tlSrc.Clear()

            If (Me.myMicrogrid IsNot Nothing) Then
                ' Microgrid loads are copied first and design-option loads after them, which sets
                ' the row order.
                Common.Collections.UtilFuncs.CopyTo(Me.myMicrogrid.ThermalLoads, Me._tlSrc)
            End If

            If (Me.myMDO IsNot Nothing) Then
                Common.Collections.UtilFuncs.CopyTo(Me.myMDO.ThermalLoads, Me._tlSrc)
            End If

            Me.gridThermalLoads.DataSource = Me._tlSrc
            Me.gridThermalLoads.AutoSizeCol(Me.gridThermalLoads.Cols.Item("StringID").Index)
            Me.gridThermalLoads.AutoSizeCol(Me.gridThermalLoads.Cols.Item("OwnerCol").Index)
        Finally
            Me.gridThermalLoads.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Items enter this list only in ReloadThermalLoadGrid, so later changes to the source
    ''' collections appear only after the next reload.
    ''' </summary>
    Private ReadOnly _tlSrc As New System.ComponentModel.BindingList(Of ThermalLoad)()
    ''' <summary>
    ''' A single instance shared by every selector and never filled here.
    ''' </summary>
    Private Shared ReadOnly EMPTY_TL_SRC As New Common.Databinding.UIDObservableKeyedBindingList(Of ThermalLoad)()

End Class
