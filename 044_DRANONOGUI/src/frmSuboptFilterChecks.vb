Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.TMOForm

Partial Public Class frmSuboptFilterChecks

#Region " Fields "

#Region " Private "

#End Region

#End Region

#Region " Constructors "

#Region " Private "

  ''' <summary>
  ''' A default constructor to satisfy VS Form Designer requirements that should not be used.
  ''' </summary>
  ''' <remarks>Intentionally overrides base to make private.</remarks>
  Protected Sub New()
    ' Same base arguments as the public constructor, so designer instances still work.
    MyBase.New(Nothing, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
    InitializeComponent()
  End Sub

#End Region

#Region " Public "

  ''' <summary>
  ''' Intialize a new instance of the <see cref="frmSuboptFilterChecks">frmSuboptFilterChecks</see> class.
  ''' </summary>
  ''' <param name="viewMgr">The <see cref="ResultViewManager">
  ''' ResultViewManager</see> given to point to the correct ModelConfiguration
  ''' or SimulationCaseConfiguration </param>
  ''' <remarks>The component does not represent a modal dialog, 
  ''' instead it is a part of the HEV GUI and though it may allow updates to the 
  ''' data it represents, these updates are not occurring "within the dialog" 
  ''' but rather occur with respect to maintaining overall data integrity 
  ''' within the HEV GUI.</remarks>
  Public Sub New(ByVal viewMgr As ResultViewManager)
    Me.New(Nothing, viewMgr)
  End Sub

  ''' <summary>
  ''' Intialize a new instance of the <see cref="frmSuboptFilterChecks">frmSuboptFilterChecks</see> class.
  ''' </summary>
  ''' <param name="parent">The parent form.</param>
  ''' <param name="viewMgr">The <see cref="ResultViewManager">
  ''' ResultViewManager</see> given to point to the correct ModelConfiguration
  ''' or SimulationCaseConfiguration</param>
  ''' <remarks>The form does not represent a modal dialog, 
  ''' instead it is a part of the HEV GUI and though it may allow updates to the 
  ''' data it represents, these updates are not occurring "within the dialog" 
  ''' but rather occur with respect to maintaining overall data integrity 
  ''' within the HEV GUI.</remarks>
  Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
    ' Each instance has its own undo stack, separate from the parent's.
    MyBase.New(parent, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
    InitializeComponent()

    ' Store a reference to the ResultViewManager supplied by the calling program
    myViewMgr = viewMgr

  End Sub

#End Region

#End Region

#Region " Properties "

#Region " Public "

  ''' <summary>
  ''' Set/Get the ucFilterChecks control.
  ''' </summary>
  Public Property SuboptFilterControl As Controls.ucSuboptFilterChecks
    Get
      Return Me.ucFilterChecks
    End Get
    Set(value As Controls.ucSuboptFilterChecks)
      ' Detach the old control first. A new one gets the current manager at once, because OnLoad
      ' may already have run.
      Me.Controls.Remove(ucFilterChecks)
      ucFilterChecks = value
      ' Setting Nothing leaves the form without a filter control. OnLoad reads ucFilterChecks, so
      ' a control must be set again before the form loads.
      If ucFilterChecks IsNot Nothing Then
        ucFilterChecks.ViewManager = myViewMgr
        Me.Controls.Add(ucFilterChecks)
        ucFilterChecks.Dock = DockStyle.Fill
        ' Moving the control to the front docks it last, so the Fill control takes only the space
        ' left by the toolstrips and the button panel.
        ucFilterChecks.BringToFront()
        Me.Invalidate()
      End If
    End Set
  End Property

#End Region

#End Region

#Region " Event Handlers "

#Region " Form "

  ''' <summary>
  ''' A control set through SuboptFilterControl before load gets its manager again here.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As System.EventArgs)
    MyBase.OnLoad(e)
    ' Done after MyBase.OnLoad, so these settings are applied last.
    Me.panFormBtns.Visible=false
    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable               ' Allow form resizing

    ' Assign the ResultViewManager to the control
    ucFilterChecks.ViewManager = myViewMgr

    ' Set the title bar text
    ManageFormTitle()

  End Sub
  
  Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Clearing the WithEvents field unhooks ChangedStringID, so a closed form no longer retitles
    ' itself.
    myViewMgr = Nothing
  End Sub

#End Region

#End Region

#Region " Properties "

#Region " Private "

  Protected Overrides ReadOnly Property HelpTopic As String
    Get
      Return "FilterChecks.html"
    End Get
  End Property

  ''' <summary>
  ''' Manage the form title.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overridable Sub ManageFormTitle()

    ' myViewMgr must not be Nothing here. A StringID of Base gives: Suboption Filters for "Base".
    Me.Text = "Suboption Filters for """ & myViewMgr.StringID & """"

  End Sub

  ''' <summary>
  ''' Keeps the title in line with the configuration's current name.
  ''' </summary>
  Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
    ManageFormTitle()
  End Sub

#End Region

#Region " Protected "

  ''' <summary>
  ''' A reference to the associated ResultViewManager
  ''' </summary>
  ''' <remarks></remarks>
  Protected WithEvents myViewMgr As ResultViewManager

#End Region

#End Region


End Class
