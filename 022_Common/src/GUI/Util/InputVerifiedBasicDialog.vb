Imports System
Imports System.Windows.Forms
Imports System.Drawing

Imports Common.Misc

Namespace GUI.Util
''' <summary>
''' A basic dialog extended to ensure that the input has been verified
''' before it is closed.  Should be used with custom content which uses
''' the IInputVerifiable interface.
''' </summary>
Public Class InputVerifiedBasicDialog(Of ContentType As InputVerifiedUserControl )
    Inherits BasicDialog(Of ContentType)

#Region "Handlers"

    ''' <summary>
    ''' Handler which is called when the user requests to exit the Dialog via an 'X' click, etc.
    ''' Is raised by the underlying Form.
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)

        ' The base handler runs first so that any Cancel it or a FormClosing subscriber sets is
        ' honoured by the check below.
        MyBase.OnFormClosing(e)

        ' Verify and Store the inputs in the control
        If (Not e.Cancel) AndAlso (DialogResult = System.Windows.Forms.DialogResult.OK) AndAlso (Not Content Is Nothing) Then
            ' Only an OK close with content present is verified. Closing by Cancel or the X button
            ' skips both verification and storing.
            If (Content.TestInput().HasErrors) Then
                ' Cancelling keeps the dialog open so the user can correct the input. StoreInput
                ' is never reached with failing input.
                e.Cancel = True
                Exit Sub
            Else
                ' The content type must override both TestInput and StoreInput. The base versions
                ' throw NotSupportedException.
                Content.StoreInput()
            End If
        End If

        ' Exit
        Exit Sub

    End Sub


#End Region


#Region "Construction"

    ''' <summary>
    ''' Instantiates a default InputVerifiedBasicDialog with a title
    ''' of String.Empty.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(Optional ByVal bindAcceptButton As Boolean = True, Optional ByVal bindRejectButton As Boolean = True)
        MyBase.New(bindAcceptButton, bindRejectButton)
    End Sub

    ''' <summary>
    ''' Instantiates an InputVerifiedBasicDialog with a Title.
    ''' </summary>
    ''' <param name="title">Title of the Dialog</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal title As String, Optional ByVal bindAcceptButton As Boolean = True, Optional ByVal bindRejectButton As Boolean = True)
        MyBase.New(title, bindAcceptButton, bindRejectButton)
    End Sub

    ''' <summary>
    ''' Instantiates a InputVerifiedBasicDialog with a title of String.Empty., and sets the Content.
    ''' </summary>
    ''' <param name="cont"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal cont As ContentType, Optional ByVal bindAcceptButton As Boolean = True, Optional ByVal bindRejectButton As Boolean = True)
        Me.New(bindAcceptButton, bindRejectButton)
        ' SetControl runs only after the base dialog and its button bindings exist.
        Me.SetControl(cont)
    End Sub

    ''' <summary>
    ''' Instantiates a BasicDialog with a title and a Content.
    ''' </summary>
    ''' <param name="cont"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal title As String, ByVal cont As ContentType, Optional ByVal bindAcceptButton As Boolean = True, Optional ByVal bindRejectButton As Boolean = True)
        MyBase.New(title, bindAcceptButton, bindRejectButton)
        Me.SetControl(cont)
    End Sub

#End Region


End Class
End Namespace
