Imports C1.Win.C1Input
''' <summary>
''' This DropDownControl is constructed with a corresponding
''' "dropdown/popup editor" Control/Form, ucNotesEditorDropDown.
''' The only reason to do it this way in my opinion, is if using
''' the dropdown editor in free form, constructing the Form AND
''' the DropDownControl together, you can wind up having a situation
''' where the control is NOT correctly sized due to the owning
''' form's stretching of the inherited control. So, putting what you
''' want in the dropdown in another Control/Form, then just overlaying
''' that same control into the form used for drop-down, the PROBLEM of
''' the two forms (dropdown and editor) sizing against each other and
''' messing each other up, disappears.
''' In many cases, these secondary ContentSource overlay Form/Control 
''' to be displayed "pops" are so simple they can just be derrived 
''' from the control being used, using inheritance.
''' Non-entity bound objects can use a similar approach - if you already
''' have developed say a detail editor form, you  can create a new simple
''' second form and insert/"paste inherit" the REAL original form into
''' the original form to create both at the same time.
''' BTW - on the KEY to this from the MSDN tech:
''' "If you are creating a user control derived from an existing control and want to put other controls on the user control, you should create a new user control and insert the work surface of the base form directly into the new user control. Dragging and dropping controls onto user controls has significant limitations."
''' 
''' The closest I've seen in C1 Third Party documention for a recommended
''' approach is in the C1Input DropDownControl - only the Example shows 
''' simply binding in a string object to show notes. Rarely is it this
''' simple. 
''' </summary>
''' <remarks></remarks>
Public Class EditNotesDropDownControl

    Inherits C1.Win.C1Input.C1DropDownControl

    ''' <summary>
    ''' Since we call it "editor", implement it as an editor pattern, i.e
    ''' "Entity" here is the intended "Entity" to be edited/displayed.  
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Entity As Entity
        Get
            Return _editor.Entity
        End Get
        Set(ByVal value As Entity)
            _editor.Entity = value
        End Set
    End Property

    Private _editor As ucNotesEditorDropDown

    ''' <summary>
    ''' Closes the drop-down form directly, without going through the close handler above.
    ''' </summary>
    Public Sub Close()
        _editor.Close()
    End Sub

    Private Sub me_DropDownClosed(ByVal sender As Object, ByVal e As C1.Win.C1Input.DropDownClosedEventArgs) Handles Me.DropDownClosed
        ' The write-back must run before Notes is read on the next line; otherwise Value would
        ' get the text from before the edit. Entity must be set before the drop-down closes,
        ' because Notes is read from it.
        _editor.OnDropDownClosed()
        ' Setting Value lets the host, such as a grid cell, pick up the edited notes.
        Me.Value = _editor.Entity.Notes
    End Sub

    ''' <summary>
    ''' The drop-down form is created here, once, and reused for every open. Entity is
    ''' reassigned per row rather than building a new form.
    ''' </summary>
    Public Sub New()

        _editor = New ucNotesEditorDropDown

        ' The drop-down shows this form's content, so its editor is the one that holds the
        ' record.
        Me.DropDownForm = _editor
        Me.ImagePadding = New System.Windows.Forms.Padding(0)
        Me.Name = "cddcEditNotes"
        Me.Size = New System.Drawing.Size(255, 18)
        Me.VisibleButtons = C1.Win.C1Input.DropDownControlButtonFlags.DropDown
        ' Return adds a new line in the notes instead of ending the edit.
        Me.AcceptsReturn = True
    End Sub

End Class
