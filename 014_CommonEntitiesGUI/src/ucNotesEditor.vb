''' <summary>
''' Hosts a rich-text box bound to the Notes of Entity. Edits do not reach the record by themselves,
''' so the owner must call OnDropDownClosed.
''' </summary>
Public Class ucNotesEditor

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
        ' ONLY necessary for RichText/DropDown
        rtbNotes.DataBindings.Item("Text").WriteValue()
    End Sub

    Private WithEvents myEntity As Entity

    Public Property Entity As Entity
        Get
            Return myEntity
        End Get
        Set(ByVal value As Entity)
            myEntity = value
            ' Rebinding here makes the text box show and write to the newly assigned record.
            EntityBindingSource.DataSource = myEntity
        End Set
    End Property
    Private Sub me_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Drops the record reference when the control is disposed.
        myEntity = Nothing
    End Sub
    Public Sub New()
        ' Required for Designer Visual
        InitializeComponent()

    End Sub

End Class
