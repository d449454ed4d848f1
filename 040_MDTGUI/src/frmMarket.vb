' Provides a wizard form that edits the Market of a MicrogridSizingCapability through the embedded
' UcMarket1 control. The nested MyDataTester runs error and to-do checks over the market's five
' item lists and its fee and rate values. Each resulting log is tagged with a control name and,
' for grids, a row index, so a message can lead back to the grid row or text box it concerns. On
' load the form hands its market to the control and wires revert and parse handlers onto the text
' boxes. AddMSCHandlers and RemoveMSCHandlers attach and detach value events on the market and on
' every list item, and the market's Added and Removed events keep that wiring matched to the lists
' while pushing undo packs onto the form's UndoStack.
Imports ENTCOL = Entities.Collections
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Tuples
Imports Common.Util
Imports Common.Validation
Imports MDT.ComponentDescriptions
Imports Common.Wizard.GUI
Imports Common.GUI.Databinding
Imports Common.Exceptions
Imports Common.Undoing
Imports Common.Events

Public Class frmMarket
    Inherits MDTMSCForm

#Region "Component Variables"
#End Region

#Region "Fields"

    ''' <summary>
    ''' Message manager for removals that the market cancels. Shadows hides any same-named base
    ''' member, so the handlers in this class show their reasons under the title "Deletion Failed"
    ''' in a 500 by 125 box.
    ''' </summary>
    Protected Shared Shadows ReadOnly MMRemoveFailed As _
     New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                          Nothing, "", "", -1, True, False, "Deletion Failed")

    ''' <summary>
    ''' Counterpart of MMRemoveFailed, used by every Add...Canceled handler below, with the title
    ''' "Addition Failed".
    ''' </summary>
    Protected Shared Shadows ReadOnly MMAddFailed As _
     New LogMessageManager(PROTO_PROVIDER, Common.GUI.Util.GraphicalMessageManager.Style.OK, New Size(500, 125),
                          Nothing, "", "", -1, True, False, "Addition Failed")

#End Region

#Region " Properties "

    ''' <summary>
    ''' The market this form edits. Because it is declared WithEvents, every Handles myMarket clause
    ''' below is hooked to whatever instance is assigned here, and assigning Nothing unhooks them
    ''' all.
    ''' </summary>
    Private WithEvents myMarket As Market

#End Region

#Region " Public Shared Functions "

    ''' <summary>
    ''' Builds a tester over the capability's Market as read at this call; the tester keeps that
    ''' reference in _mk and runs both its error and task checks against it.
    ''' </summary>
    Public Shared Function CreateDataTester(ByVal msc As MicrogridSizingCapability) As IWizardGridEntryTester
        Return New MyDataTester(msc.Market)
    End Function

#End Region

#Region " Error And Task Testing "

    ''' <summary>A class used to hold functions for testing the Market in a <see cref="MicrogridSizingCapability"/>.</summary>
    Private Class MyDataTester
        Inherits DataTester
        ''' <summary>
        ''' Market read by both TestEntry overloads; it is assigned once in the constructor.
        ''' </summary>
        Private ReadOnly _mk As Market

#Region " Error Testing Functions "

        ''' <summary>Tests <paramref name="entry"/> and all it's subentries.</summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry, ByVal mgr As WizardTreeManager) As Common.Logging.Log
            ' The mgr argument is not used; the work goes through the shared ErrorTest, so the
            ' checks can also be run without a tester instance.
            Return ErrorTest(entry, _mk)
        End Function

        ''' <summary> Tests <paramref name="entry"/> and all it's subentries. </summary>
        Public Shared Function ErrorTest(ByVal entry As WizardTreeEntry, ByVal market As Market) As Common.Logging.Log
            ' The order is fixed: first the required-collection checks, then each grid row by row,
            ' then the nine text box values. Every log except the two collection checks is tagged
            ' with a navigation target before it is merged into errLog.
            Dim errLog As New Common.Logging.Log
#Region " Required Collections "

            ' Both checks write straight into errLog and receive no navigation tag, so their
            ' messages do not point at a row or a box.
            market.CheckHasElectricityRates(errLog)
            market.CheckHasDemandRates(errLog)
#End Region

