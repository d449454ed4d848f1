' Backs the technology suboption editing form with a validation tester, sort comparers for the
' effect grids, navigation to the next option, and the display of selection state. Navigation goes
' through SetSuboption, which detaches the grid binding and listeners from the old suboption,
' swaps mySuboption and myOption, then rebinds and refreshes the grids, buttons, tooltips and
' status strip. The nested MyModelDataTester collects the suboption's own consistency checks into
' one Log. EffectComparer reads indexed suboption properties through the shared PropertyInfo
' fields. The description tables and message managers are shared and built once for all form
' instances.
Imports DRANONO
Imports Common.Util
Imports Common.Events
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Progress
Imports Common.Wizard.GUI
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.GUI.Util
Imports C1.Win.C1FlexGrid

Partial Public Class frmEditModelTechnologySuboption
  Inherits TMOModelForm

#Region " Member Properties "

  ''' <summary>
  ''' Maps each grid to a table of column name to description text, with the same value type as the
  ''' shared *_PROP_DESCRIPTIONS tables below.
  ''' </summary>
  Private _propDescs As New Common.Collections.Dictionary(Of C1FlexGrid, Common.Collections.IReadOnlyDictionary(Of String, String))(4)

#End Region

#Region " Member Fields "

  ''' <summary>
  ''' Each shared message manager is a single OK-style dialog whose last argument is its title, so
  ''' all form instances share the same dialogs.
  ''' </summary>
  Private Shared MMInvertedRange As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Inverted Range Input")
  Private Shared MMRangeOutOfBounds As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Range Out Of Bounds")
  Public Shared EMPTY_EQMOD_SRC As New UIDObservableKeyedBindingList(Of EquationModification)
  Private Shared MMGanttError As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 200), Nothing, "", "", -1, True, False, "Gantt Error")
  Private Shared MMNoCutsets As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "No Cutsets Available")
  Private Shared MMCantEditAbsParam As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "Cannot edit absolute value", "", -1, True, False, "Property Change Canceled")

#Region " Set-Only Fields "

  Private _numEqMod2Add As Integer = 1
  Private _opProg As New CountProgressStore(0, 0)

  Private _shared As Boolean = False

#End Region

  Private _rebuildGantt As Boolean = True

  Private _pushUndo As Boolean = True

  Private _sizing As Boolean = False
  Private _sized As Boolean = False
  Private _moving As Boolean = False
  Private _moved As Boolean = False
  Private _creating As Boolean = False
  Private _created As Boolean = False

#End Region

#Region " Events "

  ''' <summary>
  ''' Carries both the previous and the new suboption, and SetSuboption raises it with exactly that
  ''' pair after it has switched.
  ''' </summary>
  Public Delegate Sub SelectionSuboptionChangedEventHandler(ByVal sender As Object, ByVal arg As Common.Events.ModifiedValueEventArgs(Of ModelTechnologySuboption))

#End Region

