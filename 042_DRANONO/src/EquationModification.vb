' Describes one change to an equation: it points at a function, a cutset of that function and
' optionally an equation term, and says whether to add or remove some quantity of it. Each public
' property setter builds a described undo pack and passes it to an indexed setter, which routes
' the change through UndoManager along with this class's Changing, AfterChanging, Changed and
' Canceled events; handlers in the class itself listen to those events to cascade dependent
' changes and to veto bad quantities. Loading from an archive or copying keeps only GUIDs in a
' ResolveData record. The caller must then call the generic ResolveAllReferences and
' ResolveTermReference with master lists, and VerifyAllReferencesResolved logs an error for every
' GUID still pending. The Check methods all write into one Log, and VerifyUsability runs them in
' sequence.
Imports Common.Collections
Imports Common.Identified
Imports Common.DataManagement
Imports Common.Entities
Imports Common.Events
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Serialization
Imports Common.Undoing
Imports Common.Util

<TypeNameAttribute("equation modification")>
Public Class EquationModification : Inherits Common.Entities.Entity

#Region "Inner classes"

    ''' <summary>
    ''' Holds the GUIDs of the function, cutset and term, read from an archive or taken from a
    ''' copied instance, until they are swapped for live objects. Guid.Empty in a field means
    ''' nothing remains to resolve for that reference.
    ''' </summary>
    Private Class ResolveData

        Public TermID As Guid
        Public CutsetID As Guid
        Public FuncID As Guid

        Public Sub New()
            MyBase.New()
        End Sub

        Public ReadOnly Property IsFullyResolved As Boolean
            Get
                ' True only when all three are Guid.Empty; for example, a resolved function with a
                ' cutset GUID still pending gives False.
                Return ((TermID = Guid.Empty) AndAlso (CutsetID = Guid.Empty) AndAlso (FuncID = Guid.Empty))
            End Get
        End Property

    End Class

#End Region

#Region "Nested defs"

    ''' <summary>
    ''' Backed by SByte, so Serialize can write the value with CSByte and Deserialize can cast the
    ''' stored byte straight back. The constructor defaults to Add.
    ''' </summary>
    Public Enum OperationType As SByte

        [Add] = 1
        Remove = -1

    End Enum

#End Region

    ''' <summary>
    ''' Type.EmptyTypes selects the parameterless property, because each of these names also has an
    ''' indexed write-only overload that takes an IUndoPack. The resulting PropertyInfo is handed to
    ''' UndoManager with every change.
    ''' </summary>
    Private Shared ReadOnly FUNCTION_PROP As Reflection.PropertyInfo = GetType(EquationModification).GetProperty("Function", Type.EmptyTypes)
    Private Shared ReadOnly OPERATION_PROP As Reflection.PropertyInfo = GetType(EquationModification).GetProperty("Operation", Type.EmptyTypes)
    Private Shared ReadOnly EQ_TERM_PROP As Reflection.PropertyInfo = GetType(EquationModification).GetProperty("EquationTerm", Type.EmptyTypes)
    Private Shared ReadOnly QUANTITY_PROP As Reflection.PropertyInfo = GetType(EquationModification).GetProperty("Quantity", Type.EmptyTypes)
    Private Shared ReadOnly CUTSET_PROP As Reflection.PropertyInfo = GetType(EquationModification).GetProperty("Cutset", Type.EmptyTypes)

#Region "Backing stores"

    ''' <summary>
    ''' When this is Nothing, TestQuantity skips its check and TestForConflict treats the
    ''' modification as adding or removing the whole cutset.
    ''' </summary>
    Private _term As Common.Entities.IEquationTerm
    ''' <summary>
    ''' Constructors, ResolveAllReferences and Detach assign this field directly rather than through
    ''' the undoable setter, so those paths create no undo entry and raise no change event.
    ''' </summary>
    Private WithEvents myFunc As DRANONO.Function
    Private WithEvents myCutset As DRANONO.Cutset
    ''' <summary>
    ''' Stays Nothing for instances built from scratch; only Deserialize and the copy constructor
    ''' create it.
    ''' </summary>
    Private _resDat As ResolveData
    Private _op As OperationType
    Private _qty As Integer

#End Region

#Region "Events"

