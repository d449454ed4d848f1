' Lets the constraint-effect grids be filled and cleared from their context menu, and drives the
' previous/next buttons that move between suboptions and options. The grid for the selected tab is
' mapped to a usability test, a setter, a label and a default value. The fill routines treat grid
' rows as implementation dates and columns as use dates, both taken from the model timeframe. They
' call the setter for every usable target cell and share one undo pack per action. The menu's
' Opening handler enables items from the cell under the mouse and stores that cell in _strikeCell,
' which the click handlers use and then clear. The navigation methods find the current item by
' reference in its parent list, set twin buttons and tooltips, and switch items through
' SetSuboption.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Tuples
Imports Common.Undoing
Imports Common.Util
Imports DRANONO.ModelTechnology.Entities

Partial Public Class frmEditModelTechnologySuboption
    Inherits DRANONO.GUI.TMOModelForm

    '----------------------------------------------
    ' Method Definitions
    '----------------------------------------------
#Region " Method Definitions - Con Grid Fill From Selection "

    ''' <summary>
    ''' Copies each cell of a single-row selection down its diagonal: the implementation date and
    ''' the use date both advance one step per iteration, so the value keeps the same offset between
    ''' the two dates. Rows stand for implementation dates and columns for use dates, each shifted
    ''' by the fixed header rows and columns. The source cell itself is also passed to effSub, with
    ''' its own value.
    ''' </summary>
    Private Sub FillConEffSelectionDownOffset(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                                              ByVal effType As String,
                                              ByVal usableFunc As Func(Of Integer, Integer, Boolean),
                                              ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double),
                                              Optional ByVal pUndos As IUndoPack = Nothing)
        Dim constr As ModelConstraint = GetSelectedConstraint()
        If constr Is Nothing Then Return
        ' The effect matrix is only tested, not used, so a suboption with no effects on this
        ' constraint leaves the grid untouched.
        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(constr)
        If effs Is Nothing Then Return

        ' Timeframe index k sits at grid row k plus the fixed rows and at grid column k plus the
        ' fixed columns; all the fill routines rely on this mapping.
        Dim timeIndices As IReadOnlySortedIndexSet(Of Date) = myModel.EnumerateTimeframe()

        Dim sel As C1.Win.C1FlexGrid.CellRange = fromGrid.Selection
        ' Only a selection within one row is handled; a multi-row selection does nothing.
        If sel.r1 <> sel.r2 Then Return

        Dim gFixedRows As Integer = fromGrid.Rows.Fixed
        Dim gFixedCols As Integer = fromGrid.Cols.Fixed
        Dim ri As Integer = sel.r1

        'making sure the selection we are using is a real row and not a fixed row
        If ri < gFixedRows Then Return

        ' A caller may pass an existing pack so this fill joins other edits in one undo step;
        ' otherwise a new pack is made whose description names the effect type, suboption and
        ' constraint.
        If pUndos Is Nothing Then
            pUndos = New UndoPack("Fill selected " & effType & " effect values of " &
                                  mySuboption.GetTypeAndIDString(True) & " on " & constr.GetTypeAndIDString & " down diagonally.")
        End If
        Dim srcVal As Double

        ' Each selected column is a separate source value with its own diagonal.
        For ci As Integer = sel.c1 To sel.c2

            Dim idCell As Date = GetUseDate(fromGrid, ci)
            Dim adCell As Date = GetImplDate(fromGrid, ri)
            ' The cell is cast directly to Double, so the source cell must hold a Double.
            srcVal = DirectCast(fromGrid(ri, ci), Double)

            Dim ti As Integer
            Dim adi As Integer

            Dim totDates As Integer = timeIndices.Count
            adi = timeIndices.IndexOf(adCell)
            ti = timeIndices.IndexOf(idCell)
            ' The walk stops as soon as either index runs past the timeframe. Example: with 5
            ' dates and the source at implementation index 1 and use index 3, writes go to (1,3)
            ' and (2,4), then the use index reaches 5 and the loop ends.
            While (adi < totDates AndAlso ti < totDates)
                ' The usability test takes grid coordinates, so the fixed offsets are added back;
                ' rejected cells are skipped without ending the walk.
                If usableFunc(adi + gFixedRows, ti + gFixedCols) Then
                    effSub(constr, timeIndices(adi), timeIndices(ti), pUndos, srcVal)
                End If

                ' Moving both indices together is what keeps the fill on the diagonal.
                adi += 1
                ti += 1
            End While
        Next
    End Sub

    ''' <summary>
    ''' Copies a whole grid row downward: for each timeframe column whose cell in the source row is
    ''' usable, its value is written to that row and to every later implementation row in the same
    ''' column. The source row is the one recorded when the context menu opened, else the grid's
    ''' current row.
    ''' </summary>
    Private Sub FillConEffRowDownStraight(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                                      ByVal effType As String,
                                      ByVal usableFunc As Func(Of Integer, Integer, Boolean),
                                      ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double),
                                      Optional ByVal pUndos As IUndoPack = Nothing)
        Dim constr As ModelConstraint = GetSelectedConstraint()
        If constr Is Nothing Then Return
        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(constr)
        If effs Is Nothing Then Return

        Dim timeIndices As IReadOnlySortedIndexSet(Of Date) = myModel.EnumerateTimeframe()

        Dim selr As Integer = fromGrid.Row
        ' _strikeCell holds the row as First and the column as Second, as set by
        ' cmsConFill_Opening.
        If (_strikeCell IsNot Nothing) Then selr = _strikeCell.First

        ' Implementation date of the source row; it is also named in the undo description.
        Dim adCell As Date = GetImplDate(fromGrid, selr)
        If pUndos Is Nothing Then
            pUndos = New UndoPack("Fill all " & effType & " effects from " & adCell.ToShortDateString() & " of " &
                                  mySuboption.GetTypeAndIDString(True) & " on " & constr.GetTypeAndIDString & " down straight.")
        End If

        Dim totDates As Integer = timeIndices.Count
        Dim gFixedRows As Integer = fromGrid.Rows.Fixed
        Dim gFixedCols As Integer = fromGrid.Cols.Fixed
        ' Source row in timeframe terms; its grid row is adi plus the fixed rows.
        Dim adi As Integer = timeIndices.IndexOf(adCell)

        Dim srcVal As Double

        ' Example: with 4 dates and the source at implementation index 2, each usable column
        ' writes rows for indices 2 and 3, so the source row is rewritten with its own value.
        For ci As Integer = 0 To totDates - 1
            If usableFunc(adi + gFixedRows, ci + gFixedCols) Then
                ' The value is read from the source row, so each column carries its own value
                ' down.
                srcVal = DirectCast(fromGrid(adi + gFixedRows, ci + gFixedCols), Double)

                For imp As Integer = adi To totDates - 1
                    If usableFunc(imp + gFixedRows, ci + gFixedCols) Then
                        effSub(constr, timeIndices(imp), timeIndices(ci), pUndos, srcVal)
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies each cell of a single-row selection straight down its column to every later
    ''' implementation date. Unlike the diagonal fill, the use date stays fixed and the source row
    ''' is not written again.
    ''' </summary>
    Private Sub FillConEffSelectionDownStraight(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                                                ByVal effType As String,
                                                ByVal usableFunc As Func(Of Integer, Integer, Boolean),
                                                ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double),
                                                Optional ByVal pUndos As IUndoPack = Nothing)
        Dim constr As ModelConstraint = GetSelectedConstraint()
        If constr Is Nothing Then Return
        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(constr)
        If effs Is Nothing Then Return

        Dim timeIndices As IReadOnlySortedIndexSet(Of Date) = myModel.EnumerateTimeframe()

        Dim sel As C1.Win.C1FlexGrid.CellRange = fromGrid.Selection
        If sel.r1 <> sel.r2 Then Return

        Dim gFixedRows As Integer = fromGrid.Rows.Fixed
        Dim gFixedCols As Integer = fromGrid.Cols.Fixed
        Dim ri As Integer = sel.r1

        'making sure the selection we are using is a real row and not a fixed row
        If ri < gFixedRows Then Return

        If pUndos Is Nothing Then
            pUndos = New UndoPack("Fill " & effType & " effect values of " &
                                  mySuboption.GetTypeAndIDString(True) & " on " & constr.GetTypeAndIDString & " down straight.")
        End If
        Dim totDates As Integer = timeIndices.Count
        Dim srcVal As Double

        For ci As Integer = sel.c1 To sel.c2

            Dim idCell As Date = GetUseDate(fromGrid, ci)
            Dim adCell As Date = GetImplDate(fromGrid, ri)
            srcVal = DirectCast(fromGrid(ri, ci), Double)

            Dim ti As Integer = timeIndices.IndexOf(idCell)
            ' Starting one past the source row excludes it. Example: with 5 dates and the source
            ' at implementation index 1, rows for indices 2, 3 and 4 are candidates.
            Dim adi As Integer = timeIndices.IndexOf(adCell) + 1

            ' A cell rejected by the usability test is skipped, and later rows in the column are
            ' still tried.
            While (adi < totDates)
                If usableFunc(adi + gFixedRows, ti + gFixedCols) Then
                    effSub(constr, timeIndices(adi), timeIndices(ti), pUndos, srcVal)
                End If

                adi += 1
            End While
        Next
    End Sub

    ''' <summary>
    ''' Chooses between a whole-row fill and a selection fill, using the column recorded by the
    ''' context menu or else the grid's current column.
    ''' </summary>
    Private Sub FillConEffDownStraight(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                                       ByVal effType As String,
                                       ByVal usableFunc As Func(Of Integer, Integer, Boolean),
                                       ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double),
                                       Optional ByVal pUndos As IUndoPack = Nothing)
        Dim ci As Integer = fromGrid.Col
        If _strikeCell IsNot Nothing Then ci = _strikeCell.Second

        ' A Date.MinValue use date marks a column without a use date, such as the date column, so
        ' the action fills the entire row; any other column fills the selected cells.
        If GetUseDate(fromGrid, ci) = Date.MinValue Then
            FillConEffRowDownStraight(fromGrid, effType, usableFunc, effSub, pUndos)
        Else
            FillConEffSelectionDownStraight(fromGrid, effType, usableFunc, effSub, pUndos)
        End If
    End Sub

    ''' <summary>
    ''' Resets every usable cell of the grid to defVal by visiting each implementation and use date
    ''' pair of the timeframe once, all under one undo pack.
    ''' </summary>
    Private Sub ClearConEffs(ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid,
                             ByVal effType As String,
                             ByVal usableFunc As Func(Of Integer, Integer, Boolean),
                             ByVal effSub As Action(Of Constraint, Date, Date, IUndoPack, Double),
                             ByVal defVal As Double,
                             Optional ByVal pUndos As IUndoPack = Nothing)
        Dim constr As ModelConstraint = GetSelectedConstraint()
        If constr Is Nothing Then Return
        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(constr)
        If effs Is Nothing Then Return

        Dim timeIndices As IReadOnlySortedIndexSet(Of Date) = myModel.EnumerateTimeframe()

        Dim gFixedRows As Integer = fromGrid.Rows.Fixed
        Dim gFixedCols As Integer = fromGrid.Cols.Fixed

        If pUndos Is Nothing Then
            pUndos = New UndoPack("Clear " & effType & " effects of " &
                                  mySuboption.GetTypeAndIDString(True) & " on " & constr.GetTypeAndIDString & ".")
        End If

        ' ai and ti are grid coordinates kept in step with the two date enumerations and start
        ' after the fixed rows and columns, so the usability test sees the same cells the grid
        ' shows.
        Dim ai As Integer = gFixedRows
        For Each adCell As Date In timeIndices
            Dim ti As Integer = gFixedCols
            For Each idCell As Date In timeIndices
                If usableFunc(ai, ti) Then
                    effSub(constr, adCell, idCell, pUndos, defVal)
                End If
                ti += 1
            Next
            ai += 1
        Next
    End Sub

