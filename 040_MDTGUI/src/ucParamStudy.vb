' Lets the user choose which specifications or design-option realizations of one selected entity
' take part in a parameter study, and fix the specification or realization of every other varying
' entity on the site. Setting Entity or ParameterStudyConfig rebinds the grids. The spec grid
' serves entities with specifications and the realization grid serves complex options; their
' include checkboxes are unbound cells read from and written to the shared ParameterStudyConfig.
' ReloadVariables walks each microgrid, bus and design option and adds a VariableSelection or
' ComplexVariableSelection row for every entity with more than one choice. Change handlers on
' those rows push edits from the drop-down editors back into the config. OnLoad needs the config
' to be set already, and disposal detaches the config handlers and the row handlers and closes the
' editor forms.
Imports C1.Win.C1Input
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip
Imports C1.Framework
Imports C1.Win.C1SplitContainer
Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Events
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Units
Imports Common.Util
Imports C1Common
Imports C1Common.FlexGrid

Partial Public Class ucParamStudy
    Inherits UserControl

#Region " CONSTANTS "
    ''' <summary>
    ''' Shared empty lists, each passed to RebindGrid as the fallback source, so a grid with nothing
    ''' to show is bound to an empty list rather than left without a source. Being Shared, every
    ''' instance of this control uses the same objects.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SPEC_SRC As New UIDObservableKeyedBindingList(Of Specification)()
    Private Shared ReadOnly EMPTY_REALIZATION_SRC As New UIDObservableKeyedBindingList(Of IComplexOptionRealization)()
    Private Shared ReadOnly EMPTY_VAR_SRC As New UIDObservableKeyedBindingListWithUndo(Of VariableSelection)()
    Private Shared ReadOnly EMPTY_COMPLEXVAR_SRC As New UIDObservableKeyedBindingListWithUndo(Of ComplexVariableSelection)()
    ''' <summary>
    ''' Column-name to tooltip-text maps filled once in the static constructor; HandleAllToolTip
    ''' looks up the hovered column in them.
    ''' </summary>
    Private Shared ReadOnly SPEC_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly REAL_PROP_DESC As IDictionary(Of String, String)
    Private Shared ReadOnly CVAR_PROP_DESC As IDictionary(Of String, String)
    ''' <summary>
    ''' Width reserved for the grid error icon, passed to each HandleAllToolTip call in the
    ''' MouseMove handlers.
    ''' </summary>
    Public Const GRID_ERROR_ICON_WIDTH As Integer = 13
#End Region

