' Sets up the dependency editor form's four C1FlexGrid grids and handles their events: the
' necessitation and obviation dependency grids, and a terms grid for each. OnLoad styles the
' grids, fills their combo lists and the error image list, binds the dependency grids to the
' system-of-systems lists and registers a target-suboption comparer on those lists. OnFormClosed
' rebinds every grid to an empty source and unregisters the comparers. The error refresh tests
' every row through MySOSDataTester.Test and sets each tab's icon from the most serious log
' category. Column sorts become undo entries: BeforeSort captures the old order and AfterSort
' stores the new comparer and pushes the entry.
Imports Common.Collections
Imports Common.Logging
Imports Common.Databinding
Imports Common.Identified
Imports Common.Undoing
Imports C1.Win.C1FlexGrid
Imports C1Common.FlexGrid.UtilFuncs
Imports DRANONO.GUI.Controls.UtilFuncs
Imports DRANONO.GUI.My.Resources


Partial Public Class frmEditSOSSuboptionDependencies
    Inherits TMOSOSForm

    Protected Friend WithEvents cmsItemObvDepCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemObvDepTermCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemObvDepTermCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemNecDepShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tss1 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemNecTermShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemObvDepShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents tss2 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemObvTermShowAllMsgs As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' Shared factory, so the tester can be built without a form instance; the override below
    ''' routes through it.
    ''' </summary>
    Public Shared Function CreateSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return New MySOSDataTester(sos)
    End Function

    Public Overrides Function GetSOSDataTester(ByVal sos As SystemOfSystems) As SOSDataTester
        Return CreateSOSDataTester(sos)
    End Function

    ''' <summary>
    ''' Runs the base checks first, then adds the row errors of both tabs to the same log. It
    ''' autosizes the fixed columns afterwards, because new error markers can change their needed
    ''' width.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)

        UpdateNecDepRowErrors(errLog)
        UpdateObvDepRowErrors(errLog)

        AutosizeFixedColumns(gridNecSuboptDep)
        AutosizeFixedColumns(gridObvSuboptDep)

        AutosizeFixedColumns(gridNecTerms)
        AutosizeFixedColumns(gridObvTerms)

        Return errLog
    End Function

    ''' <summary>
    ''' Clears the row markers on all four grids and sets both tab icons to -1, which shows no
    ''' image.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(gridNecSuboptDep, True, False)
        ClearRowErrors(gridNecTerms, True, False)
        ClearRowErrors(gridObvSuboptDep, True, False)
        ClearRowErrors(gridObvTerms, True, False)

        tpNecessitate.ImageIndex = -1
        tpObviate.ImageIndex = -1
    End Sub

    ''' <summary>
    ''' The base load must run first; the disabled style is then added to the necessitation grid's
    ''' style collection and assigned to the TargetOption column of both dependency grids.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        _disabledStyle = gridNecSuboptDep.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray

        gridNecSuboptDep.Cols("TargetOption").Style = _disabledStyle
        gridObvSuboptDep.Cols("TargetOption").Style = _disabledStyle

        ' Each grid is initialized here, before the notes styles, combo lists and data sources are
        ' applied below.
        DefaultInitializeGrid(gridNecSuboptDep, True, True)
        DefaultInitializeGrid(gridNecTerms, True, True)
        DefaultInitializeGrid(gridObvSuboptDep, True, True)
        DefaultInitializeGrid(gridObvTerms, True, True)

        ' The same notes-editing handler serves all four grids, so a notes cell button behaves the
        ' same in each.
        AddHandler gridNecSuboptDep.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridNecTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridObvTerms.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes
        AddHandler gridObvSuboptDep.CellButtonClick, AddressOf UtilFuncs.grid_CellButtonClick_EditNotes

        'Set the style for the notes columns to the small images....
        gridNecSuboptDep.Cols.Item("Notes").Style = gridNecSuboptDep.Styles.Item("NotesStyle")
        gridNecTerms.Cols.Item("Notes").Style = gridNecTerms.Styles.Item("NotesStyle")
        gridObvSuboptDep.Cols.Item("Notes").Style = gridObvSuboptDep.Styles.Item("NotesStyle")
        gridObvTerms.Cols.Item("Notes").Style = gridObvTerms.Styles.Item("NotesStyle")

        ' Each enum name is appended with a trailing pipe, so values A and B give "A|B|"; the
        ' result becomes the Stiffness drop-down list on both dependency grids.
        Dim comboBoxOptions As String = String.Empty

        'Getting combo box item for the Stiffness column...
        For Each itm As Object In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            comboBoxOptions &= itm.ToString() & "|"
        Next

        Dim cats As IReadOnlyList(Of LogCategories) = LogEntry.Categories

        With ilErrors.Images
            ' Images are added from the last category to the first. The tab icons later pick an
            ' image by the integer value of a log category.
            For inx As Integer = cats.Count - 1 To 0 Step -1
                .Add(cats.Item(inx).ToString(), LogEntry.Icon(cats.Item(inx)))
            Next
        End With

        gridNecSuboptDep.Cols.Item("Stiffness").ComboList = comboBoxOptions
        gridNecSuboptDep.Cols.Item("RelativeImportance").ComboList = REL_IMPS_COMBO_STR

        gridObvSuboptDep.Cols.Item("Stiffness").ComboList = comboBoxOptions
        gridObvSuboptDep.Cols.Item("RelativeImportance").ComboList = REL_IMPS_COMBO_STR

        ' Lets the header row of the terms grids merge cells; the image set at the end of OnLoad
        ' sits in cell (0,0) of that row.
        gridNecTerms.Rows(0).AllowMerging = True
        gridObvTerms.Rows(0).AllowMerging = True

        ' Rebind necessitation dependencies grid
        RebindGrid(gridNecSuboptDep, mySOS.NecessitationSuboptionDependencies, EMPTY_NEC_SUBOPT_SRC, AddressOf list_SortApplied_ForChecks)

        ' The comparer is registered only when the bound list is actually an
        ' ObservableKeyedBindingList. Sorting on the target suboption property then compares by
        ' the suboption's string identity.
        Dim oobl As ObservableKeyedBindingList(Of Guid, NecessitationSOSSuboptionDependency) = TryCast(mySOS.NecessitationSuboptionDependencies, ObservableKeyedBindingList(Of Guid, NecessitationSOSSuboptionDependency))
        If oobl IsNot Nothing Then
            oobl.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
        End If

        ' The button states are computed after binding, so they reflect the bound list's contents.
        ManageAddNecSuboptDepButton()
        ManageDeleteNecSuboptDepButton()
        ManageViewNecDescButton()

        ManageAddNecTermsButton()
        ManageDeleteNecTermsButton()

        ' Rebind obviation dependencies grid
        RebindGrid(gridObvSuboptDep, mySOS.ObviationSuboptionDependencies, EMPTY_OBV_SUBOPT_SRC, AddressOf list_SortApplied_ForChecks)

        ' Same comparer registration as above, for the obviation list.
        Dim oobo As ObservableKeyedBindingList(Of Guid, ObviationSOSSuboptionDependency) = TryCast(mySOS.ObviationSuboptionDependencies, ObservableKeyedBindingList(Of Guid, ObviationSOSSuboptionDependency))
        If oobo IsNot Nothing Then
            oobo.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
        End If

        ManageAddObvSuboptDepButton()
        ManageDeleteObvSuboptDepButton()
        ManageViewObvDescButton()

        ManageAddObvTermsButton()
        ManageDeleteObvTermsButton()

        ' MakeTransparent changes this bitmap object itself, turning white pixels transparent
        ' before it is placed in the header cell of both terms grids.
        Dim shpThick As Bitmap = GoDown
        shpThick.MakeTransparent(Color.White)

        gridNecTerms.SetCellImage(0, 0, shpThick)
        gridObvTerms.SetCellImage(0, 0, shpThick)
    End Sub

    ''' <summary>
    ''' Rebinds every grid to its empty source before the comparers are unregistered, and calls the
    ''' base close last.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Unbind dependencies and dependency terms first (shouldn't need to do, but just in case)
        RebindGrid(gridNecSuboptDep, EMPTY_NEC_SUBOPT_SRC, EMPTY_NEC_SUBOPT_SRC, AddressOf list_SortApplied_ForChecks)
        RebindGrid(gridObvSuboptDep, EMPTY_OBV_SUBOPT_SRC, EMPTY_OBV_SUBOPT_SRC, AddressOf list_SortApplied_ForChecks)

        ' Unbind dependency terms
        RebindGrid(gridNecTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC, AddressOf list_SortApplied_ForChecks)
        RebindGrid(gridObvTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC, AddressOf list_SortApplied_ForChecks)

        ' The comparer is removed only when the list casts to UIDObservableKeyedBindingList;
        ' otherwise the registration is left in place.
        Dim uo As UIDObservableKeyedBindingList(Of NecessitationSOSSuboptionDependency) = TryCast(mySOS.NecessitationSuboptionDependencies, UIDObservableKeyedBindingList(Of NecessitationSOSSuboptionDependency))
        If uo IsNot Nothing Then
            uo.UnregisterComparer(TARGET_SUBOPT_PROP)
        End If

        Dim uo2 As UIDObservableKeyedBindingList(Of ObviationSOSSuboptionDependency) = TryCast(mySOS.ObviationSuboptionDependencies, UIDObservableKeyedBindingList(Of ObviationSOSSuboptionDependency))
        If uo2 IsNot Nothing Then
            uo2.UnregisterComparer(TARGET_SUBOPT_PROP)
        End If

        MyBase.OnFormClosed(e)
    End Sub

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "SOSSuboptionDependencyInput.html"
        End Get
    End Property

    ''' <summary>
    ''' Tests every dependency row and every term row, then merges both results into one log. The
    ''' tab shows no icon (-1) when that log is empty, and otherwise the image indexed by its most
    ''' serious category. The combined log is then merged into errLog.
    ''' </summary>
    Private Function UpdateNecDepRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Dim necLog As Log = UpdateRowErrors(Of NecessitationSOSSuboptionDependency)(gridNecSuboptDep, AddressOf MySOSDataTester.Test, True, False)
        necLog.Merge({UpdateRowErrors(Of SuboptionDependencyTerm)(gridNecTerms, AddressOf MySOSDataTester.Test, True, False)})
        tpNecessitate.ImageIndex = If(necLog.IsEmpty, -1, CInt(necLog.MostSeriousEntryCategory))
        Return errLog.Merge({necLog})
    End Function

    ''' <summary>
    ''' Mirror of UpdateNecDepRowErrors for the obviation grids and tab.
    ''' </summary>
    Private Function UpdateObvDepRowErrors(Optional ByVal errLog As Log = Nothing) As Log
        Dim obvLog As Log = UpdateRowErrors(Of ObviationSOSSuboptionDependency)(gridObvSuboptDep, AddressOf MySOSDataTester.Test, True, False)
        obvLog.Merge({UpdateRowErrors(Of SuboptionDependencyTerm)(gridObvTerms, AddressOf MySOSDataTester.Test, True, False)})
        tpObviate.ImageIndex = If(obvLog.IsEmpty, -1, CInt(obvLog.MostSeriousEntryCategory))
        Return errLog.Merge({obvLog})
    End Function

    ''' <summary>
    ''' Typed wrappers that pass the dependency to the shared suboption-dependency handler routines,
    ''' so both dependency kinds hook and unhook the same events.
    ''' </summary>
    Private Sub AddNecDepHandlers(ByVal necDep As NecessitationSOSSuboptionDependency)
        AddSuboptDepHandlers(necDep)
    End Sub

    Private Sub RemoveNecDepHandlers(ByVal necDep As NecessitationSOSSuboptionDependency)
        RemoveSuboptDepHandlers(necDep)
    End Sub

    Private Sub AddObvDepHandlers(ByVal obvDep As ObviationSOSSuboptionDependency)
        AddSuboptDepHandlers(obvDep)
    End Sub

    Private Sub RemoveObvDepHandlers(ByVal obvDep As ObviationSOSSuboptionDependency)
        RemoveSuboptDepHandlers(obvDep)
    End Sub

    ''' <summary>
    ''' Hooks each term of the dependency; a Nothing dependency is ignored. It must be paired with
    ''' RemoveAllDependencyTermHandlers for the same dependency, or the handlers stay attached.
    ''' </summary>
    Private Sub AddAllDependencyTermHandlers(ByVal sod As SuboptionDependency)
        If sod IsNot Nothing Then
            For Each Term As SuboptionDependencyTerm In sod.SuboptionTerms
                AddDependencyTermHandlers(Term)
            Next
        End If
    End Sub

    Private Sub RemoveAllDependencyTermHandlers(ByVal sod As SuboptionDependency)
        If sod IsNot Nothing Then
            For Each Term As SuboptionDependencyTerm In sod.SuboptionTerms
                RemoveDependencyTermHandlers(Term)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the undo entry before the order changes, so it captures the old order; its text reads
    ''' like Sort necessitation dependency list by "Caption" (Ascending). When the TargetOption
    ''' column is clicked, the list is sorted with TargetOptionComparer. Setting Handled stops the
    ''' grid's own sort, and AfterSort is called directly so this sort still reaches the undo stack.
    ''' </summary>
    Private Sub gridNecSuboptDep_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridNecSuboptDep.BeforeSort
        Dim s As ISortable(Of NecessitationSOSSuboptionDependency) = TryCast(gridNecSuboptDep.DataSource, ISortable(Of NecessitationSOSSuboptionDependency))
        If s Is Nothing Then Return
        _necDepSortUndo = New UndoableSort(Of NecessitationSOSSuboptionDependency)(s, "Sort necessitation dependency list by """ & gridNecSuboptDep.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        Dim targIndex As Integer = gridNecSuboptDep.Cols("TargetOption").Index
        If e.Col = targIndex Then
            s.Sort(New TargetOptionComparer(Of NecessitationSOSSuboptionDependency)(e.Order), SortType.Default)
            e.Handled = True
            gridNecSuboptDep_AfterSort(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Relies on BeforeSort having created _necDepSortUndo for this sort. It records the comparer
    ''' now in force as the new state and pushes the entry, so undo can restore the earlier order.
    ''' </summary>
    Private Sub gridNecSuboptDep_AfterSort(sender As Object, e As SortColEventArgs) Handles gridNecSuboptDep.AfterSort
        Dim s As ISortable(Of NecessitationSOSSuboptionDependency) = TryCast(gridNecSuboptDep.DataSource, ISortable(Of NecessitationSOSSuboptionDependency))
        If s Is Nothing Then Return
        _necDepSortUndo.NewComparer = s.Comparer
        UndoStack.Push(_necDepSortUndo)
    End Sub

    ''' <summary>
    ''' Same flow as the necessitation BeforeSort, applied to the obviation list and its own undo
    ''' field.
    ''' </summary>
    Private Sub gridObvSuboptDep_BeforeSort(sender As Object, e As SortColEventArgs) Handles gridObvSuboptDep.BeforeSort
        Dim s As ISortable(Of ObviationSOSSuboptionDependency) = TryCast(gridObvSuboptDep.DataSource, ISortable(Of ObviationSOSSuboptionDependency))
        If s Is Nothing Then Return
        _obvDepSortUndo = New UndoableSort(Of ObviationSOSSuboptionDependency)(s, "Sort obviation dependency list by """ & gridObvSuboptDep.Cols(e.Col).Caption & """ (" & e.Order.ToString & ")")
        Dim targIndex As Integer = gridObvSuboptDep.Cols("TargetOption").Index
        If e.Col = targIndex Then
            s.Sort(New TargetOptionComparer(Of ObviationSOSSuboptionDependency)(e.Order), SortType.Default)
            e.Handled = True
            gridObvSuboptDep_AfterSort(sender, e)
        End If
    End Sub
End Class