#End Region

#Region " Method Definitions - Grid Context Menu "

#Region " Common "

#Region " Controls "

#End Region

#End Region

#Region " Constraint Grids "

#Region " Control Handlers "

    ''' <summary>
    ''' Each fill handler resolves the grid for the selected tab and passes its effect label,
    ''' usability test and setter. _strikeCell is cleared afterwards, so a later fill made without
    ''' opening the menu falls back to the grid's own Row and Col.
    ''' </summary>
    Private Sub cmsItemConFillRight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillRight.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffRight(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid), Nothing)
        _strikeCell = Nothing
    End Sub

    Private Sub cmsItemConFillLeft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillLeft.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffLeft(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid), Nothing)
        _strikeCell = Nothing
    End Sub

    Private Sub cmsItemConFillBoth_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillBoth.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffBoth(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid), Nothing)
        _strikeCell = Nothing
    End Sub

    Private Sub cmsItemConFillDownOffset_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillDownOffset.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffDownOffset(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid), Nothing)
        _strikeCell = Nothing
    End Sub

    Private Sub cmsItemConFillDownStraight_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillDownStraight.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffDownStraight(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid))
        _strikeCell = Nothing
    End Sub

    ''' <summary>
    ''' Returns without clearing when no constraint is selected or the suboption has no effects on
    ''' it; DefaultEffect supplies the grid's default value.
    ''' </summary>
    Private Sub cmsItemConFillClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmsItemConFillClear.Click
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        Dim cnst As ModelConstraint = GetSelectedConstraint()
        If cnst Is Nothing Then Return
        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(cnst)
        If effs Is Nothing Then Return

        ClearConEffs(grid, EffectType(grid), UsabilityFunc(grid), EffectSub(grid), DefaultEffect(grid))
        _strikeCell = Nothing
    End Sub

    ''' <summary>
    ''' Runs before the grid menu shows. It enables each item from the cell under the mouse and the
    ''' shape of the selection, then records that cell so the click handlers act on it even if the
    ''' cursor cell differs.
    ''' </summary>
    Private Sub cmsConFill_Opening(ByVal sender As Object, ByVal e As CancelEventArgs) Handles cmsConFill.Opening
        Dim grid As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        Dim cnst As ModelConstraint = GetSelectedConstraint()
        Dim effCnst As Boolean = cnst IsNot Nothing AndAlso mySuboption.EffectsConstraint(cnst)
        Dim usableFunc As Func(Of Integer, Integer, Boolean) = UsabilityFunc(grid)
        Dim gFixedRows As Integer = grid.Rows.Fixed

        Dim sel As C1.Win.C1FlexGrid.CellRange = grid.Selection
        Dim hasMultiRows As Boolean = (sel.r1 <> sel.r2)
        Dim hasMultiCols As Boolean = (sel.c1 <> sel.c2)
        Dim hasMulti As Boolean = (hasMultiRows OrElse hasMultiCols)

        ' The mouse cell, not the grid's current cell, is the cell the menu was opened over.
        Dim tmpRow As Integer = grid.MouseRow
        Dim tmpCol As Integer = grid.MouseCol

        Dim cellCanBeEdited As Boolean = usableFunc(tmpRow, tmpCol)

        ' The date column is found by its column name; it has no use date of its own.
        Dim isTimeCol As Boolean = (tmpCol = grid.Cols("DateNoBind").Index)
        Dim onLastCol As Boolean = (tmpCol = grid.Cols.Count - 1)
        Dim onLastRow As Boolean = (tmpRow = grid.Rows.Count - 1)

        Dim cellLeftIsUsable As Boolean = usableFunc(tmpRow, tmpCol - 1)
        Dim cellRightIsUsable As Boolean = usableFunc(tmpRow, tmpCol + 1)
        ' On the date column, any row but the last counts as having a usable cell below, because
        ' filling from there copies the whole row down.
        Dim cellBelowIsUsable As Boolean = usableFunc(tmpRow + 1, tmpCol) OrElse (isTimeCol AndAlso Not onLastRow)

        '#### FILL ####
        cmsItemConFillRight.Enabled = effCnst AndAlso Not hasMulti AndAlso cellCanBeEdited AndAlso cellRightIsUsable
        ' Horizontal fills need one editable cell with a usable neighbour on the side being
        ' filled; Both needs either neighbour.
        cmsItemConFillLeft.Enabled = effCnst AndAlso Not hasMulti AndAlso cellCanBeEdited AndAlso cellLeftIsUsable
        cmsItemConFillBoth.Enabled = effCnst AndAlso Not hasMulti AndAlso cellCanBeEdited AndAlso (cellLeftIsUsable OrElse cellRightIsUsable)
        ' Down-straight is offered in two cases. The first is an editable cell with a usable cell
        ' below, on a single-row selection or on the date column. The second is the date column
        ' itself, in a data row above the last, where FillConEffDownStraight fills the whole row.
        cmsItemConFillDownStraight.Enabled = effCnst AndAlso
                                 ((
                                     (isTimeCol OrElse Not hasMultiRows) AndAlso
                                     cellCanBeEdited AndAlso
                                     cellBelowIsUsable
                                ) OrElse
                                (
                                    isTimeCol AndAlso
                                    Not onLastRow AndAlso
                                    tmpRow >= gFixedRows
                                ))
        ' The diagonal fill needs room both right and below, so it is off on the last column and
        ' on the last row.
        cmsItemConFillDownOffset.Enabled = effCnst AndAlso
                                   (isTimeCol OrElse Not hasMultiRows) AndAlso
                                   (cellCanBeEdited OrElse isTimeCol) AndAlso
                                   Not onLastCol AndAlso
                                   Not onLastRow
        ' Each combined item is enabled only when both of its steps would be.
        cmsItemConFillRightThenDownOffset.Enabled = cmsItemConFillRight.Enabled AndAlso
                                                    cmsItemConFillDownOffset.Enabled
        cmsItemConFillRightThenDownStraight.Enabled = cmsItemConFillRight.Enabled AndAlso
                                                      cmsItemConFillDownStraight.Enabled

        '#### Clear ####
        cmsItemConFillClear.Enabled = effCnst

        '#### Copy to Clipboard ####
        Dim invalidSelection As Boolean = (sel.c1 < 0 OrElse sel.c2 < 0 OrElse sel.r1 < 0 OrElse sel.r2 < 0)
        ' Copy is allowed only when no bound of the selection is negative.
        cmsItemConCopyWithHead.Enabled = effCnst AndAlso Not invalidSelection
        cmsItemConCopyWithoutHead.Enabled = effCnst AndAlso Not invalidSelection

        ' Saved as (row, column); the fill routines read it and the click handlers reset it to
        ' Nothing.
        _strikeCell = Common.Tuples.UtilFuncs.MakeTuple(tmpRow, tmpCol)
    End Sub

