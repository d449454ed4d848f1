Imports Common.Collections

Imports Common.Databinding

Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Time
Imports Common.Util

Partial Public Class SystemOfSystems
  Inherits StructureNode

#Region " Fields "

#End Region

  ''' <summary>
  ''' Event suspension on each collection wraps both detach and clear, so listeners get no
  ''' notifications per removed item and see only the resumed, empty state.
  ''' </summary>
  Public Overrides Sub ClearAllData()
    MyBase.ClearAllData()

    ' The suboption dependency collections are detached, cleared and resumed before any other
    ' collection is touched, so they are already empty while models, options and areas are still
    ' present.
    myNecSuboptDeps.SuspendEvents()
    myObvSuboptDeps.SuspendEvents()
    DetachEntities(myNecSuboptDeps)
    DetachEntities(myObvSuboptDeps)
    myNecSuboptDeps.Clear()
    myObvSuboptDeps.Clear()
    myNecSuboptDeps.ResumeEvents()
    myObvSuboptDeps.ResumeEvents()

    myModels.SuspendEvents()
    myCons.SuspendEvents()
    myEffCons.SuspendEvents()
    myNonEffCons.SuspendEvents()
    myPreDefCons.SuspendEvents()
    myUserDefCons.SuspendEvents()
    myTecOpts.SuspendEvents()
    myTecAreas.SuspendEvents()
    myCompOpts.SuspendEvents()

    ' Entities are detached before the collections are cleared, while they are still reachable
    ' through these collections.
    DetachEntities(myModels, myCons, myEffCons, myNonEffCons, myPreDefCons, myUserDefCons, myTecOpts, myTecAreas, myCompOpts)

    myModels.Clear()
    myCons.Clear()
    myEffCons.Clear()
    myNonEffCons.Clear()
    myPreDefCons.Clear()
    myUserDefCons.Clear()
    myTecOpts.Clear()
    _selMods.Clear()
    _selOpts.Clear()
    myTecAreas.Clear()
    myCompOpts.Clear()
    _modelMults.Clear()
    ' Both constraint IDs return to Guid.Empty, so no cost or probability constraint is
    ' referenced after a reset.
    _costConID = Guid.Empty
    _probConID = Guid.Empty
    ' After a reset every flag in _bools reads True.
    _bools.SetAll(True)

    myModels.ResumeEvents()
    myCons.ResumeEvents()
    myEffCons.ResumeEvents()
    myNonEffCons.ResumeEvents()
    myPreDefCons.ResumeEvents()
    myUserDefCons.ResumeEvents()
    myTecOpts.ResumeEvents()
    myTecAreas.ResumeEvents()
    myCompOpts.ResumeEvents()

    ' This runs after every collection has resumed events, so it sees the fully emptied model.
    ResetSharedSharedUpgrades()
  End Sub

