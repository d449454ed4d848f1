''' <summary>
''' Edits the four-value parameter packs (A, B, C, G) of a QuadQuadQuadNormalizer in two grids:
''' gridByType has one row per type and gridByInst has one row per response function. Each row holds
''' nine packs, one for each pairing of three stiffness levels with three value-beyond-objective
''' levels, so a row has 36 numeric columns. Values go from the normalizer into the cells through
''' LoadData. An edit goes back as a new pack built from the four cells of the edited block. The
''' normalizer's events then reload the affected rows, and a canceled change shows its log and
''' restores the row. RebuildGridColumns, LoadData and FindStiffnessAndVBO all rely on one column
''' layout, so a change to it must be made in all three places.
''' </summary>
Public Class ucQuadQuadQuadNormInput
    Inherits ucConfigureNormalizer
    ''' <summary>
    ''' Count of values in one pack (A, B, C, G). It sets the block width used to lay out columns
    ''' and to read an edited block back.
    ''' </summary>
    Private Const NPARAMS As Integer = 4

#Region "Control Logging Objects"

    ''' <summary>
    ''' One shared message box for every instance of this control. The three Canceled handlers use
    ''' it to show the log explaining why a parameter change was refused.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCanceled As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Property Change Canceled")
#End Region

#Region "Properties"

    ''' <summary>
    ''' Because this is WithEvents, the Handles clauses below attach to whichever normalizer is
    ''' assigned here. Assigning Nothing detaches them.
    ''' </summary>
    Protected WithEvents myQQQNorm As QuadQuadQuadNormalizer

#End Region

#Region "Overriden Methods"

    Public Overrides Function CheckAllInput(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base checks run first, and their log is handed to the normalizer so that its pack
        ' checks add to the same log that is returned.
        Return myQQQNorm.CheckAllParameterPacks(MyBase.CheckAllInput(errLog))
    End Function

    Protected Overrides Sub OnDisposed(e As EventArgs)
        MyBase.OnDisposed(e)
        ' Releasing the reference after base disposal also unhooks the Handles-clause handlers
        ' from the normalizer.
        myQQQNorm = Nothing
    End Sub

    Protected Overrides Sub RebuildGridColumns(ByVal grid As C1.Win.C1FlexGrid.C1FlexGrid)
        Dim c0 As Integer = grid.Cols.Fixed
        ' One leading data column plus 4 values × 3 stiffness × 3 value-beyond-objective levels.
        ' With one fixed column, the count is 1 + 1 + 36 = 38.
        grid.Cols.Count = c0 + 1 + NPARAMS * 3 * 3
        Dim r0 As Integer = grid.Rows.Fixed
        ' Install labels
        InstallSiffnessCaptions(grid, NPARAMS)
        InstallVBOCaptions(grid, NPARAMS)
        With grid.Cols
            ' The letter goes into the last fixed row, just above the first data row. The name
            ' gives each column a stable key, with stiffness first, then value beyond objective,
            ' then the parameter.
            .Item(c0 + 1 + 0)(r0 - 1) = "A"
            .Item(c0 + 1 + 0).Name = "SL_A"
            .Item(c0 + 1 + 1)(r0 - 1) = "B"
            .Item(c0 + 1 + 1).Name = "SL_B"
            .Item(c0 + 1 + 2)(r0 - 1) = "C"
            .Item(c0 + 1 + 2).Name = "SL_C"
            .Item(c0 + 1 + 3)(r0 - 1) = "G"
            .Item(c0 + 1 + 3).Name = "SL_G"

            .Item(c0 + 1 + 4)(r0 - 1) = "A"
            .Item(c0 + 1 + 4).Name = "SM_A"
            .Item(c0 + 1 + 5)(r0 - 1) = "B"
            .Item(c0 + 1 + 5).Name = "SM_B"
            .Item(c0 + 1 + 6)(r0 - 1) = "C"
            .Item(c0 + 1 + 6).Name = "SM_C"
            .Item(c0 + 1 + 7)(r0 - 1) = "G"
            .Item(c0 + 1 + 7).Name = "SM_G"

            .Item(c0 + 1 + 8)(r0 - 1) = "A"
            .Item(c0 + 1 + 8).Name = "SH_A"
            .Item(c0 + 1 + 9)(r0 - 1) = "B"
            .Item(c0 + 1 + 9).Name = "SH_B"
            .Item(c0 + 1 + 10)(r0 - 1) = "C"
            .Item(c0 + 1 + 10).Name = "SH_C"
            .Item(c0 + 1 + 11)(r0 - 1) = "G"
            .Item(c0 + 1 + 11).Name = "SH_G"

            .Item(c0 + 1 + 12)(r0 - 1) = "A"
            .Item(c0 + 1 + 12).Name = "ML_A"
            .Item(c0 + 1 + 13)(r0 - 1) = "B"
            .Item(c0 + 1 + 13).Name = "ML_B"
            .Item(c0 + 1 + 14)(r0 - 1) = "C"
            .Item(c0 + 1 + 14).Name = "ML_C"
            .Item(c0 + 1 + 15)(r0 - 1) = "G"
            .Item(c0 + 1 + 15).Name = "ML_G"

            .Item(c0 + 1 + 16)(r0 - 1) = "A"
            .Item(c0 + 1 + 16).Name = "MM_A"
            .Item(c0 + 1 + 17)(r0 - 1) = "B"
            .Item(c0 + 1 + 17).Name = "MM_B"
            .Item(c0 + 1 + 18)(r0 - 1) = "C"
            .Item(c0 + 1 + 18).Name = "MM_C"
            .Item(c0 + 1 + 19)(r0 - 1) = "G"
            .Item(c0 + 1 + 19).Name = "MM_G"

            .Item(c0 + 1 + 20)(r0 - 1) = "A"
            .Item(c0 + 1 + 20).Name = "MH_A"
            .Item(c0 + 1 + 21)(r0 - 1) = "B"
            .Item(c0 + 1 + 21).Name = "MH_B"
            .Item(c0 + 1 + 22)(r0 - 1) = "C"
            .Item(c0 + 1 + 22).Name = "MH_C"
            .Item(c0 + 1 + 23)(r0 - 1) = "G"
            .Item(c0 + 1 + 23).Name = "MH_G"

            .Item(c0 + 1 + 24)(r0 - 1) = "A"
            .Item(c0 + 1 + 24).Name = "HL_A"
            .Item(c0 + 1 + 25)(r0 - 1) = "B"
            .Item(c0 + 1 + 25).Name = "HL_B"
            .Item(c0 + 1 + 26)(r0 - 1) = "C"
            .Item(c0 + 1 + 26).Name = "HL_C"
            .Item(c0 + 1 + 27)(r0 - 1) = "G"
            .Item(c0 + 1 + 27).Name = "HL_G"

            .Item(c0 + 1 + 28)(r0 - 1) = "A"
            .Item(c0 + 1 + 28).Name = "HM_A"
            .Item(c0 + 1 + 29)(r0 - 1) = "B"
            .Item(c0 + 1 + 29).Name = "HM_B"
            .Item(c0 + 1 + 30)(r0 - 1) = "C"
            .Item(c0 + 1 + 30).Name = "HM_C"
            .Item(c0 + 1 + 31)(r0 - 1) = "G"
            .Item(c0 + 1 + 31).Name = "HM_G"

            .Item(c0 + 1 + 32)(r0 - 1) = "A"
            .Item(c0 + 1 + 32).Name = "HH_A"
            .Item(c0 + 1 + 33)(r0 - 1) = "B"
            .Item(c0 + 1 + 33).Name = "HH_B"
            .Item(c0 + 1 + 34)(r0 - 1) = "C"
            .Item(c0 + 1 + 34).Name = "HH_C"
            .Item(c0 + 1 + 35)(r0 - 1) = "G"
            .Item(c0 + 1 + 35).Name = "HH_G"

            ' Set Formatting
            Dim t As Type = GetType(Double)
            ' The loop covers exactly the 36 parameter columns and skips the leading column at
            ' Cols.Fixed.
            For i As Integer = c0 + 1 To c0 + 1 + NPARAMS * 3 * 3 - 1
                .Item(i).DataType = t
                ' Shows at least one decimal and at most three: 2 displays as 2.0 and 1.23456 as
                ' 1.235.
                .Item(i).Format = "0.0##"
            Next
        End With
    End Sub

    ''' <summary>
    ''' Reloads every data row of the instance grid. Rows with no response function are left
    ''' unchanged by the per-row overload.
    ''' </summary>
    Protected Overrides Sub LoadByInstanceData()
        With gridByInst.Rows
            For r As Integer = .Fixed To .Count - 1
                LoadByInstanceData(r)
            Next
        End With
    End Sub

    Private Overloads Sub LoadByInstanceData(ByVal ofRow As Integer)
        With myQQQNorm
            ' A row that maps to no response function is skipped and its cells keep their
            ' contents.
            Dim rf As ResponseFunction = GetResponseFunction(ofRow)
            If Not rf Is Nothing Then
                ' The nine packs are passed stiffness-major (Soft Low, Soft Medium, Soft High,
                ' then Medium, then Hard), matching the column blocks set up in
                ' RebuildGridColumns.
                LoadData(gridByInst, ofRow, _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Low), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Medium), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.High), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Low), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.High), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Low), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Medium), _
                        .Parameters(rf, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.High))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reloads every data row of the type grid through the per-row overload.
    ''' </summary>
    Protected Overrides Sub LoadByTypeData()
        With gridByType.Rows
            For r As Integer = .Fixed To .Count - 1
                LoadByTypeData(r)
            Next
        End With
    End Sub

    Protected Overrides Sub AddNormalizerListeners()
        ' The base listeners are attached first, and the three parameter events are routed to the
        ' generic handler as well as to the Handles-clause handlers below.
        MyBase.AddNormalizerListeners()
        AddHandler myQQQNorm.AddedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.AddedParameterEventArgs)
        AddHandler myQQQNorm.RemovedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.RemovedParameterEventArgs)
        AddHandler myQQQNorm.ChangedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.ChangedParameterEventArgs)

    End Sub

    Protected Overrides Sub RemoveNormalizerListeners()
        MyBase.RemoveNormalizerListeners()
        ' Each RemoveHandler names the same generic method and type arguments as in
        ' AddNormalizerListeners, so it matches the delegate that was added there.
        RemoveHandler myQQQNorm.AddedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.AddedParameterEventArgs)
        RemoveHandler myQQQNorm.RemovedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.RemovedParameterEventArgs)
        RemoveHandler myQQQNorm.ChangedParameters, AddressOf myNormalizer_ChangedProperty(Of QuadQuadQuadNormalizer, QuadQuadQuadNormalizer.ChangedParameterEventArgs)
    End Sub

    Protected Overrides Function UpdateTypeRowErrorIndicator(ByVal r As Integer) As Common.Logging.Log
        ' With NPARAMS at 4, this works out to 1 + 4 × 3 = 13. It is passed as both of the last
        ' two arguments.
        Dim maxCol As Integer = 1 + NPARAMS * 3
        ' Each row is validated by TestByType for that row index, and the resulting log is
        ' returned for the caller.
        Return C1Common.FlexGrid.UtilFuncs.UpdateRowError(Of Integer)(gridByType, r, AddressOf TestByType, AddressOf Extract, True, False, maxCol, maxCol)
    End Function

    Public Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ' After the base clears its indicators, the row error marks on the type grid are also
        ' cleared, using the same two flags as UpdateTypeRowErrorIndicator.
        C1Common.FlexGrid.UtilFuncs.ClearRowErrors(gridByType, True, False)

    End Sub

    Protected Overrides Function UpdateInstanceRowErrorIndicator(ByVal r As Integer) As Common.Logging.Log

        Dim maxCol As Integer = 1 + NPARAMS * 3
        ' Mirrors UpdateTypeRowErrorIndicator but validates instance rows through TestByInst.
        Return C1Common.FlexGrid.UtilFuncs.UpdateRowError(Of Integer)(gridByInst, r, AddressOf TestByInst, AddressOf Extract, True, False, maxCol, maxCol)

    End Function

