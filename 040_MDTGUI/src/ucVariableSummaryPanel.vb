''' <summary>
''' Lists, in panItems, one read-only text box for each microgrid or water-network component with
''' more than one specification and for each design option with more than one enumerated
''' realization. Setting Microgrid or WaterNetwork calls Reload, which detaches handlers from the
''' old boxes, disposes them, and loads microgrid items before water-network items. Each box keeps
''' its source object in Tag. Mouse enter, leave and double-click on a box are raised again as the
''' panel's own events, carrying that object. The toolbar reset button also calls Reload.
''' </summary>
Public Class ucVariableSummaryPanel

#Region "Control-Specific Text Box Class"

    ''' <summary>
    ''' Text box that hands mouse-wheel messages to its parent, so turning the wheel over a box
    ''' scrolls the container rather than the box's own text.
    ''' </summary>
    Private Class VariableTextBox
        Inherits TextBox

        Public Declare Ansi Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal Hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

        Protected Overrides Sub WndProc(ByRef m As Message)

            ' &H20A is WM_MOUSEWHEEL. It goes to the parent's handle and is not passed to the base
            ' WndProc, so the box never handles the wheel itself. This assumes the box has already
            ' been added to a parent.
            If m.Msg = &H20A Then

                SendMessage(Parent.Handle, m.Msg, m.WParam, m.LParam)

            Else

                MyBase.WndProc(m)

            End If

        End Sub

    End Class

#End Region

#Region "Events"

    Public Delegate Sub VariableBlockEnteredEventHandler(ByVal sender As Object, ByVal args As Common.Events.SingleValueEventArgs(Of Object))
    Public Event VariableBlockEntered As VariableBlockEnteredEventHandler

    Public Delegate Sub VariableBlockExitedEventHandler(ByVal sender As Object, ByVal args As Common.Events.SingleValueEventArgs(Of Object))
    Public Event VariableBlockExited As VariableBlockExitedEventHandler

    Public Delegate Sub VariableBlockDoubleClickedEventHandler(ByVal sender As Object, ByVal args As Common.Events.SingleValueEventArgs(Of Object))
    Public Event VariableBlockDoubleClicked As VariableBlockDoubleClickedEventHandler

#End Region

