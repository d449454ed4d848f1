' Provides a Windows Forms dialog for editing a multi-objective optimizer's niching, caching and
' domination settings, on top of a base SOLLENIX configuration form. OnLoad binds the combo boxes
' and text boxes to the optimizer through a BindingSource. It also attaches parse handlers that
' turn typed text into numbers, plus shared handlers that revert a field on Escape or after
' validation. The error-indicator methods run the optimizer's own checks, set per-control error
' icons and tab images, and merge their logs into the caller's log. Turning niched-design caching
' on or off enables or disables the cache size field through the optimizer's change event.
Imports Common.Events.UtilFuncs
Imports Common.GUI.Util
Imports Common.Application.GUI
Public Class frmConfigureJEGAMOOptmizer
    Inherits DRANONO.GUI.frmConfigureSOLLENIX

#Region " Fields/Constants "

    ''' <summary>
    ''' Data source for the cache-niched combo, so the user can only pick one of the two Boolean
    ''' values.
    ''' </summary>
    Private Shared ReadOnly TRUE_FALSE() As Boolean = {True, False}

#End Region

#Region " Component Overrides "

    ''' <summary>
    ''' The base OnLoad runs first, so its handlers are attached before the binding handlers added
    ''' here.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Bindings are skipped in the designer, where the optimizer field is never assigned by the
        ' public constructor.
        If (Not Me.DesignMode) Then
            'This is done so that the base form handlers
            'come before the binding handlers.
            With Me
                comboNiching.DataSource = JEGAMOOptimizer.AllowedNichingTypes
                comboCacheNiched.DataSource = TRUE_FALSE
                ' Once the binding source points at the optimizer, the Text bindings below exist
                ' and can be indexed; looking up a property name with no binding would give
                ' Nothing and make AddHandler fail.
                Me.JEGAMOOptimizerBindingSource.DataSource = Me.myJEGAMOOptimizer
                AddHandler Me.txtNichePct.DataBindings("Text").Parse, AddressOf Me.nichePctBinding_Parse
                AddHandler Me.txtNichePct.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
                AddHandler Me.txtNichePct.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
                AddHandler Me.txtMaxNicheDes.DataBindings("Text").Parse, AddressOf Me.maxNicheDesBinding_Parse
                AddHandler Me.txtMaxNicheDes.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
                AddHandler Me.txtMaxNicheDes.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
                AddHandler Me.comboNiching.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_KeyUp_EscapeRevert
                AddHandler Me.comboNiching.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundComboBox_Validated_Revert
                AddHandler Me.txtDomCutoff.DataBindings("Text").Parse, AddressOf Me.domCutoffBinding_Parse
                AddHandler Me.txtDomCutoff.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
                AddHandler Me.txtDomCutoff.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
                AddHandler Me.txtMaxNicheCacheSize.DataBindings("Text").Parse, AddressOf Me.maxNicheBufSizeBinding_Parse
                AddHandler Me.txtMaxNicheCacheSize.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
                AddHandler Me.txtMaxNicheCacheSize.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
                ' Sets the starting enabled state of the cache size box; after this, the
                ' CacheNichedDesigns change handler keeps it in step.
                Me.ManageMaxNicheCacheSizeField()
            End With

        End If

    End Sub

    ''' <summary>
    ''' OnFormClosed the JEGAMOOptimizerBindingSource datasource is set to JEGAMOOptimizer as a type
    ''' so that any unsaved modifications to this form are not shown if it is reopened.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Rebinding to the type detaches the optimizer instance, and OnLoad binds it again on the
        ' next open.
        Me.JEGAMOOptimizerBindingSource.DataSource = GetType(JEGAMOOptimizer)

    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Gets/sets the SOLLENIX optimizer whose properties are being configured through this form.
    ''' </summary>
    Protected WithEvents myJEGAMOOptimizer As JEGAMOOptimizer

    Protected Overrides ReadOnly Property HelpTopic() As String
        Get
            Return "MultiObjectiveConfiguration.html"
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <summary>
    ''' Adds change handlers to all of the Solver data source's value-change
    ''' events.
    ''' </summary>
    Protected Overrides Sub AddSolverHandlers()

        Dim sol As JEGAMOOptimizer = Me.myJEGAMOOptimizer

        ' Subscribes to the listed properties' value-change events, then lets the base form add
        ' its own; RemoveSolverHandlers must name the same properties so every handler added here
        ' is removed.
        Me.AddAllValueChangeEvents(Of SOLLENIXInterface)(Me.mySOLLENIXInterface, _
                                                     "NichingPercentage", _
                                                     "NicherName", _
                                                     "CacheNichedDesigns", _
                                                     "MaxNicheCacheSize", _
                                                     "MaxNicheDesigns", _
                                                     "DominationCutoff")

        MyBase.AddSolverHandlers()

    End Sub

    ''' <summary>
    ''' Removes change handlers from all of the Solver data source's
    ''' value-change events.
    ''' </summary>
    Protected Overrides Sub RemoveSolverHandlers()

        Dim sol As JEGAMOOptimizer = Me.myJEGAMOOptimizer

        Me.RemoveAllValueChangeEvents(Of SOLLENIXInterface)(Me.mySOLLENIXInterface, _
                                                        "NichingPercentage", _
                                                        "NicherName", _
                                                        "CacheNichedDesigns", _
                                                        "MaxNicheCacheSize", _
                                                        "MaxNicheDesigns", _
                                                        "DominationCutoff")

        MyBase.RemoveSolverHandlers()

    End Sub

    ''' <summary>
    ''' With no interface set, the log is returned without any checks being run.
    ''' </summary>
    Protected Overridable Function UpdateNichingTabErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        Common.Logging.UtilFuncs.ValidateLog(errLog)

        If (Me.mySOLLENIXInterface Is Nothing) Then
            Return errLog
        End If

        Dim jMoo As JEGAMOOptimizer = Me.myJEGAMOOptimizer
        ' A separate log collects only this tab's entries, so the tab icon reflects the niching
        ' fields alone before they are merged into the caller's log.
        Dim tabLog As New Common.Logging.Log

        tabLog.AddEntry(Me.SetError(Me.txtNichePct, jMoo.CheckNichingPercentage(Nothing), ErrorIconAlignment.MiddleRight, 12))
        tabLog.AddEntry(Me.SetError(Me.txtMaxNicheDes, jMoo.CheckMaxNicheDesigns(Nothing), ErrorIconAlignment.MiddleRight, 12))
        tabLog.AddEntry(Me.SetError(Me.comboNiching, jMoo.CheckNicherName(Nothing), ErrorIconAlignment.MiddleRight, 12))
        tabLog.AddEntry(Me.SetError(Me.txtMaxNicheCacheSize, jMoo.CheckMaxNicheCacheSize(Nothing), ErrorIconAlignment.MiddleRight, 12))

        ' An ImageIndex of -1 shows no icon when every check passes; otherwise the most serious
        ' category's integer value picks the image, so the tab image list must be ordered to match
        ' those category values.
        Me.tpNiching.ImageIndex = If(tabLog.IsEmpty, -1, CInt(tabLog.MostSeriousEntryCategory))

        Return errLog.Merge(tabLog)

    End Function

    ''' <summary>
    ''' The base selection checks run first; the domination cutoff entry is then kept in its own
    ''' log.
    ''' </summary>
    Protected Overrides Function UpdateSelectionTabErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        errLog = MyBase.UpdateSelectionTabErrorIndicators(errLog)

        If (Me.mySOLLENIXInterface Is Nothing) Then
            Return errLog
        End If

        Dim jMoo As JEGAMOOptimizer = Me.myJEGAMOOptimizer
        Dim tabLog As New Common.Logging.Log


        tabLog.AddEntry(Me.SetError(Me.txtDomCutoff, jMoo.CheckDominationCutoff(Nothing), ErrorIconAlignment.MiddleRight, 12))

        ' This assignment replaces any selection tab image set by the base call, and is based only
        ' on the domination cutoff check.
        Me.tpSelection.ImageIndex = If(tabLog.IsEmpty, -1, CInt(tabLog.MostSeriousEntryCategory))

        Return errLog.Merge(tabLog)

    End Function

    Protected Overrides Function UpdateFieldErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log

        ' Base fields are checked first, then the niching tab adds its entries to the same log
        ' object.
        errLog = MyBase.UpdateFieldErrorIndicators(errLog)
        UpdateNichingTabErrorIndicators(errLog)
        Return errLog

    End Function

    ''' <summary>
    ''' The cache size only matters while caching is on, so the box is disabled otherwise.
    ''' </summary>
    Protected Sub ManageMaxNicheCacheSizeField()
        txtMaxNicheCacheSize.Enabled = Me.myJEGAMOOptimizer.CacheNichedDesigns
    End Sub