#Region " Constructors "

  ''' <summary>
  ''' Parameterless constructor used by the designer; it sets up no model, option or suboption.
  ''' </summary>
  Protected Sub New()
    MyBase.New()
    'This call is required by the Windows Form Designer.
    InitializeComponent()
  End Sub

  Public Sub New(ByVal subOpt As ModelTechnologySuboption, ByVal utils As TMOForm.Utilities)
    ' The base form is built from the suboption's model, so myModel is available to the lines
    ' below.
    MyBase.New(subOpt.Model, Nothing, utils)

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    ' Set appropriate backing field.
    Me.myOption = subOpt.ModelOption
    ' The option is taken from the suboption itself, so the two backing fields always start out
    ' consistent with each other.
    Me.mySuboption = subOpt

    ' The Gantt time axis is the Y axis, and it starts out spanning the whole model from start
    ' date to end date; the last-used bounds are kept in _lastAxMin and _lastAxMax.
    _lastAxMin = myModel.StartDate
    _lastAxMax = myModel.EndDate
    Me.gntResMods.ChartArea.AxisY.SetMinMax(_lastAxMin, _lastAxMax)
    ' Runs after SetMinMax, so the default arrangement is applied on top of the model's date span.
    DRANONO.GUI.Controls.UtilFuncs.DefaultArrangeTimeAxis(Me.gntResMods, myModel)
  End Sub

#End Region

#Region " Data Binding "

  ''' <summary>
  ''' Validation tester bound to one suboption rather than to a model; its base is given Nothing as
  ''' the model when built from a suboption.
  ''' </summary>
  Private Class MyModelDataTester
    Inherits ModelDataTester

#Region " Member Fields "

    Private _suboption As ModelTechnologySuboption = Nothing

#End Region

#Region " Override Methods "

    ''' <summary>
    ''' Ignores the entry and the manager and always tests the stored suboption, so each wizard
    ''' entry gets the same full suboption log.
    ''' </summary>
    Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, _
                                        ByVal mgr As WizardTreeManager) As Log
      Return Test(Me._suboption)
    End Function

#End Region

#Region " New Methods "

    ' This test must not run in the suboption form because no fixes can actually be made;
    ' choice of option and suboption is made back in the model tech tree form.
    Public Shared Overloads Function Test(ByVal m As Model) As Log
      Throw New ApplicationError( _
          "Shared Test(Model) was called on a technology suboption form.  This form is not able to execute this method and it must therefore not be called." _
          )
    End Function

    ''' <summary>
    ''' Runs the suboption checks in a fixed order, each appending its findings to one shared Log,
    ''' so the returned log lists usability, constraint, implementability, relationship and effect
    ''' problems in that order.
    ''' </summary>
    Public Shared Overloads Function Test(ByVal suboption As ModelTechnologySuboption) As Log
      Dim testLog As New Log()

      suboption.CheckUsabilityProbabilities(testLog)

      suboption.CheckAllConstraintEffects(testLog)

      ' There are no equation modifications at the suboption level to check.

      suboption.CheckImplementabilityProbabilities(testLog)

      suboption.CheckProbabilityRelationships(testLog)

      suboption.CheckHasEffects(testLog)

      Return testLog
    End Function

    ''' <summary>
    ''' Equation modifications, like resources below, produce an empty log here.
    ''' </summary>
    Public Overloads Function Test(ByVal eqMod As EquationModification) As Log
      Return New Log()
    End Function

    Public Overloads Function Test(ByVal con As Constraint) As Log
      ' Checks only the effects of this one constraint, with Nothing as the second argument; the
      ' log comes from the suboption itself.
      Return Me._suboption.CheckConstraintEffects(con, Nothing)
    End Function

    Public Overloads Function Test(ByVal res As Resource) As Log
      Return New Log()
    End Function

#End Region

#Region " Constructors "

    Public Sub New(ByVal m As Model)
      MyBase.New(m)
    End Sub

    Public Sub New(ByVal suboption As ModelTechnologySuboption)
      ' Passing Nothing leaves the base tester without a model, so the shared Test(Model) overload
      ' is not used on this path.
      MyBase.New(Nothing)
      Me._suboption = suboption
    End Sub

#End Region

  End Class

#End Region

#Region " Shared Methods "

  ''' <summary>
  ''' The six PropertyInfo fields are looked up once when the type is initialized. Each names an
  ''' indexed property of the suboption keyed by a component or a function. They pair up as an
  ''' Effects* Boolean, saying whether the entity is affected, and a Static* multiplier, as
  ''' EffectComparer expects. If a name or its index type does not match, GetProperty returns
  ''' Nothing.
  ''' </summary>
  Private Shared STAT_COMPDT_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("StaticComponentDowntimeMultiplier", New Type() {GetType(ModelComponent)})
  Private Shared EFF_COMPDT_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("EffectsComponentDowntime", New Type() {GetType(ModelComponent)})
  Private Shared STAT_COMPFR_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("StaticComponentFailureRateMultiplier", New Type() {GetType(ModelComponent)})
  Private Shared EFF_COMPFR_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("EffectsComponentFailureRate", New Type() {GetType(ModelComponent)})
  Private Shared STAT_SFMOP_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("StaticFunctionMOPMultiplier", New Type() {GetType([Function])})
  Private Shared EFF_SFMOP_PROP As System.Reflection.PropertyInfo = _
              GetType(ModelTechnologySuboption).GetProperty("EffectsFunctionMOP", New Type() {GetType([Function])})

  ''' <summary>
  ''' Looked up by name from the type's component model; the collection indexer gives Nothing if no
  ''' property has that name.
  ''' </summary>
  Private Shared FUNC_PROP As System.ComponentModel.PropertyDescriptor = _
              System.ComponentModel.TypeDescriptor.GetProperties(GetType(EquationModification))("Function")
  Private Shared CUTSET_PROP As System.ComponentModel.PropertyDescriptor = _
              System.ComponentModel.TypeDescriptor.GetProperties(GetType(EquationModification))("Cutset")
  Private Shared EQ_TERM_PROP As System.ComponentModel.PropertyDescriptor = _
              System.ComponentModel.TypeDescriptor.GetProperties(GetType(EquationModification))("EquationTerm")

