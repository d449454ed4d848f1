Imports C1.Win.C1FlexGrid
Imports Common.Logging.GUI
Imports Common.Databinding

''' <summary>
''' Form used to edit the efficiency values of a Battery spec
''' </summary>
Public Class ucEditBatEffVals

#Region "Traps"

    Protected Shared ReadOnly PROTO_PROVIDER As New LogEntryPrototypeProvider
    ''' <summary>
    ''' Shared, so all instances report cancelled changes through the same manager.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCanceled As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, "", "", -1, True, False, "Property Change Canceled")

    ''' <summary>
    ''' Shared by all instances and used for both efficiency lists.
    ''' </summary>
    Protected Shared ReadOnly MMPropChangeCheck As New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.YES_NO, New Size(500, 125), Nothing, "", "Would you like to continue with the change?", -1, True, False, "Property Change Verification Needed")

#End Region  'Traps

#Region "Fields"

    ''' <summary>
    ''' WithEvents field for the battery specification we are enabling the user to edit.
    ''' </summary>
    Private WithEvents myBatSpec As BatterySpec

#End Region  'Fields

#Region "PUBLIC Methods"

    ''' <summary>
    ''' Various procedures that set the BatterySpecification
    ''' field and reload the values grid from the battery spec object.
    ''' </summary>
    ''' <access>public</access>
    Public Property BatterySpecification() As BatterySpec
        Set(value As BatterySpec)
            ' Assigning a WithEvents field unhooks the previous spec's events and hooks the
            ' new one's.
            myBatSpec = value
            ReloadValuesGrid()
        End Set
        Get
            Return myBatSpec
        End Get
    End Property

#End Region

#Region "Protected Methods"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        'Set the row captions of our grid
        Dim iFirstFRow As Integer
        ' Captions are placed relative to the fixed rows. Charge efficiency is on the first
        ' data row and discharge on the next. ReloadValuesGrid and AfterEdit use the same
        ' layout.
        iFirstFRow = Me.gridEffVals.Rows.Fixed

        Me.gridEffVals.Rows(iFirstFRow).Caption = "Charging Efficiency (fraction)"
        With Me.gridEffVals.Rows(iFirstFRow + 1)
            ' The charge caption is always overwritten; the discharge caption is set only when
            ' the layout left it empty.
            If String.IsNullOrEmpty(.Caption) Then .Caption = "Discharging Efficiency (fraction)"
        End With

        Me.gridEffVals.AutoSizeCol(0)

    End Sub

#End Region