#End Region

#Region " Helper Functions "

    ''' <summary>
    ''' Maps the selected tab of the constraint-effect tab control to its grid; any other tab yields
    ''' Nothing.
    ''' </summary>
    Private Function GetCurrentConGrid() As C1.Win.C1FlexGrid.C1FlexGrid
        Dim tp As TabPage = tcConEffs.SelectedTab
        If tp Is tpImplEffs Then Return gridConImplEffs
        If tp Is tpSustEffs Then Return gridConSustEffs
        If tp Is tpSalvEffs Then Return gridConSalvEffs

        Return Nothing
    End Function

    ''' <summary>
    ''' EffectSub, UsabilityFunc, EffectType and DefaultEffect all match on the same three grid
    ''' instances by reference, so each grid gets its matching setter, test, label and default. Any
    ''' other grid gets Nothing here.
    ''' </summary>
    Private Function EffectSub(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Action(Of Constraint, Date, Date, IUndoPack, Double)
        If forGrid Is gridConImplEffs Then Return AddressOf SetConImplEffect
        If forGrid Is gridConSustEffs Then Return AddressOf SetConSustEffect
        If forGrid Is gridConSalvEffs Then Return AddressOf SetConSalvEffect

        Return Nothing
    End Function

    Private Function UsabilityFunc(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Func(Of Integer, Integer, Boolean)
        If forGrid Is gridConImplEffs Then Return AddressOf IsUsableConImplEffectCell
        If forGrid Is gridConSustEffs Then Return AddressOf IsUsableConSustEffectCell
        If forGrid Is gridConSalvEffs Then Return AddressOf IsUsableConSalvEffectCell

        Return Nothing
    End Function

    Private Function EffectType(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As String
        If forGrid Is gridConImplEffs Then Return "implementation"
        If forGrid Is gridConSustEffs Then Return "sustainment"
        If forGrid Is gridConSalvEffs Then Return "salvage"

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the effect matrix's default for the grid's effect kind. It returns -1 when no
    ''' constraint is selected, when the suboption has no effects for it, or when the grid is not
    ''' one of the three.
    ''' </summary>
    Private Function DefaultEffect(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Double
        Dim cnst As ModelConstraint = GetSelectedConstraint()
        If cnst Is Nothing Then Return -1

        Dim effs As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(cnst)
        If effs Is Nothing Then Return -1

        If forGrid Is gridConImplEffs Then Return effs.DefaultImplementationEffect
        If forGrid Is gridConSustEffs Then Return effs.DefaultSustainmentEffect
        If forGrid Is gridConSalvEffs Then Return effs.DefaultSalvageEffect

        Return -1
    End Function

#End Region

#End Region

#End Region

#Region " Method Definitions - State Managemant "

#Region " Next/Prev Buttons "

#Region " Suboption Siblings "

    ''' <summary>
    ''' Enables both next-suboption buttons unless the current suboption is the last in its option's
    ''' list, and returns the resulting state. The suboption is located by reference rather than by
    ''' equality.
    ''' </summary>
    Private Function ManageNextSuboptButton() As Boolean
        Dim mytases As IReadOnlyList(Of ModelTechnologySuboption) = myOption.ModelSuboptions
        Dim siblingIndex As Integer = mytases.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)

        btnNextSubopt.Enabled = (siblingIndex < mytases.Count - 1)
        btnNextSubopt2.Enabled = (siblingIndex < mytases.Count - 1)

        Return btnNextSubopt.Enabled
    End Function

    ''' <summary>
    ''' Previous is enabled for any position after the first, on both twin buttons.
    ''' </summary>
    Private Function ManagePrevSuboptButton() As Boolean
        Dim siblingIndex As Integer = myOption.ModelSuboptions.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)
        btnPrevSubopt.Enabled = siblingIndex > 0
        btnPrevSubopt2.Enabled = siblingIndex > 0

        Return btnPrevSubopt.Enabled
    End Function