#Region " MEMBER VARIABLES "
    ' Backing variables for properties
    Private _paramStudyConfig As ParameterStudyConfig
    ''' <summary>
    ''' The entity whose own choices are edited. When it carries specifications it drives the spec
    ''' grid, and when it is an IComplexOption it drives the realization grid.
    ''' AddVariableSummaryItem skips it so it never shows up as a variable of its own study.
    ''' </summary>
    Private _entity As Object
    ''' <summary>
    ''' Set by RebindSpecGrid from the properties of the entity's baseline spec type. OnLoad reads
    ''' them to show or hide the matching spec columns, so they only take effect when Entity is set
    ''' before the control loads.
    ''' </summary>
    Private _hasCapacityProp, _hasMaxChargeRate, _hasMaxDischargeRate, _hasEnergyCapacity, _hasVoltage As Boolean
    ''' <summary>
    ''' Editor instances created once in OnLoad and shared by every row; before each opening they
    ''' are refilled from the current row's entity or design option.
    ''' </summary>
    Private _currentSpecEditor As ISingleSpecSelector
    Private _currentRealizationEditor As ucRealizationSelector

    ' Spec grid sort undo
    Private _specSortUndo As UndoableSort(Of Specification)

    ''' <summary>
    ''' Rows bound to gridVars and gridComplexVars. Each item gets a change handler in
    ''' AddVariableSummaryItem, which is removed again in ReloadVariables and on dispose. The list
    ''' objects live as long as the control; only their contents are cleared and refilled.
    ''' </summary>
    Private WithEvents _variableSelections As New UIDObservableKeyedBindingListWithUndo(Of VariableSelection)(8, SortType.Default)
    Private WithEvents _complexVariableSelections As New UIDObservableKeyedBindingListWithUndo(Of ComplexVariableSelection)(8, SortType.Default)
#End Region

#Region "PROPERTIES"

    ''' <summary>
    ''' Optional. While it is Nothing, spec-grid sorts still happen but AfterGridSort records no
    ''' undo entry for them.
    ''' </summary>
    Private _UndoStack As UndoStack
    <System.ComponentModel.Browsable(False)>
    Public Property UndoStack As UndoStack
        Get
            Return _UndoStack
        End Get
        Set(value As UndoStack)
            _UndoStack = value
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property VariableSelections As UIDObservableKeyedBindingListWithUndo(Of VariableSelection)
        Get
            ' Always the same list instance, so a caller holding it sees every reload made by
            ' ReloadVariables.
            Return _variableSelections
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public ReadOnly Property ComplexVariableSelections As UIDObservableKeyedBindingListWithUndo(Of ComplexVariableSelection)
        Get
            Return _complexVariableSelections
        End Get
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property Entity As Object
        Get
            Return _entity
        End Get
        Set(value As Object)
            ' Both grids are first bound to the empty lists, so no rows of the previous entity
            ' stay bound while _entity already points at the new one. Then the default selections
            ' for the new entity go into the config, and only then are the grids rebound to its
            ' real items.
            RebindGrid(gridSpecs, EMPTY_SPEC_SRC, EMPTY_SPEC_SRC, AddressOf list_SortApplied)
            RebindGrid(gridRealizations, EMPTY_REALIZATION_SRC, EMPTY_REALIZATION_SRC, AddressOf list_SortApplied)
            _entity = value
            ' These add defaults only while the config has no selections at all; see
            ' SetDefaultSpecSelections.
            SetDefaultSpecSelections()
            SetDefaultRealizationSelections()
            ' At most one of these binds rows: RebindSpecGrid acts for ISpecifiedBase entities
            ' that are not complex options, and RebindRealizationGrid acts for IComplexOption
            ' ones.
            RebindSpecGrid()
            RebindRealizationGrid()
        End Set
    End Property

    <System.ComponentModel.Browsable(False)>
    Public Property ParameterStudyConfig As ParameterStudyConfig
        Get
            Return _paramStudyConfig
        End Get
        Set(value As ParameterStudyConfig)
            ' A new config gets the current entity's defaults first, so ReloadVariables (called
            ' from RebindVarGrids) sees them. The variable panels are then collapsed or opened to
            ' match the rebuilt lists.
            _paramStudyConfig = value
            SetDefaultSpecSelections()
            SetDefaultRealizationSelections()
            RebindVarGrids()
            ManageVariblePanelCollapsedStates()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Pushes a finished grid sort onto the undo stack through UtilFuncs. Without an UndoStack the
    ''' sort stays applied but cannot be undone.
    ''' </summary>
    Public Sub AfterGridSort(Of T)(grid As C1FlexGrid, undoable As UndoableSort(Of T))
        If UndoStack IsNot Nothing Then
            UtilFuncs.AfterGridSort(Of T)(grid, undoable, UndoStack)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds both variable lists from the site, and only when a config exists. The order is:
    ''' prune stale choices from the config, unhook and clear the old rows, add one row per entity
    ''' or design option with more than one choice, then give a default to every row the config does
    ''' not cover.
    ''' </summary>
    Protected Sub ReloadVariables()
        ' Update the param config
        If _paramStudyConfig IsNot Nothing Then
            ' Pruning comes first so that GetSpecForEntity and GetRealizationForDesignOption, used
            ' while adding rows, cannot hand back a choice the entity no longer offers.
            UpdateParamStudyConfig()
            ' Drop the variables of any earlier load before the lists are rebuilt
            For Each oldVs As VariableSelection In _variableSelections
                ' The handler is removed before Clear so a discarded row can no longer reach
                ' ChangedSpecOfVariable and write into the config after it has left the grid.
                RemoveHandler oldVs.ChangedSelectedSpecification, AddressOf ChangedSpecOfVariable
            Next oldVs
            _variableSelections.Clear()
            For Each oldCvs As ComplexVariableSelection In _complexVariableSelections
                RemoveHandler oldCvs.ChangedRealization, AddressOf ChangedRealizationOfVariable
            Next oldCvs
            _complexVariableSelections.Clear()
            ' Microgrid design option realizations
            For Each mg As Microgrid In Driver.INSTANCE.Site.Microgrids
                ' Spec-based variables
                ' Switches
                AddMGVariableSummaryItems(Of Switch, SwitchSpec)(mg.Switches)
                ' Transformers
                AddMGVariableSummaryItems(Of Transformer, TransformerSpec)(mg.Transformers)
                ' Diesel Tanks
                AddMGVariableSummaryItems(Of DieselTank, DieselTankSpec)(mg.DieselTanks)
                ' Propane Tanks
                AddMGVariableSummaryItems(Of PropaneTank, PropaneTankSpec)(mg.PropaneTanks)
                ' Lines
                AddMGVariableSummaryItems(Of Line, LineSpec)(mg.Lines)
                ' Busses
                For Each b As Bus In mg.Busses
                    ' Diesel Generators
                    AddBusVariableSummaryItems(Of DieselGenerator, DieselGeneratorSpec)(b.DieselGenerators)
                    ' Propane Generators
                    AddBusVariableSummaryItems(Of PropaneGenerator, PropaneGeneratorSpec)(b.PropaneGenerators)
                    ' Natural Gas Generators
                    AddBusVariableSummaryItems(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(b.NaturalGasGenerators)
                    ' Photovoltaics
                    AddBusVariableSummaryItems(Of SolarGenerator, SolarGeneratorSpec)(b.SolarGenerators)
                    ' Wind Turbines
                    AddBusVariableSummaryItems(Of WindGenerator, WindGeneratorSpec)(b.WindGenerators)
                    ' Batteries
                    AddBusVariableSummaryItems(Of Battery, BatterySpec)(b.Batteries)
                    ' Battery Chargers
                    AddBusVariableSummaryItems(Of UninterruptiblePowerSupply, UPSSpec)(b.UninterruptiblePowerSupplies)
                    ' Inverters
                    AddBusVariableSummaryItems(Of Inverter, InverterSpec)(b.Inverters)
                Next b
                ' Design option
                AddVariableSummaryItems(mg.DesignOptions)
            Next mg

            ' Default any selected specs to the current one, if not already set
            For Each vs As VariableSelection In _variableSelections
                ' If the config already holds a spec for this entity, AddVariableSummaryItem has
                ' already copied it into the row, so the row is left as it is.
                If _paramStudyConfig.GetSpecForEntity(vs.Entity) IsNot Nothing Then
                    Continue For
                ElseIf vs.SelectedSpecification Is Nothing Then
                    ' Otherwise the row falls back to the entity's first base specification, and
                    ' to Nothing when it has none. This assignment comes after AddHandler, so if
                    ' the setter raises ChangedSelectedSpecification, ChangedSpecOfVariable also
                    ' stores the default in the config.
                    Dim ispec As ISpecifiedBase = TryCast(vs.Entity, ISpecifiedBase)
                    If ispec IsNot Nothing Then
                        vs.SelectedSpecification = ispec.BaseSpecifications.FirstOrDefault()
                    End If
                End If
            Next vs

            ' Default any selected realizations to the current one, if not already set
            For Each cvs As ComplexVariableSelection In _complexVariableSelections
                ' Same rule for design options: a realization the config already knows wins, and
                ' otherwise the default is read from the config's SelectedRealizations for that
                ' design option.
                If _paramStudyConfig.GetRealizationForDesignOption(cvs.DesignOption) IsNot Nothing Then
                    Continue For
                ElseIf cvs.SelectedRealization Is Nothing Then
                    If cvs.SelectedRealization Is Nothing Then
                        cvs.SelectedRealization = _paramStudyConfig.SelectedRealizations(cvs.DesignOption)
                    End If
                End If
            Next cvs
        End If
    End Sub

    ''' <summary>
    ''' Forces a validation of the grid data.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub InvalidateGrid()
        ' Repainting makes each grid ask for its unbound cells again through the GetUnboundValue
        ' handlers, so checkboxes and names reflect the current config.
        gridSpecs.Invalidate()
        gridVars.Invalidate()
        gridComplexVars.Invalidate()
        gridRealizations.Invalidate()
    End Sub


    ''' <summary>
    ''' Forces the editing of the grid to complete.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FinishEditing()
        ' Commits any open cell editor in every grid, so pending values reach the bound items or
        ' SetUnboundValue before a caller reads the config.
        gridSpecs.FinishEditing()
        gridVars.FinishEditing()
        gridComplexVars.FinishEditing()
        gridRealizations.FinishEditing()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' All setup is skipped in the designer, where no config or site exists.
        If Not DesignMode Then
            ' Initialize the grids
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridRealizations, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridVars, True, True)
            DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridComplexVars, True, True)

            ' There is no null check here, so ParameterStudyConfig must be assigned before the
            ' control is loaded at run time.
            _paramStudyConfig.AddHandlers(Entity)

            ' Hide the notes column
            gridSpecs.Cols("Notes").Visible = False
            gridVars.Cols("Notes").Visible = False
            gridComplexVars.Cols("Notes").Visible = False
            gridRealizations.Cols("Notes").Visible = False

            ' Initially size the ID column.
            gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)
            gridRealizations.AutoSizeCol(gridRealizations.Cols("StringID").Index)

            ' Set specification grid column visibility
            gridSpecs.Cols("RealVoltage").Visible = _hasVoltage
            gridSpecs.Cols("ReactiveVoltage").Visible = _hasVoltage
            gridSpecs.Cols("Capacity").Visible = _hasCapacityProp
            gridSpecs.Cols("MaxChargeRate").Visible = _hasMaxChargeRate
            gridSpecs.Cols("MaxDischargeRate").Visible = _hasMaxDischargeRate
            gridSpecs.Cols("EnergyCapacity").Visible = _hasEnergyCapacity

            ' Set up the specification drop down
            _currentSpecEditor = New ucSingleSpecSelector()
            cddcSpecs.DropDownForm = CType(_currentSpecEditor, DropDownForm)
            gridVars.Cols("SelectedSpecification").Editor = cddcSpecs
            ' Set up complex variable selection drop down
            _currentRealizationEditor = New ucRealizationSelector()
            cddcRealizations.DropDownForm = _currentRealizationEditor
            gridComplexVars.Cols("SelectedRealizationName").Editor = cddcRealizations
            ' Merge down the voltage headers if necessary
            If _hasVoltage Then
                UtilFuncs.MergeDownAllHeaderCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
                UtilFuncs.MergeAndFormatVoltageCells(gridSpecs, "RealVoltage", "ReactiveVoltage")
            Else
                gridSpecs.Rows.Fixed = 1
            End If

            ' The panels are set to match the current grid sources once the grids exist, since the
            ' config setter may have run before load.
            ManageVariblePanelCollapsedStates()
        End If
    End Sub


    ''' <summary>
    ''' Passed as the sort callback to every RebindGrid call. It returns immediately, and a subclass
    ''' can override it to react to list sorts.
    ''' </summary>
    Protected Overridable Sub list_SortApplied(Of T)(ByVal who As ISortable(Of T), ByVal args As EventArgs)
        Return
    End Sub

    ''' <summary>
    ''' Runs before the spec drop-down opens: it loads the shared editor with the base specs,
    ''' current choice and null spec of the current gridVars row's entity. The opening is cancelled
    ''' when that entity does not carry specifications.
    ''' </summary>
    Private Sub cddcSpecs_BeforeDropDownOpen(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cddcSpecs.BeforeDropDownOpen
        ' Get the variable selection
        Dim vs As VariableSelection = GetBoundRowItem(Of VariableSelection)(gridVars, gridVars.Row)
        Dim ispec As ISpecifiedBase = TryCast(vs.Entity, ISpecifiedBase)
        If ispec Is Nothing Then
            e.Cancel = True
        Else
            ' Get all base specs for the selected entity
            Dim srcSpecs As IReadOnlyKeyedCollection(Of Guid, Specification) = ispec.BaseSpecifications
            ' Wraps the entity's read-only keyed view in the UIDKeyedCollection type that the
            ' editor's Specifications property takes.
            Dim specs As UIDKeyedCollection(Of Specification) = New UIDKeyedCollection(Of Specification)(srcSpecs, 0)
            ' Add the selection menu to the drop down
            _currentSpecEditor.Specifications = specs

            ' Set current spec
            _currentSpecEditor.SelectedSpec = vs.SelectedSpecification

            ' Set null spec
            _currentSpecEditor.NullSpec = ispec.NullSpecification
        End If
    End Sub

    Private Sub cddcSpecs_DropDownOpened(sender As Object, e As EventArgs) Handles cddcSpecs.DropDownOpened
        ' Give the editor focus so keyboard search will work
        _currentSpecEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Applies the editor's choice only if the current cell is the SelectedSpecification column and
    ''' the row is bound to a VariableSelection.
    ''' </summary>
    Private Sub cddcSpecs_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcSpecs.DropDownClosed
        Dim row As Integer = gridVars.Row
        Dim col As Integer = gridVars.Col
        Dim specCol As Integer = gridVars.Cols("SelectedSpecification").Index

        If col = specCol Then
            ' Get the variable selection
            Dim vs As VariableSelection = GetBoundRowItem(Of VariableSelection)(gridVars, row)
            If vs IsNot Nothing Then
                ' Finish editing
                Dim spec As Specification = _currentSpecEditor.SelectedSpec
                ' Editing is finished before the row item is updated, so closing the cell editor
                ' cannot overwrite the new choice. The assignment then reaches
                ' ChangedSpecOfVariable through the row's change handler, and the cell text is set
                ' to the spec's StringID.
                gridVars.FinishEditing()
                vs.SelectedSpecification = spec
                cddcSpecs.Value = spec.StringID
                ' Repaints just this row so the new spec name shows at once.
                gridVars.Rows(row).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Despite its name this handles BeforeDropDownOpen. It lists every realization of the current
    ''' row's design option, from Enumerate(False), in a fresh bound list and preselects the row's
    ''' current realization.
    ''' </summary>
    Private Sub cddcRealizations_BeforeEdit(sender As Object, e As EventArgs) Handles cddcRealizations.BeforeDropDownOpen
        ' Get the current cell
        Dim row As Integer = gridComplexVars.Row
        ' Get the variable selection
        Dim vs As ComplexVariableSelection = GetBoundRowItem(Of ComplexVariableSelection)(gridComplexVars, row)

        ' Get all base realizations for the selected option
        Dim realizations As UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization) = _
            New UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization)(vs.DesignOption.Enumerate(False), 0, SortType.Default)
        ' Add the selection menu to the drop down
        _currentRealizationEditor.Realizations = realizations

        ' Set current realization
        _currentRealizationEditor.SelectedRealization = vs.SelectedRealization
    End Sub

    Private Sub cddcRealizations_DropDownOpened(sender As Object, e As EventArgs) Handles cddcRealizations.DropDownOpened
        ' Give the editor focus so keyboard search will work
        _currentRealizationEditor.GrabFocus()
    End Sub

    ''' <summary>
    ''' Works like cddcSpecs_DropDownClosed for realizations: it finishes editing, stores the choice
    ''' on the row item, shows its StringID and repaints the row.
    ''' </summary>
    Private Sub cddcRealizations_DropDownClosed(sender As Object, e As DropDownClosedEventArgs) Handles cddcRealizations.DropDownClosed
        ' Verify that this is the drop down we want
        Dim row As Integer = gridComplexVars.Row
        Dim col As Integer = gridComplexVars.Col
        Dim realColIdx As Integer = gridComplexVars.Cols("SelectedRealizationName").Index
        If col = realColIdx Then
            ' Get the variable selection
            Dim cvs As ComplexVariableSelection = GetBoundRowItem(Of ComplexVariableSelection)(gridComplexVars, row)

            If cvs IsNot Nothing Then
                ' Finish editing
                Dim real As IComplexOptionRealization = _currentRealizationEditor.SelectedRealization
                gridComplexVars.FinishEditing()

                ' Apply the change
                cvs.SelectedRealization = real
                cddcRealizations.Value = real.StringID
                gridComplexVars.Rows(row).Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clean-up on dispose: it detaches the config handlers added in OnLoad, closes both editor
    ''' forms, and unhooks every row's change handler so the rows no longer call back into this
    ''' control.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        If _paramStudyConfig IsNot Nothing Then
            _paramStudyConfig.RemoveHandlers()
            _paramStudyConfig = Nothing
        End If
        ' The spec editor is held through its interface, so it is cast to DropDownForm and then to
        ' Form before it can be closed.
        If _currentSpecEditor IsNot Nothing AndAlso TypeOf (_currentSpecEditor) Is DropDownForm Then
            CType((CType(_currentSpecEditor, DropDownForm)), Form).Close()
        End If
        If _currentRealizationEditor IsNot Nothing AndAlso TypeOf (_currentRealizationEditor) Is DropDownForm Then
            CType(_currentRealizationEditor, Form).Close()
        End If
        For Each vs In Me.VariableSelections
            RemoveHandler vs.ChangedSelectedSpecification, AddressOf ChangedSpecOfVariable
        Next
        For Each cvs In Me.ComplexVariableSelections
            RemoveHandler cvs.ChangedRealization, AddressOf ChangedRealizationOfVariable
        Next
    End Sub

    ''' <summary>
    ''' Assign value for include checkbox column (Selected)
    ''' </summary>
    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' Do nothing if there is no benchmark selected
        If _entity Is Nothing Then
            e.Value = False
            Return
        End If
        If _paramStudyConfig Is Nothing Then
            e.Value = False
            Return
        End If

        ' Get the column index
        Dim selectedColIdx As Integer = gridSpecs.Cols("Selected").Index
        Dim capacityColIdx As Integer = gridSpecs.Cols("Capacity").Index
        Dim maxChargeRateColIdx As Integer = gridSpecs.Cols("MaxChargeRate").Index
        Dim maxDischargeRateColIdx As Integer = gridSpecs.Cols("MaxDischargeRate").Index
        Dim energyCapacityColIdx As Integer = gridSpecs.Cols("EnergyCapacity").Index

        ' The Selected cell shows whether the config holds this spec for the entity. Each of the
        ' four numeric columns reads the spec property of the same name by reflection, so a spec
        ' whose type lacks that property shows 0.
        If e.Col = selectedColIdx Then
            ' Check if the selected item is part of the treatment
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = False
            Else
                e.Value = _paramStudyConfig.ContainsSpecification(_entity, spec)
            End If
        ElseIf e.Col = capacityColIdx Then
            ' Return the capacity of a specification.
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = 0
            Else
                Dim specProp As System.Reflection.PropertyInfo
                ' GetProperty with Type.EmptyTypes finds only a public property of that name that
                ' takes no index parameters. DirectCast then needs the value to be boxed as a
                ' Double.
                specProp = spec.[GetType]().GetProperty("Capacity", Type.EmptyTypes)
                If specProp Is Nothing Then
                    e.Value = 0
                Else
                    e.Value = DirectCast(specProp.GetValue(spec), Double)
                End If
            End If
        ElseIf e.Col = maxChargeRateColIdx Then
            ' Return the max charge rate of a specification.
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = 0
            Else
                Dim specProp As System.Reflection.PropertyInfo
                specProp = spec.[GetType]().GetProperty("MaxChargeRate", Type.EmptyTypes)
                If specProp Is Nothing Then
                    e.Value = 0
                Else
                    e.Value = DirectCast(specProp.GetValue(spec), Double)
                End If
            End If
        ElseIf e.Col = maxDischargeRateColIdx Then
            ' Return the max discharge rate of a specification.
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = 0
            Else
                Dim specProp As System.Reflection.PropertyInfo
                specProp = spec.[GetType]().GetProperty("MaxDischargeRate", Type.EmptyTypes)
                If specProp Is Nothing Then
                    e.Value = 0
                Else
                    e.Value = DirectCast(specProp.GetValue(spec), Double)
                End If
            End If
        ElseIf e.Col = energyCapacityColIdx Then
            ' Return the energy capacity of a specification.
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then
                e.Value = 0
            Else
                Dim specProp As System.Reflection.PropertyInfo
                specProp = spec.[GetType]().GetProperty("EnergyCapacity", Type.EmptyTypes)
                If specProp Is Nothing Then
                    e.Value = 0
                Else
                    e.Value = DirectCast(specProp.GetValue(spec), Double)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assign value for include checkbox column (Selected)
    ''' </summary>
    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Checking the Selected box adds the spec to the config for the current entity and
        ' unchecking removes it. The whole column is then repainted so every row reads its state
        ' again.
        Dim includeColIdx As Integer = gridSpecs.Cols("Selected").Index

        ' Do nothing if there is no benchmark selected
        If _entity Is Nothing Then Return
        If _paramStudyConfig Is Nothing Then Return

        If e.Col = includeColIdx Then
            Dim spec As Specification = GetBoundRowItem(Of Specification)(gridSpecs, e.Row)
            If spec Is Nothing Then Return

            If CBool(e.Value) Then
                ' Add 
                _paramStudyConfig.AddSpecification(Entity, spec)
            Else
                ' Remove
                _paramStudyConfig.RemoveSpecification(Entity, spec)
            End If

            ' Refresh the checkbox
            gridSpecs.Cols(includeColIdx).Invalidate()
        End If
    End Sub

    ''' <summary>
    ''' Assign value for include checkbox column (Selected)
    ''' </summary>
    Private Sub gridRealizations_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridRealizations.GetUnboundValue
        ' Do nothing if there is no benchmark selected
        If _entity Is Nothing Then
            e.Value = False
            Return
        End If
        If _paramStudyConfig Is Nothing Then
            e.Value = False
            Return
        End If

        ' Get the column index
        Dim stringIDColIdx As Integer = gridRealizations.Cols("StringID").Index
        Dim notesColIdx As Integer = gridRealizations.Cols("Notes").Index
        Dim selectedColIdx As Integer = gridRealizations.Cols("Selected").Index

        ' In this grid StringID and Notes are unbound as well and come straight from the
        ' realization. Selected asks the config whether the entity, taken as a design option,
        ' includes the realization.
        If e.Col = selectedColIdx Then
            ' Check if the selected item is part of the treatment
            Dim realization As IComplexOptionRealization = GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, e.Row)
            If realization Is Nothing Then
                e.Value = False
            Else
                ' TryCast gives Nothing for entities that are not complex options. The realization
                ' grid only gets rows for an IComplexOption entity, per RebindRealizationGrid.
                Dim dsgnOpt As IComplexOption = TryCast(_entity, IComplexOption)
                e.Value = _paramStudyConfig.ContainsDesignOptionRealization(dsgnOpt, realization)
            End If
        ElseIf e.Col = stringIDColIdx Then
            ' Return the realization stringID.
            Dim realization As IComplexOptionRealization = GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, e.Row)
            If realization Is Nothing Then
                e.Value = ""
            Else
                e.Value = realization.StringID
            End If
        ElseIf e.Col = notesColIdx Then
            ' Return the realization notes.
            Dim realization As IEntity = TryCast(GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, e.Row), IEntity)
            If realization Is Nothing Then
                e.Value = ""
            Else
                e.Value = realization.Notes
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assign value for include checkbox column (Selected)
    ''' </summary>
    Private Sub gridComplexVars_GetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridComplexVars.GetUnboundValue
        ' Do nothing if there is no benchmark selected
        If _entity Is Nothing Then
            e.Value = False
            Return
        End If
        If _paramStudyConfig Is Nothing Then
            e.Value = False
            Return
        End If

        ' Get the column index
        Dim selectedRealizationNameIdx As Integer = gridComplexVars.Cols("SelectedRealizationName").Index
        Dim notesColIdx As Integer = gridComplexVars.Cols("Notes").Index

        ' The name column shows the ID of the row's chosen realization, or an empty string when
        ' nothing is chosen yet.
        If e.Col = selectedRealizationNameIdx Then
            ' Return the realization stringID.
            Dim selection As ComplexVariableSelection = GetBoundRowItem(Of ComplexVariableSelection)(gridComplexVars, e.Row)
            If selection Is Nothing OrElse selection.SelectedRealization Is Nothing Then
                e.Value = ""
            Else
                e.Value = selection.SelectedRealization.StringID
            End If
        ElseIf e.Col = notesColIdx Then
            ' Return the realization notes.
            Dim selection As ComplexVariableSelection = GetBoundRowItem(Of ComplexVariableSelection)(gridComplexVars, e.Row)
            If selection Is Nothing Then
                e.Value = ""
            Else
                ' A chosen realization that is not an IEntity has no notes to show.
                Dim realEntity As IEntity = TryCast(selection.SelectedRealization, IEntity)
                If realEntity Is Nothing Then
                    e.Value = ""
                Else
                    e.Value = realEntity.Notes
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Assign value for include checkbox column (Selected)
    ''' </summary>
    Private Sub gridRealizations_SetUnboundValue(sender As Object, e As UnboundValueEventArgs) Handles gridRealizations.SetUnboundValue
        Dim includeColIdx As Integer = gridRealizations.Cols("Selected").Index


        ' Do nothing if there is no benchmark selected
        If _entity Is Nothing Then Return
        If _paramStudyConfig Is Nothing Then Return

        If e.Col = includeColIdx Then
            ' DirectCast relies on the entity being an IComplexOption, which holds whenever this
            ' grid has rows to edit.
            Dim dsgnOpt As IComplexOption = DirectCast(_entity, IComplexOption)
            Dim realization As IComplexOptionRealization = GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, e.Row)
            If realization Is Nothing Then Return

            If CBool(e.Value) Then
                ' Add 
                _paramStudyConfig.AddDesignOptionRealization(dsgnOpt, realization, False)
            Else
                ' Remove
                _paramStudyConfig.RemoveDesignOptionRealization(dsgnOpt, realization)
            End If

            ' Refresh the checkbox
            gridRealizations.Cols(includeColIdx).Invalidate()
        End If
    End Sub

    Private Sub gridSpecs_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridSpecs.MouseMove
        ' Spec-grid tooltips come entirely from SPEC_PROP_DESC through the shared helper.
        HandleAllToolTip(gridSpecs, SPEC_PROP_DESC, toolTip, GRID_ERROR_ICON_WIDTH, e, True, False, True, 8, True)
    End Sub

    Private Sub gridRealizations_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridRealizations.MouseMove
        ' When the helper has shown nothing, the StringID cell of a data row gets a tooltip with
        ' the realization's WriteText output. Every other spot, including header rows and unbound
        ' rows, clears the tooltip so stale text is not left showing.
        If HandleAllToolTip(gridRealizations, REAL_PROP_DESC, toolTip, GRID_ERROR_ICON_WIDTH, e, False, False, True, 8, True) Then
            ' continue
        Else
            Dim mouseCol As Integer = gridRealizations.MouseCol
            Dim mouseRow As Integer = gridRealizations.MouseRow
            If gridRealizations.Cols("StringID").Index <> mouseCol Then
                toolTip.SetToolTip(gridRealizations, String.Empty)
                Return
            End If
            If mouseRow < gridRealizations.Rows.Fixed Then
                toolTip.SetToolTip(gridRealizations, String.Empty)
                Return
            End If
            Dim dsgnOptRealization As IComplexOptionRealization = GetBoundRowItem(Of IComplexOptionRealization)(gridRealizations, mouseRow)
            If dsgnOptRealization Is Nothing Then
                toolTip.SetToolTip(gridRealizations, String.Empty)
                Return
            End If
            Dim tipText As String = dsgnOptRealization.WriteText(0, 100, Nothing, False, True).ToString
            toolTip.SetToolTip(gridRealizations, tipText)
        End If
    End Sub

    ''' <summary>
    ''' Same scheme as the realization grid, but the text is that of the row's chosen realization
    ''' and is shown only over the SelectedRealizationName column.
    ''' </summary>
    Private Sub gridComplexVars_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles gridComplexVars.MouseMove
        If HandleAllToolTip(gridComplexVars, CVAR_PROP_DESC, toolTip, GRID_ERROR_ICON_WIDTH, e, False, False, True, 8, True) Then
            ' continue
        Else
            Dim mouseCol As Integer = gridComplexVars.MouseCol
            Dim mouseRow As Integer = gridComplexVars.MouseRow
            If gridComplexVars.Cols("SelectedRealizationName").Index <> mouseCol Then
                toolTip.SetToolTip(gridComplexVars, String.Empty)
                Return
            End If
            If mouseRow < gridComplexVars.Rows.Fixed Then
                toolTip.SetToolTip(gridComplexVars, String.Empty)
                Return
            End If
            Dim vs As ComplexVariableSelection = GetBoundRowItem(Of ComplexVariableSelection)(gridComplexVars, mouseRow)
            If vs Is Nothing OrElse vs.SelectedRealization Is Nothing Then
                toolTip.SetToolTip(gridComplexVars, String.Empty)
                Return
            End If
            Dim tipText As String = vs.SelectedRealization.WriteText(0, 100, Nothing, False, True).ToString
            toolTip.SetToolTip(gridComplexVars, tipText)
        End If
    End Sub

    Private Sub gridSpecs_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.BeforeSort
        ' Captures the spec list's sort state before the grid sorts, labelled with the column
        ' caption, so AfterGridSort can build the undo entry from it.
        UtilFuncs.BeforeGridSort(gridSpecs, _specSortUndo, "specification", gridSpecs.Cols(e.Col).Caption)
    End Sub

    Private Sub gridSpecs_AfterSort(sender As Object, e As SortColEventArgs) Handles gridSpecs.AfterSort
        Me.AfterGridSort(Me.gridSpecs, Me._specSortUndo)
    End Sub

    ''' <summary>
    ''' Adds a variable row only for bus-level items with more than one specification, since an item
    ''' with a single spec has nothing to vary.
    ''' </summary>
    Private Sub AddBusVariableSummaryItems(Of ItemT As {Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
                                          (ByVal itemList As IEnumerable(Of ItemT))
        For Each i As ItemT In itemList
            If i.Specifications.Count > 1 Then
                AddBusVariableSummaryItem(Of ItemT, SpecT)(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Builds a summary of the form "&lt;microgrid ID&gt;/&lt;bus&gt;/&lt;item&gt;" followed by one
    ''' CRLF, tab and "-ID" line per spec. An item with specs A and B gets two such lines, "-A" and
    ''' "-B".
    ''' </summary>
    Private Sub AddBusVariableSummaryItem(Of ItemT As {Entity, IBusEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
                                         (ByVal item As ItemT)
        ' Create the item header
        Dim txt As String = item.Microgrid.StringID & _
                            "/" & item.Bus.GetTypeAndIDString() & _
                            "/" & item.GetTypeAndIDString()

        ' Append all specifications
        For Each s As SpecT In item.Specifications
            ' Add to the text for the treatment summary
            Dim specStr As String = s.StringID
            txt &= vbCrLf & vbTab & "-" & specStr
        Next s

        ' Add the treatment summary item
        AddVariableSummaryItem(item, txt)
    End Sub

    ''' <summary>
    ''' Microgrid-level counterpart of AddBusVariableSummaryItems, with the same more-than-one-spec
    ''' rule.
    ''' </summary>
    Private Sub AddMGVariableSummaryItems(Of ItemT As {Entity, IEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
                                         (ByVal itemList As IEnumerable(Of ItemT))
        For Each i As ItemT In itemList
            If i.Specifications.Count > 1 Then
                AddMGVariableSummaryItem(Of ItemT, SpecT)(i)
            End If
        Next i
    End Sub

    Private Sub AddMGVariableSummaryItem(Of ItemT As {Entity, IEntity, ISpecified(Of SpecT)}, SpecT As Specification) _
                                        (ByVal item As ItemT)
        ' Create the item header
        Dim mg As Microgrid = TryCast(item, IMicrogridEntity)?.Microgrid
        ' The microgrid prefix is added only when the item implements IMicrogridEntity and has a
        ' microgrid; otherwise the summary starts at the item itself.
        Dim mgStr As String = If(mg IsNot Nothing, mg.StringID & "/", "")

        Dim txt As String = mgStr & item.GetTypeAndIDString()

        ' Append all specifications
        For Each s As SpecT In item.Specifications
            ' Add to the text for the treatment summary
            Dim specStr As String = s.StringID
            txt &= vbCrLf & vbTab & "-" & specStr
        Next s

        ' Add the treatment summary item
        AddVariableSummaryItem(item, txt)
    End Sub

    ''' <summary>
    ''' Design options count as variables only when they can be realized more than one way.
    ''' </summary>
    Private Sub AddVariableSummaryItems(ByVal itemList As IEnumerable(Of IComplexOption))
        For Each i As IComplexOption In itemList
            If i.EnumeratedSize > 1 Then
                AddVariableSummaryItem(i)
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Skips the edited entity and the config's DesOptOfEntity so neither becomes a fixed variable.
    ''' The new row is preloaded with the config's current realization when there is one.
    ''' </summary>
    Private Sub AddVariableSummaryItem(ByVal item As IComplexOption)
        ' Make sure we aren't adding ourself as a variable
        If _entity Is item Then Exit Sub
        If _paramStudyConfig.DesOptOfEntity IsNot Nothing AndAlso _paramStudyConfig.DesOptOfEntity Is item Then Exit Sub

        Dim txt As String = item.Owner.StringID & _
                            "/" & item.GetTypeAndIDString() & _
                            vbCrLf & vbTab & "-" & item.EnumeratedSize.ToString & " Possible Realizations"

        ' Add the treatment summary item
        Dim listItem As New ComplexVariableSelection() With {.DesignOption = item}
        Dim currReal As IComplexOptionRealization = _paramStudyConfig.GetRealizationForDesignOption(item)
        If currReal IsNot Nothing Then
            listItem.SelectedRealization = currReal
        End If
        ComplexVariableSelections.Add(listItem)
        ' The handler is attached after the preload assignment, so copying the config's value into
        ' the row does not write it straight back into the config.
        AddHandler listItem.ChangedRealization, AddressOf ChangedRealizationOfVariable
    End Sub

    ''' <summary>
    ''' Spec counterpart of the overload above: it skips the edited entity and preloads the row from
    ''' the config's spec for that entity.
    ''' </summary>
    Private Sub AddVariableSummaryItem(ByVal item As Object, ByVal txt As String)
        ' Make sure we aren't adding ourself as a variable
        If item Is _entity Then Exit Sub

        ' Add the treatment summary item
        Dim listItem As New VariableSelection() With {.Entity = CType(item, IEntity)}
        Dim currSpec As Specification = _paramStudyConfig.GetSpecForEntity(listItem.Entity)
        If currSpec IsNot Nothing Then
            listItem.SelectedSpecification = currSpec
        End If
        VariableSelections.Add(listItem)
        ' As for complex rows, the handler is attached only after the preload so the initial value
        ' is not echoed into the config.
        AddHandler listItem.ChangedSelectedSpecification, AddressOf ChangedSpecOfVariable
    End Sub

    ''' <summary>
    ''' Clears every spec the config holds for the entity and then adds the selected one, so a fixed
    ''' variable keeps just that single spec.
    ''' </summary>
    Private Sub ChangedSpecOfVariable(ByVal sender As VariableSelection, ByVal args As ModifiedValueWithUndoEventArgs(Of Specification))
        ' Reset the spec of the sender to the selected one
        ParameterStudyConfig.RemoveSpecifications(sender.Entity)
        ParameterStudyConfig.AddSpecification(sender.Entity, sender.SelectedSpecification)
    End Sub

    ''' <summary>
    ''' Stores the new realization for the row's design option, passing True where the
    ''' include-checkbox path and the default selections pass False.
    ''' </summary>
    Private Sub ChangedRealizationOfVariable(ByVal sender As ComplexVariableSelection, ByVal args As ModifiedValueWithUndoEventArgs(Of IComplexOptionRealization))
        ' Reset the spec of the sender to the selected one
        ParameterStudyConfig.AddDesignOptionRealization(sender.DesignOption, sender.SelectedRealization, True)
    End Sub

    ''' <summary>
    ''' For each spec selection map, drops the first listed spec when its entity no longer offers
    ''' it. A design option entry is removed as a whole once any of its stored realizations is
    ''' missing from the option's current enumeration.
    ''' </summary>
    Private Sub UpdateParamStudyConfig()
        For Each kvp As KeyValuePair(Of Switch, IList(Of SwitchSpec)) In ParameterStudyConfig.SwitchSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of NaturalGasGenerator, IList(Of NaturalGasGeneratorSpec)) In ParameterStudyConfig.NaturalGasGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of WindGenerator, IList(Of WindGeneratorSpec)) In ParameterStudyConfig.WindGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of SolarGenerator, IList(Of SolarGeneratorSpec)) In ParameterStudyConfig.SolarGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of UninterruptiblePowerSupply, IList(Of UPSSpec)) In ParameterStudyConfig.UPSSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of NaturalGasGenerator, IList(Of NaturalGasGeneratorSpec)) In ParameterStudyConfig.NaturalGasGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of Inverter, IList(Of InverterSpec)) In ParameterStudyConfig.InverterSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of Transformer, IList(Of TransformerSpec)) In ParameterStudyConfig.TransformerSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of DieselTank, IList(Of DieselTankSpec)) In ParameterStudyConfig.DieselTankSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of DieselGenerator, IList(Of DieselGeneratorSpec)) In ParameterStudyConfig.DieselGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of PropaneTank, IList(Of PropaneTankSpec)) In ParameterStudyConfig.PropaneTankSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of PropaneGenerator, IList(Of PropaneGeneratorSpec)) In ParameterStudyConfig.PropaneGeneratorSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of Battery, IList(Of BatterySpec)) In ParameterStudyConfig.BatterySelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        For Each kvp As KeyValuePair(Of Line, IList(Of LineSpec)) In ParameterStudyConfig.LineSelections
            RemoveUnusedSpecs(kvp.Key, kvp.Value)
        Next kvp
        ' ToList takes a snapshot, so removing keys from DesignOptionSelections inside the loop
        ' does not disturb the enumeration.
        For Each kvp As KeyValuePair(Of IComplexOption, IList(Of IComplexOptionRealization)) In ParameterStudyConfig.DesignOptionSelections.ToList()
            Dim validRealizations As IReadOnlyList(Of IComplexOptionRealization) = kvp.Key.Enumerate(False)
            For Each r As IComplexOptionRealization In kvp.Value
                If Not validRealizations.Contains(r) Then
                    ParameterStudyConfig.DesignOptionSelections.Remove(kvp.Key)
                End If
            Next
        Next kvp

    End Sub

    ''' <summary>
    ''' Leaves the edited entity and empty lists alone, and checks only the first entry. For
    ''' example, a battery holding [S1, S2] whose specs no longer include S1 ends up holding [S2].
    ''' </summary>
    Private Sub RemoveUnusedSpecs(Of T As {Class, ISpecified(Of SpecT)}, SpecT As Specification)(ByVal key As T, ByVal list As IList(Of SpecT))
        If _entity IsNot key AndAlso list.Count <> 0 Then
            Dim spec As SpecT = list(0)
            If Not key.Specifications.Contains(spec) Then
                list.Remove(spec)
            End If
        End If
    End Sub

    ''' <summary>
    ''' A sort on the SelectedSpecification column is done on the bound list by spec StringID, and
    ''' e.Handled keeps the grid from sorting it again. Other columns keep the grid's default sort.
    ''' </summary>
    Private Sub gridVars_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridVars.BeforeSort
        ' Get the spec column
        Dim specCol As Integer = gridVars.Cols("SelectedSpecification").Index
        If e.Col = specCol Then
            _variableSelections.Sort(New VSTypeAndIDStringComp(e.Order))
            e.Handled = True
        End If
    End Sub

    Private Sub gridComplexVars_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridComplexVars.BeforeSort
        ' Get the spec column
        Dim complexVarRealCol As Integer = gridComplexVars.Cols("SelectedRealizationName").Index
        If e.Col = complexVarRealCol Then
            _complexVariableSelections.Sort(New CVSTypeAndIDStringComp(e.Order))
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the spec grid for entities that are not complex options and binds it to all of the
    ''' entity's specifications. It then probes the baseline spec's type to decide which optional
    ''' columns OnLoad will show.
    ''' </summary>
    Private Sub RebindSpecGrid()
        If _entity IsNot Nothing AndAlso Not TypeOf (_entity) Is IComplexOption Then
            gridSpecs.BringToFront()
            ' Set header
            cspSelectParamSpecs.Text = "Select Included Specifications"
            ' Get all specs and selection for the selected entity
            Dim ispec As ISpecifiedBase = TryCast(_entity, ISpecifiedBase)
            If ispec IsNot Nothing Then
                Dim specs As IEnumerable(Of Specification) = ispec.AllSpecifications
                RebindGrid(Me.gridSpecs, specs, EMPTY_SPEC_SRC, AddressOf list_SortApplied)
                Dim specType As Type
                ' The runtime type of the entity's BaselineSpecification value, not the declared
                ' type, decides the columns. This needs the property to exist and its value to be
                ' non-Nothing.
                specType = _entity.[GetType]().GetProperty("BaselineSpecification", Type.EmptyTypes).GetValue(_entity, System.Reflection.BindingFlags.GetProperty, Nothing, Nothing, Nothing).GetType()
                _hasCapacityProp = False
                If specType.GetProperty("Capacity", Type.EmptyTypes) IsNot Nothing Then
                    _hasCapacityProp = True
                End If
                _hasMaxChargeRate = False
                If specType.GetProperty("MaxChargeRate", Type.EmptyTypes) IsNot Nothing Then
                    _hasMaxChargeRate = True
                End If
                _hasVoltage = False
                If specType.GetProperty("Voltage", Type.EmptyTypes) IsNot Nothing Then
                    _hasVoltage = True
                End If
                _hasMaxDischargeRate = False
                If specType.GetProperty("MaxDischargeRate", Type.EmptyTypes) IsNot Nothing Then
                    _hasMaxDischargeRate = True
                End If
                _hasEnergyCapacity = False
                If specType.GetProperty("EnergyCapacity", Type.EmptyTypes) IsNot Nothing Then
                    _hasEnergyCapacity = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the realization grid for an IComplexOption entity and binds it to that option's
    ''' Enumerate(False) list. For other entities the grid keeps the empty source set by the Entity
    ''' setter.
    ''' </summary>
    Private Sub RebindRealizationGrid()
        Dim realizations As UIDObservableKeyedBindingList(Of IComplexOptionRealization) = EMPTY_REALIZATION_SRC
        If _entity IsNot Nothing Then
            Dim dsgnOpt As IComplexOption = TryCast(_entity, IComplexOption)
            If dsgnOpt IsNot Nothing Then
                gridRealizations.BringToFront()
                ' Set header
                cspSelectParamSpecs.Text = "Select Included Realizations"
                ' Get all realizations and selection for the selected entity
                realizations = _
                    New UIDObservableKeyedBindingList(Of IComplexOptionRealization)(dsgnOpt.Enumerate(False),
                                                                                    0,
                                                                                    SortType.Default)
                RebindGrid(Me.gridRealizations, realizations, EMPTY_REALIZATION_SRC, AddressOf list_SortApplied)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Collapses each variable panel when its grid source is not an enumerable of objects or holds
    ''' no rows. A site where no other entity has more than one spec therefore shows the
    ''' fixed-variable panel collapsed.
    ''' </summary>
    Private Sub ManageVariblePanelCollapsedStates()
        Dim varLst As IEnumerable(Of Object)
        varLst = TryCast(gridVars.DataSource, IEnumerable(Of Object))
        cspFixOtherVars.Collapsed = Not (varLst IsNot Nothing AndAlso varLst.Count > 0)
        varLst = TryCast(gridComplexVars.DataSource, IEnumerable(Of Object))
        cspFixComplexVars.Collapsed = Not (varLst IsNot Nothing AndAlso varLst.Count > 0)
    End Sub

    ''' <summary>
    ''' Reloads the rows first, then binds each grid to its live list. A grid falls back to its
    ''' shared empty list when there is no config.
    ''' </summary>
    Private Sub RebindVarGrids()
        Dim vars As UIDObservableKeyedBindingListWithUndo(Of VariableSelection) = EMPTY_VAR_SRC
        Dim fullVars As UIDObservableKeyedBindingListWithUndo(Of ComplexVariableSelection) = EMPTY_COMPLEXVAR_SRC
        ' Reload control variables
        ReloadVariables()
        ' Set up the variable entities collection
        If _paramStudyConfig IsNot Nothing AndAlso VariableSelections IsNot Nothing Then
            vars = VariableSelections
        End If
        RebindGrid(Me.gridVars, vars, EMPTY_VAR_SRC, AddressOf list_SortApplied)
        If _paramStudyConfig IsNot Nothing AndAlso ComplexVariableSelections IsNot Nothing Then
            fullVars = ComplexVariableSelections
        End If
        RebindGrid(Me.gridComplexVars, fullVars, EMPTY_COMPLEXVAR_SRC, AddressOf list_SortApplied)
    End Sub

    ''' <summary>
    ''' Runs only while the config holds no selections at all; it then adds every base spec of the
    ''' entity, so a fresh study starts with all base specs included.
    ''' </summary>
    Private Sub SetDefaultSpecSelections()
        If _paramStudyConfig IsNot Nothing AndAlso Not _paramStudyConfig.HasSelections() AndAlso _entity IsNot Nothing AndAlso TypeOf (_entity) Is ISpecifiedBase Then
            Dim ispec As ISpecifiedBase = CType(_entity, ISpecifiedBase)
            For Each spec In ispec.BaseSpecifications
                If Not _paramStudyConfig.ContainsSpecification(_entity, spec) Then
                    _paramStudyConfig.AddSpecification(_entity, spec)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Same default for a MicrogridDesignOption entity, adding every realization from
    ''' EnumerateFull(False). Other complex option types get no defaults here.
    ''' </summary>
    Private Sub SetDefaultRealizationSelections()
        If _paramStudyConfig IsNot Nothing AndAlso Not _paramStudyConfig.HasSelections() AndAlso _entity IsNot Nothing AndAlso TypeOf (_entity) Is MicrogridDesignOption Then
            Dim ospec As MicrogridDesignOption = CType(_entity, MicrogridDesignOption)
            For Each real In ospec.EnumerateFull(False)
                If Not _paramStudyConfig.ContainsDesignOptionRealization(ospec, CType(real, IComplexOptionRealization)) Then
                    _paramStudyConfig.AddDesignOptionRealization(ospec, CType(real, IComplexOptionRealization), False)
                End If
            Next
        End If
    End Sub

    'Sorting alphanumeric description when a variable is selected from a complex variable
    Private Class VSTypeAndIDStringComp
        Implements IDirectionAwareComparer(Of VariableSelection)

        ''' <summary>
        ''' Holds the direction flags given by the grid's sort event.
        ''' </summary>
        Protected _sortDir As SortFlags

        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of VariableSelection).Direction
            Get
                If _sortDir = SortFlags.Descending Then
                    Return System.ComponentModel.ListSortDirection.Descending
                End If

                Return System.ComponentModel.ListSortDirection.Ascending
            End Get
        End Property

        ''' <summary>
        ''' Orders rows by their selected spec's StringID, and the sign flips for descending. For
        ''' example, with IDs "A" and "B" CompareTo gives -1; descending multiplies it by -1 so "B"
        ''' comes first.
        ''' </summary>
        Public Function Compare(x As VariableSelection, y As VariableSelection) As Integer Implements IComparer(Of VariableSelection).Compare
            If x Is y Then Return 0
            Dim retVal As Integer = If(_sortDir = SortFlags.Descending, -1, 1)

            Dim specX As Specification = x.SelectedSpecification
            Dim specY As Specification = y.SelectedSpecification

            Return retVal * specX.StringID.CompareTo(specY.StringID)
        End Function

        Public Sub New(sortDir As SortFlags)
            _sortDir = sortDir
        End Sub
    End Class

    'Sorting alphanumeric description when a variable is selected from a complex variable
    Private Class CVSTypeAndIDStringComp
        Implements IDirectionAwareComparer(Of ComplexVariableSelection)

        Protected _sortDir As SortFlags

        Public ReadOnly Property Direction As System.ComponentModel.ListSortDirection Implements IDirectionAwareComparer(Of ComplexVariableSelection).Direction
            Get
                If _sortDir = SortFlags.Descending Then
                    Return System.ComponentModel.ListSortDirection.Descending
                End If

                Return System.ComponentModel.ListSortDirection.Ascending
            End Get
        End Property

        Public Function Compare(x As ComplexVariableSelection, y As ComplexVariableSelection) As Integer Implements IComparer(Of ComplexVariableSelection).Compare
            If x Is y Then Return 0
            Dim retVal As Integer = If(_sortDir = SortFlags.Descending, -1, 1)

            Dim realX As IComplexOptionRealization = x.SelectedRealization
            Dim realY As IComplexOptionRealization = y.SelectedRealization

            ' The null-conditional passes Nothing for rows without a realization, and
            ' String.Compare orders Nothing before any ID, so such rows come first in ascending
            ' order.
            Return retVal * String.Compare(realX?.StringID, realY?.StringID)
        End Function

        Public Sub New(sortDir As SortFlags)
            _sortDir = sortDir
        End Sub
    End Class

#Region " Static Constructor "
    ''' <summary>
    ''' Fills the three Shared ReadOnly description maps, which can only be assigned here. UtilFuncs
    ''' then adds the common specification columns to SPEC_PROP_DESC and the common entity columns,
    ''' worded for a realization, to REAL_PROP_DESC.
    ''' </summary>
    Shared Sub New()
        Dim fieldDesc As New Dictionary(Of String, String)
        ' Add specification property descriptions
        fieldDesc.Add("Selected", "Whether or not the asset type is included in the study.")
        fieldDesc.Add("Capacity", "The capacity of the asset to be studied.")
        fieldDesc.Add("MaxChargeRate", "The maximum power that can be absorbed by the asset (kW).")
        fieldDesc.Add("MaxDischargeRate", "The maximum power that can be supplied by the asset (kW).")
        fieldDesc.Add("EnergyCapacity", "The total amount of energy the asset can hold (kWh).")
        SPEC_PROP_DESC = fieldDesc
        ' Add extra spec properties
        UtilFuncs.AddSpecificationColumnDescriptions(SPEC_PROP_DESC, "")

        ' Add realization property descriptions
        fieldDesc = New Dictionary(Of String, String)
        fieldDesc.Add("Selected", "Whether or not the realization is included in the study.")
        REAL_PROP_DESC = fieldDesc
        UtilFuncs.AddEntityColumnDescriptions(REAL_PROP_DESC, "realization")

        ' Add complex variable property discriptions
        fieldDesc = New Dictionary(Of String, String)
        fieldDesc.Add("EntityName", "The name of the complex option to fix.")
        fieldDesc.Add("SelectedRealizationName", "The currently chosen fixed realization for the complex option.")
        CVAR_PROP_DESC = fieldDesc
    End Sub
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Builds only the designer controls. Entity and ParameterStudyConfig are assigned afterwards
    ''' by the owner, and both should be set before the control loads.
    ''' </summary>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region
End Class
