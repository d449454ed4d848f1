' Dialog form for editing a date range (two date pickers) and one numeric value (a text box), each
' kept in a private field and in its control. The property setters write the field and push it
' into the control. The control event handlers copy user edits back into the fields and set
' NeedsErrorCheck. Both constructors call InitializeComponent before any setter, since the setters
' touch controls that it creates.
Imports Common.Logging.GUI
Imports System.ComponentModel
Imports DRANONO.GUI.TMOForm

Public Class frmDefineDateRangeWithValue
    Inherits TMOForm

#Region " ~~~~~~~~~~~~~~~~~~~~~ F I E L D S ~~~~~~~~~~~~~~~~~~~~~ "

    ' Date range stuff
    Private _startDate As DateTime
    Private _endDate As DateTime
    ''' <summary>
    ''' Default picker format until the DateFormat setter runs; both constructors overwrite it.
    ''' </summary>
    Private _format As String = "d"

    ' Value
    Private _value As Double

#End Region

#Region " ~~~~~~~~~~~~~~~~~~~ C L A S S    F I E L D S ~~~~~~~~~~~~~~~~~~~ "

    ''' <summary>
    ''' Shared by every instance of the form; shown when the value text box holds text that does not
    ''' parse as a Double.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidInput As LogMessageManager = New LogMessageManager(Common.GUI.Util.GraphicalMessageManager.Style.OK, _
                                                                                          New Size(500, 125), _
                                                                                          Nothing, _
                                                                                          "", "", -1, True, False, _
                                                                                          "Invalid Input")

#End Region

#Region " ~~~~~~~~~~~~~~~~~~ C L A S S   M E T H O D S ~~~~~~~~~~~~~~~~~~ "
#End Region

#Region " ~~~~~~~~~~~~~~~~~ I N S T A N C E   M E T H O D S ~~~~~~~~~~~~~~~~~ "

    ''' <summary>Creates a frmDefineDateRangeWithValue</summary>
    Public Sub New(ByVal startDate As Date, ByVal endDate As Date, ByVal format As String, ByVal initVal As Double, ByVal utils As Utilities)
        ' Let the .NET Framework do it's thing.
        MyBase.New(Nothing, utils)

        ' Initialize design-time components.
        InitializeComponent()

        ' Setting the picker here can raise its ValueChanged handler, which stores the same date
        ' again and sets NeedsErrorCheck.
        Me.StartDate = startDate
        Me.EndDate = endDate
        Value = initVal
        DateFormat = format
    End Sub

    ''' <summary>Creates a frmDefineDateRangeWithValue with default value of 0</summary>
    Public Sub New(ByVal startDate As Date, ByVal endDate As Date, ByVal format As String, ByVal utils As Utilities)
        ' Let the .NET Framework do it's thing.
        MyBase.New(Nothing, utils)

        ' Initialize design-time components.
        InitializeComponent()

        Me.StartDate = startDate
        Me.EndDate = endDate
        ' With no initial value, the text box starts out showing 0.
        Value = 0.0
        DateFormat = format
    End Sub

#End Region

#Region " ~~~~~~~~~~~~~~~~~ I N S T A N C E   P R O P E R T I E S ~~~~~~~~~~~~~~~~~ "

    Public Property StartDate() As DateTime
        Set(ByVal value As DateTime)
            _startDate = value
            dtpRngStart.Value = value
        End Set
        Get
            Return _startDate
        End Get
    End Property

    Public Property EndDate() As DateTime
        Set(ByVal value As DateTime)
            _endDate = value
            dtpRngEnd.Value = value
        End Set
        Get
            Return _endDate
        End Get
    End Property

    ''' <summary>
    ''' Get builds a new DateRange from the current fields on each call. Set goes through StartDate
    ''' and then EndDate, so both pickers update too. No ordering of Lower and Upper is checked
    ''' here.
    ''' </summary>
    Public Property Range() As DateRange
        Set(ByVal value As DateRange)
            StartDate = value.Lower
            EndDate = value.Upper
        End Set
        Get
            Return New DateRange(_startDate, _endDate)
        End Get
    End Property

    Public Property Value() As Double
        Set(ByVal value As Double)
            _value = value
            ' Written with the current culture, so the Validating handler's Double.TryParse, which
            ' also uses the current culture, reads the same text back.
            txtValue.Text = value.ToString()
        End Set
        Get
            Return _value
        End Get
    End Property

    Public Property DateFormat() As String
        Set(ByVal value As String)
            _format = value
            ' Both pickers must be in Custom mode, or CustomFormat is ignored.
            dtpRngEnd.Format = DateTimePickerFormat.Custom
            dtpRngEnd.CustomFormat = _format
            dtpRngStart.Format = DateTimePickerFormat.Custom
            dtpRngStart.CustomFormat = _format
        End Set
        Get
            Return _format
        End Get
    End Property

#End Region

#Region " ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ F O R M   O V E R R I D E S ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ "

    ''' <summary>
    ''' Performs behavior related to initialization only.
    ''' </summary>
    ''' <param name="e">The event args for this event</param>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Hide the form's toolstrip
        tsMain.Visible = False


        ' Get the cancel button working.
        CType(Me, Form).CancelButton = btnCancel

        ' Reapplies the stored format when the form loads, so the pickers show _format even if
        ' their design-time setup differs.
        dtpRngEnd.Format = DateTimePickerFormat.Custom
        dtpRngEnd.CustomFormat = _format
        dtpRngStart.Format = DateTimePickerFormat.Custom
        dtpRngStart.CustomFormat = _format

    End Sub

#End Region

#Region " ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ A S S E T   E V E N T   H A N D L E R S ~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~ "

    Private Sub txtValue_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles txtValue.Validating
        Dim result As Double = 0.0
        ' Text that is not numeric, for example "12x", sets e.Cancel, which keeps focus in the box
        ' and stops Validated from running.
        If Double.TryParse(txtValue.Text, result) = False Then
            e.Cancel = True
            ' The message appears only when the shared manager's WillShow allows it; the edit is
            ' rejected either way.
            If MMInvalidInput.WillShow Then
                MMInvalidInput.Show(New Common.Logging.Log(Common.Logging.LogCategories.Information, _
                                                           "Cannot assign value of """ & txtValue.Text & _
                                                           """ to the value field because it is not numeric."))
            End If
        End If
    End Sub

    Private Sub txtValue_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles txtValue.Validated
        ' Runs only after Validating passed, so this parse sees text that TryParse already
        ' accepted.
        _value = Double.Parse(txtValue.Text)
        NeedsErrorCheck = True
    End Sub

    Private Sub dtpRngEnd_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpRngEnd.ValueChanged
        ' User edits flow back into the field, so EndDate and Range return what the picker shows.
        _endDate = dtpRngEnd.Value
        NeedsErrorCheck = True
    End Sub

    Private Sub dtpRngStart_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles dtpRngStart.ValueChanged
        ' Same for the start picker: StartDate and Range follow the user's edit.
        _startDate = dtpRngStart.Value
        NeedsErrorCheck = True
    End Sub

#End Region

End Class
