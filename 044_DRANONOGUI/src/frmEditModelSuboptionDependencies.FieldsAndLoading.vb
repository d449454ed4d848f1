' Edits a model's necessitation and obviation suboption dependencies in four grids: a dependency
' grid and a term grid for each kind. Loading, switching models and closing all follow the same
' sequence. Each grid is first bound to an empty source and the target-suboption comparer is taken
' off the current lists. Then the grids are bound to the model's lists, the comparer is registered
' again, and the add, delete and view buttons are refreshed. Error display and listener removal
' extend the base form: the base runs first, then the dependency rows and handlers of both kinds
' are handled.
Imports C1.Win.C1FlexGrid
Imports DRANONO.DisplayCodeHelper
Imports DRANONO.MarkupLanguage
Imports DRANONO.GUI.UtilFuncs
Imports DRANONO.GUI.Controls
Imports DRANONO.ModelDataTester
Imports C1.Win.C1SuperTooltip
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Databinding
Imports Common.Identified

Partial Public Class frmEditModelSuboptionDependencies

#Region "Fields"

#End Region 'Fields

#Region "Properties"

#Region "Private Properties"
#End Region 'Private Properties

#Region "Protected Properties"
#End Region 'Protected Properties

#End Region 'Properties

#Region "Methods"

#Region "Public Methods"
    ''' <summary>
    ''' Shared so a tester can be built without a form instance; GetModelDataTester forwards here,
    ''' so both paths yield a MyModelDataTester over m.
    ''' </summary>
    Public Shared Function CreateModelDataTester(ByVal m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function
#End Region 'Public Methods

#Region "Protected Methods"
    ''' <summary>
    ''' The base pass runs first and its returned log is the one both row checks write into, so all
    ''' messages end up in one log returned to the caller.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(ByVal Optional errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Me.UpdateNecDepRowErrors(errLog)
        Me.UpdateObvDepRowErrors(errLog)

        ' Fixed columns are sized only after every row check has run, so their width reflects the
        ' final indicator state of all four grids.
        AutosizeFixedColumns(Me.gridNecSuboptDep)
        AutosizeFixedColumns(Me.gridObvSuboptDep)
        AutosizeFixedColumns(Me.gridNecTerms)
        AutosizeFixedColumns(Me.gridObvTerms)

        Return errLog
    End Function

#End Region 'Protected Methods

#Region "Protected Methods"
    ''' <summary>
    ''' Mirrors UpdateAllErrorIndicators: base indicators are cleared first, then each of the four
    ''' grids, then the tab icons.
    ''' </summary>
    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ClearRowErrors(Me.gridNecSuboptDep, True, False)
        ClearRowErrors(Me.gridNecTerms, True, False)
        ClearRowErrors(Me.gridObvSuboptDep, True, False)
        ClearRowErrors(Me.gridObvTerms, True, False)
        ' An ImageIndex of -1 shows no image on the tab page, removing any error icon a previous
        ' check placed there.
        Me.tpNecessitate.ImageIndex = -1
        Me.tpObviate.ImageIndex = -1

    End Sub
#End Region 'Protected Methods

#End Region 'Methods

End Class

Partial Class frmEditModelSuboptionDependencies
    Inherits TMOModelForm

#Region "Properties"
#Region "Public Properties"
    ''' <summary>
    ''' The setter detaches everything from the old model before the base switches models, then
    ''' attaches to the new one; doing it in the other order would leave the grids and comparers
    ''' tied to lists of a model no longer shown.
    ''' </summary>
    Public Overrides Property Model() As Model
        Get
            Return MyBase.Model
        End Get
        Set(ByVal value As Model)
            ' Binding to the empty sources first makes the grids stop reading the old model's
            ' lists before those lists lose their comparer.
            RebindGrid(Me.gridNecSuboptDep, EMPTY_NEC_SUBOPT_SRC, EMPTY_NEC_SUBOPT_SRC,
                AddressOf list_SortApplied_ForChecks)
            RebindGrid(Me.gridObvSuboptDep, EMPTY_OBV_SUBOPT_SRC, EMPTY_OBV_SUBOPT_SRC,
                AddressOf list_SortApplied_ForChecks)
            RebindGrid(Me.gridNecTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC,
                AddressOf list_SortApplied_ForChecks)
            RebindGrid(Me.gridObvTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC,
                AddressOf list_SortApplied_ForChecks)
            ' The If guard covers the first assignment, when no model is held yet; TryCast gives
            ' Nothing for a list of another type, and then the comparer step is skipped.
            Dim bndlst As UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency) = If(MyModel Is Nothing, Nothing, TryCast(MyModel.NecessitationSuboptionDependencies, UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency)))
            If bndlst IsNot Nothing Then
                bndlst.UnregisterComparer(TARGET_SUBOPT_PROP)
            End If

            Dim bndlst2 As UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency) = If(MyModel Is Nothing, Nothing, TryCast(MyModel.ObviationSuboptionDependencies, UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency)))
            If bndlst2 IsNot Nothing Then
                bndlst2.UnregisterComparer(TARGET_SUBOPT_PROP)
            End If

            ' From here on MyModel refers to the new value, so the lists read below belong to the
            ' new model.
            MyBase.Model = value

            ' The empty source is also passed, presumably as the fallback RebindGrid uses,
            ' matching the clearing calls above.
            RebindGrid(Me.gridNecSuboptDep, MyModel.NecessitationSuboptionDependencies, EMPTY_NEC_SUBOPT_SRC,
                AddressOf list_SortApplied_ForChecks)
            bndlst = TryCast(MyModel.NecessitationSuboptionDependencies, UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency))
            If bndlst IsNot Nothing Then
                ' With this comparer registered, ordering on the target-suboption property goes
                ' through StringIdentifiedComparer for TechnologySuboption.
                bndlst.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
            End If
            ' Button states are recomputed after binding because they depend on the newly bound
            ' list and its current row.
            ManageAddNecSuboptDepButton()
            ManageDeleteNecSuboptDepButton()
            ManageViewNecDescButton()
            ManageAddNecTermsButton()
            ManageDeleteNecTermsButton()
            RebindGrid(Me.gridObvSuboptDep, MyModel.ObviationSuboptionDependencies, EMPTY_OBV_SUBOPT_SRC,
                   AddressOf list_SortApplied_ForChecks)
            bndlst2 = TryCast(MyModel.ObviationSuboptionDependencies, UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency))
            If bndlst2 IsNot Nothing Then
                bndlst2.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
            End If
            ManageAddObvSuboptDepButton()
            ManageDeleteObvSuboptDepButton()
            ManageViewObvDescButton()
            ManageAddObvTermsButton()
            ManageDeleteObvTermsButton()
        End Set
    End Property
