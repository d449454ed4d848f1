Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs

''' <summary>
''' Control for picking from a list of variables.
''' </summary>
''' <remarks></remarks>
Public Class ucVariableSelector
    Inherits C1.Win.C1Input.DropDownForm

    '***************************************************************************
    ' Member Variables
    '***************************************************************************
    Private _site As Site

    ''' <summary>
    ''' All internal site level entities for this site.  This should correspond
    ''' to the current sources for this variable.
    ''' </summary>
    ''' <remarks></remarks>
    Private ReadOnly _entities As New ComponentModel.BindingList(Of Common.Entities.IEntity)

    ''' <summary>
    ''' The current selected variable.  I.e. the source that any derived variable
    ''' is currently pulling numbers from.
    ''' </summary>
    ''' <remarks></remarks>
    Private _selEnt As Common.Entities.IEntity = Nothing


    '***************************************************************************
    ' Properties
    '***************************************************************************
    ''' <summary>
    ''' Property underneath selection of sources for this variable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Site() As Site
        Get
            Return _site
        End Get
        Set(ByVal value As Site)
            _site = value
            Reload()
        End Set
    End Property

    Public Sub Reload(forSite As Site, exclusions As IEnumerable(Of Common.Entities.IEntity))
        _site = forSite
        Reload(exclusions)
    End Sub
    Public Sub Reload()
        Reload(New List(Of Common.Entities.Entity))
    End Sub

    ''' <summary>
    ''' Set the focus to the click able control (grid).
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub GrabFocus()
        gridVarEnts.Focus()
    End Sub

    ''' <summary>
    ''' Get/set for the variable entity currently selected for use in this variable.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SelectedVariable() As Common.Entities.IEntity
        Get
            Return _selEnt
        End Get
        Set(ByVal value As Common.Entities.IEntity)
            _selEnt = value
            'Ensure update of UI control
            gridVarEnts.Cols("Selected").Invalidate()
        End Set
    End Property


    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        gridVarEnts.DataSource = _entities
    End Sub

    Protected Overrides Sub OnClosed(e As EventArgs)
        MyBase.OnClosed(e)
        _site = Nothing
        Me.gridVarEnts.DataSource = Nothing
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        _site = Nothing
        Me.gridVarEnts.DataSource = Nothing
    End Sub

    Protected Sub Reload(excludes As IEnumerable(Of Common.Entities.IEntity))
        If _site Is Nothing Then Return
        'Suspend
        gridVarEnts.BeginUpdate()
        Try
            'Empty list and reload
            _entities.Clear()
            Using enm As IEnumerator(Of Microgrid) = _site.Microgrids.GetEnumerator
                While enm.MoveNext
                    Reload(enm.Current, excludes)
                End While
            End Using
            For Each wn As WaterNetwork In _site.Models.OfType(Of WaterNetwork)()
                Reload(wn, excludes)
            Next
        Finally
            'Update flexgrid 
            gridVarEnts.EndUpdate()
        End Try
    End Sub

    Protected Sub Reload(wn As WaterNetwork, excludes As IEnumerable(Of Common.Entities.IEntity))
        If wn Is Nothing Then Return

        'Pumps
        AddVariableEntities(Of WaterPump, WaterPumpSpec)(wn.Pumps, excludes)
        'Valves
        AddVariableEntities(Of WaterValve, WaterValveSpec)(wn.Valves, excludes)
        'Storage Tanks
        AddVariableEntities(Of WaterStorageTank, WaterStorageTankSpec)(wn.Tanks, excludes)
        'Pipes
        AddVariableEntities(Of WaterPipe, WaterPipeSpec)(wn.Pipes, excludes)

        'Water Design Options
        AddVariableEntities(wn.DesignOptions, excludes)
    End Sub

    Protected Sub Reload(mg As Microgrid, excludes As IEnumerable(Of Common.Entities.IEntity))
        If mg Is Nothing Then Return

        'Switches
        AddVariableEntities(Of Switch, SwitchSpec)(mg.Switches, excludes)
        'Transformers
        AddVariableEntities(Of Transformer, TransformerSpec)(mg.Transformers, excludes)
        'Diesel Tanks
        AddVariableEntities(Of DieselTank, DieselTankSpec)(mg.DieselTanks, excludes)
        'Propane Tanks
        AddVariableEntities(Of PropaneTank, PropaneTankSpec)(mg.PropaneTanks, excludes)
        'Lines
        AddVariableEntities(Of Line, LineSpec)(mg.Lines, excludes)

        'For all generators at each bus -- Leave buses out for now...
        For Each bus As Bus In mg.Busses
            'Diesel Generators
            AddVariableEntities(Of DieselGenerator, DieselGeneratorSpec)(bus.DieselGenerators, excludes)
            'Natural Gas Generators
            AddVariableEntities(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(bus.NaturalGasGenerators, excludes)
            'Solar Generators
            AddVariableEntities(Of SolarGenerator, SolarGeneratorSpec)(bus.SolarGenerators, excludes)
            'Wind Generators
            AddVariableEntities(Of WindGenerator, WindGeneratorSpec)(bus.WindGenerators, excludes)
            'Batteries
            AddVariableEntities(Of Battery, BatterySpec)(bus.Batteries, excludes)
            'UPS
            AddVariableEntities(Of UninterruptiblePowerSupply, UPSSpec)(bus.UninterruptiblePowerSupplies, excludes)
            'Inverters
            AddVariableEntities(Of Inverter, InverterSpec)(bus.Inverters, excludes)
        Next

        'Add Microgrid Specific Design Options
        AddVariableEntities(mg.DesignOptions, excludes)
    End Sub

    Private Sub AddVariableEntities(Of ItemT As {Common.Entities.IEntity, ISpecified(Of SpecT)}, SpecT As Specification)(itemList As IEnumerable(Of ItemT), excludes As IEnumerable(Of Common.Entities.IEntity))
        'Check all inputs to be sources and against the excludes list
        For Each ent As ItemT In itemList
            If ent.Specifications.Count > 1 AndAlso Not excludes.Contains(ent) Then
                _entities.Add(ent)
            End If
        Next
    End Sub
    Private Sub AddVariableEntities(itemList As IEnumerable(Of IComplexOption), excludes As IEnumerable(Of Common.Entities.IEntity))
        'Check all inputs to be sources and against the excludes list
        For Each ent As IComplexOption In itemList
            If ent.EnumeratedSize > 1 AndAlso Not excludes.Contains(CType(ent, Common.Entities.IEntity)) Then
                _entities.Add(CType(ent, Common.Entities.IEntity))
            End If
        Next
    End Sub

    Private Sub gridVarEnts_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridVarEnts.GetUnboundValue
        'Get columns of interest
        Dim selCol As Integer = gridVarEnts.Cols("Selected").Index
        Dim idCol As Integer = gridVarEnts.Cols("StringID").Index
        Dim ownerCol As Integer = gridVarEnts.Cols("OwnerCol").Index

        'Get entities
        Dim ent As Common.Entities.Entity = GetBoundRowItem(Of Common.Entities.Entity)(gridVarEnts, e.Row)

        If e.Col = selCol Then
            e.Value = (Not ent Is Nothing AndAlso ent Is _selEnt)
        ElseIf e.Col = idCol Then
            e.Value = If(ent Is Nothing, Nothing, ent.StringID)
        ElseIf e.Col = ownerCol Then
            Dim mge As IMicrogridEntity = TryCast(ent, IMicrogridEntity)
            If Not mge Is Nothing Then
                e.Value = mge.Microgrid.StringID
            Else
                Dim wne = TryCast(ent, IWaterEntity)
                If Not wne Is Nothing Then
                    e.Value = wne.WaterNetwork.StringID
                End If
            End If
        End If
    End Sub

    Private Sub gridVarEnts_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridVarEnts.SetUnboundValue
        'Get columns of interest
        Dim selCol As Integer = gridVarEnts.Cols("Selected").Index

        If e.Col = selCol Then
            Dim isSel As Boolean = CBool(e.Value)
            Dim ent As Common.Entities.Entity = GetBoundRowItem(Of Common.Entities.Entity)(gridVarEnts, e.Row)
            If isSel Then
                _selEnt = ent
            ElseIf _selEnt Is ent Then
                _selEnt = Nothing
            End If
            gridVarEnts.Cols(selCol).Invalidate()
        End If

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
