''' <summary>
''' Form used to get the relax percentage
''' </summary>
''' <remarks></remarks>
Public Class frmGetPercentage
    Inherits TMOForm
#Region "Shared Members"
    Protected Shared ReadOnly MMInvalidInput As New Common.Logging.GUI.LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, New System.Drawing.Size(500, 100), Nothing, String.Empty, String.Empty, 250, True, False, "Input Check Failed")
#End Region
#Region "Private Members"
    ''' <summary>
    ''' Underlying value for the <see cref="Percentage"/> property
    ''' </summary>
    ''' <remarks></remarks>
    Private _value As Double = 100
#End Region
#Region "Properties"
    ''' <summary>
    ''' Gets or sets the value of the percentage
    ''' </summary>
    ''' <value>The value of the percentage</value>
    ''' <remarks>Must be in the range 0 to 100.</remarks>
    Public Property Percentage() As Double
        Get
            Return _value
        End Get
        Set(ByVal value As Double)
            _value = value
            Me.txtPct.Text = _value.ToString
        End Set
    End Property
#End Region
#Region "Event process"
    ''' <summary>
    ''' First time setup for the form
    ''' </summary>
    ''' <param name="e">Event arguments</param>
    ''' <remarks>May be overridden to perform any necessary setup when the form is first loaded.</remarks>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        Me.tsMain.Visible = False
        MyBase.OnLoad(e)
        ' The default of 100, or a value set before showing, appears in the box.
        Me.txtPct.Text = _value.ToString
    End Sub
#End Region
#Region "Form manipulation"
    ''' <summary>
    ''' Returns the HelpTopic (a reference to the html help file) as a string
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "ModelTechnologySuboptionsInput.html"
        End Get
    End Property
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        MyBase.OnFormClosing(e)
        ' FormClosingEventArgs is a CancelEventArgs, so text that is not a number from 0 to 100
        ' cancels the close. This runs after the base raises FormClosing, so its handlers see the
        ' event before this check.
        txtPct_Validating(txtPct, e)
    End Sub
    ''' <summary>
    ''' Restores default value when Escape is pressed
    ''' </summary>
    ''' <param name="sender">Event sender</param>
    ''' <param name="e">Event arguments</param>
    ''' <remarks></remarks>
    Private Sub txtPct_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPct.KeyPress
        ' Escape discards the edit and shows the last accepted value again.
        If e.KeyChar = Chr(27) Then txtPct.Text = _value.ToString
    End Sub
    Private Sub txtPct_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtPct.Validating
        Dim x As Double = 0
        ' Parsing uses the current culture, and empty text also fails, so the box cannot be left
        ' blank.
        If Not Double.TryParse(txtPct.Text, x) Then
            If MMInvalidInput.WillShow Then MMInvalidInput.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, txtPct.Text & " cannot be interpreted as a number."))
            e.Cancel = True
        ElseIf x < 0 OrElse x > 100 Then
            If MMInvalidInput.WillShow Then MMInvalidInput.Show(New Common.Logging.Log(Common.Logging.LogCategories.Error, txtPct.Text & " is not a percentage from 0 to 100."))
            e.Cancel = True
        End If
    End Sub
    Private Sub txtPct_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPct.Validated
        ' Validated fires only when Validating was not cancelled, so the text has already parsed
        ' and Parse cannot throw here.
        _value = Double.Parse(txtPct.Text)
    End Sub
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Constructs a <see cref="frmGetPercentage"/>
    ''' </summary>
    Public Sub New()
        MyBase.New(Nothing, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region
End Class