#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Both combos share this handler.
    ''' </summary>
    Private Sub combo_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
        Handles _
            comboCacheNiched.SelectedIndexChanged, _
            comboNiching.SelectedIndexChanged
        Dim bCombo As ComboBox = TryCast(sender, ComboBox)
        If (bCombo IsNot Nothing) Then
            ' Writing the selection straight to the optimizer means the change takes effect right
            ' away, without waiting for the combo to lose focus. For the cache combo, this raises
            ' the optimizer's change event at once, which toggles the cache size box.
            bCombo.DataBindings("SelectedItem").WriteValue()
        End If
    End Sub

    ''' <summary>
    ''' Each parse handler passes a label, the conversion arguments, the property's current value
    ''' and the shared cancel message to a common parser. Counts and the cutoff use the
    ''' unsigned-integer parser; the percentage uses the real-number parser.
    ''' </summary>
    Private Sub maxNicheDesBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Call Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("max niched designs", e, Me.myJEGAMOOptimizer.MaxNicheDesigns, frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub maxNicheBufSizeBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Call Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("max niche buffer size", e, Me.myJEGAMOOptimizer.MaxNicheCacheSize, frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub domCutoffBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Call Common.Application.GUI.UtilFuncs.uIntegerBinding_Parse("domination cutoff", e, Me.myJEGAMOOptimizer.DominationCutoff, frmBase.MMPropChangeCanceled)
    End Sub

    Private Sub nichePctBinding_Parse(ByVal sender As Object, ByVal e As System.Windows.Forms.ConvertEventArgs)
        Call Common.Application.GUI.UtilFuncs.realBinding_Parse("niching percentage", e, Me.myJEGAMOOptimizer.NichingPercentage, frmBase.MMPropChangeCanceled)
    End Sub

    ''' <summary>
    ''' Runs whenever the optimizer raises ChangedCacheNichedDesigns, not only when the combo is
    ''' edited, so the field state follows every change to the flag.
    ''' </summary>
    Private Sub myJEGAMOOptimizer_ChangedCacheNichedDesigns(ByVal sender As JEGAMOOptimizer, ByVal args As Common.Events.ModifiedValueWithUndoEventArgs(Of Boolean)) _
        Handles myJEGAMOOptimizer.ChangedCacheNichedDesigns
        Me.ManageMaxNicheCacheSizeField()
    End Sub

#End Region

#Region " Construction "

    ''' <summary>
    ''' Constructs a frmConfigureJEGAMOOptimizer.
    ''' </summary>
    Protected Sub New()

        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Constructs a frmConfigureJEGAMOOptimizer with the given JEGAMOOptimizer and 
    ''' given parent form and utilities.
    ''' </summary>
    ''' <param name="jInterface">The JEGAMOOptimizer to be configured through this form.</param>
    ''' <param name="parent">The parent for this form.</param>
    ''' <param name="utils">The utilities class containing shared utility members for the application.</param>
    Public Sub New(ByVal jInterface As DRANONO.JEGAMOOptimizer, ByVal parent As System.Windows.Forms.Form, ByVal utils As TMOForm.Utilities)

        ' The same optimizer is given to the base form as a SOLLENIXInterface and is also kept here
        ' under its own type.
        MyBase.New(DirectCast(jInterface, DRANONO.SOLLENIXInterface), parent, utils)

        ' The designer controls must exist before the optimizer is assigned.
        Me.InitializeComponent()
        ' Assigning the WithEvents field connects the ChangedCacheNichedDesigns handler. OnLoad
        ' later binds the controls to this same instance.
        Me.myJEGAMOOptimizer = jInterface

    End Sub

#End Region

End Class