#Region " Electricity Rate Grid "

            ' A For from 0 To Count - 1 runs no passes when the list is empty (0 To -1), so an
            ' empty grid adds nothing here. The collection checks above are what cover the empty
            ' case.
            For curRow As Integer = 0 To market.ElectricityRates.Count - 1
                Dim curLog As Common.Logging.Log = Test(market.ElectricityRates(curRow))
                ' Each row's log gets the grid name and a C1FlexGridRowColNavigation on that row,
                ' column 0. For example, a bad fourth electricity rate is tagged
                ' ("gridElectricityRates", row 3).
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridElectricityRates", New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                errLog.Merge(curLog)
            Next

#End Region

#Region " Demand Rate Grid "

            ' Same pattern as the electricity rate loop, with the demand rate list and the
            ' gridDemandRates name.
            For curRow As Integer = 0 To market.DemandRates.Count - 1
                Dim curLog As Common.Logging.Log = Test(market.DemandRates(curRow))
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridDemandRates", New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                errLog.Merge(curLog)
            Next

#End Region

#Region " Other Fuels Grid "

            ' Fuel types are shown in the grid named gridOtherFuels, so that name, and not the
            ' list's own name, is put in the tag.
            For curRow As Integer = 0 To market.FuelTypes.Count - 1
                Dim curLog As Common.Logging.Log = Test(market.FuelTypes(curRow))
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridOtherFuels", New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                errLog.Merge(curLog)
            Next

#End Region

#Region " Natural Gas Prices Grid "

            ' Same row tagging, for natural gas prices.
            For curRow As Integer = 0 To market.NaturalGasPrices.Count - 1
                Dim curLog As Common.Logging.Log = Test(market.NaturalGasPrices(curRow))
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridNaturalGasPrices", New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                errLog.Merge(curLog)
            Next

#End Region

