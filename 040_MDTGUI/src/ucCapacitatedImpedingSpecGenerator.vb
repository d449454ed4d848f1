Imports Common.Application.GUI.UtilFuncs
Imports Common.GUI.Util.UtilFuncs
Imports Common.Logging
''' <summary>
''' Responsible for editing and creating capacitated is-a specification generators.
''' </summary>
''' <remarks></remarks>
Partial Public Class ucCapacitatedImpedingSpecGenerator
    Inherits ucCapacitatedSpecGenerator

    ''' <summary>
    ''' This is the same object passed to the base property, typed so the impedance checks need no
    ''' cast. It is Nothing until the setter runs.
    ''' </summary>
    Protected WithEvents myImpSpecGen As CapacitatedImpedingSpecGenerator
#Region " Properties "
    ''' <summary>
    ''' Gets/Sets the specification generator edited or created with this control.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Throws an exception if a not capacitated impeding specification generator is supplied.</remarks>
    <System.ComponentModel.Browsable(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property SpecificationGenerator() As SpecificationGenerator
        Get
            Return myImpSpecGen
        End Get
        Set(ByVal value As SpecificationGenerator)
            Dim temp As CapacitatedImpedingSpecGenerator = TryCast(value, CapacitatedImpedingSpecGenerator)
            ' Nothing and other generator types are rejected before any field or binding changes,
            ' so the previous generator stays bound.
            If temp Is Nothing Then Throw New ApplicationException("A capacitated with impedance specification generator input control received a specification generator instance that is not a capacitated impeding spec generator.")
            myImpSpecGen = temp
            ' Both binding sources must point at one object, or the impedance boxes would edit a
            ' different generator than the base fields.
            CapacitatedImpedingSpecGeneratorBindingSource.DataSource = myImpSpecGen
            MyBase.SpecificationGenerator = myImpSpecGen
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Returns a log that details the erroneous fields in this control.
    ''' </summary>
    ''' <param name="errLog"></param>
    ''' <returns></returns>
    ''' <remarks>It is highly recommended that derived classes override this method
    ''' in order to set their own error indicators and to add to this log.</remarks>
   Protected Overrides Function UpdateFieldErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        ' AddEntry below relies on the base returning a log even when Nothing is passed in.
        errLog = MyBase.UpdateFieldErrorIndicators(errLog)
        ' Before a generator is assigned, only the base indicators are set.
        If myImpSpecGen Is Nothing Then Return errLog
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(txtRealImp, myImpSpecGen.CheckResistance(Nothing), epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))
        errLog.AddEntry(Common.Application.GUI.UtilFuncs.SetError(txtReactImp, myImpSpecGen.CheckReactance(Nothing), epMain, False, True, ErrorIconAlignment.MiddleRight, 12, True))
        Return errLog
    End Function

#Region " Event Handlers "
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Not DesignMode Then
            ' Existing invalid values are flagged as soon as the control appears. Design mode is
            ' skipped because no generator is bound there.
            UpdateAllErrorIndicators(Nothing)
            AddHandler txtRealImp.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler txtReactImp.KeyUp, AddressOf boundTextBox_KeyUp_EscapeRevert
            AddHandler txtRealImp.Validated, AddressOf boundTextBox_Validated_Revert
            AddHandler txtReactImp.Validated, AddressOf boundTextBox_Validated_Revert
            ' The reactance box is hidden but stays bound, and its value is still checked in
            ' UpdateFieldErrorIndicators.
            labReactiveImp.Visible = False
            txtReactImp.Visible = False
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
        myImpSpecGen = Nothing
    End Sub
#End Region
#Region " Constructors "

    ''' <summary>
    ''' Creates a new capacitated impeding specification generator control.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
#End Region
End Class
