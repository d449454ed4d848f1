' Edits a fossil generator spec's efficiency and fuel-use lists in a two-row grid, where each
' non-fixed column maps to one list index. Assigning the spec fills the grid, and each cell edit
' writes its value back into the matching list. The spec's events then drive the yes/no
' verification prompt, the cancellation message and grid reloads. Reloads detach the AfterEdit
' handler so that filling cells never writes back into the spec.
Imports Common.Logging.GUI.ucLogEntryViewer
Imports Common.Logging.GUI
Imports Common.Events
Imports Common.GUI.Util.GraphicalMessageManager
Imports Common.Logging
Imports Common.GUI
Imports Common
Imports Common.Databinding
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1SuperTooltip

Public Class ucEditGenPerfVals

  ''' <summary>
  ''' One prototype provider is shared by both message managers below.
  ''' </summary>
  Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider()

  ''' <summary>
  ''' OK-style dialog that shows why the spec rejected a change.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCanceled As New LogMessageManager( _
      PROTO_PROVIDER, Style.OK, New Drawing.Size(500, 125), Nothing, "", "", -1, True, False, _
      "Property Change Canceled")

  ''' <summary>
  ''' Yes/no dialog that asks whether a pending list change should go ahead.
  ''' </summary>
  Protected Shared ReadOnly MMPropChangeCheck As New LogMessageManager( _
      PROTO_PROVIDER, Style.YES_NO, New Drawing.Size(500, 125), Nothing, _
      "", "Would you like to continue with the change?", -1, True, _
      False, _
      "Property Change Verification Needed")

  ''' <summary>
  ''' Declared WithEvents, so each assignment moves the Handles subscriptions below onto the new
  ''' spec.
  ''' </summary>
  Private WithEvents myFBGenSpec As FossilGeneratorSpec

  ''' <summary>
  ''' Stays Nothing until the host sets it, and is shown over the first fuel-use cell.
  ''' </summary>
  Private _zeroUseTip As String = Nothing

  ''' <summary>
  ''' Besides relabeling the fuel row, this resizes the whole control to the last column's right
  ''' edge plus 8 pixels.
  ''' </summary>
  Public WriteOnly Property FuelUtilizationUnits() As String
    Set(ByVal value As String)
      With gridPerfVals
        Dim row As Integer = .Rows.Fixed
        .Rows(row + 1).Caption = "Fuel Utilization (" + value + ")"
        .AutoSizeCol(0)

        'Set width of drop box form to fit column dimensions only
        Me.Width = .Cols(.Cols.Count - 1).Right + 8

      End With
    End Set
  End Property

  Public WriteOnly Property ZeroRateFuelUseTooltip() As String
    Set(ByVal value As String)
      _zeroUseTip = value
    End Set
  End Property

  ''' <summary>
  ''' Assigning Nothing leaves the grid unchanged, because ReloadValuesGrid returns early.
  ''' </summary>
  Public Property FossilGeneratorSpecification() As FossilGeneratorSpec
    Get
      Return myFBGenSpec
    End Get
    Set(ByVal value As FossilGeneratorSpec)
      myFBGenSpec = value
      ReloadValuesGrid()
    End Set
  End Property

  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)

    Dim effRow As Integer
    Dim cCol As Integer

    With gridPerfVals

      effRow = .Rows.Fixed
      .Rows(effRow).Caption = "Efficiency (fraction)"

      With .Rows(effRow + 1)
        ' The caption is set only when empty, so units applied earlier through
        ' FuelUtilizationUnits are kept.
        If String.IsNullOrEmpty(.Caption) Then .Caption = "Fuel Utilization"
      End With

      cCol = .Cols.Fixed
      ' This styles the same cell that MouseMove uses for the zero-use tooltip.
      .SetCellStyle(effRow + 1, cCol, "ZeroFuelUse")

    End With

  End Sub

  Private Sub ReloadValuesGrid()

    ' With no spec there is nothing to show.
    If myFBGenSpec Is Nothing Then Return

    Dim nEff As IListWithUndo(Of Double) = myFBGenSpec.EfficiencyValues
    Dim nFU As IListWithUndo(Of Double) = myFBGenSpec.FuelUseValues

    With gridPerfVals
      Dim rEff As Integer = .Rows.Fixed
      Dim rPFU As Integer = rEff + 1
      Dim cCol As Integer = .Cols.Fixed

      RemoveHandler .AfterEdit, AddressOf gridPerfVals_AfterEdit
      With .Cols
        ' Column c reads list index c - Fixed; with Fixed = 1, column 3 reads index 2. Each list
        ' needs at least Count - Fixed entries.
        For c As Integer = .Fixed To .Count - 1
          gridPerfVals(rEff, c) = nEff(c - cCol)
          gridPerfVals(rPFU, c) = nFU(c - cCol)
        Next c
      End With
      AddHandler .AfterEdit, AddressOf gridPerfVals_AfterEdit
    End With
  End Sub

  Private Sub gridPerfVals_AfterEdit(ByVal sender As Object, ByVal e As RowColEventArgs) Handles gridPerfVals.AfterEdit

    ' CDbl throws if the cell holds text that isn't a number.
    Dim newVal As Double = CDbl(gridPerfVals(e.Row, e.Col))

    With gridPerfVals
      Dim rEff As Integer = .Rows.Fixed
      Dim rPFU As Integer = rEff + 1
      Dim cCol As Integer = .Cols.Fixed

      ' A write into a list lets the spec raise its verify, changed or canceled events, handled
      ' below.
      If e.Row = rEff Then
        myFBGenSpec.EfficiencyValues(e.Col - cCol) = newVal
      ElseIf e.Row = rPFU Then
        myFBGenSpec.FuelUseValues(e.Col - cCol) = newVal
      End If

    End With

  End Sub

  Private Sub myFBGenSpec_AfterChangingEfficiencyValue( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifyingListValueEventArgs(Of Double)) Handles myFBGenSpec.AfterChangingEfficiencyValue
    ' Shows the yes/no prompt, passing the change args to UtilFuncs.
    UtilFuncs.DisplayChangeVerification(args, MMPropChangeCheck)
  End Sub

  Private Sub myFBGenSpec_AfterChangingFuelUtilizationValue( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifyingListValueEventArgs(Of Double)) Handles myFBGenSpec.AfterChangingFuelUtilizationValue
    UtilFuncs.DisplayChangeVerification(args, MMPropChangeCheck)
  End Sub

  Private Sub myFBGenSpec_ChangedEfficiencyValue( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifiedListValueWithUndoEventArgs(Of Double)) Handles myFBGenSpec.ChangedEfficiencyValue
    ' Reloads so the grid shows the value the spec actually stored.
    ReloadValuesGrid()
  End Sub

  Private Sub myFBGenSpec_ChangedFuelUtilizationValue( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifiedListValueWithUndoEventArgs(Of Double)) Handles myFBGenSpec.ChangedFuelUtilizationValue
    ReloadValuesGrid()
  End Sub

  Private Sub myFBGenSpec_ChangeEfficiencyValueCanceled( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifyListValueCanceledEventArgs(Of Double)) Handles myFBGenSpec.ChangeEfficiencyValueCanceled
    ' Shows the rejection reasons, then reloads so the grid drops the value it refused.
    UtilFuncs.DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    ReloadValuesGrid()
  End Sub

  Private Sub myFBGenSpec_ChangeFuelUtilizationValueCanceled( _
      ByVal sender As FossilGeneratorSpec, _
      ByVal args As ModifyListValueCanceledEventArgs(Of Double)) Handles myFBGenSpec.ChangeFuelUtilizationValueCanceled
    UtilFuncs.DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    ReloadValuesGrid()
  End Sub

  Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
    ' Clearing the field detaches the WithEvents handlers from the spec.
    myFBGenSpec = Nothing
  End Sub

  Private Sub me_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
    ' Commits any open cell edit when visibility changes, so the value reaches the spec.
    gridPerfVals.FinishEditing()
  End Sub

  Private Sub gridPerfVals_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridPerfVals.MouseMove

    With gridPerfVals
      ' Hit-testing maps the mouse position to a grid row and column.
      Dim hti As HitTestInfo = .HitTest(e.Location)
      Dim rPFU As Integer = .Rows.Fixed + 1
      Dim cCol As Integer = .Cols.Fixed

      ' If we are over the zero fuel use region, show the tooltip; otherwise don't
      If hti.Row = rPFU AndAlso hti.Column = cCol Then
        toolTip.SetToolTip(gridPerfVals, _zeroUseTip)
      Else
        ' An empty string clears the tooltip anywhere else on the grid.
        toolTip.SetToolTip(gridPerfVals, String.Empty)
      End If
    End With
  End Sub
End Class
