' Context-menu actions and navigation for a suboption editor form whose three constraint-effect
' grids (implementation, sustainment, salvage) sit on tabs of tcConEffs. The tab that is showing
' picks the grid. EffectSub, UsabilityFunc, EffectType and DefaultEffect then turn that grid into
' a setter delegate, a cell predicate, a label and a default value, and these go to the shared
' fill and clear routines. cmsConFill_Opening enables menu items from the cell under the mouse and
' stores that cell in _strikeCell; the fill-down routine reads it, and each constraint click
' handler resets it afterwards. The rest of the file moves the form between neighbouring
' suboptions and options through buttons, tooltips and Ctrl/Ctrl+Alt shortcuts, all of which end
' in SetSuboption, which rewires bindings and listeners and refreshes the view.
Imports Common.Util.UtilFuncs
Imports Common
Imports Common.Collections
Imports Common.Logging
Imports C1Common.FlexGrid.UtilFuncs
Imports Common.Tuples
Imports Common.Tuples.UtilFuncs
Imports Common.Events
Imports Common.Entities
Imports Common.Identified
Imports Common.Undoing

Partial Public Class frmEditSOSTechnologySuboption
    Inherits TMOSOSForm

#Region "Context Menu Stuff"

    ''' <summary>
    ''' Fills a constraint effects grid downwards from the current cell, incrementing the usability row
    ''' </summary>
    Private Sub FillConEffDownStraight( _
                                    ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                                    ByVal effType As String, _
                                    ByVal usableFunc As BinaryFunction(Of Boolean, Integer, Integer), _
                                    ByVal effSub As NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double), _
                                    Optional ByVal undos As IUndoPack = Nothing)

        ' The column comes from the cell recorded when the context menu opened, if there is one,
        ' and otherwise from the grid's cursor. The tuple was built as (row, col), so Second is
        ' the column.
        Dim col As Integer = fromGrid.Col
        If Not _strikeCell Is Nothing Then col = _strikeCell.Second

        ' A column whose use date is DateTime.MinValue is handled by the row-based fill. Any
        ' column that yields a real date is handled by the selection-based fill.
        If GetUseDate(fromGrid, col) = DateTime.MinValue Then
            FillConEffRowDownStraight(fromGrid, effType, usableFunc, effSub, undos)
        Else
            FillConEffSelectionDownStraight(fromGrid, effType, usableFunc, effSub, undos)
        End If

    End Sub

    ''' <summary>
    ''' Writes defVal through effSub into every usable cell of the selected constraint's effect
    ''' grid. All the writes go into one undo pack, so a single undo reverts the whole clear.
    ''' </summary>
    Private Sub ClearConEffs( _
                        ByVal fromGrid As C1.Win.C1FlexGrid.C1FlexGrid, _
                        ByVal effType As String, _
                        ByVal usableFunc As BinaryFunction(Of Boolean, Integer, Integer), _
                        ByVal effSub As NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double), _
                        ByVal defVal As Double, _
                        Optional ByVal undos As IUndoPack = Nothing)

        Dim con As SOSConstraint = GetSelectedConstraint()

        ' Without a selected constraint, or when the suboption has no effect matrix for it, there
        ' is nothing to clear.
        If con Is Nothing OrElse _
           mySuboption.ConstraintEffects(con) Is Nothing Then
            Return
        End If

        Dim canVals As IReadOnlySortedIndexSet(Of DateTime) = mySOS.EnumerateTimeframe()

        ' The data area starts after the fixed header rows and columns. Grid coordinates are
        ' turned back into timeframe indices by subtracting these offsets.
        Dim rows As Integer = fromGrid.Rows.Fixed
        Dim cols As Integer = fromGrid.Cols.Fixed
        ' A pack made here is named after the effect type, the suboption and the constraint. A
        ' caller that passes its own pack can fold the clear into a larger undoable action.
        If undos Is Nothing Then undos = New UndoPack("Clear " & effType & " effects of " & mySuboption.GetTypeAndIDString(True) & " on " & con.GetTypeAndIDString() & ".")
        ' The grid is walked as a square with one row and one column per timeframe entry. The row
        ' picks the first DateTime and the column picks the second. Example: with 1 fixed row, 1
        ' fixed column and 3 dates, r and c each run from 1 to 3, and cell (2,3) is written with
        ' canVals(1) and canVals(2).
        For r As Integer = rows To rows + canVals.Count - 1
            For c As Integer = cols To cols + canVals.Count - 1
                ' The usability predicate skips cells that do not take an effect, so those cells
                ' keep their current values.
                If usableFunc(r, c) Then effSub(con, canVals(r - rows), canVals(c - cols), undos, defVal)
            Next
        Next


    End Sub

    ''' <summary>
    ''' Fills right from the current cell of the visible constraint grid. The undo pack is left as
    ''' Nothing so the fill routine can supply its own.
    ''' </summary>
    Private Sub cmsItemConFillRight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillRight.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffRight(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr), Nothing)

        ' Clearing the recorded cell stops a later fill started from the keyboard or code from
        ' reusing the mouse position captured when this menu opened.
        _strikeCell = Nothing

    End Sub


    Private Sub cmsItemConFillLeft_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillLeft.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffLeft(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr), Nothing)

        _strikeCell = Nothing

    End Sub


    Private Sub cmsItemConFillBoth_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillBoth.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffBoth(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr), Nothing)

        _strikeCell = Nothing

    End Sub


    Private Sub cmsItemConFillDownOffset_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillDownOffset.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffDownOffset(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr), Nothing)

        _strikeCell = Nothing

    End Sub


    ''' <summary>
    ''' The only handler that relies on _strikeCell before clearing it, because
    ''' FillConEffDownStraight reads the recorded column.
    ''' </summary>
    Private Sub cmsItemConFillDownStraight_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillDownStraight.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        FillConEffDownStraight(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr))

        _strikeCell = Nothing

    End Sub


    ''' <summary>
    ''' The clear only runs for a selected constraint that has an effect matrix. _strikeCell is
    ''' reset only when the clear actually happens.
    ''' </summary>
    Private Sub cmsItemConFillClear_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConFillClear.Click

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        Dim con As SOSConstraint = GetSelectedConstraint()
        If Not con Is Nothing AndAlso Not mySuboption.ConstraintEffects(con) Is Nothing Then
            ' The default value comes from the constraint's effect matrix for the same grid. The
            ' clear therefore restores the default rather than writing zero.
            ClearConEffs(gr, EffectType(gr), UsabilityFunc(gr), EffectSub(gr), DefaultEffect(gr))

            _strikeCell = Nothing
        End If

    End Sub


    ''' <summary>
    ''' Maps the selected tab of tcConEffs to its grid. It returns Nothing when the selected tab is
    ''' not one of the three effect tabs.
    ''' </summary>
    Private Function GetCurrentConGrid() As C1.Win.C1FlexGrid.C1FlexGrid

        Dim currTP As TabPage = tcConEffs.SelectedTab
        If currTP Is tpImplEffs Then Return gridConImplEffs
        If currTP Is tpSustEffs Then Return gridConSustEffs
        If currTP Is tpSalvEffs Then Return gridConSalvEffs
        Return Nothing

    End Function


#Region "Constraint Setting Things"

    ''' <summary>
    ''' Wraps the matching Set…Effect method in the five-argument delegate used by the fill and
    ''' clear routines. Each of the three grids has its own setter, and any other grid gets Nothing.
    ''' </summary>
    Private Function EffectSub(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double)

        If forGrid Is gridConImplEffs Then Return New NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double)(AddressOf SetConImplEffect)
        If forGrid Is gridConSustEffs Then Return New NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double)(AddressOf SetConSustEffect)
        If forGrid Is gridConSalvEffs Then Return New NArySub(Of Constraint, DateTime, DateTime, IUndoPack, Double)(AddressOf SetConSalvEffect)
        Return Nothing

    End Function


    ''' <summary>
    ''' Returns the per-grid predicate that says whether a (row, col) cell may hold an effect. The
    ''' AddressOf target converts implicitly to the BinaryFunction delegate.
    ''' </summary>
    Private Function UsabilityFunc(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As BinaryFunction(Of Boolean, Integer, Integer)

        If forGrid Is gridConImplEffs Then Return AddressOf IsUsableConImplEffectCell
        If forGrid Is gridConSustEffs Then Return AddressOf IsUsableConSustEffectCell
        If forGrid Is gridConSalvEffs Then Return AddressOf IsUsableConSalvEffectCell
        Return Nothing

    End Function


    ''' <summary>
    ''' Lower-case label of the effect kind. It only feeds the description text of undo packs.
    ''' </summary>
    Private Function EffectType(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As String

        If forGrid Is gridConImplEffs Then Return "implementation"
        If forGrid Is gridConSustEffs Then Return "sustainment"
        If forGrid Is gridConSalvEffs Then Return "salvage"
        Return Nothing

    End Function


    ''' <summary>
    ''' Returns -1 when there is no selected constraint, when the suboption has no effect matrix for
    ''' it, or when the grid is not one of the three effect grids. Otherwise it returns the matrix's
    ''' default for the grid's effect kind.
    ''' </summary>
    Private Function DefaultEffect(ByVal forGrid As C1.Win.C1FlexGrid.C1FlexGrid) As Double

        Dim con As SOSConstraint = GetSelectedConstraint()
        If con Is Nothing Then Return -1
        Dim eMatr As TechnologySuboption.EffectMatrix(Of Constraint, Double) = mySuboption.ConstraintEffects(con)
        If eMatr Is Nothing Then Return -1
        If forGrid Is gridConImplEffs Then Return eMatr.DefaultImplementationEffect
        If forGrid Is gridConSustEffs Then Return eMatr.DefaultSustainmentEffect
        If forGrid Is gridConSalvEffs Then Return eMatr.DefaultSalvageEffect
        Return -1

    End Function

#End Region


    ''' <summary>
    ''' Runs just before the constraint context menu shows. It enables each fill and copy item from
    ''' the mouse cell, the grid selection and whether the suboption affects the selected
    ''' constraint. It also stores the mouse cell for the fill handlers.
    ''' </summary>
    Private Sub cmsConFill_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmsConFill.Opening

        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        Dim con As SOSConstraint = GetSelectedConstraint()
        Dim eff As Boolean = Not con Is Nothing AndAlso mySuboption.EffectsConstraint(con)
        Dim useFunc As BinaryFunction(Of Boolean, Integer, Integer) = UsabilityFunc(gr)

        Dim row As Integer = gr.MouseRow
        Dim col As Integer = gr.MouseCol
        Dim rows As Integer = gr.Rows.Fixed
        Dim sel As C1.Win.C1FlexGrid.CellRange = gr.Selection

        ' A selection that spans more than one row or column disables the single-cell fills
        ' (right, left, both).
        Dim selMultRows As Boolean = sel.r1 <> sel.r2
        Dim selMultCols As Boolean = sel.c1 <> sel.c2
        Dim selMultRC As Boolean = selMultRows OrElse selMultCols

        Dim currUsable As Boolean = useFunc(row, col)
        ' The "DateNoBind" column is treated specially: a click there makes the downward fills
        ' available even when the cell itself is not usable.
        Dim onlyUsability As Boolean = col = gr.Cols("DateNoBind").Index
        Dim atRightEdge As Boolean = col = gr.Cols.Count - 1
        Dim atBottomEdge As Boolean = row = gr.Rows.Count - 1
        ' The neighbour cells to the left and right decide whether a sideways fill has anywhere to
        ' go.
        Dim fillLeft As Boolean = useFunc(row, col - 1)
        Dim fillRight As Boolean = useFunc(row, col + 1)
        ' Down-offset is possible when the cell below is usable, or when the click is in the
        ' DateNoBind column. In both cases the mouse must not be on the last row.
        Dim fillDownOffset As Boolean = (useFunc(row + 1, col) OrElse onlyUsability) AndAlso Not atBottomEdge

        cmsItemConFillRight.Enabled = eff AndAlso Not selMultRC AndAlso currUsable AndAlso fillRight
        cmsItemConFillLeft.Enabled = eff AndAlso Not selMultRC AndAlso currUsable AndAlso fillLeft
        cmsItemConFillBoth.Enabled = eff AndAlso Not selMultRC AndAlso currUsable AndAlso (fillLeft OrElse fillRight)
        ' AndAlso binds tighter than OrElse, so this reads as eff AndAlso (normal case OrElse
        ' DateNoBind case). Example: the mouse is in DateNoBind on row 2 of a 5-row grid with 1
        ' fixed row. The second branch holds because 2 is not the last row (4) and 2 >= 1, so the
        ' item is enabled even when the cell is not usable.
        cmsItemConFillDownStraight.Enabled = eff AndAlso ((onlyUsability OrElse Not selMultRC) AndAlso currUsable AndAlso fillDownOffset OrElse onlyUsability AndAlso Not atBottomEdge AndAlso row >= rows)
        cmsItemConFillDownOffset.Enabled = eff AndAlso (onlyUsability OrElse Not selMultRC) AndAlso (currUsable OrElse onlyUsability) AndAlso Not atRightEdge AndAlso Not atBottomEdge
        ' The combined items are only offered when both of their steps are available.
        cmsItemConFillRightThenDownOffset.Enabled = cmsItemConFillRight.Enabled AndAlso cmsItemConFillDownOffset.Enabled
        cmsItemConFillRightThenDownStraight.Enabled = cmsItemConFillRight.Enabled AndAlso cmsItemConFillDownStraight.Enabled
        cmsItemResRngClear.Enabled = eff

        ' A selection with any negative bound is treated as no selection, and copying is disabled.
        Dim selNeg As Boolean = sel.c1 < 0 OrElse sel.c2 < 0 OrElse sel.r1 < 0 OrElse sel.r2 < 0
        cmsItemConCopyWithHead.Enabled = eff AndAlso Not selNeg
        cmsItemConCopyWithoutHead.Enabled = eff AndAlso Not selNeg

        ' Stored as (row, col); FillConEffDownStraight later reads the column from Second.
        _strikeCell = MakeTuple(row, col)

    End Sub


#End Region


    ''' <summary>
    ''' Enables both "next suboption" buttons while the current suboption is not the last one in its
    ''' option, and returns that state. Example: with 3 suboptions and index 2, 2 &lt; 2 is false,
    ''' so both buttons are disabled.
    ''' </summary>
    Private Function ManageNextSuboptButton() As Boolean
        Dim subopts As IReadOnlyList(Of SOSTechnologySuboption) = myOption.SOSSuboptions

        ' The comparer matches suboptions by their unique identity.
        Dim index As Integer = subopts.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)

        btnNextSubopt.Enabled = (index < subopts.Count - 1)
        btnNextSubopt2.Enabled = (index < subopts.Count - 1)
        Return btnNextSubopt.Enabled
    End Function

    ''' <summary>
    ''' Same as the next-button logic in reverse: the buttons are enabled only when the current
    ''' suboption has a predecessor (index &gt; 0).
    ''' </summary>
    Private Function ManagePrevSuboptButton() As Boolean
        Dim index As Integer = myOption.SOSSuboptions.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)

        btnPrevSubopt.Enabled = (index > 0)
        btnPrevSubopt2.Enabled = (index > 0)
        Return btnPrevSubopt.Enabled
    End Function

    ''' <summary>
    ''' Builds the tooltip for both "next suboption" buttons. When a next suboption exists, the
    ''' tooltip names it and its option; otherwise the generic text naming the current option stays.
    ''' The text is returned as well as applied.
    ''' </summary>
    Private Function ManageNextSuboptBtnTooltip() As String
        Dim subopts As IReadOnlyList(Of SOSTechnologySuboption) = myOption.SOSSuboptions

        Dim index As Integer = subopts.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)

        Dim tooltip As String = "Move to next suboption of " + myOption.StringID + " (Ctrl+N)"


        If index < subopts.Count - 1 Then
            Dim nextSubOpt As SOSTechnologySuboption = subopts(index + 1)
            tooltip = "Move to suboption " + nextSubOpt.StringID + " of " + nextSubOpt.Option.StringID + " (Ctrl+N)"
        End If
        Me.toolTip.SetToolTip(btnNextSubopt, tooltip)
        Me.toolTip.SetToolTip(btnNextSubopt2, tooltip)
        Return tooltip
    End Function

    ''' <summary>
    ''' Mirror of the next-suboption tooltip, naming the previous suboption when index &gt; 0.
    ''' </summary>
    Private Function ManagePrevSuboptBtnTooltip() As String
        Dim subopts As IReadOnlyList(Of SOSTechnologySuboption) = myOption.SOSSuboptions

        Dim index As Integer = subopts.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)

        Dim tooltip As String = "Move to previous suboption of " + myOption.StringID + " (Ctrl+P)"


        If index > 0 Then
            Dim prevSubOpt As SOSTechnologySuboption = subopts(index - 1)
            tooltip = "Move to suboption " + prevSubOpt.StringID + " of " + prevSubOpt.Option.StringID + " (Ctrl+P)"
        End If
        Me.toolTip.SetToolTip(btnPrevSubopt, tooltip)
        Me.toolTip.SetToolTip(btnPrevSubopt2, tooltip)
        Return tooltip
    End Function

    ''' <summary>
    ''' Enables both "next option" buttons while the current option is not the last of
    ''' mySOS.TechnologyOptions. It does not check whether that option has suboptions;
    ''' btnNextOpt_Click checks that.
    ''' </summary>
    Private Function ManageNextOptButton() As Boolean
        Dim opts As IReadOnlyList(Of SOSTechnologyOption) = mySOS.TechnologyOptions

        Dim index As Integer = opts.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)

        btnNextOpt.Enabled = (index < opts.Count - 1)
        btnNextOpt2.Enabled = (index < opts.Count - 1)
        Return btnNextOpt.Enabled
    End Function

    Private Function ManagePrevOptButton() As Boolean
        Dim index As Integer = mySOS.TechnologyOptions.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)

        btnPrevOpt.Enabled = (index > 0)
        btnPrevOpt2.Enabled = (index > 0)
        Return btnPrevOpt.Enabled
    End Function

    ''' <summary>
    ''' The tooltip names the next option when there is one, and otherwise keeps the generic text
    ''' naming mySOS.
    ''' </summary>
    Private Function ManageNextOptBtnTooltip() As String
        Dim opts As IReadOnlyList(Of SOSTechnologyOption) = mySOS.TechnologyOptions

        Dim index As Integer = opts.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)

        Dim tooltip As String = "Move to next option of " + mySOS.StringID + " (Ctrl+Alt+N)"

        If index < opts.Count - 1 Then
            Dim nextOpt As SOSTechnologyOption = opts(index + 1)
            tooltip = "Move to option " + nextOpt.StringID + " of " + mySOS.StringID + " (Ctrl+Alt+N)"
        End If

        Me.toolTip.SetToolTip(btnNextOpt, tooltip)
        Me.toolTip.SetToolTip(btnNextOpt2, tooltip)
        Return tooltip
    End Function

    Private Function ManagePrevOptBtnTooltip() As String
        Dim opts As IReadOnlyList(Of SOSTechnologyOption) = mySOS.TechnologyOptions

        Dim index As Integer = opts.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)

        Dim tooltip As String = "Move to previous option of " + mySOS.StringID + " (Ctrl+Alt+P)"

        If index > 0 Then
            Dim prevOpt As SOSTechnologyOption = opts(index - 1)
            tooltip = "Move to option " + prevOpt.StringID + " of " + mySOS.StringID + " (Ctrl+Alt+P)"
        End If

        Me.toolTip.SetToolTip(btnPrevOpt, tooltip)
        Me.toolTip.SetToolTip(btnPrevOpt2, tooltip)
        Return tooltip
    End Function

    ''' <summary>
    ''' Both previous-suboption buttons and Ctrl+P share this handler. Nothing happens at the first
    ''' suboption.
    ''' </summary>
    Private Sub btnPrevSubopt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevSubopt.Click, btnPrevSubopt2.Click
        Dim subopts As IReadOnlyList(Of SOSTechnologySuboption) = myOption.SOSSuboptions

        Dim index As Integer = subopts.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)


        If index > 0 Then SetSuboption(subopts(index - 1))
    End Sub

    ''' <summary>
    ''' Both next-suboption buttons and Ctrl+N share this handler. Nothing happens at the last
    ''' suboption.
    ''' </summary>
    Private Sub btnNextSubopt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextSubopt.Click, btnNextSubopt2.Click
        Dim subopts As IReadOnlyList(Of SOSTechnologySuboption) = myOption.SOSSuboptions

        Dim index As Integer = subopts.IndexOf(mySuboption, UniquelyIdentifiedComparer(Of SOSTechnologySuboption).INSTANCE)


        If index < subopts.Count - 1 Then SetSuboption(subopts(index + 1))
    End Sub

    ''' <summary>
    ''' Moves to the previous option and tries to land on the matching suboption there. The search
    ''' is case-insensitive on StringID; when no StringID matches, the old position is kept, clamped
    ''' to the new option's range.
    ''' </summary>
    Private Sub btnPrevOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevOpt.Click, btnPrevOpt2.Click
        Dim subopts As IReadOnlyKeyedCollection(Of System.Guid, TechnologySuboption) = myOption.Suboptions
        ' The current suboption's position is taken before myOption changes, so it can serve as
        ' the fallback index.
        Dim subIndx As Integer = CType(subopts, Common.Collections.IReadOnlyList(Of TechnologySuboption)).IndexOf(mySuboption, UniquelyIdentifiedComparer(Of TechnologySuboption).INSTANCE)

        Dim opts As IReadOnlyList(Of SOSTechnologyOption) = mySOS.TechnologyOptions
        Dim optIndex As Integer = opts.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)
        ' An option with no suboptions is not a valid target, so the click does nothing in that
        ' case.
        If optIndex > 0 AndAlso opts(optIndex - 1).Suboptions.Count > 0 Then
            myOption = opts(optIndex - 1)
            subopts = myOption.Suboptions
            Dim i As Integer = 0
            For i = 0 To subopts.Count - 1
                If subopts.Item(i).StringID.Equals(mySuboption.StringID, StringComparison.CurrentCultureIgnoreCase) Then
                    Exit For
                End If
            Next i
            ' A VB For loop that finishes without Exit For leaves i at subopts.Count, which marks
            ' "no StringID match". Example: the old index is 4 and the new option has 3 suboptions
            ' with no match, so Min(2, 4) = 2 is chosen. The Max step keeps the result at 0 or
            ' above.
            If i = subopts.Count Then
                subIndx = Math.Min(myOption.Suboptions.Count - 1, subIndx)
                subIndx = Math.Max(subIndx, 0)
            Else
                subIndx = i
            End If
            ' SetSuboption sets myOption again from the chosen suboption and refreshes the whole
            ' form.
            SetSuboption(myOption.SOSSuboptions(subIndx))
        End If
    End Sub

    ''' <summary>
    ''' Forward counterpart of btnPrevOpt_Click, with the same StringID matching and clamped-index
    ''' fallback.
    ''' </summary>
    Private Sub btnNextOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextOpt.Click, btnNextOpt2.Click
        Dim subopts As IReadOnlyKeyedCollection(Of System.Guid, TechnologySuboption) = myOption.Suboptions
        Dim subIndx As Integer = CType(subopts, Common.Collections.IReadOnlyList(Of TechnologySuboption)).IndexOf(mySuboption, UniquelyIdentifiedComparer(Of TechnologySuboption).INSTANCE)

        Dim opts As IReadOnlyList(Of SOSTechnologyOption) = mySOS.TechnologyOptions
        Dim optIndex As Integer = opts.IndexOf(myOption, UniquelyIdentifiedComparer(Of SOSTechnologyOption).INSTANCE)

        If optIndex < opts.Count - 1 AndAlso opts(optIndex + 1).Suboptions.Count > 0 Then
            myOption = opts(optIndex + 1)
            subopts = myOption.Suboptions
            Dim i As Integer = 0
            For i = 0 To subopts.Count - 1
                If subopts.Item(i).StringID.Equals(mySuboption.StringID, StringComparison.CurrentCultureIgnoreCase) Then
                    Exit For
                End If
            Next i
            If i = subopts.Count Then
                subIndx = Math.Min(myOption.Suboptions.Count - 1, subIndx)
                subIndx = Math.Max(subIndx, 0)
            Else
                subIndx = i
            End If
            SetSuboption(myOption.SOSSuboptions(subIndx))
        End If
    End Sub

#Region "Context Menus"


    ''' <summary>
    ''' Copies the visible constraint grid with its headers and then drops the recorded mouse cell.
    ''' </summary>
    Private Sub cmsItemConCopyWithHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConCopyWithHead.Click

        CopyGridData(GetCurrentConGrid(), C1.Win.C1FlexGrid.ClipboardCopyModeEnum.AllCellsWithHeaders)
        _strikeCell = Nothing
    End Sub

    Private Sub cmsItemConCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemConCopyWithoutHead.Click

        CopyGridData(GetCurrentConGrid(), C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)
        _strikeCell = Nothing
    End Sub

    ''' <summary>
    ''' The equation-modifier copies use a fixed grid and do not touch _strikeCell.
    ''' </summary>
    Private Sub cmsItemEqModCopyWithHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEqModCopyWithHead.Click
        CopyGridData(gridFuncEqMods, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.AllCellsWithHeaders)

    End Sub

    Private Sub cmsItemEqModCopyWithoutHead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmsItemEqModCopyWithoutHead.Click
        CopyGridData(gridFuncEqMods, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly)

    End Sub


#End Region

    ''' <summary>
    ''' Switches the form to another suboption. The order matters: the equation-modifier grid is
    ''' unbound and listeners are removed from the old suboption before mySuboption changes, so the
    ''' old suboption's events no longer reach the form. Listeners and bindings are added for the
    ''' new suboption only after the switch.
    ''' </summary>
    Private Sub SetSuboption(ByVal subOpt As SOSTechnologySuboption)
        UnbindEqModsGrid()
        RemoveSuboptionListeners(mySuboption)
        RemoveAllEqModListeners()

        ' The old suboption is kept so the change event can report both values.
        Dim oldSubOpt As SOSTechnologySuboption = mySuboption
        mySuboption = subOpt
        ' The option always follows the suboption's own parent, whatever the caller had in
        ' myOption.
        myOption = subOpt.SOSOption

        RebindEqModsGrid()
        AddSuboptionListeners(mySuboption)
        AddAllEqModListeners()

        SOSTechnologySuboptionBindingSource.DataSource = mySuboption
        SOSTechnologyOptionBindingSource.DataSource = myOption

        UpdateFunctionChecks()
        UpdateConstraintChecks()
        UpdateResourceChecks()

        gridProbs.Invalidate()

        ' Calling the selection-change handlers directly makes the constraint and resource panes
        ' reload for the new suboption without a real selection change.
        gridCons_SelChange(gridCons, EventArgs.Empty)
        gridRess_SelChange(gridRess, EventArgs.Empty)
        gridFuncs.Invalidate()

        SetAllEqModCellStyles()
        UpdateAllModFuncEffectCellStyles()
        ManageDelEqModButton()

        UpdateAllErrorIndicators(Nothing)

        ' Navigation buttons and tooltips are updated after mySuboption and myOption are set,
        ' because they look up the new positions.
        ManagePrevSuboptButton()
        ManageNextSuboptButton()

        ManagePrevSuboptBtnTooltip()
        ManageNextSuboptBtnTooltip()

        ManagePrevOptButton()
        ManageNextOptButton()

        ManagePrevOptBtnTooltip()
        ManageNextOptBtnTooltip()

        ResetConSalvEffectCellStyles()
        ResetConSustEffectCellStyles()

        ' Listeners receive the old and new suboption only after the form has been fully
        ' refreshed.
        RaiseEvent SelectionSuboptionChanged(Me, New ModifiedValueEventArgs(Of SOSTechnologySuboption)(oldSubOpt, mySuboption))
        ManageStatusLabelForSelection()
        ManageIsSelectedCheckBox()
    End Sub

    ''' <summary>
    ''' The suboption's own unselected state is checked first. The option's unselected state is
    ''' reported only when the suboption itself is selected. When both are selected, the status
    ''' strip is hidden and the progress bar is shown.
    ''' </summary>
    Private Sub ManageStatusLabelForSelection()
        If Not mySuboption.IsSelected Then
            ssMain.Visible = True
            ssMain.BackColor = System.Drawing.Color.LightPink
            sslStatus.Text = "The Suboption is Unselected"
            sslStatus.BackColor = System.Drawing.Color.LightPink
            sspbProgress.Visible = False
        ElseIf Not myOption.IsSelected Then
            ssMain.Visible = True
            ssMain.BackColor = System.Drawing.Color.LightPink
            sslStatus.Text = "The Suboption is Unselected via the Option"
            sslStatus.BackColor = System.Drawing.Color.LightPink
            sspbProgress.Visible = False
        Else
            ssMain.Visible = False
            ssMain.BackColor = SystemColors.Control
            sslStatus.BackColor = SystemColors.Control
            sspbProgress.Visible = True

        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Alt+N/P moves between options, and Ctrl+N/P moves between suboptions. The click
    ''' handlers are reused with a Nothing sender because they do not read it.
    ''' </summary>
    Private Sub me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control Then
            If e.Alt Then
                If e.KeyCode = Keys.N Then
                    btnNextOpt_Click(Nothing, e)
                ElseIf e.KeyCode = Keys.P Then
                    btnPrevOpt_Click(Nothing, e)
                End If
            Else
                If e.KeyCode = Keys.N Then
                    btnNextSubopt_Click(Nothing, e)
                ElseIf e.KeyCode = Keys.P Then
                    btnPrevSubopt_Click(Nothing, e)
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Double-clicking a StringID cell in a data row toggles whether the suboption affects that
    ''' constraint. The row test skips header rows and hits outside the rows.
    ''' </summary>
    Private Sub gridCons_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridCons.MouseDoubleClick
        Dim hti As C1.Win.C1FlexGrid.HitTestInfo = gridCons.HitTest(e.X, e.Y)

        If hti.Row >= gridCons.Rows.Fixed AndAlso hti.Row < gridCons.Rows.Count AndAlso hti.Column = gridCons.Cols("StringID").Index Then
            Dim con As Constraint = GetBoundRowItem(Of Constraint)(gridCons, hti.Row)
            mySuboption.EffectsConstraint(con) = Not mySuboption.EffectsConstraint(con)
        End If
    End Sub

    Private Sub gridRess_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridRess.MouseDoubleClick
    End Sub

    Private Sub gridFuncs_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridFuncs.MouseDoubleClick
    End Sub

    ''' <summary>
    ''' Fills right first; that handler also clears _strikeCell.
    ''' </summary>
    Private Sub cmsItemConFillRightThenDownOffset_Click(sender As System.Object, e As System.EventArgs) Handles cmsItemConFillRightThenDownOffset.Click
        cmsItemConFillRight_Click(Me.cmsItemResFillRight, e)

        ' Make a selection so the offset down will work.
        Dim gr As C1.Win.C1FlexGrid.C1FlexGrid = GetCurrentConGrid()
        Dim r As Integer = gr.Row
        Dim c As Integer = gr.Col
        Dim formerSel As C1.Win.C1FlexGrid.CellRange = gr.Selection
        ' The selection runs from the current cell to the last column, and the previous selection
        ' is restored after the down-offset fill.
        gr.Select(gr.GetCellRange(r, c, r, gr.Cols.Count - 1), False)
        cmsItemConFillDownOffset_Click(Me.cmsItemResCopyDownOffset, e)
        gr.Select(formerSel, False)

    End Sub

End Class
