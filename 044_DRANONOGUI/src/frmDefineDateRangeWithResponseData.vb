' Lets the user choose a start and end date and edit one set of response data in a dialog: limit,
' objective, limit stiffness, value beyond objective and relative importance. Each property setter
' pushes its value into the matching control. Each control's change or validation handler writes
' back into the private fields or the wrapped ResponseDataImpl, so fields and controls stay in
' step both ways, and every change raises NeedsErrorCheck. Constructors call InitializeComponent
' before assigning dates or response data because those setters touch controls. OnLoad then fills
' the combo boxes and selects the entries that match the stored data.
Imports Common.Time
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.GUI.Util
Imports Common.Util

Public Class frmDefineDateRangeWithResponseData
    Inherits TMOForm
    ''' <summary>
    ''' Shared by every instance of the form; txtLimit_Validating reports non-numeric input through
    ''' it.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidInput As New Common.Logging.GUI.LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , , True,, "Invalid Input")

    Public Property StartDate As Date
        Get
            Return _startDate
        End Get
        Set
            _startDate = Value
            ' Writing the picker raises dtpRngStart_ValueChanged, which stores the same value into
            ' _startDate again.
            dtpRngStart.Value = Value

            NeedsErrorCheck = True
        End Set
    End Property

    Public Property EndDate As Date
        Get
            Return _endDate
        End Get
        Set
            _endDate = Value
            dtpRngEnd.Value = Value
            NeedsErrorCheck = True
        End Set
    End Property

    ''' <summary>
    ''' The getter builds a fresh DateRange from the two fields on each call, so changing the
    ''' returned object does not change the form. The setter goes through StartDate and EndDate so
    ''' the pickers follow.
    ''' </summary>
    Public Property Range As DateRange
        Get
            Return New DateRange(_startDate, _endDate)
        End Get
        Set
            StartDate = Value.Lower
            EndDate = Value.Upper
        End Set
    End Property


    ''' <summary>
    ''' Returns the live object the handlers edit, typed as the base class, so callers read the
    ''' user's current choices but get no setters.
    ''' </summary>
    Public ReadOnly Property ResponseData As ResponseData
        Get
            Return _respData
        End Get
    End Property
    ''' <summary>
    ''' Wraps ResponseData with public setters that forward to the base class's Set methods, so the
    ''' form's handlers can assign values with plain property syntax.
    ''' </summary>
    Protected Class ResponseDataImpl
        Inherits DRANONO.ResponseData
        Public Sub New(Optional relImp As Double = 1.0, Optional limit As Double = 0.0, Optional objective As Double = 0.0, Optional stiffness As ResponseFunction.StiffnessLevel = ResponseFunction.StiffnessLevel.Medium, Optional aboveObjVal As ResponseFunction.ValueBeyondObjective = ResponseFunction.ValueBeyondObjective.Low)
            MyBase.New(relImp, limit, objective, stiffness, aboveObjVal)
        End Sub
        Public Sub New(copy As DRANONO.ResponseData)
            MyBase.New(copy)
        End Sub

        Public Overloads Property Limit As Double
            Get
                Return MyBase.Limit
            End Get
            Set
                MyBase.SetLimit(Value)
            End Set
        End Property

        Public Overloads Property Objective As Double
            Get
                Return MyBase.Objective
            End Get
            Set
                MyBase.SetObjective(Value)
            End Set
        End Property

        Public Overloads Property ValueBeyondObjective As ResponseFunction.ValueBeyondObjective
            Get
                Return MyBase.ValueBeyondObjective
            End Get
            Set
                MyBase.SetValueBeyondObjective(Value)
            End Set
        End Property

        Public Overloads Property RelativeImportance As Double
            Get
                Return MyBase.RelativeImportance
            End Get
            Set
                MyBase.SetRelativeImportance(Value)
            End Set
        End Property

        Public Overloads Property LimitStiffness As ResponseFunction.StiffnessLevel
            Get
                Return MyBase.LimitStiffness
            End Get
            Set
                MyBase.SetLimitStiffness(Value)
            End Set
        End Property


    End Class
    Private _startDate As Date
    Private _endDate As Date
    Private _respData As ResponseDataImpl

    ''' <summary>
    ''' Stores the object that the handlers will change, and shows the limit and objective in the
    ''' text boxes as text.
    ''' </summary>
    Protected Sub SetResponseData(value As ResponseDataImpl)
        _respData = value
        txtLimit.Text = value.Limit.ToString()
        txtObjective.Text = value.Objective.ToString()


        comboLimStiff.SelectedItem = value.LimitStiffness.ToString()
        comboValAboveObj.SelectedItem = value.ValueBeyondObjective.ToString()
        comboRelImp.SelectedItem = value.RelativeImportance.ToString()
        NeedsErrorCheck = True
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        tsMain.Visible = False

        ' Set the cancel button
        CType(Me, Form).CancelButton = Me.btnCancel

        ' Set up the combo box for the stiffness
        For Each o In System.Enum.GetValues(GetType(ResponseFunction.StiffnessLevel))
            comboLimStiff.Items.Add(o)
        Next
        For Each o In System.Enum.GetValues(GetType(ResponseFunction.ValueBeyondObjective))
            comboValAboveObj.Items.Add(o)
        Next


        ' Fills the relative importance choices in steps of 0.1 from 0 up to below 10, so an
        ' item's index is about ten times its value.
        Dim i = 0.0

        While i < 10.0
            comboRelImp.Items.Add(i)
            i += 0.1
        End While

        comboLimStiff.SelectedItem = _respData.LimitStiffness
        comboValAboveObj.SelectedItem = _respData.ValueBeyondObjective
        ' Picks the entry by index rather than by value: a relative importance of 1.0 gives
        ' CInt(10.0) = 10, the eleventh item. Setting the index raises SelectedIndexChanged, which
        ' parses that item back into _respData.
        comboRelImp.SelectedIndex = CInt(_respData.RelativeImportance * 10)

    End Sub

    ''' <summary>
    ''' Handles both text boxes. Cancelling keeps focus in the box until it holds a number, and the
    ''' message appears only when the manager allows it.
    ''' </summary>
    Private Sub txtLimit_Validating(sender As Object, e As ComponentModel.CancelEventArgs) Handles txtLimit.Validating, txtObjective.Validating
        Dim selTxt As TextBox = CType(sender, TextBox)
        Dim val = 0.0

        If Double.TryParse(selTxt.Text, val) = False Then
            e.Cancel = True
            If MMInvalidInput.WillShow Then MMInvalidInput.Show(New Log(LogCategories.Error, "Cannot assign value of """ & selTxt.Text & """ to the field because it is not numeric."))
        End If
    End Sub
    ''' <summary>
    ''' Validated runs only when Validating was not cancelled, so this text has already parsed as a
    ''' Double.
    ''' </summary>
    Private Sub txtLimit_Validated(sender As Object, e As EventArgs) Handles txtLimit.Validated
        _respData.Limit = Double.Parse(txtLimit.Text)
        NeedsErrorCheck = True
    End Sub
    Private Sub txtObjective_Validated(sender As Object, e As EventArgs) Handles txtObjective.Validated
        _respData.Objective = Double.Parse(txtObjective.Text)
        NeedsErrorCheck = True
    End Sub

    Private Sub dtpRngEnd_ValueChanged(sender As Object, e As EventArgs) Handles dtpRngEnd.ValueChanged
        ' Assigns the field rather than EndDate, so the picker is not written to from its own
        ' event.
        _endDate = dtpRngEnd.Value
        NeedsErrorCheck = True
    End Sub

    Private Sub dtpRngStart_ValueChanged(sender As Object, e As EventArgs) Handles dtpRngStart.ValueChanged
        _startDate = dtpRngStart.Value
        NeedsErrorCheck = True
    End Sub
    Private Sub comboLimStiff_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboLimStiff.SelectedValueChanged
        _respData.LimitStiffness = comboLimStiff.SelectedItem
        NeedsErrorCheck = True
    End Sub
    Private Sub comboValAboveObj_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboValAboveObj.SelectedValueChanged
        _respData.ValueBeyondObjective = comboValAboveObj.SelectedItem
        NeedsErrorCheck = True
    End Sub
    Private Sub comboRelImp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles comboRelImp.SelectedIndexChanged
        Dim impString = comboRelImp.SelectedItem.ToString

        If String.IsNullOrEmpty(impString) = False Then
            _respData.RelativeImportance = Double.Parse(impString)
            NeedsErrorCheck = True
        End If
    End Sub

    ''' <summary>
    ''' InitializeComponent must come first because the date and response setters write to controls.
    ''' initRD is passed through ResponseDataImpl's copy constructor.
    ''' </summary>
    Public Sub New(startDate As Date, endDate As Date, initRD As ResponseData, utils As TMOForm.Utilities)
        MyBase.New(Nothing, utils)

        InitializeComponent()

        Me.StartDate = startDate
        Me.EndDate = endDate
        Me.SetResponseData(New ResponseDataImpl(initRD))
    End Sub
    Public Sub New(startDate As Date, endDate As Date, utils As TMOForm.Utilities)
        MyBase.New(Nothing, utils)
        InitializeComponent()

        Me.StartDate = startDate
        Me.EndDate = endDate
        ' Default response data: importance 1.0, limit and objective 0, medium stiffness, low
        ' value beyond objective.
        Me.SetResponseData(New ResponseDataImpl(1.0, 0.0, 0.0, ResponseFunction.StiffnessLevel.Medium, ResponseFunction.ValueBeyondObjective.Low))
    End Sub


End Class
