' Holds the diagram's display settings as serializable properties, plus a bag of extra values
' keyed by string and reached through the default indexer.
#Region "Option Statements"

Option Strict On
Option Explicit On
Option Infer Off

#End Region 'Option Statements

#Region "Imports"

Imports Northwoods.Go

#End Region 'Imports

#Region "Classes"

<System.Serializable()> _
Public Class DiagramConfiguration

#Region "Constructor"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region 'Constructor

#Region "Properties"

    Public Property StrokeStyle As GoStrokeStyle = GoStrokeStyle.Bezier

    Public Property Scale As Single = 1

    Public Property Location As PointF = PointF.Empty

    Public Property ShowDiesels As Boolean = True

    Public Property ShowGrid As Boolean = True

    ''' <summary>
    ''' The 10 is only an initial capacity and does not limit how many entries it holds.
    ''' </summary>
    Private _configEntries As New Dictionary(Of String, Object)(10)

    ''' <summary>
    ''' Reading a missing name returns Nothing and assigning Nothing removes the name, so a stored
    ''' Nothing and an absent entry look the same; names are matched case-sensitively.
    ''' </summary>
    Default Public Property ConfigurationEntry(ByVal byName As String) As Object
        Get
            Dim value As Object = Nothing
            _configEntries.TryGetValue(byName, value)
            Return value
        End Get
        Set(ByVal value As Object)
            If _configEntries Is Nothing Then _configEntries = New Dictionary(Of String, Object)(10)
            If value Is Nothing Then
                _configEntries.Remove(byName)
            Else
                _configEntries(byName) = value
            End If
        End Set
    End Property

#End Region 'Properties

End Class 'DiagramConfiguration

#End Region 'Classes
