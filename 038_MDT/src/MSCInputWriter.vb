' Builds the optimizer's input .dat file by reading a fixed template, replacing each braced
' placeholder with a value taken from an MSCInput, and saving the result to the requested path.
' Write drives the whole flow: ReadFile loads the template, a chain of SetValue calls rewrites the
' text one key at a time, and WriteFile saves it. Problems are recorded in the caller's Log rather
' than thrown. Both reading and writing use code page 1252, so the output keeps the template's
' encoding. Two private helpers also derive annual energy totals from the same MSCInput.
Imports Common.Logging

Public Class MSCInputWriter
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The file is written only when the template could be read. If ReadFile returns Nothing,
    ''' nothing is produced and the only trace is the error it already logged. Each SetValue
    ''' receives the previous result, so the substitutions build on one another in order. A key
    ''' missing from the template leaves the text as it was and adds a log entry, but the remaining
    ''' keys are still processed.
    ''' </summary>
    Public Sub Write(mscInput As MSCInput, datFullPathName As String, errLog As Log)
        ' The template sits at a fixed location under the machine-wide common documents folder,
        ' not next to the application or the output path, so every user of the machine shares one
        ' template.
        Dim templateDatFullPathName As String =
            IO.Path.Combine(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments), "Microgrid_Design_Tool_Dependencies"), "MSCInputTemplate.dat")
        Dim allText As String = Me.ReadFile(templateDatFullPathName, errLog)
        Dim newText As String

        If allText IsNot Nothing Then
            ' Keys are passed without braces and SetValue wraps them. So "Demand" replaces only
            ' "{Demand}" and leaves "{ContractDemandCharge}" untouched, even though that name
            ' contains the same word.
            newText = SetValue(allText, "Period", mscInput.GetDemandPeriodsAsString(), errLog)
            newText = SetValue(newText, "Demand", mscInput.GetDemandTypesAsString(), errLog)
            newText = SetValue(newText, "Load", mscInput.LoadDataTableAsString(), errLog)
            ' Numbers are formatted with the invariant culture, so the decimal separator in the
            ' file does not depend on the machine's settings.
            newText = SetValue(newText, "ContractDemandCharge", Convert.ToString(mscInput.Market.ContractDemandCharge, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "MonthlyFeeElectric", Convert.ToString(mscInput.Market.MonthlyElectricFee, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "MonthlyFeeNGBasic", Convert.ToString(mscInput.Market.MonthlyNGBasicFee, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "Xex", Convert.ToString(mscInput.ExcessSalesPrice, System.Globalization.CultureInfo.InvariantCulture), errLog)
            ' The template takes flags as integers, so True is written as 1 and False as 0.
            ' ConstrainSales below follows the same rule.
            Dim UseXex As Integer = If(mscInput.UseExcessSalesPrice = True, 1, 0)
            newText = SetValue(newText, "UseXex", Convert.ToString(UseXex), errLog)
            Dim ConstrainSales As Integer = If(mscInput.ConstrainExcessSales = True, 1, 0)
            newText = SetValue(newText, "ConstrainSales", Convert.ToString(ConstrainSales), errLog)

            newText = SetValue(newText, "StandbyCharge", Convert.ToString(mscInput.Market.StandbyCharge, System.Globalization.CultureInfo.InvariantCulture), errLog)
            ' List-like values arrive already formatted from Market, ContinuousInput and DERInput.
            ' Their layout and number formatting are decided by those getters and are inserted
            ' here unchanged.
            newText = SetValue(newText, "ElectricityRate", mscInput.Market.GetElectricityRatesAsString(), errLog)
            newText = SetValue(newText, "MonthlyDemandRates", mscInput.Market.GetMonthlyDemandRatesAsString(), errLog)
            newText = SetValue(newText, "DailyDemandRates", mscInput.Market.GetDailyDemandRatesAsString(), errLog)
            newText = SetValue(newText, "CTax", Convert.ToString(mscInput.Market.CarbonTax, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "MktCRate", Convert.ToString(mscInput.Market.CarbonEmissionRate, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "NGCarbonEmissionsRate", Convert.ToString(mscInput.Market.NGCarbonEmissionRate, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "NGBasicPrice", mscInput.Market.GetNGPricesAsString(), errLog)
            newText = SetValue(newText, "PX", mscInput.Market.GetPXAsString(), errLog)
            newText = SetValue(newText, "BaseCaseCost", Convert.ToString(mscInput.BaseCaseCost, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "FixedCost", Convert.ToString(mscInput.ContinuousInput.GetFixedCostAsString), errLog)
            newText = SetValue(newText, "FixedMaintenance", Convert.ToString(mscInput.ContinuousInput.GetFixedMaintenanceAsString), errLog)
            newText = SetValue(newText, "VariableCost", Convert.ToString(mscInput.ContinuousInput.GetVariableCostAsString), errLog)
            newText = SetValue(newText, "BatteryPowerEnergyRatio", Convert.ToString(mscInput.ContinuousInput.GetBatteryPowerEnergyRatio, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "Lifetime_l", Convert.ToString(mscInput.ContinuousInput.GetLifetimeAsString), errLog)
            newText = SetValue(newText, "MaxCapacity", Convert.ToString(mscInput.ContinuousInput.GetMaxCapacityAsString), errLog)
            newText = SetValue(newText, "MinCapacity", Convert.ToString(mscInput.ContinuousInput.GetMinCapacityAsString), errLog)
            ' IsBaseline is passed through so these getters can choose the purchase rules for the
            ' baseline run. The same flag is passed to the DER purchase bounds below and selects
            ' the wind bounds getters in the If block.
            newText = SetValue(newText, "AllowPurchase", Convert.ToString(mscInput.ContinuousInput.GetAllowPurchaseAsString(mscInput.IsBaseline)), errLog)
            newText = SetValue(newText, "MustPurchase", Convert.ToString(mscInput.ContinuousInput.GetMustPurchaseAsString(mscInput.IsBaseline)), errLog)
            newText = SetValue(newText, "FlowBatteryEfficiencyCharge", Convert.ToString(mscInput.ContinuousInput.GetFlowBatteryEfficiencyCharge, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "FlowBatteryEfficiencyDischarge", Convert.ToString(mscInput.ContinuousInput.GetFlowBatteryEfficiencyDischarge, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "FlowBatteryEfficiencyDecay", Convert.ToString(mscInput.ContinuousInput.GetFlowBatteryEfficiencyDecay, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "FlowBatteryMinStateofCharge", Convert.ToString(mscInput.ContinuousInput.GetFlowBatteryMinStateofCharge, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "MaxPaybackPeriod", Convert.ToString(mscInput.MaxPaybackPeriod, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "IntRate", Convert.ToString(mscInput.IntRate, System.Globalization.CultureInfo.InvariantCulture), errLog)
            newText = SetValue(newText, "SolarInsolation", Convert.ToString(mscInput.ContinuousInput.GetSolarInsolationDataTableAsString), errLog)
            newText = SetValue(newText, "SetI", mscInput.DERInput.GetSetIAsString, errLog)
            newText = SetValue(newText, "SetI_NG", mscInput.DERInput.GetSetINGAsString, errLog)
            newText = SetValue(newText, "CapCost_i", mscInput.DERInput.GetCapitalCostsAsString, errLog)
            newText = SetValue(newText, "OMFix_i", mscInput.DERInput.GetAnnualMaintenanceCostsAsString, errLog)
            newText = SetValue(newText, "OMVar_i", mscInput.DERInput.GetVariableCostsAsString, errLog)
            newText = SetValue(newText, "Maxp_i", mscInput.DERInput.GetNameplateCapcityAsString, errLog)
            newText = SetValue(newText, "Efficiency", mscInput.DERInput.GetEfficiencyAsString, errLog)
            newText = SetValue(newText, "Lifetime_i", mscInput.DERInput.GetLifetimeAsString, errLog)
            newText = SetValue(newText, "MinLoad", mscInput.DERInput.GetMinLoadAsString, errLog)
            newText = SetValue(newText, "MaxAnnualHours", mscInput.DERInput.GetMaxAnnualHoursAsString, errLog)
            newText = SetValue(newText, "MaxPurchase", mscInput.DERInput.GetMaxPurchaseAsString(mscInput.IsBaseline), errLog)
            newText = SetValue(newText, "MinPurchase", mscInput.DERInput.GetMinPurchaseAsString(mscInput.IsBaseline), errLog)
            newText = SetValue(newText, "OtherFuelPrice", mscInput.DERInput.GetFuelPriceAsString, errLog)
            newText = SetValue(newText, "WindIndices", mscInput.ContinuousInput.GetWindIndicesAsString, errLog)
            newText = SetValue(newText, "Maxp_w", mscInput.ContinuousInput.GetWindNameplateCapacityAsString, errLog)
            ' For the baseline, the wind purchase bounds come from separate base-case getters;
            ' otherwise the regular ones are used. Both branches fill the same two keys, so the
            ' template needs only one pair of placeholders.
            If mscInput.IsBaseline Then
                newText = SetValue(newText, "MaxWindPurchase", mscInput.ContinuousInput.GetWindMaxPurchaseBasecaseAsString, errLog)
                newText = SetValue(newText, "MinWindPurchase", mscInput.ContinuousInput.GetWindMinPurchaseBasecaseAsString, errLog)
            Else
                newText = SetValue(newText, "MaxWindPurchase", mscInput.ContinuousInput.GetWindMaxPurchaseAsString, errLog)
                newText = SetValue(newText, "MinWindPurchase", mscInput.ContinuousInput.GetWindMinPurchaseAsString, errLog)
            End If
            newText = SetValue(newText, "Lifetime_w", mscInput.ContinuousInput.GetWindLifetimeAsString, errLog)
            newText = SetValue(newText, "WindCapCost", mscInput.ContinuousInput.GetWindCapCostAsString, errLog)
            newText = SetValue(newText, "WindMaintCost", mscInput.ContinuousInput.GetWindMaintCostAsString, errLog)
            newText = SetValue(newText, "WindCapacity", Convert.ToString(mscInput.ContinuousInput.GetWindResourceDataTableAsString()), errLog)

            ' WriteAllText is called with append set to False, so any existing file at
            ' datFullPathName is replaced rather than extended.
            Me.WriteFile(datFullPathName, newText, errLog)

        End If
    End Sub

    ''' <summary>
    ''' Returns the whole template text, or Nothing when the file does not exist. In that case it
    ''' first logs an error naming the missing path. A Nothing result makes Write skip all
    ''' substitution and writing.
    ''' </summary>
    Private Function ReadFile(templateDatFullPathName As String, errLog As Log) As String

        Dim allText As String = Nothing

        If Not My.Computer.FileSystem.FileExists(templateDatFullPathName) Then
            errLog.AddEntry(LogCategories.Error, "The MSC input file template " & templateDatFullPathName & " does not exist.", Nothing)
        Else
            ' Read as code page 1252 to match the encoding WriteFile uses for the output.
            allText = My.Computer.FileSystem.ReadAllText(templateDatFullPathName, System.Text.Encoding.GetEncoding(1252))
        End If

        Return allText

    End Function

    Private Sub WriteFile(datfullPathName As String, fileText As String, errLog As Log)

        My.Computer.FileSystem.WriteAllText(datfullPathName, fileText, False, System.Text.Encoding.GetEncoding(1252))

    End Sub

    ''' <summary>
    ''' Returns allText with every occurrence of "{" &amp; oldText &amp; "}" replaced by newText;
    ''' oldText is the bare key, not the text being replaced. When the key occurs nowhere in the
    ''' text, the text comes back unchanged and an error naming the key is logged. Example: key
    ''' "Xex" with value "0.05" turns "{Xex}" into "0.05" but leaves "{UseXex}" alone, because the
    ''' opening brace must come directly before the key.
    ''' </summary>
    Private Function SetValue(allText As String, oldText As String, newText As String, errlog As Log) As String

        If allText.Contains(oldText) Then
            Return allText.Replace("{" & oldText & "}", newText)
        Else
            errlog.AddEntry(LogCategories.Error, "The string '" & oldText & "' was not found in the MSCInputTemplate.dat.", Nothing)
            Return allText
        End If

    End Function

    ''' <summary>
    ''' Sums expected annual kWh from three sources. Solar multiplies each hourly resource value by
    ''' the generator's MaxCapacity. Wind adds its resource values as they stand, for each wind
    ''' generator. Each DER investment contributes SprintCap over all 8760 hours of a 365-day year;
    ''' for example, a SprintCap of 100 gives 100 × 365 × 24 = 876,000.
    ''' </summary>
    Private Function ComputeTotalDERCapacity(mscInput As MSCInput) As Double

        Dim mscSolarGen = mscInput.ContinuousInput.SolarGenerator
        Dim solarResource As SolarResource = mscSolarGen.SolarResource
        Dim totalSolarKWhours As Double = 0
        Dim solarMaxCapacity As Double = mscSolarGen.MaxCapacity
        For Each kWhInAHour In solarResource.LoadDataList
            totalSolarKWhours += solarMaxCapacity * kWhInAHour
        Next

        Dim windGens = mscInput.ContinuousInput.WindGenerators
        Dim totalWindKWhours As Double = 0
        For Each windGen In windGens
            Dim windResource As WindResource = windGen.WindResource
            For Each kWhInAHour In windResource.LoadDataList
                totalWindKWhours += kWhInAHour
            Next
        Next

        Dim dgInvestments = mscInput.DERInput.DERInvestments
        Dim totalDGKWhours As Double = 0
        For Each dgInvestment In dgInvestments
            totalDGKWhours += dgInvestment.SprintCap * 365 * 24
        Next

        Return totalSolarKWhours + totalWindKWhours + totalDGKWhours

    End Function

    ''' <summary>
    ''' Sums every value in the first load data set of the first load section on the capability's
    ''' bus, treating that section as an ILoadContainer. It relies on at least one section and one
    ''' data set being present; otherwise FirstOrDefault yields Nothing and the member access that
    ''' follows fails.
    ''' </summary>
    Private Function ComputeTotalEnergyDemand(mscInput As MSCInput) As Double
        Return CType(mscInput.MicrogridSizingCapability.Bus.LoadSections.FirstOrDefault(), ILoadContainer).LoadDataSets.FirstOrDefault().LoadDataList.Sum()
    End Function


End Class