#Region " Electricity Market Prices Grid "

            ' Same row tagging, for electricity market prices.
            For curRow As Integer = 0 To market.ElectricityMarketPrices.Count - 1
                Dim curLog As Common.Logging.Log = Test(market.ElectricityMarketPrices(curRow))
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("gridElectricityMarketPrices", New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                errLog.Merge(curLog)
            Next

#End Region

            ' A single navigation object is reused in all nine text box tags below, each pointing
            ' at position 0 of its box.
            Dim defNav As New UtilFuncs.TextBoxNavigation(0)
#Region " Text Boxes "

            ' Each Check is passed Nothing and its returned log is kept apart, so each box's
            ' messages can be tagged with that box's name before the merge.
            Dim cem = market.CheckCarbonEmissionRate(Nothing)
            Dim nggcr = market.CheckNGCarbonEmissionRate(Nothing)
            Dim mef = market.CheckMonthlyElectricFee(Nothing)
            Dim mngbf = market.CheckMonthlyNGBasicFee(Nothing)
            Dim mngdf = market.CheckMonthlyNGDieselFee(Nothing)
            Dim cdc = market.CheckContractDemandCharge(Nothing)
            Dim sc = market.CheckStandbyCharge(Nothing)
            Dim ct = market.CheckCarbonTax(Nothing)
            Dim sep = market.CheckExcessElectricityPrice(Nothing)

            ' The control names here must match the text box names inside UcMarket1, or the tag
            ' will not lead to the box.
            UpdateUserData(cem, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCarbonEmissionRate", defNav))
            UpdateUserData(nggcr, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtNGCarbRate", defNav))
            UpdateUserData(mef, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtElecFee", defNav))
            UpdateUserData(mngbf, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtNGBasicFee", defNav))
            UpdateUserData(mngdf, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtNGDieselFee", defNav))
            UpdateUserData(cdc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtContractDemand", defNav))
            UpdateUserData(sc, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtStandbyCharge", defNav))
            UpdateUserData(ct, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtCarbonTax", defNav))
            UpdateUserData(sep, entry, New Pair(Of String, UtilFuncs.BasicNavigation)("txtExcessSalePrice", defNav))

            ' The nine logs are merged only after all of them are tagged.
            errLog.Merge(cem, nggcr, mef, mngbf, mngdf, cdc, sc, ct, sep)

#End Region

            Return errLog
        End Function

        ''' <summary>Tests <paramref name="p"/> for required fields.</summary>
        Public Shared Function Test(ByVal p As ElectricityRate) As Common.Logging.Log
            ' VerifyUsability(Nothing) returns a new log for this one item. Overload resolution
            ' picks this Test from the static element type of each list in ErrorTest.
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary>Tests <paramref name="p"/> for required fields.</summary>
        Public Shared Function Test(ByVal p As DemandRate) As Common.Logging.Log
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary>Tests <paramref name="p"/> for required fields.</summary>
        Public Shared Function Test(ByVal p As FuelType) As Common.Logging.Log
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary>Tests <paramref name="p"/> for required fields.</summary>
        Public Shared Function Test(ByVal p As ElectricityMarketPrice) As Common.Logging.Log
            Return p.VerifyUsability(Nothing)
        End Function

        ''' <summary>Tests <paramref name="p"/> for required fields.</summary>
        Public Shared Function Test(ByVal p As NaturalGasPrice) As Common.Logging.Log
            Return p.VerifyUsability(Nothing)
        End Function

#End Region

#Region " Task Testing Functions "

        ''' <summary>Tests <paramref name="entry"/> and all it's subentries.</summary>
        Public Overrides Function TestEntry(ByVal entry As WizardTreeEntry) As Common.Logging.Log
            ' Runs the to-do checks, while the other TestEntry overload runs the error checks,
            ' both over the same _mk.
            Return TaskTest(entry, _mk)
        End Function

        ''' <summary>Tests <paramref name="col"/> using <paramref name="testFunc"/> and updates every log using <paramref name="entry"/> and <paramref name="gridName"/>.</summary>
        Private Shared Sub DoTaskTesting(Of T)(ByVal col As Common.Collections.IReadOnlyList(Of T), ByVal testFunc As Func(Of T, Log), ByVal taskLog As Log,
                                               ByVal entry As WizardTreeEntry, ByVal gridName As String)
            ' Shared by every grid in TaskTest. It applies the same row and column 0 tagging that
            ' ErrorTest writes out by hand and merges each row's log into taskLog, the one log
            ' that all five calls fill.
            For curRow As Integer = 0 To col.Count - 1
                Dim curLog As Common.Logging.Log = testFunc(col(curRow))
                UpdateUserData(curLog, entry, New Pair(Of String, UtilFuncs.BasicNavigation)(gridName, New UtilFuncs.C1FlexGridRowColNavigation(curRow, Nothing, 0)))
                taskLog.Merge(curLog)
            Next
        End Sub

        ''' <summary> Tests <paramref name="entry"/> and all it's subentries. </summary>
        Public Shared Function TaskTest(ByVal entry As WizardTreeEntry, ByVal market As Market) As Common.Logging.Log
            Dim taskLog As New Common.Logging.Log

            ' Inside each lambda, t takes the element type of the list being passed, so
            ' TaskTest(t) binds to the matching overload below, not to this two-argument TaskTest.
            ' The grid names must match those used in ErrorTest so both kinds of message point at
            ' the same grids.
            DoTaskTesting(market.ElectricityRates, Function(t) TaskTest(t), taskLog, entry, "gridElectricityRates")
            DoTaskTesting(market.ElectricityMarketPrices, Function(t) TaskTest(t), taskLog, entry, "gridElectricityMarketPrices")
            DoTaskTesting(market.NaturalGasPrices, Function(t) TaskTest(t), taskLog, entry, "gridNaturalGasPrices")
            DoTaskTesting(market.DemandRates, Function(t) TaskTest(t), taskLog, entry, "gridDemandRates")
            DoTaskTesting(market.FuelTypes, Function(t) TaskTest(t), taskLog, entry, "gridOtherFuels")

            Return taskLog
        End Function

        ''' <summary>Checks the notes of <paramref name="p"/> for to-dos.</summary>
        Public Shared Function TaskTest(ByVal p As ElectricityRate) As Common.Logging.Log
            ' Returns a new log holding this item's to-do findings from its notes. All five
            ' overloads pass the same two arguments.
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>Checks the notes of <paramref name="p"/> for to-dos.</summary>
        Public Shared Function TaskTest(ByVal p As DemandRate) As Common.Logging.Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>Checks the notes of <paramref name="p"/> for to-dos.</summary>
        Public Shared Function TaskTest(ByVal p As ElectricityMarketPrice) As Common.Logging.Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>Checks the notes of <paramref name="p"/> for to-dos.</summary>
        Public Shared Function TaskTest(ByVal p As NaturalGasPrice) As Common.Logging.Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

        ''' <summary>Checks the notes of <paramref name="p"/> for to-dos.</summary>
        Public Shared Function TaskTest(ByVal p As FuelType) As Common.Logging.Log
            Return p.CheckNotesForToDos(Nothing, True)
        End Function

#End Region

        ''' <summary>
        ''' Keeps the market for later TestEntry calls.
        ''' </summary>
        Public Sub New(ByVal _mk As Market)
            Me._mk = _mk
        End Sub
    End Class

#End Region

#Region " Control Error Checking "

    ''' <summary>
    ''' The base checks run first, and errLog is reassigned to their result, so UcMarket1 adds to
    ''' whatever log the base returned, including when the caller passed Nothing.
    ''' </summary>
    Public Overrides Function UpdateAllErrorIndicators(Optional ByVal errLog As Common.Logging.Log = Nothing) As Common.Logging.Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UcMarket1.UpdateAllErrorIndicators(errLog)
    End Function

#End Region

#Region " Load and Close Functionality "

    ' bind components to data and establish control interactions
    Protected Overrides Sub OnLoad(e As EventArgs)
        ' The base load runs first. In the designer the form exits before touching the market,
        ' which the parameterless constructor leaves as Nothing.
        MyBase.OnLoad(e)
        If DesignMode Then Exit Sub
        ' The market is given to the control before any handler is wired. The Parse lines below
        ' index DataBindings("Text"), so each of those boxes must have a Text binding by then.
        Me.UcMarket1.Market = Me.myMarket

        ' Eight boxes get Escape-to-revert on KeyUp. The same eight also get Validated and Parse
        ' handlers below.
        AddHandler Me.UcMarket1.txtCarbonEmissionRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtNGCarbRate.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtElecFee.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtNGBasicFee.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtNGDieselFee.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtContractDemand.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtStandbyCharge.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert
        AddHandler Me.UcMarket1.txtCarbonTax.KeyUp, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_KeyUp_EscapeRevert

        ' After validation, each of the same eight boxes is wired to the shared revert helper.
        AddHandler Me.UcMarket1.txtCarbonEmissionRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtNGCarbRate.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtElecFee.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtNGBasicFee.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtNGDieselFee.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtContractDemand.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtStandbyCharge.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert
        AddHandler Me.UcMarket1.txtCarbonTax.Validated, AddressOf Common.GUI.Util.UtilFuncs.boundTextBox_Validated_Revert

        ' Each Parse handler converts the typed text for its own market value, passing a readable
        ' label for messages. The handler names differ from the box names, for example txtElecFee
        ' goes to connectionFeeBinding_Parse.
        AddHandler Me.UcMarket1.txtCarbonEmissionRate.DataBindings("Text").Parse, AddressOf carbonEmissionTaxBinding_Parse
        AddHandler Me.UcMarket1.txtNGCarbRate.DataBindings("Text").Parse, AddressOf ngCarbonEmissionRateBinding_Parse
        AddHandler Me.UcMarket1.txtElecFee.DataBindings("Text").Parse, AddressOf connectionFeeBinding_Parse
        AddHandler Me.UcMarket1.txtNGBasicFee.DataBindings("Text").Parse, AddressOf ngBasicFeeBinding_Parse
        AddHandler Me.UcMarket1.txtNGDieselFee.DataBindings("Text").Parse, AddressOf ngDistributedFeeBinding_Parse
        AddHandler Me.UcMarket1.txtContractDemand.DataBindings("Text").Parse, AddressOf capacityChargeBinding_Parse
        AddHandler Me.UcMarket1.txtStandbyCharge.DataBindings("Text").Parse, AddressOf standbyChargeBinding_Parse
        AddHandler Me.UcMarket1.txtCarbonTax.DataBindings("Text").Parse, AddressOf carbonTaxBinding_Parse
    End Sub

    ''' <summary>
    ''' Clearing myMarket after the base close unhooks every Handles myMarket handler, so later
    ''' market events no longer reach the closed form.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        Me.myMarket = Nothing
    End Sub

    ''' <summary>
    ''' Detaches what AddMSCHandlers attached: first the market's own value events, then each item's
    ''' handlers, list by list. The Nothing check covers a form whose market was cleared on close or
    ''' never set.
    ''' </summary>
    Protected Overrides Sub RemoveMSCHandlers()
        MyBase.RemoveMSCHandlers()
        If myMarket IsNot Nothing Then
            ' Passes Me as the second argument, the same as the matching Add call, so the Add and
            ' Remove calls pair up.
            UtilFuncs.RemoveAllAffiliatedValueEvents(Me.myMarket, Me)

            For Each element As ElectricityRate In Me.myMarket.ElectricityRates
                Me.RemoveElectricityRateHandlers(element)
            Next

            For Each element As DemandRate In Me.myMarket.DemandRates
                Me.RemoveDemandRateHandlers(element)
            Next

            For Each element As NaturalGasPrice In Me.myMarket.NaturalGasPrices
                Me.RemoveNaturalGasPriceHandlers(element)
            Next

            For Each element As ElectricityMarketPrice In Me.myMarket.ElectricityMarketPrices
                Me.RemoveElectricityMarketPriceHandlers(element)
            Next

            ' Fuel types go through RemoveFuelPriceHandlers, which uses a different helper from
            ' the other four lists.
            For Each element As FuelType In Me.myMarket.FuelTypes
                Me.RemoveFuelPriceHandlers(element)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike RemoveMSCHandlers, this has no Nothing check, so it needs myMarket to be set before
    ''' it is called.
    ''' </summary>
    Protected Overrides Sub AddMSCHandlers()
        MyBase.AddMSCHandlers()
        ' Hooks the market's own value events before the items' events are hooked.
        UtilFuncs.AddAllAffiliatedValueEvents(Me.myMarket, Me)

        ' Every item list of the market is walked here and in RemoveMSCHandlers. The two
        ' methods must walk the same lists so that every handler set attached here is later
        ' removed.
        For Each element As ElectricityRate In Me.myMarket.ElectricityRates
            Me.AddElectricityRateHandlers(element)
        Next

        For Each element As DemandRate In Me.myMarket.DemandRates
            Me.AddDemandRateHandlers(element)
        Next

        For Each element As NaturalGasPrice In Me.myMarket.NaturalGasPrices
            Me.AddNaturalGasPriceHandlers(element)
        Next

        For Each element As ElectricityMarketPrice In Me.myMarket.ElectricityMarketPrices
            Me.AddElectricityMarketPriceHandlers(element)
        Next

        For Each element As FuelType In Me.myMarket.FuelTypes
            Me.AddFuelPriceHandlers(element)
        Next
    End Sub

#End Region

#Region " Parse Bindings "

    ' parse event for the electricity carbon emission rate textbox
    Private Sub carbonEmissionTaxBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' The market's current carbon emission rate is read each time the box is parsed and passed
        ' in beside the typed text. The eight parse handlers differ only in label and property.
        MDTForm.uRealBinding_Parse("electricity carbon emission rate", e, myMarket.CarbonEmissionRate)
    End Sub

    ' parse event for the natural gas carbon emission rate textbox
    Private Sub ngCarbonEmissionRateBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Same as above, for the natural gas carbon emission rate.
        MDTForm.uRealBinding_Parse("natural gas carbon emission rate", e, myMarket.NGCarbonEmissionRate)
    End Sub

    ' parse event for the connection fee textbox
    Private Sub connectionFeeBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' The label says "connection fee" while the property is MonthlyElectricFee. The label is
        ' the text used for this value.
        MDTForm.uRealBinding_Parse("monthly electricity connection fee", e, myMarket.MonthlyElectricFee)
    End Sub

    ' parse event for the natural gas basic fee tbox
    Private Sub ngBasicFeeBinding_Parse(sender As Object, e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("monthly natural gas connection fee", e, myMarket.MonthlyNGBasicFee)
    End Sub

    ' parse event for the natural gas distributed fee textbox
    Private Sub ngDistributedFeeBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Bound to MonthlyNGDieselFee, under the label "monthly ng distributed generation fee".
        MDTForm.uRealBinding_Parse("monthly ng distributed generation fee", e, myMarket.MonthlyNGDieselFee)
    End Sub

    ' parse event for the demand charge textbox
    Private Sub capacityChargeBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Bound to ContractDemandCharge, under the label "contract demand charge".
        MDTForm.uRealBinding_Parse("contract demand charge", e, myMarket.ContractDemandCharge)
    End Sub

    ' parse event for the standby charge textbox
    Private Sub standbyChargeBinding_Parse(sender As Object, e As ConvertEventArgs)
        MDTForm.uRealBinding_Parse("standby charge", e, myMarket.StandbyCharge)
    End Sub

    ' parse event for the carbon tax textbox
    Private Sub carbonTaxBinding_Parse(sender As Object, e As ConvertEventArgs)
        ' Same pattern, for the carbon tax.
        MDTForm.uRealBinding_Parse("carbon tax", e, myMarket.CarbonTax)
    End Sub

#End Region

#Region " Handlers for the ElectricityRate events "
    ''' <summary>Handles the addition to a collection of electricity rates for the market.</summary>
    Private Sub myMarket_AddedElectricityRate(ByVal sender As Market,
                                              ByVal args As ModifiedListWithUndoEventArgs(Of ElectricityRate)) _
                                              Handles myMarket.AddedElectricityRate
        ' Hooks the new item's events first, so changes to it are noticed as soon as it is in the
        ' list.
        Me.AddElectricityRateHandlers(args.Item)

        ' Sets the base form's indexed property with three arguments. Every successful add or
        ' remove in this file sets it this way, while every canceled one uses two arguments.
        Me(False, True, True) = True
        ' The market supplies the undo pack with the event, and pushing it lets the user undo this
        ' addition.
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_AddElectricityRateCanceled(ByVal sender As Market,
                                                    ByVal args As ModifyListCanceledEventArgs(Of ElectricityRate)) _
                                                    Handles myMarket.AddElectricityRateCanceled
        ' Shows the reasons the add was refused, under the "Addition Failed" title. No undo pack
        ' is pushed, since nothing changed.
        Me.DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True) = True
    End Sub

    ''' <summary>Handles the removal from a collection of Electricity Rates for the market.</summary>
    Private Sub myMarket_RemovedElectricityRate(ByVal sender As Market,
                                                ByVal args As ModifiedListWithUndoEventArgs(Of ElectricityRate)) _
                                                Handles myMarket.RemovedElectricityRate
        ' Unhooks the removed item so its later changes no longer reach this form, then records
        ' the removal for undo like an addition.
        Me.RemoveElectricityRateHandlers(args.Item)
        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_RemoveElectricityRateCanceled(ByVal sender As Market,
                                              ByVal args As ModifyListCanceledEventArgs(Of ElectricityRate)) _
                                              Handles myMarket.RemoveElectricityRateCanceled
        ' Shows the reasons the removal was refused, under the "Deletion Failed" title.
        Me.DisplayCancellationReasons(args, MMRemoveFailed)
        Me(False, True) = True
    End Sub

    ''' <summary>
    ''' Add and Remove helpers come in pairs that call the matching UtilFuncs methods with the same
    ''' arguments, so what one attaches the other detaches.
    ''' </summary>
    Private Sub AddElectricityRateHandlers(ByVal er As ElectricityRate)
        UtilFuncs.AddAllAffiliatedValueEvents(er, Me)
    End Sub

    Private Sub RemoveElectricityRateHandlers(ByVal er As ElectricityRate)
        UtilFuncs.RemoveAllAffiliatedValueEvents(er, Me)
    End Sub

#End Region

#Region " Handlers for the DemandRate events "

    Private Sub myMarket_AddedDemandRate(ByVal sender As Market,
                                             ByVal args As ModifiedListWithUndoEventArgs(Of DemandRate)) _
                                             Handles myMarket.AddedDemandRate
        ' Demand rates follow the electricity rate pattern: hook the item, set the indexed
        ' property, push the undo pack.
        Me.AddDemandRateHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_AddDemandRateCanceled(ByVal sender As Market,
                                        ByVal args As ModifyListCanceledEventArgs(Of DemandRate)) _
                                        Handles myMarket.AddDemandRateCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed)
        Me(False, True) = True
    End Sub

    Private Sub myMarket_RemovedDemandRate(ByVal sender As Market,
                                     ByVal args As ModifiedListWithUndoEventArgs(Of DemandRate)) _
                                     Handles myMarket.RemovedDemandRate

        ' Unhooks the removed demand rate before recording the removal for undo.
        Me.RemoveDemandRateHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_RemoveDemandRateCanceled(ByVal sender As Market,
                                         ByVal args As ModifyListCanceledEventArgs(Of DemandRate)) _
                                         Handles myMarket.RemoveDemandRateCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True) = True
    End Sub

    Private Sub AddDemandRateHandlers(ByVal ddr As DemandRate)
        UtilFuncs.AddAllAffiliatedValueEvents(ddr, Me)
    End Sub

    Private Sub RemoveDemandRateHandlers(ByVal ddr As DemandRate)
        UtilFuncs.RemoveAllAffiliatedValueEvents(ddr, Me)
    End Sub

#End Region

#Region " Handlers for the NaturalGasPrice events "

    Private Sub myMarket_AddedNaturalGasPrice(ByVal sender As Market,
                                              ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasPrice)) _
                                              Handles myMarket.AddedNaturalGasPrice
        ' Natural gas prices follow the same add pattern.
        Me.AddNaturalGasPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_AddNaturalGasPriceCanceled(ByVal sender As Market,
                                                    ByVal args As _
                                                    ModifyListCanceledEventArgs(Of NaturalGasPrice)) _
                                                    Handles myMarket.AddNaturalGasPriceCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True) = True
    End Sub

    Private Sub myMarket_RemovedNaturalGasPrice(ByVal sender As Market,
                                                ByVal args As ModifiedListWithUndoEventArgs(Of NaturalGasPrice)) _
                                                Handles myMarket.RemovedNaturalGasPrice
        ' Unhooks the removed natural gas price before recording the removal for undo.
        Me.RemoveNaturalGasPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_RemoveNaturalGasPriceCanceled(ByVal sender As Market,
                                                  ByVal args As _
                                                  ModifyListCanceledEventArgs(Of NaturalGasPrice)) _
                                                  Handles myMarket.RemoveNaturalGasPriceCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True) = True
    End Sub

    Private Sub AddNaturalGasPriceHandlers(ByVal ngp As NaturalGasPrice)
        UtilFuncs.AddAllAffiliatedValueEvents(ngp, Me)
    End Sub

    Private Sub RemoveNaturalGasPriceHandlers(ByVal ngp As NaturalGasPrice)
        UtilFuncs.RemoveAllAffiliatedValueEvents(ngp, Me)
    End Sub

#End Region

#Region " Handlers for the ElectricityMarketPrice events "

    Private Sub myMarket_AddedElectricityMarketPrice(ByVal sender As Market,
                                                      ByVal args As ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice)) _
                                                      Handles myMarket.AddedElectricityMarketPrice
        ' Electricity market prices follow the same add pattern.
        Me.AddElectricityMarketPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_AddElectricityMarketPriceCanceled(ByVal sender As Market,
                                                            ByVal args As _
                                                            ModifyListCanceledEventArgs(Of ElectricityMarketPrice)) _
                                                            Handles myMarket.AddElectricityMarketPriceCanceled
        Me.DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True) = True

    End Sub

    Private Sub myMarket_RemovedElectricityMarketPrice(ByVal sender As Market,
                                                        ByVal args As ModifiedListWithUndoEventArgs(Of ElectricityMarketPrice)) _
                                                        Handles myMarket.RemovedElectricityMarketPrice
        ' Unhooks the removed market price before recording the removal for undo.
        Me.RemoveElectricityMarketPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_RemoveElectricityMarketPriceCanceled(ByVal sender As Market,
                                                  ByVal args As _
                                                  ModifyListCanceledEventArgs(Of ElectricityMarketPrice)) _
                                                  Handles myMarket.RemoveElectricityMarketPriceCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True) = True
    End Sub

    Private Sub AddElectricityMarketPriceHandlers(ByVal emp As ElectricityMarketPrice)
        UtilFuncs.AddAllAffiliatedValueEvents(emp, Me)
    End Sub

    Private Sub RemoveElectricityMarketPriceHandlers(ByVal emp As ElectricityMarketPrice)
        UtilFuncs.RemoveAllAffiliatedValueEvents(emp, Me)
    End Sub

#End Region

#Region " Handlers for the FuelPrice events "

    ''' <summary>
    ''' Handles the market's AddedFuelType event. The FuelPrice in the method names maps to the
    ''' FuelTypes list.
    ''' </summary>
    Private Sub myMarket_AddedFuelPrice(ByVal sender As Market,
                                                      ByVal args As ModifiedListWithUndoEventArgs(Of FuelType)) _
                                                      Handles myMarket.AddedFuelType
        Me.AddFuelPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_AddFuelPriceCanceled(ByVal sender As Market,
                                                            ByVal args As _
                                                            ModifyListCanceledEventArgs(Of FuelType)) _
                                                            Handles myMarket.AddFuelTypeCanceled
        ' A refused fuel type addition is shown like the others, with no undo pack pushed.
        Me.DisplayCancellationReasons(args, MMAddFailed)

        Me(False, True) = True

    End Sub

    Private Sub myMarket_RemovedFuelPrice(ByVal sender As Market,
                                                        ByVal args As ModifiedListWithUndoEventArgs(Of FuelType)) _
                                                        Handles myMarket.RemovedFuelType
        ' Unhooks the removed fuel type with the same arguments used when it was hooked.
        Me.RemoveFuelPriceHandlers(args.Item)

        Me(False, True, True) = True
        Me.UndoStack.Push(args.UndoPack)
    End Sub

    Private Sub myMarket_RemoveFuelPriceCanceled(ByVal sender As Market,
                                                  ByVal args As _
                                                  ModifyListCanceledEventArgs(Of FuelType)) _
                                                  Handles myMarket.RemoveFuelTypeCanceled
        Me.DisplayCancellationReasons(args, MMRemoveFailed)

        Me(False, True) = True
    End Sub

    Private Sub AddFuelPriceHandlers(ByVal fp As FuelType)
        ' Fuel types use AddAllValueChangeEvents with the extra arguments "FuelType" and "Rate",
        ' not the affiliated-value helper used for the other four lists. RemoveFuelPriceHandlers
        ' must pass the same two strings.
        UtilFuncs.AddAllValueChangeEvents(fp, Me, "FuelType", "Rate")

    End Sub

    Private Sub RemoveFuelPriceHandlers(ByVal fp As FuelType)
        UtilFuncs.RemoveAllValueChangeEvents(fp, Me, "FuelType", "Rate")
    End Sub

#End Region

#Region " Constructors/Destructors "

    ''' <summary>
    ''' Designer constructor: no capability is given, so myMarket stays Nothing.
    ''' </summary>
    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>Initializes a new instance of the <see cref="frmMarket"/> class with the given MicrogridSizingCapability.</summary>
    Public Sub New(ByVal s As MicrogridSizingCapability)
        ' The market is taken from the capability only after InitializeComponent, so UcMarket1
        ' exists before OnLoad hands it the market.
        MyBase.New(s)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.myMarket = s.Market

    End Sub

    ''' <summary>Creates a Form with a parent Form</summary>
    Public Sub New(ByVal parent As Form)
        ' Parent-only constructor: myMarket stays Nothing, so RemoveMSCHandlers skips its work,
        ' while AddMSCHandlers would need a market first.
        MyBase.New(parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>Creates a Form with a MicrogridSizingCapability and a parent Form</summary>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form)
        MyBase.New(msc, parent)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Only the constructors that take a MicrogridSizingCapability set
        ' myMarket. With the others it stays Nothing, and OnLoad hands Nothing to the control.
        Me.myMarket = msc.Market
    End Sub
    ''' <summary>Creates a Form with a parent Form</summary>
    Public Sub New(ByVal parent As Form, ByVal utils As SubformUtilities)
        ' Parent and SubformUtilities constructor: like the parent-only one, it leaves myMarket as
        ' Nothing.
        MyBase.New(parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>Creates a Form with a MicrogridSizingCapability and a parent Form</summary>
    Public Sub New(ByVal msc As MicrogridSizingCapability, ByVal parent As Form, ByVal utils As SubformUtilities)
        ' Full constructor: it passes the capability, parent and utilities to the base and then
        ' takes the market from the capability.
        MyBase.New(msc, parent, utils)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Me.myMarket = msc.Market
    End Sub

#End Region


End Class
