' A generic dialog that pairs a specification generator with an input control bound to it, then
' validates before closing. On load, the title is filled from the generator's pluralized type name
' and the generator is handed to the input control. On OK, the generator's usability log decides
' the outcome: errors keep the form open, and warnings let the user choose whether to accept.
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Form for gathering specifications to add to a task
''' </summary>
''' <remarks></remarks>
Partial Public Class frmGenerateSpecs(Of GenT As {SpecificationGenerator, New}, InputContT As {ucSpecGenerator, New})
    Inherits GUI.MDTForm

#Region "Fields"

    ''' <summary>
    ''' Built through the New constraint and shared with ucSpecGen, so the form and its input
    ''' control edit one generator.
    ''' </summary>
    Private _gen As New GenT

#Region "Messages/Alerts"
    ''' <summary>
    ''' Shared by every instance of this form type, so its Log is reassigned just before each Show.
    ''' </summary>
    Protected Shared ReadOnly MMValidateFail As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 200), Nothing, "", "", 25, False, False, "Invalid Inputs")
    ''' <summary>
    ''' The OK_NO style lets the user accept or reject the warnings, and LastResponse is read after
    ''' Show.
    ''' </summary>
    Protected Shared ReadOnly MMValidateWarnings As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK_NO, New System.Drawing.Size(500, 200), Nothing, "", "", 25, False, False, "Input Warnings")
#End Region '/Messages/Alerts

#End Region 'Fields

#Region "Properties"

    ''' <summary>
    ''' Controls this form's behaviors in conjuntion with its specification generator and tasks framework
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <ComponentModel.Browsable(False)>
    <ComponentModel.DesignerSerializationVisibility(ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property SpecificationGenerator() As GenT
        Get
            Return _gen
        End Get
        Set(ByVal value As GenT)
            _gen = value
            ' Rebinds the input control to the new generator so it does not keep editing the old
            ' one.
            Me.ucSpecGen.SpecificationGenerator = _gen
        End Set
    End Property

#End Region 'Properties

#Region "Methods"

#Region "Redundant"
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' The child control adds its own indicators to the same log that the base form filled.
        Me.ucSpecGen.UpdateAllErrorIndicators(errLog)

        Return errLog
    End Function
#End Region 'Redundant
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        ' Skips setup when the property was set to Nothing.
        If Me._gen IsNot Nothing Then
            Dim typ As String
            typ = Common.Util.UtilFuncs.EachWordUpper(Common.Util.UtilFuncs.Pluralize(Me._gen.SpecificationTypeName, False, True))
            ' Text must contain a {0} placeholder for the plural type name.
            Me.Text = String.Format(Me.Text, typ)
            ucSpecGen.SpecificationGenerator = Me._gen
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim vLog As Common.Logging.Log = Me._gen.VerifyUsability(Nothing)
        Dim res As Common.GUI.Util.GraphicalMessageManager.OperationResult = Common.GUI.Util.GraphicalMessageManager.OperationResult.OK
        ' Errors are checked first, and setting No keeps the dialog open so the inputs can be
        ' corrected.
        If vLog.HasErrors Then
            MMValidateFail.Log = vLog
            MMValidateFail.Show()
            res = Common.GUI.Util.GraphicalMessageManager.OperationResult.No
        ElseIf vLog.HasWarnings Then
            MMValidateWarnings.Log = vLog
            MMValidateWarnings.Show()
            res = MMValidateWarnings.LastResponse
        End If
        ' The form closes only when there were no problems or the user accepted the warnings.
        If res = Common.GUI.Util.GraphicalMessageManager.OperationResult.OK Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Initializes a new form
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        Me.InitializeComponent()
    End Sub

#End Region 'Methods

End Class
