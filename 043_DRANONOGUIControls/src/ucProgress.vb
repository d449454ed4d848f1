' Keeps the first and last iteration bounds for the progress view, edited through two text boxes.
' Each box's Validating handler rejects anything that is not an integer of at least -1, shows a
' warning and cancels. Its Validated handler then parses the text, stores it and sets
' NeedImmediateRefresh. Pressing Enter runs the same validate-then-commit pair by hand, and Escape
' puts back the stored value.
Imports Common.GUI.Util
Imports Common.Logging.GUI
Imports Common.Logging
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports C1.Win.C1Command
Imports C1.Win.C1Chart
Imports System.Math

Partial Public Class ucProgress
    Inherits ucViewManaged

#Region "Data, Types, and Enums"
    ''' <summary>
    ''' Both bounds start at -1, the lowest value the validators accept, and change only in the
    ''' Validated handlers.
    ''' </summary>
    Private _firstIt2Show As Integer = -1
    Private _lastIt2Show As Integer = -1

    ''' <summary>
    ''' One message manager shows the warnings for both text boxes.
    ''' </summary>
    Protected Shared ReadOnly MMInvalidFirst2PlotInput As New LogMessageManager(GraphicalMessageManager.Style.OK, _
                                                                            new Size(400, 100), _
                                                                            nothing, "", "", _
                                                                            20, _
                                                                            True, False, _
                                                                            "Invalid First Iteration Value")

#End Region


    Public Property FirstShownIteration() As Integer
        Get
            Return _firstIt2Show
        End Get
        Set(ByVal value As Integer)
            ' The setter writes only the text box, so the getter returns the old value until the
            ' box is validated.
            If value <> _firstIt2Show Then txtFirstShown.Text = value.ToString
        End Set
    End Property

    Public Property LastShownIteration() As Integer
        Get
            Return _lastIt2Show
        End Get
        Set(ByVal value As Integer)
            If value <> _lastIt2Show Then txtLastShown.Text = value.ToString
        End Set
    End Property

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        If Me.DesignMode Then
            Return
        End If
        ' Shows the stored bounds in the boxes; the designer return above skips this.
        txtFirstShown.Text = _firstIt2Show.ToString
        txtLastShown.Text = _lastIt2Show.ToString
    End Sub

    Private Sub txtLastShown_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLastShown.Validated
        ' Parse is safe here only because Validating has already rejected bad text; a cancelled
        ' Validating stops Validated from running, and the Enter path returns early on cancel.
        _lastIt2Show = Integer.Parse(txtLastShown.Text)
        NeedImmediateRefresh = True
    End Sub
    Private Sub txtLastShown_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtLastShown.Validating

        Dim val As Integer = 0
        ' For example, "-2", "1.5" or "abc" are rejected, while "-1" and "0" are accepted.
        If Not Integer.TryParse(txtLastShown.Text, val) OrElse val < -1 Then
            MMInvalidFirst2PlotInput.Show(New Log(LogCategories.Warning, """" & txtLastShown.Text & """ is not a valid input for the last shown iteration input field.  The input must be an integer greater than or equal to -1."))
            e.Cancel = True
            Return
        End If

    End Sub
    Private Sub txtFirstShown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFirstShown.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            ' Enter runs validation by hand so the value is committed without focus leaving the
            ' box. If validation cancels, the text stays as typed so the user can correct it.
            txtFirstShown_Validating(sender, cea)
            If cea.Cancel = True Then Return
            txtFirstShown_Validated(sender, System.EventArgs.Empty)
            ' Marking the key handled keeps the Enter character from being processed further.
            ' Selecting all lets the next value be typed straight over the old one.
            e.Handled = True
            txtFirstShown.SelectAll()
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            ' Escape drops the pending edit by restoring the last committed bound.
            txtFirstShown.Text = _firstIt2Show.ToString
            e.Handled = True
        End If
    End Sub

    Private Sub txtLastShown_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLastShown.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) Then
            Dim cea As New System.ComponentModel.CancelEventArgs
            txtLastShown_Validating(sender, cea)
            If cea.Cancel = True Then Return
            ' This mirrors the first-iteration handler, committing the last bound the same way.
            txtLastShown_Validated(sender, System.EventArgs.Empty)
            e.Handled = True
            txtLastShown.SelectAll()
        ElseIf e.KeyChar = ChrW(Keys.Escape) Then
            txtLastShown.Text = _lastIt2Show.ToString
            e.Handled = True
        End If
    End Sub
    Private Sub txtFirstShown_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFirstShown.Validated
        ' The stored value changes only here, after validation; the refresh flag then makes the
        ' view redraw with the new range.
        _firstIt2Show = Integer.Parse(txtFirstShown.Text)
        NeedImmediateRefresh = True
    End Sub
    Private Sub txtFirstShown_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtFirstShown.Validating

        Dim val As Integer = 0
        If Not Integer.TryParse(txtFirstShown.Text, val) OrElse val < -1 Then
            MMInvalidFirst2PlotInput.Show(New Log(LogCategories.Warning, """" & txtFirstShown.Text & """ is not a valid input for the first shown iteration input field.  The input must be an integer greater than or equal to -1."))
            e.Cancel = True
            Return
        End If

    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
