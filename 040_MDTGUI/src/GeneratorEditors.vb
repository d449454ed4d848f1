' Two drop-down forms for editing generator settings in grids. ucEditStartProbs shows a spec's
' StartProbabilities list through ValueWrap rows that point into that list. Row adds and removes
' made in the grid are canceled and sent to the spec's list instead. Spec events only set dirty
' flags, and an Application.Idle handler rebuilds the grid and row captions from them.
' ucFuelTypeSelector lists the market's fuel types and records the clicked row before closing the
' drop-down.
Imports C1.Win.C1FlexGrid

Imports Common
Imports Common.Databinding
Imports Common.Events
Imports C1Common.FlexGrid
Imports Common.Util

Imports UtilFuncs = Common.Util.UtilFuncs

Public Class ucEditStartProbs
    Inherits C1.Win.C1Input.DropDownForm
    Private WithEvents myFBSpec As FossilGeneratorSpec


    ''' <summary>
    ''' Reads and writes one slot of the shared list by position. An index at or past the list's end
    ''' reads as -1 and ignores writes, which covers a new row that has not been inserted yet.
    ''' </summary>
    Private Class ValueWrap
        Private ReadOnly _col As IList(Of Double)
        Private _Index As Integer
        Public ReadOnly Property Index As Integer
            Get
                Return _Index
            End Get
        End Property
        Public Property Probability As Double
            Get
                If Index < _col.Count Then
                    Return _col(Index)
                End If
                Return -1
            End Get
            Set(ByVal value As Double)
                If Index < _col.Count Then
                    _col(Index) = value
                End If
            End Set
        End Property
        Public Sub New(col As IList(Of Double), index As Integer)
            _col = col
            _Index = index
        End Sub
    End Class

    Private WithEvents myValueWraps As New ObservableBindingList(Of ValueWrap)
    ''' <summary>
    ''' Both flags start True, so the first idle pass after loading fills the grid and its captions.
    ''' </summary>
    Private _needsReload As Boolean = True
    Private _needsCaptionReload As Boolean = True

    Public Property FossilGeneratorSpec As FossilGeneratorSpec
        Get
            Return myFBSpec
        End Get
        Set(value As FossilGeneratorSpec)
            ' Compares by reference, so assigning the same spec again does not force a reload. The
            ' reload waits for the next Idle event.
            If value IsNot myFBSpec Then
                myFBSpec = value
                _needsReload = True
            End If
        End Set
    End Property

    Public Sub GrabFocus()
        gridProbs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        gridProbs.DataSource = myValueWraps
        ' Subscribes to the static Idle event; it is removed again in both OnFormClosed and the
        ' Disposed handler.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        myFBSpec = Nothing
        myValueWraps = Nothing
        ' System.Windows.Forms.Application.Idle is static, so the handler must be removed or it keeps this form alive.
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    ''' <summary>
    ''' Several spec events between idle passes collapse into one rebuild. The DesignMode check
    ''' keeps the designer from touching live data.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        If Not DesignMode Then
            If _needsReload Then
                ReloadGrid()
                _needsReload = False
            End If
            If _needsCaptionReload Then
                ReloadRowCaptions()
                _needsCaptionReload = False
            End If
        End If
    End Sub

    Private Sub ReloadGrid()
        With gridProbs
            .BeginUpdate()
            myValueWraps.SuspendEvents()
            Try
                ' Detaches the grid from the list while it is cleared and refilled, so it does not
                ' react to each Add.
                .DataSource = GetType(ValueWrap)
                myValueWraps.Clear()
                ' Exit Try still runs the Finally block, so the grid is rebound to an empty list
                ' when there is no spec.
                If myFBSpec Is Nothing Then Exit Try
                With myFBSpec.StartProbabilities
                    For i As Integer = 0 To .Count - 1
                        ' Each wrap holds the spec's own list, so editing Probability writes
                        ' straight into the spec.
                        myValueWraps.Add(New ValueWrap(myFBSpec.StartProbabilities, i))
                    Next
                End With

            Finally
                gridProbs.DataSource = myValueWraps
                myValueWraps.ResumeEvents()
                .Cols(0).Caption = "Start Attempt"
                .Cols(1).Caption = "Probability"
                .EndUpdate()
            End Try
        End With
    End Sub

    Private Sub me_Dispose(sender As Object, e As EventArgs) Handles Me.Disposed
        myFBSpec = Nothing
        myValueWraps = Nothing
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub

    Private Sub gridProbs_GridChanged(sender As Object, e As C1.Win.C1FlexGrid.GridChangedEventArgs) Handles gridProbs.GridChanged
        ' Only structural changes renumber rows. Plain value edits leave the captions as they are.
        If e.GridChangedType = GridChangedTypeEnum.RowRemoved _
               OrElse e.GridChangedType = GridChangedTypeEnum.RowMoved _
               OrElse e.GridChangedType = GridChangedTypeEnum.RowAdded _
               OrElse e.GridChangedType = GridChangedTypeEnum.GridChanged _
               OrElse e.GridChangedType = GridChangedTypeEnum.LayoutChanged Then
            _needsCaptionReload = True
        End If
    End Sub

    Private Sub ReloadRowCaptions()
        With gridProbs.Rows
            ' The caption uses the grid row index, so with one fixed row the first data row gets
            ' ToOrdinal(1). Rows with no bound item get no caption.
            For row = .Fixed To .Count - 1
                With .Item(row)
                    If .DataSource IsNot Nothing Then
                        .Caption = ToOrdinal(row)
                    End If
                End With
            Next
        End With
    End Sub

