' Gathers a bus design option's fixed equipment and offers queries, a text report, installation
' and totals over it. The equipment sits in nine category dictionaries, each pairing an item with
' its specification, and load sections are kept alongside them. Most members are a fixed sequence
' of per-category steps, with generic shared helpers doing the work for one category. The
' parameterized category properties filter through GetItems, while the report, installation and
' totals read the unparameterized dictionaries directly. A new category must be added to each such
' sequence here before it is counted, reported and installed.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common
Imports Common.Databinding
Imports Common.Collections
Imports Common.Entities
Imports Common.Extensions
Imports Common.Undoing
Imports Common.Serialization
Imports Common.Time
Imports Common.Units
Imports Common.UI


Partial Public Class BusDesignOption
    Inherits BusEntity


    ' Fixed pieces of what the BRV provides
    Partial Public Class FixedPieces

        ''' <summary>
        ''' True as soon as any category's items report a failure mode. Only the dictionary keys are
        ''' checked: the equipment itself, not the specifications. The ElseIf chain stops at the
        ''' first category that answers True, so later categories are not examined. The final Else
        ''' is reached only when none of the nine checks is True.
        ''' </summary>
        Public ReadOnly Property HasAnyFailureModes As Boolean
            Get
                If UtilFuncs.HasAnyFailureModes(Batteries.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(DieselGenerators.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(NaturalGasGenerators.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(UPSs.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(WindGenerators.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(HydroGenerators.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(SolarGenerators.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(Inverters.Keys) Then
                    Return True
                ElseIf UtilFuncs.HasAnyFailureModes(PropaneGenerators.Keys) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Filtered view of the diesel generators: the unparameterized DieselGenerators member and
        ''' the nonNullOnly flag go to GetItems, which builds the read-only result. The eight
        ''' overloads below follow the same pattern for their own category, so filtering behaviour
        ''' is shared through GetItems.
        ''' </summary>
        Public ReadOnly Property DieselGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of DieselGenerator, DieselGeneratorSpec)
            Get
                Return GetItems(Of DieselGenerator, DieselGeneratorSpec)(DieselGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property NaturalGasGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of NaturalGasGenerator, NaturalGasGeneratorSpec)
            Get
                Return GetItems(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(NaturalGasGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property PropaneGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of PropaneGenerator, PropaneGeneratorSpec)
            Get
                Return GetItems(Of PropaneGenerator, PropaneGeneratorSpec)(PropaneGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property WindGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of WindGenerator, WindGeneratorSpec)
            Get
                Return GetItems(Of WindGenerator, WindGeneratorSpec)(WindGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property HydroGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of HydroGenerator, HydroGeneratorSpec)
            Get
                Return GetItems(Of HydroGenerator, HydroGeneratorSpec)(HydroGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property SolarGenerators(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of SolarGenerator, SolarGeneratorSpec)
            Get
                Return GetItems(Of SolarGenerator, SolarGeneratorSpec)(SolarGenerators, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property Batteries(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of Battery, BatterySpec)
            Get
                Return GetItems(Of Battery, BatterySpec)(Batteries, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property Inverters(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of Inverter, InverterSpec)
            Get
                Return GetItems(Of Inverter, InverterSpec)(Inverters, nonNullOnly)
            End Get
        End Property

        Public ReadOnly Property UPSs(ByVal nonNullOnly As Boolean) As Common.Collections.IReadOnlyDictionary(Of UninterruptiblePowerSupply, UPSSpec)
            Get
                Return GetItems(Of UninterruptiblePowerSupply, UPSSpec)(UPSs, nonNullOnly)
            End Get
        End Property

        ''' <summary>
        ''' Passes LoadSections and each equipment category's key collection (ten arguments in all)
        ''' to AllNullOrEmpty in one call. For the categories written with ?.Keys, a dictionary that
        ''' is itself Nothing hands Nothing to the helper instead of throwing.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return AllNullOrEmpty(LoadSections, DieselGenerators?.Keys, NaturalGasGenerators?.Keys, WindGenerators?.Keys, HydroGenerators?.Keys, SolarGenerators?.Keys, Batteries?.Keys, Inverters?.Keys, UPSs?.Keys, PropaneGenerators.Keys)
            End Get
        End Property

        ''' <summary>
        ''' Finds a piece's specification by reference identity (Is), not by dictionary key lookup,
        ''' so an equal but distinct object is not found. Categories are scanned in the order
        ''' diesel, natural gas, propane, wind, hydro, solar, battery, inverter, UPS, and the first
        ''' match wins. A battery, for example, is reached only after the six generator loops have
        ''' been walked in full.
        ''' </summary>
        Public Function FindSpecification(ByVal forItem As Object) As Specification
            Dim specified As ISpecifiedBase = TryCast(forItem, ISpecifiedBase)
            ' Nothing, or an object that does not implement ISpecifiedBase, returns Nothing at
            ' once without any scanning.
            If specified Is Nothing Then
                Return Nothing
            End If
            For Each kv As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In DieselGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of NaturalGasGenerator, NaturalGasGeneratorSpec) In NaturalGasGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In PropaneGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of WindGenerator, WindGeneratorSpec) In WindGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of HydroGenerator, HydroGeneratorSpec) In HydroGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of SolarGenerator, SolarGeneratorSpec) In SolarGenerators
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of Battery, BatterySpec) In Batteries
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of Inverter, InverterSpec) In Inverters
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            For Each kv As KeyValuePair(Of UninterruptiblePowerSupply, UPSSpec) In UPSs
                If kv.Key Is specified Then
                    Return kv.Value
                End If
            Next
            ' The object is not a key in any of the nine dictionaries.
            Return Nothing
        End Function

        ''' <summary>
        ''' Writes a plain-text or HTML summary of load sections and of each piece paired with its
        ''' specification; inHTML picks the tab and newline markup. It appends to outTxt, or to a
        ''' new builder if outTxt is Nothing, and returns that same builder so callers can keep
        ''' appending. A group of one item gets no header unless writeSingularHeaders is set. One
        ''' diesel generator gives a single line at leadTabs: its type-and-ID string, " -&gt; ",
        ''' then the spec's ID. Two diesel generators get a "Diesel Generators:" header and two
        ''' lines one tab deeper, using short IDs.
        ''' </summary>
        Public Overridable Function WriteText(Optional ByVal leadTabs As Integer = 0, Optional ByVal bufWdth As Integer = 100, Optional ByVal outTxt As System.Text.StringBuilder = Nothing, Optional ByVal writeSingularHeaders As Boolean = False, Optional ByVal inHTML As Boolean = True) As System.Text.StringBuilder
            If outTxt Is Nothing Then
                outTxt = New System.Text.StringBuilder(1024)
            End If
            ' leadTab is the base indent; subTab is one level deeper, for entries written under a
            ' header.
            Dim leadTab As String = Common.Util.UtilFuncs.HTML.Tab(inHTML, leadTabs)
            Dim subTab As String = leadTab & Common.Util.UtilFuncs.HTML.Tab(inHTML, 1)
            Dim sectTab As String
            If LoadSections.Count > 0 Then
                sectTab = leadTab
                ' Same header rule as the equipment groups: a lone load section is written at
                ' leadTab with no header.
                If LoadSections.Count > 1 OrElse writeSingularHeaders Then
                    outTxt.Append(leadTab).Append("Load Sections:").Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
                    sectTab = subTab
                End If
                For Each ls As ILoadSection In LoadSections
                    outTxt.Append(sectTab).Append(Common.Util.UtilFuncs.EachWordUpper(ls.GetTypeAndIDString())).Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
                Next
                ' Blank line separating the load sections from the first equipment group.
                outTxt.Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
            End If
            WriteText(Of DieselGenerator, DieselGeneratorSpec)(DieselGenerators, "Diesel Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(NaturalGasGenerators, "Natural Gas Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of PropaneGenerator, PropaneGeneratorSpec)(PropaneGenerators, "Propane Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of WindGenerator, WindGeneratorSpec)(WindGenerators, "Wind Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of HydroGenerator, HydroGeneratorSpec)(HydroGenerators, "Hydro Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of SolarGenerator, SolarGeneratorSpec)(SolarGenerators, "Solar Generators", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of Battery, BatterySpec)(Batteries, "Batteries", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            WriteText(Of UninterruptiblePowerSupply, UPSSpec)(UPSs, "UPSs", leadTab, outTxt, True, writeSingularHeaders, inHTML)
            ' Inverters are the last group, so appendEndLine is False and the report ends without
            ' a trailing blank line. Any group added after it would follow with no blank line
            ' between them.
            WriteText(Of Inverter, InverterSpec)(Inverters, "Inverters", leadTab, outTxt, False, writeSingularHeaders, inHTML)
            Return outTxt
        End Function

        ''' <summary>
        ''' Writes one equipment group. A Nothing or empty dictionary writes nothing, not even the
        ''' blank line. Each entry becomes "item name -&gt; spec StringID", with each word of the
        ''' item name upper-cased.
        ''' </summary>
        Private Shared Sub WriteText(Of ItemT As {IEntity}, SpecT As {Specification})(ByVal col As Common.Collections.IReadOnlyDictionary(Of ItemT, SpecT), ByVal label As String, ByVal tabs As String, ByVal outTxt As System.Text.StringBuilder, Optional ByVal appendEndLine As Boolean = True, Optional ByVal writeSingularHeaders As Boolean = False, Optional ByVal inHTML As Boolean = True)
            If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of KeyValuePair(Of ItemT, SpecT))(col) Then
                If col.Count > 1 OrElse writeSingularHeaders Then
                    outTxt.Append(tabs).Append(label).Append(":"c).Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
                    ' tabs is ByVal, so deepening the indent here affects only this group's
                    ' entries, not the caller's leadTab.
                    tabs &= Common.Util.UtilFuncs.HTML.Tab(inHTML, 1)
                End If
                ' With more than one item the header already names the type, so the shorter
                ' StringID is used. A single item, with or without a header, uses
                ' GetTypeAndIDString so its type still shows.
                Dim useShortID As Boolean = col.Count > 1
                For Each kv As KeyValuePair(Of ItemT, SpecT) In col
                    Dim itemName As String = Common.Util.UtilFuncs.EachWordUpper(If(useShortID, kv.Key.StringID, kv.Key.GetTypeAndIDString()))
                    outTxt.Append(tabs).Append(itemName).Append(" -> ").Append(kv.Value.StringID).Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
                Next
                If appendEndLine Then
                    outTxt.Append(Common.Util.UtilFuncs.HTML.Newline(inHTML, 1))
                End If
            End If
        End Sub

        ''' <summary>
        ''' Places the fixed pieces, each with its fixed specification, in a bus realization: load
        ''' sections first, then the equipment. <paramref name="undos"/> is not used; a
        ''' realization keeps no undo record.
        ''' </summary>
        Public Sub Install(ByVal into As BusRealization, ByVal undos As IUndoPack)
            ' Load sections go in before any equipment. Each equipment entry is then added with
            ' its own spec through the matching Add method: batteries, inverters, diesel, natural
            ' gas, propane, solar, wind, hydro, then UPS.
            If LoadSections IsNot Nothing Then
                For Each ls As ILoadSection In LoadSections
                    into.AddLoadSection(ls)
                Next
            End If
            For Each kv As KeyValuePair(Of Battery, BatterySpec) In Batteries
                into.AddBattery(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of Inverter, InverterSpec) In Inverters
                into.AddInverter(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of DieselGenerator, DieselGeneratorSpec) In DieselGenerators
                into.AddDieselGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of NaturalGasGenerator, NaturalGasGeneratorSpec) In NaturalGasGenerators
                into.AddNaturalGasGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of PropaneGenerator, PropaneGeneratorSpec) In PropaneGenerators
                into.AddPropaneGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of SolarGenerator, SolarGeneratorSpec) In SolarGenerators
                into.AddSolarGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of WindGenerator, WindGeneratorSpec) In WindGenerators
                into.AddWindGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of HydroGenerator, HydroGeneratorSpec) In HydroGenerators
                into.AddHydroGenerator(kv.Key, kv.Value)
            Next
            For Each kv As KeyValuePair(Of UninterruptiblePowerSupply, UPSSpec) In UPSs
                into.AddUPS(kv.Key, kv.Value)
            Next
        End Sub

        ''' <summary>
        ''' Installs into a Bus rather than a realization. Each load section installs itself through
        ''' its own Install, and a Nothing or empty LoadSections is skipped. Each equipment
        ''' dictionary is then handed, together with the bus's matching collection, to the shared
        ''' generic BusDesignOption.Install, in the same category order as the other overload.
        ''' </summary>
        Public Sub Install(ByVal into As Bus)
            If Not Common.Collections.UtilFuncs.IsNullOrEmpty(Of ILoadSection)(LoadSections) Then
                For Each ls As ILoadSection In LoadSections
                    ls.Install(into)
                Next
            End If
            BusDesignOption.Install(Of Battery, BatterySpec)(Batteries, into.Batteries)
            BusDesignOption.Install(Of Inverter, InverterSpec)(Inverters, into.Inverters)
            BusDesignOption.Install(Of DieselGenerator, DieselGeneratorSpec)(DieselGenerators, into.DieselGenerators)
            BusDesignOption.Install(Of NaturalGasGenerator, NaturalGasGeneratorSpec)(NaturalGasGenerators, into.NaturalGasGenerators)
            BusDesignOption.Install(Of PropaneGenerator, PropaneGeneratorSpec)(PropaneGenerators, into.PropaneGenerators)
            BusDesignOption.Install(Of SolarGenerator, SolarGeneratorSpec)(SolarGenerators, into.SolarGenerators)
            BusDesignOption.Install(Of WindGenerator, WindGeneratorSpec)(WindGenerators, into.WindGenerators)
            BusDesignOption.Install(Of HydroGenerator, HydroGeneratorSpec)(HydroGenerators, into.HydroGenerators)
            BusDesignOption.Install(Of UninterruptiblePowerSupply, UPSSpec)(UPSs, into.UninterruptiblePowerSupplies)
        End Sub


#Region "COST"


        ''' <summary>
        ''' Computes the total capital cost from the fixed pieces.
        ''' </summary>
        Public Function ComputePurchaseCost() As Decimal
            ' The Decimal accumulator keeps currency sums free of binary floating-point rounding.
            ' Each category adds its total capital cost, and a category whose dictionary is
            ' Nothing adds 0.
            Dim tot As Decimal = 0D
            ' ELECTRICAL
            tot += ComputeCapitalCost(Me.Batteries)
            tot += ComputeCapitalCost(Me.Inverters)
            tot += ComputeCapitalCost(Me.DieselGenerators)
            tot += ComputeCapitalCost(Me.NaturalGasGenerators)
            tot += ComputeCapitalCost(Me.PropaneGenerators)
            tot += ComputeCapitalCost(Me.SolarGenerators)
            tot += ComputeCapitalCost(Me.WindGenerators)
            tot += ComputeCapitalCost(Me.HydroGenerators)
            tot += ComputeCapitalCost(Me.UPSs)
            Return tot
        End Function
        ''' <summary>
        ''' Per-category capital cost; the ISpecified(Of SpecT) constraint ties each asset type to
        ''' its spec type. A Nothing dictionary yields 0 rather than being passed on to
        ''' UtilFuncs.ComputeTotalCapitalCost.
        ''' </summary>
        Private Shared Function ComputeCapitalCost(Of AssetT As {ISpecified(Of SpecT)}, SpecT As {Specification})(ByVal specDict As Common.Collections.Dictionary(Of AssetT, SpecT)) As Decimal
            Return If(specDict Is Nothing, 0.0D, UtilFuncs.ComputeTotalCapitalCost(specDict))
        End Function
        ''' <summary>
        ''' Total volume of the fixed equipment: the sum of each entry's spec Volume over the nine
        ''' categories, with load sections not counted. Every key contributes its own spec even when
        ''' the specs are alike, so two batteries whose specs each give Volume 0.5 add 1.0.
        ''' </summary>
        Public Function ComputeVolume() As Double
            Dim tot As Double = 0.0
            tot += ComputeVolume(Me.Batteries)
            tot += ComputeVolume(Me.Inverters)
            tot += ComputeVolume(Me.DieselGenerators)
            tot += ComputeVolume(Me.NaturalGasGenerators)
            tot += ComputeVolume(Me.PropaneGenerators)
            tot += ComputeVolume(Me.SolarGenerators)
            tot += ComputeVolume(Me.WindGenerators)
            tot += ComputeVolume(Me.HydroGenerators)
            tot += ComputeVolume(Me.UPSs)
            Return tot
        End Function
        ''' <summary>
        ''' A Nothing dictionary contributes 0.0. Otherwise the Sum extension adds Value.Volume over
        ''' every key-value pair, giving 0.0 for an empty dictionary. AssetT is unconstrained
        ''' because only the spec is read.
        ''' </summary>
        Private Shared Function ComputeVolume(Of AssetT, SpecT As {Specification})(ByVal specDict As Common.Collections.Dictionary(Of AssetT, SpecT)) As Double
            If specDict IsNot Nothing Then
                Return specDict.Sum(Function(v) v.Value.Volume)
            Else
                Return 0.0
            End If
        End Function
        ''' <summary>
        ''' Same summation as ComputeVolume, using each spec's Weight; load sections are excluded
        ''' here too.
        ''' </summary>
        Public Function ComputeWeight() As Double
            Dim tot As Double = 0.0
            tot += ComputeWeight(Me.Batteries)
            tot += ComputeWeight(Me.Inverters)
            tot += ComputeWeight(Me.DieselGenerators)
            tot += ComputeWeight(Me.NaturalGasGenerators)
            tot += ComputeWeight(Me.PropaneGenerators)
            tot += ComputeWeight(Me.SolarGenerators)
            tot += ComputeWeight(Me.WindGenerators)
            tot += ComputeWeight(Me.HydroGenerators)
            tot += ComputeWeight(Me.UPSs)
            Return tot
        End Function
        ''' <summary>
        ''' Mirrors the volume helper: a Nothing dictionary gives 0.0, and an empty one sums to 0.0.
        ''' </summary>
        Private Shared Function ComputeWeight(Of AssetT, SpecT As {Specification})(ByVal specDict As Common.Collections.Dictionary(Of AssetT, SpecT)) As Double
            If specDict IsNot Nothing Then
                Return specDict.Sum(Function(v) v.Value.Weight)
            Else
                Return 0.0
            End If
        End Function
#End Region

    End Class

End Class
