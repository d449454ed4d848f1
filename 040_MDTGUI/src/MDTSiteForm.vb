Imports Common
Imports Common.Identified
Imports DRANONO
Imports DRANONO.GUI
Imports Common.Controls.Charting
Imports Common.Controls.Charting.Bundling

''' <summary>
''' Base clase for all MDT Forms.
''' </summary>
''' <remarks></remarks>
Public Class MDTSiteForm
    Inherits MDTForm

#Region "Public Construction"

    Public Sub New()

        MyBase.New()

        InitializeComponent()

        ' Constructors without a Site leave it Nothing, so subclass handler methods must allow a
        ' missing site.
        Me.mySite = Nothing

    End Sub

    Public Sub New(s As Site)

        MyBase.New()

        InitializeComponent()

        Me.mySite = s

    End Sub

    Public Sub New(ByVal parent As Form)

        MyBase.New(parent)

        InitializeComponent()

        Me.mySite = Nothing

    End Sub

    Public Sub New(s As Site, parent As Form)

        MyBase.New(parent)

        InitializeComponent()

        Me.mySite = s

    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)

        MyBase.New(parent, utils)

        InitializeComponent()
        Me.mySite = Nothing

    End Sub

    Public Sub New(s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)

        MyBase.New(parent, utils)

        InitializeComponent()
        Me.mySite = s

    End Sub

#End Region

#Region "Public Properties"

    Public ReadOnly Property Site() As Site
        Get
            Return Me.mySite
        End Get
    End Property

#End Region

#Region "Protected Properties"

    ''' <summary>
    ''' WithEvents lets Handles clauses in subclasses follow whichever Site is assigned. Setting it
    ''' to Nothing detaches them.
    ''' </summary>
    Protected WithEvents mySite As Site

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Causes this screen to display. 
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Handlers are never attached in the designer, but RemoveSiteHandlers still runs on close.
        ' Overrides must cope with handlers that were never added.
        If Not Me.DesignMode Then
            Me.AddSiteHandlers()
        End If
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)

        MyBase.OnFormClosed(e)

        Me.RemoveSiteHandlers()

        ' This is cleared only after RemoveSiteHandlers, which may still need the site to detach
        ' from.
        Me.mySite = Nothing

    End Sub

    ''' <summary>
    ''' Should be overridden to add handlers to the site object.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub AddSiteHandlers()
        'Overridden by subclasses
    End Sub

    ''' <summary>
    '''     Should be overridden to remove handlers from the site object.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub RemoveSiteHandlers()
        'Overridden by subclasses
    End Sub
#End Region

End Class