#End Region 'Public Properties

#Region "Protected Properties"
    ''' <summary>
    ''' Context-menu items declared WithEvents so Handles clauses elsewhere in the class can react
    ''' to their clicks.
    ''' </summary>
    Protected Friend WithEvents cmsItemObvDepCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator8 As ToolStripSeparator
    Protected Friend WithEvents cmsItemObvDepTermCopyWithHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemObvDepTermCopyWithoutHead As ToolStripMenuItem
    Protected Friend WithEvents cmsItemNecDepShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents tss1 As ToolStripSeparator
    Protected Friend WithEvents cmsItemNecTermShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents cmsItemObvDepShowAllMsgs As ToolStripMenuItem
    Protected Friend WithEvents tss2 As ToolStripSeparator
    Protected Friend WithEvents cmsItemObvTermShowAllMsgs As ToolStripMenuItem
#End Region 'Protected Properties

#End Region 'Properties

#Region "Methods"
    ''' <summary>
    ''' Instance override that forwards to the shared factory, so both give the same tester type.
    ''' </summary>
    Public Overrides Function GetModelDataTester(ByVal m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

#Region "Protected Methods"

    ''' <summary>
    ''' Name of the help page opened for this form.
    ''' </summary>
    Protected Overrides ReadOnly Property HelpTopic As String
        Get
            Return "ModelSuboptionDependencyInput.html"
        End Get
    End Property

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'Our preferred way of clearing grids
        'This must be done while MyModel is still intact
        RebindGrid(Me.gridNecSuboptDep, EMPTY_NEC_SUBOPT_SRC, EMPTY_NEC_SUBOPT_SRC,
            AddressOf list_SortApplied_ForChecks)
        RebindGrid(Me.gridObvSuboptDep, EMPTY_OBV_SUBOPT_SRC, EMPTY_OBV_SUBOPT_SRC,
            AddressOf list_SortApplied_ForChecks)
        RebindGrid(Me.gridNecTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC,
            AddressOf list_SortApplied_ForChecks)
        RebindGrid(Me.gridObvTerms, EMPTY_DEP_TERM_SRC, EMPTY_DEP_TERM_SRC,
            AddressOf list_SortApplied_ForChecks)
        'Hate doing this... but maybe a weird event dependency we don't know about otherwise would cause trouble removing the model later 
        Dim bndlst As UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency) = TryCast(MyModel.NecessitationSuboptionDependencies, UIDObservableKeyedBindingList(Of NecessitationModelSuboptionDependency))
        If bndlst IsNot Nothing Then
            bndlst.UnregisterComparer(TARGET_SUBOPT_PROP)
        End If
        Dim bndlst2 As UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency) = TryCast(MyModel.ObviationSuboptionDependencies, UIDObservableKeyedBindingList(Of ObviationModelSuboptionDependency))
        If bndlst2 IsNot Nothing Then
            bndlst2.UnregisterComparer(TARGET_SUBOPT_PROP)
        End If

        MyBase.OnFormClosed(e)
    End Sub

    ''' <summary>
    ''' The base load runs first; grid styling, combo lists and icons are then set up before the
    ''' grids are bound to the model's lists, so bound rows already get those settings.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'the 'TargetOption' column doesn't allow edits, give it some color
        _disabledStyle = Me.gridNecSuboptDep.Styles.Add("Disabled")
        _disabledStyle.BackColor = Color.LightGray
        Me.gridNecSuboptDep.Cols("TargetOption").Style = _disabledStyle
        Me.gridObvSuboptDep.Cols("TargetOption").Style = _disabledStyle

        DefaultInitializeGrid(Me.gridNecSuboptDep, True, True)
        DefaultInitializeGrid(Me.gridNecTerms, True, True)
        DefaultInitializeGrid(Me.gridObvSuboptDep, True, True)
        DefaultInitializeGrid(Me.gridObvTerms, True, True)

        ' All four grids share one handler for the button in their Notes cells.
        AddHandler gridNecSuboptDep.CellButtonClick, AddressOf grid_CellButtonClick_EditNotes
        AddHandler gridNecTerms.CellButtonClick, AddressOf grid_CellButtonClick_EditNotes
        AddHandler gridObvSuboptDep.CellButtonClick, AddressOf grid_CellButtonClick_EditNotes
        AddHandler gridObvTerms.CellButtonClick, AddressOf grid_CellButtonClick_EditNotes

        Me.gridNecSuboptDep.Cols("Notes").Style = Me.gridNecSuboptDep.Styles("NotesStyle")
        Me.gridNecTerms.Cols("Notes").Style = Me.gridNecTerms.Styles("NotesStyle")
        Me.gridObvSuboptDep.Cols("Notes").Style = Me.gridObvSuboptDep.Styles("NotesStyle")
        Me.gridObvTerms.Cols("Notes").Style = Me.gridObvTerms.Styles("NotesStyle")

        ' Builds a pipe-separated combo list from the enum's value names; two values A and B give
        ' "A|B|", with the trailing pipe kept.
        Dim strVals As String = String.Empty

        For Each val As Object In [Enum].GetValues(GetType(ResponseFunction.StiffnessLevel))
            strVals &= val.ToString & "|"
        Next

        'Add the error icons to imagelist used by all grids
        With Me.ilErrors.Images
            ' Each log category's icon is added under the category's name as its key, walking the
            ' category list from last to first.
            Dim logCats As Common.Collections.IReadOnlyList(Of Common.Logging.LogCategories) = Common.Logging.LogEntry.Categories
            For i As Integer = logCats.Count - 1 To 0 Step -1
                .Add(logCats(i).ToString, Common.Logging.LogEntry.Icon(logCats(i)))
            Next
        End With
        ' Both dependency grids get the same stiffness and relative-importance choices.
        Me.gridNecSuboptDep.Cols("Stiffness").ComboList = strVals
        Me.gridNecSuboptDep.Cols("RelativeImportance").ComboList = REL_IMPS_COMBO_STR

        Me.gridObvSuboptDep.Cols("Stiffness").ComboList = strVals
        Me.gridObvSuboptDep.Cols("RelativeImportance").ComboList = REL_IMPS_COMBO_STR

        ' Merging is allowed on header row 0 of the term grids; cell (0,0) of that row also gets
        ' the arrow image at the end of the load.
        Me.gridNecTerms.Rows(0).AllowMerging = True
        Me.gridObvTerms.Rows(0).AllowMerging = True

        ' Same bind, comparer and button sequence as the Model setter, applied to the model
        ' present when the form loads.
        RebindGrid(Me.gridNecSuboptDep, MyModel.NecessitationSuboptionDependencies, EMPTY_NEC_SUBOPT_SRC,
            AddressOf list_SortApplied_ForChecks)
        Dim bndlst As ObservableKeyedBindingList(Of Guid, NecessitationModelSuboptionDependency) = TryCast(MyModel.NecessitationSuboptionDependencies, ObservableKeyedBindingList(Of Guid, NecessitationModelSuboptionDependency))
        If bndlst IsNot Nothing Then
            bndlst.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
        End If
        ManageAddNecSuboptDepButton()
        ManageDeleteNecSuboptDepButton()
        ManageViewNecDescButton()
        ManageAddNecTermsButton()
        ManageDeleteNecTermsButton()

        RebindGrid(Me.gridObvSuboptDep, MyModel.ObviationSuboptionDependencies, EMPTY_OBV_SUBOPT_SRC,
            AddressOf list_SortApplied_ForChecks)
        Dim bndlst2 As ObservableKeyedBindingList(Of Guid, ObviationModelSuboptionDependency) = TryCast(MyModel.ObviationSuboptionDependencies, ObservableKeyedBindingList(Of Guid, ObviationModelSuboptionDependency))
        If bndlst2 IsNot Nothing Then
            bndlst2.RegisterComparer(TARGET_SUBOPT_PROP, StringIdentifiedComparer(Of TechnologySuboption).INSTANCE)
        End If
        ManageAddObvSuboptDepButton()
        ManageDeleteObvSuboptDepButton()
        ManageViewObvDescButton()
        ManageAddObvTermsButton()
        ManageDeleteObvTermsButton()

        Dim down As Bitmap = My.Resources.GoDown
        ' White pixels of the arrow bitmap are made transparent so the header cell's background
        ' shows through.
        down.MakeTransparent(Color.White)

        Me.gridNecTerms.SetCellImage(0, 0, down)
        Me.gridObvTerms.SetCellImage(0, 0, down)
    End Sub
    ''' <summary>
    ''' Handlers on each individual dependency are removed before the list-level change events, and
    ''' nothing is done when no model is held.
    ''' </summary>
    Protected Overrides Sub RemoveModelListeners()
        MyBase.RemoveModelListeners()
        If MyModel IsNot Nothing Then
            For Each dep In MyModel.NecessitationSuboptionDependencies
                RemoveNecDepHandlers(dep)
            Next
            For Each dep In MyModel.ObviationSuboptionDependencies
                RemoveObvDepHandlers(dep)
            Next
            RemoveListChangeEvents(MyModel, "NecessitationSuboptionDependency", False, False, False,
                                   True, True, True, False, False, False)
            RemoveListChangeEvents(MyModel, "ObviationSuboptionDependency", False, False, False,
                                   True, True, True, False, False, False)
        End If
    End Sub
#End Region 'Protected Methods

#End Region 'Methods

End Class
