Namespace Misc
''' <summary>
''' Base class for showing hideable messages
''' </summary>
''' <remarks></remarks>
Public MustInherit Class MessageManager
    ''' <summary>
    ''' Both flags start False, so a new manager will show and has not yet shown.
    ''' </summary>
    Private ReadOnly _dontShowAgain As New Threading.ReadWriteLockable(Of Boolean)(False)
    Private ReadOnly _hasBeenShown As New Threading.ReadWriteLockable(Of Boolean)(False)

    ''' <summary>
    ''' Simple constructor
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copy constructor
    ''' </summary>
    ''' <param name="copy"></param>
    Public Sub New(copy As MessageManager)
        ' The copy reads and writes through the overridable properties, so subclass overrides run
        ' during construction.
        WillShow = copy.WillShow
        Me._hasBeenShown.Value = copy.HasShown
    End Sub


    ''' <summary>
    ''' Shows the message.
    ''' </summary>
    ''' <returns>True if/when the dialog is shown</returns>
    Public Overridable Function Show() As Boolean
        ' HasShown is set without checking WillShow, and this base version always returns True.
        Me._hasBeenShown.Value = True
        Return True
    End Function

    ''' <summary>
    ''' Indicates whether the Message has been shown at least once
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    Public Overridable ReadOnly Property HasShown As Boolean
        Get
            Return Me._hasBeenShown.Value
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether or not this Message "will" show if and when
    ''' Show is called.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>This method was "don't show again" - it has been inverted for logic purposes</remarks>
    Public Overridable Property WillShow As Boolean
        Get
            ' The flag is stored inverted: WillShow is True exactly when "don't show again" is
            ' False.
            Return Not Me._dontShowAgain.Value
        End Get
        Set(ByVal value As Boolean)
            Me._dontShowAgain.Value = Not value
        End Set
    End Property
End Class

End Namespace
