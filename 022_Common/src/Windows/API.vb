Imports System.Windows.Forms

Namespace Windows
''' <summary>
''' Calls into the Windows API (user32) used by the user interface.  Where user32 is not
''' present (Mono on Linux) the redraw and focus helpers fall back on managed WinForms.
''' </summary>
Public NotInheritable Class API

    Private Const WM_SETREDRAW As Integer = 11

    ''' <summary>
    ''' Sends a window message to the window with the given handle.
    ''' </summary>
    Public Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    Private Declare Function GetFocus Lib "user32" () As IntPtr

    ''' <summary>
    ''' Stops the control from redrawing itself until <see cref="ResumeRedraw"/> is called.
    ''' </summary>
    Public Shared Sub SuspendRedraw(ByVal cont As Control)
        Try
            SendMessage(cont.Handle, WM_SETREDRAW, 0, 0)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            cont.SuspendLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Lets the control redraw itself again, after <see cref="SuspendRedraw"/>.
    ''' </summary>
    ''' <param name="refresh">Whether the control is repainted at once.</param>
    Public Shared Sub ResumeRedraw(ByVal cont As Control, Optional ByVal refresh As Boolean = True)
        Try
            SendMessage(cont.Handle, WM_SETREDRAW, 1, 0)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            cont.ResumeLayout()
        End Try
        If refresh Then cont.Refresh()
    End Sub

    ''' <summary>
    ''' Returns the control of this application which has the keyboard focus, or Nothing.
    ''' </summary>
    Public Shared Function GetFocusControl() As Control
        Try
            Return Control.FromChildHandle(GetFocus())
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Follow the active controls down from the active form.
            Dim cont As Control = Form.ActiveForm
            Do While TypeOf cont Is ContainerControl AndAlso DirectCast(cont, ContainerControl).ActiveControl IsNot Nothing
                cont = DirectCast(cont, ContainerControl).ActiveControl
            Loop
            If cont IsNot Nothing AndAlso cont.Focused Then Return cont
            Return Nothing
        End Try
    End Function

    Private Sub New()
    End Sub

End Class
End Namespace
