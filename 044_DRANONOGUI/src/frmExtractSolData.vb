Imports Common.GUI
Imports Common.Identified
Imports Common.Events
Imports Common.IO
Imports Common.Undoing

Public Class frmExtractSolData : Inherits TMOForm

#Region "constructor"

    ' not to be used, but required by the designer
    Protected Sub New()
        MyBase.New(Nothing, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref = "frmExtractSolData" /> class.
    ''' </summary>
    ''' <param name="viewMgr">A shared copy of the result view manager through which changes to the solution data are to be performed.</param>
    Public Sub New(ByVal viewMgr As ResultViewManager)
        ' Builds the form with no parent form.
        Me.New(Nothing, viewMgr)
    End Sub

    ''' <summary>
    ''' Initializes a new instance of the <see cref = "frmExtractSolData" /> class.
    ''' </summary>
    ''' <param name="parent">The parent form.</param>
    ''' <param name="viewMgr">A result view manager to be used as data source.</param>
    Public Sub New(ByVal parent As Form, ByVal viewMgr As ResultViewManager)
        MyBase.New(parent, New TMOForm.Utilities(New Common.Undoing.UndoStack(), New TMOForm.NullChangeDetector(), New TMOForm.NullChangeSaver()))

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.myViewMgr = viewMgr
    End Sub

#End Region

#Region "event-aware properties"

    ''' <summary>
    ''' WithEvents, so assigning this field attaches or detaches the ChangedStringID handler.
    ''' </summary>
    Protected WithEvents myViewMgr As ResultViewManager

#End Region

#Region "specific form properties"
    ''' <summary>
    ''' The setter only removes the old control from Controls; disposing it is left to the
    ''' caller.
    ''' </summary>
    Public Property ExtractSolDataControl() As Controls.ucExtractSolutionData
        Get
            Return Me.ucExtractSolDat
        End Get
        Set(ByVal value As Controls.ucExtractSolutionData)
            Me.Controls.Remove(Me.ucExtractSolDat)
            Me.ucExtractSolDat = value
            If Not Me.ucExtractSolDat Is Nothing Then
                Me.Controls.Add(Me.ucExtractSolDat)
                Me.ucExtractSolDat.Dock = System.Windows.Forms.DockStyle.Fill
                ' Docked controls are laid out from the back, so the front-most Fill control
                ' takes only the space left by the toolstrip panels and button panel.
                Me.ucExtractSolDat.BringToFront()
                Me.Invalidate()
            End If
        End Set
    End Property
#End Region

    ''' <summary>Extends the base implementation to perform an additional action when the form has loaded.</summary>
    ''' <param name="e">An <see cref="{EventArgs}" /> containing the event data.</param>
    ''' <remarks>Initializes the user interface elements, other data bindings and populates data in user controls.</remarks>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        ' first perform generic handling
        MyBase.OnLoad(e)

        Me.panFormBtns.Visible = False
        ' Set at run time as well so the window stays resizable whatever the base form sets.
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable

        ' set the view manager
        Me.ucExtractSolDat.ViewManager = Me.myViewMgr

        ' create caption
        Call Me.ManageFormTitle()
    End Sub

    ''' <summary>
    ''' Finishes closing of the form.
    ''' </summary>
    ''' <param name="e">A <see cref="FormClosedEventArgs"/> containing the event data.</param>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Assigning Nothing to a WithEvents field unhooks the Handles clause, so renames no
        ' longer reach the closed form.
        Me.myViewMgr = Nothing ' logs out!
    End Sub


#Region "form elements"

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            ' No help topic is given for this window.
            Return ""
        End Get
    End Property

    Protected Overridable Sub ManageFormTitle()
        ' With StringID "Run A" the title reads Solution Data of "Run A".
        Me.Text = "Solution Data of " & """" & Me.myViewMgr.StringID() & """"
    End Sub

    Private Sub myViewMgr_ChangedStringID(ByVal sender As Common.Identified.IStringIdentified, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of String)) Handles myViewMgr.ChangedStringID
        ' Keeps the title in step when the solution set is renamed.
        Me.ManageFormTitle()
    End Sub

#End Region

End Class
