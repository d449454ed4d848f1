Imports System.Reflection

Imports Common
Imports Common.Collections
Imports Common.Entities
Imports Common.Logging
Imports Common.Serialization
Imports Common.Databinding
Imports Common.Events
Imports Common.Exceptions
Imports Common.Identified
Imports Common.Reflection
Imports Common.Undoing
Imports Common.Util
Imports Common.Math
    
''' <summary>Implementation of a <see cref="Cutset"/> with only a single term.
''' </summary>
''' <remarks>This is usually used to hold simple component failures.</remarks>
<TypeName("simple cutset")>
Public Class SimpleCutset
  Inherits Cutset

#Region "Events"

  ''' <summary>Raised just before the <see cref="Term"/> is changed.</summary>
  ''' <remarks>Handlers can use the event arguments to view and modify the new value.  They can also cancel the event if
  ''' the action is not talking place while the function is in the constructing state.</remarks>
  Public Event ChangingTerm As EventHandler(Of SimpleCutset, ModifyingValueEventArgs(Of IEquationTerm))

  ''' <summary>Raised just after a the term has been changed through the <see cref="Term"/> property but before any
  ''' data bound control is updated.</summary>
  ''' <remarks>This event should never be canceled by any event handler.</remarks>
  Public Event AfterChangingTerm As EventHandler(Of SimpleCutset, ModifyingValueEventArgs(Of IEquationTerm))

  ''' <summary>Raised after the term is modified through the <see cref="Term"/> property and the change has been
  ''' applied (to all data bound UI elements as well).</summary>
  Public Event ChangedTerm As EventHandler(Of SimpleCutset, ModifiedValueWithUndoEventArgs(Of IEquationTerm))

  ''' <summary>Raised if an attempt to change the <see cref="Term"/> was canceled by an event handler.</summary>
  Public Event ChangeTermCanceled As EventHandler(Of SimpleCutset, ModifyValueCanceledEventArgs(Of IEquationTerm))
#End Region

#Region "Logging"
  Private Enum ERRS
    NULL_EQUATION_TERM
    TERM_CT_LT_1
    UNRESOLVED_TERMS
  End Enum

  ''' <summary>
  ''' Type.EmptyTypes picks the parameterless Term. Term also exists as an indexed default
  ''' property taking an undo pack, so a plain name lookup would be ambiguous.
  ''' </summary>
  Private Shared ReadOnly TERM_PROP As PropertyInfo = GetType(SimpleCutset).GetProperty("Term", Type.EmptyTypes)

  Private Shared ReadOnly LOGENTMGR As New LogEntryManager(Of Integer)(GetType(SimpleCutset), False)
  ''' <summary>
  ''' This fills one prototype per ERRS value before the class is first used.
  ''' </summary>
  Shared Sub New()
    LOGENTMGR.Prototype(ERRS.NULL_EQUATION_TERM) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                         "A simple cutset term must be a valid equation term.",
                                                                         "A simple cutset references an equation term which may be a component, another function, etc. depending" +
                                                                         " on the function in which the term is being used.  This error occurs when a simple cutset is referencing a " +
                                                                         "null equation term or if an attempt to assign a null equation term occurs.")


    LOGENTMGR.Prototype(ERRS.TERM_CT_LT_1) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                   "The term count of a simple term should be greater than or equal to 1.  Otherwise the term must be ignored in all calculations.",
                                                                   "Though a simple cutset references a single equation term type , it may reference multiple of that type.  The number " +
                                                                   " referenced should be at least 1.  It can be 0 if desired but that means effectively that the term will have no effect on " +
                                                                   "reliability calculations.")

    ' VerifyAllTermsResolved fills {0} with the type and ID string and {1} with the unresolved
    ' GUID, in that order.
    LOGENTMGR.Prototype(ERRS.UNRESOLVED_TERMS) = Logging.UtilFuncs.MakePrototype(LogCategories.Error,
                                                                       "{0} was unable to resolve its term with UID = {1}.",
                                                                       "Every simple cutset should reference a term.  If a term ID is stored but no such term can be found, this error occurs." +
                                                                       Environment.NewLine + Environment.NewLine +
                                                                       "If you get this error, then there is generally something wrong with the input file.  Manually editing input files can" +
                                                                       " lead to such errors.",
                                                                       "The type and name of the simple cutset.",
                                                                       "The GUID of the referenced term (which cannot be found).")

    LOGENTMGR.AssertEntityType(GetType(SimpleCutset))
  End Sub

  ''' <summary>
  ''' The base prototypes are added first, then this class's own.
  ''' </summary>
  Public Overrides Sub GetEntryPrototypes(into As List(Of LogEntryPrototype))
    MyBase.GetEntryPrototypes(into)
    into.AddRange(LOGENTMGR.AllPrototypes)
  End Sub

  ''' <summary>
  ''' This is Shadows because shared methods cannot be overridden. It registers the base Entity
  ''' entries and then this class's.
  ''' </summary>
  Public Shared Shadows Sub RegisterAllLogEntries(reg As LogEntryRegistry(Of Integer, String))
    Entity.RegisterAllLogEntries(Of String)(reg)
    LOGENTMGR.RegisterAllEntries(Of String)(reg)
  End Sub
