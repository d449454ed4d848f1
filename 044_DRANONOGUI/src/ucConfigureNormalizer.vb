Imports DRANONO.Collections.Normalizer
Imports DRANONO.Normalizer
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Exceptions
Imports Common.Collections
Imports Common.Util
Imports Common.GUI
Imports C1Common
Imports C1.Win.C1FlexGrid

''' <summary>
''' Base editing control for a normalizer. A derived control must override RebuildGridColumns, the
''' parameterless RebuildByTypeRows and RebuildByInstanceRows, LoadByTypeData, LoadByInstanceData,
''' UpdateTypeRowErrorIndicator and UpdateInstanceRowErrorIndicator. The base versions throw, and
''' OnLoad or error updates call them.
''' </summary>
Public Class ucConfigureNormalizer
    Inherits UserControl

#Region "Core Parametric Control for editing Normalizer"

    ''' <summary>
    ''' Forwarded events always pass myNormalizer as the sender, not the interface-typed source of
    ''' the underlying event.
    ''' </summary>
    Public Event NormalizerPropertyChanged(who As Normalizer, args As UndoPackEventArgs)
    Public Event NormalizerPropertyChangeCanceled(who As Normalizer, args As ReasonedCancelEventArgs)
    ''' <summary>
    ''' This event is raised whenever the error state of the control changes.
    ''' </summary>
    ''' <param name="cont">The control which sends the event.</param>
    ''' <param name="errLog"></param>
    ''' <remarks></remarks>
    Public Event ControlErrorChanged(cont As ucConfigureNormalizer, errLog As Log)

    ''' <summary>
    ''' The Normalizer being edited.
    ''' </summary>
    Protected WithEvents myNormalizer As Normalizer

#Region "Control test for whether UI has changed data"
    ''' <summary>
    ''' Verifies that all of the values on the UI Settings for the Normalizer are valid and sets any error indicators as necessary.
    ''' </summary>
    ''' <param name="errLog">An optional log to which errors will be reported.  If nothing is passed, then one will be created.</param>
    ''' <returns>A log containing the errors </returns>
    ''' <remarks></remarks>
    Public Overridable Function CheckAllInput(Optional errLog As Log = Nothing) As Log
        ' Only a wrapper. Overriding UpdateAllErrorIndicators changes both methods.
        Return UpdateAllErrorIndicators(errLog)
    End Function


    ''' <summary>
    ''' Forces an update of the stepGeneral error control.  Called as part of the check procedure and whenever an update operation is carried out from the module chart.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <remarks></remarks>
    Public Overridable Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' validate the response function grid
        errLog = UpdateRowErrorIndicators(errLog)
        ' now do all the fields of the Normalizer object itself.
        SetError(txtName, myNormalizer.CheckStringID, ErrorIconAlignment.MiddleRight)
        SetError(btnNotes, myNormalizer.CheckNotes, ErrorIconAlignment.MiddleRight)

        ' The name and notes results only set icons. The returned log holds the grid row errors
        ' alone.
        Return errLog
    End Function

    ''' <summary>
    ''' Clears the error indicators on the control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub ClearErrorIndicators()
        ' -1 clears the tab image.
        tpByInstance.ImageIndex = -1
        tpByType.ImageIndex = -1
        stepGeneral.Clear()
    End Sub
#End Region

#Region "Initialization and Terminalization"

    ''' <summary>
    ''' Constructor for the designer only. It leaves myNormalizer as Nothing.
    ''' </summary>
    Protected Sub New()
        ' Do not call this constructor!
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Only stores the normalizer. Binding and listeners are set up in OnLoad.
    ''' </summary>
    Public Sub New(norm As Normalizer)
        MyBase.New()

        'This call is required by the designer.
        InitializeComponent()

        myNormalizer = norm

    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)

        MyBase.OnLoad(e)

        ' This block is skipped in the designer. There no normalizer is set, and the base rebuild
        ' and load methods would throw.
        If Not Me.DesignMode Then
            ' set the icon list
            C1Common.UtilFuncs.InstallErrorIcons(ilErrors)
            ' Connect the error provider Supertooltip to the error tooltip
            toolTip.Images.Add(ilErrors)
            stepGeneral.Tooltip = toolTip

            ' start with binding to the model object
            NormalizerBindingSource.DataSource = myNormalizer
            ' Listeners are attached only here, so a control that never loads never forwards
            ' normalizer events. OnDisposed removes them.
            AddNormalizerListeners()

            ' this initializes the column layout which user can't change and we rely upon.

            With gridByType ' Don't modify this table in the designer.
                ' set the caption on the non-leaf node column
                .Item(0, .Cols.Fixed) = "Limit Stiffness"
                ' These captions name what the three fixed label rows hold: stiffness, value
                ' beyond objective, then parameter, in that order.
                .Item(1, .Cols.Fixed) = "Value Beyond Objective"
                .Item(2, .Cols.Fixed) = "Parameter"
                ' set the label lines to allow merging the non-leaf node column
                .Rows(0).AllowMerging = True
                ' Only the stiffness and VBO label rows may merge repeated captions. The parameter
                ' row keeps one caption per column.
                .Rows(1).AllowMerging = True
                ' set the alignment on the non-leaf node column
                .Rows(0).TextAlign = TextAlignEnum.CenterCenter
                .Rows(1).TextAlign = TextAlignEnum.CenterCenter
                .Rows(2).TextAlign = TextAlignEnum.CenterCenter
                ' set the images on selected rows
                .SetCellImage(0, .Cols.Fixed, My.Resources.GoToNextHS)
                .SetCellImage(1, .Cols.Fixed, My.Resources.GoToNextHS)
                .SetCellImage(2, .Cols.Fixed, My.Resources.GoToNextHS)
            End With
            ' repeat the same for the instances grid
            With gridByInst ' Don't modify this table in the designer.
                ' set the caption on the non-leaf node column
                .Item(0, .Cols.Fixed) = "Limit Stiffness"
                .Item(1, .Cols.Fixed) = "Value Beyond Objective"
                .Item(2, .Cols.Fixed) = "Parameter"
                ' set the label lines to allow merging the non-leaf node column
                .Rows(0).AllowMerging = True
                .Rows(1).AllowMerging = True
                ' set the alignment on the non-leaf node column
                .Rows(0).TextAlign = TextAlignEnum.CenterCenter
                .Rows(1).TextAlign = TextAlignEnum.CenterCenter
                .Rows(2).TextAlign = TextAlignEnum.CenterCenter
                ' set the images on selected rows
                .SetCellImage(0, .Cols.Fixed, My.Resources.GoToNextHS)
                .SetCellImage(1, .Cols.Fixed, My.Resources.GoToNextHS)
                .SetCellImage(2, .Cols.Fixed, My.Resources.GoToNextHS)
            End With

            ' After we've set the structure, bind it to the data.
            NormalizerBindingSource.DataSource = myNormalizer

            ' build the grid rows and columns
            RebuildByTypeColumns()
            ' Columns and rows are built before the tree column is auto-sized, so its width fits
            ' the longest node text.
            RebuildByInstanceColumns()
            RebuildByTypeRows()
            RebuildByInstanceRows()

            gridByType.AutoSizeCol(gridByType.Cols.Fixed)
            gridByInst.AutoSizeCol(gridByInst.Cols.Fixed)

            ' Now fill in the values
            C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridByType)
            C1Common.FlexGrid.UtilFuncs.RegisterGridForTrimOnPaste(gridByInst)

            ' Loading runs after both grids have their rows and columns and after the row maps
            ' have been filled.
            LoadByInstanceData()
            LoadByTypeData()

            ' The bound text box needs these two handlers: one for "unbinding" while typing and pressing escape and one for validating that a string entered into it is legal before moving focus completely
            AddHandler txtName.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtName.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        End If

    End Sub

    ''' <summary>
    ''' Called to rebuild the columns in the byType grid.  This routine places the column names into the selected columns
    ''' </summary>
    ''' <remarks>byType column names</remarks>
    Protected Overridable Sub RebuildByTypeColumns()
        RebuildGridColumns(gridByType)
    End Sub
    ''' <summary>
    ''' Called to rebuild the columns in the byInstance grid.  This routine places available instance names into the selected columns.
    ''' </summary>
    ''' <remarks>byInstance Column Names</remarks>
    Protected Overridable Sub RebuildByInstanceColumns()
        RebuildGridColumns(gridByInst)
    End Sub

    Protected Overridable Sub RebuildGridColumns(grid As C1.Win.C1FlexGrid.C1FlexGrid)
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the RebuildGridColumns Subroutine which is required by the ucConfigureNormalizer base class.")
    End Sub

    Protected Overridable Sub RebuildByTypeRows()
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the RebuildByTypeRows Subroutine which is required by the ucConfigureNormalizer base class.")
    End Sub
    Protected Overridable Sub RebuildByInstanceRows()
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the RebuildByInstanceRows Subroutine which is required by the ucConfigureNormalizer base class.")
    End Sub
    Protected Overridable Sub RebuildByTypeRows(forModel As Model)
        ' __Build Models_______________________________________________________________________

        gridByType.BeginUpdate()
        Try
            With gridByType.Rows
                Dim fixedColumn As Integer = gridByType.Cols.Fixed
                Dim rowOffset As Integer = .Fixed
                ' The type tree has exactly 15 rows below the fixed rows. The _typeMap keys run
                ' from rowOffset + 0 to rowOffset + 14, where the levels nest subtypes under their
                ' parent type.
                .Count = rowOffset + 15

                Dim node0 = .Item(rowOffset + 0)
                node0.IsNode = True
                node0.Node.Level = 0
                node0.Item(fixedColumn) = "All Response Functions"
                ' The type row map holds the exact Type object for each row. FindRow(Type) matches
                ' on it by reference, so a subclass never matches its parent's row.
                _typeMap(rowOffset + 0) = GetType(ResponseFunction)

                Dim node10 = .Item(rowOffset + 1)
                node10.IsNode = True
                node10.Node.Level = 1
                node10.Item(fixedColumn) = "All Model Constraints"
                _typeMap(rowOffset + 1) = GetType(ModelConstraint)

                Dim node11 = .Item(rowOffset + 2)
                node11.IsNode = True
                node11.Node.Level = 2
                node11.Item(fixedColumn) = "All Model Cost Constraints"
                _typeMap(rowOffset + 2) = GetType(ModelCostConstraint)

                Dim node12 = .Item(rowOffset + 3)
                node12.IsNode = True
                node12.Node.Level = 2
                node12.Item(fixedColumn) = "All Model Total Probability Constraints"
                _typeMap(rowOffset + 3) = GetType(ModelProbabilityConstraint)

                Dim node20 = .Item(rowOffset + 4)
                node20.IsNode = True
                node20.Node.Level = 1
                node20.Item(fixedColumn) = "All Model Performance Measures"
                _typeMap(rowOffset + 4) = GetType(ModelPerformanceMeasure)

                Dim node21 = .Item(rowOffset + 5)
                node21.IsNode = True
                node21.Node.Level = 2
                node21.Item(fixedColumn) = "All Model MOP Value Performance Measures"
                _typeMap(rowOffset + 5) = GetType(MOPValueModelPerformanceMeasure)

                Dim node30 = .Item(rowOffset + 6)
                node30.IsNode = True
                node30.Node.Level = 1
                node30.Item(fixedColumn) = "All Model Reliability Measures"
                _typeMap(rowOffset + 6) = GetType(ModelReliabilityMeasure)

                Dim node31 = .Item(rowOffset + 7)
                node31.IsNode = True
                node31.Node.Level = 2
                node31.Item(fixedColumn) = "All Model MTBF Reliability Measures"
                _typeMap(rowOffset + 7) = GetType(MTBFModelReliabilityMeasure)

                Dim node32 = .Item(rowOffset + 8)
                node32.IsNode = True
                node32.Node.Level = 2
                node32.Item(fixedColumn) = "All Model Availability Reliability Measures"
                _typeMap(rowOffset + 8) = GetType(AvailabilityModelReliabilityMeasure)

                Dim node33 = .Item(rowOffset + 9)
                node33.IsNode = True
                node33.Node.Level = 2
                node33.Item(fixedColumn) = "All Model Mean Downtime Reliability Measures"
                _typeMap(rowOffset + 9) = GetType(MeanDowntimeModelReliabilityMeasure)

                Dim node34 = .Item(rowOffset + 10)
                node34.IsNode = True
                node34.Node.Level = 2
                node34.Item(fixedColumn) = "All Model Mean Annual Downtime Reliability Measures"
                _typeMap(rowOffset + 10) = GetType(MeanAnnualDowntimeModelReliabilityMeasure)

                Dim node40 = .Item(rowOffset + 11)
                node40.IsNode = True
                node40.Node.Level = 1
                node40.Item(fixedColumn) = "All Model Suboption Dependencies"
                _typeMap(rowOffset + 11) = GetType(ModelSuboptionDependency)

                Dim node41 = .Item(rowOffset + 12)
                node41.IsNode = True
                node41.Node.Level = 2
                node41.Item(fixedColumn) = "All Model Necessitation Suboption Dependencies"
                _typeMap(rowOffset + 12) = GetType(NecessitationModelSuboptionDependency)

                Dim node42 = .Item(rowOffset + 13)
                node42.IsNode = True
                node42.Node.Level = 2
                node42.Item(fixedColumn) = "All Model Obviation Suboption Dependencies"
                _typeMap(rowOffset + 13) = GetType(ObviationModelSuboptionDependency)

                Dim node50 = .Item(rowOffset + 14)
                node50.IsNode = True
                node50.Node.Level = 1
                node50.Item(fixedColumn) = "All Model Resources"
                _typeMap(rowOffset + 14) = GetType(ModelResource)

            End With
        Finally
            gridByType.EndUpdate()
        End Try

    End Sub

    Protected Overridable Sub RebuildByInstanceRows(forModel As Model)
        Dim r As Integer

        gridByInst.BeginUpdate()
        Try
            With gridByInst.Rows
                ' The fixed column count is read from gridByType. It equals gridByInst's only
                ' while the two designer layouts stay identical.
                Dim col As Integer = gridByType.Cols.Fixed

                ' Dropping back to the fixed rows discards every earlier instance row before the
                ' tree is rebuilt.
                .Count = .Fixed
                _rfMap.Clear()
                ' Add one for the target model
                r = .Count - 1
                .Count += 1
                r += 1
                With .Item(r)
                    .Item(col) = Common.Entities.UtilFuncs.TypeNameUpper(forModel, "{0} ""{1}""")
                    .IsNode = True
                    .Node.Level = 0
                    .AllowEditing = False
                End With

                ' A header is added only when its collection is non-empty. A model with no
                ' constraints and no dependencies shows just its top row.
                If forModel.Constraints.Count > 0 Then
                    ' Add one for the constraint header
                    .Count += 1
                    r += 1
                    With .Item(r)
                        .Item(col) = "Constraints"
                        .IsNode = True
                        .Node.Level = 1
                        .AllowEditing = False
                    End With

                    For Each cst In forModel.Constraints
                        ' Add one for the constraint
                        .Count += 1
                        r += 1
                        With .Item(r)
                            ' Only item rows are mapped, so only they are checked by
                            ' UpdateRowErrorIndicators. Headers and the top row are excluded.
                            _rfMap(r) = cst
                            .Item(col) = cst.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                End If

                ' One shared header covers both dependency kinds. It appears if either list has
                ' entries.
                If (forModel.ObviationSuboptionDependencies.Count > 0) OrElse (forModel.NecessitationSuboptionDependencies.Count > 0) Then
                    ' Add one for the suboption header
                    .Count += 1
                    r += 1
                    With .Item(r)
                        .Item(col) = "Suboption Dependencies"
                        .IsNode = True
                        .Node.Level = 1
                        .AllowEditing = False
                    End With

                    ' Necessitation dependencies are listed before obviation dependencies,
                    ' whatever order the condition tests them in.
                    For Each sto In forModel.NecessitationSuboptionDependencies
                        ' Add one for the dependency
                        .Count += 1
                        r += 1
                        With .Item(r)
                            _rfMap(r) = sto
                            .Item(col) = sto.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                    For Each sto In forModel.ObviationSuboptionDependencies
                        ' Add one for the dependency
                        .Count += 1
                        r += 1
                        With .Item(r)
                            _rfMap(r) = sto
                            .Item(col) = sto.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                End If
            End With
        Finally
            gridByInst.EndUpdate()
        End Try

    End Sub

    Protected Overridable Sub RebuildByTypeRows(forSOS As SystemOfSystems)
        ' __Build SOSs_______________________________________________________________________

        gridByType.BeginUpdate()
        Try
            With gridByType.Rows
                Dim fixedColumn As Integer = gridByType.Cols.Fixed
                Dim rowOffset As Integer = .Fixed
                ' Same 15-row layout as the model overload, with SOS types in the same positions.
                .Count = rowOffset + 15

                Dim node0 = .Item(rowOffset + 0)
                node0.IsNode = True
                node0.Node.Level = 0
                node0.Item(fixedColumn) = "All Response Functions"
                _typeMap(rowOffset + 0) = GetType(ResponseFunction)

                Dim node10 = .Item(rowOffset + 1)
                node10.IsNode = True
                node10.Node.Level = 1
                node10.Item(fixedColumn) = "All SOS Constraints"
                _typeMap(rowOffset + 1) = GetType(SOSConstraint)

                Dim node11 = .Item(rowOffset + 2)
                node11.IsNode = True
                node11.Node.Level = 2
                node11.Item(fixedColumn) = "All SOS Cost Constraints"
                _typeMap(rowOffset + 2) = GetType(SOSCostConstraint)

                Dim node12 = .Item(rowOffset + 3)
                node12.IsNode = True
                node12.Node.Level = 2
                node12.Item(fixedColumn) = "All SOS Total Probability Constraints"
                _typeMap(rowOffset + 3) = GetType(SOSProbabilityConstraint)

                Dim node20 = .Item(rowOffset + 4)
                node20.IsNode = True
                node20.Node.Level = 1
                node20.Item(fixedColumn) = "All SOS Performance Measures"
                _typeMap(rowOffset + 4) = GetType(SOSPerformanceMeasure)

                Dim node21 = .Item(rowOffset + 5)
                node21.IsNode = True
                node21.Node.Level = 2
                node21.Item(fixedColumn) = "All SOS MOP Value Performance Measures"
                _typeMap(rowOffset + 5) = GetType(MOPValueSOSPerformanceMeasure)

                Dim node30 = .Item(rowOffset + 6)
                node30.IsNode = True
                node30.Node.Level = 1
                node30.Item(fixedColumn) = "All SOS Reliability Measures"
                _typeMap(rowOffset + 6) = GetType(SOSReliabilityMeasure)

                Dim node31 = .Item(rowOffset + 7)
                node31.IsNode = True
                node31.Node.Level = 2
                node31.Item(fixedColumn) = "All SOS MTBF Reliability Measures"
                _typeMap(rowOffset + 7) = GetType(MTBFSOSReliabilityMeasure)

                Dim node32 = .Item(rowOffset + 8)
                node32.IsNode = True
                node32.Node.Level = 2
                node32.Item(fixedColumn) = "All SOS Availability Reliability Measures"
                _typeMap(rowOffset + 8) = GetType(AvailabilitySOSReliabilityMeasure)

                Dim node33 = .Item(rowOffset + 9)
                node33.IsNode = True
                node33.Node.Level = 2
                node33.Item(fixedColumn) = "All SOS Mean Downtime Reliability Measures"
                _typeMap(rowOffset + 9) = GetType(MeanDowntimeSOSReliabilityMeasure)

                Dim node34 = .Item(rowOffset + 10)
                node34.IsNode = True
                node34.Node.Level = 2
                node34.Item(fixedColumn) = "All SOS Mean Annual Downtime Reliability Measures"
                _typeMap(rowOffset + 10) = GetType(MeanAnnualDowntimeSOSReliabilityMeasure)

                Dim node40 = .Item(rowOffset + 11)
                node40.IsNode = True
                node40.Node.Level = 1
                node40.Item(fixedColumn) = "All SOS Suboption Dependencies"
                _typeMap(rowOffset + 11) = GetType(SOSSuboptionDependency)

                Dim node41 = .Item(rowOffset + 12)
                node41.IsNode = True
                node41.Node.Level = 2
                node41.Item(fixedColumn) = "All SOS Necessitation Suboption Dependencies"
                _typeMap(rowOffset + 12) = GetType(NecessitationSOSSuboptionDependency)

                Dim node42 = .Item(rowOffset + 13)
                node42.IsNode = True
                node42.Node.Level = 2
                node42.Item(fixedColumn) = "All SOS Obviation Suboption Dependencies"
                _typeMap(rowOffset + 13) = GetType(ObviationSOSSuboptionDependency)

                Dim node50 = .Item(rowOffset + 14)
                node50.IsNode = True
                node50.Node.Level = 1
                node50.Item(fixedColumn) = "All SOS Resources"
                _typeMap(rowOffset + 14) = GetType(SOSResource)

            End With
        Finally
            gridByType.EndUpdate()
        End Try

    End Sub
    Protected Overridable Sub RebuildByInstanceRows(sos As SystemOfSystems)
        Dim r As Integer

        gridByInst.BeginUpdate()
        Try
            With gridByInst.Rows
                ' Same cross-grid column rule as in the model overload.
                Dim col As Integer = gridByType.Cols.Fixed

                ' Discards earlier instance rows, as in the model overload.
                .Count = .Fixed
                _rfMap.Clear()
                ' Add one for the target SOS
                r = .Count - 1
                .Count += 1
                r += 1
                With .Item(r)
                    .Item(col) = Common.Entities.UtilFuncs.TypeNameUpper(sos, "{0} ""{1}""")
                    .IsNode = True
                    .Node.Level = 0
                    .AllowEditing = False
                End With

                If sos.Constraints.Count > 0 Then
                    ' Add one for the constraint header
                    .Count += 1
                    r += 1
                    With .Item(r)
                        .Item(col) = "Constraints"
                        .IsNode = True
                        .Node.Level = 1
                        .AllowEditing = False
                    End With

                    For Each cst In sos.Constraints
                        ' Add one for the constraint
                        .Count += 1
                        r += 1
                        With .Item(r)
                            _rfMap(r) = cst
                            .Item(col) = cst.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                End If

                ' One shared header covers both dependency kinds, as in the model overload.
                If (sos.ObviationSuboptionDependencies.Count > 0) OrElse (sos.NecessitationSuboptionDependencies.Count > 0) Then
                    ' Add one for the suboption header
                    .Count += 1
                    r += 1
                    With .Item(r)
                        .Item(col) = "Suboption Dependencies"
                        .IsNode = True
                        .Node.Level = 1
                        .AllowEditing = False
                    End With

                    For Each sto In sos.NecessitationSuboptionDependencies
                        ' Add one for the dependency
                        .Count += 1
                        r += 1
                        With .Item(r)
                            _rfMap(r) = sto
                            .Item(col) = sto.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                    For Each sto In sos.ObviationSuboptionDependencies
                        ' Add one for the dependency
                        .Count += 1
                        r += 1
                        With .Item(r)
                            _rfMap(r) = sto
                            .Item(col) = sto.StringID
                            .IsNode = True
                            .Node.Level = 2
                        End With
                    Next

                End If
            End With
        Finally
            gridByInst.EndUpdate()
        End Try

    End Sub
#End Region

#Region "Load Information into GUI"

#Region "Load Parametric Data"

    Protected Overridable Sub LoadByTypeData()
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the LoadByTypeData Subroutine which is required by the ucConfigureNormalizer base class.")
    End Sub

    Protected Overridable Sub LoadByInstanceData()
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the LoadByInstanceData Subroutine which is required by the ucConfigureNormalizer base class.")
    End Sub

#End Region

#End Region

#Region "Set Integrity Indicators"

    ''' <summary>
    ''' Only rows present in the row maps are checked. Header rows have no indicator.
    ''' </summary>
    Protected Overridable Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Dim typeLog As New Log
        Dim instLog As New Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        With gridByType.Rows
            For r As Integer = .Fixed To .Count - 1
                If _typeMap.ContainsKey(r) Then
                    typeLog.Merge(UpdateTypeRowErrorIndicator(r))
                End If
            Next
        End With
        ' The most serious category is used directly as an index into ilErrors, which is the tab
        ' control's ImageList. The icon order installed in OnLoad must match the category values.
        ' -1 removes the icon.
        tpByType.ImageIndex = If(typeLog.HasErrors, typeLog.MostSeriousEntryCategory, -1)

        With gridByInst.Rows
            For r As Integer = .Fixed To .Count - 1
                If _rfMap.ContainsKey(r) Then
                    instLog.Merge(UpdateInstanceRowErrorIndicator(r))
                End If
            Next
        End With
        ' Same category-to-image rule for the instance tab.
        tpByInstance.ImageIndex = If(instLog.HasErrors, instLog.MostSeriousEntryCategory, -1)
        ' Note: don't raise an event as we don't expect a parent container to need to update its own error state

        Return errLog.Merge(typeLog.Merge(instLog))

    End Function

    Protected Overridable Function UpdateTypeRowErrorIndicator(r As Integer) As Log
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the UpdateTypeRowErrorIndicator Subroutine which is required by the ucConfigureNormalizer base class.")
    End Function

    Protected Overridable Function UpdateInstanceRowErrorIndicator(r As Integer) As Log
        Throw New ApplicationError("Control type " & Me.GetType.Name & " has not overridden the UpdateInstanceRowErrorIndicator Subroutine which is required by the ucConfigureNormalizer base class.")
    End Function