#End Region

  ' These properties determine the look of the Gantt
  Private Shared DASH_PEN As New Pen(Color.Black)

#Region " Property Descriptions "

  ''' <summary>
  ''' Column name to tooltip text for the constraint grid; the keys must match the grid column names
  ''' to be found.
  ''' </summary>
  Private Shared CON_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
              New Common.Collections.Dictionary(Of String, String)(3) From { _
                {"StringID", "The list of constraints from which to choose those that are affected in some way by the technology suboption."}, _
                {"Units", "The units that describe the value of this constraint."} _
              }

  Private Shared RES_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
              New Common.Collections.Dictionary(Of String, String)(1) From { _
                {"StringID", "The list of resources from which to choose those that are affected in some way by the technology suboption."} _
              }

  ''' <summary>
  ''' Component grid descriptions. The Res* entries describe derived columns, the baseline value
  ''' times the multiplier; for example, a failure rate of 0.2 with a multiplier of 1.5 gives 0.3.
  ''' </summary>
  Private Shared COMP_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
              New Common.Collections.Dictionary(Of String, String)(7) From { _
                {"StringID", "The list of components from which to choose those that are affected in some way by the technology suboption."}, _
                {"FailureRateRateOnly", "The original, baseline value of the component failure rate."}, _
                {"FailRateMult", "The value that will multiply the current failure rate of the associated component if this suboption is chosen regardless of the time."}, _
                {"ResFailRate", "The result of applying the specified multiplier to the baseline value of the component failure rate."}, _
                {"DowntimeInPrimaryUnits", "The original, baseline value of the component downtime."}, _
                {"DowntimeMult", "The value that will multiply the current downtime of the associated component if this suboption is chosen regardless of the time."}, _
                {"ResDowntime", "The result of applying the specified multiplier to the baseline value of the component downtime."} _
              }

  Private Shared MODFUNC_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
              New Common.Collections.Dictionary(Of String, String)(3) From { _
                {"StringID", "The list of model functions from which to choose those that are affected in some way by the technology suboption."}, _
                {"BaselineMOP", "The original, baseline MOP value of the function."}, _
                {"MOPMult", "The value that will multiply the current MOP of the associated model function if this suboption is chosen regardless of the time."}, _
                {"ResMOP", "The result of applying the specified multiplier to the baseline value of the function MOP."} _
              }

  ''' <summary>
  ''' Descriptions for the equation modification grid, keyed by column name.
  ''' </summary>
  Private Shared EQ_MOD_PROP_DESCRIPTIONS As Common.Collections.IReadOnlyDictionary(Of String, String) = _
              New Common.Collections.Dictionary(Of String, String)(7) From { _
                {"StringID", "The name of this modification."}, _
                {"Function", "The Model function whose equation will be altered by this modification."}, _
                {"Operation", "Whether to add or remove the chosen component to/from the chosen function."}, _
                {"Cutset", "The cutset that will be altered, added, or removed by this equation modification."}, _
                {"EquationTermNoBind", "The equation term of which some quantity will be added or removed from the specified cutset if altering the cutset."}, _
                {"Quantity", "The number of the specified equation term to add or remove from the specified cutset if altering the cutset."}, _
                {"Notes", "Any user supplied notes associated with this modification."} _
              }

#End Region

  ''' <summary>
  ''' The shared constructor runs before the type's shared members are first used, so DASH_PEN is
  ''' dashed by then.
  ''' </summary>
  Shared Sub New()
    DASH_PEN.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash
  End Sub


#Region " Form Events "

  ''' <summary>
  ''' Handles both next-option buttons and Ctrl+Alt+N. Moves to the next option in the shared or the
  ''' local list, depending on _shared, and only if that option exists and has at least one
  ''' suboption; otherwise nothing changes.
  ''' </summary>
  Private Sub btnNextOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextOpt.Click, btnNextOpt2.Click
    Dim subopts As Common.Collections.IReadOnlyList(Of TechnologySuboption) = myOption.Suboptions
    ' The position is found by reference, not by name, so it is the index of this exact suboption
    ' object.
    Dim currentSuboptIndex As Integer = subopts.IndexOf(mySuboption, ReferenceEqualityComparer(Of TechnologySuboption).INSTANCE)

    Dim options As Common.Collections.IReadOnlyList(Of ModelTechnologyOption) = Nothing
    If Me._shared Then
      ' The shared options are wrapped in a view typed as ModelTechnologyOption, so both branches
      ' can be searched the same way.
      options = New Common.Collections.ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
    Else
      options = myModel.LocalTechnologyOptions
    End If
    Dim currentOptIndex As Integer = options.IndexOf(Me.myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).INSTANCE)

    'The only way to get here is to hit both 
    'btnNextSubOpt list_bound to the end of its list;
    'or ctrl-N and not finding a match in the next, new option
    '=> meaning currentOptIndex < allOptions.Count - 1
    If currentOptIndex < options.Count - 1 AndAlso options(currentOptIndex + 1).Suboptions.Count > 0 Then
      Me.myOption = options(currentOptIndex + 1)
      subopts = Me.myOption.Suboptions
      Dim newIndex As Integer = 0
      ' Looks for a suboption with the same StringID, ignoring case, in the next option. If none
      ' matches, the loop ends with newIndex equal to Count.
      For newIndex = 0 To subopts.Count - 1
        If subopts(newIndex).StringID.Equals(mySuboption.StringID, StringComparison.CurrentCultureIgnoreCase) Then
          Exit For
        End If
      Next
      ' With no name match, the old index is clamped into the new list. For example, old index 3
      ' and two suboptions gives Min(1, 3) = 1; Max then keeps the result from going below 0.
      If newIndex = subopts.Count Then
        currentSuboptIndex = Math.Min(Me.myOption.Suboptions.Count - 1, currentSuboptIndex)
        currentSuboptIndex = Math.Max(currentSuboptIndex, 0)
      Else
        currentSuboptIndex = newIndex
      End If

      ' The index is taken from Suboptions but applied to ModelSuboptions, so the two lists are
      ' relied on to share one order.
      SetSuboption(Me.myOption.ModelSuboptions.Item(currentSuboptIndex))

    End If


  End Sub

  Private Sub cmsItemConCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemConCopyWithHead.Click
    ' The two constraint copy items differ only in whether column headers go to the clipboard;
    ' both copy from whichever constraint grid is current and then clear _strikeCell.
    C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.GetCurrentConGrid(), ClipboardCopyModeEnum.DataAndColumnHeaders)
    Me._strikeCell = Nothing
  End Sub

  Private Sub cmsItemConCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemConCopyWithoutHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.GetCurrentConGrid(), ClipboardCopyModeEnum.None)
    Me._strikeCell = Nothing
  End Sub

  Private Sub cmsItemEqModCopyWithHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemEqModCopyWithHead.Click
    ' Same pair of copy modes for the equation modification grid, which is a fixed grid, and
    ' _strikeCell is left untouched.
    C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridFuncEqMods, ClipboardCopyModeEnum.DataAndColumnHeaders)
  End Sub

  Private Sub cmsItemEqModCopyWithoutHead_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsItemEqModCopyWithoutHead.Click
    C1Common.FlexGrid.UtilFuncs.CopyGridData(Me.gridFuncEqMods, ClipboardCopyModeEnum.None)
  End Sub

  ''' <summary>
  ''' Swaps the form to another suboption. The order matters: the grid is unbound and the listeners
  ''' are removed while mySuboption still holds the old object, and they are added back only after
  ''' the new one is assigned, so no handler stays attached to the old suboption. The Handles
  ''' clauses on mySuboption and myOption move to the new objects simply because those fields are
  ''' reassigned.
  ''' </summary>
  Private Sub SetSuboption(ByVal subOpt As ModelTechnologySuboption)
    Me.UnbindEqModsGrid()

    RemoveSuboptionListeners(Me.mySuboption)
    RemoveAllEqModListeners()
    ' Kept so the change event below can report both the old and the new value.
    Dim oldSubOpt As ModelTechnologySuboption = Me.mySuboption
    Me.mySuboption = subOpt
    myOption = subOpt.ModelOption

    RebindEqModsGrid()

    AddSuboptionListeners(Me.mySuboption)
    AddAllEqModListeners()


    ' Bind controls to their data sources
    Me.ModelTechnologySuboptionBindingSource.DataSource = Me.mySuboption
    ' The binding sources are pointed at the new objects before the check states and cell styles
    ' are recomputed from them.
    Me.ModelTechnologyOptionBindingSource.DataSource = Me.myOption

    ' Set check states for Me new suboption
    Me.UpdateFunctionChecks()
    Me.UpdateConstraintChecks()
    Me.UpdateComponentChecks()
    Me.UpdateResourceChecks()

    Me.gridProbs.Invalidate()
    ' The selection-change handlers are called directly so the dependent views follow the new
    ' suboption without a real selection change.
    Me.gridCons_SelChange(gridCons, EventArgs.Empty)
    Me.gridRess_SelChange(gridRess, EventArgs.Empty)

    Me.gridComps.Invalidate()
    Me.gridFuncs.Invalidate()

    Me.SetAllEqModCellStyles()
    Me.UpdateAllCompEffectCellStyles()
    Me.UpdateAllModFuncEffectCellStyles()

    ' The button and tooltip managers run after the swap, since the available previous and next
    ' targets depend on the new position.
    Me.ManageDelEqModButton()

    UpdateAllErrorIndicators(Nothing)

    Me.ManagePrevSuboptButton()
    Me.ManageNextSuboptButton()

    Me.ManagePrevSuboptBtnTooltip()
    Me.ManageNextSuboptBtnTooltip()

    Me.ManagePrevOptButton()
    Me.ManageNextOptButton()

    Me.ManagePrevOptBtnTooltip()
    Me.ManageNextOptBtnTooltip()

    ' Resets Constraint DataGrids
    Me.ResetConSalvEffectCellStyles()
    Me.ResetConSustEffectCellStyles()
    ' Raised only after the form has been fully rebound, so listeners see a consistent form.
    RaiseEvent SelectionSuboptionChanged(Me, New ModifiedValueEventArgs(Of ModelTechnologySuboption)(oldSubOpt, mySuboption))

    Me.ManageStatusLabelForSelection()
    Me.ManageIsSelectedCheckBox()
  End Sub

  ''' <summary>
  ''' Three cases: suboption unselected, suboption selected but its option unselected, and both
  ''' selected. Only the last hides the pink status strip and shows the progress bar; the first case
  ''' wins even if the option is also unselected.
  ''' </summary>
  Private Sub ManageStatusLabelForSelection()
    If Not Me.mySuboption.IsSelected() Then
      'No matter whether the option is selected or not, 
      'we do not care as long as the suboption is unselected
      Me.ssMain.Visible = True
      Me.ssMain.BackColor = Color.LightPink
      sslStatus.Text = "The Suboption is Unselected"
      sslStatus.BackColor = Color.LightPink
      Me.sspbProgress.Visible = False
    ElseIf Not Me.myOption.IsSelected Then
      'In this case, the suboption is selected
      'but the option that contains it, is not
      Me.ssMain.Visible = True
      Me.ssMain.BackColor = Color.LightPink
      sslStatus.Text = "The Suboption is Unselected via the Option"
      sslStatus.BackColor = Color.LightPink
      Me.sspbProgress.Visible = False
    Else
      'In this case both the option and the suboption
      'are selected
      Me.ssMain.Visible = False
      Me.ssMain.BackColor = SystemColors.Control
      sslStatus.BackColor = SystemColors.Control
      Me.sspbProgress.Visible = True
    End If
  End Sub

  ''' <summary>
  ''' Ctrl+Alt+N or P steps between options, and plain Ctrl+N or P steps between suboptions. The
  ''' handlers are called directly with the key arguments as e and Nothing as sender.
  ''' </summary>
  Private Sub me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If e.Control Then
      If e.Alt Then
        If e.KeyCode = Keys.N Then
          Me.btnNextOpt_Click(Nothing, e)
        ElseIf e.KeyCode = Keys.P Then
          Me.btnPrevOpt_Click(Nothing, e)
        End If
      Else
        If e.KeyCode = Keys.N Then
          Me.btnNextSubopt_Click(Nothing, e)
        ElseIf e.KeyCode = Keys.P Then
          Me.btnPrevSubopt_Click(Nothing, e)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Double-clicking a constraint's name toggles whether the suboption affects it. Clicks on fixed
  ''' header rows, past the last row, or in any other column are ignored.
  ''' </summary>
  Private Sub gridCons_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridCons.MouseDoubleClick
    Dim hti As HitTestInfo = Me.gridCons.HitTest(e.X, e.Y)
    Dim row As Integer = hti.Row
    Dim col As Integer = hti.Column

    If row < Me.gridCons.Rows.Fixed OrElse row >= Me.gridCons.Rows.Count Then Return
    If col <> Me.gridCons.Cols("StringID").Index Then Return

    ' Gets the Constraint object bound to the clicked row, so the toggle acts on the model rather
    ' than on the cell text.
    Dim con As Constraint = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of Constraint)(Me.gridCons, row)

    Dim current As Boolean = Me.mySuboption.EffectsConstraint(con)

    ' Writes back the negated value through the suboption's indexed property, so one double-click
    ' flips the state and a second flips it back.
    Me.mySuboption.EffectsConstraint(con) = Not current
  End Sub

  Private Sub gridRess_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridRess.MouseDoubleClick
  End Sub

  Private Sub gridComps_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridComps.MouseDoubleClick
  End Sub

  Private Sub gridFuncs_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridFuncs.MouseDoubleClick
  End Sub

  ''' <summary>
  ''' Fills right first, then limits the selection to the current row from the current column to the
  ''' last column, fills that down with the offset variant, and restores the user's original
  ''' selection.
  ''' </summary>
  Private Sub cmsItemConFillRightThenDownOffset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillRightThenDownOffset.Click
    cmsItemConFillRight_Click(Me.cmsItemResFillRight, e)

    Dim result As C1FlexGrid = Me.GetCurrentConGrid()
    Dim startRow As Integer = result.Row
    Dim startCol As Integer = result.Col
    Dim oldSelection As CellRange = result.Selection

    result.Select(result.GetCellRange(startRow, startCol, startRow, result.Cols.Count - 1), False)

    cmsItemConFillDownOffset_Click(Me.cmsItemResCopyDownOffset, e)

    result.Select(oldSelection, False)
  End Sub

  ''' <summary>
  ''' Same as the offset variant above, but the second step fills straight down.
  ''' </summary>
  Private Sub cmsItemConFillRightThenDownStraight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillRightThenDownStraight.Click
    cmsItemConFillRight_Click(Me.cmsItemResFillRight, e)

    Dim result As C1FlexGrid = Me.GetCurrentConGrid()
    Dim startRow As Integer = result.Row
    Dim startCol As Integer = result.Col
    Dim oldSelection As CellRange = result.Selection

    result.Select(result.GetCellRange(startRow, startCol, startRow, result.Cols.Count - 1), False)

    cmsItemConFillDownStraight_Click(Me.cmsItemResCopyDownStraight, e)

    result.Select(oldSelection, False)
  End Sub


