' Model's equality checks, disposal and archive output. NonGUIDEquals compares every setting and
' every child list using the NonGUIDComparer of each element type, then compares the cost and
' probability constraints through their own NonGUIDEquals. Operator = starts from Entity equality,
' then compares the constraint IDs and the child lists, some with UniquelyIdentifiedComparer and
' some with ItemListEquality's default. Both equality paths check scalars and list counts before
' the element-wise list comparisons, so cheap mismatches return early. Serialize writes base data,
' then scalar settings, then the entity lists, then one GUID list per constraint subset.
Imports Common.Identified, Common.Serialization, Common.Collections.UtilFuncs, Common.Databinding, Common.Entities, Common.Util, Common.Collections.Vector, Common.Logging

Partial Public Class Model : Inherits Common.Entities.Entity

    '================================================================================
    ' Methods
    '================================================================================

#Region "Abstract method implementations"

    ''' <summary>
    ''' Each nested If yields False at the first mismatch and True only when every test passes. The
    ''' counts are all checked before any ItemListEquality call, so lists of different lengths are
    ''' rejected without walking them.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As Common.Identified.IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        ' The base comparison runs before the type check, so a non-Model that fails the base
        ' comparison returns False here.
        If Not MyBase.NonGUIDEquals(other) Then Return False
        ' If other is not a Model, obj is Nothing and sameContents becomes False on its first
        ' test.
        Dim obj = TryCast(other, Model)
        Dim sameContents As Boolean =
             If(obj Is Nothing, False,
                If(myObvSuboptDeps.Count <> obj.myObvSuboptDeps.Count OrElse myNecSuboptDeps.Count <> obj.myNecSuboptDeps.Count, False,
                   If(UseSuboptionDependencies <> obj.UseSuboptionDependencies, False,
                      If(_utilization <> obj._utilization OrElse NumTimeIntervals <> obj.NumTimeIntervals OrElse TimeUnits <> obj.TimeUnits OrElse StartDate <> obj.StartDate OrElse
                         myLocalTecOpts.Count <> obj.myLocalTecOpts.Count OrElse mySharedTecOpts.Count <> obj.mySharedTecOpts.Count OrElse
                         myTecAreas.Count <> obj.myTecAreas.Count OrElse
                         myCompOpts.Count <> obj.myCompOpts.Count OrElse
                         myCons.Count <> obj.myCons.Count OrElse
                         myEffCons.Count <> obj.myEffCons.Count OrElse myNonEffCons.Count <> obj.myNonEffCons.Count OrElse myPreDefCons.Count <> obj.myPreDefCons.Count OrElse myUserDefCons.Count <> obj.myUserDefCons.Count OrElse
                         UseTechnologyOptions <> obj.UseTechnologyOptions OrElse UseTechnologyAreas <> obj.UseTechnologyAreas, False,
                         If(IsSelected <> obj.IsSelected, False,
                            If(Not ItemListEquality(myCons, obj.myCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE), False,
                               If(Not ItemListEquality(myEffCons, obj.myEffCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE), False,
                                  If(Not ItemListEquality(myNonEffCons, obj.myNonEffCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE), False,
                                     If(Not ItemListEquality(myPreDefCons, obj.myPreDefCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE), False,
                                        If(Not ItemListEquality(myUserDefCons, obj.myUserDefCons, IUniquelyIdentified.NonGUIDComparer(Of ModelConstraint).INSTANCE), False,
                                           If(Not ItemListEquality(myLocalTecOpts, obj.myLocalTecOpts, IUniquelyIdentified.NonGUIDComparer(Of ModelTechnologyOption).INSTANCE), False,
                                              If(Not ItemListEquality(mySharedTecOpts, obj.mySharedTecOpts, IUniquelyIdentified.NonGUIDComparer(Of SharedModelTechnologyOption).INSTANCE), False,
                                                 If(Not ItemListEquality(myNecSuboptDeps, obj.myNecSuboptDeps, IUniquelyIdentified.NonGUIDComparer(Of NecessitationModelSuboptionDependency).INSTANCE), False,
                                                    If(Not ItemListEquality(myObvSuboptDeps, obj.myObvSuboptDeps, IUniquelyIdentified.NonGUIDComparer(Of ObviationModelSuboptionDependency).INSTANCE), False,
                                                       If(Not ItemListEquality(myTecAreas, obj.myTecAreas, IUniquelyIdentified.NonGUIDComparer(Of ModelTechnologyArea).INSTANCE), False,
                                                          If(Not ItemListEquality(myCompOpts, obj.myCompOpts, IUniquelyIdentified.NonGUIDComparer(Of ModelCompoundOption).INSTANCE), False,
                                                             True))))))))))))))))
        ' Past this line obj is known to be a Model, so the obj.CostConstraint and
        ' obj.ProbabilityConstraint reads below cannot meet a Nothing obj.
        If Not sameContents Then Return False
        Dim thisCostCon As ModelCostConstraint = CostConstraint, otherCostCon As ModelCostConstraint = obj.CostConstraint
        ' If exactly one side has a cost constraint, the models differ. For example, this model
        ' has one and the other has Nothing, so True <> False returns False.
        If (thisCostCon Is Nothing) <> (otherCostCon Is Nothing) Then Return False
        ' This runs only when both sides are non-Nothing, because the line above already returned
        ' on a mismatch. When both are Nothing, the check falls through to the probability
        ' constraint.
        If thisCostCon IsNot Nothing AndAlso Not thisCostCon.NonGUIDEquals(otherCostCon) Then Return False
        Dim thisProbCon As ModelProbabilityConstraint = ProbabilityConstraint, otherProbCon As ModelProbabilityConstraint = obj.ProbabilityConstraint
        ' This uses the same both-or-neither rule as the cost constraint above.
        If (thisProbCon Is Nothing) <> (otherProbCon Is Nothing) Then Return False
        If thisProbCon IsNot Nothing AndAlso Not thisProbCon.NonGUIDEquals(otherProbCon) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' If both operands are Nothing, they are the same reference and the result is True. Unlike
    ''' NonGUIDEquals, this operator compares the cost and probability constraints only by
    ''' _costConID and _probConID, not by their contents.
    ''' </summary>
    Public Shared Operator =(o1 As Model, o2 As Model) As Boolean
        If o1 Is o2 Then Return True
        ' Entity equality is checked first, so models that differ in base-class data are rejected
        ' before any Model field is read.
        If Not (CType(o1, Entity) = CType(o2, Entity)) Then Return False
        ' Only three lists are compared element by element here, all with ItemListEquality's
        ' default comparison. The other lists are only count-checked until the final Return.
        Dim sameBasics As Boolean =
            If(o1.myObvSuboptDeps.Count <> o2.myObvSuboptDeps.Count OrElse o1.myNecSuboptDeps.Count <> o2.myNecSuboptDeps.Count, False,
               If(o1.UseSuboptionDependencies <> o2.UseSuboptionDependencies, False,
                  If(o1._utilization <> o2._utilization OrElse o1.NumTimeIntervals <> o2.NumTimeIntervals OrElse o1.TimeUnits <> o2.TimeUnits OrElse o1.StartDate <> o2.StartDate OrElse
                     o1._costConID <> o2._costConID OrElse
                     o1._probConID <> o2._probConID OrElse
                     o1.myLocalTecOpts.Count <> o2.myLocalTecOpts.Count OrElse o1.mySharedTecOpts.Count <> o2.mySharedTecOpts.Count OrElse
                     o1.myCons.Count <> o2.myCons.Count OrElse o1.myEffCons.Count <> o2.myEffCons.Count OrElse o1.myNonEffCons.Count <> o2.myNonEffCons.Count OrElse
                     o1.myPreDefCons.Count <> o2.myPreDefCons.Count OrElse o1.myUserDefCons.Count <> o2.myUserDefCons.Count OrElse
                     o1.myTecAreas.Count <> o2.myTecAreas.Count OrElse
                     o1.myCompOpts.Count <> o2.myCompOpts.Count OrElse
                     o1.UseTechnologyOptions <> o2.UseTechnologyOptions OrElse o1.UseTechnologyAreas <> o2.UseTechnologyAreas, False,
                     If(o1.IsSelected <> o2.IsSelected, False,
                        If(Not ItemListEquality(o1.myLocalTecOpts, o2.myLocalTecOpts), False,
                           If(Not ItemListEquality(o1.myNecSuboptDeps, o2.myNecSuboptDeps), False,
                              If(Not ItemListEquality(o1.myObvSuboptDeps, o2.myObvSuboptDeps), False,
                                 True)))))))
        ' Once the counts match, the constraint subsets and the remaining lists below are compared
        ' element by element.
        If Not sameBasics Then Return False
        ' The four constraint lists are compared with UniquelyIdentifiedComparer. The
        ' remaining lists use ItemListEquality with no comparer.
        Dim comparer = UniquelyIdentifiedComparer(Of ModelConstraint).INSTANCE
        ' The first four lists fall back to False when their elements differ under
        ' UniquelyIdentifiedComparer. The last four use ItemListEquality without a comparer, and
        ' True is reached only if all eight match.
        Return _
            If(Not ItemListEquality(o1.myEffCons, o2.myEffCons, comparer), False,
               If(Not ItemListEquality(o1.myNonEffCons, o2.myNonEffCons, comparer), False,
                  If(Not ItemListEquality(o1.myPreDefCons, o2.myPreDefCons, comparer), False,
                     If(Not ItemListEquality(o1.myUserDefCons, o2.myUserDefCons, comparer), False,
                        If(Not ItemListEquality(o1.myCons, o2.myCons), False,
                           If(Not ItemListEquality(o1.mySharedTecOpts, o2.mySharedTecOpts), False,
                              If(Not ItemListEquality(o1.myTecAreas, o2.myTecAreas), False,
                                 If(Not ItemListEquality(o1.myCompOpts, o2.myCompOpts), False,
                                    True))))))))
    End Operator

    Public Shared Operator <>(o1 As Model, o2 As Model) As Boolean
        ' Defining <> as the negation of = keeps the two operators consistent for every pair,
        ' including Nothing operands.
        Return Not (o1 = o2)
    End Operator

    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        ' The _disposedValue flag stops _timeframeHelper from being disposed twice. The helper is
        ' released only on an explicit Dispose (disposing = True), not on the finalizer path.
        If Not _disposedValue AndAlso disposing Then
            _timeframeHelper.Dispose()
        End If
        ' The flag is set even when disposing is False, so a later explicit Dispose will not
        ' release the helper.
        _disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Cleanup has already run, so the finalizer is skipped for this instance.
        GC.SuppressFinalize(Me)
    End Sub

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' Base-class data is written first, and errLog is reassigned from the base call so that
        ' any log it created or extended is carried through and returned.
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        into.AddDate("StartDate", StartDate)
        into.AddInt32("NumTimeIntervals", NumTimeIntervals)
        ' TimeUnits is stored as one byte. CByte throws an overflow exception for any value
        ' outside 0 to 255.
        into.AddByte("TimeUnits", CByte(TimeUnits))
        into.AddDouble("Utilization", _utilization)
        into.AddBoolean("UseSuboptionDependencies", UseSuboptionDependencies)
        into.AddBoolean("UseTechnologyOptions", UseTechnologyOptions)
        into.AddBoolean("UseTechnologyAreas", UseTechnologyAreas)
        into.AddBoolean("IsSelected", IsSelected)
        ' Entity lists are written in a fixed order. The four constraint subsets that follow are
        ' not written as entities: only their members' GUIDs are stored, keeping each subset's
        ' membership and order.
        Common.Entities.UtilFuncs.SerializeEntities(Of ModelConstraint)(into, myCons, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of NecessitationModelSuboptionDependency)(into, myNecSuboptDeps, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of ObviationModelSuboptionDependency)(into, myObvSuboptDeps, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of ModelTechnologyArea)(into, myTecAreas, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of ModelCompoundOption)(into, myCompOpts, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of ModelTechnologyOption)(into, myLocalTecOpts, typeTag, errLog)
        Common.Entities.UtilFuncs.SerializeEntities(Of SharedModelTechnologyOption)(into, mySharedTecOpts, typeTag, errLog)

        ' The capacity is preset to the subset's size. The same GUID-collecting pattern repeats
        ' for each of the four subsets.
        Dim preDefConOrder As New Common.Collections.List(Of Guid)(myPreDefCons.Count)
        For Each con As ModelConstraint In myPreDefCons
            preDefConOrder.Add(con.GUID)
        Next
        ' An empty subset writes no "PreDefConOrder" key at all, rather than writing an empty
        ' list. The same holds for the three subset keys below.
        If Not IsNullOrEmpty(preDefConOrder) Then into.AddObject("PreDefConOrder", preDefConOrder)

        Dim userDefConOrder As New Common.Collections.List(Of Guid)(myUserDefCons.Count)
        For Each con As ModelConstraint In myUserDefCons
            userDefConOrder.Add(con.GUID)
        Next
        If Not IsNullOrEmpty(userDefConOrder) Then into.AddObject("UserDefConOrder", userDefConOrder)

        Dim effConOrder As New Common.Collections.List(Of Guid)(myEffCons.Count)
        For Each con As ModelConstraint In myEffCons
            effConOrder.Add(con.GUID)
        Next
        If Not IsNullOrEmpty(effConOrder) Then into.AddObject("EffConOrder", effConOrder)

        Dim nonEffConOrder As New Common.Collections.List(Of Guid)(myNonEffCons.Count)
        For Each con As ModelConstraint In myNonEffCons
            nonEffConOrder.Add(con.GUID)
        Next
        If Not IsNullOrEmpty(nonEffConOrder) Then into.AddObject("NonEffConOrder", nonEffConOrder)

        ' The returned log is the one produced by the base call, which was also passed to every
        ' SerializeEntities call above.
        Return errLog
    End Function

#End Region

End Class
