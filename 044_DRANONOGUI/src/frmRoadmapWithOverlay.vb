Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.TMOForm

Partial Public Class frmRoadmapWithOverlay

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
    ' Uses the same base arguments as the public constructor, so the designer gets a usable
    ' instance.
    MyBase.New(Nothing, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
    InitializeComponent()
  End Sub

#End Region

#Region " Public "

  ''' <summary>
  ''' Intialize a new instance of the <see cref="frmRoadmapWithOverlay">frmRoadmapWithOverlay</see> class.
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
  ''' Intialize a new instance of the <see cref="frmRoadmapWithOverlay">frmRoadmapWithOverlay</see> class.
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
    ' Every form gets a fresh undo stack of its own, not the parent's.
    MyBase.New(parent, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
    InitializeComponent()

    ' Store a reference to the ResultViewManager supplied by the calling program
    myViewMgr = viewMgr

  End Sub

#End Region

#End Region

#Region " Event Handlers "

#Region " Form "

  ''' <summary>
  ''' The overlaid schedule control has no ViewManager until this runs.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As System.EventArgs)
    MyBase.OnLoad(e)
    ' Placed after MyBase.OnLoad, so these settings win over anything set earlier in loading.
    Me.panFormBtns.Visible=false
    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable               ' Allow form resizing

    ' Assign the ResultViewManager to the control
    ucSchedGantt.ViewManager = myViewMgr

    ' Set the title bar text
    ManageFormTitle()

  End Sub

  Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Setting the WithEvents field to Nothing removes the ChangedStringID handler, so rename
    ' events stop reaching a closed form.
    myViewMgr = Nothing
  End Sub

#End Region

#End Region

#Region " Properties "

#Region " Private "

  Protected Overrides ReadOnly Property HelpTopic As String
    Get
      Return "RoadmapWithOverlay.html"
    End Get
  End Property

  ''' <summary>
  ''' Manage the form title.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overridable Sub ManageFormTitle()

    ' Fails if myViewMgr is Nothing. A StringID of Base yields: Upgrade Schedules of "Base"
    ' (Current Configuration).
    Me.Text = "Upgrade Schedules of """ & myViewMgr.StringID & """ (Current Configuration)"

  End Sub

  Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
    ' Renaming the configuration updates the title while the form is open.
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
