Imports System.ComponentModel

Public Class MDTMicrogridForm
    Inherits MDTSiteForm

#Region " Fields "

    Protected WithEvents myMicrogrid As Microgrid
    Private myHandlersAttached As Boolean

#End Region

#Region " Properties "

    Public Overridable Property Microgrid() As Microgrid
        Get
            Return myMicrogrid
        End Get
        Set(ByVal value As Microgrid)
            ' Once the form has loaded, detach from the old microgrid before the swap so its events
            ' stop reaching this form, then attach to the new one. Before that, OnLoad attaches.
            If myHandlersAttached Then RemoveMicrogridHandlers()
            myMicrogrid = value
            If myHandlersAttached Then AddMicrogridHandlers()
        End Set
    End Property

#End Region

#Region " Methods "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        AddMicrogridHandlers()
        myHandlersAttached = True
    End Sub

    Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Detach while myMicrogrid still holds the instance the handlers were added to.
        RemoveMicrogridHandlers()
        myHandlersAttached = False
        Me.myMicrogrid = Nothing
    End Sub

    ''' <summary>
    ''' Both hooks may run while myMicrogrid is Nothing, so overrides must check it.
    ''' </summary>
    Protected Overridable Sub AddMicrogridHandlers()
    End Sub

    Protected Overridable Sub RemoveMicrogridHandlers()
    End Sub

#End Region

#Region " Construction "

    '
    ' Constructors
    '

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        MyBase.New()
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = Nothing
    End Sub

    ''' <summary>
    ''' A Nothing mg passes a Nothing site to the base form. The field is set directly, so handlers
    ''' attach only in OnLoad.
    ''' </summary>
    Public Sub New(ByVal mg As Microgrid)
        ' This call is required by the Windows Form Designer.
        MyBase.New(If(mg Is Nothing, Nothing, mg.Site))
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = mg
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form)
        ' This call is required by the Windows Form Designer.
        MyBase.New(parent)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = Nothing
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As System.Windows.Forms.Form)
        ' This call is required by the Windows Form Designer.
        MyBase.New(If(mg Is Nothing, Nothing, mg.Site), parent)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = mg
    End Sub

    Public Sub New(ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        ' This call is required by the Windows Form Designer.
        MyBase.New(parent, utils)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = Nothing
    End Sub

    Public Sub New(ByVal mg As Microgrid, ByVal parent As System.Windows.Forms.Form, ByVal utils As SubformUtilities)
        ' This call is required by the Windows Form Designer.
        MyBase.New(If(mg Is Nothing, Nothing, mg.Site), parent, utils)
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        myMicrogrid = mg
    End Sub
#End Region

End Class
