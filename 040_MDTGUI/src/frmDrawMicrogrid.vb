Partial Public Class frmDrawMicrogrid

    Public Overrides Property Microgrid As Microgrid
        Get
            Return MyBase.Microgrid
        End Get
        Set(value As Microgrid)
            ' Set the base first so that Me.Microgrid already returns the new value when the
            ' diagram is rebuilt.
            MyBase.Microgrid = value

            ' Repopulate the diagram
            ucdDiagram.Initialize(Me.Microgrid)

        End Set
    End Property

    Private Class MyDataTester

        ' There are no tasks needed for this.

        Inherits DataTester

        Private ReadOnly _mg As Microgrid
        Private ReadOnly _wn As WaterNetwork

        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry,
                                            mgr As Common.Wizard.GUI.WizardTreeManager) As Common.Logging.Log
            Return ErrorTest(entry, _mg, _wn)
        End Function

        Public Shared Function ErrorTest(entry As Common.Wizard.GUI.WizardTreeEntry,
                                         mg As Microgrid,
                                         wn As WaterNetwork) As Common.Logging.Log
            ' When wn is Nothing, the ?. operator makes newLog Nothing, and that is passed on as
            ' is.
            Dim newLog As Common.Logging.Log = wn?.CheckHasUsableTimePatterns(Nothing)
            ' mg must not be Nothing, because BuildAllPaths is called on it directly.
            Return Common.Entities.UtilFuncs.VerifyEntities(mg.BuildAllPaths(False), newLog, Nothing)
        End Function


        Public Overrides Function TestEntry(entry As Common.Wizard.GUI.WizardTreeEntry) As Common.Logging.Log
            Return TaskTest(entry, _mg, _wn)

        End Function

        ''' <summary>
        ''' An empty log reports no task problems.
        ''' </summary>
        Public Shared Function TaskTest(entry As Common.Wizard.GUI.WizardTreeEntry,
                                        mg As Microgrid,
                                        wn As WaterNetwork) As Common.Logging.Log
            ' There are no tasks for this GUI.
            Return New Common.Logging.Log
        End Function

        Public Sub New(mg As Microgrid)
            _mg = mg
        End Sub

    End Class

    ''' <summary>
    ''' The tester keeps the microgrid given here and does not follow later reassignments on a form.
    ''' </summary>
    Public Shared Function CreateDataTester(mg As Microgrid) As Common.Wizard.GUI.IWizardGridEntryTester
        Return New MyDataTester(mg)
    End Function

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)
        ucdDiagram.ResetToolTip(toolTip)

        ' Apply the existing color scheme if there is one.
        ApplyDiagramConfig()

    End Sub

    Private Sub ApplyDiagramConfig()
        ' With no saved configuration, the diagram keeps its designer defaults.
        Dim ui As CustomSavedData = Utilities.UIConfiguration
        If ui IsNot Nothing Then
            ucdDiagram.ApplyDiagramConfig(ui)
        End If
    End Sub

    ''' <summary>
    ''' Microgrid is assigned only after InitializeComponent because its setter calls ucdDiagram,
    ''' which is Nothing until then. Assigning Nothing still runs Initialize(Nothing).
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = Nothing
    End Sub

    Public Sub New(mg As Microgrid)
        MyBase.New(mg)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = mg
    End Sub

    Public Sub New(parent As Form)
        MyBase.New(parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = Nothing
    End Sub

    Public Sub New(mg As Microgrid, parent As Form)
        MyBase.New(mg, parent)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = mg
    End Sub

    Public Sub New(parent As Form, utils As SubformUtilities)
        MyBase.New(parent, utils)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = Nothing

    End Sub

    Public Sub New(mg As Microgrid, parent As Form, utils As SubformUtilities)
        MyBase.New(mg, parent, utils)


        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Microgrid = mg
    End Sub
End Class
