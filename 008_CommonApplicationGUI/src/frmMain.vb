Imports Common.Undoing

''' <summary>
''' This form represents the main mdi form for the 
''' application.
''' </summary>
Public Class frmMain
    Inherits frmBase

#Region "UI Helpers"
    '    'can move the location of the next 3 to a  more logical location if need be
    Protected Overridable Function ManageFormTitle(ByVal fileName As String, Optional ByVal maxWdth As Integer = 150, Optional ByVal includeAppTitle As Boolean = True, Optional ByVal includeVersion As Boolean = True, Optional ByVal allowFullpath As Boolean = True) As String
        ' The version is only written to the title when includeVersion is set; otherwise the
        ' existing title text is kept and appTitle goes unused.
        Dim appTitle As String = If(includeAppTitle, My.Application.Info.Title, "")
        Dim addy As String
        ' Mono's MDI parent reads back its title with " - [child]" added, so the title is kept here.
        Dim title As String = Me.Text

        If (includeVersion) Then
            Dim appVersion As Version = My.Application.Info.Version
            title = appTitle + " " + appVersion.Major.ToString + "." + appVersion.Minor.ToString
            Me.Text = title
        End If

        ' With no file name, the title is the application name and version alone.
        If (String.IsNullOrEmpty(fileName)) Then
            Return Me.Text
        End If

        addy = title
        'do we have room for full path
        If allowFullpath Then
            addy = addy & " (" & fileName & ")"
            ' maxWdth counts characters, not pixels.
            If SetTextIfShortEnough(addy, maxWdth) Then Return Me.Text
        End If

        'Full path didn't fit, try with just filename
        Dim file As String = IO.Path.GetFileName(fileName)
        addy = title & " (" & file & ")"
        If SetTextIfShortEnough(addy, maxWdth) Then Return Me.Text

        'still to big truncate filename
        Dim overage As Integer = addy.Length - maxWdth + 3 '3 is to account for the elipsis and parens terminator
        ' Worked example: the title with the file name is 160 characters and maxWdth is 150, so
        ' overage is 13. Dropping 13 characters and adding "..." gives 150.
        file = file.Substring(0, Math.Max(0, file.Length - overage)) & "..."
        addy = title & " (" & file & ")"
        SetTextIfShortEnough(addy, maxWdth)
        Return Me.Text

    End Function

    Protected ReadOnly Property MDIClient As MdiClient
        Get
            Return FindMDIClient()
        End Get
    End Property

    Private Function SetTextIfShortEnough(ByVal txt As String, ByVal maxLen As Integer) As Boolean
        If (txt.Length <= maxLen) Then
            Me.Text = txt
            Return True
        Else
            Return False
        End If
    End Function

    Private _mdiClient As MdiClient = Nothing
    Private Function FindMDIClient() As MdiClient
        ' The first MdiClient found among the form's controls is cached.
        If (_mdiClient IsNot Nothing) Then Return _mdiClient
        For Each ctl As Control In Me.Controls
            _mdiClient = TryCast(ctl, MdiClient)
            If _mdiClient IsNot Nothing Then Exit For
        Next
        Return _mdiClient
    End Function
    ''' <summary>
    ''' Clears the cache so the next lookup scans the controls again.
    ''' </summary>
    Private Sub frmMain_ControlRemoved(sender As Object, e As ControlEventArgs) Handles Me.ControlRemoved
        If (e.Control Is _mdiClient) Then _mdiClient = Nothing
    End Sub
#End Region

    Public Sub New()
        Me.New(New UndoStack)
    End Sub

    Public Sub New(ByVal uStack As UndoStack)
        MyBase.New(uStack)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

End Class
