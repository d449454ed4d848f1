' A battery-specific input control binds a battery spec generator to its form fields. It flags
' errors on the energy capacity and charge rate boxes, and keeps the energy-unit radio buttons and
' sweep labels matched to the generator. Assigning SpecificationGenerator stores the instance,
' rebinds the binding source and hands the instance to the base control, then refreshes the labels
' and radios. OnLoad repeats that refresh and wires revert handlers on the six bound text boxes.
' Toggling the kWh radio writes the unit choice back to the generator and relabels the fields.
Imports System.Windows.Forms
Imports MDT
Imports Common.GUI.Util

Public Class ucBatterySpecGenerator
    Inherits ucSpecGenerator

    <System.ComponentModel.Browsable(False)> _
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property SpecificationGenerator() As SpecificationGenerator
        Get
            Return Me.myBatSpecGen
        End Get
        Set(ByVal value As SpecificationGenerator)
            ' TryCast gives Nothing both for a wrong type and for a Nothing value, so assigning
            ' Nothing also throws.
            Dim candidate_batGen As BatterySpecGenerator = TryCast(value, BatterySpecGenerator)
            If candidate_batGen Is Nothing Then
                Throw New ApplicationException("A battery specification generator input control received a specification generator instance that is not a battery spec generator.")
            End If

            ' The field is set before the binding source and the base property. The label and
            ' radio refresh at the end reads this field and would otherwise see the old generator.
            Me.myBatSpecGen = candidate_batGen
            Me.BatterySpecGeneratorBindingSource.DataSource = Me.myBatSpecGen

            MyBase.SpecificationGenerator = Me.myBatSpecGen

            Me.ManageSweepLabels()
            Me.ResetEnergyRadios()
        End Set
    End Property

    Protected Overrides Function UpdateFieldErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' The base control's entries are collected first and the battery checks append to the same
        ' log.
        errLog = MyBase.UpdateFieldErrorIndicators(errLog)

        ' With no generator assigned, only the base results are returned.
        If myBatSpecGen Is Nothing Then Return errLog

        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtMinEngCap, myBatSpecGen.CheckMinEnergyCapacity(Nothing), Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtMaxEngCap, myBatSpecGen.CheckMaxEnergyCapacity(Nothing), Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtEngCapInc, myBatSpecGen.CheckEnergyCapacityIncrement(Nothing), Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))

        ' The min/max cross check is shown on both boxes so either one can be corrected. It is
        ' added to errLog only once, and the SetError results are discarded, so the entry is not
        ' counted twice.
        Dim eng_cap_val_log As Common.Logging.Log = myBatSpecGen.CheckEnergyCapacityValues(Nothing)
        Common.Application.GUI.UtilFuncs.SetError(Me.txtMinEngCap, eng_cap_val_log, Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True)
        Common.Application.GUI.UtilFuncs.SetError(Me.txtMaxEngCap, eng_cap_val_log, Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True)
        errLog.AddEntry(eng_cap_val_log)

        ' Same pattern as the energy cross check, for the min and max charge rate boxes.
        Dim charge_rate_val_log As Common.Logging.Log = myBatSpecGen.CheckChargeRateValues(Nothing)
        Common.Application.GUI.UtilFuncs.SetError(Me.txtMinMaxChargeRate, charge_rate_val_log, Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True)
        Common.Application.GUI.UtilFuncs.SetError(Me.txtMaxMaxChargeRate, charge_rate_val_log, Me.epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True)
        errLog.AddEntry(charge_rate_val_log)

        Return errLog
    End Function

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Each bound text box gets both handlers: Escape reverts the box on key-up, and validation
        ' reverts it afterwards.
        AddHandler txtEngCapInc.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMaxEngCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMinEngCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMaxChargeRateIncrement.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMaxMaxChargeRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler txtMinMaxChargeRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

        AddHandler txtEngCapInc.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMaxEngCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMinEngCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMaxChargeRateIncrement.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMaxMaxChargeRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler txtMinMaxChargeRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        Me.ManageSweepLabels()
        Me.ResetEnergyRadios()
    End Sub

    ''' <summary>
    ''' Stays Nothing until the setter runs, so every helper below checks it before use.
    ''' </summary>
    Protected WithEvents myBatSpecGen As BatterySpecGenerator

#Region " Energy Unit Mgt "

    Private ReadOnly Property UnitString As String
        Get
            ' Any unit value other than Hours is labelled kWh.
            If Me.myBatSpecGen.EnergyUnits = BatterySpecGenerator.EngCapUnitsEnum.Hours Then
                Return "Hours"
            Else
                Return "kWh"
            End If
        End Get
    End Property

    Private Sub ResetEnergyRadios()
        If Not Me.myBatSpecGen Is Nothing Then
            ' The handler is detached while the radios are synced from the generator, so setting
            ' Checked does not write the value straight back.
            RemoveHandler rbSweepKWH.CheckedChanged, AddressOf rbSweepKWH_CheckedChanged
            Me.rbSweepKWH.Checked = Me.myBatSpecGen.EnergyDefinedInKWH
            Me.rbSweepHRS.Checked = Me.myBatSpecGen.EnergyDefinedInHours
            AddHandler rbSweepKWH.CheckedChanged, AddressOf rbSweepKWH_CheckedChanged
        End If
    End Sub

    Private Sub ManageSweepLabels()
        If Not Me.myBatSpecGen Is Nothing Then
            ' For example, with Hours the first label reads "Minimum (Hours)".
            Dim append As String = " (" + Me.UnitString + ")"
            Me.labMinEngCap.Text = "Minimum" + append
            Me.labMaxEngCap.Text = "Maximum" + append
            Me.labEngCapInc.Text = "Increment" + append
        End If
    End Sub

    Private Sub rbSweepKWH_CheckedChanged(sender As Object, e As EventArgs) Handles rbSweepKWH.CheckedChanged
        If Not Me.myBatSpecGen Is Nothing Then
            ' Unchecking kWh stores False here, and that False is what switches the generator away
            ' from kWh.
            Me.myBatSpecGen.EnergyDefinedInKWH = Me.rbSweepKWH.Checked
            Me.ManageSweepLabels() 'it will execute on load automatically even if we don't put this here, but doing it here too seems better.
        End If
    End Sub

#End Region

End Class
