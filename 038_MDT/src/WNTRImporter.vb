' Imports a water network into the current site and replaces any water network model already
' there. Subclasses parse the file in Deserialize. Import stops if the parse log has errors;
' otherwise it detaches every water pump from its bus, removes existing water network models and
' adds the parsed one, recording all of it in one sequential undo pack. Subclasses also get name
' lookups for the parsed network and a user-confirmed step that matches each pump, pipe, valve and
' tank to an existing specification or creates a new one. The chosen specification becomes the
' entity's baseline.
Imports Common.Collections
Imports Common.Databinding
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

Public MustInherit Class WNTRImporter
   Inherits BasicImporterImpl

   ''' <summary>
   ''' Question shown in the yes/no prompt raised by AskToCreateMissingSpecs.
   ''' </summary>
   Public Const INSTALL_MISSING_SPECS_MSG As String = "Do you want to create and install new specifications into the database?"

   ''' <summary>
   ''' Returns the parsed network paired with a log of problems. Import treats any error in that log
   ''' as a reason to leave the site unchanged. It receives the import's undo pack, so any changes
   ''' it records are undone together with the model swap.
   ''' </summary>
   Protected MustOverride Function Deserialize(fromFile As String, undos As IUndoPack) As Pair(Of WaterNetwork, Log)

   Protected Sub New()
      ' The cast gives Nothing the type FileFormatGroup, so the call binds to the base constructor
      ' that takes that type.
      MyBase.New(CType(Nothing, FileFormatGroup))
   End Sub

   Public Overrides Function Import(fromFile As String) As Log
      ' One sequential pack holds the pump removals, the model removals and the model addition, so
      ' a single undo covers the whole import.
      Dim pk As IUndoPack = New UndoPack("Install imported water network from """ & fromFile & """.", ICompoundUndoable.BehaviorType.Sequential)
      Dim dsld As Pair(Of WaterNetwork, Log) = Deserialize(fromFile, pk)
      Dim log As Log = dsld.Second
      ' The site is not touched before this check, so a failed parse leaves the existing network
      ' and pumps in place.
      If log.HasErrors Then Return log
      Dim bd As Site = Driver.INSTANCE.Site
      ' Pumps are gathered first and removed afterwards, because removing them from b.LoadSections
      ' while it is being enumerated would break the loop. The 12 is only an initial capacity.
      Dim ps As New Common.Collections.List(Of WaterPump)(12)
      For Each mg As Microgrid In bd.Microgrids
         For Each b As Bus In mg.Busses
            For Each ldSct As ILoadSection In b.LoadSections
               Dim ps2 As WaterPump = TryCast(ldSct, WaterPump)
               If ps2 IsNot Nothing Then ps.Add(ps2)
            Next ldSct
         Next b
      Next mg
      For Each p As WaterPump In ps
         ' Each pump is removed through its own Bus reference, and the removal is recorded in the
         ' import pack.
         p.Bus.LoadSections.Remove(p, pk)
      Next p
      ' Water network models are also collected before removal, since bd.Models is the collection
      ' being enumerated.
      Dim pr As New Common.Collections.List(Of DRANONO.Model)(2)
      For Each m As DRANONO.Model In bd.Models
         If TypeOf m Is WaterNetwork Then
            pr.Add(m)
         End If
      Next m
      For Each m As DRANONO.Model In pr
         ' Each model removal is recorded in its own nested pack, which is added to the import
         ' pack before the removal happens.
         Dim undos As IUndoPack = New UndoPack("")
         pk.Add(undos)
         bd.Models.Remove(m, undos)
      Next m
      ' The parsed network is added only after every old water network model is gone, so at most
      ' one imported water network remains from this call.
      bd.Models.Add(dsld.First, pk)
      ' On success the returned log may still carry non-error entries produced by Deserialize.
      Return log
   End Function

   Protected Function AskToCreateMissingSpecs(specLog As Log, pipeInfo As Common.Collections.IDictionary(Of WaterPipe, PipeSpecInfo), pumpInfo As Common.Collections.IDictionary(Of WaterPump, PumpSpecInfo), valveInfo As Common.Collections.IDictionary(Of WaterValve, ValveSpecInfo), tankInfo As Common.Collections.IDictionary(Of WaterStorageTank, TankSpecInfo), undos As IUndoPack, errLog As Log) As Boolean
      ' The user sees specLog with the question. errLog is handed to RaiseNeedUserInput, and any
      ' answer other than Yes returns False with no specifications created.
      Dim s As Common.GUI.Util.GraphicalMessageManager.OperationResult = RaiseNeedUserInput(specLog, GraphicalMessageManager.Style.YES_NO, INSTALL_MISSING_SPECS_MSG, errLog)
      If s <> GraphicalMessageManager.OperationResult.Yes Then Return False
      ' Pipes, pumps, valves and tanks are handled in turn. Each entry is matched against the
      ' driver's current list, which includes specs added earlier in the same pass. For example,
      ' two pipes with identical PipeSpecInfo share one new spec rather than getting two.
      MakeAllNewPipeSpecs(pipeInfo, undos)
      MakeAllNewPumpSpecs(pumpInfo, undos)
      MakeAllNewValveSpecs(valveInfo, undos)
      MakeAllNewTankSpecs(tankInfo, undos)
      Return True
   End Function

   '''<summary>Searches for a WaterPumpSpec that matches the information contained in the PumpSpecInfo object.</summary>
   Protected Shared Function MatchPumpSpec(info As PumpSpecInfo) As WaterPumpSpec
      ' Forwards the info's type, power setting and head/flow curve to the property-based
      ' overload.
      Return MatchPumpSpec(info.Type, info.PowerSetting, info.HeadVsFlowValues)
   End Function

   '''<summary>Searches for a WaterPumpSpec that has all the given properties. If none is found, returns Nothing.</summary>
   Protected Shared Function MatchPumpSpec(type As WaterPumpSpec.Types, powSet As Double, headVsFlowVals As IEnumerable(Of Pair(Of Double, Double))) As WaterPumpSpec
      For Each ps As WaterPumpSpec In Driver.INSTANCE.WaterPumpSpecifications
         ' Only specs of the same pump type are considered. Power pumps are compared on power
         ' setting alone; every other type is compared on the head/flow curve. SequenceEqual
         ' requires the same points in the same order. All comparisons are exact, so a power of
         ' 5.0 does not match 5.0000001. The first match in collection order is returned.
         If ps.PumpType = type Then
            If type = WaterPumpSpec.Types.Power Then
               If ps.PowerSetting <> powSet Then Continue For
            Else
               If Not headVsFlowVals.SequenceEqual(ps.FlowrateVsHeadValues) Then Continue For
            End If
            Return ps
         End If
      Next ps
      Return Nothing
   End Function

   '''<summary>Searches for a WaterPipeSpec that matches the information contained in the PipeSpecInfo object.</summary>
   Protected Shared Function MatchPipeSpec(info As PipeSpecInfo) As WaterPipeSpec
      ' The info's fields are passed in the overload's order: diameter, roughness, then minor
      ' loss.
      Return MatchPipeSpec(info.Diameter, info.RoughnessCoeff, info.MinorLossCoeff)
   End Function

   '''<summary>Searches for a WaterPipeSpec that has all the given properties. If none is found, returns Nothing.</summary>
   Protected Shared Function MatchPipeSpec(diameter As Double, roughCoeff As Double, mlCoeff As Double) As WaterPipeSpec
      For Each ps As WaterPipeSpec In Driver.INSTANCE.WaterPipeSpecifications
         ' A spec matches only if diameter, roughness and minor loss coefficient are all exactly
         ' equal. The first such spec in the driver's list wins.
         If ps.Diameter <> diameter OrElse ps.RoughnessCoefficient <> roughCoeff OrElse ps.MinorLossCoefficient <> mlCoeff Then Continue For
         Return ps
      Next ps
      Return Nothing
   End Function

   '''<summary>Searches for a WaterValveSpec that matches the information contained in the ValveSpecInfo object.</summary>
   Protected Shared Function MatchValveSpec(info As ValveSpecInfo) As WaterValveSpec
      Return MatchValveSpec(info.Diameter, info.Type, info.MinorLossCoeff, info.InitialSetting, info.HeadlossCurve)
   End Function

   '''<summary>Searches for a WaterValveSpec that has all the given properties. If none is found, returns Nothing.</summary>
   Protected Shared Function MatchValveSpec(diameter As Double, type As WaterValveSpec.Types, mlCoeff As Double, _
                                            iSetting As Double, hlCurve As IEnumerable(Of Pair(Of Double, Double))) As WaterValveSpec
      For Each ps As WaterValveSpec In Driver.INSTANCE.WaterValveSpecifications
         ' Diameter, valve type and minor loss coefficient must match first. The single "initial
         ' setting" value is then compared against the property that this valve type uses.
         If ps.Diameter <> diameter OrElse ps.ValveType <> type OrElse ps.MinorLossCoefficient <> mlCoeff Then Continue For
         Select Case type
            Case WaterValveSpec.Types.FCV
               If ps.Flow <> iSetting Then Continue For
            ' Pressure-based valve types all compare the setting against Pressure. GPV instead
            ' ignores iSetting and compares the whole head-loss curve point by point, in order.
            Case WaterValveSpec.Types.PBV, WaterValveSpec.Types.PRV, WaterValveSpec.Types.PSV
               If ps.Pressure <> iSetting Then Continue For
            Case WaterValveSpec.Types.TCV
               If ps.TCVLossCoefficient <> iSetting Then Continue For
            Case WaterValveSpec.Types.GPV
               If Not ps.HeadLossValues.SequenceEqual(hlCurve) Then Continue For
         End Select
         Return ps
      Next ps
      Return Nothing
   End Function

   '''<summary>Searches for a WaterStorageTankSpec that matches the information contained in the TankSpecInfo object.</summary>
   Protected Shared Function MatchTankSpec(info As TankSpecInfo) As WaterStorageTankSpec
      Return MatchTankSpec(info.Shape, info.Diameter, info.VolumeVsLevelValues, info.Overflow, info.MinWaterLevel, info.MaxWaterLevel, info.MinVolume)
   End Function

   '''<summary>Searches for a WaterStorageTankSpec that has all the given properties. If none is found, returns Nothing.</summary>
   Protected Shared Function MatchTankSpec(shape As WaterStorageTankSpec.Shapes, diameter As Double, volVsLevelVals As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double)), _
                                            overflow As Boolean, minWaterLevel As Double, maxWaterLevel As Double, minVolume As Double) As WaterStorageTankSpec
      For Each ts As WaterStorageTankSpec In Driver.INSTANCE.WaterTankSpecifications
         If ts.Shape <> shape Then Continue For
         ' Cylindrical tanks are compared by diameter and ignore the volume/level table. Other
         ' shapes compare the table through ItemListEquality and ignore diameter.
         If shape = WaterStorageTankSpec.Shapes.Cylindrical Then
            If ts.Diameter <> diameter Then Continue For
         Else
            If Not Common.Collections.UtilFuncs.ItemListEquality(volVsLevelVals, ts.LevelVsVolumeValues, Nothing) Then Continue For
         End If
         ' Overflow flag, minimum and maximum water level and minimum volume must then all be
         ' exactly equal.
         If ts.Overflow <> overflow OrElse ts.MinimumWaterLevel <> minWaterLevel OrElse ts.MaximumWaterLevel <> maxWaterLevel OrElse ts.MinimumVolume <> minVolume Then Continue For
         Return ts
      Next ts
      Return Nothing
   End Function

   ''' <summary>
   ''' Resolves a name to any entity in inNet, with nodes searched before links. entType restricts
   ''' the search to one kind, case-insensitively; an unrecognised entType finds nothing.
   ''' </summary>
   Protected Function FindWaterEntity(nodeName As String, inNet As WaterNetwork, Optional entType As String = "") As IWaterEntity
      ' Only the input is trimmed; stored IDs are compared exactly and case-sensitively, so " P1 "
      ' finds "P1" but "p1" does not.
      nodeName = nodeName.Trim()
      If String.IsNullOrEmpty(nodeName) Then Return Nothing '   Quick check.
      ' "SYSTEM" in any letter case is checked before any lookup, so it always yields the
      ' network's system entity, even if an element carries that ID.
      If nodeName.Equals("SYSTEM", StringComparison.OrdinalIgnoreCase) Then Return inNet.SystemEntity
      ' With entType "pump", "pipe" or "valve", FindWaterNode searches no node kind and returns
      ' Nothing, so control falls through to the link loops below.
      Dim nd As IWaterNode = FindWaterNode(nodeName, inNet, entType)
      If nd IsNot Nothing Then Return nd
      Dim chkAll As Boolean = String.IsNullOrEmpty(entType)
      If chkAll OrElse entType.ToLower() = "pump" Then
         For Each p As WaterPump In inNet.Pumps
            If p.StringID = nodeName Then Return p
         Next p
      End If
      If chkAll OrElse entType.ToLower() = "pipe" Then
         For Each p As WaterPipe In inNet.Pipes
            If p.StringID = nodeName Then Return p
         Next p
      End If
      If chkAll OrElse entType.ToLower() = "valve" Then
         For Each v As WaterValve In inNet.Valves
            If v.StringID = nodeName Then Return v
         Next v
      End If
      Return Nothing
   End Function

   '''<summary>Searches the given water network for the junction with the given string ID.</summary>
   Protected Function FindJunction(nodeName As String, inNet As WaterNetwork) As WaterJunction
      ' Unlike FindWaterEntity, the name is not trimmed, and only junctions are searched.
      For Each n As WaterJunction In inNet.Junctions
         If n.StringID = nodeName Then Return n
      Next n
      Return Nothing
   End Function

   Protected Function FindElevation(wn As IWaterNode) As Double
      ' Returns NaN for nodes that do not implement IElevated, so callers must test with
      ' Double.IsNaN rather than comparing to zero.
      Dim el As IElevated = TryCast(wn, IElevated)
      If el IsNot Nothing Then Return el.Elevation
      Return Double.NaN
   End Function

   Protected Function FindWaterNode(nodeName As String, inNet As WaterNetwork, Optional entType As String = "") As IWaterNode
      ' Tanks, reservoirs and junctions are searched in that order, so an ID shared across kinds
      ' resolves to the tank first.
      Dim chkAll As Boolean = String.IsNullOrEmpty(entType)
      If chkAll OrElse entType.ToLower() = "tank" Then
         For Each p As WaterStorageTank In inNet.Tanks
            If p.StringID = nodeName Then Return p
         Next p
      End If
      If chkAll OrElse entType.ToLower() = "reservoir" Then
         For Each p As WaterReservoir In inNet.Reservoirs
            If p.StringID = nodeName Then Return p
         Next p
      End If
      If chkAll OrElse entType.ToLower() = "junction" Then
         For Each p As WaterJunction In inNet.Junctions
            If p.StringID = nodeName Then Return p
         Next p
      End If
      Return Nothing
   End Function

   Private Shared Sub MakeAllNewPumpSpecs(pumpInfo As Common.Collections.IDictionary(Of WaterPump, PumpSpecInfo), undos As IUndoPack)
      For Each kvp As KeyValuePair(Of WaterPump, PumpSpecInfo) In pumpInfo
         Dim info As PumpSpecInfo = kvp.Value
         ' A spec is created only when no existing one matches. It is named against the existing
         ' pump specifications, and its addition to the driver is recorded in undos.
         Dim ps As WaterPumpSpec = MatchPumpSpec(info)
         If ps Is Nothing Then
            Dim s As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterPumpSpec)("Pump Specification", 1, Driver.INSTANCE.WaterPumpSpecifications, False, False)
            ps = New WaterPumpSpec(s) With {.PumpType = info.Type, .PowerSetting = info.PowerSetting}
            ' The head/flow curve is copied only when present, so a Power pump with no curve gets
            ' an empty curve list.
            If Not Common.Collections.UtilFuncs.IsNullOrEmpty(info.HeadVsFlowValues) Then Common.Collections.UtilFuncs.CopyTo(info.HeadVsFlowValues, ps.FlowrateVsHeadValues)
            Driver.INSTANCE.WaterPumpSpecifications.Add(ps, undos)
         End If
         ' Whether matched or new, the spec becomes the pump's baseline and is also added to its
         ' specification list.
         kvp.Key.BaselineSpecification = ps
         kvp.Key.Specifications.Add(ps)
      Next kvp
   End Sub

   Private Shared Sub MakeAllNewPipeSpecs(pipeInfo As Common.Collections.IDictionary(Of WaterPipe, PipeSpecInfo), undos As IUndoPack)
      For Each kvp As KeyValuePair(Of WaterPipe, PipeSpecInfo) In pipeInfo
         Dim info As PipeSpecInfo = kvp.Value
         Dim ps As WaterPipeSpec = MatchPipeSpec(info)
         If ps Is Nothing Then
            Dim s As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterPipeSpec)("Pipe Specification", 1, Driver.INSTANCE.WaterPipeSpecifications, False, False)
            ' New pipe specs take all three hydraulic values from the info, so a later
            ' MatchPipeSpec with the same info finds this spec.
            ps = New WaterPipeSpec(s) With {.Diameter = info.Diameter, .MinorLossCoefficient = info.MinorLossCoeff, .RoughnessCoefficient = info.RoughnessCoeff}
            Driver.INSTANCE.WaterPipeSpecifications.Add(ps, undos)
         End If
         kvp.Key.BaselineSpecification = ps
         kvp.Key.Specifications.Add(ps)
      Next kvp
   End Sub

   Private Shared Sub MakeAllNewValveSpecs(valveInfo As Common.Collections.IDictionary(Of WaterValve, ValveSpecInfo), undos As IUndoPack)
      For Each kvp As KeyValuePair(Of WaterValve, ValveSpecInfo) In valveInfo
         Dim info As ValveSpecInfo = kvp.Value
         Dim vs As WaterValveSpec = MatchValveSpec(info)
         If vs Is Nothing Then
            Dim n As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterValveSpec)("Valve Specification", 1, Driver.INSTANCE.WaterValveSpecifications, False, False)
            vs = New WaterValveSpec(n) With {.Diameter = info.Diameter, .MinorLossCoefficient = info.MinorLossCoeff, .ValveType = info.Type}
            ' The single initial setting is stored in the property that matches the valve type.
            ' For GPV the head-loss curve is copied instead.
            Select Case info.Type
               Case WaterValveSpec.Types.PBV, WaterValveSpec.Types.PRV, WaterValveSpec.Types.PSV
                  vs.Pressure = info.InitialSetting
               Case WaterValveSpec.Types.FCV
                  vs.Flow = info.InitialSetting
               Case WaterValveSpec.Types.TCV
                  vs.TCVLossCoefficient = info.InitialSetting
               Case WaterValveSpec.Types.GPV
                  Common.Collections.UtilFuncs.CopyTo(info.HeadlossCurve, vs.HeadLossValues)
            End Select
            Driver.INSTANCE.WaterValveSpecifications.Add(vs, undos)
         End If
         kvp.Key.BaselineSpecification = vs
         kvp.Key.Specifications.Add(vs)
      Next kvp
   End Sub

   Private Shared Sub MakeAllNewTankSpecs(valveInfo As Common.Collections.IDictionary(Of WaterStorageTank, TankSpecInfo), undos As IUndoPack)
      For Each kvp As KeyValuePair(Of WaterStorageTank, TankSpecInfo) In valveInfo
         Dim info As TankSpecInfo = kvp.Value
         Dim tsp As WaterStorageTankSpec = MatchTankSpec(info)
         If tsp Is Nothing Then
            Dim n As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterStorageTankSpec)("Tank Specification", 1, Driver.INSTANCE.WaterTankSpecifications, False, False)
            ' Diameter is always set, although matching uses it only for cylindrical tanks.
            tsp = New WaterStorageTankSpec(n) With {.Diameter = info.Diameter, .Shape = info.Shape, .Overflow = info.Overflow, _
                                                    .MinimumWaterLevel = info.MinWaterLevel, .MaximumWaterLevel = info.MaxWaterLevel, _
                                                    .MinimumVolume = info.MinVolume}
            ' The volume/level points are copied only for non-cylindrical tanks, mirroring what
            ' MatchTankSpec compares.
            If info.Shape = WaterStorageTankSpec.Shapes.NonCylindrical Then
               For Each p As Pair(Of Double, Double) In info.VolumeVsLevelValues
                  tsp.LevelVsVolumeValues.Add(p)
               Next p
            End If
            Driver.INSTANCE.WaterTankSpecifications.Add(tsp, undos)
         End If
         kvp.Key.BaselineSpecification = tsp
         kvp.Key.Specifications.Add(tsp)
      Next kvp
   End Sub

   ''' <summary>
   ''' Read-only bundle of pump values read from the file. It is used both to find a matching spec
   ''' and to build a new one.
   ''' </summary>
   Protected Class PumpSpecInfo
      'Data needed to form a pump specification:
      Private _Type As WaterPumpSpec.Types
      Private _PowerSetting As Double
      Private _HeadVsFlowValues As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double))

      Public ReadOnly Property Type As WaterPumpSpec.Types
         Get
            Return _Type
         End Get
      End Property

      Public ReadOnly Property PowerSetting As Double
         Get
            Return _PowerSetting
         End Get
      End Property

      Public ReadOnly Property HeadVsFlowValues As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double))
         Get
            Return _HeadVsFlowValues
         End Get
      End Property

      ''' <summary>
      ''' Note the argument order: power comes before type, which differs from the property order
      ''' used by MatchPumpSpec.
      ''' </summary>
      Public Sub New(power As Double, type As WaterPumpSpec.Types, hvfVals As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double)))
         _Type = type
         _PowerSetting = power
         _HeadVsFlowValues = hvfVals
      End Sub

   End Class

   ''' <summary>
   ''' Read-only bundle of pipe values used to match or create a WaterPipeSpec.
   ''' </summary>
   Protected Class PipeSpecInfo
      'Data needed to form a pipe specification:
      Private _Diameter As Double
      Private _MinorLossCoeff As Double
      Private _RoughnessCoeff As Double

      Public ReadOnly Property Diameter As Double
         Get
            Return _Diameter
         End Get
      End Property

      Public ReadOnly Property MinorLossCoeff As Double
         Get
            Return _MinorLossCoeff
         End Get
      End Property

      Public ReadOnly Property RoughnessCoeff As Double
         Get
            Return _RoughnessCoeff
         End Get
      End Property

      ''' <summary>
      ''' The order is diameter, minor loss, roughness. This differs from MatchPipeSpec's order
      ''' (diameter, roughness, minor loss), so swapping arguments silently breaks matching.
      ''' </summary>
      Public Sub New(diam As Double, mlc As Double, rc As Double)
         _Diameter = diam
         _MinorLossCoeff = mlc
         _RoughnessCoeff = rc
      End Sub

   End Class

   ''' <summary>
   ''' Read-only bundle of valve values. InitialSetting means flow, pressure or loss coefficient
   ''' depending on Type, and HeadlossCurve is consulted only for GPV valves.
   ''' </summary>
   Protected Class ValveSpecInfo
      Private _Diameter As Double
      Private _MinorLossCoeff As Double
      Private _Type As WaterValveSpec.Types
      Private _InitialSetting As Double
      ''' <summary>
      ''' Stores the given sequence reference. If it is lazily evaluated, it is re-enumerated on
      ''' each match or copy.
      ''' </summary>
      Private _HeadlossCurve As IEnumerable(Of Pair(Of Double, Double))

      Public ReadOnly Property Diameter As Double
         Get
            Return _Diameter
         End Get
      End Property

      Public ReadOnly Property MinorLossCoeff As Double
         Get
            Return _MinorLossCoeff
         End Get
      End Property

      Public ReadOnly Property Type As WaterValveSpec.Types
         Get
            Return _Type
         End Get
      End Property

      Public ReadOnly Property InitialSetting As Double
         Get
            Return _InitialSetting
         End Get
      End Property

      Public ReadOnly Property HeadlossCurve As IEnumerable(Of Pair(Of Double, Double))
         Get
            Return _HeadlossCurve
         End Get
      End Property

      Public Sub New(diam As Double, mlc As Double, vType As WaterValveSpec.Types, iSetting As Double, hlCurve As IEnumerable(Of Pair(Of Double, Double)))
         _Diameter = diam
         _MinorLossCoeff = mlc
         _Type = vType
         _InitialSetting = iSetting
         _HeadlossCurve = hlCurve
      End Sub

   End Class

   ''' <summary>
   ''' Read-only bundle of tank values. Diameter matters only for cylindrical shapes, and
   ''' VolumeVsLevelValues only for the others.
   ''' </summary>
   Protected Class TankSpecInfo
      Private _Diameter As Double
      Private _Shape As WaterStorageTankSpec.Shapes
      Private _Overflow As Boolean
      Private _MinWaterLevel As Double
      Private _MaxWaterLevel As Double
      Private _MinVolume As Double
      Private _VolumeVsLevelValues As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double))

      Public ReadOnly Property Diameter As Double
         Get
            Return _Diameter
         End Get
      End Property

      Public ReadOnly Property Shape As WaterStorageTankSpec.Shapes
         Get
            Return _Shape
         End Get
      End Property

      Public ReadOnly Property Overflow As Boolean
         Get
            Return _Overflow
         End Get
      End Property

      Public ReadOnly Property MinWaterLevel As Double
         Get
            Return _MinWaterLevel
         End Get
      End Property

      Public ReadOnly Property MaxWaterLevel As Double
         Get
            Return _MaxWaterLevel
         End Get
      End Property

      Public ReadOnly Property MinVolume As Double
         Get
            Return _MinVolume
         End Get
      End Property

      Public ReadOnly Property VolumeVsLevelValues As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double))
         Get
            Return _VolumeVsLevelValues
         End Get
      End Property

      ''' <summary>
      ''' Values are stored as given, with no check that the minimum level is below the maximum.
      ''' </summary>
      Public Sub New(diam As Double, shpe As WaterStorageTankSpec.Shapes, oFlow As Boolean, minWL As Double, maxWL As Double, minVol As Double, vvlVals As Common.Collections.IReadOnlyCollection(Of Pair(Of Double, Double)))
         _Diameter = diam
         _Shape = shpe
         _Overflow = oFlow
         _MinWaterLevel = minWL
         _MaxWaterLevel = maxWL
         _MinVolume = minVol
         _VolumeVsLevelValues = vvlVals
      End Sub

   End Class
End Class