#End Region


#Region "Private Methods"
    Private Overloads Sub LoadByTypeData(ByVal ofRow As Integer)

        With myQQQNorm
            ' This is the row-index overload of GetType, which maps a grid row to its type and is
            ' unrelated to Object.GetType.
            Dim t As Type = Me.GetType(ofRow)
            If Not t Is Nothing Then
                ' Uses the same stiffness-major pack order as the instance-row loader, so both
                ' grids share one column layout.
                LoadData(gridByType, ofRow,
                        .Parameters(t, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Low),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Medium),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.High),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Low),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.High),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Low),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Medium),
                        .Parameters(t, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.High))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Each pack fills a block of four columns in A, B, C, G order. Both callers pass the packs
    ''' as Soft, Medium, Hard stiffness, each with Low, Medium, High value beyond objective.
    ''' FindStiffnessAndVBO has to map columns back in that same order.
    ''' </summary>
    Private Shared Sub LoadData(ByVal inGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ofRow As Integer,
                                ByVal SL As QuadQuadQuadNormalizer.ParameterPack, ByVal SM As QuadQuadQuadNormalizer.ParameterPack, ByVal SH As QuadQuadQuadNormalizer.ParameterPack,
                                ByVal ML As QuadQuadQuadNormalizer.ParameterPack, ByVal MM As QuadQuadQuadNormalizer.ParameterPack, ByVal MH As QuadQuadQuadNormalizer.ParameterPack,
                                ByVal HL As QuadQuadQuadNormalizer.ParameterPack, ByVal HM As QuadQuadQuadNormalizer.ParameterPack, ByVal HH As QuadQuadQuadNormalizer.ParameterPack)
        With inGrid
            ' The first pack column is one past the fixed columns, the same c0 + 1 used when the
            ' columns were built. Column Cols.Fixed + 1 + 21 is in block 5 at position 1, which is
            ' MH.B.
            Dim c0 As Integer = .Cols.Fixed + 1

            .Item(ofRow, c0 + 0) = SL.A
            .Item(ofRow, c0 + 1) = SL.B
            .Item(ofRow, c0 + 2) = SL.C
            .Item(ofRow, c0 + 3) = SL.G

            .Item(ofRow, c0 + 4) = SM.A
            .Item(ofRow, c0 + 5) = SM.B
            .Item(ofRow, c0 + 6) = SM.C
            .Item(ofRow, c0 + 7) = SM.G

            .Item(ofRow, c0 + 8) = SH.A
            .Item(ofRow, c0 + 9) = SH.B
            .Item(ofRow, c0 + 10) = SH.C
            .Item(ofRow, c0 + 11) = SH.G

            .Item(ofRow, c0 + 12) = ML.A
            .Item(ofRow, c0 + 13) = ML.B
            .Item(ofRow, c0 + 14) = ML.C
            .Item(ofRow, c0 + 15) = ML.G

            .Item(ofRow, c0 + 16) = MM.A
            .Item(ofRow, c0 + 17) = MM.B
            .Item(ofRow, c0 + 18) = MM.C
            .Item(ofRow, c0 + 19) = MM.G

            .Item(ofRow, c0 + 20) = MH.A
            .Item(ofRow, c0 + 21) = MH.B
            .Item(ofRow, c0 + 22) = MH.C
            .Item(ofRow, c0 + 23) = MH.G

            .Item(ofRow, c0 + 24) = HL.A
            .Item(ofRow, c0 + 25) = HL.B
            .Item(ofRow, c0 + 26) = HL.C
            .Item(ofRow, c0 + 27) = HL.G

            .Item(ofRow, c0 + 28) = HM.A
            .Item(ofRow, c0 + 29) = HM.B
            .Item(ofRow, c0 + 30) = HM.C
            .Item(ofRow, c0 + 31) = HM.G

            .Item(ofRow, c0 + 32) = HH.A
            .Item(ofRow, c0 + 33) = HH.B
            .Item(ofRow, c0 + 34) = HH.C
            .Item(ofRow, c0 + 35) = HH.G
        End With
    End Sub

    Private Sub gridByType_AfterEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridByType.AfterEdit
        ' Maps the edited column to its stiffness level and value beyond objective. For example,
        ' offset 21 past the first pack column gives Medium stiffness with High value beyond
        ' objective.
        Dim p As Common.Util.Pair(Of ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective) = FindStiffnessAndVBO(e.Col, NPARAMS)
        Dim t As Type = Me.GetType(e.Row)
        If Not t Is Nothing Then
            ' Reads all four cells of the edited block, not just the edited cell, so the new pack
            ' keeps the other three values unchanged.
            Dim prms As Common.Collections.IReadOnlyList(Of Double) = ReadParameters(gridByType, e.Row, e.Col, NPARAMS)
            ' The pack is replaced as a whole through the Parameters setter. If the normalizer
            ' refuses the change, the Canceled handlers restore the row.
            myQQQNorm.Parameters(t, p.First, p.Second) = New QuadQuadQuadNormalizer.ParameterPack(prms(0), prms(1), prms(2), prms(3))
        End If
    End Sub

    Private Sub gridByInst_AfterEdit(sender As Object, e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridByInst.AfterEdit
        Dim p As Common.Util.Pair(Of ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective) = FindStiffnessAndVBO(e.Col, NPARAMS)
        ' An edit on a row with no response function is ignored and is not written back.
        Dim r As ResponseFunction = GetResponseFunction(e.Row)
        If Not r Is Nothing Then
            Dim prms As Common.Collections.IReadOnlyList(Of Double) = ReadParameters(gridByInst, e.Row, e.Col, NPARAMS)
            ' Same write-back as in the type grid, but keyed by the response function of the row.
            myQQQNorm.Parameters(r, p.First, p.Second) = New QuadQuadQuadNormalizer.ParameterPack(prms(0), prms(1), prms(2), prms(3))
        End If
    End Sub

    Private Sub myQQQNorm_AddedParameters(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.AddedParameterEventArgs) Handles myQQQNorm.AddedParameters
        ' A type-level change reloads both whole grids, while a change to one response function
        ' reloads only that function's row in the instance grid.
        If Not args.Type Is Nothing Then
            LoadByTypeData()
            LoadByInstanceData()
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Sub myQQQNorm_AddParametersCanceled(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.AddParameterCanceledEventArgs) Handles myQQQNorm.AddParametersCanceled
        ' Shows the normalizer's log first, then reloads just the affected row so the refused edit
        ' is replaced by the stored values.
        MMPropChangeCanceled.Show(args.Log)
        If Not args.Type Is Nothing Then
            ' The refused change was made on a type, so only that type's row in the type grid is
            ' restored.
            LoadByTypeData(FindRow(args.Type))
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Sub myQQQNorm_ChangedParameters(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.ChangedParameterEventArgs) Handles myQQQNorm.ChangedParameters
        ' Same refresh rule as for added parameters: a type change reloads both grids, and a
        ' response-function change reloads one instance row.
        If Not args.Type Is Nothing Then
            LoadByTypeData()
            LoadByInstanceData()
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Sub myQQQNorm_ChangeParametersCanceled(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.ChangeParameterCanceledEventArgs) Handles myQQQNorm.ChangeParametersCanceled
        ' Same restore as for a canceled add: show the log, then reload the one affected row.
        MMPropChangeCanceled.Show(args.Log)
        If Not args.Type Is Nothing Then
            LoadByTypeData(FindRow(args.Type))
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Sub myQQQNorm_RemovedParameters(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.RemovedParameterEventArgs) Handles myQQQNorm.RemovedParameters
        ' Removal follows the same refresh rule as additions and changes.
        If Not args.Type Is Nothing Then
            LoadByTypeData()
            LoadByInstanceData()
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Sub myQQQNorm_RemoveParametersCanceled(sender As QuadQuadQuadNormalizer, args As QuadQuadQuadNormalizer.RemoveParameterCanceledEventArgs) Handles myQQQNorm.RemoveParametersCanceled
        ' Same restore as for the other canceled events: show the log, then reload the one
        ' affected row.
        MMPropChangeCanceled.Show(args.Log)
        If Not args.Type Is Nothing Then
            LoadByTypeData(FindRow(args.Type))
        ElseIf Not args.ResponseFunction Is Nothing Then
            LoadByInstanceData(FindRow(args.ResponseFunction))
        End If
    End Sub

    Private Function TestByType(index As Integer) As Common.Logging.Log
        ' The lambda binds to the row-index overload of GetType. AddressOf ParamExtract resolves
        ' to the Type overload because T is Type.
        Return Test(Of Type)(index, Function(i As Integer) Me.GetType(i), AddressOf ParamExtract)
    End Function
    Private Function TestByInst(index As Integer) As Common.Logging.Log
        ' Here T is ResponseFunction, so AddressOf ParamExtract resolves to the ResponseFunction
        ' overload.
        Return Test(Of ResponseFunction)(index, AddressOf GetResponseFunction, AddressOf ParamExtract)
    End Function
    ''' <summary>
    ''' Shared by both grids: tExtract maps a row index to its type or response function, and
    ''' packExtract fetches the stored pack for one stiffness and value-beyond-objective pairing.
    ''' </summary>
    Private Function Test(Of T)(index As Integer,
                                tExtract As Common.Util.UtilFuncs.UnaryFunction(Of T, Integer),
                                packExtract As Common.Util.UtilFuncs.TernaryFunction(Of QuadQuadQuadNormalizer.ParameterPack, T, ResponseFunction.StiffnessLevel, ResponseFunction.ValueBeyondObjective)) As Common.Logging.Log
        Dim result As New Common.Logging.Log
        Dim item As T = tExtract(index)
        ' A row that maps to nothing is reported with an empty log, so it shows no error.
        If item Is Nothing Then
            Return result
        End If

        ' All nine packs are checked into one log, stiffness by stiffness with High, Medium, Low
        ' value beyond objective. Messages therefore appear in that order, which is the reverse of
        ' the column order within each stiffness block.
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.High), ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.High, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Medium), ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Medium, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Low), ResponseFunction.StiffnessLevel.Soft, ResponseFunction.ValueBeyondObjective.Low, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.High), ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.High, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium), ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Medium, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Low), ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Low, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.High), ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.High, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Medium), ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Medium, String.Empty, result)
        myQQQNorm.CheckParameterPack(packExtract(item, ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Low), ResponseFunction.StiffnessLevel.Hard, ResponseFunction.ValueBeyondObjective.Low, String.Empty, result)
        Return result
    End Function
    ''' <summary>
    ''' Reads the stored pack for a type. This is the packExtract used when T is Type.
    ''' </summary>
    Private Function ParamExtract(t As Type, stiff As ResponseFunction.StiffnessLevel, vbo As ResponseFunction.ValueBeyondObjective) As QuadQuadQuadNormalizer.ParameterPack

        Return myQQQNorm.Parameters(t, stiff, vbo)

    End Function
    ''' <summary>
    ''' Reads the stored pack for a response function. This is the packExtract used when T is
    ''' ResponseFunction.
    ''' </summary>
    Private Function ParamExtract(rf As ResponseFunction, stiff As ResponseFunction.StiffnessLevel, vbo As ResponseFunction.ValueBeyondObjective) As QuadQuadQuadNormalizer.ParameterPack
        Return myQQQNorm.Parameters(rf, stiff, vbo)
    End Function
#End Region

#Region "Constructors"
    ''' <summary>
    ''' This constructor leaves myQQQNorm as Nothing, so the overrides in this class that use it
    ''' cannot run on an instance built this way.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(ByVal qqqNorm As QuadQuadQuadNormalizer)
        ' The base receives the normalizer before the designer builds the controls. The WithEvents
        ' field is assigned last, and that assignment attaches the Handles-clause handlers.
        MyBase.New(qqqNorm)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.myQQQNorm = qqqNorm
    End Sub

#End Region

End Class
