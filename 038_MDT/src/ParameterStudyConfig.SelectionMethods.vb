' Routes an entity and its specification to the right per-kind selection collection, and keeps
' design-option realizations in a dictionary that maps each option to a list. The add, contains,
' remove, lookup and handler methods each try the collections in a fixed sequence. Their Try
' helpers return True when a collection accepted the entity, and the first True ends the call, so
' an entity is handled by at most one collection per call. FindIterableEntity scans the spec
' dictionaries for an entity with several candidates. HasSelections reports whether any collection
' holds anything at all.
Option Strict On
Option Explicit On

Imports System.Xml.Serialization
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.Util




Partial Public Class ParameterStudyConfig


    ''' <summary>
    ''' Returns the first object that has parameter options. A return value of Nothing
    ''' means there are no objects with more than one option.
    ''' </summary>
    Public Function FindIterableEntity() As ISiteEntity
        ' The dictionaries are scanned in the fixed sequence below, each in its own enumeration
        ' order, and the first key whose list has two or more entries is returned. For example, if
        ' every list in _dgSpecs has one entry and a key in _pgSpecs has three, that _pgSpecs key
        ' is returned even when later dictionaries also qualify. Lists with zero or one entry
        ' never stop the scan.
        For Each kvp In _dgSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _pgSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _ngSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _sgSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _wgSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _hgSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _batSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _invSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _upsSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _lineSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _dtSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _ptSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _swSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        For Each kvp In _transSpecs
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next
        ' Design-option realizations are checked last, after every equipment dictionary, so an
        ' equipment entity with several options is always found first.
        For Each kvp In _desOpts
            If kvp.Value.Count > 1 Then Return kvp.Key
        Next

        ' Reached when every list has at most one entry, including when every dictionary is empty.
        Return Nothing
    End Function


    ''' <summary>
    ''' The first collection whose TryAddSpecification returns True takes the spec, and later
    ''' collections are not tried. If no collection accepts the entity, the call does nothing and
    ''' raises nothing. Design options go through AddDesignOptionRealization instead.
    ''' </summary>
    Public Sub AddSpecification(entity As Object, spec As Specification)
        If TryAddSpecification(entity, spec, LineSelections) Then Return
        If TryAddSpecification(entity, spec, TransformerSelections) Then Return
        If TryAddSpecification(entity, spec, SwitchSelections) Then Return
        If TryAddSpecification(entity, spec, DieselGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, PropaneGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, NaturalGasGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, SolarGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, WindGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, HydroGeneratorSelections) Then Return
        If TryAddSpecification(entity, spec, BatterySelections) Then Return
        If TryAddSpecification(entity, spec, InverterSelections) Then Return
        If TryAddSpecification(entity, spec, UPSSelections) Then Return
        If TryAddSpecification(entity, spec, DieselTankSelections) Then Return
        If TryAddSpecification(entity, spec, PropaneTankSelections) Then Return

    End Sub

    ''' <summary>
    ''' True as soon as any collection reports the spec for this entity. An entity that no
    ''' collection accepts gives False rather than an error.
    ''' </summary>
    Public Function ContainsSpecification(entity As Object, spec As Specification) As Boolean

        If CheckContainsSpec(entity, spec, LineSelections) Then Return True
        If CheckContainsSpec(entity, spec, TransformerSelections) Then Return True
        If CheckContainsSpec(entity, spec, SwitchSelections) Then Return True
        If CheckContainsSpec(entity, spec, DieselGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, PropaneGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, NaturalGasGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, SolarGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, WindGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, HydroGeneratorSelections) Then Return True
        If CheckContainsSpec(entity, spec, BatterySelections) Then Return True
        If CheckContainsSpec(entity, spec, InverterSelections) Then Return True
        If CheckContainsSpec(entity, spec, UPSSelections) Then Return True
        If CheckContainsSpec(entity, spec, DieselTankSelections) Then Return True
        If CheckContainsSpec(entity, spec, PropaneTankSelections) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Uses the same sequence as AddSpecification and stops after the first collection that reports
    ''' a removal. A spec that is not present is a silent no-op.
    ''' </summary>
    Public Sub RemoveSpecification(entity As Object, spec As Specification)

        If TryRemoveSpecification(entity, spec, LineSelections) Then Return
        If TryRemoveSpecification(entity, spec, TransformerSelections) Then Return
        If TryRemoveSpecification(entity, spec, SwitchSelections) Then Return
        If TryRemoveSpecification(entity, spec, DieselGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, PropaneGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, NaturalGasGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, SolarGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, WindGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, HydroGeneratorSelections) Then Return
        If TryRemoveSpecification(entity, spec, BatterySelections) Then Return
        If TryRemoveSpecification(entity, spec, InverterSelections) Then Return
        If TryRemoveSpecification(entity, spec, UPSSelections) Then Return
        If TryRemoveSpecification(entity, spec, DieselTankSelections) Then Return
        If TryRemoveSpecification(entity, spec, PropaneTankSelections) Then Return

    End Sub

    ''' <summary>
    ''' Takes an IEntity and clears every spec held for it, but only in the first collection that
    ''' reports success.
    ''' </summary>
    Public Sub RemoveSpecifications(entity As Common.Entities.IEntity)
        If TryRemoveAllSpecifications(entity, LineSelections) Then Return
        If TryRemoveAllSpecifications(entity, TransformerSelections) Then Return
        If TryRemoveAllSpecifications(entity, SwitchSelections) Then Return
        If TryRemoveAllSpecifications(entity, DieselGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, PropaneGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, NaturalGasGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, SolarGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, WindGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, HydroGeneratorSelections) Then Return
        If TryRemoveAllSpecifications(entity, BatterySelections) Then Return
        If TryRemoveAllSpecifications(entity, InverterSelections) Then Return
        If TryRemoveAllSpecifications(entity, UPSSelections) Then Return
        If TryRemoveAllSpecifications(entity, DieselTankSelections) Then Return
        If TryRemoveAllSpecifications(entity, PropaneTankSelections) Then Return

    End Sub

    ''' <summary>
    ''' TryGetSpecForEntity returns a pair: First flags a match and Second carries the spec. The
    ''' sequence here differs from the one in AddSpecification, so when an entity could match more
    ''' than one collection, this order decides which spec is returned. Nothing means no collection
    ''' matched.
    ''' </summary>
    Public Function GetSpecForEntity(entity As IEntity) As Specification
        Dim lineResult = TryGetSpecForEntity(entity, LineSelections)
        If lineResult.First Then Return lineResult.Second
        Dim dieselGenResult = TryGetSpecForEntity(entity, DieselGeneratorSelections)
        If dieselGenResult.First Then Return dieselGenResult.Second
        Dim propaneGenResult = TryGetSpecForEntity(entity, PropaneGeneratorSelections)
        If propaneGenResult.First Then Return propaneGenResult.Second
        Dim switchResult = TryGetSpecForEntity(entity, SwitchSelections)
        If switchResult.First Then Return switchResult.Second
        Dim naturalGasGenResult = TryGetSpecForEntity(entity, NaturalGasGeneratorSelections)
        If naturalGasGenResult.First Then Return naturalGasGenResult.Second
        Dim windGenResult = TryGetSpecForEntity(entity, WindGeneratorSelections)
        If windGenResult.First Then Return windGenResult.Second
        Dim hydroGenResult = TryGetSpecForEntity(entity, HydroGeneratorSelections)
        If hydroGenResult.First Then Return hydroGenResult.Second
        Dim solarGenResult = TryGetSpecForEntity(entity, SolarGeneratorSelections)
        If solarGenResult.First Then Return solarGenResult.Second
        Dim upsResult = TryGetSpecForEntity(entity, UPSSelections)
        If upsResult.First Then Return upsResult.Second
        Dim inverterResult = TryGetSpecForEntity(entity, InverterSelections)
        If inverterResult.First Then Return inverterResult.Second
        Dim transformerResult = TryGetSpecForEntity(entity, TransformerSelections)
        If transformerResult.First Then Return transformerResult.Second
        Dim dieselTankResult = TryGetSpecForEntity(entity, DieselTankSelections)
        If dieselTankResult.First Then Return dieselTankResult.Second
        Dim propaneTankResult = TryGetSpecForEntity(entity, PropaneTankSelections)
        If propaneTankResult.First Then Return propaneTankResult.Second
        Dim batteryResult = TryGetSpecForEntity(entity, BatterySelections)
        If batteryResult.First Then Return batteryResult.Second

        Return Nothing
    End Function


    ''' <summary>
    ''' Returns the first realization in the option's list. With the default clearOptions in
    ''' AddDesignOptionRealization, that list holds at most one item, which is then the current
    ''' selection. Nothing is returned for an unknown option and for one whose list is empty.
    ''' </summary>
    Public Function GetRealizationForDesignOption(microgridDesignOption As IComplexOption) As IComplexOptionRealization
        Dim spec As IList(Of IComplexOptionRealization) = Nothing
        ' The Boolean result is ignored, and a miss is caught by the Nothing check that follows.
        _desOpts.TryGetValue(microgridDesignOption, spec)
        If spec Is Nothing Then Return Nothing
        Return spec.FirstOrDefault
    End Function

    ''' <summary>
    ''' With clearOptions True (the default), the existing list is emptied before adding, so the
    ''' option holds only mdor. Passing False accumulates candidates instead. For example, with [A]
    ''' present, adding B gives [B] by default or [A, B] with False; the count of 2 is what lets
    ''' FindIterableEntity pick the option as iterable.
    ''' </summary>
    Public Sub AddDesignOptionRealization(mdo As IComplexOption, mdor As IComplexOptionRealization, Optional clearOptions As Boolean = True)
        Dim spec As IList(Of IComplexOptionRealization) = Nothing
        _desOpts.TryGetValue(mdo, spec)
        If spec Is Nothing Then
            ' The first realization for an option creates a new undo-capable list holding only
            ' mdor, whatever clearOptions says, and registers it under mdo.
            spec = New UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization)
            CType(spec, UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization)).Add(mdor)
            _desOpts.Add(mdo, spec)
        Else
            If clearOptions Then
                spec.Clear()
            End If
            spec.Add(mdor)
        End If
    End Sub

    Public Sub RemoveDesignOptionRealization(mdo As IComplexOption, mdor As IComplexOptionRealization)
        Dim spec As IList(Of IComplexOptionRealization) = Nothing
        ' Unknown options and realizations not in the list are silent no-ops. The option key stays
        ' even when its list becomes empty, and GetRealizationForDesignOption then returns
        ' Nothing.
        If _desOpts.TryGetValue(mdo, spec) Then
            spec.Remove(mdor)
        End If
    End Sub

    Public Function ContainsDesignOptionRealization(mdo As IComplexOption, mdor As IComplexOptionRealization) As Boolean
        Dim spec As IList(Of IComplexOptionRealization) = Nothing
        ' An option with no entry gives False without touching any list.
        If Not _desOpts.TryGetValue(mdo, spec) Then Return False
        Return spec.Contains(mdor)
    End Function

    ''' <summary>
    ''' True if any collection has at least one entry, so a single fixed choice is enough. This
    ''' differs from FindIterableEntity, which needs more than one option for an entity.
    ''' </summary>
    Public Function HasSelections() As Boolean
        If BatterySelections.Count > 0 Then Return True
        If DieselGeneratorSelections.Count > 0 Then Return True
        If DieselTankSelections.Count > 0 Then Return True
        If PropaneGeneratorSelections.Count > 0 Then Return True
        If PropaneTankSelections.Count > 0 Then Return True
        If InverterSelections.Count > 0 Then Return True
        If LineSelections.Count > 0 Then Return True
        If NaturalGasGeneratorSelections.Count > 0 Then Return True
        If SolarGeneratorSelections.Count > 0 Then Return True
        If SwitchSelections.Count > 0 Then Return True
        If TransformerSelections.Count > 0 Then Return True
        If UPSSelections.Count > 0 Then Return True
        If WindGeneratorSelections.Count > 0 Then Return True
        If HydroGeneratorSelections.Count > 0 Then Return True
        If DesignOptionSelections.Count > 0 Then Return True

        Return False
    End Function


    ''' <summary>
    ''' Each collection is paired with a name string that is passed to TryAddHandlers as written.
    ''' The first pairing that reports success ends the call.
    ''' </summary>
    Public Sub AddHandlers(entity As Object)

        If Me.TryAddHandlers(entity, "myLineSpecs", LineSelections) Then Return
        If Me.TryAddHandlers(entity, "myDieselGenSpecs", DieselGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "myPropaneGenSpecs", PropaneGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "mySwitchSpecs", SwitchSelections) Then Return
        If Me.TryAddHandlers(entity, "myNGGeneratorSpecs", NaturalGasGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "myWindGeneratorSpecs", WindGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "myHydroGeneratorSpecs", HydroGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "mySolarGeneratorSpecs", SolarGeneratorSelections) Then Return
        If Me.TryAddHandlers(entity, "myUPSSpecs", UPSSelections) Then Return
        If Me.TryAddHandlers(entity, "myInverterSpecs", InverterSelections) Then Return
        If Me.TryAddHandlers(entity, "myTransformerSpecs", TransformerSelections) Then Return
        If Me.TryAddHandlers(entity, "myDieselTankSpecs", DieselTankSelections) Then Return
        If Me.TryAddHandlers(entity, "myPropaneTankSpecs", PropaneTankSelections) Then Return
        If Me.TryAddHandlers(entity, "myBatterySpecs", BatterySelections) Then Return

        If Me.TryAddHandlers(entity, "myBatterySpecs", BatterySelections) Then Return

        ' Reached only when no equipment collection accepted the entity. An object that is neither
        ' an equipment entity nor an IComplexOption gets no handlers.
        If TypeOf entity Is IComplexOption Then
            Dim mdo = CType(entity, IComplexOption)
            Dim c As IList(Of IComplexOptionRealization) = Nothing
            ' An empty list is created and registered before the handlers are attached. This makes
            ' realizations added later land in the same list that AddAllHandlers is watching.
            If Not DesignOptionSelections.TryGetValue(mdo, c) Then
                c = New UIDObservableKeyedBindingListWithUndo(Of IComplexOptionRealization)
                DesignOptionSelections.Add(mdo, c)
            End If
            AddAllHandlers("myDesignOptionRealizations", c)
        End If
    End Sub
End Class
