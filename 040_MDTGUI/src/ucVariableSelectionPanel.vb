' Builds a stack of read-only text boxes, one per selectable variable of the assigned microgrid
' realization, and reports mouse entry, exit and double-click on them as events. Assigning
' MicrogridRealization triggers Reload, which tears down the old boxes and rebuilds from the
' realization's equipment, each bus's equipment, then the microgrid's design options. Each box
' keeps its object in Tag, and the mouse handlers read it back from the sender, so Tag is the only
' link between a box and what it stands for.
Option Strict On
Option Explicit On
Option Infer Off

Imports C1.Win.C1FlexGrid

Imports DRANONO
Imports MDT
Imports Common.Entities
Imports Common.Events

Partial Public Class ucVariableSelectionPanel

    ''' <summary>
    ''' Each event passes the Tag of the box under the mouse, the entity or MicrogridDesignOption it
    ''' was built for; the sender is the panel, not the box.
    ''' </summary>
    Public Event VariableBlockEntered(sender As Object, args As SingleValueEventArgs(Of Object))
    Public Event VariableBlockExited(sender As Object, args As SingleValueEventArgs(Of Object))
    Public Event VariableBlockDoubleClicked(sender As Object, args As SingleValueEventArgs(Of Object))

    Private WithEvents myMGR As MicrogridRealization = Nothing

    Public ReadOnly Property Microgrid() As Microgrid
        Get
            If myMGR Is Nothing Then Return Nothing
            Return myMGR.Microgrid
        End Get
    End Property

    Public Property MicrogridRealization() As MicrogridRealization
        Get
            Return myMGR
        End Get
        Set(newMGR As MicrogridRealization)
            ' Reference comparison: assigning the same instance again does not rebuild, and
            ' assigning Nothing leaves the panel empty because Reload stops after removal.
            If Not newMGR Is myMGR Then
                myMGR = newMGR
                Call Reload()
            End If
        End Set
    End Property


    Public Sub Reload()
        ' Handlers are detached first so disposed boxes keep no delegates pointing at this panel.
        For Each ctl As Control In Me.Controls
            RemoveHandler ctl.MouseEnter, AddressOf txtVarSelection_MouseEnter
            RemoveHandler ctl.MouseLeave, AddressOf txtVarSelection_MouseLeave
            RemoveHandler ctl.MouseDoubleClick, AddressOf txtVarSelection_MouseDoubleClick
        Next
        ' Clear only detaches controls without disposing them, so they are copied out first and
        ' disposed afterwards; with no controls the upper bound is -1 and the array is empty.
        Dim removed(Me.Controls.Count - 1) As Control
        Call Me.Controls.CopyTo(removed, 0)
        Call Me.Controls.Clear()
        For Each ctl As Control In removed
            Call ctl.Dispose()
        Next

        ' Past this point myMGR, and so Me.Microgrid used for the design options, is non-null.
        If myMGR Is Nothing Then Return
        Dim mg As Microgrid = myMGR.Microgrid

        ' Microgrid-level equipment comes first, each kind paired with a lambda that fetches its
        ' specification from the realization and with the microgrid's own list of that kind.
        Call Me.AddMGRVariableSelectionItems(Of Switch, SwitchSpec)(myMGR.Switches, Function(sw As Switch) myMGR.GetSwitchSpecification(sw), mg.Switches)
        Call Me.AddMGRVariableSelectionItems(Of Transformer, TransformerSpec)(myMGR.Transformers, Function(trans As Transformer) myMGR.GetTransformerSpecification(trans), mg.Transformers)
        Call Me.AddMGRVariableSelectionItems(Of DieselTank, DieselTankSpec)(myMGR.DieselTanks, Function(tank As DieselTank) myMGR.GetDieselTankSpecification(tank), mg.DieselTanks)
        Call Me.AddMGRVariableSelectionItems(Of PropaneTank, PropaneTankSpec)(myMGR.PropaneTanks, Function(tank As PropaneTank) myMGR.GetPropaneTankSpecification(tank), mg.PropaneTanks)
        Call Me.AddMGRVariableSelectionItems(Of Line, LineSpec)(myMGR.Lines, Function(l As Line) myMGR.GetLineSpecification(l), mg.Lines)
        ' Bus-level equipment follows, one pass per bus realization, with specifications looked up
        ' on that bus realization rather than on myMGR.
        For Each bgr As BusRealization In myMGR.BusRealizations
            Dim bus As Bus = bgr.Bus
            Call Me.AddBusVariableSelectionItems(Of DieselGenerator, DieselGeneratorSpec)(bgr.DieselGenerators, Function(gen As DieselGenerator) bgr.GetDieselGeneratorSpecification(gen), bus.DieselGenerators)
            Call Me.AddBusVariableSelectionItems(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(bgr.NaturalGasGenerators, Function(gen As NaturalGasGenerator) bgr.GetNaturalGasGeneratorSpecification(gen), bus.NaturalGasGenerators)
            Call Me.AddBusVariableSelectionItems(Of SolarGenerator, SolarGeneratorSpec)(bgr.SolarGenerators, Function(gen As SolarGenerator) bgr.GetSolarGeneratorSpecification(gen), bus.SolarGenerators)
            Call Me.AddBusVariableSelectionItems(Of WindGenerator, WindGeneratorSpec)(bgr.WindGenerators, Function(gen As WindGenerator) bgr.GetWindGeneratorSpecification(gen), bus.WindGenerators)
            Call Me.AddBusVariableSelectionItems(Of Battery, BatterySpec)(bgr.Batteries, Function(bat As Battery) bgr.GetBatterySpecification(bat), bus.Batteries)
            Call Me.AddBusVariableSelectionItems(Of UninterruptiblePowerSupply, UPSSpec)(bgr.UninterruptiblePowerSupplies, Function(ups As UninterruptiblePowerSupply) bgr.GetUPSSpecification(ups), bus.UninterruptiblePowerSupplies)
            Call Me.AddBusVariableSelectionItems(Of Inverter, InverterSpec)(bgr.Inverters, Function(inv As Inverter) bgr.GetInverterSpecification(inv), bus.Inverters)
        Next bgr
        Call AddVariableSelectionItems(Me.Microgrid.DesignOptions)
    End Sub
    Private Sub AddBusVariableSelectionItem(Of ItemT As {Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification)(item As ItemT, spec As SpecT)
        ' Two lines of text: microgrid ID / bus / item, then a tab-indented dash with the
        ' specification ID, or "<unspecified>" when spec is Nothing.
        Dim txt As String = item.Microgrid.StringID & "/" & item.Bus.GetTypeAndIDString & "/" & item.GetTypeAndIDString & vbNewLine & vbTab & "-" & If(spec Is Nothing, "<unspecified>", spec.StringID)
        Call AddVariableSelectionItem(item, txt)
    End Sub
    Private Sub AddMGVariableSelectionItem(Of ItemT As {Entity, IMicrogridEntity, ISpecified(Of SpecT)}, SpecT As Specification)(item As ItemT, spec As SpecT)
        Dim txt As String = item.Microgrid.StringID & "/" & item.GetTypeAndIDString & vbNewLine & vbTab & "-" & If(spec Is Nothing, "<unspecified>", spec.StringID)
        Call AddVariableSelectionItem(item, txt)
    End Sub
    Private Sub AddVariableSelectionItems(itemList As IEnumerable(Of MicrogridDesignOption))
        For Each mgdo As MicrogridDesignOption In itemList
            ' An option with EnumeratedSize of 1 or less offers no choice, so it gets no box.
            If mgdo.EnumeratedSize > 1 Then
                Call AddVariableSelectionItem(mgdo)
            End If
        Next
    End Sub
    Private Sub AddVariableSelectionItem(item As MicrogridDesignOption)
        Dim txt As String = item.Microgrid.StringID & "/" & item.GetTypeAndIDString
        Call AddVariableSelectionItem(item, txt)
    End Sub
    Private Sub AddVariableSelectionItem(item As Object, txt As String)
        ' WordWrap off keeps each text line unwrapped, so the unconstrained measurement below
        ' matches what is shown.
        Dim txtbx As New TextBox With {.Tag = item, .Multiline = True, .ReadOnly = True,
                                            .BackColor = SystemColors.Info, .Dock = DockStyle.Top,
                                            .WordWrap = False, .Text = txt, .BorderStyle = BorderStyle.FixedSingle}
        Me.Controls.Add(txtbx)
        ' Top-docked controls are laid out from the back of the z-order, so bringing each new box
        ' to the front places it below earlier ones, keeping boxes in call order.
        txtbx.BringToFront()
        Dim textSize As Size = System.Windows.Forms.TextRenderer.MeasureText(txt, txtbx.Font)
        Dim margins As Integer = txtbx.Margin.Top + txtbx.Margin.Bottom
        ' Height fits the measured text plus vertical margins, e.g. two lines measuring 26 px with
        ' margins 3 and 3 give a client height of 32; width comes from docking.
        txtbx.ClientSize = New Size(txtbx.Width, textSize.Height + margins)

        AddHandler txtbx.MouseEnter, AddressOf txtVarSelection_MouseEnter
        AddHandler txtbx.MouseLeave, AddressOf txtVarSelection_MouseLeave
        AddHandler txtbx.MouseDoubleClick, AddressOf txtVarSelection_MouseDoubleClick
    End Sub
    Private Sub txtVarSelection_MouseEnter(sender As Object, e As EventArgs)
        ' A sender that is not a Control raises nothing; the same guard applies in the exit and
        ' double-click handlers.
        Dim ctl As Control = TryCast(sender, Control)
        If ctl Is Nothing Then Exit Sub
        RaiseEvent VariableBlockEntered(Me, New SingleValueEventArgs(Of Object)(ctl.Tag))
    End Sub
    Private Sub txtVarSelection_MouseLeave(sender As Object, e As EventArgs)
        Dim ctl As Control = TryCast(sender, Control)
        If ctl Is Nothing Then Exit Sub
        RaiseEvent VariableBlockExited(Me, New SingleValueEventArgs(Of Object)(ctl.Tag))
    End Sub
    Private Sub txtVarSelection_MouseDoubleClick(sender As Object, e As EventArgs)
        Dim ctl As Control = TryCast(sender, Control)
        If ctl Is Nothing Then Exit Sub
        RaiseEvent VariableBlockDoubleClicked(Me, New SingleValueEventArgs(Of Object)(ctl.Tag))
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
