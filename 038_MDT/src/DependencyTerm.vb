' Models one dependency term: a reference to an option entity, which is an asset or a microgrid
' design option, plus a suboption value. The suboption is a specification Guid when the option
' entity is an ISpecifiedBase, and a realization-name String when it is a MicrogridDesignOption.
' Both values change through UndoManager, whose changed events reach handlers here that move event
' subscriptions to the new option entity and refresh StringID with the suboption display name.
' After loading or copying, the option entity exists only as a Guid in _resolveData until a
' ResolveAllReferences overload finds it and attaches handlers that clear a suboption which no
' longer exists.
Imports System.Reflection
Imports Common
Imports Common.Logging
Imports Common.Identified
Imports Common.Serialization
Imports Common.Entities
Imports Common.Events
Imports Common.Undoing
Imports Common.DataManagement
Imports Common.Util

''' <summary>
''' A formation of dependency represents a complex dependency relation that cannot be represented by a simple constraint.  
''' It relates to a dependency between two assets, their specifications and microgrid design options 
''' </summary>
''' <remarks></remarks>
<TypeNameAttribute("dependency term")>
Public Class DependencyTerm

    Inherits Entity
    Implements IDisposable

    ''' <summary>
    ''' The parameterless overload is selected by Type.EmptyTypes, because the indexed write-only
    ''' OptionEntity(undos) property shares the name; the PropertyInfo is handed to UndoManager for
    ''' undoable changes.
    ''' </summary>
    Private Shared ReadOnly OPT_ENT_PROP As PropertyInfo = GetType(DependencyTerm).GetProperty("OptionEntity", Type.EmptyTypes)
    Private Shared ReadOnly SUBOPT_ENT_PROP As PropertyInfo = GetType(DependencyTerm).GetProperty("SuboptionEntity", Type.EmptyTypes)

    ''' <summary>
    ''' Holds this class's log entry prototypes, keyed by the integer values of ERRS; the shared
    ''' constructor fills it before any instance can log.
    ''' </summary>
    Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(DependencyTerm), False)

    ''' <summary>
    ''' Keys for the four validation errors; each one needs a prototype registered in the shared
    ''' constructor, or AddEntryIf has nothing to build an entry from.
    ''' </summary>
    Private Enum ERRS
        NO_OPT_ENT
        NO_SUBOPT_ENT
        SUBOPT_ENT_NO_EXIST_SPEC
        SUBOPT_ENT_NO_EXIST_CDO
    End Enum

    ''' <summary>
    ''' Registers one prototype per ERRS value; in each, {0} is filled with FirstCharUpper(TypeName)
    ''' by the check methods.
    ''' </summary>
    Shared Sub New()
        LOGENTMGR.Prototype(ERRS.NO_OPT_ENT) = MakePrototype(LogCategories.Error, "{0} does not have a defined option entity.",
                              "A dependency term without a defined option entity is incomplete.",
                              "The type and name of the dependency term.")
        LOGENTMGR.Prototype(ERRS.NO_SUBOPT_ENT) = MakePrototype(LogCategories.Error, "{0} does not have a defined suboption entity.",
                              "A dependency without a defined suboption entity is incomplete.",
                              "The type and name of the dependency term.")
        LOGENTMGR.Prototype(ERRS.SUBOPT_ENT_NO_EXIST_CDO) = MakePrototype(LogCategories.Error, "The suboption entity of {0} references a realization of a complex option that is either taboo or ill-formatted",
                              "A dependency that references a design option realization does so by storing the name of the realization.  If the realization names change and this dependency is " &
                              "not updated, then this error can occur.  Similarly, if the referenced realization is made taboo and this term does not get updated, this error can occur.",
                              "The type and name of the dependency term.")
        LOGENTMGR.Prototype(ERRS.SUBOPT_ENT_NO_EXIST_SPEC) = MakePrototype(LogCategories.Error, "The suboption entity of {0} references an assets allowable specification that is no longer in the list.",
                              "A dependency that references an allowable specification that does not properly update when the list changes will cause this error.",
                              "The type and name of the dependency term.")
        LOGENTMGR.AssertEntityType(GetType(DependencyTerm))
    End Sub