#Region "function equation modification"

    Public Event ChangingFunction As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of [Function]))
    Public Event AfterChangingFunction As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of [Function]))
    Public Event ChangedFunction As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifiedValueWithUndoEventArgs(Of [Function]))
    Public Event ChangeFunctionCanceled As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyValueCanceledEventArgs(Of [Function]))

    Public Property [Function] As DRANONO.Function
        Get
            Return myFunc
        End Get
        Set(value As DRANONO.Function)
            Dim currStr As String = "<None>"
            If (myFunc IsNot Nothing) Then currStr = myFunc.StringID
            Dim newStr As String = "<None>"
            If (value IsNot Nothing) Then newStr = value.StringID
            ' The undo description names the old and new function by StringID, using "<None>" for
            ' Nothing, e.g. from "<None>" to "F1" on the first assignment.
            Me.Function(New UndoPack("Change of affected function for equation modification  from """ & currStr & """ to """ & newStr & """")) = value
        End Set
    End Property
    ''' <summary>
    ''' Callers pass their own IUndoPack to fold this change into a larger undoable action, as the
    ''' event handlers below do with the pack they receive.
    ''' </summary>
    Public WriteOnly Property [Function](undos As IUndoPack) As [Function]
        Set(value As [Function])
            ' Of the undoable properties here, only this one gives UndoManager a setter delegate
            ' (SetMyFunction); the others hand over their backing field.
            UndoManager.ExecuteUndoablePropertyChange(Of EquationModification, [Function])(Me, StringID, "Function",
                                                                                        myFunc, value,
                                                                                        Sub(f) SetMyFunction(f),
                                                                                        ChangingFunctionEvent, AfterChangingFunctionEvent, ChangedFunctionEvent, ChangeFunctionCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s), FUNCTION_PROP, "Function change", "", undos)
        End Set
    End Property

#End Region

#Region "operation equation modification"

    Public Event ChangingOperation As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of OperationType))
    Public Event AfterChangingOperation As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of OperationType))
    Public Event ChangedOperation As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifiedValueWithUndoEventArgs(Of OperationType))
    Public Event ChangeOperationCanceled As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyValueCanceledEventArgs(Of OperationType))

    Public Property Operation As OperationType
        Get
            Return _op
        End Get
        Set(value As OperationType)
            ' Enum ToString yields the member name, so the undo description reads, for example,
            ' from "Add" to "Remove".
            Me.Operation(New UndoPack("Change of operation type for equation modification from """ & _op.ToString & """ to """ & value.ToString & """")) = value
        End Set
    End Property
    Public WriteOnly Property Operation(undos As IUndoPack) As OperationType
        Set(value As OperationType)
            UndoManager.ExecuteUndoablePropertyChange(Of EquationModification, OperationType)(Me, StringID, "Operation",
                                                                                              _op, value,
                                                                                              ChangingOperationEvent, AfterChangingOperationEvent, ChangedOperationEvent,
                                                                                              ChangeOperationCanceledEvent,
                                                                                              Sub(s) RaisePropertyChanged(s), OPERATION_PROP,
                                                                                              "Operation change", "", undos)
        End Set
    End Property

#End Region

#Region "component equation modification"

    Public Event ChangingEquationTerm As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Common.Entities.IEquationTerm))
    Public Event AfterChangingEquationTerm As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Common.Entities.IEquationTerm))
    Public Event ChangedEquationTerm As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifiedValueWithUndoEventArgs(Of Common.Entities.IEquationTerm))
    Public Event ChangeEquationTermCanceled As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyValueCanceledEventArgs(Of Common.Entities.IEquationTerm))

    Public Property EquationTerm As Common.Entities.IEquationTerm
        Get
            Return _term
        End Get
        Set(value As Common.Entities.IEquationTerm)
            Dim currStr As String = "<None>"
            If (_term IsNot Nothing) Then currStr = _term.StringID
            Dim newStr As String = "<None>"
            If (value IsNot Nothing) Then newStr = value.StringID
            ' Same "<None>" fallback as Function, so a null term on either side still gives a
            ' readable undo description.
            Me.EquationTerm(New UndoPack("Change of component for equation modification from """ & currStr & """ to """ & newStr & """")) = value
        End Set
    End Property
    Public WriteOnly Property EquationTerm(undos As IUndoPack) As Common.Entities.IEquationTerm
        Set(value As Common.Entities.IEquationTerm)
            UndoManager.ExecuteUndoablePropertyChange(Of EquationModification, Common.Entities.IEquationTerm)(Me,
                                                                                                            StringID, "EquationTerm",
                                                                                                            _term, value,
                                                                                                            ChangingEquationTermEvent, AfterChangingEquationTermEvent, ChangedEquationTermEvent,
                                                                                                            ChangeEquationTermCanceledEvent,
                                                                                                            Sub(s) RaisePropertyChanged(s), EQ_TERM_PROP,
                                                                                                            "Equation term change", "", undos)
        End Set
    End Property

#End Region

#Region "quantity equation modification"

    Public Event ChangingQuantity As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Integer))
    Public Event AfterChangingQuantity As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Integer))
    Public Event ChangedQuantity As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifiedValueWithUndoEventArgs(Of Integer))
    Public Event ChangeQuantityCanceled As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyValueCanceledEventArgs(Of Integer))

    Public Property Quantity As Integer
        Get
            Return _qty
        End Get
        Set(value As Integer)
            Me.Quantity(New UndoPack("Change of quantity for equation modification from """ & _qty & """ to """ & value & """")) = value
        End Set
    End Property
    Public WriteOnly Property Quantity(undos As IUndoPack) As Integer
        Set(value As Integer)
            ' ChangingQuantity is handled by me_ChangingQuantity, which can cancel this change
            ' before it is applied.
            UndoManager.ExecuteUndoablePropertyChange(Of EquationModification, Integer)(Me, StringID, "Quantity",
                                                                                        _qty, value, ChangingQuantityEvent, AfterChangingQuantityEvent, ChangedQuantityEvent, ChangeQuantityCanceledEvent,
                                                                                        Sub(s) RaisePropertyChanged(s), QUANTITY_PROP, "Quantity change", "", undos)
        End Set
    End Property

#End Region

#Region "cutset equation modification"

    Public Event ChangingCutset As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Cutset))
    Public Event AfterChangingCutset As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyingValueEventArgs(Of Cutset))
    Public Event ChangedCutset As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifiedValueWithUndoEventArgs(Of Cutset))
    Public Event ChangeCutsetCanceled As Common.Events.UtilFuncs.EventHandler(Of EquationModification, ModifyValueCanceledEventArgs(Of Cutset))

    Public Property Cutset As Cutset
        Get
            Return myCutset
        End Get
        Set(value As Cutset)
            Dim currStr As String = "<None>"
            If (myCutset IsNot Nothing) Then currStr = myCutset.StringID
            Dim newStr As String = "<None>"
            If (value IsNot Nothing) Then newStr = value.StringID
            Me.Cutset(New UndoPack("Change of affected cutset for equation modification  from """ & currStr & """ to """ & newStr & """")) = value
        End Set
    End Property
    Public WriteOnly Property Cutset(undos As IUndoPack) As Cutset
        Set(value As Cutset)
            ' The cutset we are set to reference is wholly
            '  determined by the function we are set to reference.
            ' Therefore, to be directly referenced by the EquationModification
            '  class in this way is simply inadequate.
        End Set
    End Property

#End Region

#End Region

#Region "CheckXXX methods"

    ''' <summary>
    ''' Logs an error when no function is referenced; otherwise the log is returned without new
    ''' entries.
    ''' </summary>
    Public Overridable Function CheckFunction(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If (Me.Function Is Nothing) Then
            errLog.AddEntry(LogCategories.Error, "An equation modification must modify a specific function.")
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Only prepares the log and returns it; no condition on the operation is checked.
    ''' </summary>
    Public Overridable Function CheckOperation(Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

    ''' <summary>
    ''' Only prepares the log and returns it; a missing term is allowed, because it means the whole
    ''' cutset is targeted.
    ''' </summary>
    Public Overridable Function CheckEquationTerm(Optional errLog As Log = Nothing) As Log
        Return ValidateLog(errLog)
    End Function

    Public Overridable Function CheckQuantity(Optional errLog As Log = Nothing) As Log
        ' Checks the stored quantity by sending it through the same test that vets proposed
        ' quantities.
        Return TestQuantity(Me.Quantity, errLog)
    End Function

    ''' <summary>
    ''' Takes a candidate value rather than reading _qty, so a change can be judged before it
    ''' happens. With a term set, 0 or -2 logs an error and 3 passes; with no term, any value
    ''' passes, even a negative one.
    ''' </summary>
    Public Overridable Function TestQuantity(potential As Integer, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If (Me.EquationTerm IsNot Nothing) Then
            If (potential <= 0) Then
                errLog.AddEntry(LogCategories.Error, "An equation modification that alters a cutset must do so by adding or removing a positive number of terms.")
            End If
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Logs an error when no cutset is referenced, independently of whether a function is set.
    ''' </summary>
    Public Overridable Function CheckCutset(Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        If (Me.Cutset Is Nothing) Then
            errLog.AddEntry(LogCategories.Error, "An equation modification must modify a specific cutset of a specific function.")
        End If

        Return errLog
    End Function

#End Region

#Region "ICopyable and overridden methods"

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of EquationModification)(Me, "Name")
        End Get
    End Property

    ''' <summary>
    ''' The copy constructor records the source's references as GUIDs, so the clone must be resolved
    ''' against master lists before use.
    ''' </summary>
    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New EquationModification(Me, copyUID)
    End Function

    ''' <summary>
    ''' Same as Clone, except the new instance is bound to forFunc at once instead of sharing the
    ''' source's function.
    ''' </summary>
    Public Overridable Overloads Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As IEntity
        Return New EquationModification(Me, forFunc, copyUID)
    End Function

    Public Overrides Sub ResolveAllReferences()
        ' The parameterless base overload has no master lists to look GUIDs up in, so it refuses
        ' to run.
        Throw New ApplicationError("Cannot call the ResolveAllReferences method of the EquationModification class directly.  You must use the overload that accepts master lists from which to resolve entity references.")
    End Sub

    ' At present, all that we can do is resolve the function/cutset references
    Public Overridable Overloads Sub ResolveAllReferences(Of FuncT As [Function])(masterFuncList As IReadOnlyKeyedCollection(Of Guid, FuncT),
                                                                      Optional resolveFunc As Converter(Of Guid, Guid) = Nothing)
        ' Nothing is pending on an instance that was neither deserialized nor copied.
        If (_resDat Is Nothing) Then Return

        ' NullConverter is the mapping used when the caller supplies no converter.
        If (resolveFunc Is Nothing) Then resolveFunc = AddressOf NullConverter(Of Guid, Guid)

        If (_resDat.FuncID <> Guid.Empty) Then
            ' We need to resolve the function reference.
            _resDat.FuncID = resolveFunc(_resDat.FuncID)
            Dim potentialFunc As FuncT = Nothing
            ' On a miss, FuncID keeps the mapped GUID and CutsetID is left as it was, so
            ' VerifyAllReferencesResolved later reports both.
            If (Not masterFuncList.TryGetItem(_resDat.FuncID, potentialFunc)) OrElse (potentialFunc Is Nothing) Then Return
            ' Assigned directly, so resolving produces no undo entry and raises no ChangedFunction
            ' event.
            myFunc = potentialFunc
            _resDat.FuncID = Guid.Empty
            ' The cutset GUID is mapped through the resolved function's ResolveID rather than
            ' resolveFunc, and only once the function has been found.
            _resDat.CutsetID = myFunc.ResolveID(_resDat.CutsetID)
        End If
    End Sub

    ''' <summary>
    ''' Returns True when there is nothing to resolve or when a term was found, and False when the
    ''' term GUID is empty, missing from the list, or maps to a null item.
    ''' </summary>
    Public Overridable Function ResolveTermReference(Of EqT As IEquationTerm)(masterTermList As IReadOnlyKeyedCollection(Of Guid, EqT),
                                                                                      Optional resolveFunc As Converter(Of Guid, Guid) = Nothing) As Boolean
        If (_resDat Is Nothing) Then Return True

        ' A term that is already set takes precedence, and any pending term GUID is discarded.
        If (_term IsNot Nothing) Then
            _resDat.TermID = Guid.Empty
            Return True
        End If

        If (resolveFunc Is Nothing) Then resolveFunc = AddressOf NullConverter(Of Guid, Guid)

        _resDat.TermID = resolveFunc(_resDat.TermID)

        ' A modification with no term GUID falls to the Else branch and returns False, even though
        ' nothing is missing.
        If (_resDat.TermID <> Guid.Empty) Then
            Dim potential As EqT = Nothing
            Dim haveTerm As Boolean = masterTermList.TryGetItem(_resDat.TermID, potential)
            If (Not haveTerm) Then
                Return False
            Else
                _term = potential
                ' Assigning Nothing to a Guid gives Guid.Empty, which marks the term as resolved.
                _resDat.TermID = Nothing
                ' A key that maps to a null item still counts as found, so TermID is cleared,
                ' _term stays Nothing and the result is False.
                Return (_term IsNot Nothing)
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Adds one error per GUID still left in ResolveData; an instance with no ResolveData adds
    ''' nothing beyond the base checks.
    ''' </summary>
    Public Overrides Function VerifyAllReferencesResolved(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyAllReferencesResolved(errLog)

        If _resDat Is Nothing Then Return errLog

        If (_resDat.CutsetID <> Guid.Empty) Then
            errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " was unable to  resolve a reference to a cutset with id """ & _
                _resDat.CutsetID.ToString & """.")
        End If
        If (_resDat.FuncID <> Guid.Empty) Then
            errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " was unable to  resolve a reference to a function with id """ & _
                _resDat.FuncID.ToString & """.")
        End If
        If (_resDat.TermID <> Guid.Empty) Then
            errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " was unable to  resolve a reference to a cutset term with id """ & _
                _resDat.TermID.ToString & """.")
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' Compares two modifications of the same cutset. Both lacking a term is an error; one removing
    ''' the whole cutset while the other alters it is a warning; both using the same term instance
    ''' is an error.
    ''' </summary>
    Public Overridable Function TestForConflict(withOther As EquationModification, Optional errLog As Log = Nothing) As Log
        ValidateLog(errLog)

        ' Only two references to the very same cutset instance can conflict; different cutsets, or
        ' both missing, return with no new entries.
        If (Not Object.ReferenceEquals(Me.Cutset, withOther.Cutset)) Then Return errLog

        If (Me.Cutset Is Nothing) Then Return errLog
        ' Now Me.Cutset AndAlso withOther.Cutset are equal and actual values (not null references).

        If ((Me.EquationTerm Is Nothing) AndAlso (withOther.EquationTerm Is Nothing)) Then
            errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " and " & withOther.GetTypeAndIDString & " are adding/removing the same cutset.  This is a conflict.")
        End If

        If ((Me.EquationTerm Is Nothing) OrElse (withOther.EquationTerm Is Nothing)) Then
            ' At least one has it Nothing.
            Dim simpleMod As EquationModification = If(Me.EquationTerm Is Nothing, withOther, Me)
            Dim complexMod As EquationModification = If(simpleMod Is Me, withOther, Me)
            If (complexMod.Operation = OperationType.[Remove]) Then
                errLog.AddEntry(LogCategories.Warning, FirstCharUpper(simpleMod.GetTypeAndIDString) & " is altering " & simpleMod.Cutset.GetTypeAndIDString & " which is being removed by " _
                                & complexMod.GetTypeAndIDString & ".  This generally does not make sense.")
            End If
        Else
            ' Reference identity is used here, so two distinct term objects that are otherwise
            ' equal do not conflict.
            If (Me.EquationTerm Is withOther.EquationTerm) Then
                errLog.AddEntry(LogCategories.Error, FirstCharUpper(GetTypeAndIDString) & " is altering " & Me.Cutset.GetTypeAndIDString &
                                " via equation term """ & Me.EquationTerm.StringID & """ as is " &
                                withOther.GetTypeAndIDString & ". Please combine these into a single modification.")
            End If
        End If

        Return errLog
    End Function

    ''' <summary>
    ''' All checks write into the log returned by the base check, so every problem found is reported
    ''' together rather than stopping at the first one.
    ''' </summary>
    Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
        errLog = MyBase.VerifyUsability(errLog)

        CheckFunction(errLog)
        CheckCutset(errLog)
        CheckEquationTerm(errLog)
        CheckQuantity(errLog)
        CheckOperation(errLog)

        Return errLog
    End Function

    Public Overrides Sub Detach()
        ' Assigning Nothing to a WithEvents field also releases any event handlers attached
        ' through it, before the base class detaches.
        myFunc = Nothing
        myCutset = Nothing

        MyBase.Detach()
    End Sub

    ''' <summary>
    ''' Falls back to the = operator, which compares referenced entities by GUID.
    ''' </summary>
    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Me Then Return True

        Dim em As EquationModification = TryCast(obj, EquationModification)
        If (em Is Nothing) Then Return False

        Return (Me = em)
    End Function

    ''' <summary>
    ''' Referenced function, cutset and term are matched through idMap, so copies whose GUIDs were
    ''' remapped can still compare equal.
    ''' </summary>
    Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
        If (other Is Me) Then Return True
        If (Not MyBase.Equals(other, idMap)) Then Return False

        Dim eq As EquationModification = TryCast(other, EquationModification)
        If (eq Is Nothing) Then Return False
        ' Quantity and operation are compared first, since they are the cheapest fields to check.
        If (_qty <> eq._qty) OrElse (_op <> eq._op) Then Return False
        If (Not Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of [Function])(Me.myFunc, eq.myFunc, idMap)) Then Return False
        If (Not Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of Cutset)(Me.myCutset, eq.myCutset, idMap)) Then Return False
        If (Not Common.Entities.UtilFuncs.IDMapEqualsMaybeNull(Of IEquationTerm)(Me._term, eq._term, idMap)) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Ignores GUIDs: two missing references count as equal, and references that are present are
    ''' compared through their own NonGUIDEquals.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
        If (other Is Me) Then Return True

        If (Not MyBase.NonGUIDEquals(other)) Then Return False

        Dim eq As EquationModification = TryCast(other, EquationModification)
        If (eq Is Nothing) Then Return False
        If (_qty <> eq._qty) OrElse (_op <> eq._op) Then Return False
        If (_term Is Nothing) Then
            If (eq._term IsNot Nothing) Then Return False
        Else
            If (Not _term.NonGUIDEquals(eq._term)) Then Return False
        End If
        If (myCutset Is Nothing) Then
            If (eq.myCutset IsNot Nothing) Then Return False
        Else
            If (Not myCutset.NonGUIDEquals(eq.myCutset)) Then Return False
        End If
        If (myFunc Is Nothing) Then
            If (eq.myFunc IsNot Nothing) Then Return False
        Else
            If (Not myFunc.NonGUIDEquals(eq.myFunc)) Then Return False
        End If

        Return True
    End Function

    Public Overloads Shared Operator =(o1 As EquationModification, o2 As EquationModification) As Boolean
        If (o1 Is o2) Then Return True
        ' The base Entity comparison runs first; only after it matches are quantity, operation and
        ' the referenced GUIDs compared.
        If (Not (CType(o1, Entity) = CType(o2, Entity))) Then Return False

        If (o1._qty <> o2._qty) OrElse (o1._op <> o2._op) Then Return False

        ' A missing reference leaves its Guid at its default Guid.Empty, so two modifications both
        ' lacking a term compare equal on this field.
        Dim term1, term2 As Guid
        If (o1._term IsNot Nothing) Then term1 = o1._term.GUID
        If (o2._term IsNot Nothing) Then term2 = o2._term.GUID

        If (term1 <> term2) Then Return False

        Dim cutset1, cutset2 As Guid
        If (o1.myCutset IsNot Nothing) Then cutset1 = o1.myCutset.GUID
        If (o2.myCutset IsNot Nothing) Then cutset2 = o2.myCutset.GUID

        If (cutset1 <> cutset2) Then Return False

        Dim func1, func2 As Guid
        If (o1.myFunc IsNot Nothing) Then func1 = o1.myFunc.GUID
        If (o2.myFunc IsNot Nothing) Then func2 = o2.myFunc.GUID


        ' Don't need this check for valid GUIDs in both as term and cutset test above should cover this.
        Return (func1 = func2)
    End Operator

    Public Overloads Shared Operator <>(o1 As EquationModification, o2 As EquationModification) As Boolean
        Return Not (o1 = o2)
    End Operator

#End Region

#Region "To/From Archive"

    ''' <summary>
    ''' References are stored as GUIDs only; Deserialize reads them back into ResolveData for later
    ''' resolution.
    ''' </summary>
    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        into.AddSByte("Operation", CSByte(_op))
        into.AddInt32("Quantity", _qty)

        ' Write out GUID references for each of the affected functions, terms, cutsets
        Dim func As Guid
        ' A missing reference is written as Guid.Empty, which ResolveData treats as nothing to
        ' resolve.
        If (Me.Function IsNot Nothing) Then func = Me.Function.GUID
        Dim term As Guid
        If (Me.EquationTerm IsNot Nothing) Then term = Me.EquationTerm.GUID
        Dim cutset As Guid
        If (Me.myCutset IsNot Nothing) Then cutset = Me.myCutset.GUID

        into.AddGuid("FunctionID", func)
        into.AddGuid("CutsetID", cutset)
        into.AddGuid("TermID", term)

        Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode, forAppVersion As Version, Optional errLog As Log = Nothing) As Log
        ' Existing data is cleared before the base class and this class read their fields, so no
        ' stale value survives a reload.
        ClearAllData()

        errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

        _qty = ExtractInt32(from, "Quantity", Me.StringID)
        _op = CType(ExtractSByte(from, "Operation", Me.StringID), OperationType)

        ' A fresh ResolveData replaces any earlier one, and function, cutset and term stay unset
        ' until the resolve methods run.
        _resDat = New ResolveData()

        _resDat.FuncID = ExtractGuid(from, "FunctionID", Me.StringID)
        _resDat.CutsetID = ExtractGuid(from, "CutsetID", Me.StringID)
        _resDat.TermID = ExtractGuid(from, "TermID", Me.StringID)

        Return errLog
    End Function

#End Region

#Region "event handlers"

    Private Sub me_ChangedFunction(who As EquationModification, args As ModifiedValueWithUndoEventArgs(Of [Function])) Handles Me.ChangedFunction
        ' Reassigning the same function instance does not trigger the cascade below.
        If (args.NewValue Is args.OldValue) Then Return

        ' Reuses the function change's undo pack, so one undo reverts both changes together.
        Cutset(args.UndoPack) = Nothing
    End Sub

    Private Sub me_ChangedCutset(who As EquationModification, args As ModifiedValueWithUndoEventArgs(Of Cutset)) Handles Me.ChangedCutset
        If (args.NewValue Is args.OldValue) Then Return

        ' With no term there is nothing that a new cutset could invalidate.
        If (_term Is Nothing) Then Return

        ' The term is cleared when the cutset is removed or when the new cutset does not contain
        ' the term, again inside the same undo pack.
        If (args.NewValue Is Nothing) OrElse (Not args.NewValue.ContainsTerm(_term)) Then
            Me.EquationTerm(args.UndoPack) = Nothing
        End If
    End Sub

    Private Sub me_ChangingQuantity(who As EquationModification, args As ModifyingValueEventArgs(Of Integer)) Handles Me.ChangingQuantity
        ' Cancels the pending change whenever TestQuantity logs an error for the proposed value.
        ' For example, setting 0 while a term is referenced is rejected.
        args.CancelIfErrors(Me.TestQuantity(args.NewValue)) ' Don't think we need to pass errLog here.
    End Sub

#End Region

    ''' <summary>
    ''' This is the setter delegate that UndoManager uses when it applies or reverts a function
    ''' change.
    ''' </summary>
    Private Sub SetMyFunction(toFunc As [Function])
        myFunc = toFunc
    End Sub

#Region "Ctors"

    Public Sub New()
        Me.New(String.Empty)
    End Sub

    ''' <summary>
    ''' Fields are assigned directly, so construction records no undo entries and raises no change
    ''' events.
    ''' </summary>
    Public Sub New(name As String,
                   Optional cs As Cutset = Nothing,
                   Optional term As Common.Entities.IEquationTerm = Nothing,
                   Optional qty As Integer = 1,
                   Optional op As OperationType = OperationType.[Add])
        MyBase.New(name, True, True)

        _op = op
        _qty = qty
        If (cs IsNot Nothing) Then
            ' The function is taken from the cutset, so a modification built without a cutset has
            ' no function either.
            myFunc = cs.Function
        End If
        myCutset = cs
        _term = term

    End Sub

    Public Sub New(copy As EquationModification, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        _op = copy._op
        _qty = copy._qty

        ' References are kept as GUIDs rather than shared objects, so the copy must be resolved
        ' against master lists before use.
        _resDat = New ResolveData()

        If (copy.myFunc IsNot Nothing) Then _resDat.FuncID = copy.myFunc.GUID
        If (copy.myCutset IsNot Nothing) Then _resDat.CutsetID = copy.myCutset.GUID
        If (copy._term IsNot Nothing) Then _resDat.TermID = copy._term.GUID

    End Sub

    Public Sub New(copy As EquationModification, forFunc As [Function], Optional copyUID As Boolean = False)
        Me.New(copy, copyUID)

        ' Set after the copy constructor has already recorded the source's function GUID in
        ' ResolveData.
        myFunc = forFunc
    End Sub

#End Region

End Class
