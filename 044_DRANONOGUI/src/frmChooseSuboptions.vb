' Presents the technology options and suboptions, and the compound options, of a SystemOfSystems
' and its models as two check-box trees, and collects what the user checks into two keyed binding
' lists that are also the data sources of the two chosen-item grids. The constructor seeds those
' lists from a set of initially checked GUIDs, and the loaders and scans filter everything against
' an exclusion set. OnLoad then builds the trees, whose check cells mirror list membership, and
' binds the chosen grids. A user edit on a suboption, or the cascade from its option, goes through
' OnSuboptChecked or OnSuboptUnchecked, which update the list and a shared must-be-absent GUID set
' and then recompute the parent option's tri-state check from its children. In single selection
' mode the StartEdit handlers clear all existing checks before a new check is allowed, and
' toggling the show-unselected box rebuilds both trees from the lists, so choices survive the
' rebuild.
Imports C1.Win.C1FlexGrid
Imports Common.Entities
Imports Common.Exceptions
Imports Common.GUI.Util
Imports Common.Identified
Imports Common.Logging.GUI

''' <summary>
''' This form allows a user to select suboptions associated with multiple models of a system (SOS).  It's designed for use
'''   wherever it is desirable to support multiple different suboption associations within the same top-level structure.
''' </summary>
Public Class frmChooseSuboptions : Inherits TMOForm

  ''' <summary>
  ''' Message shown by the StartEdit handlers when a check is refused in single selection mode; it
  ''' is built once in the shared constructor and shared by every instance of the form.
  ''' </summary>
  Protected Shared ReadOnly MMSelChangeCanceled As LogMessageManager

  Shared Sub New()
    MMSelChangeCanceled = New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Selection Canceled")
    MMSelChangeCanceled.Log = New Common.Logging.Log(Common.Logging.LogCategories.Error, "Options with multiple suboptions cannot be checked when the selection type is single.")
  End Sub

  ''' <summary>
  ''' Root structure whose own options and whose models supply every row of both trees and every
  ''' item scanned by the seeding and usability checks.
  ''' </summary>
  Private ReadOnly _sos As SystemOfSystems
  ''' <summary>
  ''' Replaced by the constructor's selMode argument, which rejects None; only the value One changes
  ''' how the StartEdit handlers behave.
  ''' </summary>
  Private ReadOnly _selectionType As SelectionMode = SelectionMode.MultiExtended
  ''' <summary>
  ''' Chosen suboptions keyed by GUID. The same object is the DataSource of gridChosenSubopts and is
  ''' what SelectedSuboptions returns, so adding or removing an item here is what changes both the
  ''' chosen grid and the caller's result; the tree's check cells are rebuilt from this list on
  ''' every reload.
  ''' </summary>
  Private ReadOnly _chosenSuboptsDataSource As New Common.Databinding.UIDObservableKeyedBindingList(Of TechnologySuboption)(8, Common.Collections.SortType.Default)
  ''' <summary>
  ''' Chosen compound options, playing the same three roles for gridChosenCompounds,
  ''' SelectedCompoundOptions and the compound tree's check cells.
  ''' </summary>
  Private ReadOnly _chosenCompOptDataSource As New Common.Databinding.UIDObservableKeyedBindingList(Of CompoundOption)(8, Common.Collections.SortType.Default)
  ''' <summary>
  ''' Created in OnLoad rather than by the designer; being WithEvents fields, assigning them there
  ''' is what connects the Handles clauses of the expand and collapse click handlers.
  ''' </summary>
  Protected Friend WithEvents tsbExpandAll As ToolStripButton
  Protected Friend WithEvents tsbCollapseAll As ToolStripButton
  ''' <summary>
  ''' GUIDs of structures, options, suboptions and compound options to hide and refuse. After the
  ''' main constructor runs it is never Nothing, because a missing argument is replaced by an empty
  ''' list.
  ''' </summary>
  Private ReadOnly _exclusions As Common.Collections.IReadOnlyCollection(Of Guid)
  ''' <summary>
  ''' Optional entity; when it is the same object as one of the models of _sos, that model is listed
  ''' first in both trees.
  ''' </summary>
  Private ReadOnly _topStruct As Common.Entities.IEntity = Nothing
  Private _includeCompOpts As Boolean = False
  Private _includePresenceCol As Boolean = False
  ''' <summary>
  ''' GUIDs the user has flagged as must not be present. Unchecking a suboption or compound option
  ''' adds its GUID, checking removes it, and the Present column of either chosen grid reads and
  ''' writes it directly; an unchecked item leaves the chosen list but its GUID stays here.
  ''' </summary>
  Private _mustBeAbsent As New Common.Collections.HashSet(Of Guid)(24)

  ''' <summary>
  ''' The setter rebuilds the columns of both chosen grids at once; turning the column on inserts
  ''' Present at index 0, shifting every other column one place to the right.
  ''' </summary>
  Public Property IncludePresenceColumn() As Boolean
    Get
      Return _includePresenceCol
    End Get
    Set(value As Boolean)
      _includePresenceCol = value
      RebuildChosenColumns()
    End Set
  End Property

  ''' <summary>
  ''' Returns the backing list itself, so the contents keep changing while the form is open and
  ''' reflect the final choices once it closes.
  ''' </summary>
  Public ReadOnly Property SelectedSuboptions() As Common.Collections.IReadOnlyKeyedCollection(Of Guid, TechnologySuboption)
    Get
      Return _chosenSuboptsDataSource
    End Get
  End Property

  Public ReadOnly Property SelectedCompoundOptions() As Common.Collections.IReadOnlyKeyedCollection(Of Guid, CompoundOption)
    Get
      Return _chosenCompOptDataSource
    End Get
  End Property

  ''' <summary>
  ''' The setter collapses or expands both compound option panels; until it runs, those panels keep
  ''' whatever collapsed state the designer gave them, since ResetPanels has no other caller.
  ''' </summary>
  Public Property IncludeCompoundOptions() As Boolean
    Get
      Return _includeCompOpts
    End Get
    Set(value As Boolean)
      ' The value is stored here and applied to the panels by ResetPanels.
      _includeCompOpts = value
      ResetPanels()
    End Set
  End Property

  ''' <summary>
  ''' The getter exposes the live set; the setter replaces its whole contents, and assigning Nothing
  ''' just empties it.
  ''' </summary>
  Public Property MustBeAbsentList() As IEnumerable(Of Guid)
    Get
      Return _mustBeAbsent
    End Get
    Set(value As IEnumerable(Of Guid))
      _mustBeAbsent.Clear()
      If value IsNot Nothing Then
        For Each id As Guid In value
          _mustBeAbsent.Add(id)
        Next
      End If
    End Set
  End Property

  ''' <summary>
  ''' Order matters here: the trees are built first so their check cells can read the chosen lists
  ''' already seeded by the constructor, then the columns are laid out, and only then are the lists
  ''' bound as data sources.
  ''' </summary>
  Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
    MyBase.OnLoad(e)
    Me.LoadSuboptionTree()
    Me.LoadCompoundOptionTree()
    AddHandler Me.gridChosenSubopts.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
    AddHandler Me.gridChosenCompounds.GridChanged, AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices
    Me.RebuildChosenColumns()
    Me.gridChosenSubopts.DataSource = Me._chosenSuboptsDataSource
    Me.gridChosenCompounds.DataSource = Me._chosenCompOptDataSource
    ' Add the tree expand and collapse buttons to the tool strip.
    tsbExpandAll = New ToolStripButton() With {.Image = My.Resources.TreeExpandAll, .ImageTransparentColor = Color.Magenta}
    tsbCollapseAll = New ToolStripButton() With {.Image = My.Resources.TreeCollapseAll, .ImageTransparentColor = Color.Magenta}
    ' Places the new items ahead of the last two existing tool strip items; with five items, for
    ' example, the separator and buttons go to indexes 3, 4 and 5, and the old items 3 and 4 move
    ' to 6 and 7.
    Dim insertIndex As Integer = Me.tsMain.Items.Count - 2
    Me.tsMain.Items.Insert(insertIndex, New ToolStripSeparator())
    Me.tsMain.Items.Insert(insertIndex + 1, tsbExpandAll)
    Me.tsMain.Items.Insert(insertIndex + 2, tsbCollapseAll)
    Me.toolTip.SetToolTip(tsbExpandAll, "Expand All Nodes")
    Me.toolTip.SetToolTip(tsbCollapseAll, "Collapse All Nodes")
  End Sub

#Region "Help Topic Overrides"

  Protected Overrides ReadOnly Property HelpTopic() As String
    Get
      Return "DependencySuboptionSelectionInput.html"
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Called from the IncludePresenceColumn setter and from OnLoad, so both chosen grids always
  ''' agree on whether the Present column exists.
  ''' </summary>
  Private Sub RebuildChosenColumns()
    RebuildChosenSuboptsColumns()
    RebuildChosenCompoundOptsColumns()
  End Sub

  ''' <summary>
  ''' Three columns, or four with Present first. Present and Owner get their values from the unbound
  ''' value handlers below, and every column except Present is read-only. Because the index i starts
  ''' at 0, the first column's width set just before is replaced by the width given inside the first
  ''' With block.
  ''' </summary>
  Private Sub RebuildChosenSuboptsColumns()
    Dim addlCols As Integer = If(_includePresenceCol, 1, 0)
    Me.gridChosenSubopts.Cols.Count = 3 + addlCols
    Me.gridChosenSubopts.Cols.Fixed = 0
    Me.gridChosenSubopts.Cols(0).Width = 20
    Dim i As Integer = 0
    If Me._includePresenceCol Then
      With Me.gridChosenSubopts.Cols(i)
        .Name = "Present"
        .Caption = "Must Not Be Present"
        .Width = 120
        .DataType = GetType(Boolean)
      End With
      i += 1
    End If
    With Me.gridChosenSubopts.Cols(i)
      .Name = "StringID"
      .Caption = "Chosen Suboption"
      .Width = 175
      .AllowEditing = False
      .DataType = GetType(TechnologySuboption)
    End With
    i += 1
    With Me.gridChosenSubopts.Cols(i)
      .Name = "Option"
      .Caption = "Option"
      .Width = 175
      .AllowEditing = False
      .DataType = GetType(TechnologyOption)
    End With
    i += 1
    With Me.gridChosenSubopts.Cols(i)
      .Name = "Owner"
      .Caption = "Owner"
      .Width = 175
      .AllowEditing = False
      .DataType = GetType(Common.Entities.Entity)
    End With
  End Sub

  ''' <summary>
  ''' Two columns, or three with Present first; same layout rules as the suboption grid but with no
  ''' Option column.
  ''' </summary>
  Private Sub RebuildChosenCompoundOptsColumns()
    Dim addlCols As Integer = If(_includePresenceCol, 1, 0)
    Me.gridChosenCompounds.Cols.Count = 2 + addlCols
    Me.gridChosenCompounds.Cols.Fixed = 0
    Me.gridChosenCompounds.Cols(0).Width = 20
    Dim i As Integer = 0
    If Me._includePresenceCol Then
      With Me.gridChosenCompounds.Cols(i)
        .Name = "Present"
        .Caption = "Must Not Be Present"
        .Width = 120
        .DataType = GetType(Boolean)
      End With
      i += 1
    End If
    With Me.gridChosenCompounds.Cols(i)
      .Name = "StringID"
      .Caption = "Chosen Compound Option"
      .Width = 175
      .AllowEditing = False
      .DataType = GetType(CompoundOption)
    End With
    i += 1
    With Me.gridChosenCompounds.Cols(i)
      .Name = "Owner"
      .Caption = "Owner"
      .Width = 175
      .AllowEditing = False
      .DataType = GetType(Common.Entities.Entity)
    End With
  End Sub

  ''' <summary>
  ''' Expands both compound option panels when compound options are included and collapses them
  ''' otherwise.
  ''' </summary>
  Private Sub ResetPanels()
    Dim availPans As C1.Win.C1SplitContainer.C1SplitterPanelCollection = Me.cscAvailable.Panels
    Dim selPans As C1.Win.C1SplitContainer.C1SplitterPanelCollection = Me.cscSelectedItems.Panels
    If Me._includeCompOpts Then
      Me.cspAvailCompOpts.Collapsed = False
      Me.cspChosenCompOpts.Collapsed = False
    Else
      Me.cspAvailCompOpts.Collapsed = True
      Me.cspChosenCompOpts.Collapsed = True
    End If
  End Sub

#Region "Grid and Tree population methods"

  ''' <summary>
  ''' Rebuilds the suboption tree from scratch: headers at level 0, options at level 1 and
  ''' suboptions at level 2. Blocks are emitted as the top model, then the SOS, then the remaining
  ''' models, and showAlt flips after each so neighbouring blocks alternate styles. It flips after
  ''' every model call even when that model added no rows. BeginUpdate and EndUpdate sit in
  ''' Try/Finally so grid redrawing resumes even if loading throws.
  ''' </summary>
  Private Sub LoadSuboptionTree()
    Call Me.gridSubopts.BeginUpdate()
    Try
      Me.gridSubopts.Rows.Count = Me.gridSubopts.Rows.Fixed
      Dim currRow As Integer = Me.gridSubopts.Rows.Fixed
      Dim showAlt As Boolean = False

      ' Loop through relevant structures.
      Dim topModel As Model = FindTopModel() ' Must be first.
      If topModel IsNot Nothing Then
        LoadModelSuboptionsInTree(topModel, currRow, showAlt)
        showAlt = Not showAlt
      End If
      ' Load system of systems options.
      If Not Me._exclusions.Contains(_sos.GUID) AndAlso _sos.TechnologyOptions.Count > 0 Then
        Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridSubopts, 0)
        r.Item(0) = Common.Util.UtilFuncs.EachWordUpper(_sos.GetTypeAndIDString())
        r.Style = Me.gridSubopts.Styles(If(showAlt, "StructureAlt", "Structure"))
        currRow += 1
        For Each opt As SOSTechnologyOption In _sos.TechnologyOptions
          currRow = LoadTechOptInTree(opt, currRow, 1, showAlt)
        Next
        showAlt = Not showAlt
      End If
      For Each model As Model In _sos.Models
        If model IsNot topModel Then
          LoadModelSuboptionsInTree(model, currRow, showAlt)
          showAlt = Not showAlt
        End If
      Next
      ' Must follow the loading above, because it walks every row to derive each option's
      ' tri-state check from the suboption checks just written.
      Me.ManageTechOptChecks()
      Me.gridSubopts.AutoSizeRows()
    Finally
      Me.gridSubopts.EndUpdate()
    End Try
  End Sub

  ''' <summary>
  ''' Same block order and alternating styles as LoadSuboptionTree, but the SOS header requires at
  ''' least one non-excluded compound option, while model headers only need a nonzero count.
  ''' </summary>
  Private Sub LoadCompoundOptionTree()
    Call Me.gridCompOpts.BeginUpdate()
    Try
      Me.gridCompOpts.Rows.Count = Me.gridCompOpts.Rows.Fixed
      Dim currRow As Integer = Me.gridCompOpts.Rows.Fixed
      Dim showAlt As Boolean = False

      ' Loop through relevant structures.
      Dim topModel As Model = FindTopModel() ' Must be first.
      If topModel IsNot Nothing Then
        LoadModelCompoundOptionsInTree(topModel, currRow, showAlt)
        showAlt = Not showAlt
      End If
      ' Load system of systems options.
      Dim hasOpts As Boolean = HasUsableCompoundOptions(_sos.CompoundOptions)
      If Not Me._exclusions.Contains(_sos.GUID) Then
        If hasOpts Then
          Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridCompOpts, 0)
          r.Item(0) = Common.Util.UtilFuncs.EachWordUpper(_sos.GetTypeAndIDString())
          r.Style = Me.gridCompOpts.Styles(If(showAlt, "StructureAlt", "Structure"))
          currRow += 1
          If _sos.CompoundOptions.Count > 0 Then
            currRow = LoadCompOptsInTree(_sos.CompoundOptions, currRow, 1, showAlt)
          End If
          showAlt = Not showAlt
        End If
      End If
      For Each model As Model In _sos.Models
        If model IsNot topModel Then
          LoadModelCompoundOptionsInTree(model, currRow, showAlt)
          showAlt = Not showAlt
        End If
      Next
      Me.gridCompOpts.AutoSizeRows()
    Finally
      Me.gridCompOpts.EndUpdate()
    End Try
  End Sub

  ''' <summary>
  ''' Returns the model that is the very same object as _topStruct. It returns Nothing when no top
  ''' structure was given, when it is the SOS itself, or when it is not one of the SOS models, and
  ''' in those cases the trees just follow their usual order.
  ''' </summary>
  Private Function FindTopModel() As Model
    If Me._topStruct Is Nothing OrElse Me._topStruct Is Me._sos Then
      Return Nothing
    End If
    For Each model As Model In Me._sos.Models
      If model Is Me._topStruct Then
        Return model
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Adds a model header and its local technology options; shared options are not listed in this
  ''' tree. The model is skipped when it is deselected while unselected items are hidden, when it is
  ''' excluded, or when it has no local options. currRow is ByRef, so the caller's row counter
  ''' advances past everything added here.
  ''' </summary>
  Private Sub LoadModelSuboptionsInTree(ByVal m As Model, ByRef currRow As Integer, ByVal alt As Boolean)
    If ckbShowUnselected.Checked OrElse m.IsSelected Then
      If Not Me._exclusions.Contains(m.GUID) Then
        If m.LocalTechnologyOptions.Count Then
          Dim deselS As CellStyle = Me.gridSubopts.Styles("Deselected")
          ' Builds a header style from Structure with the Deselected background, so a deselected
          ' model still looks like a header but greyed like other deselected rows.
          Dim deselSM As CellStyle = Me.gridSubopts.Styles.Add("DeselectedModel", "Structure")
          deselSM.BackColor = deselS.BackColor
          Dim mStyle As CellStyle = Nothing
          If Not m.IsSelected Then
            mStyle = deselSM
          ElseIf alt Then
            mStyle = Me.gridSubopts.Styles("StructureAlt")
          Else
            mStyle = Me.gridSubopts.Styles("Structure")
          End If
          Dim optCatStyle As CellStyle = Me.gridSubopts.Styles(If(alt, "OptionCategoryAlt", "OptionCategory"))
          Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridSubopts, 0)
          r.Item(0) = Common.Util.UtilFuncs.EachWordUpper(m.GetTypeAndIDString())
          r.Style = mStyle
          currRow += 1
          If m.LocalTechnologyOptions.Count > 0 Then
            For Each opt As ModelTechnologyOption In m.LocalTechnologyOptions
              currRow = LoadTechOptInTree(opt, currRow, 1, alt)
            Next
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds one option row at the given depth and its suboptions one level deeper, returning the
  ''' index of the next free row. With unselected items hidden, a deselected option adds nothing;
  ''' excluded options or suboptions never appear. The option's own check is left for
  ''' ManageTechOptChecks to set afterwards.
  ''' </summary>
  Private Function LoadTechOptInTree(ByVal tecOpt As TechnologyOption, ByVal currRow As Integer, ByVal depth As Integer, ByVal alt As Boolean) As Integer
    Dim blockMode As Boolean = Not Me.ckbShowUnselected.Checked
    Dim deselCS As CellStyle = Me.gridSubopts.Styles("Deselected")
    If (blockMode AndAlso Not tecOpt.IsSelected) OrElse Me._exclusions.Contains(tecOpt.GUID) Then
      Return currRow
    End If
    Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridSubopts, depth)
    r.Item(0) = tecOpt
    If Not tecOpt.IsSelected Then
      r.Style = deselCS
    ElseIf alt Then
      r.Style = Me.gridSubopts.Styles("Alt")
    Else
      r.Style = Me.gridSubopts.Styles.Normal
    End If
    currRow += 1
    For Each subopt As TechnologySuboption In tecOpt.Suboptions
      ' In block mode a suboption is listed only if it and its option are both selected; with
      ' unselected items shown, every non-excluded suboption is listed, styled as Deselected where
      ' needed.
      If Not blockMode OrElse (subopt.IsSelected AndAlso tecOpt.IsSelected) Then
        If Not Me._exclusions.Contains(subopt.GUID) Then
          Dim r2 As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridSubopts, depth + 1)
          r2.Item(0) = subopt
          If Not subopt.IsSelected Then
            r2.Style = deselCS
          ElseIf alt Then
            r2.Style = Me.gridSubopts.Styles("Alt")
          Else
            r2.Style = Me.gridSubopts.Styles.Normal
          End If
          ' currRow must equal the index of the row just added; callers start it at Rows.Fixed
          ' after clearing the grid and each added row increments it. The check mirrors whether
          ' the suboption is already in the chosen list.
          Me.gridSubopts.SetCellCheck(currRow, 0, If(Me._chosenSuboptsDataSource.ContainsKey(subopt.GUID), CheckEnum.Checked, CheckEnum.Unchecked))
          currRow += 1
        End If
      End If
    Next
    Return currRow
  End Function

  ''' <summary>
  ''' Each ManageTechOptCheck call returns the row after the last child it visited, so every option
  ''' row is processed once and its suboption rows are jumped over rather than revisited.
  ''' </summary>
  Private Sub ManageTechOptChecks()
    Dim rs As RowCollection = Me.gridSubopts.Rows
    Dim start As Integer = rs.Fixed
    Dim [end] As Integer = rs.Count - 1
    Dim i As Integer = start
    While i <= [end]
      i = ManageTechOptCheck(i)
    End While
  End Sub

  ''' <summary>
  ''' Finds the option row, which is the row itself or the parent of a suboption row, counts its
  ''' checked children and sets its tri-state check. With 3 children, 0 checked gives TSUnchecked, 3
  ''' gives TSChecked and 2 gives TSGrayed. Header rows, which hold text rather than an option, are
  ''' skipped by recursing to the next row, and a row holding Nothing throws. The result is the
  ''' index just past the option's last child.
  ''' </summary>
  Private Function ManageTechOptCheck(ByVal rowIndex As Integer) As Integer
    ' A row past the end is returned unchanged, which ends the loop in ManageTechOptChecks because
    ' that index exceeds its last row.
    If rowIndex >= Me.gridSubopts.Rows.Count Then Return rowIndex
    Dim c As Object = Me.gridSubopts(rowIndex, 0)
    If c Is Nothing Then
      Throw New ApplicationError("An attempt was made to manage the technology option check of a row that holds Nothing.")
    End If
    If Not TypeOf c Is TechnologyOption AndAlso Not TypeOf c Is TechnologySuboption Then
      Return ManageTechOptCheck(rowIndex + 1)
    End If
    If TypeOf c Is TechnologySuboption Then
      ' A suboption row is redirected to its parent option's row, so a call for any suboption
      ' updates the option above it.
      rowIndex = Me.gridSubopts.Rows(rowIndex).Node.GetNode(NodeTypeEnum.Parent).Row.Index
    End If
    Dim n As Node = Me.gridSubopts.Rows(rowIndex).Node
    If n Is Nothing Then
      Throw New ApplicationError("A technology option row was found that is not a Node row in the grid.")
    End If
    Dim cN As Node = n.GetNode(NodeTypeEnum.FirstChild)
    Dim checked As Integer = 0
    Dim lastIndex As Integer = rowIndex
    While Not cN Is Nothing
      checked += If(Me.gridSubopts.GetCellCheck(cN.Row.Index, 0) = CheckEnum.Checked, 1, 0)
      lastIndex = cN.Row.Index
      cN = cN.GetNode(NodeTypeEnum.NextSibling)
    End While
    Dim cVal As CheckEnum = CheckEnum.TSGrayed
    ' n.Children counts only the rows actually added, so excluded or hidden suboptions do not keep
    ' an option from reaching TSChecked. An option with no children has checked equal to 0 and
    ' becomes TSUnchecked.
    If checked = 0 Then ' Mark the current row unchecked.
      cVal = CheckEnum.TSUnchecked
    ElseIf checked = n.Children Then ' Mark the current row checked.
      cVal = CheckEnum.TSChecked
    End If
    ' Make the appropriate adjustment to the check state of the current row.
    Me.gridSubopts.SetCellCheck(n.Row.Index, 0, cVal)
    Return lastIndex + 1
  End Function

  ''' <summary>
  ''' Mirrors LoadModelSuboptionsInTree for compound options. The header test uses the raw count, so
  ''' a model whose compound options are all excluded still gets a header with no children.
  ''' </summary>
  Private Sub LoadModelCompoundOptionsInTree(ByVal m As Model, ByRef currRow As Integer, ByVal alt As Boolean)
    If ckbShowUnselected.Checked OrElse m.IsSelected Then
      If Not Me._exclusions.Contains(m.GUID) Then
        If m.CompoundOptions.Count Then
          Dim deselS As CellStyle = Me.gridCompOpts.Styles("Deselected")
          Dim deselSM As CellStyle = Me.gridCompOpts.Styles.Add("DeselectedModel", "Structure")
          deselSM.BackColor = deselS.BackColor
          Dim mStyle As CellStyle = Nothing
          If Not m.IsSelected Then
            mStyle = deselSM
          ElseIf alt Then
            mStyle = Me.gridCompOpts.Styles("StructureAlt")
          Else
            mStyle = Me.gridCompOpts.Styles("Structure")
          End If
          Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridCompOpts, 0)
          r.Item(0) = Common.Util.UtilFuncs.EachWordUpper(m.GetTypeAndIDString())
          r.Style = mStyle
          currRow += 1
          If m.CompoundOptions.Count > 0 Then
            currRow = LoadCompOptsInTree(m.CompoundOptions, currRow, 1, alt)
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds each non-excluded compound option at depth + 1, so with depth 1 the rows sit at level 2
  ''' under a level-0 header. They are not filtered by selection state, and each check mirrors
  ''' membership in the chosen compound list. The return value is the next free row index.
  ''' </summary>
  Private Function LoadCompOptsInTree(ByVal compOpts As IEnumerable(Of CompoundOption), ByVal currRow As Integer, ByVal depth As Integer, ByVal alt As Boolean) As Integer
    Dim blockMode As Boolean = Not Me.ckbShowUnselected.Checked
    Dim deselCS As CellStyle = Me.gridCompOpts.Styles("Deselected")
    For Each compOpt As CompoundOption In compOpts
      If Not Me._exclusions.Contains(compOpt.GUID) Then
        Dim r As Row = C1Common.FlexGrid.UtilFuncs.AddNodeRow(Me.gridCompOpts, depth + 1)
        r.Item(0) = compOpt
        If alt Then
          r.Style = Me.gridCompOpts.Styles("Alt")
        Else
          r.Style = Me.gridCompOpts.Styles.Normal
        End If
        Me.gridCompOpts.SetCellCheck(currRow, 0, If(Me._chosenCompOptDataSource.ContainsKey(compOpt.GUID), CheckEnum.Checked, CheckEnum.Unchecked))
        currRow += 1
      End If
    Next
    Return currRow
  End Function

  ''' <summary>
  ''' Adds the suboption only if its GUID is not already a key, clears any must-be-absent flag for
  ''' it and then recomputes the parent option's tri-state check.
  ''' </summary>
  Private Sub OnSuboptChecked(ByVal subOpt As TechnologySuboption, ByVal rowIndex As Integer)
    If Not Me._chosenSuboptsDataSource.ContainsKey(subOpt.GUID) Then
      Me._chosenSuboptsDataSource.Add(subOpt)
    End If
    Me._mustBeAbsent.Remove(subOpt.GUID)
    Me.ManageTechOptCheck(rowIndex)
  End Sub

  ''' <summary>
  ''' Removing the suboption also flags it as must-be-absent, so unchecking means excluded rather
  ''' than merely unchosen; the parent option's check is then recomputed.
  ''' </summary>
  Private Sub OnSuboptUnchecked(ByVal subOpt As TechnologySuboption, ByVal rowIndex As Integer)
    Me._chosenSuboptsDataSource.Remove(subOpt)
    If Not Me._mustBeAbsent.Contains(subOpt.GUID) Then
      Me._mustBeAbsent.Add(subOpt.GUID)
    End If
    Me.ManageTechOptCheck(rowIndex)
  End Sub

  ''' <summary>
  ''' Walks the top-level nodes from row 0 and clears every check beneath them. Suboptions are
  ''' dropped from the chosen list, but unlike OnSuboptUnchecked nothing is added to _mustBeAbsent.
  ''' </summary>
  Private Sub UncheckAllSuboptionNodes()
    Dim currNode As Node = Me.gridSubopts.Rows(0).Node
    While currNode IsNot Nothing
      UncheckAllSuboptionNodes(currNode.Row.Index)
      currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
    End While
  End Sub

  ''' <summary>
  ''' Recursive helper: clears this row's check, drops its suboption (if any) from the chosen list,
  ''' then descends through every child in sibling order.
  ''' </summary>
  Private Sub UncheckAllSuboptionNodes(ByVal forRow As Integer)
    Me.gridSubopts.SetCellCheck(forRow, 0, CheckEnum.Unchecked)
    Dim currNode As Node = Me.gridSubopts.Rows(forRow).Node.GetNode(NodeTypeEnum.FirstChild)
    Dim tecOpt As TechnologySuboption = TryCast(Me.gridSubopts(forRow, 0), TechnologySuboption)
    If tecOpt IsNot Nothing Then
      Me._chosenSuboptsDataSource.Remove(tecOpt)
    End If
    While currNode IsNot Nothing
      UncheckAllSuboptionNodes(currNode.Row.Index)
      currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
    End While
  End Sub

  ''' <summary>
  ''' Header rows hold text rather than an Entity, and excluded entities are refused, so neither can
  ''' be toggled. In single selection mode, an attempt to check a cell that is not yet checked is
  ''' refused with a message when it is an option with more than one suboption. Otherwise every
  ''' existing check is cleared first, so only one suboption can end up chosen.
  ''' </summary>
  Private Sub gridSubopts_StartEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSubopts.StartEdit
    Dim ent As Entity = TryCast(Me.gridSubopts(e.Row, e.Col), Entity)
    If ent Is Nothing OrElse Me._exclusions.Contains(ent.GUID) Then
      e.Cancel = True
      Exit Sub
    ElseIf Me._selectionType = Windows.Forms.SelectionMode.One Then
      Dim selState As CheckEnum = Me.gridSubopts.GetCellCheck(e.Row, e.Col)
      If selState <> CheckEnum.TSChecked AndAlso selState <> CheckEnum.Checked Then
        If TypeOf ent Is TechnologyOption AndAlso DirectCast(ent, TechnologyOption).Suboptions.Count > 1 Then
          e.Cancel = True
          MMSelChangeCanceled.Show()
        End If
        If Not e.Cancel Then
          UncheckAllSuboptionNodes()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' After a suboption toggle, the chosen list and must-be-absent set are updated and the parent
  ''' option's check is recomputed. After an option toggle, the new state cascades to each child:
  ''' every child gets the same check value and goes through the matching checked or unchecked
  ''' handler.
  ''' </summary>
  Private Sub gridSubopts_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridSubopts.AfterEdit
    Dim t As TechnologySuboption = TryCast(Me.gridSubopts(e.Row, e.Col), TechnologySuboption)
    If t IsNot Nothing Then
      If Me.gridSubopts.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked Then
        Me.OnSuboptChecked(t, e.Row)
      Else
        Me.OnSuboptUnchecked(t, e.Row)
      End If
      Me.ManageTechOptCheck(e.Row)
    Else
      Dim opt As TechnologyOption = TryCast(Me.gridSubopts(e.Row, e.Col), TechnologyOption) ' If this is a tech option there are two cases to consider.
      If opt IsNot Nothing Then
        Dim currNode As Node = Me.gridSubopts.Rows(e.Row).Node.GetNode(NodeTypeEnum.FirstChild)
        Dim cellCS As CheckEnum = Me.gridSubopts.GetCellCheck(e.Row, e.Col)
        ' A grayed result is forced to Checked, so editing a partly checked option checks all of
        ' its suboptions rather than leaving a mixed state.
        If cellCS = CheckEnum.TSGrayed Then ' Case 1 - the user has manually deselected a parameter choice.
          Me.gridSubopts.SetCellCheck(e.Row, 0, CheckEnum.Checked)
          cellCS = CheckEnum.Checked
        End If
        ' Set the cell check state for the cascade representative.
        Dim operation As Action(Of TechnologySuboption, Integer) = AddressOf Me.OnSuboptUnchecked
        Dim madeChecked As Boolean = cellCS = CheckEnum.TSChecked OrElse cellCS = CheckEnum.Checked
        If madeChecked Then
          operation = AddressOf Me.OnSuboptChecked
        End If
        Dim newVal As CheckEnum = If(madeChecked, CheckEnum.Checked, CheckEnum.Unchecked)
        While currNode IsNot Nothing
          Dim subOpt As TechnologySuboption = TryCast(Me.gridSubopts(currNode.Row.Index, 0), TechnologySuboption)
          If subOpt IsNot Nothing AndAlso Not Me._exclusions.Contains(subOpt.GUID) Then
            Me.gridSubopts.SetCellCheck(currNode.Row.Index, 0, newVal)
            operation(subOpt, currNode.Row.Index)
            currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
          End If
        End While
      End If
    End If
  End Sub

  ''' <summary>
  ''' Clears every compound option check and drops each compound option from the chosen list,
  ''' leaving _mustBeAbsent untouched.
  ''' </summary>
  Private Sub UncheckAllCompoundOptionNodes()
    Dim currNode As Node = Me.gridCompOpts.Rows(0).Node
    While currNode IsNot Nothing
      UncheckAllCompoundOptionNodes(currNode.Row.Index)
      currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
    End While
  End Sub

  ''' <summary>
  ''' Recursive helper: clears this row, drops its compound option (if any) from the chosen list,
  ''' then descends through its children in sibling order.
  ''' </summary>
  Private Sub UncheckAllCompoundOptionNodes(ByVal forRow As Integer)
    Me.gridCompOpts.SetCellCheck(forRow, 0, CheckEnum.Unchecked)
    Dim currNode As Node = Me.gridCompOpts.Rows(forRow).Node.GetNode(NodeTypeEnum.FirstChild)
    Dim compOpt As CompoundOption = TryCast(Me.gridCompOpts(forRow, 0), CompoundOption)
    If compOpt IsNot Nothing Then
      Me._chosenCompOptDataSource.Remove(compOpt)
    End If
    While currNode IsNot Nothing
      UncheckAllCompoundOptionNodes(currNode.Row.Index)
      currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
    End While
  End Sub

  ''' <summary>
  ''' Non-entity header rows and excluded entities are refused. In single selection mode, an attempt
  ''' to check an unchecked compound option first clears every existing compound check, so at most
  ''' one stays chosen.
  ''' </summary>
  Private Sub gridCompOpts_StartEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridCompOpts.StartEdit
    Dim ent As Entity = TryCast(Me.gridCompOpts(e.Row, e.Col), Entity)
    If ent Is Nothing OrElse Me._exclusions.Contains(ent.GUID) Then
      e.Cancel = True
      Exit Sub
    ElseIf Me._selectionType = Windows.Forms.SelectionMode.One Then
      Dim selState As CheckEnum = Me.gridCompOpts.GetCellCheck(e.Row, e.Col)
      If selState <> CheckEnum.TSChecked AndAlso selState <> CheckEnum.Checked Then
        If Not TypeOf ent Is CompoundOption Then ' There should be no sub-entitity directly below a compound option.
          e.Cancel = True
          MMSelChangeCanceled.Show()
        End If
        If Not e.Cancel Then
          UncheckAllCompoundOptionNodes()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' A compound option row passes its new check state to the matching handler, which keeps the
  ''' chosen list and the must-be-absent set in step with the tree.
  ''' </summary>
  Private Sub gridCompOpts_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridCompOpts.AfterEdit
    Dim c As CompoundOption = TryCast(Me.gridCompOpts(e.Row, e.Col), CompoundOption)
    If c IsNot Nothing Then
      If Me.gridCompOpts.GetCellCheck(e.Row, e.Col) = CheckEnum.Checked Then
        Me.OnCompoundOptionChecked(c, e.Row)
      Else
        Me.OnCompoundOptionUnchecked(c, e.Row)
      End If
    Else ' If this is a tech option there are two cases to consider.
      If TypeOf Me.gridCompOpts(e.Row, e.Col) Is CompoundOption Then
        Dim currNode As Node = Me.gridCompOpts.Rows(e.Row).Node.GetNode(NodeTypeEnum.FirstChild)
        Dim cellCS As CheckEnum = Me.gridCompOpts.GetCellCheck(e.Row, e.Col)
        If cellCS = CheckEnum.TSGrayed Then ' Case 1 - the user has manually deselected a parameter choice.
          Me.gridCompOpts.SetCellCheck(e.Row, 0, CheckEnum.Checked)
          cellCS = CheckEnum.Checked
        End If
        ' Set the cell check state for the cascade representative.
        Dim operation As Action(Of CompoundOption, Integer) = AddressOf Me.OnCompoundOptionUnchecked
        Dim madeChecked As Boolean = cellCS = CheckEnum.TSChecked OrElse cellCS = CheckEnum.Checked
        If madeChecked Then
          operation = AddressOf Me.OnCompoundOptionChecked
        End If
        Dim newVal As CheckEnum = If(madeChecked, CheckEnum.Checked, CheckEnum.Unchecked)
        While currNode IsNot Nothing ' Make the appropriate adjustment to the check state of each child of the current row.
          Dim compOpt As CompoundOption = TryCast(Me.gridCompOpts(currNode.Row.Index, 0), CompoundOption)
          If compOpt IsNot Nothing AndAlso Not Me._exclusions.Contains(compOpt.GUID) Then
            Me.gridCompOpts.SetCellCheck(currNode.Row.Index, 0, newVal)
            operation(compOpt, currNode.Row.Index)
            currNode = currNode.GetNode(NodeTypeEnum.NextSibling)
          End If
        End While
      End If
    End If
  End Sub

  ''' <summary>
  ''' Adds the option only when its GUID is not already a key and clears its must-be-absent flag;
  ''' compound rows have no derived parent check, so nothing else is recomputed.
  ''' </summary>
  Private Sub OnCompoundOptionChecked(ByVal compOpt As CompoundOption, ByVal rowIndex As Integer)
    If Not Me._chosenCompOptDataSource.ContainsKey(compOpt.GUID) Then
      Me._chosenCompOptDataSource.Add(compOpt)
    End If
    Me._mustBeAbsent.Remove(compOpt.GUID)
  End Sub

  ''' <summary>
  ''' As with suboptions, unchecking a compound option also flags its GUID as must-be-absent.
  ''' </summary>
  Private Sub OnCompoundOptionUnchecked(ByVal compOpt As CompoundOption, ByVal rowIndex As Integer)
    Me._chosenCompOptDataSource.Remove(compOpt)
    Me._mustBeAbsent.Add(compOpt.GUID)
  End Sub

  ''' <summary>
  ''' Acts only on the suboption tree; the compound option tree is not expanded or collapsed.
  ''' </summary>
  Private Sub tsbExpandAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbExpandAll.Click
    ' Expand all the nodes.
    C1Common.FlexGrid.UtilFuncs.ExpandAllTreeNodes(Me.gridSubopts, True)
  End Sub

  Private Sub tsbCollapseAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tsbCollapseAll.Click
    ' Collapse all the nodes.
    C1Common.FlexGrid.UtilFuncs.CollapseAllTreeNodes(Me.gridSubopts, True)
  End Sub

  ''' <summary>
  ''' Both trees are rebuilt from scratch; their checks are restored from the chosen lists, so the
  ''' user's choices survive the toggle.
  ''' </summary>
  Private Sub ckbShowUnselected_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbShowUnselected.CheckedChanged
    ' Update the grids.
    Me.LoadSuboptionTree()
    Me.LoadCompoundOptionTree()
  End Sub

  ''' <summary>
  ''' Ignores selection state: an option counts as usable when it is not excluded and at least one
  ''' of its suboptions is not excluded, so an option with no suboptions returns False.
  ''' </summary>
  Private Function HasUsableSubopts(ByVal tecOpt As TechnologyOption) As Boolean
    ' If this tech opts is on the exclusion list, it doesn't have any usable suboptions.
    If Me._exclusions.Contains(tecOpt.GUID) Then
      Return False
    End If
    ' Loop through subopts.  If an opt is found that's not on the exclusion list, tecOpt has usable suboptions.
    For Each subopt As TechnologySuboption In tecOpt.Suboptions
      If Not Me._exclusions.Contains(subopt.GUID) Then
        Return True
      End If
    Next
    ' No useable options were found.
    Return False
  End Function

  ''' <summary>
  ''' Returns True at the first non-excluded compound option; an empty sequence gives False.
  ''' </summary>
  Private Function HasUsableCompoundOptions(ByVal compOpts As IEnumerable(Of CompoundOption)) As Boolean
    For Each opt As CompoundOption In compOpts
      If Not Me._exclusions.Contains(opt.GUID) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Presence values are handled first; otherwise the Owner column shows the owner of the
  ''' suboption's option. Grid row e.Row maps to list index e.Row - 1, so row 1 shows item 0.
  ''' </summary>
  Private Sub gridChosenSubopts_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridChosenSubopts.GetUnboundValue
    If GetUnboundPresenceValue(e) Then
      Return
    End If
    Dim ownerCI As Integer = Me.gridChosenSubopts.Cols.Item("Owner").Index
    If e.Col = ownerCI Then
      Dim opt As TechnologySuboption = Me._chosenSuboptsDataSource(e.Row - 1)
      If opt IsNot Nothing AndAlso e.Col = ownerCI Then
        e.Value = opt.Option.Owner
      End If
    End If
  End Sub

  ''' <summary>
  ''' Returns True when the request was for the Present column, even if no item was found, telling
  ''' the caller to stop; the value shown is whether the suboption's GUID is in _mustBeAbsent.
  ''' </summary>
  Private Function GetUnboundPresenceValue(ByVal e As UnboundValueEventArgs) As Boolean
    If Not Me._includePresenceCol Then
      Return False
    End If
    Dim presCI As Integer = Me.gridChosenSubopts.Cols.Item("Present").Index
    If e.Col <> presCI Then
      Return False
    End If
    Dim opt As TechnologySuboption = Me._chosenSuboptsDataSource(e.Row - 1)
    If opt Is Nothing Then
      Return True
    End If
    If e.Col = presCI Then
      e.Value = Me._mustBeAbsent.Contains(opt.GUID)
    End If
    Return True
  End Function

  ''' <summary>
  ''' Writes the Present checkbox back into the shared set: True adds the suboption's GUID and False
  ''' removes it. Other columns, or a grid without the Present column, are ignored.
  ''' </summary>
  Private Sub gridChosenSubopts_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridChosenSubopts.SetUnboundValue
    If Not Me._includePresenceCol Then
      Return
    End If
    Dim presCI As Integer = Me.gridChosenSubopts.Cols.Item("Present").Index
    If e.Col <> presCI Then
      Return
    End If
    Dim opt As TechnologySuboption = Me._chosenSuboptsDataSource(e.Row - 1)
    If opt Is Nothing Then
      Return
    End If
    If e.Col = presCI Then
      If CBool(e.Value) = True Then
        Me._mustBeAbsent.Add(opt.GUID)
      Else
        Me._mustBeAbsent.Remove(opt.GUID)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Serves only the Present column, again mapping grid row e.Row to list index e.Row - 1 and
  ''' showing membership in _mustBeAbsent.
  ''' </summary>
  Private Sub gridChosenCompounds_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridChosenCompounds.GetUnboundValue
    If Not Me._includePresenceCol Then
      Return
    End If
    Dim presCI As Integer = Me.gridChosenCompounds.Cols.Item("Present").Index
    If e.Col <> presCI Then
      Return
    End If
    Dim opt As CompoundOption = Me._chosenCompOptDataSource(e.Row - 1)
    If opt Is Nothing Then
      Return
    End If
    If e.Col = presCI Then
      e.Value = Me._mustBeAbsent.Contains(opt.GUID)
    End If
  End Sub

  ''' <summary>
  ''' Writes the compound Present checkbox back into the same shared set that the suboption grid
  ''' uses.
  ''' </summary>
  Private Sub gridChosenCompounds_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) Handles gridChosenCompounds.SetUnboundValue
    If Not Me._includePresenceCol Then
      Return
    End If
    Dim presCI As Integer = Me.gridChosenCompounds.Cols.Item("Present").Index
    If e.Col <> presCI Then
      Return
    End If
    Dim opt As CompoundOption = Me._chosenCompOptDataSource(e.Row - 1)
    If opt Is Nothing Then
      Return
    End If
    If e.Col = presCI Then
      If CBool(e.Value) = True Then
        Me._mustBeAbsent.Add(opt.GUID)
      Else
        Me._mustBeAbsent.Remove(opt.GUID)
      End If
    End If
  End Sub

#End Region

  ''' <summary>
  ''' Returns True at the first option with a usable suboption. It covers the SOS options unless the
  ''' SOS is excluded, and both the local and the shared options of every non-excluded model.
  ''' </summary>
  Private Function CheckHasUsableSuboptions() As Boolean
    If Not Me._exclusions.Contains(_sos.GUID) Then
      For Each opt As SOSTechnologyOption In _sos.TechnologyOptions
        If HasUsableSubopts(opt) Then
          Return True
        End If
      Next
    End If
    For Each model As Model In Me._sos.Models
      If Not Me._exclusions.Contains(model.GUID) Then
        For Each opt As ModelTechnologyOption In model.LocalTechnologyOptions
          If HasUsableSubopts(opt) Then
            Return True
          End If
        Next
        For Each opt As SharedModelTechnologyOption In model.SharedTechnologyOptions
          If HasUsableSubopts(opt) Then
            Return True
          End If
        Next
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Returns True when the non-excluded SOS or any non-excluded model has at least one non-excluded
  ''' compound option.
  ''' </summary>
  Private Function CheckHasCompoundOptions() As Boolean
    If Not Me._exclusions.Contains(_sos.GUID) AndAlso HasUsableCompoundOptions(_sos.CompoundOptions) Then
      Return True
    End If
    For Each model As Model In Me._sos.Models
      If Not Me._exclusions.Contains(model.GUID) AndAlso HasUsableCompoundOptions(model.CompoundOptions) Then
        Return True
      End If
    Next
    Return False
  End Function

  ''' <summary>
  ''' Seeds the chosen list before the form loads. A non-excluded suboption is added when its own
  ''' GUID or its option's GUID is in initChecked, so listing an option GUID chooses all of its
  ''' non-excluded suboptions. It covers the SOS options and the local and shared options of each
  ''' model. The result is True if any seeded suboption or its option is deselected; for example, an
  ''' option GUID whose two suboptions include one deselected one adds both and returns True.
  ''' </summary>
  Private Function InitializeSuboptionSource(ByVal initChecked As Common.Collections.IReadOnlyCollection(Of Guid)) As Boolean
    Dim hasChangedSubopts As Boolean = False

    ' Check SOS tech opts.
    If Me._exclusions.Contains(_sos.GUID) = False Then
      For Each opt As SOSTechnologyOption In _sos.TechnologyOptions
        If Not Me._exclusions.Contains(opt.GUID) Then
          For Each subOpt As TechnologySuboption In opt.Suboptions
            If Not Me._exclusions.Contains(subOpt.GUID) Then
              If initChecked.Contains(opt.GUID) OrElse initChecked.Contains(subOpt.GUID) Then
                hasChangedSubopts = hasChangedSubopts OrElse Not opt.IsSelected OrElse Not subOpt.IsSelected
                Me._chosenSuboptsDataSource.Add(subOpt)
              End If
            End If
          Next
        End If
      Next
    End If
    ' Check model tech opts.
    For Each model As Model In Me._sos.Models
      If Not Me._exclusions.Contains(model.GUID) Then
        For Each opt As ModelTechnologyOption In model.LocalTechnologyOptions
          If Not Me._exclusions.Contains(opt.GUID) Then
            For Each subOpt As TechnologySuboption In opt.Suboptions
              If Not Me._exclusions.Contains(subOpt.GUID) Then
                If initChecked.Contains(opt.GUID) OrElse initChecked.Contains(subOpt.GUID) Then
                  hasChangedSubopts = hasChangedSubopts OrElse Not opt.IsSelected OrElse Not subOpt.IsSelected
                  Me._chosenSuboptsDataSource.Add(subOpt)
                End If
              End If
            Next
          End If
        Next
        For Each opt As SharedModelTechnologyOption In model.SharedTechnologyOptions
          If Not Me._exclusions.Contains(opt.GUID) Then
            For Each subOpt As TechnologySuboption In opt.Suboptions
              If Not Me._exclusions.Contains(subOpt.GUID) Then
                If initChecked.Contains(opt.GUID) OrElse initChecked.Contains(subOpt.GUID) Then
                  hasChangedSubopts = hasChangedSubopts OrElse Not opt.IsSelected OrElse Not subOpt.IsSelected
                  Me._chosenSuboptsDataSource.Add(subOpt)
                End If
              End If
            Next
          End If
        Next
      End If
    Next
    Return hasChangedSubopts
  End Function

  ''' <summary>
  ''' Seeds the chosen compound list only from exact GUID matches, skipping anything excluded or
  ''' under an excluded SOS or model. It returns True in every case.
  ''' </summary>
  Private Function InitializeCompoundOptionSource(ByVal initChecked As Common.Collections.IReadOnlyCollection(Of Guid)) As Boolean
    ' Check sos compoundOptions.
    If Me._exclusions.Contains(_sos.GUID) = False Then
      For Each opt As SOSCompoundOption In _sos.CompoundOptions
        If Not Me._exclusions.Contains(opt.GUID) Then
          If initChecked.Contains(opt.GUID) Then
            Me._chosenCompOptDataSource.Add(opt)
          End If
        End If
      Next
    End If
    ' Check model compoundOptions.
    For Each model As Model In Me._sos.Models
      If Not Me._exclusions.Contains(model.GUID) Then
        For Each opt As ModelCompoundOption In model.CompoundOptions
          If Not Me._exclusions.Contains(opt.GUID) Then
            If initChecked.Contains(opt.GUID) Then
              Me._chosenCompOptDataSource.Add(opt)
            End If
          End If
        Next
      End If
    Next
    Return True
  End Function

  ''' <summary>
  ''' Only runs InitializeComponent; none of the fields set by the main constructor are assigned
  ''' here.
  ''' </summary>
  Protected Sub New()
    ' This call is required by the designer.
    InitializeComponent()
  End Sub

  ''' <summary>
  ''' Each public overload passes Nothing for the arguments it lacks to the full constructor, which
  ''' turns missing lists into empty ones.
  ''' </summary>
  Public Sub New(ByVal sos As SystemOfSystems, ByVal selMode As SelectionMode, ByVal utils As Utilities)
    Me.New(sos, Nothing, Nothing, Nothing, selMode, utils)
  End Sub

  Public Sub New(ByVal sos As SystemOfSystems, ByVal topStruct As Common.Entities.IEntity, ByVal selMode As SelectionMode, ByVal utils As Utilities)
    Me.New(sos, topStruct, Nothing, Nothing, selMode, utils)
  End Sub

  Public Sub New(ByVal sos As SystemOfSystems, ByVal initChecked As Common.Collections.IReadOnlyCollection(Of Guid), ByVal selMode As SelectionMode, ByVal utils As Utilities)
    Me.New(sos, Nothing, initChecked, Nothing, selMode, utils)
  End Sub

  Public Sub New(ByVal sos As SystemOfSystems, ByVal topStruct As Common.Entities.IEntity, ByVal initChecked As Common.Collections.IReadOnlyCollection(Of Guid), ByVal selMode As SelectionMode, ByVal utils As Utilities)
    Me.New(sos, topStruct, initChecked, Nothing, selMode, utils)
  End Sub

  ''' <summary>
  ''' Missing exclusion and initial check lists become empty lists, so later Contains calls need no
  ''' null checks, and SelectionMode.None is rejected. Seeding runs after InitializeComponent
  ''' because it may set ckbShowUnselected, which the designer creates.
  ''' </summary>
  Public Sub New(ByVal sos As SystemOfSystems, ByVal topStruct As Common.Entities.IEntity, ByVal initChecked As Common.Collections.IReadOnlyCollection(Of Guid), _
                 ByVal exclusions As Common.Collections.IReadOnlyCollection(Of Guid), ByVal selMode As SelectionMode, ByVal utils As Utilities)
    MyBase.New(Nothing, utils)
    Me._sos = sos
    Me._exclusions = exclusions
    Me._topStruct = topStruct
    If Me._exclusions Is Nothing Then
      Me._exclusions = New Common.Collections.List(Of Guid)
    End If
    If initChecked Is Nothing Then
      initChecked = New Common.Collections.List(Of Guid)
    End If
    Me._selectionType = selMode
    If Me._selectionType = SelectionMode.None Then
      Throw New ApplicationError("The frmChooseSuboptions only supports single, multi-simple, and multi-extended selection modes.  received " & selMode.ToString())
    End If
    ' This call is required by the designer.
    Me.InitializeComponent()
    ' Set model defaults.
    Dim subsChanged As Boolean = Me.InitializeSuboptionSource(initChecked)
    Me.InitializeCompoundOptionSource(initChecked)
    ' Shows unselected items whenever a seeded choice is deselected, so that choice can be seen in
    ' the tree. Setting the box raises CheckedChanged, which rebuilds both trees; OnLoad builds
    ' them again later, and each build clears the existing rows first.
    If subsChanged Then
      ckbShowUnselected.Checked = True
    End If
  End Sub

End Class