#Region "Properties"

    ''' <summary>
    ''' Either field may be Nothing, and then its section of the list is skipped during Reload.
    ''' </summary>
    Private WithEvents myMicrogrid As Microgrid = Nothing
    Private WithEvents myWaterNet As WaterNetwork = Nothing

    Public Property Microgrid As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(value As Microgrid)
            ' The check compares references, so assigning the same instance again does not reload.
            ' Changes made inside that object only appear after Reload or the reset button.
            If value IsNot myMicrogrid Then

                myMicrogrid = value
                Reload()

            End If
        End Set
    End Property

    Public Property WaterNetwork As WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(value As WaterNetwork)
            If value IsNot myWaterNet Then

                myWaterNet = value
                Reload()

            End If
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub Reload()

        ' The controls are copied into an array first, because the collection is cleared and then
        ' enumerated again for disposal. With no controls the upper bound is -1, which gives an
        ' empty array and the loops do nothing.
        Dim oldControls(panItems.Controls.Count - 1) As Control
        panItems.Controls.CopyTo(oldControls, 0)

        For Each ctl As Control In oldControls
            RemoveHandler ctl.MouseEnter, AddressOf txtVarSummary_MouseEnter
            RemoveHandler ctl.MouseLeave, AddressOf txtVarSummary_MouseLeave
            RemoveHandler ctl.MouseDoubleClick, AddressOf txtVarSummary_MouseDoubleClick
        Next

        ' The boxes are removed from the panel before they are disposed, after their handlers are
        ' gone, so a disposed box never stays in panItems.
        panItems.Controls.Clear()

        For Each ctl As Control In oldControls
            ctl.Dispose()
        Next

        ' Microgrid items are added first, so they appear above the water-network items.
        LoadMicrogridVariables()
        LoadWaterNetworkVariables()

    End Sub

#End Region

#Region "Private Methods"

    Private Sub LoadWaterNetworkVariables()

        If myWaterNet IsNot Nothing Then

            AddWNVariableSummaryItems(Of WaterPump, WaterPumpSpec)(myWaterNet.Pumps)
            AddWNVariableSummaryItems(Of WaterValve, WaterValveSpec)(myWaterNet.Valves)
            AddWNVariableSummaryItems(Of WaterStorageTank, WaterStorageTankSpec)(myWaterNet.Tanks)
            AddWNVariableSummaryItems(Of WaterPipe, WaterPipeSpec)(myWaterNet.Pipes)

            AddVariableSummaryItems(myWaterNet.DesignOptions)

        End If

    End Sub

    Private Sub LoadMicrogridVariables()

        If myMicrogrid IsNot Nothing Then

            AddMGVariableSummaryItems(Of Switch, SwitchSpec)(myMicrogrid.Switches)

            AddMGVariableSummaryItems(Of Transformer, TransformerSpec)(myMicrogrid.Transformers)

            AddMGVariableSummaryItems(Of DieselTank, DieselTankSpec)(myMicrogrid.DieselTanks)
            AddMGVariableSummaryItems(Of PropaneTank, PropaneTankSpec)(myMicrogrid.PropaneTanks)

            AddMGVariableSummaryItems(Of Line, LineSpec)(myMicrogrid.Lines)

            ' Bus components are grouped by bus: all qualifying generators, storage and inverters
            ' of one bus come before those of the next bus.
            For Each myBus As Bus In myMicrogrid.Busses
                AddBusVariableSummaryItems(Of DieselGenerator, DieselGeneratorSpec)(myBus.DieselGenerators)
                AddBusVariableSummaryItems(Of PropaneGenerator, PropaneGeneratorSpec)(myBus.PropaneGenerators)
                AddBusVariableSummaryItems(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(myBus.NaturalGasGenerators)
                AddBusVariableSummaryItems(Of SolarGenerator, SolarGeneratorSpec)(myBus.SolarGenerators)
                AddBusVariableSummaryItems(Of WindGenerator, WindGeneratorSpec)(myBus.WindGenerators)
                AddBusVariableSummaryItems(Of HydroGenerator, HydroGeneratorSpec)(myBus.HydroGenerators)

                AddBusVariableSummaryItems(Of Battery, BatterySpec)(myBus.Batteries)
                AddBusVariableSummaryItems(Of UninterruptiblePowerSupply, UPSSpec)(myBus.UninterruptiblePowerSupplies)

                AddBusVariableSummaryItems(Of Inverter, InverterSpec)(myBus.Inverters)
            Next

            AddVariableSummaryItems(myMicrogrid.DesignOptions)

        End If

    End Sub

    Private Sub AddBusVariableSummaryItems(Of ItemT As {Common.Entities.Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal itemList As IEnumerable(Of ItemT))

        For Each myItem In itemList

            ' Only components with a choice count as variables. An item with one specification is
            ' fixed and gets no box.
            If myItem.Specifications.Count > 1 Then AddBusVariableSummaryItem(Of ItemT, SpecT)(myItem)

        Next

    End Sub

    Private Sub AddBusVariableSummaryItem(Of ItemT As {Common.Entities.Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal item As ItemT)

        ' The label is the path microgrid/bus/item, followed by one tab-indented "-" line per
        ' specification. For example, two specifications give a three-line box.
        Dim txt As String = item.Microgrid.StringID & "/" & item.Bus.GetTypeAndIDString & "/" & item.GetTypeAndIDString

        For Each mySpec In item.Specifications

            txt &= vbCrLf & vbTab & "-" & mySpec.StringID

        Next

        AddVariableSummaryItem(item, txt)

    End Sub

    Private Sub AddMGVariableSummaryItems(Of ItemT As {Common.Entities.Entity, IMicrogridEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal itemList As IEnumerable(Of ItemT))

        For Each myItem In itemList

            If myItem.Specifications.Count > 1 Then AddMGVariableSummaryItem(Of ItemT, SpecT)(myItem)

        Next

    End Sub

    Private Sub AddMGVariableSummaryItem(Of ItemT As {Common.Entities.Entity, IMicrogridEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal item As ItemT)

        ' Same label format as the bus version, but without the bus segment.
        Dim txt As String = item.Microgrid.StringID & "/" & item.GetTypeAndIDString

        For Each mySpec In item.Specifications

            txt &= vbCrLf & vbTab & "-" & mySpec.StringID

        Next

        AddVariableSummaryItem(item, txt)

    End Sub

    Private Sub AddWNVariableSummaryItems(Of ItemT As {Common.Entities.Entity, IWaterEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal itemList As IEnumerable(Of ItemT))

        For Each myItem In itemList

            If myItem.Specifications.Count > 1 Then AddWNVariableSummaryItem(Of ItemT, SpecT)(myItem)

        Next

    End Sub

    Private Sub AddWNVariableSummaryItem(Of ItemT As {Common.Entities.Entity, IWaterEntity, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal item As ItemT)

        ' The path starts at the water network rather than a microgrid.
        Dim txt As String = item.WaterNetwork.StringID & "/" & item.GetTypeAndIDString

        For Each mySpec In item.Specifications

            txt &= vbCrLf & vbTab & "-" & mySpec.StringID

        Next

        AddVariableSummaryItem(item, txt)

    End Sub

    Private Sub AddVariableSummaryItems(ByVal itemList As IEnumerable(Of MicrogridDesignOption))

        For Each myItem In itemList

            ' An option with an enumerated size of 1 or less has no alternatives and is left out.
            If myItem.EnumeratedSize > 1 Then AddVariableSummaryItem(myItem)

        Next

    End Sub

    Private Sub AddVariableSummaryItem(ByVal item As MicrogridDesignOption)

        ' For example, an option with EnumeratedSize 4 gets a second line "-4 Possible
        ' Realizations".
        Dim txt As String = item.Microgrid.StringID & "/" & item.GetTypeAndIDString & vbCrLf & vbTab & "-" & item.EnumeratedSize.ToString & " Possible Realizations"

        AddVariableSummaryItem(item, txt)

    End Sub

    Private Sub AddVariableSummaryItems(ByVal itemList As IEnumerable(Of WaterNetworkDesignOption))

        For Each myItem In itemList

            If myItem.EnumeratedSize > 1 Then AddVariableSummaryItem(myItem)

        Next

    End Sub

    Private Sub AddVariableSummaryItem(ByVal item As WaterNetworkDesignOption)

        Dim txt As String = item.WaterNetwork.StringID & "/" & item.GetTypeAndIDString & vbCrLf & vbTab & "-" & item.EnumeratedSize.ToString & " Possible Realizations"

        AddVariableSummaryItem(item, txt)

    End Sub

    ''' <summary>
    ''' Shared builder for all items. The source object goes into Tag so the mouse handlers can
    ''' report it.
    ''' </summary>
    Private Sub AddVariableSummaryItem(ByVal item As Object, ByVal txt As String)

        Dim txtVariable As VariableTextBox = New VariableTextBox
        With txtVariable

            .Tag = item
            .Multiline = True
            .ReadOnly = True
            .BackColor = SystemColors.Info
            .Dock = DockStyle.Top
            .WordWrap = False
            .Text = txt
            .BorderStyle = BorderStyle.FixedSingle

        End With

        panItems.Controls.Add(txtVariable)
        ' Docking follows z-order, and bringing each new top-docked box to the front docks it
        ' beneath the earlier ones. As a result, the on-screen order matches the order of the Add
        ' calls.
        txtVariable.BringToFront()

        ' The height comes from the measured text in the box's font, including one line per
        ' specification, plus the box's top and bottom margins. The width stays as set by docking.
        Dim txtSize As Size = TextRenderer.MeasureText(txt, txtVariable.Font)
        Dim txtMargins As Integer = txtVariable.Margin.Top + txtVariable.Margin.Bottom

        txtVariable.ClientSize = New Size(txtVariable.Width, txtSize.Height + txtMargins)

        ' These are the handlers that Reload removes before disposing the boxes.
        AddHandler txtVariable.MouseEnter, AddressOf txtVarSummary_MouseEnter
        AddHandler txtVariable.MouseLeave, AddressOf txtVarSummary_MouseLeave
        AddHandler txtVariable.MouseDoubleClick, AddressOf txtVarSummary_MouseDoubleClick

    End Sub

    ''' <summary>
    ''' The sender is cast to Control so the Tag object can be read. A sender of another type raises
    ''' nothing.
    ''' </summary>
    Private Sub txtVarSummary_MouseEnter(sender As Object, e As EventArgs)

        Dim myCtl As Control = TryCast(sender, Control)

        If myCtl IsNot Nothing Then

            RaiseEvent VariableBlockEntered(Me, New Common.Events.SingleValueEventArgs(Of Object)(myCtl.Tag))

        End If

    End Sub

    Private Sub txtVarSummary_MouseLeave(sender As Object, e As EventArgs)

        Dim myCtl As Control = TryCast(sender, Control)

        If myCtl IsNot Nothing Then

            RaiseEvent VariableBlockExited(Me, New Common.Events.SingleValueEventArgs(Of Object)(myCtl.Tag))

        End If

    End Sub

    Private Sub txtVarSummary_MouseDoubleClick(sender As Object, e As EventArgs)

        Dim myCtl As Control = TryCast(sender, Control)

        If myCtl IsNot Nothing Then

            RaiseEvent VariableBlockDoubleClicked(Me, New Common.Events.SingleValueEventArgs(Of Object)(myCtl.Tag))

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list from the current Microgrid and WaterNetwork objects, picking up changes
    ''' made inside them.
    ''' </summary>
    Private Sub tsbResetVarSummary_Click(sender As Object, e As EventArgs) Handles tsbResetVarSummary.Click

        Reload()

    End Sub

#End Region

    ''' <summary>
    ''' No network is assigned here, so no variable boxes are loaded until one of the properties is
    ''' set.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub
End Class