#End Region

#Region " Tooltips "

    ''' <summary>
    ''' Starts from a generic text naming the option and replaces it with the next suboption's ID
    ''' and option when one exists. The same text goes on both buttons and is returned.
    ''' </summary>
    Private Function ManageNextSuboptBtnTooltip() As String
        Dim mytases As IReadOnlyList(Of ModelTechnologySuboption) = myOption.ModelSuboptions
        Dim siblingIndex As Integer = mytases.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)

        Dim ttStr As String = "Move to next suboption of " & myOption.StringID & " (Ctrl+N)"

        If siblingIndex < mytases.Count - 1 Then
            Dim oth As ModelTechnologySuboption = mytases(siblingIndex + 1)
            ttStr = "Move to suboption " & oth.StringID & " of " & oth.Option.StringID & " (Ctrl+N)"
        End If

        toolTip.SetToolTip(btnNextSubopt, ttStr)
        toolTip.SetToolTip(btnNextSubopt2, ttStr)

        Return ttStr
    End Function

    ''' <summary>
    ''' Same scheme as the next tooltip, using the preceding suboption when the current one is not
    ''' first.
    ''' </summary>
    Private Function ManagePrevSuboptBtnTooltip() As String
        Dim mytases As IReadOnlyList(Of ModelTechnologySuboption) = myOption.ModelSuboptions
        Dim siblingIndex As Integer = mytases.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)

        Dim ttStr As String = "Move to previous suboption of " & myOption.StringID & " (Ctrl+P)"

        If siblingIndex > 0 Then
            Dim oth As ModelTechnologySuboption = mytases(siblingIndex - 1)
            ttStr = "Move to suboption " & oth.StringID & " of " & oth.Option.StringID & " (Ctrl+P)"
        End If

        toolTip.SetToolTip(btnPrevSubopt, ttStr)
        toolTip.SetToolTip(btnPrevSubopt2, ttStr)

        Return ttStr
    End Function

