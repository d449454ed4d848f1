' Edits a site's deployment settings, a duration in whole days and a start timing, by keeping its
' power utility to one failure mode whose MTTR holds the duration in hours and whose MTBF holds
' the timing. Random timing is stored as an exponential distribution. A fixed start day, including
' the four season buttons, is stored as a placement distribution: its initial part is the start
' offset in hours from January 1, and duration edits set its subsequent part to 8760 hours less
' the duration. Control events write to the model through undo packs. Model, failure mode,
' distribution and undo/redo events run ResetAllFields, which redraws the controls with their own
' handlers detached so the redraw writes nothing back. MyDataTester runs the same kinds of checks
' for wizard grid entries without the form.
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports System.Windows.Forms
Imports MDT.Utilities
Imports MDT.MathFuncs
Imports MDT.GUI.UtilFuncs
Imports System.ComponentModel
Imports Common
Imports Common.Databinding
Imports Common.Util
Imports Common.Undoing
Imports Common.Threading
Imports Common.Events
Imports Common.Measures
Imports Common.Distributions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Wizard
Imports Common.Wizard.GUI
Imports MDT.GUI.VisInterfaces
Imports libJEGAFE_m_r_mt_dl
Imports MDT.GUI.SOLLENIXWizards
Partial Public Class frmDeploymentSettings
    Inherits MDT.GUI.MDTSiteForm

    ''' <summary>
    ''' Checks a site for wizard grid entries without an open form: ErrorTest flags bad text fields
    ''' and an out-of-range duration, TaskTest flags to-do notes, and Test checks a failure mode's
    ''' usability against the site's power utility.
    ''' </summary>
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Site that the TestEntry overloads check; set once by the constructor.
        ''' </summary>
        Private ReadOnly _site As Site

        ''' <summary>
        ''' Wizard error pass; the manager argument is not used.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Log
            Return ErrorTest(entry, _site)
        End Function

        ''' <summary>
        ''' UpdateUserData is given each check's result together with the name of the text box it
        ''' belongs to, so entries in errLog carry their field.
        ''' </summary>
        Public Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal s As Site) As Log
            Dim errLog As Log = New Log()

            Dim tnav As TextBoxNavigation = New TextBoxNavigation(0)

            UpdateUserData(errLog, s.CheckStringID(), entry, _
                           (New Pair(Of String, BasicNavigation)("txtSiteName", tnav)))

            UpdateUserData(errLog, s.CheckNotes(), entry, _
                           (New Pair(Of String, BasicNavigation)("txtSiteNotes", tnav)))

            'get the downtime days and check the value
            Dim dd As Double = _site.PowerUtility.MTTR

            ' MTTR is in hours, so 8760 is the same 365-day limit that CheckDeploymentDuration
            ' applies to the day count; e.g. 9000 hours (375 days) takes the second branch and a
            ' negative MTTR the first.
            If (dd < 0) Then
                Dim entr As LogEntry = New LogEntry(LogCategories.Error, "Deployment duration cannot be less than zero.")

                UpdateUserData(errLog, entr, entry, _
                               (New Pair(Of String, BasicNavigation)("txtDepDur", tnav)))
            ElseIf (dd > 8760) Then 'greater than 1yr
                Dim entr As LogEntry = New LogEntry(LogCategories.Error, "Deployment duration cannot be greater than 365 days.")

                UpdateUserData(errLog, entr, entry, _
                               (New Pair(Of String, BasicNavigation)("txtDepDur", tnav)))
            End If

            Return errLog
        End Function

        ''' <summary>
        ''' Checks a failure mode's usability, identifying the owner by the power utility's type and
        ''' ID string.
        ''' </summary>
        Public Function Test(ByVal fm As FailureMode) As Log
            Return fm.VerifyUsability(_site.PowerUtility.GetTypeAndIDString())
        End Function

        ''' <summary>
        ''' Task pass for to-do notes, as opposed to the error pass above.
        ''' </summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Log
            Return TaskTest(entry, _site)
        End Function

        Public Shared Function TaskTest(ByVal fm As FailureMode) As Log
            Return fm.CheckFailureModeNotesForToDos()
        End Function

        ''' <summary>
        ''' Returns a new log merged with the to-do entries found in the site notes, tied to the
        ''' txtSiteNotes box.
        ''' </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal s As Site) As Log
            Dim errLog As Log = New Log()

            Dim tnav As TextBoxNavigation = New TextBoxNavigation(0)

            Return errLog.Merge(UpdateUserData(s.CheckSiteNotesForToDos(), entry, _
                                               (New Pair(Of String, BasicNavigation)("txtSiteNotes", tnav))))
        End Function

        Public Sub New(ByVal s As Site)
            _site = s
        End Sub
    End Class

    ''' <summary>
    ''' Factory for wizard grids that need this form's checks without building the form.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal s As Site) As IWizardGridEntryTester
        Return New MyDataTester(s)
    End Function

    ''' <summary>
    ''' Runs the base checks first and adds this form's field checks into the same log.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateFieldErrorIndicators(errLog)
    End Function

    ''' <summary>
    ''' Checks the raw text, not the model: "abc" or "12.5" fail the integer parse, "-3" is below
    ''' zero, "400" exceeds 365, and "120" passes with no entry.
    ''' </summary>
    Public Function CheckDeploymentDuration(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Dim dur As Integer = 0
        If (Not Integer.TryParse(txtDepDur.Text, dur)) Then
            errLog.AddEntry(LogCategories.Error, "Deployment duration must be an integer.")
        ElseIf (dur < 0) Then
            errLog.AddEntry(LogCategories.Error, "Deployment duration cannot be less than zero.")
        ElseIf (dur > 365) Then
            errLog.AddEntry(LogCategories.Error, "Deployment duration cannot be greater than 365 days.")
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Hooks every failure mode of the utility, binds the site, ties the picker to the specific-day
    ''' button, and only then fills the controls from the model.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        Call AddAllFailureModeHandlers(Of DesignBasisThreat)(myPowerUtility)

        SiteBindingSource.DataSource = mySite

        ' The binding keeps the picker's Enabled in step with rbSpecificDay.Checked, so season and
        ' random choices grey it out.
        dtpDayOfYear.DataBindings.Add("Enabled", rbSpecificDay, "Checked")

        ResetAllFields()
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Mirrors the hookup in OnLoad so the failure modes stop calling back into the closed
        ' form.
        Call RemoveAllFailureModeHandlers(Of DesignBasisThreat)(myPowerUtility)
    End Sub

    ''' <summary>
    ''' Puts error icons on the site name and duration boxes and collects both results in one log.
    ''' </summary>
    Protected Function UpdateFieldErrorIndicators(Optional ByVal errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        'update the site name error
        errLog.AddEntry(SetError(txtSiteName, mySite.CheckStringID(), ErrorIconAlignment.MiddleRight))

        'update the deployment duration
        errLog.AddEntry(SetError(txtDepDur, CheckDeploymentDuration, ErrorIconAlignment.MiddleRight, 12))

        Return errLog
    End Function

    ''' <summary>
    ''' The form registers itself for the site's affiliated value events; RemoveSiteHandlers undoes
    ''' this with the same type arguments.
    ''' </summary>
    Protected Overrides Sub AddSiteHandlers()
        MyBase.AddSiteHandlers()

        'add all the property changed handlers
        AddAllAffiliatedValueEvents(Of frmDeploymentSettings, Site)(mySite, Me)
    End Sub

    Protected Overrides Sub RemoveSiteHandlers()
        MyBase.RemoveSiteHandlers()

        'remove all the property changed handlers
        RemoveAllAffiliatedValueEvents(Of frmDeploymentSettings, Site)(mySite, Me)
    End Sub

    ''' <summary>
    ''' Duration held by the model: MTTR hours over 24, e.g. 2880 hours gives 120 days. It is a
    ''' Double, so an MTTR that isn't a whole number of days yields a fractional day count.
    ''' </summary>
    Protected ReadOnly Property DurationDays() As Double
        Get
            Return myPowerUtility.MTTR / 24
        End Get
    End Property

    ''' <summary>
    ''' The single deployment failure mode, or Nothing when the utility has none or several; the two
    ''' distribution properties below follow the same rule.
    ''' </summary>
    Protected ReadOnly Property CurrentFailureMode() As DesignBasisThreat
        Get
            If (myPowerUtility.FailureModes.Count <> 1) Then
                Return Nothing
            Else
                Return myPowerUtility.FailureModes(0)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also Nothing when the MTBF is not a placement distribution.
    ''' </summary>
    Protected ReadOnly Property CurrentPlacementDistribution() As PlacementDistribution
        Get
            If (myPowerUtility.FailureModes.Count <> 1) Then
                Return Nothing
            Else
                Return TryCast(myPowerUtility.FailureModes(0).MTBF, PlacementDistribution)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Also Nothing when the MTBF is not an exponential distribution.
    ''' </summary>
    Protected ReadOnly Property CurrentExponentialDistribution() As Common.Distributions.Exponential
        Get
            If (myPowerUtility.FailureModes.Count <> 1) Then
                Return Nothing
            Else
                Return TryCast(myPowerUtility.FailureModes(0).MTBF, Common.Distributions.Exponential)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Parses the text box; -1 marks unparsable text, which SetDeploymentDuration ignores because
    ''' it returns on negative values.
    ''' </summary>
    Public Property DeploymentDuration() As Integer
        Get
            Dim res As Integer = 0

            If (Not Integer.TryParse(txtDepDur.Text, res)) Then
                Return -1
            Else
                Return res
            End If
        End Get
        Set(ByVal value As Integer)
            txtDepDur.Text = value.ToString()
        End Set
    End Property

    ''' <summary>
    ''' Reads the placement's initial mean as hours since January 1 of the current year, e.g. 1872
    ''' hours gives 78 days, March 20 in a non-leap year. Returns the default Date when there is no
    ''' placement, which ResetDeploymentTimeOfYearSelection tests for.
    ''' </summary>
    Public ReadOnly Property DeploymentStartDate() As Date
        Get
            Dim pd As PlacementDistribution = CurrentPlacementDistribution

            If pd Is Nothing Then
                Return Nothing
            Else
                'get the mean
                Dim m As Double = pd.InitialDistribution.Mean()
                'create a date at the beginning of the year and add the days and hours to it

                Return (New Date(Date.Now.Year, 1, 1)).AddDays(m / 24)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Handle specific handlers when a failure mode is added.
    ''' </summary>
    ''' <param name="fm">The failure mode we are interested in.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub AddFailureModeHandlers(ByVal fm As FailureMode)
        'call the base
        MyBase.AddFailureModeHandlers(fm)

        If (fm Is Nothing) Then
            Return
        End If

        ' Any property change on a failure mode redraws the controls.
        AddHandler fm.PropertyChanged, AddressOf ResetAllFields
    End Sub

    ''' <summary>
    ''' Handle specific handlers when a failure mode is removed.
    ''' </summary>
    ''' <param name="fm">The failure mode we are interested in.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub RemoveFailureModeHandlers(ByVal fm As FailureMode)
        'call the base
        MyBase.RemoveFailureModeHandlers(fm)

        If (fm Is Nothing) Then
            Return
        End If

        ' Detaches the same delegate that AddFailureModeHandlers attached.
        RemoveHandler fm.PropertyChanged, AddressOf ResetAllFields
    End Sub

    ''' <summary>
    ''' Handle all the specific events of adding a distribution.
    ''' </summary>
    ''' <param name="dist"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub AddAllDistributionHandlers(ByVal dist As IDistribution)
        MyBase.AddAllDistributionHandlers(dist)

        If (dist Is Nothing) Then
            Return
        End If

        ' Distribution edits, such as a new start or remaining span, also redraw the controls.
        AddHandler dist.PropertyChanged, AddressOf ResetAllFields
    End Sub

    ''' <summary>
    ''' Handle all the specific events of removing a distribution.
    ''' </summary>
    ''' <param name="dist"></param>
    ''' <remarks></remarks>
    Protected Overrides Sub RemoveAllDistributionHandlers(ByVal dist As IDistribution)
        MyBase.RemoveAllDistributionHandlers(dist)

        If (dist Is Nothing) Then
            Return
        End If

        RemoveHandler dist.PropertyChanged, AddressOf ResetAllFields
    End Sub

    ''' <summary>
    ''' Checking switches the MTBF to random timing; unchecking only records "Random" as the earlier
    ''' timing for the next undo description.
    ''' </summary>
    Private Sub rbRandomTiming_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbRandomTiming.CheckedChanged
        If (rbRandomTiming.Checked) Then
            InstallRandomMTBF()
        Else
            _prevTiming = "Random"
        End If
    End Sub

    ''' <summary>
    ''' Leaves an existing exponential MTBF as it is. Otherwise it makes sure the single failure
    ''' mode exists and then replaces its MTBF with an exponential distribution, using an undo pack
    ''' only when an earlier timing is known.
    ''' </summary>
    Private Sub InstallRandomMTBF()
        If (Not CurrentExponentialDistribution Is Nothing) Then
            Return
        End If

        'make an assumption that the year is 365 days (no leap-year consideration)
        Dim mtbf As Double = DurationDays * 24

        Dim fm As DesignBasisThreat = CurrentFailureMode

        ' With no single failure mode, all failure modes are cleared and one new one added, its
        ' MTTR taken from the text box in hours (30 days gives 720).
        If (fm Is Nothing) Then
            fm = New DesignBasisThreat("Deployment Occurrences")
            fm.MTTR = New Fixed(DeploymentDuration * 24)

            Dim cup As UndoPack = New UndoPack("Condition failure modes and distributions for PRIDAVIK deployments")
            myPowerUtility.FailureModes.Clear(cup)
            myPowerUtility.FailureModes.Add(fm, cup)
        End If

        ' The rate is one over the hours left in a 365-day year after the deployment. Example: a
        ' 120-day deployment leaves 8760 - 2880 = 5880 hours, giving a rate of 1/5880. A 365-day
        ' deployment leaves zero hours, and one hour stands in for them so the rate stays finite.
        Dim exp As Common.Distributions.Exponential = New Common.Distributions.Exponential(1 / Math.Max(8760 - mtbf, 1), 0)

        ' _prevTiming stays Nothing until some timing button has been unchecked, so the first
        ' install is made without an undo entry.
        If (_prevTiming Is Nothing) Then
            fm.MTBF = exp
        Else
            Dim up As UndoPack = New UndoPack("Change of deployment timing from """ & _prevTiming & """ to ""Random""")

            fm.MTBF(up) = exp
        End If
    End Sub

    ''' <summary>
    ''' Leaves an existing placement alone, so moving between season buttons only changes the start
    ''' through SetDeploymentStartDate. Otherwise it installs a placement starting at hour 0 under
    ''' one undo pack that names the old and new timing.
    ''' </summary>
    Private Sub InstallPlacementMTBF(ByVal currTiming As String)
        If (Not CurrentPlacementDistribution() Is Nothing) Then
            Return
        End If

        'The FailureMode variable.
        Dim fm As DesignBasisThreat = CurrentFailureMode

        'references the PowerUtility and its failure modes.
        Dim pu As PowerUtility = myPowerUtility
        Dim koc As IKeyedCollectionWithUndo(Of Guid, DesignBasisThreat) = pu.FailureModes

        Dim up As UndoPack = New UndoPack("Change of deployment timing from """ & _prevTiming & """ to """ & currTiming & """.")

        If (fm Is Nothing) Then

            fm = New DesignBasisThreat("Deployment Occurrences")
            fm.MTTR = New Fixed(DeploymentDuration * 24)
            koc.Clear(up)
            koc.Add(fm, up)
        End If

        Dim frstD As Double = 0
        ' The subsequent bound is 8640 hours when the collection is empty, otherwise the utility's
        ' own MTBF.
        Dim secD As Double = If(koc.Count = 0, 8640D, pu.MTBF)
        'Assign Upper And Lower bounds of the initial Distribution.
        Dim pd As PlacementDistribution = New PlacementDistribution(New Fixed(frstD), New Fixed(secD))

        fm.MTBF(up) = pd
    End Sub

    ''' <summary>
    ''' Month and day that the four season buttons pin the start to; IsDate ignores the year, and
    ''' the season handlers replace it with the current year.
    ''' </summary>
    Private Shared ReadOnly FDOW As Date = New Date(Date.Now.Year, 12, 21)
    Private Shared ReadOnly FDOS As Date = New Date(Date.Now.Year, 6, 20)
    Private Shared ReadOnly FDOF As Date = New Date(Date.Now.Year, 9, 22)
    Private Shared ReadOnly FDOSp As Date = New Date(Date.Now.Year, 3, 20)
    ''' <summary>
    ''' Text of the last timing button to be unchecked, quoted as the earlier timing in undo
    ''' descriptions.
    ''' </summary>
    Private _prevTiming As String = Nothing

    ''' <summary>
    ''' Installs a placement if needed, then shows its start day in the picker.
    ''' </summary>
    Private Sub rbSpecificDay_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSpecificDay.CheckedChanged
        If (rbSpecificDay.Checked) Then
            InstallPlacementMTBF(rbSpecificDay.Text)

            Dim pd As PlacementDistribution = CurrentPlacementDistribution

            ' Defaults to January 1 when there is no start to read; otherwise the mean in hours
            ' becomes whole days, e.g. 1900 hours gives 79.17 days and so March 21 in a non-leap
            ' year.
            Dim dt As Date = New Date(Date.Now.Year, 1, 1)

            If (Not pd Is Nothing AndAlso Not pd.InitialDistribution Is Nothing) Then
                'get the mean and track to the first day of the year
                Dim m As Double = pd.InitialDistribution.Mean() / 24

                'create a date at the beginning of the year and add the days and hours to it
                dt = dt.AddDays(m).Date
            End If

            'removing the handler so it's not double setting.
            RemoveHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged
            dtpDayOfYear.Value = dt
            AddHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged
        Else
            _prevTiming = rbSpecificDay.Text
        End If
    End Sub

    ''' <summary>
    ''' Each season handler follows one pattern: install a placement if needed, then set its start
    ''' to the season's month and day in the current year, e.g. December 21 is 8496 hours after
    ''' January 1 in a non-leap year.
    ''' </summary>
    Private Sub rbWinter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbWinter.CheckedChanged
        If (rbWinter.Checked) Then
            InstallPlacementMTBF(rbWinter.Text)
            SetDeploymentStartDate((New DateTime(Date.Now.Year, FDOW.Month, FDOW.Day)), rbWinter.Text)
        Else
            _prevTiming = rbWinter.Text
        End If
    End Sub

    Private Sub rbSummer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSummer.CheckedChanged
        If (rbSummer.Checked) Then
            InstallPlacementMTBF(rbSummer.Text)
            SetDeploymentStartDate((New DateTime(Date.Now.Year, FDOS.Month, FDOS.Day)), rbSummer.Text)
        Else
            _prevTiming = rbSummer.Text
        End If
    End Sub

    Private Sub rbSpring_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbSpring.CheckedChanged
        If (rbSpring.Checked) Then
            InstallPlacementMTBF(rbSpring.Text)
            SetDeploymentStartDate((New DateTime(Date.Now.Year, FDOSp.Month, FDOSp.Day)), rbSpring.Text)
        Else
            _prevTiming = rbSpring.Text
        End If
    End Sub

    Private Sub rbAutumn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAutumn.CheckedChanged
        If (rbAutumn.Checked) Then
            InstallPlacementMTBF(rbAutumn.Text)
            SetDeploymentStartDate((New DateTime(Date.Now.Year, FDOF.Month, FDOF.Day)), rbAutumn.Text)
        Else
            _prevTiming = rbAutumn.Text
        End If
    End Sub

    ''' <summary>
    ''' Reattaches the handler removed in dtpDayOfYear_DropDown and then applies the final pick in
    ''' one step.
    ''' </summary>
    Private Sub dtpDayOfYear_CloseUp(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDayOfYear.CloseUp
        AddHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged

        'perform an update since the value may not have actually changed
        dtpDayOfYear_ValueChanged(sender, e)
    End Sub

    ''' <summary>
    ''' While the calendar is open, browsing dates writes no start to the model.
    ''' </summary>
    Private Sub dtpDayOfYear_DropDown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDayOfYear.DropDown
        RemoveHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged
    End Sub

    ''' <summary>
    ''' Acts only while the picker's check box is ticked; the date's short string names the new
    ''' timing in the undo text.
    ''' </summary>
    Private Sub dtpDayOfYear_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dtpDayOfYear.ValueChanged
        If dtpDayOfYear.Checked Then
            SetDeploymentStartDate(dtpDayOfYear.Value.Date(), dtpDayOfYear.Value.Date().ToShortDateString())
        End If
    End Sub

    ''' <summary>
    ''' Event-signature wrapper so ResetAllFields can be attached to PropertyChanged events.
    ''' </summary>
    Private Sub ResetAllFields(ByVal sender As Object, ByVal args As System.EventArgs)
        ResetAllFields()
    End Sub

    ''' <summary>
    ''' After undo or redo the model may no longer match the controls, so they are redrawn.
    ''' </summary>
    Private Sub myUndoStack_UndoRedo(ByVal sender As Common.Undoing.UndoStack, ByVal args As System.EventArgs) Handles myUndoStack.AfterRedo, myUndoStack.AfterUndo
        ResetAllFields()
    End Sub

    ''' <summary>
    ''' Builds a new placement whose start is the hours from January 1 of dt's year to dt, and whose
    ''' remaining span is 8760 hours less the duration, e.g. March 20 with 120 days gives 1872 and
    ''' 5880. It indexes FailureModes(0) directly and needs a failure mode there; the season
    ''' handlers run InstallPlacementMTBF first for this.
    ''' </summary>
    Private Sub SetDeploymentStartDate(ByVal dt As Date, ByVal newTiming As String)

        'set the start date of the placement boundaries
        Dim fdow = New Date(dt.Year, 1, 1)

        'get the difference in hours          
        Dim hourDiff As Double = (dt.Date() - fdow).TotalHours()

        'the mean for the placement distribution will include this number of hours
        Dim minDist As Fixed = New Fixed(hourDiff)

        'the max is the number of hours in a year minus the hours of the deployment
        Dim maxDist As Fixed = New Fixed(8760 - DurationDays * 24)

        'now create a distribution to be used in the placement distribution
        Dim pd As PlacementDistribution = New PlacementDistribution(New Fixed(minDist), New Fixed(maxDist))

        Dim fm As DesignBasisThreat = myPowerUtility.FailureModes(0)

        ' The undo text names the earlier timing held in _prevTiming.
        Dim up As UndoPack = New UndoPack("Change of deployment timing from """ & _prevTiming & """ to """ & newTiming & """.")
        fm.MTBF(up) = pd
    End Sub

    ''' <summary>
    ''' Commits the text box value; unparsable text becomes -1 and is ignored by the overload below.
    ''' </summary>
    Private Sub SetDeploymentDuration()
        SetDeploymentDuration(DeploymentDuration)
    End Sub

    ''' <summary>
    ''' Sets the MTTR to dur days in hours and recomputes whichever MTBF is current, both in one
    ''' undo pack so a single undo reverts both. Returns without change for a negative dur, when the
    ''' MTBF is neither kind, or when a placement lacks its initial part.
    ''' </summary>
    Private Sub SetDeploymentDuration(ByVal dur As Integer)
        If (dur < 0) Then
            Return
        End If

        Dim pd As PlacementDistribution = CurrentPlacementDistribution
        Dim ed As Common.Distributions.Exponential = CurrentExponentialDistribution
        If (pd Is Nothing AndAlso ed Is Nothing) Then
            Return
        End If

        Dim dist As IDistribution = If(pd Is Nothing, ed, pd.InitialDistribution)

        If (dist Is Nothing) Then
            Return
        End If

        ' Read before MTTR is replaced so the undo text shows the old day count.
        Dim oldDays As Double = DurationDays

        Dim up As UndoPack = New UndoPack("Change of deployment duration from " & CStr(oldDays) & " to " & CStr(dur) & " days.")

        ' e.g. 90 days gives 2160 hours, and a placement's remaining span becomes 6600 hours.
        Dim mean As Double = dur * 24.0

        myPowerUtility.FailureModes(0).MTTR(up) = New Fixed(mean)

        'the first distribution (before deployment) has the amount of time AFTER the deployment time up 
        '   until the end of the year
        If (pd Is Nothing) Then
            ' Random timing: the rate follows the new duration as InstallRandomMTBF sets it.
            myPowerUtility.FailureModes(0).MTBF(up) = New Common.Distributions.Exponential(1 / Math.Max(8760 - mean, 1), 0)
        Else
            pd.SubsequentDistribution(up) = New Fixed(8760 - mean)
        End If
    End Sub

    ''' <summary>
    ''' Run by each site constructor before the form shows: makes sure a failure mode exists, gives
    ''' it a placement starting at hour 0 (January 1) when its MTBF is neither kind, and turns a
    ''' non-fixed MTTR into a fixed one.
    ''' </summary>
    Private Sub ConditionPowerUtility()
        Dim fm As DesignBasisThreat = CurrentFailureMode
        Dim pd As PlacementDistribution = CurrentPlacementDistribution
        Dim ed As Common.Distributions.Exponential = CurrentExponentialDistribution

        'references the PowerUtility and its failure modes.
        Dim pu As PowerUtility = myPowerUtility
        Dim koc As IKeyedCollectionWithUndo(Of Guid, DesignBasisThreat) = pu.FailureModes
        Dim up As UndoPack = New UndoPack("Condition failure modes and distributions for PRIDAVIK deployments")

        'if there is no placement distribution and no exponential distribution, assign the default timing
        'if there is no FM then condition the power utility by clearing the failure modes and 
        '   adding a new failure mode
        If (fm Is Nothing) Then
            ' Clear and Add share one undo pack, while the MTBF and MTTR set below are assigned
            ' without one.
            pu.FailureModes.Clear(up)

            fm = New DesignBasisThreat("Deployment Occurrences")
            pu.FailureModes.Add(fm, up)
        End If

        If (pd Is Nothing AndAlso ed Is Nothing) Then
            'MTBF Lower Bound
            Dim frstD As Double = 0
            'MTBF Upper Bound
            Dim secD As Double = If(koc.Count = 0, 8640D, pu.MTBF)
            'Assign Upper And Lower bounds of the initial Distribution.
            pd = New PlacementDistribution(New Fixed(frstD), New Fixed(secD))
            fm.MTBF = pd
        End If

        ' A non-fixed MTTR becomes the utility's MTTR as a fixed value, with 0 replaced by 2880
        ' hours (120 days).
        If Not TypeOf fm.MTTR Is Fixed Then
            'get any existing MTTR
            Dim m As Double = pu.MTTR

            'set zero to 2880
            If (m = 0) Then
                m = 2880
            End If

            Dim dm As Double = If(koc.Count = 0, 2880D, m)

            fm.MTTR = New Fixed(dm)
        End If
    End Sub

    ''' <summary>
    ''' Escape discards the typed text and restores the model's duration.
    ''' </summary>
    Private Sub txtDepDur_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDepDur.KeyUp
        If (e.KeyCode = Keys.Escape) Then
            ResetDeploymentDurationField()
        End If
    End Sub

    ''' <summary>
    ''' Redraws both groups of controls from the model; called on load, after undo/redo and from
    ''' property change events.
    ''' </summary>
    Private Sub ResetAllFields()
        ResetDeploymentDurationField()
        ResetDeploymentTimeOfYearSelection()
    End Sub

    ''' <summary>
    ''' NeedsErrorCheck is set directly because TextChanged is detached while the model value is
    ''' written.
    ''' </summary>
    Private Sub ResetDeploymentDurationField()
        RemoveHandler txtDepDur.TextChanged, AddressOf txtDepDur_TextChanged
        txtDepDur.Text = DurationDays.ToString()
        AddHandler txtDepDur.TextChanged, AddressOf txtDepDur_TextChanged

        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Random timing wins when an exponential MTBF is found. Otherwise the placement's start picks
    ''' a season button when its month and day match one exactly, and the specific-day button with
    ''' the picker set to that date when none matches; with no placement no button changes. Each
    ''' control is set with its handler detached so the redraw does not install a new distribution.
    ''' </summary>
    Private Sub ResetDeploymentTimeOfYearSelection()
        Dim pd As PlacementDistribution = CurrentPlacementDistribution

        'if the placement distribution is nothing and the exponential distribution is
        '   something, then the random timing is set
        If (Not CurrentExponentialDistribution Is Nothing) Then
            RemoveHandler rbRandomTiming.CheckedChanged, AddressOf rbRandomTiming_CheckedChanged
            rbRandomTiming.Checked = True
            AddHandler rbRandomTiming.CheckedChanged, AddressOf rbRandomTiming_CheckedChanged

            Return
        End If

        Dim depStart As Date = DeploymentStartDate

        If (depStart <> Nothing) Then
            'if this is winter
            If (IsWinter(depStart)) Then
                RemoveHandler rbWinter.CheckedChanged, AddressOf rbWinter_CheckedChanged
                rbWinter.Checked = True
                AddHandler rbWinter.CheckedChanged, AddressOf rbWinter_CheckedChanged
            ElseIf (IsSpring(depStart)) Then
                RemoveHandler rbSpring.CheckedChanged, AddressOf rbSpring_CheckedChanged
                rbSpring.Checked = True
                AddHandler rbSpring.CheckedChanged, AddressOf rbSpring_CheckedChanged
            ElseIf (IsSummer(depStart)) Then
                'if this is summer
                RemoveHandler rbSummer.CheckedChanged, AddressOf rbSummer_CheckedChanged
                rbSummer.Checked = True
                AddHandler rbSummer.CheckedChanged, AddressOf rbSummer_CheckedChanged
            ElseIf (IsFall(depStart)) Then
                RemoveHandler rbAutumn.CheckedChanged, AddressOf rbAutumn_CheckedChanged
                rbAutumn.Checked = True
                AddHandler rbAutumn.CheckedChanged, AddressOf rbAutumn_CheckedChanged
            Else
                RemoveHandler rbSpecificDay.CheckedChanged, AddressOf rbSpecificDay_CheckedChanged
                rbSpecificDay.Checked = True
                AddHandler rbSpecificDay.CheckedChanged, AddressOf rbSpecificDay_CheckedChanged

                RemoveHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged
                dtpDayOfYear.Value = depStart
                AddHandler dtpDayOfYear.ValueChanged, AddressOf dtpDayOfYear_ValueChanged
            End If
        End If
    End Sub

    ''' <summary>
    ''' A start counts as a season only on that exact month and day; e.g. December 22 falls to the
    ''' specific-day button.
    ''' </summary>
    Private Shared ReadOnly Property IsWinter(ByVal d As DateTime) As Boolean
        Get
            Return IsDate(d, FDOW)
        End Get
    End Property

    Private Shared ReadOnly Property IsSummer(ByVal d As DateTime) As Boolean
        Get
            Return IsDate(d, FDOS)
        End Get
    End Property

    Private Shared ReadOnly Property IsFall(ByVal d As DateTime) As Boolean
        Get
            Return IsDate(d, FDOF)
        End Get
    End Property

    Private Shared ReadOnly Property IsSpring(ByVal d As DateTime) As Boolean
        Get
            Return IsDate(d, FDOSp)
        End Get
    End Property

    ''' <summary>
    ''' Compares month and day only, ignoring year and time of day.
    ''' </summary>
    Private Shared ReadOnly Property IsDate(ByVal d As DateTime, ByVal td As DateTime) As Boolean
        Get
            Return (d.Day = td.Day) AndAlso (d.Month = td.Month)
        End Get

    End Property

    ''' <summary>
    ''' Only marks the field for checking; the model changes on Validated.
    ''' </summary>
    Private Sub txtDepDur_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepDur.TextChanged
        NeedsErrorCheck = True
    End Sub

    ''' <summary>
    ''' Runs only after Validating let focus leave, so the text has passed CheckDeploymentDuration.
    ''' </summary>
    Private Sub txtDepDur_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDepDur.Validated
        SetDeploymentDuration()
    End Sub

    ''' <summary>
    ''' Any error keeps focus in the box, so an invalid duration never reaches
    ''' SetDeploymentDuration.
    ''' </summary>
    Private Sub txtDepDur_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDepDur.Validating
        Dim errLog As Log = CheckDeploymentDuration()
        e.Cancel = errLog.HasErrors
    End Sub

    ''' <summary>
    ''' Changes to the power utility redraw the controls.
    ''' </summary>
    Private Sub myPowerUtility_PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Handles myPowerUtility.PropertyChanged
        ResetAllFields()
    End Sub

    ''' <summary>
    ''' Constructors without a site leave myPowerUtility unset; those with a site take its power
    ''' utility and condition it before the form loads.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        myPowerUtility = Nothing
    End Sub

    Public Sub New(ByVal s As Site)
        MyBase.New(s)
        InitializeComponent()

        'set the lifedist and MMR to the site's power grid
        myPowerUtility = s.PowerUtility

        ' Conditioning here means ResetAllFields in OnLoad finds one failure mode with a placement
        ' or exponential MTBF.
        ConditionPowerUtility()
    End Sub

    Public Sub New(ByVal parent As Form)
        MyBase.New(parent)
        InitializeComponent()

        myPowerUtility = Nothing
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form)
        MyBase.New(s, parent)
        InitializeComponent()

        'set the lifedist and MMR to the site's power grid
        myPowerUtility = s.PowerUtility

        ConditionPowerUtility()
    End Sub

    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(parent, utils)
        InitializeComponent()

        myPowerUtility = Nothing
    End Sub

    Public Sub New(ByVal s As Site, ByVal parent As Form, ByVal utils As SubformUtilities)
        MyBase.New(s, parent, utils)
        InitializeComponent()

        'set the lifedist and MMR to the site's power grid
        myPowerUtility = s.PowerUtility

        ConditionPowerUtility()
    End Sub

    ''' <summary>
    ''' Power utility of the site; WithEvents lets myPowerUtility_PropertyChanged redraw the
    ''' controls when it changes.
    ''' </summary>
    Protected WithEvents myPowerUtility As PowerUtility
End Class