#Region "PRIVATE Methods"

    ''' <summary>
    ''' Reloads the values grid from the battery spec object.
    ''' </summary>
    Private Sub ReloadValuesGrid()
        ' With no spec the grid keeps whatever it already shows.
        If Not myBatSpec Is Nothing Then
            Dim cefs As IListWithUndo(Of Double) = myBatSpec.ChargeEfficiencies
            Dim defs As IListWithUndo(Of Double) = myBatSpec.DischargeEfficiencies

            Dim iFixedR As Integer = Me.gridEffVals.Rows.Fixed
            Dim iFixedC As Integer = Me.gridEffVals.Cols.Fixed

            Dim iCRow As Integer = iFixedR
            Dim iDRow As Integer = iFixedR + 1

            ' Detach the edit handler while filling cells, so these writes are never sent back
            ' to the spec.
            RemoveHandler Me.gridEffVals.AfterEdit, AddressOf gridEffVals_AfterEdit

            With Me.gridEffVals.Cols
                ' Grid column minus fixed columns gives the list index. With one fixed column,
                ' grid column 3 is efficiency 2. Both lists need at least as many entries as
                ' there are data columns.
                For iColNum As Integer = .Fixed To .Count - 1
                    Me.gridEffVals.Item(iCRow, iColNum) = cefs(iColNum - iFixedC)
                    Me.gridEffVals.Item(iDRow, iColNum) = defs(iColNum - iFixedC)
                Next
            End With

            AddHandler Me.gridEffVals.AfterEdit, AddressOf gridEffVals_AfterEdit
        End If
    End Sub


    ''' <summary>
    ''' Respond to the user changing values in the values grid
    ''' </summary>
    Private Sub gridEffVals_AfterEdit(sender As Object, e As RowColEventArgs) Handles gridEffVals.AfterEdit
        ' The edited cell must hold a value CDbl can convert.
        Dim dVal As Double = CDbl(Me.gridEffVals.Item(e.Row, e.Col))

        Dim iFixedR As Integer = Me.gridEffVals.Rows.Fixed
        Dim iFixedC As Integer = Me.gridEffVals.Cols.Fixed

        Dim iCRow As Integer = iFixedR
        Dim iDRow As Integer = iFixedR + 1

        ' Edits on any other row are ignored.
        If e.Row = iCRow Then
            ' The spec's events then ask for verification and reload or report cancellation.
            myBatSpec.ChargeEfficiencies(e.Col - iFixedC) = dVal
        ElseIf e.Row = iDRow Then
            myBatSpec.DischargeEfficiencies(e.Col - iFixedC) = dVal
        End If


    End Sub

    Private Sub myBatSpec_AfterChangingChargingEfficiency(sender As BatterySpec, args As Common.Events.ModifyingListValueEventArgs(Of Double)) Handles myBatSpec.AfterChangingChargingEfficiency
        Call UtilFuncs.DisplayChangeVerification(args, MMPropChangeCheck)
    End Sub


    Private Sub myBatSpec_AfterChangingDischargingEfficiency(sender As BatterySpec, args As Common.Events.ModifyingListValueEventArgs(Of Double)) Handles myBatSpec.AfterChangingDischargingEfficiency
        Call UtilFuncs.DisplayChangeVerification(args, MMPropChangeCheck)
    End Sub

    Private Sub myBatSpec_ChangedChargingEfficiency(sender As BatterySpec, args As Common.Events.ModifiedListValueWithUndoEventArgs(Of Double)) Handles myBatSpec.ChangedChargingEfficiency
        ' Refill so the grid shows the values the spec actually holds.
        Call Me.ReloadValuesGrid()
    End Sub

    Private Sub myBatSpec_ChangedDischargingEfficiency(sender As BatterySpec, args As Common.Events.ModifiedListValueWithUndoEventArgs(Of Double)) Handles myBatSpec.ChangedDischargingEfficiency
        Call Me.ReloadValuesGrid()
    End Sub

    ''' <summary>
    ''' Respond to the change being canceled
    ''' </summary>
    Private Sub myBatSpec_ChangeChargingEfficiencyCanceled(sender As BatterySpec, args As Common.Events.ModifyListValueCanceledEventArgs(Of Double)) Handles myBatSpec.ChangeChargingEfficiencyCanceled
        Call UtilFuncs.DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    End Sub

    ''' <summary>
    ''' Respond to the change being canceled
    ''' </summary>
    Private Sub myBatSpec_ChangeDischargingEfficiencyCanceled(sender As BatterySpec, args As Common.Events.ModifyListValueCanceledEventArgs(Of Double)) Handles myBatSpec.ChangeDischargingEfficiencyCanceled
        Call UtilFuncs.DisplayCancellationReasons(args, MMPropChangeCanceled, True)
    End Sub

    ''' <summary>
    ''' Set the battery object to Nothing so that we no longer have objects referencing this ucEditBatEffVals...
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' Releasing the WithEvents field unhooks the spec's events from this form.
        myBatSpec = Nothing
    End Sub

    ''' <summary>
    ''' Causes a FinishEditing event on the grid when the control's visibility changes.
    ''' </summary>
    Private Sub me_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        'Recall that the visibility of DropDownForms is toggled when their Show/ Hide method is called.
        Call Me.gridEffVals.FinishEditing()
    End Sub

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

End Class