#End Region

#End Region

#Region " Next/Prev Opt Buttons "

#Region " Opt Siblings "

    ''' <summary>
    ''' Option navigation uses the model's shared or local option list, chosen by _shared. The
    ''' shared list is wrapped in a ListBaseView so it can be searched as ModelTechnologyOption
    ''' items.
    ''' </summary>
    Private Function ManageNextOptButton() As Boolean
        Dim mytcs As IReadOnlyList(Of ModelTechnologyOption) = Nothing
        If _shared Then
            mytcs = New ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
        Else
            mytcs = myModel.LocalTechnologyOptions
        End If
        Dim optionIndex As Integer = mytcs.IndexOf(myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).Instance)

        btnNextOpt.Enabled = (optionIndex < mytcs.Count - 1)
        btnNextOpt2.Enabled = (optionIndex < mytcs.Count - 1)

        Return btnNextOpt.Enabled
    End Function

    ''' <summary>
    ''' Same list choice as ManageNextOptButton; previous is enabled for any position after the
    ''' first.
    ''' </summary>
    Private Function ManagePrevOptButton() As Boolean
        Dim mytcs As IReadOnlyList(Of ModelTechnologyOption) = Nothing
        If _shared Then
            mytcs = New ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
        Else
            mytcs = myModel.LocalTechnologyOptions
        End If
        Dim optionIndex As Integer = mytcs.IndexOf(myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).Instance)
        btnPrevOpt.Enabled = optionIndex > 0
        btnPrevOpt2.Enabled = optionIndex > 0

        Return btnPrevOpt.Enabled
    End Function

#End Region

#Region " Tooltips "

    ''' <summary>
    ''' interp puts the word "shared" into the text when shared options are being browsed.
    ''' </summary>
    Private Function ManageNextOptBtnTooltip() As String
        Dim mytcs As IReadOnlyList(Of ModelTechnologyOption) = Nothing
        Dim interp As String = If(_shared, "shared", String.Empty)
        If _shared Then
            mytcs = New ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
        Else
            mytcs = myModel.LocalTechnologyOptions
        End If
        Dim optionIndex As Integer = mytcs.IndexOf(myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).Instance)

        Dim ttStr As String = "Move to next " & interp & " option of " & myModel.StringID & " (Ctrl+Alt+N)"

        If optionIndex < mytcs.Count - 1 Then
            Dim oth As ModelTechnologyOption = mytcs(optionIndex + 1)
            ttStr = "Move to " & interp & " option " & oth.StringID & " of " & myModel.StringID & " (Ctrl+Alt+N)"
        End If

        toolTip.SetToolTip(btnNextOpt, ttStr)
        toolTip.SetToolTip(btnNextOpt2, ttStr)

        Return ttStr
    End Function

    ''' <summary>
    ''' Built like the next-option tooltip, naming the preceding option when the current one is not
    ''' first.
    ''' </summary>
    Private Function ManagePrevOptBtnTooltip() As String
        Dim mytcs As IReadOnlyList(Of ModelTechnologyOption) = Nothing
        Dim interp As String = If(_shared, "shared", String.Empty)
        If _shared Then
            mytcs = New ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
        Else
            mytcs = myModel.LocalTechnologyOptions
        End If
        Dim optionIndex As Integer = mytcs.IndexOf(myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).Instance)

        Dim ttStr As String = "Move to previous " & interp & " option of " & myModel.StringID & " (Ctrl+Alt+P)"

        If optionIndex > 0 Then
            Dim oth As ModelTechnologyOption = mytcs(optionIndex - 1)
            ttStr = "Move to " & interp & " option " & oth.StringID & " of " & myModel.StringID & " (Ctrl+Alt+P)"
        End If

        toolTip.SetToolTip(btnPrevOpt, ttStr)
        toolTip.SetToolTip(btnPrevOpt2, ttStr)

        Return ttStr
    End Function

