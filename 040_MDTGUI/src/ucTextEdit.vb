''' <summary>
''' A text-editing control with an instruction label above a text box. Text reads and writes the
''' box's contents instead of the control's own caption, and TextBox exposes the box itself for
''' further setup. The constructor fills both after InitializeComponent has created them.
''' </summary>
Public Class ucTextEdit

    Public Property Instructions As String
        Get
            Return Me.labInstructions.Text
        End Get
        Set(ByVal value As String)
            Me.labInstructions.Text = value
        End Set
    End Property

    Public Overrides Property Text() As String
        Get
            Return Me.txtEditText.Text
        End Get
        Set(ByVal value As String)
            Me.txtEditText.Text = value
        End Set
    End Property

    Public ReadOnly Property TextBox() As TextBox
        Get
            Return Me.txtEditText
        End Get
    End Property

    Public Sub New(Optional ByVal initTxt As String = "", Optional ByVal instructions As String = "Edit the following text:")
        Me.InitializeComponent()

        Me.Text = initTxt
        Me.Instructions = instructions
    End Sub

End Class
