Imports Common.GUI.Util
Imports Common.Logging

Namespace GUI.Util
''' <summary>
''' User control designed to be used as the interior of a dialog-like matrix.  The dialog view will
''' use the TestInput and especially the StoreInput methods to ensure that all changes are carried 
''' over to the underlying data model.
''' </summary>
''' <remarks></remarks>
Public Class InputVerifiedUserControl
    Inherits System.Windows.Forms.UserControl
    Implements IInputVerifiable

    ''' <summary>
    ''' Tests the given user input, and returns a Log of the results.  
    ''' It is up to the particular type to determine when this method will be
    ''' called and how it's results will be used.
    ''' This method MUST be overridden by subclasses.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function TestInput() As Logging.Log Implements IInputVerifiable.TestInput
        ' The class is not MustInherit, so a missing override is caught only at run time, when the
        ' dialog calls this on an OK close.
        Throw New NotSupportedException("The type " + Me.GetType().Name + " has not re-implemented the TestInput method which must be overridden from the InputVerifiedUserControl base class.")
    End Function

    ''' <summary>
    ''' Saves the local state of the user input into the underlying object(s).
    ''' Prior to this method being called the TestInput method of 
    ''' IInputVerifiable SHOULD verify that the user's input is acceptable.
    ''' This method MUST be overridden by subclasses.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub StoreInput()
        ' InputVerifiedBasicDialog calls this only after TestInput reports no errors.
        Throw New NotSupportedException("The type " + Me.GetType().Name + " has not re-implemented the StoreInput method which must be overridden from the InputVerifiedUserControl base class.")
    End Sub

    ''' <summary>
    ''' The default constructor only needs to instantiate 
    ''' the components container.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
End Namespace
