Imports System.Drawing
Imports System.Windows.Forms

Namespace GUI.Util
''' <summary>
''' A GraphicalMessageManager whose message is plain text, shown in a read-only multiline TextBox
''' with both scroll bars.
''' </summary>
Public Class GraphicalTextMessageManager
    Inherits GraphicalMessageManager


    ''' <summary>
    ''' Holds the value of the message which is displayed in a TextBox
    ''' when the manager is shown.
    ''' </summary>
    ''' <remarks></remarks>
    Private _msg As String

    ''' <summary>
    ''' Implementation of the abstract method from the base class which
    ''' creates a TextBox control to hold the message.
    ''' </summary>
    ''' <param name="actSize"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMessageControl(ByRef actSize As System.Drawing.Size) As Control
        ' A new TextBox is built on every call from the current _msg, so a Message changed between
        ' shows is picked up. actSize is neither read nor changed here. TabStop is off so tabbing
        ' skips the read-only text.
        Return New TextBox() With { _
            .Multiline = True, _
            .BackColor = SystemColors.Info, _
            .BorderStyle = BorderStyle.Fixed3D, _
            .ReadOnly = True, _
            .Text = _msg, _
            .TabStop = False, _
            .ScrollBars = ScrollBars.Both _
        }
    End Function

    ''' <summary>
    ''' Accessor property for the message which is displayed if this
    ''' manager is Shown.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Property Message As String
        Get
            ' Returns the stored text as is. It may be Nothing when Nothing was passed in.
            Return Me._msg
        End Get
        Set(ByVal value As String)
            ' No validation is done. A Nothing value leaves the TextBox empty, because WinForms
            ' shows Nothing as an empty string.
            Me._msg = value
        End Set
    End Property

    ''' <summary>
    ''' Identical to the internal show method, except first sets 
    ''' the Message to the given argument.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Overridable Function Show(ByVal msg As String) As Boolean
        ' The message is set first and stays set after Show returns, so a later Show() without an
        ' argument repeats it. A subclass override of the Message setter runs here.
        Me.Message = msg
        Return Me.Show()
    End Function

    ''' <summary>
    ''' Constructs a GraphicalTextMessageManager with a particular message,
    ''' style, and showCheckBox setting for the final Dialog's state.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="showCheckBox"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        ' Each constructor hands the layout arguments to the base first and only then stores msg.
        MyBase.New(sty, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Creates a GraphicalTextMessageManager with a specified Execution Location.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="loc"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal loc As Point, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Creates a GraphicalTextMessageManager which is constrained to a particular Size.
    ''' A Rectangle can be formed from this Manager by combining the Execution Location
    ''' and Preferred Size of this Graphical component.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="prefSz"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal prefSz As Size, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, prefSz, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Identical to the MyBase.New(sty, ico), but sets 
    ''' the message.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="ico"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, ico, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Identical to the MyBase.New(sty, prefSz, ico), but sets 
    ''' the message.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="prefSz"></param>
    ''' <param name="ico"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal prefSz As Size, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, prefSz, ico, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Identical to the MyBase.New(sty, loc, ico), but sets 
    ''' the message.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="loc"></param>
    ''' <param name="ico"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal loc As Point, ByVal ico As Icon, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, ico, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Identical to the MyBase.New(sty, loc, prefSz), but sets 
    ''' the message.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="loc"></param>
    ''' <param name="prefSz"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal loc As Point, ByVal prefSz As Size, Optional ByVal showCheckBox As Boolean = True, Optional ByVal title As String = "")
        MyBase.New(sty, loc, prefSz, showCheckBox, title)
        Me._msg = msg
    End Sub

    ''' <summary>
    ''' Identical to the MyBase.New(sty, loc, prefSz, ico), but sets 
    ''' the message.
    ''' </summary>
    ''' <param name="sty"></param>
    ''' <param name="msg"></param>
    ''' <param name="loc"></param>
    ''' <param name="prefSz"></param>
    ''' <param name="ico"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal sty As Style, ByVal msg As String, ByVal loc As Point, ByVal prefSz As Size, ByVal ico As Icon, Optional ByVal showCheck As Boolean = True, Optional ByVal title As String = "")
        ' This overload names the flag showCheck, not showCheckBox. A call that passes it by name
        ' must use showCheck here.
        MyBase.New(sty, loc, prefSz, ico, showCheck, title)
        Me._msg = msg
    End Sub

End Class
End Namespace
