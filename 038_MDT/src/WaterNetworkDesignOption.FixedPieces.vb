Imports System.Data.SqlTypes
Imports System.Drawing
Imports Common
Imports Common.Collections
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Distributions
Imports Common.Entities
Imports Common.Identified
Imports Common.Identified.UtilFuncs
Imports Common.Logging
Imports Common.Numeric
Imports Common.Random
Imports Common.Serialization
Imports Common.Time
Imports Common.Undoing
Imports Common.Units
Imports Common.Util.Parallel
Imports Common.Values
Imports Numerics = System.Numerics
Imports System.Threading.Thread
Imports Common.Util

Partial Public Class WaterNetworkDesignOption
    Inherits WaterEntity

    ''' <summary>
    ''' Tracks the pump IDs still waiting to be resolved.
    ''' </summary>
    Private Class ResolveData
        Public Property PumpIDs As System.Collections.Generic.ICollection(Of Guid)

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' True when PumpIDs is Nothing or holds no IDs, so no pumps are left to
                ' resolve.
                Return Common.Collections.UtilFuncs.IsNullOrEmpty(PumpIDs)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' An undo pack that clears the design option's cached non-taboo realizations whenever it
    ''' is undone or redone.
    ''' </summary>
    Private Class TabooFilterUndoPack
        Inherits UndoPack

        Private ReadOnly _wndo As WaterNetworkDesignOption

        Public Overrides Function Undo() As Boolean
            ' The cache is cleared before the base undo runs, so it is dropped even if that
            ' undo fails or throws. The next read then rebuilds the cache from the restored
            ' state.
            _wndo._cachedNonTabooReals = Nothing
            Return MyBase.Undo()
        End Function

        Public Overrides Function Redo() As Boolean
            ' Cleared before redoing, for the same reason as in Undo.
            _wndo._cachedNonTabooReals = Nothing
            Return MyBase.Redo()
        End Function

        Public Sub New(wndo As WaterNetworkDesignOption, Optional desc As String = "", Optional behav As ICompoundUndoable.BehaviorType = ICompoundUndoable.BehaviorType.Sequential)
            MyBase.New(desc, behav)
            _wndo = wndo
        End Sub
    End Class

    ''' <summary>
    ''' Holds 1 or more of the "fixed" pieces of water network design option,
    ''' including all valves, tanks, pumps, and pipes.
    ''' Junctions and reservoirs are also given here, but these cannot
    ''' be fixed (unchangeably installed), unlike the other objects.
    ''' </summary>
    Partial Public Class FixedPieces
        ''' <summary>
        ''' Read-only empty fixed pieces.
        ''' </summary>
        Public Shared ReadOnly EMPTY As FixedPieces

        ''' <summary>
        ''' The instance constructor leaves Reservoirs and Junctions as Nothing. EMPTY gets
        ''' empty collections so that WriteText, Install and the other members that read them
        ''' directly can run on it.
        ''' </summary>
        Shared Sub New()
            EMPTY = New FixedPieces
            EMPTY.Reservoirs = New UIDKeyedCollection(Of WaterReservoir)
            EMPTY.Junctions = New UIDKeyedCollection(Of WaterJunction)
        End Sub

        Private _Pumps As UIDDictionary(Of WaterPump, WaterPumpSpec)
        Private _Pipes As UIDDictionary(Of WaterPipe, WaterPipeSpec)
        Private _Valves As UIDDictionary(Of WaterValve, WaterValveSpec)
        Private _Tanks As UIDDictionary(Of WaterStorageTank, WaterStorageTankSpec)
        Private _Reservoirs As IReadOnlyKeyedCollection(Of Guid, WaterReservoir)
        Private _Junctions As IReadOnlyKeyedCollection(Of Guid, WaterJunction)

        ''' <summary>
        ''' Reservoirs and Junctions stay Nothing until assigned. They must be set before
        ''' calling WriteText, Install, ContainsAsset or ComputeBounds, which read them without
        ''' a null check.
        ''' </summary>
        Public Sub New()
            ' These are initial capacities only, not limits on how many items each dictionary
            ' can hold.
            _Pumps = New UIDDictionary(Of WaterPump, WaterPumpSpec)(20)
            _Pipes = New UIDDictionary(Of WaterPipe, WaterPipeSpec)(20)
            _Valves = New UIDDictionary(Of WaterValve, WaterValveSpec)(5)
            _Tanks = New UIDDictionary(Of WaterStorageTank, WaterStorageTankSpec)(5)
        End Sub

        ''' <summary>
        ''' Holds a dictionary that points from pump ID to its corresponding pump specifications.
        ''' </summary>
        Public ReadOnly Property Pumps As UIDDictionary(Of WaterPump, WaterPumpSpec)
            Get
                Return _Pumps
            End Get
        End Property

        ''' <summary>
        ''' Holds a dictionary that points from pipe ID to its corresponding pipe specifications.
        ''' </summary>
        Public ReadOnly Property Pipes As UIDDictionary(Of WaterPipe, WaterPipeSpec)
            Get
                Return _Pipes
            End Get
        End Property

        ''' <summary>
        ''' Holds a dictionary that points from valve ID to its corresponding valve specifications.
        ''' </summary>
        Public ReadOnly Property Valves As UIDDictionary(Of WaterValve, WaterValveSpec)
            Get
                Return _Valves
            End Get
        End Property

        ''' <summary>
        ''' Holds a dictionary that points from storage tank ID to its corresponding storage tank specifications.
        ''' </summary>
        Public ReadOnly Property Tanks As UIDDictionary(Of WaterStorageTank, WaterStorageTankSpec)
            Get
                Return _Tanks
            End Get
        End Property

        ''' <summary>
        ''' Holds the reservoirs held by the design option.
        ''' </summary>
        Public Property Reservoirs As IReadOnlyKeyedCollection(Of Guid, WaterReservoir)
            Get
                Return _Reservoirs
            End Get
            Set(value As IReadOnlyKeyedCollection(Of Guid, WaterReservoir))
                _Reservoirs = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the junctions held by the design option that are not associated with any other fixture.
        ''' </summary>
        Public Property Junctions As IReadOnlyKeyedCollection(Of Guid, WaterJunction)
            Get
                Return _Junctions
            End Get
            Set(value As IReadOnlyKeyedCollection(Of Guid, WaterJunction))
                _Junctions = value
            End Set
        End Property

        ''' <summary>
        ''' Checks if this is a fixed asset
        ''' </summary>
        ''' <typeparam name="AssetT"></typeparam>
        ''' <param name="asset">Some piece of water network infrastructure</param>
        ''' <returns>Returns true if this piece of water network infrastructure is fixed.
        ''' Returns false otherwise.</returns>
        Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(asset As AssetT) As Boolean
            ' Junctions and reservoirs are searched here, even though they carry no
            ' specification.
            Return WaterNetworkDesignOption.FindAsset(CType(asset, IUniquelyIdentified),
                                      Me.Pipes.Keys, Me.Tanks.Keys, Me.Junctions, Me.Valves.Keys, Me.Reservoirs,
                                      Me.Pumps.Keys)
        End Function

        ''' <summary>
        ''' Finds an asset specification
        ''' </summary>
        ''' <param name="forItem">To extract specifications for (must be a key for a specified asset)</param>
        ''' <returns>specifications for the given item</returns>
        Public Function FindSpecification(forItem As Object) As Specification
            ' Only specified items can match. Junctions, reservoirs and objects that are not
            ' ISpecifiedBase return Nothing.
            Dim spec As ISpecifiedBase = TryCast(forItem, ISpecifiedBase)
            If spec Is Nothing Then Return Nothing

            ' Keys are matched by reference (Is), not by equality or ID. An equal copy of an
            ' asset will not be found. Groups are searched in this order: pipes, valves,
            ' tanks, pumps. The first match wins.
            For Each kvp In Pipes
                If kvp.Key Is spec Then Return kvp.Value
            Next
            For Each kvp In Valves
                If kvp.Key Is spec Then Return kvp.Value
            Next
            For Each kvp In Tanks
                If kvp.Key Is spec Then Return kvp.Value
            Next
            For Each kvp In Pumps
                If kvp.Key Is spec Then Return kvp.Value
            Next
            ' Returns Nothing when the item is not a key in any of the four dictionaries.
            Return Nothing
        End Function

        ''' <summary>
        ''' Computes the bounds for this fixed pieces portion
        ''' </summary>
        ''' <returns>the 2D bounds for items in this fixed pieces portion</returns>
        Public Overridable Function ComputeBounds() As RectangleF

            ' Pipe keys are not passed in, so pipes do not affect these bounds.
            Return UtilFuncs.ComputeBounds(Pumps.Keys, Valves.Keys, Tanks.Keys, Junctions, Reservoirs)
        End Function

        ''' <summary>
        ''' Gets the fixed cost
        ''' </summary>
        Public ReadOnly Property FixedCost As Decimal
            Get
                ' Pipes go through the pipe-specific cost function. Unlike
                ' ComputePurchaseCost, this sum does not treat a Nothing dictionary as zero.
                Return UtilFuncs.ComputeTotalCapitalCost(Me.Pumps) + UtilFuncs.ComputeTotalCapitalPipeCost(Me.Pipes) + UtilFuncs.ComputeTotalCapitalCost(Me.Valves) + UtilFuncs.ComputeTotalCapitalCost(Me.Tanks)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not this fixed pieces portion has any fragility
        ''' </summary>
        Public ReadOnly Property HasAnyFragility As Boolean
            Get
                ' Checks all four groups in a single call.
                Return UtilFuncs.HasAnyFragility(Pipes.Keys, Pumps.Keys, Valves.Keys, Tanks.Keys)
            End Get
        End Property

        ''' <summary>
        ''' Gets whether or not this fixed pieces portion has any failure modes
        ''' </summary>
        Public ReadOnly Property HasAnyFailureModes As Boolean
            Get
                ' Checks each group on its own and returns at the first one that has
                ' failure modes. The order is pipes, pumps, valves, tanks.
                If UtilFuncs.HasAnyFailureModes(Pipes.Keys) Then Return True
                If UtilFuncs.HasAnyFailureModes(Pumps.Keys) Then Return True
                If UtilFuncs.HasAnyFailureModes(Valves.Keys) Then Return True
                If UtilFuncs.HasAnyFailureModes(Tanks.Keys) Then Return True
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Resets all pipe names in this FixedPieces instance to their
        ''' default names.
        ''' </summary>
        ''' <param name="undos">Option undo pack to use.</param>
        Public Sub ResetAllPipeNames(Optional undos As IUndoPack = Nothing)
            If Me.Pipes Is Nothing OrElse Me.Pipes.Count = 0 Then Exit Sub
            ' Makes sure the StringID setter always receives a pack. A pack created here is
            ' not returned to the caller.
            If undos Is Nothing Then
                undos = New UndoPack("Reset all pipe names to default in design option")
            End If
            For Each pipe In Me.Pipes.Keys
                pipe.StringID(undos) = pipe.DefaultName
            Next
        End Sub

        ''' <summary>
        ''' Tests if this object even has any content yet or not
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                ' The shared EMPTY instance counts as empty by reference, whatever its
                ' collections hold.
                If (Me Is EMPTY) Then Return True

                ' The null-conditional ?.Keys passes Nothing for a missing dictionary instead
                ' of throwing.
                Return AllNullOrEmpty(Me.Junctions, Me.Pipes?.Keys, Me.Pumps?.Keys, Me.Tanks?.Keys, Me.Valves?.Keys, Me.Reservoirs)
            End Get
        End Property

        ''' <summary>
        ''' Writes a text summary form of these fixed pieces.
        ''' </summary>
        ''' <param name="leadTabs"></param>
        ''' <param name="bufWdth"></param>
        ''' <param name="outTxt"></param>
        ''' <param name="writeSingularHeaders"></param>
        ''' <param name="inHTML"></param>
        ''' <returns></returns>
        ''' <seealso cref=" WaterNetwork.WriteText "></seealso>
        Public Overridable Function WriteText(Optional leadTabs As Integer = 0, Optional bufWdth As Integer = 100,
                                               Optional outTxt As System.Text.StringBuilder = Nothing,
                                               Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True) As System.Text.StringBuilder

            ' Appends to the caller's builder when one is given, and returns it so calls can
            ' be chained.
            If outTxt Is Nothing Then outTxt = New System.Text.StringBuilder(1024)

            Dim tabsLead As String = Util.UtilFuncs.HTML.Tab(inHTML, leadTabs)
            Dim tabsPlus As String = tabsLead & Util.UtilFuncs.HTML.Tab(inHTML)

            ' Sections are written in this order: junctions, pipes, pumps, tanks, reservoirs,
            ' valves. Each non-empty section ends with a blank line.
            If (Me.Junctions.Count > 0) Then
                Dim tabs = tabsLead
                ' A header is written only for more than one item, or when
                ' writeSingularHeaders is set. Items under a header are indented one more tab.
                If (Me.Junctions.Count > 1) OrElse writeSingularHeaders Then
                    outTxt.Append(tabsLead).Append("Junctions:").Append(Util.UtilFuncs.HTML.Newline(inHTML))
                    tabs = tabsPlus
                End If
                Dim multi As Boolean = Me.Junctions.Count > 1
                For Each junc As WaterJunction In Me.Junctions
                    ' With several items, each line shows only the StringID because the header
                    ' names the kind. A single item shows its type and ID, since it may have
                    ' no header.
                    Dim s As String = Util.UtilFuncs.EachWordUpper(If(multi, junc.StringID, junc.GetTypeAndIDString()))
                    outTxt.Append(tabs).Append(s).Append(Util.UtilFuncs.HTML.Newline(inHTML))
                Next
                outTxt.Append(Util.UtilFuncs.HTML.Newline(inHTML))
            End If

            If (Me.Pipes.Count > 0) Then
                AppendTextItems(Me.Pipes, outTxt, tabsLead, "Pipes:", writeSingularHeaders, inHTML)
            End If

            If (Me.Pumps.Count > 0) Then
                AppendTextItems(Me.Pumps, outTxt, tabsLead, "Pumps:", writeSingularHeaders, inHTML)
            End If

            If (Me.Tanks.Count > 0) Then
                AppendTextItems(Me.Tanks, outTxt, tabsLead, "Tanks:", writeSingularHeaders, inHTML)
            End If

            If (Me.Reservoirs.Count > 0) Then
                Dim tabs = tabsLead
                If (Me.Reservoirs.Count > 1) OrElse writeSingularHeaders Then
                    outTxt.Append(tabsLead).Append("Reservoirs:").Append(Util.UtilFuncs.HTML.Newline(inHTML))
                    tabs = tabsPlus
                End If
                Dim multi As Boolean = Me.Reservoirs.Count > 1
                ' Reservoirs, like junctions, are listed without a specification.
                For Each junc As WaterReservoir In Me.Reservoirs
                    Dim s As String = Util.UtilFuncs.EachWordUpper(If(multi, junc.StringID, junc.GetTypeAndIDString()))
                    outTxt.Append(tabs).Append(s).Append(Util.UtilFuncs.HTML.Newline(inHTML))
                Next
                outTxt.Append(Util.UtilFuncs.HTML.Newline(inHTML))
            End If

            If (Me.Valves.Count > 0) Then
                AppendTextItems(Me.Valves, outTxt, tabsLead, "Valves:", writeSingularHeaders, inHTML)
            End If

            Return outTxt
        End Function

        ''' <summary>
        ''' Installs this into the provided water network (passively)
        ''' </summary>
        ''' <param name="into"></param>
        Public Sub Install(into As WaterNetworkRealization)
            ' Each group is installed through add and remove delegates on the realization.
            ' Reservoirs and junctions are added directly. The order is pipes, valves, pumps,
            ' reservoirs, junctions, tanks.
            WaterNetworkDesignOption.Install(Of WaterPipe, WaterPipeSpec)(Pipes, Sub(p, spec) into.AddPipe(p, spec), Sub(p) into.RemovePipe(p))
            WaterNetworkDesignOption.Install(Of WaterValve, WaterValveSpec)(Valves, Sub(trans, spec) into.AddValve(trans, spec), Sub(trans) into.RemoveValve(trans))
            WaterNetworkDesignOption.Install(Of WaterPump, WaterPumpSpec)(Pumps, Sub(p, spec) into.AddPump(p, spec), Sub(p) into.RemovePump(p))
            For Each res In Reservoirs
                into.AddReservoir(res)
            Next
            For Each junc In Junctions
                into.AddJunction(junc)
            Next
            WaterNetworkDesignOption.Install(Of WaterStorageTank, WaterStorageTankSpec)(Tanks, Sub(t, spec) into.AddTank(t, spec), Sub(t) into.RemoveTank(t))
        End Sub

        ''' <summary>
        ''' Installs this into the provided water network (passively)
        ''' </summary>
        ''' <param name="into"></param>
        Public Sub Install(into As WaterNetwork)
            ' Adds directly into the network's own collections instead of going through
            ' realization methods. Junctions and reservoirs come last here.
            WaterNetworkDesignOption.Install(Of WaterPipe, WaterPipeSpec)(Pipes, into.Pipes)
            WaterNetworkDesignOption.Install(Of WaterValve, WaterValveSpec)(Valves, into.Valves)
            WaterNetworkDesignOption.Install(Of WaterPump, WaterPumpSpec)(Pumps, into.Pumps)
            WaterNetworkDesignOption.Install(Of WaterStorageTank, WaterStorageTankSpec)(Tanks, into.Tanks)
            For Each junc In Junctions
                into.Junctions.Add(junc)
            Next
            For Each res In Reservoirs
                into.Reservoirs.Add(res)
            Next
        End Sub

        ''' <summary>
        ''' Writes one line per item in the form "name -&gt; spec". For example, a single pump
        ''' without singular headers gives one line with its type and ID, then " -&gt; ", then
        ''' the spec text, and no header.
        ''' </summary>
        Private Shared Sub AppendTextItems(Of SpecT As Specification, EntT As IEntity)(ents As Common.Collections.IReadOnlyDictionary(Of EntT, SpecT), outTxt As System.Text.StringBuilder, tabs As String, itemType As String, Optional writeSingularHeaders As Boolean = False, Optional inHTML As Boolean = True)

            ' An empty or Nothing dictionary writes nothing, not even the trailing blank line.
            If Common.Collections.UtilFuncs.IsNullOrEmpty(ents) Then Exit Sub

            If (ents.Count > 1) OrElse writeSingularHeaders Then
                outTxt.Append(tabs).Append(itemType).Append(Util.UtilFuncs.HTML.Newline(inHTML))
                ' tabs is passed ByVal, so the extra indent applies only inside this call.
                tabs &= Util.UtilFuncs.HTML.Tab(inHTML)
            End If
            Dim multi As Boolean = ents.Count > 1
            For Each kvp In ents
                Dim s As String = Util.UtilFuncs.EachWordUpper(If(multi, kvp.Key.StringID, kvp.Key.GetTypeAndIDString()))
                outTxt.Append(tabs).Append(s).Append(" -> ").Append(kvp.Value.ToString).Append(Util.UtilFuncs.HTML.Newline(inHTML))
            Next
            outTxt.Append(Util.UtilFuncs.HTML.Newline(inHTML))
        End Sub

        ''' <summary>
        ''' Computes the purchase cost of fixed items
        ''' </summary>
        ''' <returns></returns>
        Public Function ComputePurchaseCost() As Decimal
            Dim outCost As Decimal = Decimal.Zero
            outCost += ComputeCapitalCost(Me.Valves)
            outCost += ComputeCapitalCost(Me.Tanks)
            outCost += ComputeCapitalCost(Me.Pumps)
            ' Pipes use the pipe-specific cost function. A Nothing dictionary adds zero, as
            ' with the other groups.
            If (Me.Pipes IsNot Nothing) Then outCost += UtilFuncs.ComputeTotalCapitalPipeCost(Me.Pipes)
            Return outCost
        End Function

        ''' <summary>
        ''' Returns zero for a Nothing dictionary so that ComputePurchaseCost can sum groups
        ''' that were never created.
        ''' </summary>
        Private Shared Function ComputeCapitalCost(Of EntityT As {Entity, ISpecified(Of SpecT)}, SpecT As Specification)(specDict As Common.Collections.Dictionary(Of EntityT, SpecT)) As Decimal
            If (specDict Is Nothing) Then Return 0.0D
            Return UtilFuncs.ComputeTotalCapitalCost(Of EntityT, SpecT)(specDict)
        End Function

        ''' <summary>
        ''' Computes the volume of fixed devices in this object
        ''' </summary>
        ''' <returns></returns>
        Public Function ComputeVolume() As Double
            Dim outVol As Double = 0.0

            outVol += ComputeVolume(Me.Valves)
            outVol += ComputeVolume(Me.Tanks)
            outVol += ComputeVolume(Me.Pumps)
            If (Me.Pipes IsNot Nothing) Then
                For Each p In Me.Pipes
                    ' A pipe spec's volume is per unit length, so it is scaled by the pipe's
                    ' length. For example, a Volume of 0.5 on a pipe of Length 100 adds 50.
                    ' Valves, tanks and pumps add their spec volume once each.
                    outVol += (p.Value.Volume * p.Key.Length)
                Next
            End If

            Return outVol
        End Function

        ''' <summary>
        ''' Computes the weight of fixed devices in this object
        ''' </summary>
        ''' <returns></returns>
        Public Function ComputeWeight() As Double
            Dim outWeight As Double = 0.0

            outWeight += ComputeWeight(Me.Valves)
            outWeight += ComputeWeight(Me.Tanks)
            outWeight += ComputeWeight(Me.Pumps)
            If (Me.Pipes IsNot Nothing) Then
                For Each p In Me.Pipes
                    ' Pipe weight is scaled by length in the same way. For example, a Weight
                    ' of 2 on a pipe of Length 30 adds 60.
                    outWeight += (p.Value.Weight * p.Key.Length)
                Next
            End If

            Return outWeight
        End Function

        Private Shared Function ComputeVolume(Of EntityT, SpecT As Specification)(specDict As Common.Collections.Dictionary(Of EntityT, SpecT)) As Double
            If (specDict Is Nothing) Then Return 0.0
            ' Sums the spec value once per entry. This covers devices only; pipes are scaled
            ' by length separately. A Nothing dictionary gives zero.
            Return specDict.Sum(Function(v As KeyValuePair(Of EntityT, SpecT)) v.Value.Volume)
        End Function

        Private Shared Function ComputeWeight(Of EntityT, SpecT As Specification)(specDict As Common.Collections.Dictionary(Of EntityT, SpecT)) As Double
            If (specDict Is Nothing) Then Return 0.0
            Return specDict.Sum(Function(v As KeyValuePair(Of EntityT, SpecT)) v.Value.Weight)
        End Function
    End Class

End Class
