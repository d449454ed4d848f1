Option Explicit On
Option Strict On
Option Infer Off

Imports Common.Logging
Imports DRANONO.GUI.Controls

''' <summary>Control used to edit capacitated specification generators in a TypeRegistry.</summary>
Public Class ucCapacitatedSpecGenerator
    Inherits ucSpecGenerator

#Region "Private components"

    ''' <summary>
    ''' Holds the same object as the base SpecificationGenerator, kept with its capacitated type.
    ''' Only the SpecificationGenerator setter assigns it, and Dispose clears it.
    ''' </summary>
    Protected WithEvents myCapSpecGen As CapacitatedSpecGenerator

    ''' <summary>Original label texts holding the {0} placeholder for the capacity units.</summary>
    Private myMinCapFormat As String
    Private myMaxCapFormat As String
    Private myCapIncFormat As String

#End Region

#Region "Public interface"

    ''' <summary>Overridden to ensure the control only accetps capacitated specification generators.</summary>
    ''' <value>The generator to be edited by this control. Assigning a non-capacitated generator will result
    ''' in an exception.</value>
    ''' <exception cref="ApplicationException">Thrown if setter is called with any value other than
    ''' a capacitated specification generator.</exception>
    <ComponentModel.Browsable(False), _
     ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property SpecificationGenerator() As SpecificationGenerator
        Get
            Return myCapSpecGen
        End Get
        Set(ByVal value As SpecificationGenerator)
            ' TryCast gives Nothing both for a null value and for a generator that is not
            ' capacitated, so assigning Nothing also throws.
            Dim temp As CapacitatedSpecGenerator = TryCast(value, CapacitatedSpecGenerator)
            If temp Is Nothing Then
                Throw New ApplicationException("A capacitated specification generator input control received a specification generator instance that is not capacitated.")

            End If
            ' Must be set before SetCapacityUnits, which returns early while this field is
            ' Nothing.
            myCapSpecGen = temp
            CapacitatedSpecGeneratorBindingSource.DataSource = myCapSpecGen
            MyBase.SpecificationGenerator = myCapSpecGen
            SetCapacityUnits()
        End Set
    End Property

#End Region

#Region "Overridable event responders"

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Skipped in the designer, so no revert handlers or label formatting are applied at design
        ' time.
        If Not Me.DesignMode Then

            ' Update error indicators on form to make sure they're correct on startup.
            Me.UpdateAllErrorIndicators(Nothing)

            ' Assign key up and validated handlers to revert changes made to the text boxes.
            AddHandler txtMinCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMaxCap.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtCapInc.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
            AddHandler txtMinCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtMaxCap.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
            AddHandler txtCapInc.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

            ' Fills the base label's {0} placeholder with "Capacity"; it can only be filled once.
            labMultInst.Text = String.Format(labMultInst.Text, "Capacity")
            SetCapacityUnits()
        End If
    End Sub

#End Region

#Region "Updating functions"

    ''' <summary>Overridden to incorporate error checking for capacitated specification generators.</summary>
    ''' <param name="errLog">The log to contain the errors.</param>
    ''' <returns>A <see cref="Log"/> of all errors.</returns>
    Protected Overrides Function UpdateFieldErrorIndicators(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateFieldErrorIndicators(errLog)
        ' With no generator only the base errors are reported, and the capacity boxes keep
        ' whatever indicators they already had.
        If myCapSpecGen Is Nothing Then Return errLog

        ' Check that the values entered are valid.
        Dim checkLogMin As Log = myCapSpecGen.CheckMinCapacity(Nothing)
        Dim checkLogMax As Log = myCapSpecGen.CheckMaxCapacity(Nothing)
        Dim checkLogCross As Log = myCapSpecGen.CheckCapacityValues(Nothing)
        ' The min/max cross check goes into both logs, so a conflicting pair marks both text
        ' boxes, not just one.
        checkLogMin.AddEntry(checkLogCross)
        checkLogMax.AddEntry(checkLogCross)
        ' Set the values that aren't valid (also turns off ErrorProviders that no longer
        ' have errors).
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtMinCap, checkLogMin, epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtMaxCap, checkLogMax, epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))

        ' The increment is checked on its own; the cross check never flags this box.
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(Me.txtCapInc, myCapSpecGen.CheckCapacityIncrement(Nothing), epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))

        Return errLog
    End Function

#End Region

#Region "Private sub-handlers"

    ''' <summary>Sets user-defined capacity units for all applicable controls on the form.</summary>
    Private Sub SetCapacityUnits()
        If myCapSpecGen Is Nothing Then Return
        ' Set the units on the appropriate field labels
        Dim units As String = myCapSpecGen.CapacityUnits
        ' String.Format fills the {0} placeholder of the original label texts, which are kept so
        ' every call with a generator changes the labels. For example, "Min Capacity ({0})" with
        ' "kW" becomes "Min Capacity (kW)", and later calls with other units show those units.
        If myMinCapFormat Is Nothing Then myMinCapFormat = labMinCap.Text
        If myMaxCapFormat Is Nothing Then myMaxCapFormat = labMaxCap.Text
        If myCapIncFormat Is Nothing Then myCapIncFormat = labCapInc.Text
        labMinCap.Text = String.Format(myMinCapFormat, units)
        labMaxCap.Text = String.Format(myMaxCapFormat, units)
        labCapInc.Text = String.Format(myCapIncFormat, units)
    End Sub

#End Region

End Class
