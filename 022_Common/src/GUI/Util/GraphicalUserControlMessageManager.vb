Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI.Util
''' <summary>
''' A GraphicalMessageManager which displays a given UserControl as its message.
''' </summary>
''' <typeparam name="ContT">Type of the UserControl which is displayed</typeparam>
''' <remarks></remarks>
Public Class GraphicalUserControlMessageManager(Of ContT As System.Windows.Forms.UserControl)
    Inherits GraphicalMessageManager

    ''' <summary>
    ''' Holds the UserControl which is displayed when the manager is shown.
    ''' </summary>
    ''' <remarks></remarks>
    Private _UserControl As ContT

    ''' <summary>
    ''' The UserControl which is displayed when the manager is shown.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property UserControl As ContT
        Get
            ' This is the same instance that was passed to the constructor, not a copy.
            Return _UserControl
        End Get
    End Property

    ''' <summary>
    ''' Implementation of the abstract method from the base class which
    ''' sizes the UserControl to the given size and returns it.
    ''' </summary>
    ''' <param name="actSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMessageControl(ByRef actSize As System.Drawing.Size) As Control
        ' The same control is resized and returned on every call, so it is reused across shows
        ' rather than rebuilt. The given size replaces any size it had. A Nothing control passed
        ' at construction throws here.
        UserControl.Size = actSize
        Return UserControl
    End Function

    ''' <summary>
    ''' The control is stored by reference, so the caller and this manager share it. Changes made to
    ''' it after construction show up when it is displayed.
    ''' </summary>
    Public Sub New(ByVal sty As Style, ByVal cont As ContT, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal loc As Point, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal prefSz As Size, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, prefSz, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, ico, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal prefSz As Size, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, prefSz, ico, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal loc As Point, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, ico, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal loc As Point, ByVal prefSz As Size, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, prefSz, showCheckBox, title)
        _UserControl = cont
    End Sub

    Public Sub New(ByVal sty As Style, ByVal cont As ContT, ByVal loc As Point, ByVal prefSz As Size, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, prefSz, ico, showCheckBox, title)
        _UserControl = cont
    End Sub

End Class
End Namespace
