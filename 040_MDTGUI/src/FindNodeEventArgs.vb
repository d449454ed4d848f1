''' <summary>
''' Holds the criteria of a find-node search as read-only values set once by the constructor, plus a
''' NumFoundItems count that starts at zero and, being the only writable member, lets a handler pass
''' a result back to whoever raised the event.
''' </summary>
Public Class FindNodeEventArgs
    Inherits System.EventArgs
#Region "Attributes"
    ''' <summary>
    ''' Stored exactly as given, with no check for Nothing or empty text.
    ''' </summary>
    Private _Text As String
    Private _Options As MDT.GUI.ucFindNode.MatchOptionsEnum
    Private _MatchCase As Boolean
    Private _SearchNotes As Boolean
    Private _RequireFragility As Boolean
    Private _RequireFailureModes As Boolean
#End Region
#Region "Properties"
    Public ReadOnly Property Text() As String
        Get
            Return Me._Text
        End Get
    End Property
    Public ReadOnly Property Options As ucFindNode.MatchOptionsEnum
        Get
            Return _Options
        End Get
    End Property
    Public ReadOnly Property MatchCase() As Boolean
        Get
            Return Me._MatchCase
        End Get
    End Property
    Public ReadOnly Property SearchNotes() As Boolean
        Get
            Return Me._SearchNotes
        End Get
    End Property
    Public ReadOnly Property RequireFragility() As Boolean
        Get
            Return Me._RequireFragility
        End Get
    End Property
    Public ReadOnly Property RequireFailureModes() As Boolean
        Get
            Return Me._RequireFailureModes
        End Get
    End Property
    ''' <summary>
    ''' Stays 0 unless a handler assigns it.
    ''' </summary>
    Public Property NumFoundItems As Integer = 0
#End Region
#Region "Constructor"
    ''' <summary>
    ''' Creates the event arguments for the FindNode events
    ''' </summary>
    Public Sub New(ByVal str As String, mOptions As ucFindNode.MatchOptionsEnum,
                   ByVal mCase As Boolean, searchNotes As Boolean,
                   needFragility As Boolean, needFailureModes As Boolean)
        Me._Text = str
        Me._Options = mOptions
        Me._MatchCase = mCase
        Me._SearchNotes = searchNotes
        ' The constructor takes the fragility flag before the failure-modes flag, so callers must
        ' pass them in that order; the order of these two assignments has no effect.
        Me._RequireFailureModes = needFailureModes
        Me._RequireFragility = needFragility
    End Sub
#End Region 'Constructor

End Class