#End Region

#Region "Listen for and Canceling Property changes"
    ''' <summary>
    ''' Handlers use generic instantiations so that one method can serve events from both
    ''' IStringIdentified and IEntity.
    ''' </summary>
    Protected Overridable Sub AddNormalizerListeners()
        If myNormalizer IsNot Nothing Then
            ' add listeners for cancelations of property changes here...
            ' This one is from IStringIdentified
            AddHandler myNormalizer.ChangeStringIDCanceled, AddressOf myNormalizer_ChangePropertyCanceled(Of IStringIdentified, ModifyValueCanceledEventArgs(Of String))
            ' This one is from IEntity
            AddHandler myNormalizer.ChangeNotesCanceled, AddressOf myNormalizer_ChangePropertyCanceled(Of IEntity, ModifyValueCanceledEventArgs(Of String))

            ' add listeners for changes of properties here...
            ' This one is from IStringIdentified
            AddHandler myNormalizer.ChangedStringID, AddressOf myNormalizer_ChangedProperty(Of IStringIdentified, ModifiedValueWithUndoEventArgs(Of String))
            ' This one is from IEntity
            AddHandler myNormalizer.ChangedNotes, AddressOf myNormalizer_ChangedProperty(Of IEntity, ModifiedValueWithUndoEventArgs(Of String))
        End If
    End Sub

    ''' <summary>
    ''' Each RemoveHandler must name the same method and type arguments as its AddHandler. Otherwise
    ''' the delegate won't match and the handler stays attached to the normalizer.
    ''' </summary>
    Protected Overridable Sub RemoveNormalizerListeners()
        If myNormalizer IsNot Nothing Then
            ' remove listeners for cancelations of property changes here...
            ' This one is from IStringIdentified
            RemoveHandler myNormalizer.ChangeStringIDCanceled, AddressOf myNormalizer_ChangePropertyCanceled(Of IStringIdentified, ModifyValueCanceledEventArgs(Of String))
            ' This one is from IEntity
            RemoveHandler myNormalizer.ChangeNotesCanceled, AddressOf myNormalizer_ChangePropertyCanceled(Of IEntity, ModifyValueCanceledEventArgs(Of String))

            ' remove listeners for changes of properties here...
            ' This one is from IStringIdentified
            RemoveHandler myNormalizer.ChangedStringID, AddressOf myNormalizer_ChangedProperty(Of IStringIdentified, ModifiedValueWithUndoEventArgs(Of String))
            ' This one is from IEntity
            RemoveHandler myNormalizer.ChangedNotes, AddressOf myNormalizer_ChangedProperty(Of IEntity, ModifiedValueWithUndoEventArgs(Of String))
        End If
    End Sub

    ''' <summary>
    ''' who is ignored and myNormalizer is sent instead, so listeners always get the normalizer
    ''' being edited.
    ''' </summary>
    Protected Sub myNormalizer_ChangedProperty(Of EntityT, ArgT As UndoPackEventArgs)(who As EntityT, args As ArgT)
        RaiseEvent NormalizerPropertyChanged(myNormalizer, args)
    End Sub
    Protected Sub myNormalizer_ChangePropertyCanceled(Of EntityT, ArgT As ReasonedCancelEventArgs)(who As EntityT, args As ArgT)
        RaiseEvent NormalizerPropertyChangeCanceled(myNormalizer, args)
    End Sub

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' The grid must already hold at least Cols.Fixed + 1 + 9 * nParams columns. This method only
    ''' captions them and adds none. With one fixed column and nParams = 2, columns 2 to 7 are Soft,
    ''' 8 to 13 Medium and 14 to 19 Hard.
    ''' </summary>
    Protected Sub InstallSiffnessCaptions(grid As C1.Win.C1FlexGrid.C1FlexGrid, nParams As Integer)
        ' The byType column arrangement is every parameter's set of three columns then the next.  Since ordinal parameters have as many instances as Normalizers, they have three columns.
        ' The columns are arranged first by soft, then medium, then hard, starting with the first instance of the first variable and spiraling through the variables until all parameters of one stiffness have been done, then moving to the next stiffness.
        Dim col As Integer = grid.Cols.Fixed
        ' Each stiffness spans all three value-beyond-objective blocks of nParams columns, hence 3
        ' * nParams.
        Dim switchPoint As Integer = 3 * nParams
        With grid.Cols
            For c As Integer = 0 To switchPoint - 1
                With .Item(col + 1 + c)
                    ' Caption writes the first fixed row, which OnLoad labels "Limit Stiffness".
                    .Caption = "Soft"
                    .Width = 40
                End With
            Next
            For c As Integer = switchPoint To (2 * switchPoint) - 1
                With .Item(col + 1 + c)
                    .Caption = "Medium"
                    .Width = 40
                End With
            Next
            For c As Integer = 2 * switchPoint To (3 * switchPoint) - 1
                With .Item(col + 1 + c)
                    .Caption = "Hard"
                    .Width = 40
                End With
            Next
        End With
    End Sub

    Protected Sub InstallVBOCaptions(grid As C1.Win.C1FlexGrid.C1FlexGrid, nParams As Integer)
        ' The byType column arrangement is every parameter's set of three columns then the next.  Since ordinal parameters have as many instances as Normalizers, they have three columns.
        ' The columns are arranged first by soft, then medium, then hard, starting with the first instance of the first variable and spiraling through the variables until all parameters of one stiffness have been done, then moving to the next stiffness.
        Dim col As Integer = grid.Cols.Fixed
        ' Rows.Fixed - 2 is the middle of the three label rows, the one OnLoad labels "Value
        ' Beyond Objective". This needs at least two fixed rows.
        Dim row As Integer = grid.Rows.Fixed
        With grid.Cols
            For c As Integer = 0 To nParams - 1
                ' Low, Medium and High repeat once per stiffness block, which gives nine runs of
                ' nParams columns in total.
                .Item(col + 1 + c)(row - 2) = "Low"
            Next
            For c As Integer = nParams To (2 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "Medium"
            Next
            For c As Integer = 2 * nParams To (3 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "High"
            Next
            For c As Integer = 3 * nParams To (4 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "Low"
            Next
            For c As Integer = 4 * nParams To (5 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "Medium"
            Next
            For c As Integer = 5 * nParams To (6 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "High"
            Next
            For c As Integer = 6 * nParams To (7 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "Low"
            Next
            For c As Integer = 7 * nParams To (8 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "Medium"
            Next
            For c As Integer = 8 * nParams To (9 * nParams) - 1
                .Item(col + 1 + c)(row - 2) = "High"
            Next
        End With
    End Sub

    ''' <summary>
    ''' Maps a grid column to its stiffness and value-beyond-objective pair. Data columns form nine
    ''' blocks of nParams columns each: stiffness is the outer grouping (Soft, Medium, Hard), value
    ''' beyond objective the inner one (Low, Medium, High), and the parameter the innermost. This
    ''' must stay in step with InstallSiffnessCaptions and InstallVBOCaptions.
    ''' </summary>
    Protected Function FindStiffnessAndVBO(col As Integer, nParams As Integer) As Common.Util.Pair(Of ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective)
        Dim switchPoint As Integer = 3 * nParams

        ' Columns below 2 are the fixed column and the tree column (Tree.Column is 1), so they
        ' carry no parameter.
        If col < 2 OrElse col > (3 * switchPoint) + 2 Then
            Throw New ApplicationError("Attempt to determine the stiffness and VBO of a column that is either lower than the first or higher than the last.  It is = " & col & ".")
        End If

        ' Shifts to a zero-based data column. For example, with nParams = 2, switchPoint is 6 and
        ' grid column 9 becomes 7, which falls in the Medium stiffness block (6 to 11).
        col = col - 2

        Dim answer As Common.Util.Pair(Of ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective) = New Common.Util.Pair(Of ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective)

        If col < switchPoint Then
            answer.First = ResponseFunction.StiffnessLevel.Soft
        ElseIf col < 2 * switchPoint Then
            answer.First = ResponseFunction.StiffnessLevel.Medium
        ElseIf col < 3 * switchPoint Then
            answer.First = ResponseFunction.StiffnessLevel.Hard
        End If

        ' Position inside the stiffness block. Continuing the example, 7 Mod 6 = 1, which is below
        ' nParams = 2, so the value beyond objective is Low. Grid column 9 is therefore Medium
        ' stiffness, Low VBO, second parameter.
        col = col Mod switchPoint

        If col < nParams Then
            answer.Second = ResponseFunction.ValueBeyondObjective.Low
        ElseIf col < 2 * nParams Then
            answer.Second = ResponseFunction.ValueBeyondObjective.Medium
        ElseIf col < 3 * nParams Then
            answer.Second = ResponseFunction.ValueBeyondObjective.High
        End If

        Return answer

    End Function

    ''' <summary>
    ''' Returns the nParams values in the block that holds col, in the given row, whatever column of
    ''' the block col names. nParams must be positive, since Mod by zero throws. Each cell is
    ''' converted with CType: an empty cell reads as 0, and text that is not a number throws.
    ''' </summary>
    Protected Shared Function ReadParameters(grid As C1.Win.C1FlexGrid.C1FlexGrid, row As Integer, col As Integer, nParams As Integer) As Common.Collections.IReadOnlyList(Of Double)
        Dim topCol As Integer = grid.Cols.Fixed + 1
        ' Worked example: topCol is 2 and nParams is 3. For col = 9, startCol starts at 7 and
        ' rounds down to 6. endCol starts at 8, rounds up to 9, then drops back to 8. Grid columns
        ' 8 to 10 are read.
        Dim startCol As Integer = col - topCol
        ' The +1 keeps a column that already sits on a block boundary from being read as an empty
        ' block. For col at offset 6, endCol starts at 7 and rounds up to 9, not 6.
        Dim endCol As Integer = col - topCol + 1
        While startCol Mod nParams <> 0
            startCol -= 1
        End While
        While endCol Mod nParams <> 0
            endCol += 1
        End While
        endCol -= 1

        Dim answer As New Common.Collections.List(Of Double)(nParams)
        For c As Integer = startCol To endCol
            answer.Add(CType(grid.Item(row, c + topCol), Double))
        Next

        Return answer
    End Function

    Protected Overridable Function SetError(control As Control, msg As LogEntry, Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight) As LogEntry
        stepGeneral.IconAlignment(control) = alignment
        stepGeneral.ErrorText(control) = Common.Logging.UtilFuncs.HTMLTabularLogData(msg, False, True, True)
        stepGeneral.Icon(control) = msg.Icon

        Return msg
    End Function
    Protected Overridable Function SetError(control As Control, msg As Log, Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight) As Log
        stepGeneral.IconAlignment(control) = alignment
        stepGeneral.ErrorText(control) = Common.Logging.UtilFuncs.HTMLTabularLogData(msg, False, True, 12, True)
        stepGeneral.Icon(control) = msg.Icon

        Return msg
    End Function

    ''' <summary>
    ''' This class raises the ControlErrorChanged event.  This event is triggered whenever the integrity status of this controwl may have changed.
    ''' </summary>
    ''' <member name="errLog">Contains a log of the errors.  If called with a null reference, nothing will be set.</member>
    ''' <param name="errors"></param>
    ''' <remarks></remarks>
    Protected Sub OnControlErrorChanged(errors As Log)
        RaiseEvent ControlErrorChanged(Me, errors)
    End Sub

    ''' <summary>
    ''' Returns the row associated with the given Normalizer function.  Its run-time complexity is O(N), but N should be below 20.
    ''' </summary>
    ''' <param name="ofRespFunc">The search key.</param>
    ''' <returns>The row of the given search key.</returns>
    ''' <remarks></remarks>
    Protected Function FindRow(ofRespFunc As ResponseFunction) As Integer
        For Each kvp In _rfMap
            ' Matches by identity, not equality. Two equal response functions in different rows
            ' are told apart.
            If Object.ReferenceEquals(kvp.Value, ofRespFunc) Then
                Return kvp.Key
            End If
        Next

        ' -1 means the response function has no row, for example when it belongs to a header or
        ' was never loaded.
        Return -1

    End Function

    ''' <summary>
    ''' Returns the row associated with the given type.  Its run-time complexity is O(N), but N should be below 20.
    ''' </summary>
    ''' <param name="ofType">The search key.</param>
    ''' <returns>The row of the given search key.</returns>
    ''' <remarks></remarks>
    Protected Function FindRow(ofType As Type) As Integer
        For Each kvp In _typeMap
            ' Runtime Type objects are unique per type, so a reference match is an exact type
            ' match.
            If Object.ReferenceEquals(kvp.Value, ofType) Then
                Return kvp.Key
            End If
        Next

        Return -1

    End Function

    ''' <summary>
    ''' Returns the type for a row.  Returns nothing if the row is not in the type map.
    ''' </summary>
    ''' <param name="index">The grid row to check</param>
    ''' <returns>If the row is in the lookup table, the type at that row.  Else, nothing is returned.</returns>
    ''' <remarks></remarks>
    Protected Overloads Function [GetType](index As Integer) As Type
        ' Overloads keeps the parameterless Object.GetType available. The error messages rely on
        ' it through Me.GetType.Name.
        Dim rr As Type = Nothing

        _typeMap.TryGetValue(index, rr)

        Return rr
    End Function

    ''' <summary>
    ''' Returns the index stored in the <see cref="Common.Collections.Pair(Of T1 As Class, T2 AS Class)">SelectionContext</see> object of the given row.  This method ensures the calling program independence should index values be changed in the future.
    ''' </summary>
    ''' <param name="fromRow">The <see cref="Row">row</see> from which the index is to be returned.</param>
    ''' <returns>The index stored in the row.</returns>
    ''' <remarks>Since the current version maintains index values as the row index, this function currently returns the input row's index without change.</remarks>
    Protected Function Extract(fromRow As Row) As Integer
        Return fromRow.Index
    End Function

    ''' <summary>
    ''' Returns the response function for a row.  Returns nothing if the row is not in the response function map.
    ''' </summary>
    ''' <param name="index">The grid row to check</param>
    ''' <returns>If the row is in the lookup table, the ResponseFunction at that row.  Else, nothing is returned.</returns>
    ''' <remarks></remarks>
    Protected Function GetResponseFunction(index As Integer) As ResponseFunction
        ' Rows without an entry, such as headers and the top row, return Nothing.
        Dim rr As ResponseFunction = Nothing

        _rfMap.TryGetValue(index, rr)

        Return rr
    End Function