#End Region

#Region "Construction"
  ''' <summary>Creates a new instance of the <see cref="SimpleCutset"/> class.</summary>
  Public Sub New(forFunc As [Function])
    Me.New(forFunc, String.Empty)
  End Sub

  ''' <summary>Creates a new instance of the <see cref="SimpleCutset"/> class.</summary>
  ''' <param name="forFunc">The function in which the simple cutset will be used.</param>
  ''' <param name="name">The cutset's name.  This is expected to be unique in the function's
  ''' local cutset list. (Checks are only run on debug configuration.)</param>
  ''' <param name="initTerm">The term to initialize the set with.  May be null indicating the need to set the term later.</param>
  ''' <param name="qty">The number of instances of <paramref name="initTerm"/> that are to appear in 
  ''' this cutset.  Presumably this is 1.</param>
  Public Sub New(forFunc As [Function], name As String,
                 Optional initTerm As IEquationTerm = Nothing, Optional qty As Integer = 1)
    ' TermApplicator is used instead of the Term setter, so no events, validation or undo
    ' entries occur during construction. A null term leaves TermSet empty, and qty is stored
    ' unchecked; 0 or negative values are only reported by CheckTermCount.
    MyBase.New(forFunc, name)
    TermApplicator(initTerm)
    _qty = qty
  End Sub

  ''' <summary>Creates a new instance of the <see cref="SimpleCutset"/> class.</summary>
  ''' <param name="forFunc">The function in which the simple cutset will be used.</param>
  ''' <param name="initTerm">The term to initialize the set with.  May be null indicating the need to set the term later.</param>
  Public Sub New(forFunc As [Function], initTerm As IEquationTerm)
    Me.New(forFunc, String.Empty, initTerm, 1)
  End Sub

  ''' <summary>Creates a new instance of the <see cref="SimpleCutset"/> class.</summary>
  ''' <param name="copy">The object being copied.</param>
  ''' <param name="copyUID">Determines if the copy receives the <paramref name="copy"/>'s UID.  True causes the copy
  ''' to get the same UID.  False causes the copy to receive a new, unique UID.</param>
  Public Sub New(copy As SimpleCutset, Optional copyUID As Boolean = False)
    ' The copy goes into the same function as the original, so its term is shared directly.
    Me.New(copy, copy.Function, copyUID)
  End Sub

  ''' <summary>Creates a new instance of the <see cref="SimpleCutset"/> class.</summary>
  ''' <param name="copy">The object being copied.</param>
  ''' <param name="forFunc">The function for which the cutset is being 
  ''' duplicated.</param>
  ''' <param name="copyUID">Determines if the copy receives the <paramref name="copy"/>'s UID.  True causes the copy
  ''' to get the same UID.  False causes the copy to receive a new, unique UID.</param>
  Public Sub New(copy As SimpleCutset, forFunc As [Function], Optional copyUID As Boolean = False)
    ' The count is copied in every case. The term object is shared only when the copy stays in
    ' the same function. Otherwise just its GUID is kept in _toResolve and Term stays Nothing
    ' until ResolveTermReferences finds the matching term in the new function.
    MyBase.New(copy, forFunc, copyUID)
    _qty = copy._qty

    If myFunc Is copy.Function Then
      Me.TermApplicator(copy.Term)
    ElseIf copy.Term IsNot Nothing Then
      'bummer... the copy's function does not contain the copy's term
      _toResolve = copy.Term.GUID
    End If
  End Sub
#End Region

#Region "Properties"

#Region "Types"
  ''' <summary>Gets the name of the type of the cutset.
  ''' </summary>
  Public Overrides ReadOnly Property TypeName() As String
    Get
      Return Util.UtilFuncs.GetTypeName(Of SimpleCutset)(Me, "Name")
    End Get
  End Property

#End Region

#Region "Terms"
#Region "Term"
  Private _term As IEquationTerm

  ''' <summary>Gets/sets the term that is represented by this simple cutset..
  ''' </summary>
  ''' <remarks>This is the equation term that is associated with the cutset.
  ''' Changing the value of this property causes any terms associated with the cutset to be removed.  Thus
  ''' non-simple cutsets are cleared.</remarks>
  Public Property Term As IEquationTerm
    Get
      Return _term
    End Get
    Set(value As IEquationTerm)
      ' Assigning the current term again creates no undo entry and raises no events.
      If value Is _term Then Return

      ' The StringIDs, or "<None>" for no term, only label the undo entry.
      Dim oldVal As String = "<None>"
      If _term IsNot Nothing Then oldVal = _term.StringID

      Dim newVal As String = "<None>"
      If value IsNot Nothing Then newVal = value.StringID
      Term(BuildChangeUndoPack("term", Me, oldVal, newVal)) = value
    End Set
  End Property

  ''' <summary>Gets/sets the [component specified] <see cref="Term"/>.
  ''' </summary>
  Public WriteOnly Property Term(undos As IUndoPack) As IEquationTerm
    Set
      ' This check is repeated because the indexed setter can be called directly with a caller's
      ' undo pack.
      If value Is _term Then Return
      ' The event arguments are the delegate fields behind the Term events and are Nothing when
      ' no handler is attached. TermApplicator applies every value so TermSet stays in step with
      ' Term.
      UndoManager.ExecuteUndoablePropertyChange(Me, "Term", _term, value,
                                                Sub(t) TermApplicator(t),
                                                ChangingTermEvent, AfterChangingTermEvent,
                                                ChangedTermEvent, ChangeTermCanceledEvent,
                                                Sub(s) RaisePropertyChanged(s),
                                                TERM_PROP, "Term change", String.Empty, undos,
                                                Util.UtilFuncs.FalseEqualsTester(Of IEquationTerm).INSTANCE, True)
    End Set
  End Property

  ''' <summary>Collection of all the terms in the cutset.</summary>
  Private ReadOnly _termLst As New UIDKeyedCollection(Of IEquationTerm)

  ''' <summary>Gets the collection of terms (which will certainly consist of at most one term) that are
  ''' referenced by this cutset.</summary>
  Public Overrides ReadOnly Property TermSet As IReadOnlyKeyedCollection(Of System.Guid, IEquationTerm)
    Get
      ' This is exposed read-only and holds at most one item, because TermApplicator clears it
      ' before adding.
      Return _termLst
    End Get
  End Property

  ''' <summary>Verifies that the current setting of <see cref="Term"/> is valid and writes any appropriate <see cref="LogEntry">log entries</see>
  ''' if it is not.</summary>
  ''' <param name="errLog">The log that error messages will be written to.  May not be nothing.
  ''' Infos and warnings may be written as well but such entries are typically ignored. </param>
  ''' <returns>A <see cref="Log"/> containing all <see cref="LogEntry">LogEntries</see> of severity
  ''' <see cref="LogEntrySeverity.ERR"/> or higher that were added during the execution of this method.
  ''' If a log was passed to the method then this value will be the same log object.  If no log was passed,
  ''' then this will be newly created log or it will be nothing if no entries were added.</returns>
  ''' <remarks>This calls <see cref="TestTerm(IEquationTerm, Log)"/> using <see cref="Term"/> as <see cref="TermT">TermT</see>.</remarks>
  Public Overridable Function CheckTerm(Optional errLog As Log = Nothing) As Log
    Return TestTerm(Me.Term, errLog)
  End Function

  ''' <summary>Verifies that <paramref name="potential"/> is a valid term for use in the cutset and
  ''' writes any appropriate <see cref="LogEntry">log entries</see> 
  ''' if it is not.</summary>
  ''' <param name="potential">The potential term that is to be verified.</param>
  ''' <param name="errLog">The log that error messages will be written to.  May not be nothing.
  ''' Infos and warnings may be written as well but such entries are typically ignored. </param>
  ''' <returns>A <see cref="Log"/> containing all <see cref="LogEntry">LogEntries</see> of severity
  ''' <see cref="LogEntrySeverity.ERR"/> or higher that were added during the execution of this method.
  ''' If a log was passed to the method then this value will be the same log object.  If no log was passed,
  ''' then this will be newly created log or it will be nothing if no entries were added.</returns>
  Public Overridable Function TestTerm(potential As IEquationTerm, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Only a null term is rejected; any non-null term passes.
    If potential Is Nothing Then LOGENTMGR.AddEntryIf(ERRS.NULL_EQUATION_TERM, errLog, TMODriver.LogEntryRegistry)
    Return errLog
  End Function
#End Region

  ''' <summary>Checks if this simple cutset is a subset of another cutset.</summary>
  ''' <param name="other">The cutset that is tested to see if it has both <see cref="Term"/>s of this cutset.</param>
  ''' <returns>True if other has the <see cref="Term"/> of this cutset.</returns>
  Public Overrides Function IsSubsetOf(other As Cutset) As Boolean
    ' A cutset without a term is never a subset of anything.
    If _term Is Nothing Then Return False
    ' Membership is tested by the term's GUID, not by object reference, and the count is
    ' ignored. A count of 3 here is still a subset of a cutset holding the same term once.
    Return other.TermSet.ContainsKey(_term.GUID)
  End Function
#End Region

#Region "Term counts"
#Region "SimpleTermCount"

  ''' <summary>
  ''' The number of times the term appears; the constructor sets it to 1 by default.
  ''' </summary>
  Private _qty As Integer
  ''' <summary>Gets/sets the number of instances of the one and only term for this simple cutset.</summary>
  Public Overloads Property TermCount As Integer
    Get
      Return _qty
    End Get
    Set(value As Integer)
      ' This goes through the per-term TermCount with the current term, so it takes the same
      ' path as any other count change.
      TermCount(_term) = value
    End Set
  End Property

  ''' <summary>Gets/sets the [component specified] number of instances of the one and only term for this simple cutset.</summary>
  Public Overloads Property TermCount(undos As IUndoPack) As Integer
    Get
      Return _qty
    End Get
    Set(value As Integer)
      TermCount(_term, undos) = value
    End Set
  End Property

  ''' <summary>Returns the number of time a given term appeared in the cutset.</summary>
  ''' <param name="forTerm">The term for which the count is wanted.</param>
  ''' <returns>The number of times the term <paramref name="forTerm"/> appears in the cutset.</returns>
  Protected Overrides Property SimpleTermCount(forTerm As IEquationTerm) As Integer
    Get
      ' Both Nothing counts as a match, so the count of a cutset without a term can still be
      ' read.
      If forTerm Is Nothing And _term Is Nothing Then
        Return _qty
      ElseIf forTerm Is Nothing OrElse _term Is Nothing Then
        Return 0
      ElseIf Not _term.GUIDEquals(forTerm) Then
        Return 0
      Else
        Return _qty
      End If
    End Get
    Set(value As Integer)
      ' This throws unless forTerm has the same GUID as the current term, so only the count of
      ' the cutset's own term can be set.
      VerifyEquationTerm(forTerm, "set")
      _qty = value
    End Set
  End Property

  ''' <summary>Throws an <see cref="ApplicationError"/> if a given term is not the term of this cutset.</summary>
  ''' <param name="ofTerm">The term that is checked.</param>
  ''' <param name="op">The operation being attempted (used in the error message).</param>
  Private Sub VerifyEquationTerm(ofTerm As IEquationTerm, op As String)
    ' New Guid() is Guid.Empty, so a missing term on either side compares as the empty GUID and
    ' two missing terms match.
    Dim myID As New System.Guid()
    If _term IsNot Nothing Then myID = _term.GUID
    Dim otherID As New System.Guid()
    If ofTerm IsNot Nothing Then otherID = ofTerm.GUID
    If myID <> otherID Then Throw New ApplicationError("Attempt to " & op & " the term count of a term with ID """ &
                                                       otherID.ToString() & """ that is not the term known to " &
                                                       GetTypeAndIDString() & ".")
  End Sub

  ''' <summary>Checks to see if one of the terms in the cutset matches a given GUID.</summary>
  ''' <param name="termID">The <see cref="Identified.[GUID]">GUID</see> of the term looked for.</param>
  ''' <returns>True if the term could be found in the cutset.  False, otherwise.</returns>
  Public Overrides Function ContainsTerm(termID As System.Guid) As Boolean
    If _term Is Nothing Then
      Return False
    Else
      Return _term.GUID = termID
    End If
  End Function

  ''' <summary>Finds a term within the cutset with a given <see cref="Identified.[GUID]">GUID</see>.</summary>
  ''' <param name="termID">The <see cref="Identified.[GUID]">GUID</see> of the term being
  ''' searched for.</param>
  ''' <param name="throwIfNotFound">True causes an <see cref="ArgumentException"/> to be thrown if
  ''' the term cannot be found in the cutset.  False (the default) causes nothing to be thrown.</param>
  ''' <returns>The term with the given ID or nothing if no term with the given <paramref name="termID"/>
  ''' is found and <paramref name="throwIfNotFound"/> is False.</returns>
  Public Overrides Function FindTerm(termID As System.Guid, Optional throwIfNotFound As Boolean = False) As IEquationTerm
    ' With no term, Nothing is returned even when throwIfNotFound is True.
    If _term Is Nothing Then
      Return Nothing
    ElseIf _term.GUID = termID Then
      Return _term
    End If

    If throwIfNotFound Then Throw New ArgumentException("A term with GUID """ & termID.ToString() &
                                                        """ was not found in " & GetTypeAndIDString() & " of " &
                                                        Me.Function.GetTypeAndIDString() & ".")
    Return Nothing
  End Function

  ''' <summary>
  ''' Count changes that TestTermCount logs as errors are cancelled before they are applied.
  ''' </summary>
  Private Sub me_ChangingTermCount(who As Cutset, args As ModifyingDependentValueEventArgs(Of IEquationTerm, Integer)) _
  Handles Me.ChangingTermCount
    args.CancelIfErrors(TestTermCount(args.NewValue))
  End Sub

#End Region

  ''' <summary>Verifies that <see cref="TermCount"/> is valid and writes any appropriate <see cref="LogEntry">log entries</see>
  ''' if it is not.</summary>
  ''' <param name="errLog">The log that error messages will be written to.  May not be nothing.
  ''' Infos and warnings may be written as well but such entries are typically ignored. </param>
  ''' <returns>A <see cref="Log"/> containing all <see cref="LogEntry">LogEntries</see> of severity
  ''' <see cref="LogEntrySeverity.ERR"/> or higher that were added during the execution of this method.
  ''' If a log was passed to the method then this value will be the same log object.  If no log was passed,
  ''' then this will be newly created log or it will be nothing if no entries were added.</returns>
  ''' <remarks>This calls <see cref="TestTermCount(Integer, Log)"/> using <see cref="TermCount"/> as <paramref name="potential"/>.</remarks>
  Public Overridable Function CheckTermCount(Optional errLog As Log = Nothing) As Log
    Return TestTermCount(TermCount, errLog)
  End Function

  ''' <summary>Verifies that <paramref name="potential"/> is a valid value for use in the cutset and
  ''' writes any appropriate <see cref="LogEntry">log entries</see> 
  ''' if it is not.</summary>
  ''' <param name="potential">The potential value that is to be verified.</param>
  ''' <param name="errLog">The log that error messages will be written to.  May not be nothing.
  ''' Infos and warnings may be written as well but such entries are typically ignored. </param>
  ''' <returns>A <see cref="Log"/> containing all <see cref="LogEntry">LogEntries</see> of severity
  ''' <see cref="LogEntrySeverity.ERR"/> or higher that were added during the execution of this method.
  ''' If a log was passed to the method then this value will be the same log object.  If no log was passed,
  ''' then this will be newly created log or it will be nothing if no entries were added.</returns>
  Public Overridable Function TestTermCount(potential As Integer, Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' Zero is logged as well as negative counts.
    If potential <= 0 Then LOGENTMGR.AddEntryIf(ERRS.TERM_CT_LT_1, errLog, TMODriver.LogEntryRegistry)
    Return errLog
  End Function
#End Region

#End Region

#Region "Cloning"
#Region "Entity Clones"
  ''' <summary>Creates a non-strict clone of the <c>SimpleCutset</c>.</summary>
  ''' <param name="copyUID">Determines if the clone receives the 
  ''' <paramref name="copyUID">original</paramref>'s UID.  True causes the clone
  ''' to get the same UID.  False causes the clone to receive a new, unique UID.</param>
  ''' <returns>A new <c>SimpleCutset</c> instance which is a clone of the original.
  ''' </returns>
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As Entities.IEntity
    ' The clone stays in the same function, so the term reference is shared and nothing needs
    ' resolving.
    Return New SimpleCutset(Me, copyUID)
  End Function

  ''' <summary>Creates a non-strict clone of the <c>SimpleCutset</c> for a given
  ''' <see cref="Cutset.Function">Function</see>.</summary>
  ''' <param name="forFunc">The <see cref="Function"/> to be used in the new instance.</param>
  ''' <param name="copyUID">Determines if the clone receives the 
  ''' <paramref name="copyUID">original</paramref>'s UID.  True causes the clone
  ''' to get the same UID.  False causes the clone to receive a new, unique UID.</param>
  ''' <returns>A new <c>SimpleCutset</c> instance which is a clone of the 
  ''' original except that it belongs to the given <see cref="Function"/>.</returns>
  Public Overrides Function Clone(forFunc As [Function], Optional copyUID As Boolean = False) As Cutset
    ' For another function, the term is held only as a GUID until ResolveTermReferences runs.
    Return New SimpleCutset(Me, forFunc, copyUID)
  End Function
#End Region

#End Region

#Region "Usability"
  ''' <summary>Verifies that <see cref="Term"/> has been set and writes a log entry
  ''' (<see cref="ERRS.UNRESOLVED_TERMS"/>) if it is not.</summary>
  ''' <param name="errLog">The log that error messages will be written to.  May not be nothing.
  ''' Infos and warnings may be written as well but such entries are typically ignored.</param>
  ''' <returns>A <see cref="Log"/> containing all <see cref="LogEntry">LogEntries</see> of severity
  ''' <see cref="LogEntrySeverity.ERR"/> or higher that were added during the execution of this method.
  ''' If a log was passed to the method then this value will be the same log object.  If no log was passed,
  ''' then this will be newly created log or it will be nothing if no entries were added.</returns>
  Public Overrides Function VerifyAllTermsResolved(Optional errLog As Log = Nothing) As Log
    ValidateLog(errLog)
    ' A non-empty GUID means a reference was copied or loaded but no matching term has been
    ' found yet. A cutset that simply has no term keeps Guid.Empty and is not reported here.
    If _toResolve <> System.Guid.Empty Then
      LOGENTMGR.AddEntryIf(ERRS.UNRESOLVED_TERMS, errLog, TMODriver.LogEntryRegistry,
                           Util.UtilFuncs.FirstCharUpper(GetTypeAndIDString()),
                           _toResolve.ToString())
    End If
    Return errLog
  End Function

  ''' <summary>Checks if the <see cref="Cutset"/> appears to be usable (i.e. legal).</summary>
  ''' <param name="errLog">A log to which error messages will be written if the cutset is not usable.</param>
  ''' <returns>A log containing all error messages generated.
  ''' If errLog is not nothing, then the same object is returned.</returns>
  ''' <remarks>As a minimal check, the default implementation in <see cref="Cutset"/> simply
  ''' verifies that <see cref="Term"/> is not nothing.  To perform more sophisticated tests, this
  ''' method should be overridden.  When doing so, if the base implementation returns an object of
  ''' severity <see cref="LogEntrySeverity.ERR"/> or higher, then the derived version should generally return
  ''' that error.  This will preclude the derived method from doing more intense chacks but is
  ''' generally desired because any more intense checks generally are likely to throw errors
  ''' if <see cref="Term"/> is nothing.</remarks>
  Public Overrides Function VerifyUsability(Optional errLog As Log = Nothing) As Log
    ' The base result is taken first so the returned log is the one the term and count checks
    ' then write into. Both checks run even if the base logged errors.
    errLog = MyBase.VerifyUsability(errLog)
    Me.CheckTerm(errLog)
    Me.CheckTermCount(errLog)
    Return errLog
  End Function

  ''' <summary>
  ''' Guid.Empty means no term reference is waiting to be resolved.
  ''' </summary>
  Private _toResolve As New System.Guid

  ''' <summary>
  ''' Any change made through the Term property resets the count to 1. The previous count goes
  ''' into the same undo pack as the term change, so one undo restores both. For example, term A
  ''' with count 3 changed to term B gives count 1, and undoing brings back A with 3.
  ''' </summary>
  Private Sub me_ChangedTerm(who As SimpleCutset, args As ModifiedValueWithUndoEventArgs(Of IEquationTerm)) Handles Me.ChangedTerm
    Dim oldTermCount As Integer = _qty
    _qty = 1
    args.UndoPack.Add(New UndoablePropertyChange(Me, Cutset.TERM_CT_PROP, oldTermCount, 0, args.OldValue))
  End Sub

  ''' <summary>
  ''' This is the only place _term is assigned. The list is cleared before adding, so TermSet
  ''' holds exactly the current term or nothing. It raises no events and leaves _qty and
  ''' _toResolve untouched.
  ''' </summary>
  Private Sub TermApplicator(newTerm As IEquationTerm)
    _term = newTerm
    _termLst.Clear()
    If _term IsNot Nothing Then _termLst.Add(_term)
  End Sub

''' <summary>This method attempts to resolve all references to <see cref="TermT">TermT</see>
''' objects with the corresponding object in <paramref name="terms"/> using UIDs to match
''' the terms.  If a match cannot be found then the reference is left alone.</summary>
''' <param name="terms">The collection of <see cref="TermT">TermT</see> objects that may be
''' referenced by the object.  This should never be nothing but may contain zero items.</param>
''' <param name="resolveFunc">A function that converts the UID of the object in the cloned
''' object to the UID of the object in its collection.  In general, if a lookup is wanted,
''' no resolve is done.  This parameter generally should just return the unaltered 
''' GUID.</param>
''' <remarks>The most common reason this will be called to do initialization after a clone operation
''' to resolve the references that were copied into the clone.  Generally in these cases, since
''' the GUID is copied from the original, <paramref name="resolveFunc"/> generally 
''' is <see cref="Util.UtilFuncs.NullConverter(Of T)">NullConverter</see>.  Derived classes that reference
''' objects that may be cloned into the same function in which the original exists must use a default value
''' for <paramref name="resolveFunc"/> that preserves current references.</remarks>
Public Overrides Sub ResolveTermReferences(Of TermT As IEquationTerm)(terms As IReadOnlyKeyedCollection(Of System.Guid, TermT),
                                                                     Optional resolveFunc As Converter(Of System.Guid, System.Guid) = Nothing)
  ' With nothing pending, the existing term is kept as is.
  If _toResolve = System.Guid.Empty Then Return
  ' The default maps each GUID to itself, so the stored GUID is looked up unchanged.
  If resolveFunc Is Nothing Then resolveFunc = AddressOf Util.UtilFuncs.NullConverter(Of System.Guid, System.Guid)

  Dim trm As TermT = Nothing
  ' With no match, _toResolve is kept so VerifyAllTermsResolved still reports it, and the
  ' current term is left as it was.
  If terms.TryGetItem(resolveFunc(_toResolve), trm) Then
    TermApplicator(trm)
    _toResolve = System.Guid.Empty
  End If
End Sub
#End Region

#Region "Equality testing"
  ''' <summary>Compares this instance with another object.</summary>
  ''' <param name="obj">The object tested for equality with this instance.</param>
  ''' <returns>True if obj is the same instance as this object.  False otherwise.</returns>
  Public Overrides Function Equals(obj As Object) As Boolean
    'NOTE: this is a reference type so the default implementation of Equals
    '      from Object is to compare object references.  Thus there is no real
    '      need to define this method.
    If obj Is Me Then Return True

    Dim lobj = TryCast(obj, SimpleCutset)
    ' This uses the = operator, which compares base entity equality, the count and the term GUID
    ' rather than only the reference.
    Return lobj IsNot Nothing AndAlso Me = lobj
  End Function

  ''' <summary>Tests if this entity is equal to another given 
  ''' <see cref="Entities.Entity">entity</see> assuming all GUIDs in this entity
  ''' have replacements given by a given GUID map.</summary>
  ''' <param name="other">The other entity that is tested to see if it is equal to this one.</param>
  ''' <param name="idMap">The map that translates GUIDs in this entity to the appropriate GUID
  ''' for comparison to those in <paramref name="other"/>.  This should not be nothing.  However,
  ''' if an ID is not provided by the map, then the ID is assumed to be the same for both 
  ''' objects.</param>
  ''' <returns>True if <paramref name="other"/> is equal to this entity.  False otherwise.</returns>
  ''' <remarks>This is a handy method for comparing two entities that may be identical except that
  ''' their owned objects (i.e. composition relationships) have different IDs.  Using a suitable
  ''' ID map, corresponding child objects can be tested for equality.</remarks>
  ''' <seealso cref="NonGUIDEquals"/>
  ''' <seealso cref="GetObjectValue"/>
  Public Overrides Function Equals(other As Entities.IEntity, idMap As Entities.GUIDMapManager) As Boolean
    If other Is Me Then Return True
    If Not MyBase.Equals(other, idMap) Then Return False

    Dim lOther = TryCast(other, SimpleCutset)
    If lOther Is Nothing Then Return False
    If Not _qty = lOther._qty Then Return False

    If Term Is Nothing AndAlso lOther.Term Is Nothing Then Return True
    If Term Is Nothing OrElse lOther.Term Is Nothing Then Return False

    ' idMap translates this term's GUID for comparison with the other term's raw GUID; an ID
    ' absent from the map is taken as unchanged.
    Return idMap(Term) = lOther.Term.GUID
  End Function

#Region "NonGUIDEquals"
  ''' <summary>Tests if this identified object is equal to another object
  ''' (not considering <see cref="Identified.[GUID]">GUID</see>s).</summary>
  ''' <param name="other">The other object to which this one is compared.</param>
  ''' <returns>True if <paramref name="other"/> has the same property values
  ''' (ignoring any <see cref="Identified.[GUID]">GUIDs</see>) as this one has.  False otherwise.</returns>
  Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
    If other Is Me Then Return True
    If Not MyBase.NonGUIDEquals(other) Then Return False

    Dim lOther = TryCast(other, SimpleCutset)
    If lOther Is Nothing Then Return False
    If Not _qty = lOther._qty Then Return False

    If _term Is Nothing AndAlso lOther._term Is Nothing Then Return True
    If _term Is Nothing OrElse lOther._term Is Nothing Then Return False

    ' The terms are compared by content with GUIDs ignored, so matching cutsets in separate
    ' models can compare equal.
    Return _term.NonGUIDEquals(lOther._term)
  End Function
#End Region

  ''' <summary>Tests to see if two objects are equal using call to <see cref="IUniquelyIdentified.GUIDEquals"/>.</summary>
  ''' <param name="o1">The first object to test.</param>
  ''' <param name="o2">The second object to test.</param>
  ''' <returns>True if the two objects are equal. False otherwise.</returns>
  ''' <remarks>This should be consistent with 
  ''' <see cref="ISettable(Of T).Equals">ISettable(Of SimpleCutset).Equals</see> in derived classes.</remarks>
  Public Shared Operator =(o1 As SimpleCutset, o2 As SimpleCutset) As Boolean
    If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
    If Not o1._qty = o2._qty Then Return False
    If o1.Term Is Nothing AndAlso o2.Term Is Nothing Then Return True
    If o1.Term Is Nothing OrElse o2.Term Is Nothing Then Return False

    ' The terms are compared by GUID, so distinct term objects sharing a GUID count as equal.
    Return o1._qty = o2._qty AndAlso o1._term.GUIDEquals(o2._term)
  End Operator

  ''' <summary>Tests to see if two objects are not equal using call to <see cref="IUniquelyIdentified.GUIDEquals"/>.</summary>
  ''' <param name="o1">The first object to test.</param>
  ''' <param name="o2">The second object to test.</param>
  ''' <returns>True if the two objects are not equal. False otherwise.</returns>
  ''' <remarks>This should be consistent with 
  ''' <see cref="ISettable(Of T).Equals">ISettable(Of SimpleCutset).Equals</see> in derived classes.</remarks>
  Public Shared Operator <>(o1 As SimpleCutset, o2 As SimpleCutset) As Boolean
    Return Not (o1 = o2)
  End Operator
#End Region

#Region "Serialization"
  Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                      forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    ' A cutset without a term is saved with Guid.Empty, which on loading is treated as no
    ' pending reference.
    Dim tid As New System.Guid()
    If _term IsNot Nothing Then tid = _term.GUID
    into.AddGuid("TermID", tid)
    into.AddInt32("TermQty", _qty)
    Return MyBase.Serialize(typeTag, into, forAppVersion, errLog)
  End Function

  Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                        forAppVersion As Version, Optional errLog As Log = Nothing) As Log
    Me.ClearAllData()
    errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)
    ' The stored GUID goes to _toResolve rather than to Term, so Term stays unset until
    ' ResolveTermReferences runs. A missing TermID gives Guid.Empty, which means nothing to
    ' resolve, and a missing TermQty defaults to 1.
    _toResolve = ExtractGuid(from, "TermID", New System.Guid(), errLog, Me.StringID, "")
    _qty = ExtractInt32(from, "TermQty", 1, errLog, Me.StringID, "")

    Return errLog
  End Function
#End Region

End Class
