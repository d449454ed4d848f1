Imports System.Runtime.CompilerServices

''' <summary>
''' The assets of a microgrid design option realization gathered over its bus realizations (or,
''' for nodes and thermal loads, taken from its fixed pieces), read by the diagram as
''' <c>realization.Batteries</c> and the like. Each list holds an asset once.
''' </summary>
Public Module MicrogridRealizationExtensions

    ''' <summary>
    ''' Runs getter on each bus realization in turn and builds one list from the results, in the
    ''' order they are first met. Nothing entries and repeats are dropped. A missing realization or
    ''' bus list gives an empty list, never Nothing, so callers can enumerate the result without a
    ''' check.
    ''' </summary>
    Private Function Gather(Of T)(r As MicrogridDesignOptionRealization, getter As Func(Of BusDesignOptionRealization, IEnumerable(Of T))) As Common.Collections.IReadOnlyCollection(Of T)
        Dim result As New Common.Collections.List(Of T)()
        If r Is Nothing OrElse r.BusRealizations Is Nothing Then Return result
        ' Tracks assets already added, so an asset reached through two bus realizations appears
        ' only at its first sighting; for example, busses yielding {A, B} and then {B, C} give A,
        ' B, C. Equality is the default comparer of T.
        Dim seen As New HashSet(Of T)()
        For Each br As BusDesignOptionRealization In r.BusRealizations
            ' A null bus realization, or a null sequence from getter, is skipped rather than
            ' thrown on, so one incomplete bus does not hide the assets of the others.
            If br Is Nothing Then Continue For
            Dim items As IEnumerable(Of T) = getter(br)
            If items Is Nothing Then Continue For
            For Each it As T In items
                ' HashSet.Add returns False when the item is already present, so the membership
                ' test and the insert happen in a single step. Nothing is excluded before it
                ' reaches the set.
                If it IsNot Nothing AndAlso seen.Add(it) Then result.Add(it)
            Next it
        Next br
        Return result
    End Function

    <Extension()> Public Function UniqueBusses(r As MicrogridDesignOptionRealization) As Common.Collections.IReadOnlyCollection(Of Bus)
        ' A bus realization without a bus gives an empty array, and one with a bus gives a
        ' one-element array, so Gather handles busses like any other asset list. A bus shared by
        ' several realizations is listed once.
        Return Gather(Of Bus)(r, Function(br) If(br.Bus Is Nothing, Array.Empty(Of Bus)(), {br.Bus}))
    End Function

    <Extension()> Public Function LoadSections(r As MicrogridDesignOptionRealization) As Common.Collections.IReadOnlyCollection(Of ILoadSection)
        ' Load sections pass through the same null and duplicate filtering as the generator lists.
        Return Gather(Of ILoadSection)(r, Function(br) br.LoadSections)
    End Function

    <Extension()> Public Function DieselGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of DieselGenerator)
        ' nonNullOnly goes unchanged to each bus realization's own accessor, and its effect is
        ' decided there. Gather drops Nothing items whichever value is passed.
        Return Gather(Of DieselGenerator)(r, Function(br) br.DieselGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function NaturalGasGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of NaturalGasGenerator)
        Return Gather(Of NaturalGasGenerator)(r, Function(br) br.NaturalGasGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function PropaneGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of PropaneGenerator)
        Return Gather(Of PropaneGenerator)(r, Function(br) br.PropaneGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function SolarGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of SolarGenerator)
        Return Gather(Of SolarGenerator)(r, Function(br) br.SolarGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function WindGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of WindGenerator)
        Return Gather(Of WindGenerator)(r, Function(br) br.WindGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function HydroGenerators(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of HydroGenerator)
        Return Gather(Of HydroGenerator)(r, Function(br) br.HydroGenerators(nonNullOnly))
    End Function

    <Extension()> Public Function Batteries(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of Battery)
        Return Gather(Of Battery)(r, Function(br) br.Batteries(nonNullOnly))
    End Function

    <Extension()> Public Function Inverters(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of Inverter)
        Return Gather(Of Inverter)(r, Function(br) br.Inverters(nonNullOnly))
    End Function

    <Extension()> Public Function UPSs(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of UninterruptiblePowerSupply)
        Return Gather(Of UninterruptiblePowerSupply)(r, Function(br) br.UPSs(nonNullOnly))
    End Function

    <Extension()> Public Function UninterruptiblePowerSupplies(r As MicrogridDesignOptionRealization, Optional nonNullOnly As Boolean = False) As Common.Collections.IReadOnlyCollection(Of UninterruptiblePowerSupply)
        ' Gives the same result as UPSs, under the longer name.
        Return UPSs(r, nonNullOnly)
    End Function

    ''' <summary>The nodes the realization's option keeps with its fixed pieces.</summary>
    <Extension()> Public Function Nodes(r As MicrogridDesignOptionRealization) As Common.Collections.IReadOnlyCollection(Of Node)
        Dim result As New Common.Collections.List(Of Node)()
        ' The null-conditional chain yields Nothing when the realization or its fixed items are
        ' missing, which leaves the list empty. Otherwise the nodes are copied in order, without
        ' the duplicate filtering that Gather applies.
        If r?.FixedItems?.Nodes IsNot Nothing Then result.AddRange(r.FixedItems.Nodes)
        Return result
    End Function

    ''' <summary>The thermal loads the realization's option keeps with its fixed pieces.</summary>
    <Extension()> Public Function ThermalLoads(r As MicrogridDesignOptionRealization) As Common.Collections.IReadOnlyCollection(Of ThermalLoad)
        Dim result As New Common.Collections.List(Of ThermalLoad)()
        ' Follows the same pattern as Nodes: empty when the realization or its fixed items are
        ' missing, otherwise an ordered copy with no duplicate filtering.
        If r?.FixedItems?.ThermalLoads IsNot Nothing Then result.AddRange(r.FixedItems.ThermalLoads)
        Return result
    End Function

End Module