#Region "RESOLVING DATA"

    ''' <summary>
    ''' A non-null instance means the option entity has not been found yet; TargetID is the Guid to
    ''' search for, with Guid.Empty when there was none.
    ''' </summary>
    Private Class ResolveData
        Public Property TargetID As Guid
    End Class

#End Region

    ''' <summary>
    ''' Each property has four events, and all four are passed to
    ''' UndoManager.ExecuteUndoablePropertyChange; the Changed events are also handled by this class
    ''' to keep subscriptions and StringID in step.
    ''' </summary>
    Public Event ChangingOptionEntity As EventHandler(Of DependencyTerm, ModifyingValueEventArgs(Of IEntity))
    Public Event AfterChangingOptionEntity As EventHandler(Of DependencyTerm, ModifyingValueEventArgs(Of IEntity))
    Public Event ChangedOptionEntity As EventHandler(Of DependencyTerm, ModifiedValueWithUndoEventArgs(Of IEntity))
    Public Event ChangeOptionEntityCanceled As EventHandler(Of DependencyTerm, ModifyValueCanceledEventArgs(Of IEntity))
    Public Event ChangingSuboptionEntity As EventHandler(Of DependencyTerm, ModifyingValueEventArgs(Of Object))
    Public Event AfterChangingSuboptionEntity As EventHandler(Of DependencyTerm, ModifyingValueEventArgs(Of Object))
    Public Event ChangedSuboptionEntity As EventHandler(Of DependencyTerm, ModifiedValueWithUndoEventArgs(Of Object))
    Public Event ChangeSuboptionEntityCanceled As EventHandler(Of DependencyTerm, ModifyValueCanceledEventArgs(Of Object))

    ''' <summary>
    ''' Declared WithEvents so that the Handles clause on myOptEnt_ChangedStringID follows whatever
    ''' entity is assigned here, including direct assignments during resolution.
    ''' </summary>
    Private WithEvents myOptEnt As IEntity

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return GetTypeName(Me, "Name")
        End Get
    End Property

    <EventAffiliatedValue()>
    Public Property OptionEntity As IEntity
        Get
            Return myOptEnt
        End Get
        Set(value As IEntity)
            ' Assigning through the plain property starts a fresh unnamed undo pack, so each such
            ' change is undoable on its own.
            OptionEntity(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property OptionEntity(undos As IUndoPack) As IEntity
        Set(value As IEntity)
            ' Setting the same instance again does nothing, so no events are raised and no undo
            ' step is recorded.
            If value Is Me.OptionEntity Then Return
            ' ResetOptionEntity is the callback that stores the value, which lets UndoManager
            ' apply, undo and redo the change through a single setter.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(OptionEntity),
                              myOptEnt, value, Sub(v) ResetOptionEntity(v),
                              ChangingOptionEntityEvent, AfterChangingOptionEntityEvent, ChangedOptionEntityEvent, ChangeOptionEntityCanceledEvent,
                              Sub(s) RaisePropertyChanged(s), OPT_ENT_PROP,
                              "Option Entity", Common.Undoing.UtilFuncs.BuildChangeDescription("option entity", TypeName, OptionEntity, value),
                              undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' Holds either a specification Guid or a realization-name String, matching the kind of option
    ''' entity; Nothing means no suboption is chosen.
    ''' </summary>
    Private _suboptEnt As Object

    <EventAffiliatedValue()>
    Public Property SuboptionEntity As Object
        Get
            Return _suboptEnt
        End Get
        Set(value As Object)
            SuboptionEntity(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property SuboptionEntity(undos As IUndoPack) As Object
        Set(value As Object)
            If value Is Me.SuboptionEntity Then Return
            ' Works the same as the OptionEntity setter, with ResetSuboptionEntity as the store
            ' callback.
            UndoManager.ExecuteUndoablePropertyChange(Me, StringID, NameOf(SuboptionEntity),
                              _suboptEnt, value, Sub(v) ResetSuboptionEntity(v),
                              ChangingSuboptionEntityEvent, AfterChangingSuboptionEntityEvent, ChangedSuboptionEntityEvent, ChangeSuboptionEntityCanceledEvent,
                              Sub(s) RaisePropertyChanged(s), SUBOPT_ENT_PROP,
                              "Suboption Entity", Common.Undoing.UtilFuncs.BuildChangeDescription("suboption entity", TypeName, SuboptionEntity, value),
                              undos, Nothing, True)
        End Set
    End Property

    ''' <summary>
    ''' ValidateLog prepares errLog when none is passed in, so callers can chain the returned log.
    ''' </summary>
    Public Overridable Function CheckHasOptionEntity(Optional errLog As Log = Nothing) As log
        ValidateLog(errLog)
        If OptionEntity Is Nothing Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_OPT_ENT, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(TypeName))
        Return errLog
    End Function

    Public Overridable Function CheckHasSuboptionEntity(Optional errLog As Log = Nothing) As log
        ValidateLog(errLog)
        If SuboptionEntity Is Nothing Then LOGENTMGR.AddEntryIf(Of String)(ERRS.NO_SUBOPT_ENT, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(TypeName))
        Return errLog
    End Function

    ''' <summary>
    ''' Returns early when either reference is missing, since CheckHasOptionEntity and
    ''' CheckHasSuboptionEntity already report that case.
    ''' </summary>
    Public Overridable Function CheckSuboptionEntityExists(Optional errLog As Log = Nothing) As log
        ValidateLog(errLog)
        If OptionEntity Is Nothing Then Return errlog
        If SuboptionEntity Is Nothing Then Return errLog

        ' For specified assets the suboption is read as a Guid, and an error is logged when
        ' BaseSpecifications has no item with that Guid.
        Dim specB = TryCast(OptionEntity, ISpecifiedBase)
        If specB IsNot Nothing Then
            Dim guid = CType(SuboptionEntity, Guid)
            Dim spec As Specification = Nothing
            specB.BaseSpecifications.TryGetItem(guid, spec)
            If spec Is Nothing Then LOGENTMGR.AddEntryIf(Of String)(ERRS.SUBOPT_ENT_NO_EXIST_SPEC, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(TypeName))
            Return errLog
        End If

        ' For design options the suboption is a realization name; it is reported when the option
        ' rejects the name or marks it taboo. Any other option entity type passes without checks.
        Dim cdo = TryCast(OptionEntity, MicrogridDesignOption)
        If cdo Is Nothing Then Return errLog
        If SuboptionEntity Is Nothing Then Return errLog

        Dim name As String = SuboptionEntity
        If (Not cdo.IsProperRealizationName(name)) OrElse cdo.IsTaboo(name) Then LOGENTMGR.AddEntryIf(Of String)(ERRS.SUBOPT_ENT_NO_EXIST_CDO, errLog, Me, Driver.LogEntryRegistry, FirstCharUpper(TypeName))
        Return errLog
    End Function

    ''' <summary>
    ''' Runs the checks in order (notes, option present, suboption present, suboption still valid),
    ''' and all of them append to the same log.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As log
        ValidateLog(errLog)
        errLog.AddEntry(CheckNotes())

        CheckHasOptionEntity(errLog)
        CheckHasSuboptionEntity(errLog)
        CheckSuboptionEntityExists(errLog)

        Return errLog
    End Function

    Public Overrides Sub GetEntryPrototypes(into As Common.Collections.List(Of LogEntryPrototype))
        MyBase.GetEntryPrototypes(into)
        into.AddRange(LOGENTMGR.AllPrototypes)
    End Sub

    ''' <summary>
    ''' Registers the base Entity entries first, then this class's entries, in the shared registry.
    ''' </summary>
    Public Shared Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
        Entity.RegisterAllLogEntries(Of String)(reg)
        LOGENTMGR.RegisterAllEntries(reg)
    End Sub

    Public Sub New()
        MyBase.New("", True, True)
    End Sub

    ''' <summary>
    ''' The copy does not share the source's option entity object; it stores its Guid in
    ''' _resolveData, so the copy has to go through ResolveAllReferences before OptionEntity returns
    ''' a value. An unset source option gives Guid.Empty.
    ''' </summary>
    Public Sub New(copy As DependencyTerm, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        'copy the option entity
        _resolveData = New ResolveData With {.TargetID = If(copy.myOptEnt Is Nothing, Guid.Empty, copy.myOptEnt.GUID)}
        'copy the realization name reference
        _suboptEnt = copy._suboptEnt
    End Sub

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New DependencyTerm(Me, copyUID)
    End Function

    ''' <summary>
    ''' Select Case (True) runs the first Case whose test is True; ISpecifiedBase is tested before
    ''' IComplexOption, so an entity that is both is treated as a specified asset.
    ''' </summary>
    Public ReadOnly Property SuboptionDisplayName As String
        Get
            If OptionEntity Is Nothing Then Return String.Empty
            If SuboptionEntity Is Nothing Then Return String.Empty

            Select Case (True)
                Case TypeOf OptionEntity Is ISpecifiedBase
                    'deal with asset specifications
                    If Not (TypeOf SuboptionEntity Is Guid) Then Return String.Empty
                    Dim guid = CType(SuboptionEntity, Guid)
                    Dim spec As Specification = Nothing
                    CType(OptionEntity, ISpecifiedBase).BaseSpecifications.TryGetItem(guid, spec)
                    ' Shows the specification's StringID, or an empty string when the Guid no
                    ' longer matches a specification.
                    Return If(spec Is Nothing, String.Empty, spec.StringID)
                Case TypeOf OptionEntity Is IComplexOption
                    'deal with complex design options
                    Return CType(SuboptionEntity, String)
                Case Else
                    Return String.Empty
            End Select
        End Get
    End Property

#Region "RESOLVING REFERENCES"
    Private _resolveData As ResolveData = Nothing

    ''' <summary>
    ''' Keys in the serialized archive; renaming either one stops existing archives from loading
    ''' these values.
    ''' </summary>
    Private Const TARGET_OPT_ID_TAG As String = "TargetOptID"
    Private Const TARGET_SUBOPT_ID_TAG As String = "TargetSuboptID"

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)
        ' The option entity is written as its Guid only, with Guid.Empty when it is unset; the
        ' suboption is omitted when it is Nothing.
        into.AddGuid(TARGET_OPT_ID_TAG, If(myOptEnt Is Nothing, Guid.Empty, myOptEnt.GUID))
        If _suboptEnt IsNot Nothing Then into.AddObject(TARGET_SUBOPT_ID_TAG, _suboptEnt)
        Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
        ' The Guid is kept in _resolveData instead of being looked up here, because the target
        ' entity may not be loaded yet; ResolveAllReferences finds it later.
        _resolveData = New ResolveData With {.TargetID = from.ExtractGuid(TARGET_OPT_ID_TAG, Guid.Empty, errLog, StringID, "No Target Entity")}
        _suboptEnt = from.ExtractObject(TARGET_SUBOPT_ID_TAG, Nothing, Nothing, StringID, "No Target Suboption")
        Return errLog
    End Function

    Public Overrides Sub ResolveAllReferences()
        'find the entities from the references
        If _resolveData IsNot Nothing Then
            ' Each microgrid is searched in turn, and myOptEnt is overwritten on every pass; the
            ' loop stops at the first microgrid that holds the target. When none does, myOptEnt is
            ' left as Nothing and _resolveData stays set.
            For Each mg In Driver.INSTANCE.Site.Microgrids
                myOptEnt = FindEntity(mg, _resolveData.TargetID)
                If myOptEnt IsNot Nothing Then
                    _resolveData = Nothing
                    Exit For
                End If
            Next
        End If
        'attempt to resolve realization reference
        If TypeOf _suboptEnt Is Guid Then
            ' A Guid suboption is passed through ResolveSuboptionID. The display name is computed
            ' after this step and after the option entity is found, because it depends on both.
            _suboptEnt = ResolveSuboptionID(_suboptEnt)
        End If
        StringID = SuboptionDisplayName

        'resolve self
        MyBase.ResolveAllReferences()

        'add option entity handlers
        AddOptionEntityHandlers(myOptEnt)
    End Sub

    ''' <summary>
    ''' Searches a single microgrid and returns True only when the option entity is found and
    ''' _resolveData has been cleared. Unlike the parameterless overload, it does not pass a Guid
    ''' suboption through ResolveSuboptionID.
    ''' </summary>
    Public Overridable Overloads Function ResolveAllReferences(inMG As Microgrid) As Boolean
        'find the entities from the references
        If _resolveData IsNot Nothing Then
            myOptEnt = FindEntity(inMG, _resolveData.TargetID)
            If myOptEnt IsNot Nothing Then
                _resolveData = Nothing
            End If
        End If
        ' When the target is not in this microgrid, the method returns before base resolution and
        ' before handlers are attached, so it can be tried again with another microgrid.
        If myOptEnt Is Nothing Then Return False
        StringID = SuboptionDisplayName

        'resolve self
        MyBase.ResolveAllReferences()

        'add option entity handlers
        AddOptionEntityHandlers(myOptEnt)

        Return _resolveData Is Nothing
    End Function

    Public Overridable Overloads Function ResolveAllReferences(inWN As WaterNetwork) As Boolean
        'find the entities from the references
        If _resolveData IsNot Nothing Then
            myOptEnt = FindEntity(inWN, _resolveData.TargetID)
            If myOptEnt IsNot Nothing Then
                _resolveData = Nothing
            End If
        End If
        If myOptEnt Is Nothing Then Return False
        StringID = SuboptionDisplayName

        'resolve self
        MyBase.ResolveAllReferences()

        'add option entity handlers
        AddOptionEntityHandlers(myOptEnt)

        Return _resolveData Is Nothing
    End Function

    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)
        Return errLog
    End Function

    ''' <summary>
    ''' The store callback UndoManager uses for OptionEntity. Because the field is WithEvents, this
    ''' assignment also moves the ChangedStringID subscription.
    ''' </summary>
    Protected Friend Sub ResetOptionEntity(ent As IEntity)
        myOptEnt = ent
    End Sub

    Protected Friend Sub ResetSuboptionEntity(ent As Object)
        _suboptEnt = ent
    End Sub

    ''' <summary>
    ''' Searches in a fixed order (design options, lines, switches, transformers, diesel and propane
    ''' tanks, then each bus's generators, inverters, batteries and UPS units) and returns the first
    ''' match. The microgrid ResolveID result keys the microgrid collections, and each bus's own
    ''' ResolveID result keys that bus's collections.
    ''' </summary>
    Protected Function FindEntity(inMG As Microgrid, id As Guid) As IEntity
        Dim mgID = inMG.ResolveID(id)
        Dim cdo As MicrogridDesignOption = Nothing
        If inMG.DesignOptions.TryGetItem(mgID, cdo) Then Return cdo
        Dim line As Line = Nothing
        If inMG.Lines.TryGetItem(mgID, line) Then Return line
        Dim sw As [Switch] = Nothing
        If inMG.Switches.TryGetItem(mgID, sw) Then Return sw
        Dim tf As Transformer = Nothing
        If inMG.Transformers.TryGetItem(mgID, tf) Then Return tf
        Dim tank As DieselTank = Nothing
        If inMG.DieselTanks.TryGetItem(mgID, tank) Then Return tank
        Dim prpTank As PropaneTank = Nothing
        If inMG.PropaneTanks.TryGetItem(mgID, prpTank) Then Return prpTank
        For Each bus In inMG.Busses
            Dim busID = bus.ResolveID(id)
            Dim wgen As WindGenerator = Nothing
            If bus.WindGenerators.TryGetItem(busID, wgen) Then Return wgen
            Dim hgen As HydroGenerator = Nothing
            If bus.HydroGenerators.TryGetItem(busID, hgen) Then Return hgen
            Dim sgen As SolarGenerator = Nothing
            If bus.SolarGenerators.TryGetItem(busID, sgen) Then Return sgen
            Dim dgen As DieselGenerator = Nothing
            If bus.DieselGenerators.TryGetItem(busID, dgen) Then Return dgen
            Dim propgen As PropaneGenerator = Nothing
            If bus.PropaneGenerators.TryGetItem(busID, propgen) Then Return propgen
            Dim ngGen As NaturalGasGenerator = Nothing
            If bus.NaturalGasGenerators.TryGetItem(busID, ngGen) Then Return ngGen
            Dim inv As Inverter = Nothing
            If bus.Inverters.TryGetItem(busID, inv) Then Return inv
            Dim batt As Battery = Nothing
            If bus.Batteries.TryGetItem(busID, batt) Then Return batt
            Dim ups As UninterruptiblePowerSupply = Nothing
            If bus.UninterruptiblePowerSupplies.TryGetItem(busID, ups) Then Return ups
        Next

        Return Nothing
    End Function

    Protected Function FindEntity(inWN As WaterNetwork, id As Guid) As IEntity
        Return Nothing
    End Function

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42106 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' The first microgrid or bus whose ResolveID maps id to a different value supplies the result,
    ''' with microgrids checked before their busses. When none changes it, id is returned unchanged.
    ''' </summary>
    Private Function ResolveSuboptionID(id As Guid) As Guid
        'find the dependency target entity and resolve the id
        For Each mg In Driver.INSTANCE.Site.Microgrids
            Dim tID = mg.ResolveID(id)
            If tID <> id Then Return tID
            For Each bus In mg.Busses
                Dim bID = bus.ResolveID(id)
                If bID <> id Then Return bID
            Next
        Next
        'id was not found, so just return the original (default)
        Return id
    End Function
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42106 ' Function doesn't return a value on all code paths

#End Region

    ''' <summary>
    ''' When a realization becomes taboo and it is the one this term names, the suboption is cleared
    ''' inside the event's undo pack, so undoing the taboo also restores the reference.
    ''' </summary>
    Private Sub optEnt_AddedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String))
        If _suboptEnt Is Nothing Then Return
        If Not (TypeOf _suboptEnt Is String) Then Return
        If args.Item = CStr(_suboptEnt) Then SuboptionEntity(args.UndoPack) = Nothing
    End Sub

    ''' <summary>
    ''' Any realization-name suboption is dropped only when the invalidation reason is
    ''' OptionStructureChanged; other reasons leave it as it is.
    ''' </summary>
    Private Sub optEnt_PreviousRealizationsInvalidated(sender As IComplexOption, args As InvalidateRealizationsEventArgs)
        If _suboptEnt Is Nothing Then Return
        If Not (TypeOf _suboptEnt Is String) Then Return
        If args.Reason = InvalidateRealizationsEventArgs.ReasonEnum.OptionStructureChanged Then SuboptionEntity(args.UndoPack) = Nothing
    End Sub

    ''' <summary>
    ''' Made generic so one method can handle RemovedSpecification for any specification type;
    ''' GetHandler closes it over the concrete type at run time. It clears the suboption when the
    ''' removed specification's GUID equals the stored Guid.
    ''' </summary>
    Private Sub optionEntity_RemovedSpecification(Of SpecT As Specification)(sender As ISpecified(Of SpecT), args As ModifiedListWithUndoEventArgs(Of SpecT))
        If _suboptEnt Is Nothing Then Return
        If Not (TypeOf _suboptEnt Is Guid) Then Return
        If args.Item.GUID = DirectCast(_suboptEnt, Guid) Then SuboptionEntity(args.UndoPack) = Nothing
    End Sub

    ''' <summary>
    ''' Searches with public, non-public, instance and static flags. When a type yields nothing it
    ''' recurses to BaseType, and returns Nothing after the root type.
    ''' </summary>
    Protected Shared Function FindMethodInfo(name As String, inType As Type, Optional methArgs() As Type = Nothing) As MethodInfo
        Dim reflect As MethodInfo = Nothing
        If methArgs Is Nothing Then
            reflect = inType.GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy)
        Else
            reflect = inType.GetMethod(name, BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.FlattenHierarchy, Nothing, methArgs, Nothing)
        End If
        If reflect Is Nothing Then
            Dim parent = inType.BaseType
            If parent Is Nothing Then Return Nothing
            Return FindMethodInfo(name, parent, methArgs)
        Else
            Return reflect
        End If
    End Function

    ''' <summary>
    ''' Reads the first parameter type of the event handler's Invoke (the sender) and uses its first
    ''' generic argument as SpecT. For example, a sender typed ISpecified(Of X) produces
    ''' optionEntity_RemovedSpecification(Of X), bound to this instance.
    ''' </summary>
    Private Function GetHandler(evt As EventInfo) As [Delegate]
        Dim meth = FindMethodInfo(NameOf(optionEntity_RemovedSpecification), GetType(DependencyTerm), Nothing)
        Dim argT = evt.EventHandlerType.GetMethod("Invoke").GetParameters()(0).ParameterType
        If argT.IsGenericType Then argT = argT.GenericTypeArguments(0)
        meth = meth.MakeGenericMethod(argT)
        Return [Delegate].CreateDelegate(evt.EventHandlerType, Me, meth)
    End Function

    ''' <summary>
    ''' Design options get their two realization handlers removed. Other entities are checked by
    ''' reflection for a RemovedSpecification event, and entities without one are skipped. A freshly
    ''' built delegate can remove the earlier one because delegates compare equal by target and
    ''' method.
    ''' </summary>
    Private Sub RemoveOptionEntityHandlers(fromEnt As IEntity)
        If fromEnt Is Nothing Then Return
        Dim cdo = TryCast(fromEnt, MicrogridDesignOption)
        If cdo IsNot Nothing Then
            RemoveHandler cdo.AddedTabooRealization, AddressOf optEnt_AddedTabooRealization
            RemoveHandler cdo.PreviousRealizationsInvalidated, AddressOf optEnt_PreviousRealizationsInvalidated
        Else
            Dim evt = fromEnt.GetType().GetEvent("RemovedSpecification")
            If evt Is Nothing Then Return
            Dim del = GetHandler(evt)
            If del IsNot Nothing Then
                evt.RemoveEventHandler(fromEnt, del)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirrors RemoveOptionEntityHandlers; the two must stay symmetric, or a replaced or disposed
    ''' term keeps receiving the old entity's events.
    ''' </summary>
    Private Sub AddOptionEntityHandlers(fromEnt As IEntity)
        If fromEnt Is Nothing Then Return
        Dim cdo = TryCast(fromEnt, MicrogridDesignOption)
        If cdo IsNot Nothing Then
            AddHandler cdo.AddedTabooRealization, AddressOf optEnt_AddedTabooRealization
            AddHandler cdo.PreviousRealizationsInvalidated, AddressOf optEnt_PreviousRealizationsInvalidated
        Else
            Dim evt = fromEnt.GetType().GetEvent("RemovedSpecification")
            If evt Is Nothing Then Return
            Dim del = GetHandler(evt)
            If del IsNot Nothing Then
                evt.AddEventHandler(fromEnt, del)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs when ChangedOptionEntity is raised. It moves the subscriptions from the old entity to
    ''' the new one, and updates StringID in the same undo pack, so an undo reverts the option and
    ''' the display name together.
    ''' </summary>
    Private Sub me_ChangedOptionEntity(sender As DependencyTerm, args As ModifiedValueWithUndoEventArgs(Of IEntity)) Handles Me.ChangedOptionEntity
        'handoff the events for the option
        RemoveOptionEntityHandlers(args.OldValue)
        AddOptionEntityHandlers(args.NewValue)
        StringID(args.UndoPack) = SuboptionDisplayName
    End Sub

    Private Sub me_ChangedSuboptionEntity(sender As DependencyTerm, args As ModifiedValueWithUndoEventArgs(Of Object)) Handles Me.ChangedSuboptionEntity
        StringID(args.UndoPack) = SuboptionDisplayName
    End Sub

    ''' <summary>
    ''' Replaces every occurrence of the old option ID inside a realization-name suboption. For
    ''' example, "GenA-Large" becomes "GenB-Large" when the ID changes from "GenA" to "GenB". The
    ''' field is assigned directly, so no suboption change events are raised.
    ''' </summary>
    Private Sub myOptEnt_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myOptEnt.ChangedStringID
        Dim suboptName = TryCast(_suboptEnt, String)
        If suboptName IsNot Nothing Then
            _suboptEnt = suboptName.Replace(args.OldValue, args.NewValue)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
    End Sub

    ''' <summary>
    ''' Detaching from the current option entity stops that entity's events from reaching this term
    ''' after disposal.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        RemoveOptionEntityHandlers(myOptEnt)
    End Sub

    ''' <summary>
    ''' Delegates to the = operator, so equality covers the base Entity comparison plus both
    ''' references.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True
        Dim o As DependencyTerm = TryCast(obj, DependencyTerm)
        If o Is Nothing Then Return False
        Return Me = o
    End Function

    ''' <summary>
    ''' Compares option entities through idMap, so terms whose targets have different GUIDs can
    ''' still match when the map pairs those GUIDs. The suboption values are compared directly.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If other Is Me Then Return True
        If Not MyBase.Equals(other, idMap) Then Return False
        Dim o As DependencyTerm = TryCast(other, DependencyTerm)
        If o Is Nothing Then Return False
        Return Entities.UtilFuncs.EqualsMaybeNull(o.myOptEnt, myOptEnt, idMap) AndAlso Util.UtilFuncs.EqualsMaybeNull(Of Object, Object)(_suboptEnt, o._suboptEnt, Nothing)
    End Function

    ''' <summary>
    ''' Same comparison as above, except the option entities are compared with
    ''' NonGUIDEqualsMaybeNull, which leaves GUID identity out of the result.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If other Is Me Then Return True
        If Not MyBase.NonGUIDEquals(other) Then Return False
        Dim o As DependencyTerm = TryCast(other, DependencyTerm)
        If o Is Nothing Then Return False
        Return NonGUIDEqualsMaybeNull(myOptEnt, o.myOptEnt) AndAlso Util.UtilFuncs.EqualsMaybeNull(Of Object, Object)(_suboptEnt, o._suboptEnt, Nothing)
    End Function

    ''' <summary>
    ''' Both Nothing, or the same instance, gives True. Otherwise the base Entity operator decides
    ''' first, and then the option entities and suboptions must match.
    ''' </summary>
    Public Shared Operator =(o1 As DependencyTerm, o2 As DependencyTerm) As Boolean
        If o1 Is o2 Then Return True
        If Not (DirectCast(o1, Entity) = DirectCast(o2, Entity)) Then Return False
        Return Util.UtilFuncs.EqualsMaybeNull(Of IEntity, IEntity)(o1.myOptEnt, o2.myOptEnt, Nothing) AndAlso Util.UtilFuncs.EqualsMaybeNull(Of Object, Object)(o1._suboptEnt, o2._suboptEnt, Nothing)
    End Operator

    Public Shared Operator <>(o1 As DependencyTerm, o2 As DependencyTerm) As Boolean
        Return Not (o1 = o2)
    End Operator


End Class
