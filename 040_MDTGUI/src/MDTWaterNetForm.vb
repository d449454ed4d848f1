Option Strict On
Option Explicit On
''' <summary>
''' Class to represent an MDT-specific form with an underlying water system database connection.
''' </summary>
Public Class MDTWaterNetForm
    Inherits MDTSiteForm

#Region "Public Methods"

    ''' <summary>
    ''' Default constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.myWaterNet = Nothing
    End Sub

    ''' <summary>
    ''' Construct a new form with the given site data connection and underlying water data connection.
    ''' </summary>
    ''' <param name="wn">The data connection.</param>
    Public Sub New(ByVal wn As WaterNetwork)
        ' Guarding wn keeps a Nothing network from throwing; the base then gets a Nothing
        ' site.
        MyBase.New(If(wn Is Nothing, Nothing, wn.Site))
        InitializeComponent()
        ' The field is set directly rather than through the property, so no handlers are
        ' attached here; they attach in OnLoad.
        Me.myWaterNet = wn
    End Sub

    ''' <summary>
    ''' Construct a new form with a parent form and site data connection from the 
    ''' parent form. If the site data connection is changed, the change will be 
    ''' pushed to the parent form.
    ''' </summary>
    ''' <param name="parent">The parent form.</param>
    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()
        Me.myWaterNet = Nothing
    End Sub

    ''' <summary>
    ''' Construct a new form with a parent form, site data connection from the parent, 
    ''' and an underlying data connection. If the site connection is changed, the 
    ''' change will be pushed to the parent. If the parent connection is changed, 
    ''' the underlying connection will be changed to match the parent if the 
    ''' underlying connection is somehow incompatible. If the underlying connection is 
    ''' changed and there is a parent, then the change will be pushed to the parent 
    ''' if it is compatible.
    ''' </summary>
    ''' <param name="wn">The data connection.</param>
    ''' <param name="parent">The parent form.</param>
    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form)
        MyBase.New(If(wn Is Nothing, Nothing, wn.Site), parent)
        InitializeComponent()
        Me.myWaterNet = wn
    End Sub

    ''' <summary>
    ''' Construct the form with a parent form and a collection of subform utilities
    ''' for use with other subforms opened by this form.
    ''' </summary>
    ''' <param name="parent">The form's parent.</param>
    ''' <param name="utils">The utilities for opening subforms.</param>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()
        Me.myWaterNet = Nothing
    End Sub

    ''' <summary>
    ''' Construct the form with a data connection, a parent form, and a utilities 
    ''' collection for use with subforms.
    ''' </summary>
    ''' <param name="wn">The data connection.</param>
    ''' <param name="parent">The form's parent.</param>
    ''' <param name="utils">The utilities for opening subforms.</param>
    Public Sub New(ByVal wn As WaterNetwork, ByVal parent As Form, ByVal utils As SubformUtilities)
        ' The same guard as the single-argument constructor, passing the parent and utilities
        ' through.
        MyBase.New(If(wn Is Nothing, Nothing, wn.Site), parent, utils)
        InitializeComponent()
        Me.myWaterNet = wn
    End Sub

    ''' <summary>
    ''' Gets or assigns the water network for this form.
    ''' </summary>
    Public Overridable Property WaterNetwork As WaterNetwork
        Get
            Return myWaterNet
        End Get
        Set(ByVal value As WaterNetwork)
            ' Detach before swapping so overrides still reach the old network and unhook from
            ' it; otherwise it keeps calling this form. Assigning the same network detaches
            ' and reattaches its handlers.
            Me.RemoveWaterNetHandlers()
            myWaterNet = value
            ' Before the form has loaded, OnLoad attaches the handlers instead.
            If myLoaded Then Me.AddWaterNetHandlers()
        End Set
    End Property

#End Region

#Region "Protected Methods"

    ''' <summary>
    ''' Extends MyBase.OnLoad and adds handlers for events raised by the 
    ''' water network.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)
        ' The designer also loads the form; skipping this keeps design-time instances from
        ' calling derived handler code.
        If Not Me.DesignMode Then
            Me.AddWaterNetHandlers()
            myLoaded = True
        End If
    End Sub

    ''' <summary>
    ''' Extends MyBase.OnFormClosed and removes this form's handlers for the water network.
    ''' </summary>
    ''' <param name="e">The event arguments.</param>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        ' Remove handlers while myWaterNet still holds the network so overrides can unhook
        ' from it.
        Me.RemoveWaterNetHandlers()
        ' Clearing the WithEvents field also unhooks any Handles-clause handlers and drops the
        ' form's reference to the network.
        myWaterNet = Nothing
    End Sub

    ''' <summary>
    ''' Implement to add handlers for events raised by water network.
    ''' </summary>
    Protected Overridable Sub AddWaterNetHandlers()
    End Sub

    ''' <summary>
    ''' Implement to remove handlers for events raised by water network.
    ''' </summary>
    Protected Overridable Sub RemoveWaterNetHandlers()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Handles the form's data link to the water network.
    ''' </summary>
    Protected WithEvents myWaterNet As WaterNetwork

    ''' <summary>
    ''' Whether OnLoad has attached the water network handlers.
    ''' </summary>
    Private myLoaded As Boolean

#End Region

End Class
