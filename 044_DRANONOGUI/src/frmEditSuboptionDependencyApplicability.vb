Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Util
Imports C1.Win.C1FlexGrid

Public Class frmEditSuboptionDependencyApplicability
    Inherits DRANONO.GUI.TMOForm

    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
    Public Sub New(ByVal sod As SuboptionDependency, ByVal utils As Utilities)
        MyBase.New(Nothing, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mySOD = sod
    End Sub

    ''' <summary>The SOD whose applicability we're editing</summary>
    Protected WithEvents mySOD As SuboptionDependency

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        'set up the list
        ResetApplicabilityChecks()

        'set up the form
        MyBase.Size = New Size(400, 500)

        'setup the parent form - no need to allow edit
        Me.tsbEditCut.Visible = False
        Me.tsbEditCopy.Visible = False
        Me.tsbEditPaste.Visible = False
        Me.tsbFileNew.Visible = False
        Me.tsbFileOpen.Visible = False
        Me.tsbFilePrint.Visible = False
        Me.tssEditItems.Visible = False

        Me.Text = "Applicability of " & Common.Util.UtilFuncs.EachWordUpper(mySOD.TypeName) & """" & mySOD.StringID & """"

    End Sub


    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)


        ' Detach so the SOD stops calling back into the closed form.
        RemoveHandler mySOD.ChangedPeriodResponseData, AddressOf mySOD_ChangedPeriodResponseData
        RemoveHandler mySOD.BulkPeriodResponseDataChange, AddressOf mySOD_BulkPeriodResponseDataChange

    End Sub

    ''' <summary>
    ''' A period counts as applied only when its relative importance is nonzero.
    ''' </summary>
    Private Function IsApplied(ByVal inRange As DateRange) As Boolean
        Return (mySOD.PeriodResponseData(inRange).RelativeImportance <> 0)
    End Function

    Private Sub gridApplicability_AfterEdit(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.RowColEventArgs) Handles gridApplicability.AfterEdit
        ' Ignore edits to the fixed header row or column, and indices outside the grid.
        If (e.Row >= gridApplicability.Rows.Fixed) AndAlso (e.Col >= gridApplicability.Cols.Fixed) AndAlso (e.Row < gridApplicability.Rows.Count) AndAlso (e.Col < gridApplicability.Cols.Count) Then

            'get info
            Dim thisRow As Row = gridApplicability.Rows(e.Row)
            Dim thisRange As DateRange = thisRow.UserData
            ' A checked box restores the SOD's overall RelativeImportance; an unchecked box writes
            ' 0, which IsApplied reads as not applied.
            Dim isApp As Boolean = thisRow("Applicability")

            'set on the parameter
            mySOD.PeriodRelativeImportance(thisRange) = If(isApp, mySOD.RelativeImportance, 0)

        End If
    End Sub

    ''' <summary>
    ''' Only an added or removed value, or a changed relative importance, is forwarded as a
    ''' whole-set change; any change rebuilds the list.
    ''' </summary>
    Private Sub mySOD_ChangedPeriodResponseData(ByVal sender As ResponseFunction, ByVal args As Common.Events.ModifiedDependentValueWithUndoEventArgs(Of DateRange, ResponseData))

        'changes to a single value have to be registered as a set change for refresh and dirty flag purposes
        If (args.OldValue Is Nothing AndAlso args.NewValue IsNot Nothing) OrElse
            (args.NewValue Is Nothing AndAlso args.OldValue IsNot Nothing) OrElse
            (args.OldValue.RelativeImportance <> args.NewValue.RelativeImportance) Then
            Me.entity_ChangedProp_ForAll(mySOD, args)
        End If

        ResetApplicabilityChecks()

    End Sub

    Private Sub mySOD_BulkPeriodResponseDataChange(ByVal sender As ResponseFunction, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of IReadOnlyDateRangeMap(Of ResponseData))) Handles mySOD.BulkPeriodResponseDataChange

        'reset the list view
        ResetApplicabilityChecks()
    End Sub

    ''' <summary>
    ''' Rebuilds one row per active timeframe from the provider. SOD handlers are detached during
    ''' the rebuild and reattached in Finally, so they come back even if filling throws.
    ''' </summary>
    Private Sub ResetApplicabilityChecks()

        'get all the active timeframes
        Dim allTFRanges As Common.Collections.IReadOnlySortedIndexSet(Of DateRange) = mySOD.TimeframeProvider.EnumerateTimeframeRanges

        'turn off events
        RemoveHandler mySOD.ChangedPeriodResponseData, AddressOf mySOD_ChangedPeriodResponseData
        RemoveHandler mySOD.BulkPeriodResponseDataChange, AddressOf mySOD_BulkPeriodResponseDataChange

        gridApplicability.BeginUpdate()
        Try

            'size the list to the right number of rows
            With gridApplicability.Rows
                ' Example: 5 timeframes plus 1 fixed header row gives 6 rows, and rows 1 to 5 map
                ' to ranges 0 to 4. With no timeframes, only the header remains.
                .Count = allTFRanges.Count + .Fixed

                'fill in the list
                Dim rangeIdx As Integer = 0
                For rowIdx As Integer = .Fixed To .Count - 1
                    Dim thisRange As DateRange = allTFRanges.Item(rangeIdx)
                    .Item(rowIdx).Item(0) = thisRange.Lower
                    .Item(rowIdx).Item(1) = IsApplied(thisRange)
                    ' AfterEdit reads this DateRange back to know which period the row is.
                    .Item(rowIdx).UserData = thisRange
                    rangeIdx += 1
                Next
            End With

        Finally

            'turn events back on
            gridApplicability.EndUpdate()
            AddHandler mySOD.ChangedPeriodResponseData, AddressOf mySOD_ChangedPeriodResponseData
            AddHandler mySOD.BulkPeriodResponseDataChange, AddressOf mySOD_BulkPeriodResponseDataChange
        End Try

    End Sub

End Class
