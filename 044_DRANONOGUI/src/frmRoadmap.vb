Imports DRANONO.GUI.Controls
Imports DRANONO.GUI.TMOForm

Partial Public Class frmRoadmap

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
    ' Builds the same base arguments as the public constructor, so a designer-built instance is
    ' still usable.
    MyBase.New(Nothing, New Utilities(New Common.Undoing.UndoStack, New NullChangeDetector, New NullChangeSaver))
    InitializeComponent()
  End Sub

#End Region

#Region " Public "

  ''' <summary>
  ''' Intialize a new instance of the <see cref="frmRoadmap">frmRoadmap</see> class.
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
  ''' Intialize a new instance of the <see cref="frmRoadmap">frmRoadmap</see> class.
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
    ' Every instance gets its own undo stack rather than sharing one with the parent.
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
  ''' The gantt control's ViewManager stays Nothing until this runs.
  ''' </summary>
  Protected Overrides Sub OnLoad(e As System.EventArgs)
    MyBase.OnLoad(e)
    ' Runs after MyBase.OnLoad, so these settings are applied last.
    Me.panFormBtns.Visible=false
    Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable               ' Allow form resizing

    ' Assign the ResultViewManager to the control
    ucAllSchedGantts.ViewManager = myViewMgr

    ' Set the title bar text
    ManageFormTitle()

  End Sub
  
  Protected Overrides Sub OnFormClosed(e As System.Windows.Forms.FormClosedEventArgs)
    MyBase.OnFormClosed(e)
    ' Clearing the WithEvents field detaches ChangedStringID, so a closed form no longer rewrites
    ' its title.
    myViewMgr = Nothing
  End Sub

#End Region

#End Region

#Region " Properties "

#Region " Private "

  Protected Overrides ReadOnly Property HelpTopic As String
    Get
      Return "ScheduleProgressPlot.html"
    End Get
  End Property

  ''' <summary>
  ''' Manage the form title.
  ''' </summary>
  ''' <remarks></remarks>
  Protected Overridable Sub ManageFormTitle()

    ' myViewMgr must not be Nothing here. A StringID of Base gives: Upgrade Schedules of "Base"
    ' (Current Configuration).
    Me.Text = "Upgrade Schedules of """ & myViewMgr.StringID & """ (Current Configuration)"

  End Sub

  ''' <summary>
  ''' Keeps the title in step when the configuration is renamed.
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