#End Region

#Region " Suboption Selection "

  ''' <summary>
  ''' Keeps the status strip and the checkbox in step when the suboption's selection changes from
  ''' anywhere, including undo.
  ''' </summary>
  Private Sub mySuboption_ChangedIsSelected(ByVal sender As TechnologySuboption, _
                                            ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) _
                                            Handles mySuboption.ChangedIsSelected
    Me.ManageStatusLabelForSelection()
    Me.ManageIsSelectedCheckBox()
  End Sub


  ''' <summary>
  ''' The option's selection only affects the status label; the checkbox reflects the suboption
  ''' alone.
  ''' </summary>
  Private Sub myOption_ChangedIsSelected(ByVal sender As TechnologyOption, _
                                         ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) _
                                         Handles myOption.ChangedIsSelected
    Me.ManageStatusLabelForSelection()
  End Sub

  Private Sub ckbSelected_CheckedChanged(ByVal sender As Object, _
                                         ByVal e As System.EventArgs) _
                                         Handles ckbSelected.CheckedChanged
    ' User edits go straight to the model; the model's events then refresh the label.
    Me.mySuboption.IsSelected = Me.ckbSelected.Checked
  End Sub

  ''' <summary>
  ''' The handler is detached while the checkbox is set from the model, so the assignment does not
  ''' write the same value back into IsSelected and start a loop.
  ''' </summary>
  Private Sub ManageIsSelectedCheckBox()
    RemoveHandler Me.ckbSelected.CheckedChanged, AddressOf Me.ckbSelected_CheckedChanged
    Me.ckbSelected.Checked = Me.mySuboption.IsSelected
    AddHandler Me.ckbSelected.CheckedChanged, AddressOf Me.ckbSelected_CheckedChanged
  End Sub

  ''' <summary>
  ''' When the model refuses a selection change, the checkbox is reset to the value that was kept.
  ''' </summary>
  Private Sub mySuboption_ChangeIsSelectedCanceled(ByVal sender As TechnologySuboption, _
                                                   ByVal args As Common.Events.ModifyValueCanceledEventArgs(Of Boolean)) _
                                                   Handles mySuboption.ChangeIsSelectedCanceled
    Me.ManageIsSelectedCheckBox()
  End Sub

#End Region

#Region " Comparers "

  ''' <summary>
  ''' Orders entities by a suboption effect read through reflection. _effProp must return a Boolean
  ''' for the entity and _valProp a value of EffectT; both take the entity as their index argument.
  ''' </summary>
  Private Class EffectComparer(Of EntityT, EffectT As IComparable(Of EffectT))
    Implements Common.Collections.IDirectionAwareComparer(Of EntityT)

    Protected _subOpt As ModelTechnologySuboption
    Protected _sortDir As SortFlags
    Protected _effProp As System.Reflection.PropertyInfo
    Protected _valProp As System.Reflection.PropertyInfo

    Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection _
        Implements Common.Collections.IDirectionAwareComparer(Of EntityT).Direction
      Get
        ' Any flag other than Descending counts as ascending.
        If Me._sortDir <> SortFlags.Descending Then
          Return System.ComponentModel.ListSortDirection.Ascending
        End If
        Return System.ComponentModel.ListSortDirection.Descending
      End Get
    End Property

    Public Function Compare(ByVal x As EntityT, ByVal y As EntityT) As Integer _
        Implements Common.Collections.IDirectionAwareComparer(Of EntityT).Compare
      Dim result As Integer
      Dim xArgs As Object() = New Object() {x}
      Dim yArgs As Object() = New Object() {y}
      Dim xEffected As Boolean = CBool(Me._effProp.GetValue(Me._subOpt, xArgs))
      Dim yEffected As Boolean = CBool(Me._effProp.GetValue(Me._subOpt, yArgs))
      ' Entities the suboption does not affect always sort after affected ones, in both
      ' directions, because this result is not flipped by the sort direction; two unaffected
      ' entities count as equal.
      If Not xEffected AndAlso Not yEffected Then
        result = 0
      ElseIf Not xEffected Then
        result = 1
      ElseIf Not yEffected Then
        result = -1
      Else
        Dim xValue As EffectT = CType(Me._valProp.GetValue(Me._subOpt, xArgs), EffectT)
        Dim yValue As EffectT = CType(Me._valProp.GetValue(Me._subOpt, yArgs), EffectT)
        ' Only affected pairs are ordered by value, and the sign flips for descending. For
        ' example, multipliers 2 and 3 give -1 ascending and 1 descending.
        result = If(Me._sortDir = SortFlags.Descending, -1, 1) * xValue.CompareTo(yValue)
      End If
      Return result
    End Function

    ''' <summary>
    ''' The suboption is held by reference, so comparisons read its current values at sort time, not
    ''' when the comparer is made.
    ''' </summary>
    Public Sub New(ByVal subOpt As ModelTechnologySuboption, ByVal sortDir As SortFlags, _
                   ByVal effProp As System.Reflection.PropertyInfo, ByVal valProp As System.Reflection.PropertyInfo)
      Me._subOpt = subOpt
      Me._sortDir = sortDir
      Me._effProp = effProp
      Me._valProp = valProp
    End Sub

  End Class

  ''' <summary>
  ''' Holds the suboption and sort direction for the component failure-rate column and reports the
  ''' direction like EffectComparer; Compare returns 0 for any pair.
  ''' </summary>
  Private Class ResultFRComparer
    Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent)

    Protected _subOpt As ModelTechnologySuboption
    Protected _sortDir As SortFlags

    Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent).Direction
      Get
        If Me._sortDir <> SortFlags.Descending Then
          Return System.ComponentModel.ListSortDirection.Ascending
        End If
        Return System.ComponentModel.ListSortDirection.Descending
      End Get
    End Property

    Public Function Compare(ByVal x As ModelComponent, ByVal y As ModelComponent) As Integer _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent).Compare
      Return 0
    End Function

    Public Sub New(ByVal subOpt As ModelTechnologySuboption, ByVal sortDir As SortFlags)
      Me._subOpt = subOpt
      Me._sortDir = sortDir
    End Sub

  End Class

  ''' <summary>
  ''' Same shape as ResultFRComparer, for the component downtime column; Compare returns 0 for any
  ''' pair.
  ''' </summary>
  Private Class ResultDTComparer
    Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent)

    Protected _subOpt As ModelTechnologySuboption
    Protected _sortDir As SortFlags

    Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent).Direction
      Get
        If Me._sortDir <> SortFlags.Descending Then
          Return System.ComponentModel.ListSortDirection.Ascending
        End If
        Return System.ComponentModel.ListSortDirection.Descending
      End Get
    End Property

    Public Function Compare(ByVal x As ModelComponent, ByVal y As ModelComponent) As Integer _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent).Compare
      Return 0
    End Function

    Public Sub New(ByVal subOpt As ModelTechnologySuboption, ByVal sortDir As SortFlags)
      Me._subOpt = subOpt
      Me._sortDir = sortDir
    End Sub

  End Class

  ''' <summary>
  ''' Same shape again, for the model function MOP column, typed on ModelFunction.
  ''' </summary>
  Private Class ResultMOPComparer
    Implements Common.Collections.IDirectionAwareComparer(Of ModelFunction)

    Protected _subOpt As ModelTechnologySuboption
    Protected _sortDir As SortFlags

    Public ReadOnly Property Direction() As System.ComponentModel.ListSortDirection _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelFunction).Direction
      Get
        If Me._sortDir <> SortFlags.Descending Then
          Return System.ComponentModel.ListSortDirection.Ascending
        End If
        Return System.ComponentModel.ListSortDirection.Descending
      End Get
    End Property

    Public Function Compare(ByVal x As ModelFunction, ByVal y As ModelFunction) As Integer _
        Implements Common.Collections.IDirectionAwareComparer(Of ModelFunction).Compare
      Return 0
    End Function

    Public Sub New(ByVal subOpt As ModelTechnologySuboption, ByVal sortDir As SortFlags)
      Me._subOpt = subOpt
      Me._sortDir = sortDir
    End Sub

  End Class

#End Region

#Region " Gantt Types "

  ''' <summary>
  ''' Pairs a Gantt bar's data with the part of the bar it refers to.
  ''' </summary>
  Private Class BarInfo
    Public Data As C1Common.Chart.ExtendedGanttChart.BarData
    Public Location As BarLocation
  End Class

  ''' <summary>
  ''' Byte-backed: the four edges take values 0 to 3, and Other, value 4, covers any other part of
  ''' the bar.
  ''' </summary>
  Private Enum BarLocation As Byte
    LeftEdge = 0
    RightEdge = 1
    TopEdge = 2
    BottomEdge = 3
    Other = 4
  End Enum

  ''' <summary>
  ''' Delegate that takes two dates and returns a Boolean.
  ''' </summary>
  Private Delegate Function CompareFunc(ByVal d1 As DateTime, ByVal d2 As DateTime) As Boolean

#End Region

End Class