#End Region

#Region "Data Members"

    ''' <summary>
    ''' Keys are absolute grid row indexes, counting the fixed rows. Any insertion, removal or
    ''' reordering of grid rows makes them point at the wrong rows. The capacity of 15 matches the
    ''' 15 rows the type grid builds.
    ''' </summary>
    Private _typeMap As New Common.Collections.Dictionary(Of Integer, Type)(15)
    ''' <summary>
    ''' Only response function rows are entered here. The instance grid's model, SOS and header rows
    ''' have no entry, so lookups on them return Nothing or are skipped.
    ''' </summary>
    Private _rfMap As New Common.Collections.Dictionary(Of Integer, ResponseFunction)(20)

#End Region

#Region "GUI Event Management"

    ''' <summary>
    ''' Listeners must be removed before myNormalizer is cleared, because RemoveNormalizerListeners
    ''' reads it and skips the work when it is Nothing.
    ''' </summary>
    Protected Overridable Sub OnDisposed(e As System.EventArgs)

        ' Remove the model listeners.
        RemoveNormalizerListeners()

        ' Drop the Binding References to the Model.
        NormalizerBindingSource.DataSource = GetType(Normalizer)
        ' Resetting the DataSource to the type first releases the binding's reference to the
        ' normalizer.
        myNormalizer = Nothing

    End Sub

    Private Sub grid_AfterScroll(sender As Object, e As RangeEventArgs) Handles gridByType.AfterScroll, gridByInst.AfterScroll
        Dim agrid As C1.Win.C1FlexGrid.C1FlexGrid = sender
        ' labels with picture eats up visually complicated label line negating the invalidated area before it gets drawn causing painting artifacts
        agrid.Rows(0).Invalidate()
        agrid.Rows(1).Invalidate()

    End Sub

#Region "Button Handlers"
    Private Sub tsbCollapseAllByType_Click(sender As Object, e As EventArgs) Handles tsbCollapseAllByType.Click
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridByType, True)
    End Sub

    Private Sub tsbExpandAllByType_Click(sender As Object, e As EventArgs) Handles tsbExpandAllByType.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridByType, True)
    End Sub

    Private Sub tsbCollapseAllByInst_Click(sender As Object, e As EventArgs) Handles tsbCollapseAllByInst.Click
        C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(gridByInst, True)
    End Sub

    Private Sub tsbExpandAllByInst_Click(sender As Object, e As EventArgs) Handles tsbExpandAllByInst.Click
        C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(gridByInst, True)
    End Sub

    Private Sub btnNotes_Click(sender As Object, e As EventArgs) Handles btnNotes.Click
        UtilFuncs.EditNotes(myNormalizer, False)
    End Sub

    Private Sub ucConfigureNormalizer_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        OnDisposed(e)
    End Sub
#End Region

    Private Sub gridByInst_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridByType.MouseMove, gridByInst.MouseMove
        C1Common.UtilFuncs.HandleAllToolTip(sender, Nothing, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#End Region

End Class