#End Region

#End Region

#Region " Nav Clicks "

#Region " Prev/Next Subopt Btn Clicks "

    ''' <summary>
    ''' Steps to the previous suboption of the same option and does nothing at the first position.
    ''' </summary>
    Private Sub btnPrevSubopt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevSubopt.Click, btnPrevSubopt2.Click
        Dim mytases As IReadOnlyList(Of ModelTechnologySuboption) = myOption.ModelSuboptions
        Dim siblingIndex As Integer = mytases.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)
        If siblingIndex <= 0 Then Return

        SetSuboption(mytases(siblingIndex - 1))
    End Sub

    ''' <summary>
    ''' Steps to the next suboption and does nothing at the last position.
    ''' </summary>
    Private Sub btnNextSubopt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNextSubopt.Click, btnNextSubopt2.Click
        Dim mytases As IReadOnlyList(Of ModelTechnologySuboption) = myOption.ModelSuboptions
        Dim siblingIndex As Integer = mytases.IndexOf(mySuboption, ReferenceEqualityComparer(Of ModelTechnologySuboption).Instance)
        If siblingIndex >= mytases.Count - 1 Then Return

        SetSuboption(mytases(siblingIndex + 1))
    End Sub

#End Region

#Region " Prev/Next Opt Btn Clicks "

    ''' <summary>
    ''' Moves to the previous option and picks its suboption with the same StringID, compared
    ''' case-insensitively in the current culture, or else the one at the same position. It makes no
    ''' change when already at the first option or when the previous option has no suboptions.
    ''' </summary>
    Private Sub btnPrevOpt_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrevOpt.Click, btnPrevOpt2.Click
        Dim myases As IReadOnlyList(Of TechnologySuboption) = myOption.Suboptions
        ' Position of the current suboption in the old option, kept for the fallback below.
        Dim siblingIndexOfAse As Integer = myases.IndexOf(mySuboption, ReferenceEqualityComparer(Of TechnologySuboption).Instance)

        Dim mytcs As IReadOnlyList(Of ModelTechnologyOption) = Nothing
        If _shared Then
            mytcs = New ListBaseView(Of SharedModelTechnologyOption, ModelTechnologyOption)(myModel.SharedTechnologyOptions)
        Else
            mytcs = myModel.LocalTechnologyOptions
        End If
        Dim optionIndex As Integer = mytcs.IndexOf(myOption, ReferenceEqualityComparer(Of ModelTechnologyOption).Instance)
        If optionIndex <= 0 Then Return
        If mytcs(optionIndex - 1).Suboptions.Count = 0 Then Return

        ' myOption is switched before the lookup, so the name search and SetSuboption both work on
        ' the new option.
        myOption = mytcs(optionIndex - 1)

        myases = myOption.Suboptions

        Dim i As Integer = 0
        ' When no StringID matches, the For loop finishes with i equal to the count, which the
        ' test below treats as not found.
        For i = 0 To myases.Count - 1
            If myases(i).StringID.Equals(mySuboption.StringID, StringComparison.CurrentCultureIgnoreCase) Then Exit For
        Next

        ' With no name match, keep the old position clamped into the new option's range. For
        ' example, old index 3 with a new option of 2 suboptions gives 1.
        If i = myases.Count Then
            siblingIndexOfAse = Math.Min(myOption.Suboptions.Count - 1, siblingIndexOfAse)
            siblingIndexOfAse = Math.Max(siblingIndexOfAse, 0)
        Else
            siblingIndexOfAse = i
        End If

        ' The chosen index is applied to the new option's ModelSuboptions list.
        SetSuboption(myOption.ModelSuboptions(siblingIndexOfAse))
    End Sub

#End Region

#End Region

#End Region

End Class