#Region " Equality Checking "

  Public Overrides Function Equals(ByVal obj As Object) As Boolean
    If obj Is Me Then Return True

    ' Any non-SystemOfSystems object, including Nothing, is unequal. Otherwise the result comes
    ' from the = operator.
    Dim other As SystemOfSystems = TryCast(obj, SystemOfSystems)
    Return other IsNot Nothing AndAlso Me = other
  End Function

  ''' <summary>
  ''' idMap translates this model's GUIDs into the other's, so items match when their mapped IDs
  ''' and contents agree.
  ''' </summary>
  Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
    If other Is Me Then Return True

    ' if we're not talking about another System then we're not equal
    Dim sos As SystemOfSystems = TryCast(other, SystemOfSystems)
    ' Counts and scalar settings are compared before any per-item work, so models of different
    ' size are rejected cheaply.
    If sos Is Nothing Then Return False

    ' make sure all the child collections have the same number of items (quick test to rule out if the SoS
    ' has a different configuration)
    If myObvSuboptDeps.Count <> sos.myObvSuboptDeps.Count OrElse _
      myNecSuboptDeps.Count <> sos.myNecSuboptDeps.Count OrElse _
      UseSuboptionDependencies <> sos.UseSuboptionDependencies OrElse _
      StartDate <> sos.StartDate OrElse _
      NumTimeIntervals <> sos.NumTimeIntervals OrElse _
      TimeUnits <> sos.TimeUnits OrElse _
      myTecOpts.Count <> sos.myTecOpts.Count OrElse _
      myTecAreas.Count <> sos.myTecAreas.Count OrElse _
      myCompOpts.Count <> sos.myCompOpts.Count OrElse _
      _modelMults.Count <> sos._modelMults.Count OrElse _
      myModels.Count <> sos.myModels.Count OrElse _
      myCons.Count <> sos.myCons.Count OrElse _
      myEffCons.Count <> sos.myEffCons.Count OrElse _
      myNonEffCons.Count <> sos.myNonEffCons.Count OrElse _
      myPreDefCons.Count <> sos.myPreDefCons.Count OrElse _
      myUserDefCons.Count <> sos.myUserDefCons.Count OrElse _
      UseTechnologyOptions <> sos.UseTechnologyOptions OrElse _
      UseTechnologyAreas <> sos.UseTechnologyAreas Then Return False

    ' check models, must be first bc of cons
    If Not Common.Entities.UtilFuncs.ItemListEquality(myModels, sos.myModels, idMap, True) Then Return False

    ' then check base sys and subsystems which constraints refer too
    If Not MyBase.Equals(sos, idMap) Then Return False

    ' now that we know we have matching collections, check that they have the same items and that those
    ' items are equal; do this for each collection
    ' consider cost and probability constraints equal no matter what ID is used for them bc only 1 can exist in the sos
    Return _
       Common.Entities.UtilFuncs.ItemListEquality(myCons, sos.myCons, idMap, True) AndAlso _
       IDListEquality(myEffCons, sos.myEffCons, idMap) AndAlso IDListEquality(myNonEffCons, sos.myNonEffCons, idMap) AndAlso _
       IDListEquality(myPreDefCons, sos.myPreDefCons, idMap) AndAlso _
       IDListEquality(myUserDefCons, sos.myUserDefCons, idMap) AndAlso _
       Common.Entities.UtilFuncs.ItemListEquality(myTecOpts, sos.myTecOpts, idMap, True) AndAlso ItemDictionaryEquality(_modelMults, sos._modelMults, idMap, Nothing) AndAlso _
       Common.Entities.UtilFuncs.ItemListEquality(myTecAreas, sos.myTecAreas, idMap, True) AndAlso Common.Entities.UtilFuncs.ItemListEquality(myCompOpts, sos.myCompOpts, idMap, True) AndAlso _
       Common.Entities.UtilFuncs.ItemListEquality(myNecSuboptDeps, sos.myNecSuboptDeps, idMap, True) AndAlso Common.Entities.UtilFuncs.ItemListEquality(myObvSuboptDeps, sos.myObvSuboptDeps, idMap, True) _
       AndAlso idMap(_costConID) = sos._costConID AndAlso idMap(_probConID) = sos._probConID
  End Function

