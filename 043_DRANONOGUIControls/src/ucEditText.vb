''' <summary>
''' Pairs an instruction label with an editable text box. Instructions and the overridden Text read
''' and write those two controls directly, and TextBox exposes the box itself. The constructor sets
''' both after designer initialization, defaulting to empty text and a generic prompt.
''' </summary>
Public Class ucEditText
    Public Property Instructions As String
        Get
            Return labInstructions.Text
        End Get
        Set(ByVal value As String)
            labInstructions.Text = value
        End Set
    End Property

    Public Overrides Property Text As String
        Get
            Return txtEditText.Text
        End Get
        Set(ByVal value As String)
            txtEditText.Text = value
        End Set
    End Property

    Public ReadOnly Property TextBox As TextBox
        Get
            Return txtEditText
        End Get
    End Property

    Public Sub New(Optional ByVal initTxt As String = "", Optional ByVal instructions As String = "Edit the following text:")

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Text = initTxt
        Me.Instructions = instructions

    End Sub
End Class
