''' <summary>
''' Drop-down form shell around ucNotesEditor. Layout and binding stay in the inner control so the
''' form and the editor do not size against each other.
''' </summary>
Public Class ucNotesEditorDropDown
    Inherits C1.Win.C1Input.DropDownForm

    ''' <summary>
    ''' For a control that takes it's value from a data bound dropdown,
    ''' depending on the dropdown control in use, it may/may not be necessary
    ''' to do a manual intervention to insure we write the bound value back to 
    ''' the source object's binding column/property.
    '''   The RichText Box doesn't appear to notify the binding of the new value
    ''' change, so to adjust the underlying object's property, we need 
    ''' to issue a "write-value" call as shown below.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub OnDropDownClosed()
        ' Pushes the edited text into the record.
        ucEditor.OnDropDownClosed()
    End Sub

    Public Property Entity As Entity
        Get
            Return ucEditor.Entity
        End Get
        Set(ByVal value As Entity)
            ' The record lives only in the inner editor; this form keeps no copy.
            ucEditor.Entity = value
        End Set
    End Property
    
    Public Sub New()
        ' Required for Designer Visual
        InitializeComponent()

    End Sub

End Class