#End Region

  ''' <summary>
  ''' Compares by content alone, ignoring GUIDs, so two separately built models with the same data
  ''' are equal.
  ''' </summary>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True

    ' if we're not talking about another System then we're not equal
    Dim sos As SystemOfSystems = TryCast(other, SystemOfSystems)
    If sos Is Nothing Then Return False

    ' make sure all the child collections have the same number of items (quick test to rule out if the SoS
    ' has a different configuration)
    If myObvSuboptDeps.Count <> sos.myObvSuboptDeps.Count OrElse
        myNecSuboptDeps.Count <> sos.myNecSuboptDeps.Count OrElse
        UseSuboptionDependencies <> sos.UseSuboptionDependencies OrElse
        StartDate <> sos.StartDate OrElse
        NumTimeIntervals <> sos.NumTimeIntervals OrElse
        TimeUnits <> sos.TimeUnits OrElse
        myTecOpts.Count <> sos.myTecOpts.Count OrElse
        myTecAreas.Count <> sos.myTecAreas.Count OrElse
        myCompOpts.Count <> sos.myCompOpts.Count OrElse
        _modelMults.Count <> sos._modelMults.Count OrElse
        myModels.Count <> sos.myModels.Count OrElse
        myCons.Count <> sos.myCons.Count OrElse
        myEffCons.Count <> sos.myEffCons.Count OrElse
        myNonEffCons.Count <> sos.myNonEffCons.Count OrElse
        myPreDefCons.Count <> sos.myPreDefCons.Count OrElse
        myUserDefCons.Count <> sos.myUserDefCons.Count OrElse
        UseTechnologyOptions <> sos.UseTechnologyOptions OrElse
        UseTechnologyAreas <> sos.UseTechnologyAreas Then Return False

    ' check models, must be first bc of cons
    If Not Common.Collections.UtilFuncs.ItemListEquality(myModels, sos.myModels, IUniquelyIdentified.NonGUIDComparer(Of Model).INSTANCE) Then Return False

    ' then check base sys and subsystems which constraints refer too
    If Not MyBase.NonGUIDEquals(sos) Then Return False

    ' now that we know we have matching collections, check that they have the same items and that those
    ' items are equal; do this for each collection
    ' consider cost and probability constraints equal no matter what ID is used for them bc only 1 can exist in the sos
    If Not Common.Collections.UtilFuncs.ItemListEquality(myCons, sos.myCons, IUniquelyIdentified.NonGUIDComparer(Of SOSConstraint).INSTANCE) Then Return False
    ' The constraint subsets are compared by content here, whereas the ID-mapped Equals checks
    ' only their ID lists.
    If Not Common.Collections.UtilFuncs.ItemListEquality(myEffCons, sos.myEffCons, IUniquelyIdentified.NonGUIDComparer(Of SOSConstraint).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myNonEffCons, sos.myNonEffCons, IUniquelyIdentified.NonGUIDComparer(Of SOSConstraint).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myPreDefCons, sos.myPreDefCons, IUniquelyIdentified.NonGUIDComparer(Of SOSConstraint).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myUserDefCons, sos.myUserDefCons, IUniquelyIdentified.NonGUIDComparer(Of SOSConstraint).INSTANCE) Then Return False

    If Not Common.Collections.UtilFuncs.ItemListEquality(myTecOpts, sos.myTecOpts, IUniquelyIdentified.NonGUIDComparer(Of SOSTechnologyOption).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myTecAreas, sos.myTecAreas, IUniquelyIdentified.NonGUIDComparer(Of SOSTechnologyArea).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myCompOpts, sos.myCompOpts, IUniquelyIdentified.NonGUIDComparer(Of SOSCompoundOption).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myNecSuboptDeps, sos.myNecSuboptDeps, IUniquelyIdentified.NonGUIDComparer(Of NecessitationSOSSuboptionDependency).INSTANCE) Then Return False
    If Not Common.Collections.UtilFuncs.ItemListEquality(myObvSuboptDeps, sos.myObvSuboptDeps, IUniquelyIdentified.NonGUIDComparer(Of ObviationSOSSuboptionDependency).INSTANCE) Then Return False

    ' special check for model mult
    For Each entry As KeyValuePair(Of Guid, Integer) In _modelMults
      ' Each multiplier is matched through its model's content, because the two sides hold the
      ' same models under different GUIDs.
      Dim m As Model = myModels(entry.Key)
      ' Starts empty so that a failed search below can be detected.
      Dim mid As Guid = Guid.Empty
      ' The first model in the other system whose content matches is taken. If two models have
      ' equal content, their multipliers are compared against that first one only.
      For Each om As Model In sos.myModels
        If om.NonGUIDEquals(m) Then
          mid = om.GUID
          Exit For
        End If
      Next
      ' Guid.Empty here means that no model in the other system matched by content.
      If mid = Guid.Empty Then Return False

      If Not entry.Value = sos._modelMults(mid) Then Return False
    Next

    ' Perform special check for cost and probability constraints.
    Dim cc As SOSCostConstraint = CostConstraint
    Dim soscc As SOSCostConstraint = sos.CostConstraint
    ' Both sides must either lack a cost constraint or both have one. For example, one Nothing
    ' and one present returns False.
    If Not ((cc Is Nothing) = (soscc Is Nothing)) Then Return False
    ' Only content is compared here, because each system holds at most one cost constraint and
    ' its ID may differ.
    If cc IsNot Nothing AndAlso Not cc.NonGUIDEquals(soscc) Then Return False

    Dim pc As SOSProbabilityConstraint = ProbabilityConstraint
    Dim sospc As SOSProbabilityConstraint = sos.ProbabilityConstraint
    ' The same presence rule applies to the probability constraint as to the cost constraint.
    If Not ((pc Is Nothing) = (sospc Is Nothing)) Then Return False
    If pc IsNot Nothing AndAlso Not pc.NonGUIDEquals(sospc) Then Return False

    Return True
  End Function

End Class
