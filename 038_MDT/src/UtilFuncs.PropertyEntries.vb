Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Tuples
Imports Common.Util

Partial Public Module UtilFuncs
   ''' <summary>
   ''' Gets the property entries of the given load section
   ''' </summary>
   ''' <param name="ls">Load sections</param>
   ''' <param name="pe">The property entry to which properties will be added.</param>
   Public Sub LoadLoadSectionPropertyEntries(ls As ILoadSection, pe As PropertyEntry)
      'add property for "all loads"
      Dim agLs = ls.LoadValues
      Dim pdoc As String = "Statistics for loads of all tiers aggregated into a single profile."
      Dim ppe As PropertyEntry = pe.AddSubProperty("Aggregated", Nothing, "Load", pdoc)
      ' The aggregated Min/Average/Max are filled in only when there is more than one data set.
      ' With a single data set the "Aggregated" entry is still added but stays empty, and that
      ' data set's own entry below carries the values.
      If ls.LoadDataSets.Count > 1 Then
         ppe.AddSubProperty("Min", agLs.First, "", "", PropertyEntry.POWER_STYLE)
         ppe.AddSubProperty("Average", agLs.Second, "", "", PropertyEntry.POWER_STYLE)
         ppe.AddSubProperty("Max", agLs.Third, "", "", PropertyEntry.POWER_STYLE)
      End If

      'add property for nominal voltage
      If Driver.INSTANCE.PRMSettings.WillComputePowerflow Then
         GetNominalVoltageProperties(pe, ls)
      End If

      pe.AddSubProperty("Interval", ls.Interval, "Data Samples", "", New PropertyStyle("", "", ls.IntervalUnits.ToString()))
      pe.AddSubProperty("Period", ls.Period, "Data Samples", "", New PropertyStyle("", "", ls.PeriodUnits.ToString()))
      pe.AddSubProperty("Priority", ls.Priority, "Basic Properties")
      'count number of times a tier occured
      Dim dct As New UIDDictionary(Of LoadTier, Integer)(5)
      For Each lp In ls.LoadDataSets
         Dim ltier As LoadTier = lp.LoadTier
         ' A data set without a tier is skipped entirely. It is neither counted nor given an
         ' entry of its own.
         If ltier Is Nothing Then Continue For

         If dct.ContainsKey(lp.LoadTier) Then dct(lp.LoadTier) += 1 Else dct.Add(lp.LoadTier, 1)

         ppe = pe.AddSubProperty(lp.StringID, Nothing, "Load")
         LoadLoadConfigurationsPropertyEntries(lp, ppe)
      Next

      'remove tiers that occured only once..
      Dim toDel As New List(Of LoadTier)(dct.Count)
      For Each t In dct
         If t.Value = 1 Then toDel.Add(t.Key)
      Next

      'and remove them from the dictionary
      For Each t In toDel
         dct.Remove(t)
      Next

      'if there are tiers with more than one load data associated with them, then write them out explicitly as a group
      If dct.Count > 0 Then
         ' Only tiers shared by two or more data sets get a group entry. For example, data sets
         ' tagged A, A, B produce one group for A and none for B, because B's single data set
         ' already shows its values.
         For Each ltier In dct.Keys
            ppe = pe.AddSubProperty(ltier.StringID, Nothing, "Load")
            Dim lvals = ls.LoadValues(ltier)
            ppe.AddSubProperty("Min", lvals.First, "", "", PropertyEntry.POWER_STYLE)
            ppe.AddSubProperty("Average", lvals.Second, "", "", PropertyEntry.POWER_STYLE)
            ppe.AddSubProperty("Max", lvals.Third, "", "", PropertyEntry.POWER_STYLE)
         Next
      End If
   End Sub

   ''' <summary>
   ''' Gets the property entries of the given load data
   ''' </summary>
   Public Sub LoadLoadConfigurationsPropertyEntries(lt As LoadDataWithTier, pe As PropertyEntry, Optional style As PropertyStyle = Nothing)
      ' When no style is given, values are shown in the power style.
      If style Is Nothing Then style = PropertyEntry.POWER_STYLE

      ' The tier row is omitted for load data without a tier.
      If lt.LoadTier IsNot Nothing Then pe.AddSubProperty("Tier", lt.LoadTier.StringID)

      Dim lvals = lt.LoadValues
      pe.AddSubProperty("Min", lvals.First, "", "", style)
      pe.AddSubProperty("Average", lvals.Second, "", "", style)
      pe.AddSubProperty("Max", lvals.Third, "", "", style)

      ' A notes row is added only when the notes are non-empty.
      If Not String.IsNullOrEmpty(lt.Notes) Then pe.AddSubProperty("Notes", lt.Notes)
   End Sub

   ''' <summary>
   ''' load all parameter entries associated with a given "ISpecified" object
   ''' </summary>
   ''' <typeparam name="SpecT">type of specification (must derive from or be MDT.Specification)</typeparam>
   ''' <param name="specced">The ISpecified to get parameter entries for</param>
   ''' <param name="pe">The property entry to add</param>
   ''' <param name="sr">the site realization to which we should restrict our view (leave null to show everything)</param>
   Public Sub LoadSpecificationPropertyEntries(Of SpecT As Specification)(specced As ISpecified(Of SpecT), pe As PropertyEntry, sr As SiteRealization)
      With specced
         Dim allSpecs = .Specifications
         Dim specs As IEnumerable(Of SpecT) = allSpecs
         ' When a site realization is given, the view narrows to the specification chosen for
         ' it. If none is chosen, the list is empty and the method returns before adding
         ' anything, including baseline and retrofit cost.
         If sr IsNot Nothing Then
            Dim s As SpecT = specced.GetChosenSpecification(sr)
            If s Is Nothing Then specs = New List(Of SpecT)(0) Else specs = New List(Of SpecT)(1) From {s}
         End If

         ' Nothing is added when there are no specifications to show.
         If specs.Count = 0 Then Exit Sub

         ' Labels are computed from both the full list and the filtered list, so they can
         ' reflect the narrowed view.
         Dim lbls = GetSpecsLabel(Of SpecT, SpecT)(allSpecs, specs)
         Dim bl = .BaselineSpecification
         Dim ppe = pe.AddSubProperty("Baseline Specification", Nothing, "Specification Information", "")
         ' Without a baseline, the entry still appears with "Not Specified" as its value.
         If bl IsNot Nothing Then
            ppe.Value = bl.StringID
            bl.LoadPropertyEntries(ppe)
         Else
            ppe.Value = "Not Specified"
         End If

         ppe = pe.AddSubProperty(lbls.Item1, lbls.Item2, "Specification Information", "")
         ' With exactly one specification, the entry is renamed "Chosen Specification"
         ' regardless of the computed label, and that specification's properties go directly
         ' under it. With several, each one gets its own child entry named by its StringID.
         If specs.Count = 1 Then
            ppe.Name = "Chosen Specification"
            specs(0).LoadPropertyEntries(ppe)
         ElseIf specs.Count > 1 Then
            For Each s In specs
               Dim sppe = ppe.AddSubProperty(s.StringID)
               s.LoadPropertyEntries(sppe)
            Next
         End If

         ' Retrofit cost is added only when at least one specification is shown.
         pe.AddSubProperty("Retrofit Cost", .RetrofitCost, "Specification Information", "", PropertyEntry.COST_STYLE)
      End With
   End Sub

   ''' <summary>
   ''' Get the voltage statistic properties of the given entity.
   ''' </summary>
   Public Sub GetVoltageStatisticProperties(entity As IVoltageStatistics, pe As PropertyEntry)
      ' Assets without voltage results get no voltage entries at all.
      If Not entity.HasVoltageResults Then Return

      With entity.Voltage
         pe.AddSubProperty("Min", .Min, "Voltage Results",
                           "The minimum voltage experienced by this asset during any " & OutageOrDeployment(False) & ".",
                           PropertyEntry.VOLTAGE_STYLE)
         pe.AddSubProperty("Max", .Max, "Voltage Results",
                           "The maximum voltage experienced by this asset during any " & OutageOrDeployment(False) & ".",
                           PropertyEntry.VOLTAGE_STYLE)
         pe.AddSubProperty("Average", .Mean, "Voltage Results",
                           "The average of voltages experienced by this asset over all " & OutageOrDeployment(False) & "s.",
                           PropertyEntry.VOLTAGE_STYLE)
         pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Voltage Results",
                           "The standard deviation of voltages experienced by this asset over all " & OutageOrDeployment(False) & "s.",
                           PropertyEntry.VOLTAGE_STYLE)
      End With
   End Sub

   ''' <summary>
   ''' Formats a list of values to look like a comma delimited list once output to a property grid;
   ''' of course, the resulting string is useless for anything else.
   ''' </summary>
   ''' <param name="lst">The list to be formatted</param>
   ''' <param name="valFmt">The format to use for each list entry</param>
   Public Function FormatListToReadonlyStringList(lst As IEnumerable(Of Double), Optional valFmt As String = "0.00") As String
      ' An empty sequence yields "[]". For example, {1, 2.5} with the default format gives
      ' "[1.00, 2.50]". Digits follow the current culture, so the decimal separator may be a
      ' comma.
      Dim lstString As String = "["
      Dim firstAdded As Boolean = True
      For Each d As Double In lst
         ' The first item gets no leading separator, and every later item is prefixed with ",
         ' ".
         lstString &= If(firstAdded, "", ", ") & d.ToString(valFmt)
         firstAdded = False
      Next
      Return lstString & "]"
   End Function

   ''' <summary>
   ''' Formats a list of pairs to look like a comma delimited list of parenthetic pairs once output to a property grid;
   ''' of course, the resulting string is useless for anything else.
   ''' </summary>
   ''' <param name="lst">The list to be formatted</param>
   ''' <param name="valFmt">The format to use for the value within the parens.</param>
   Public Function FormatPairListToReadonlyStringList(lst As IEnumerable(Of Pair(Of Double, Double)), Optional valFmt As String = "0.00") As String
      ' An empty sequence yields "[]". For example, {(1, 2)} with the default format gives
      ' "[(1.00, 2.00)]".
      Dim lstString As String = "["
      Dim firstAdded As Boolean = True
      For Each d As Pair(Of Double, Double) In lst
         lstString &= If(firstAdded, "", ", ") & "(" & d.First.ToString(valFmt)
         lstString &= ", "
         lstString &= d.Second.ToString(valFmt) & ")"
         firstAdded = False
      Next
      Return lstString & "]"
   End Function

   ''' <summary>
   ''' load all parameter entries associated with a given entity 
   ''' </summary>
   ''' <param name="forEnt">Entity to get properties for</param>
   ''' <param name="pe">Propertyt entry to supply the properties.</param>
   Public Sub GetEntityProperties(forEnt As IEntity, pe As PropertyEntry)
      pe.AddSubProperty("Name", forEnt.StringID, "Basic Properties")
      ' A notes row is added only when the notes are non-empty. The name row is always added.
      If Not String.IsNullOrEmpty(forEnt.Notes) Then pe.AddSubProperty("Notes", forEnt.Notes, "Basic Properties")
   End Sub

   ''' <summary>
   ''' Load properties for a water link statistic object
   ''' </summary>
   ''' <param name="linkStats">Link statistics object. If this object is nothing/null, it is silently ignored.</param>
   ''' <param name="pe">Property entry recieving properties</param>
   Public Sub GetWaterLinkStatProperties(linkStats As IWaterLinkStatistics, pe As PropertyEntry)
      ' A null statistics object adds nothing and raises no error.
      If linkStats IsNot Nothing Then 'in the case of a SPECIFIC NODE, flowrates will not be set; hence the check here...
         pe.AddSubProperty("Min", linkStats.Flowrate.Min, "Flow Rate", "The minimum flow rate recorded through this link at any time.")
         pe.AddSubProperty("Max", linkStats.Flowrate.Max, "Flow Rate", "The maximum flow rate recorded through this link at any time.")
         pe.AddSubProperty("Average", linkStats.Flowrate.Mean, "Flow Rate", "The average flow rate recorded through this link at any time.")

         ' The mean of the open fraction is shown as a percentage.
         pe.AddSubProperty("% of time in Open state", linkStats.FractionOpen.Mean, "Status Statistics", "The percentage of " & DBTOrDeployment(False) & " time for which this link was in the open state.", PropertyEntry.PCT2_STYLE)
      End If
   End Sub

   '
   'VOLTAGE LIMITED
   '

   ''' <summary>
   ''' Load properties for a voltage node
   ''' </summary>
   ''' <param name="pe">Property entry recieving properties</param>
   ''' <param name="vn">Voltage node</param>
   Public Sub GetNominalVoltageProperties(pe As PropertyEntry, vn As IVoltageNode)
      ' Only the real component of the voltage is shown.
      pe.AddSubProperty("Real", vn.Voltage.Real, "Nominal Voltage", "The real component of the voltage at this bus",
                        PropertyEntry.VOLTAGE_STYLE)
   End Sub

   ''' <summary>
   ''' Load properties for an impedance-containing spec
   ''' </summary>
   ''' <param name="pe">Property entry recieving properties</param>
   ''' <param name="ii">Asset implementing Impedes interface</param>
   Public Sub GetNominalImpedanceProperties(pe As PropertyEntry, ii As IImpedes)
      ' Only the real component of the impedance is shown.
      pe.AddSubProperty("Real", ii.Impedance.Real, "Impedance", "The real component of the impedance of this line spec (per unit length)",
                        PropertyEntry.IMPEDANCE_PER_LEN_STYLE)
   End Sub

   ''' <summary>
   ''' Gets properties of load (produced/consumed), aggregating stats from all load tiers and then breaking down values by tier if multiple tiers exist
   ''' </summary>
   Public Sub GetLoadProperties(pe As PropertyEntry, fli As Tuple(Of Double, Double, Double), lts As IEnumerable(Of LoadTier), fltGet As Func(Of LoadTier, Tuple(Of Double, Double, Double)), Optional style As PropertyStyle = Nothing, Optional category As String = "Load")
      If style Is Nothing Then style = PropertyEntry.POWER_STYLE

      ' The category is lowercased so it reads naturally inside the description sentence.
      Dim catPlur = Common.Util.UtilFuncs.Pluralize(category.ToLower(), False, True)
      Dim pdoc As String = "Statistics for " & catPlur & " of all tiers aggregated into a single profile."
      Dim ppe As PropertyEntry = pe.AddSubProperty("Aggregated", Nothing, category, pdoc)

      ' The aggregated values are always added, even when there are no tiers.
      ppe.AddSubProperty("Min", fli.First, "", "", style)
      ppe.AddSubProperty("Average", fli.Second, "", "", style)
      ppe.AddSubProperty("Max", fli.Third, "", "", style)

      ' With exactly one tier, only its name is recorded under "Aggregated" and no per-tier
      ' entry is built. With zero tiers, nothing is added beyond the aggregate.
      If lts.Count = 1 Then
         ppe.AddSubProperty("Tier (Only)", lts.First.ToString())
      ElseIf lts.Count > 1 Then
         For Each t In lts
            Dim pdoc2 As String = "Statistics for all " & catPlur & " of " & t.GetTypeAndIDString() & " aggregated into a single profile."
            ppe = pe.AddSubProperty(t.StringID, Nothing, category, pdoc2)
            ' The per-tier lookup is called once for each tier when there are several tiers.
            Dim tval = fltGet.Invoke(t)
            ppe.AddSubProperty("Min", tval.First, "", "", style)
            ppe.AddSubProperty("Average", tval.Second, "", "", style)
            ppe.AddSubProperty("Max", tval.Third, "", "", style)
         Next
      End If
   End Sub

   ''' <summary>
   ''' Loads the property entries for the load service stats of a given entity
   ''' </summary>
   ''' <param name="pe">The property entry to put it all in.</param>
   Public Sub LoadLoadServicePropertyEntries(lStats As ILoadedStatistics, puStats As UnreliableStatistics, pe As PropertyEntry)
      ' A negative minimum tier means no tier has data, so no load service entries are added.
      Dim minTier = lStats.MinNonZeroTier
      If minTier < 0 Then Exit Sub

      Dim totOutN = puStats.OutageDuration.Count
      ' The range is inclusive of both ends. Tiers with neither served nor unserved samples are
      ' skipped, so gaps between priorities produce no entries.
      For t = minTier To lStats.MaxLoadTier
         If lStats.TotalLoadServed(t).Count = 0 AndAlso lStats.TotalLoadNotServed(t).Count = 0 Then
            Continue For
         End If

         Dim ltier = Driver.INSTANCE.FindTier(t)
         ' Falls back to a name built from the priority number when no tier is registered for
         ' it. For example, priority 3 becomes "Tier with Priority = 3".
         Dim tname As String = If(ltier Is Nothing, "Tier with Priority = " & t.ToString(), ltier.StringID)
         Dim ppe As PropertyEntry = pe.AddSubProperty(tname, Nothing, "Load Service")

         'energy availability
         Dim pppe = ppe.AddSubProperty("Energy Service")
         Dim pppe2 = pppe.AddSubProperty("Overall")
         Dim pppe3 = pppe.AddSubProperty("Post-Startup")
         pppe2.AddSubProperty("Energy Availability", lStats.TotalEnergyAvailability(t), "", "", PropertyEntry.PCT6_STYLE)
         pppe3.AddSubProperty("Energy Availability", lStats.PostStartupEnergyAvailability(t), "", "", PropertyEntry.PCT6_STYLE)

         'restore occurences post-startup
         Dim dbtAndSU As Double = If(totOutN = 0, 0.0, lStats.TotalLoadNotServed(t).Count / totOutN)
         pppe2.AddSubProperty(DBTOrDeployment(True) & " Occurrences with Load Loss", dbtAndSU, "", "", PropertyEntry.PCT2_STYLE)

         ' Same ratio, counting only post-startup load-not-served records against the same
         ' outage total.
         Dim dbtSU As Double = If(totOutN = 0, 0.0, lStats.PostStartupLoadNotServed(t).Count / totOutN)
         pppe3.AddSubProperty(DBTOrDeployment(True) & " Occurrences with Post-Startup Load Loss", dbtSU, "", "", PropertyEntry.PCT2_STYLE)

         Dim pppppe = pppe2.AddSubProperty("Load Served")
         pppppe.AddSubProperty("Total", lStats.TotalLoadServed(t).Sum, "", "", PropertyEntry.ENERGY_STYLE)
         pppppe.AddSubProperty("Min", lStats.TotalLoadServed(t).Min, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Max", lStats.TotalLoadServed(t).Max, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Average", lStats.TotalLoadServed(t).Mean, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Standard Deviation", lStats.TotalLoadServed(t).StandardDeviation, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Variance", lStats.TotalLoadServed(t).Variance, "", "", PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

         pppppe = pppe2.AddSubProperty("Load Not Served")
         pppppe.AddSubProperty("Total", lStats.TotalLoadNotServed(t).Sum, "", "", PropertyEntry.ENERGY_STYLE)
         pppppe.AddSubProperty("Min", lStats.TotalLoadNotServed(t).Min, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Max", lStats.TotalLoadNotServed(t).Max, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Average", lStats.TotalLoadNotServed(t).Mean, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Standard Deviation", lStats.TotalLoadNotServed(t).StandardDeviation, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Variance", lStats.TotalLoadNotServed(t).Variance, "", "", PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

         pppppe = pppe3.AddSubProperty("Post-Startup Load Served")
         pppppe.AddSubProperty("Total", lStats.PostStartupLoadServed(t).Sum, "", "", PropertyEntry.ENERGY_STYLE)
         pppppe.AddSubProperty("Min", lStats.PostStartupLoadServed(t).Min, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Max", lStats.PostStartupLoadServed(t).Max, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Average", lStats.PostStartupLoadServed(t).Mean, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Standard Deviation", lStats.PostStartupLoadServed(t).StandardDeviation, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Variance", lStats.PostStartupLoadServed(t).Variance, "", "", PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

         pppppe = pppe3.AddSubProperty("Post-Startup Load Not Served")
         pppppe.AddSubProperty("Total", lStats.PostStartupLoadNotServed(t).Sum, "", "", PropertyEntry.ENERGY_STYLE)
         pppppe.AddSubProperty("Min", lStats.PostStartupLoadNotServed(t).Min, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Max", lStats.PostStartupLoadNotServed(t).Max, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Average", lStats.PostStartupLoadNotServed(t).Mean, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Standard Deviation", lStats.PostStartupLoadNotServed(t).StandardDeviation, "", "", PropertyEntry.ENERGY_PER_OUTAGE_STYLE)
         pppppe.AddSubProperty("Variance", lStats.PostStartupLoadNotServed(t).Variance, "", "", PropertyEntry.ENERGY_VAR_PER_OUTAGE_STYLE)

         ' Drop statistics are added only when drop data exists. When they are added, both
         ' overall and post-startup groups appear for every listed tier.
         If lStats.HasDropData Then
            Dim pppppe2 = ppe.AddSubProperty("Drop Statistics")
            Dim pppppe3 = pppppe2.AddSubProperty("Overall")
            Dim ddt = lStats.GetOverallDropData(t)
            pppppe3.AddSubProperty("Count", ddt.Count)
            pppppe3.AddSubProperty("Total", ddt.Sum, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Min", ddt.Min, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Max", ddt.Max, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Average", ddt.Mean, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Standard Deviation", ddt.StandardDeviation, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Variance", ddt.Variance, "", "", PropertyEntry.HOURS_VAR_STYLE)

            pppppe3 = pppppe2.AddSubProperty("Post Startup")
            ddt = lStats.GetPostStartupDropData(t)
            pppppe3.AddSubProperty("Count", ddt.Count)
            pppppe3.AddSubProperty("Total", ddt.Sum, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Min", ddt.Min, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Max", ddt.Max, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Average", ddt.Mean, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Standard Deviation", ddt.StandardDeviation, "", "", PropertyEntry.HOURS_STYLE)
            pppppe3.AddSubProperty("Variance", ddt.Variance, "", "", PropertyEntry.HOURS_VAR_STYLE)
         End If
      Next
   End Sub

   ''' <summary>
   ''' Loads overload statistic property entries for a given entity.
   ''' </summary>
   ''' <param name="pe">The property entry to put it all in.</param>
   Public Sub LoadCapacityLimitedPropertyEntries(stats As ICapacityLimitedStatistics, puStats As PowerUtilityStatistics, pe As PropertyEntry)
      ' Overload counts and magnitudes go under "Overloads". Their durations go separately
      ' under "Overload Periods" below.
      With stats.Overload
         pe.AddSubProperty("Occurrences", .Count, "Overloads",
                           "The total number of overloads that occurred for any duration during any " & OutageOrDeployment(False) & ".")
         pe.AddSubProperty("Min", .Min, "Overloads",
                           "The minimum overload that occurred during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_STYLE)
         pe.AddSubProperty("Max", .Max, "Overloads",
                           "The maximum overload that occurred during any " & OutageOrDeployment(False) & ".", PropertyEntry.POWER_STYLE)
         pe.AddSubProperty("Average", .Mean, "Overloads",
                           "The average overload over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_STYLE)
         pe.AddSubProperty("Standard Deviation", .WeightedStandardDeviation, "Overloads",
                           "The standard deviation of the overloads over all " & OutageOrDeployment(False) & "s.", PropertyEntry.POWER_STYLE)
      End With

      With stats.OverloadPeriods
         pe.AddSubProperty("Number of Periods", .Count, "Overload Periods",
                           "The total number of overload periods that occurred during any " & OutageOrDeployment(False) & " (amount of overload may have varied).")
         pe.AddSubProperty("Min", .Min, "Overload Periods",
                           "The minimum length overload period that occurred during any " & OutageOrDeployment(False) & " (amount of overload may have varied).", PropertyEntry.HOURS_STYLE)
         pe.AddSubProperty("Max", .Max, "Overload Periods",
                           "The maximum length overload period that occurred during any " & OutageOrDeployment(False) & " (amount of overload may have varied).", PropertyEntry.HOURS_STYLE)
         pe.AddSubProperty("Average", .Mean, "Overload Periods",
                           "The average overload period length over all " & OutageOrDeployment(False) & "s.", PropertyEntry.HOURS_STYLE)
         pe.AddSubProperty("Standard Deviation", .StandardDeviation, "Overload Periods",
                           "The standard deviation of the overload periods over all " & OutageOrDeployment(False) & "s.", PropertyEntry.HOURS_STYLE)
      End With

      ' The summed outage duration is handed to WriteHistogram together with a
      ' percent-of-outage-time style.
      Dim outageT = puStats.OutageDuration.Sum
      Dim pstyle As PropertyStyle = PropertyEntry.PCT_2_OF_OUTAGE_TIME_STYLE
      WriteHistogram(stats.OverloadHistogram, pe, "Overload Histogram", outageT, "0.##%", pstyle, "Histogram (% of Rated Capacity)",
                     "A histogram of the percentage of " & OutageOrDeployment(False) &
                     " time during which this asset was overloaded.  This does not indicate degree of overload.")
   End Sub
End Module