#Region "spec"

    Private Sub myFBSpec_AddedStartProbability(sender As FossilGeneratorSpec, args As ModifiedListWithUndoEventArgs(Of Double)) Handles myFBSpec.AddedStartProbability
        _needsReload = True
    End Sub
    Private Sub myFBSpec_AddStartProbabilityCanceled(sender As FossilGeneratorSpec, args As ModifyListCanceledEventArgs(Of Double)) Handles myFBSpec.AddStartProbabilityCanceled
        _needsReload = True
    End Sub
    Private Sub myFBSpec_ChangedStartProbability(sender As FossilGeneratorSpec, args As ModifiedListValueWithUndoEventArgs(Of Double)) Handles myFBSpec.ChangedStartProbability
        ' Wraps read the list live, so a changed value only needs the column repainted, not a
        ' rebuild.
        gridProbs.Cols("Probability").Invalidate()
    End Sub
    Private Sub myFBSpec_RemoveStartProbabilityCanceled(sender As FossilGeneratorSpec, args As ModifyListCanceledEventArgs(Of Double)) Handles myFBSpec.RemoveStartProbabilityCanceled
        _needsReload = True
    End Sub
    Private Sub myFBSpec_MovedStartProbability(sender As FossilGeneratorSpec, args As MovedListItemWithUndoEventArgs(Of Double)) Handles myFBSpec.MovedStartProbability
        _needsReload = True
    End Sub
    Private Sub myFBSpec_MoveStartProbabilityCanceled(sender As FossilGeneratorSpec, args As MoveListItemCanceledEventArgs(Of Double)) Handles myFBSpec.MoveStartProbabilityCanceled
        _needsReload = True
    End Sub
    Private Sub myFBSpec_RemovedStartProbability(sender As FossilGeneratorSpec, args As ModifiedListWithUndoEventArgs(Of Double)) Handles myFBSpec.RemovedStartProbability
        _needsReload = True
    End Sub

#End Region
#Region "valuewraps"

    Private Sub myValueWraps_CreateNewItem(sender As Object, ByRef item As ValueWrap) Handles myValueWraps.CreateNewItem
        If myFBSpec IsNot Nothing Then
            ' The index equals the current Count, so this item reads -1 until a value is actually
            ' inserted at that slot.
            item = New ValueWrap(myFBSpec.StartProbabilities, myFBSpec.StartProbabilities.Count)
        End If
    End Sub
    Private Sub myValueWraps_AddingItem(sender As Object, args As ModifyingListEventArgs(Of ValueWrap)) Handles myValueWraps.AddingItem
        ' Canceling stops the binding list from adding the wrap itself. Instead the value goes
        ' into the spec's list, whose Added event then triggers a reload. Example: with 3 entries,
        ' adding at index 3 inserts 1; adding at index 1 copies the item's Probability.
        args.Cancel = True
        If myFBSpec IsNot Nothing Then
            Dim value As Double = If(args.Index >= myFBSpec.StartProbabilities.Count, 1, args.Item.Probability)
            myFBSpec.StartProbabilities.Insert(args.Index, value)
        End If
    End Sub
    Private Sub myValueWraps_RemovingItem(sender As Object, args As ModifyingListEventArgs(Of ValueWrap)) Handles myValueWraps.RemovingItem
        ' Removal also goes through the spec's list, and the resulting Removed event triggers the
        ' grid rebuild.
        args.Cancel = True
        If myFBSpec IsNot Nothing Then
            myFBSpec.StartProbabilities.RemoveAt(args.Index)
        End If
    End Sub

#End Region

    Private Sub me_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Commits any cell edit still open when the drop-down is shown or hidden.
        gridProbs.FinishEditing()
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

End Class

Public Class ucFuelTypeSelector
    Inherits C1.Win.C1Input.DropDownForm
    ''' <summary>
    ''' Holds the last clicked fuel type and stays Nothing until a data row is clicked.
    ''' </summary>
    Private _selFuelType As FuelType


    Public ReadOnly Property SelectedFuelType As FuelType
        Get
            Return _selFuelType
        End Get
    End Property

    Public Sub GrabFocus()
        gridFuelTypes.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            ' Binds directly to the market's FuelTypes collection through the Driver singleton.
            gridFuelTypes.DataSource = Driver.INSTANCE.MicrogridSizingCapability.Market.FuelTypes
            gridFuelTypes.AutoSizeCol(gridFuelTypes.Cols("StringID").Index)
        End If
    End Sub

    Private Sub gridFuelTypes_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridFuelTypes.MouseUp
        Dim row As Integer = gridFuelTypes.MouseRow
        ' Clicks on fixed header rows or outside any row fall outside this range, so they neither
        ' select anything nor close the drop-down.
        If row >= gridFuelTypes.Rows.Fixed AndAlso row < gridFuelTypes.Rows.Count Then
            _selFuelType = GetBoundRowItem(Of FuelType)(gridFuelTypes, row)
            CloseDropDown()
        End If
    End Sub

    Public Sub New()
        InitializeComponent()
    End Sub


End Class
