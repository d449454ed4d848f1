Imports System.Reflection
Imports Common.Collections
Imports Common.Events
Imports Common.Util

Imports Common.Undoing
Imports Common.Identified
Imports Common.Reflection
Imports Common.Exceptions
Imports Common.Serialization
Imports Common.Entities
Imports Common.Logging

''' <summary>Base class for compound and simple cutsets.</summary>
<TypeName("cutset")> _
Public MustInherit Class Cutset
   Inherits Entity


#Region "Hidden Public: Terms, Terms Count, and events"
   ''' <summary><c>MustOverride</c> - The base terms in the set.</summary>
   Public MustOverride ReadOnly Property TermSet() As IReadOnlyKeyedCollection(Of System.Guid, IEquationTerm)

   ''' <summary><c>MustOverride</c> - Finds the function term in the collection with the specifed ID</summary>
   ''' <param name="termID">The System.Guid that is the ID to search for.</param>
   ''' <param name="throwIfNotFound">True causes this function to throw a <c>TermNotFoundException</c> if a term with the specified ID doesn't exist in this term set.</param>
   ''' <returns>The first function term in the collection with a matching ID, or <c>Nothing/null</c> if there is none.</returns>
   ''' <exception cref="TermNotFoundException"><c>throwIfNotFound</c> is <c>True</c> and a term with <c>termID</c> was not found in this term set.</exception>
   ''' <remarks>This can be used to get a term from a property bag signal.</remarks>
   Public MustOverride Function FindTerm(ByVal termID As System.Guid, Optional ByVal throwIfNotFound As Boolean = False) As IEquationTerm

   Public MustOverride Function ContainsTerm(ByVal termID As System.Guid) As Boolean

   ''' <summary>
   ''' term must not be Nothing. The assert fires only in debug builds, and term.GUID is read
   ''' regardless.
   ''' </summary>
   Public Function ContainsTerm(ByVal term As IEquationTerm) As Boolean
      Debug.Assert(term IsNot Nothing, "Can't search for Nothing/null term!")
      Return ContainsTerm(term.GUID)
   End Function


#Region "Serialization Term Resolution"
   Public MustOverride Sub ResolveTermReferences(Of TermT As IEquationTerm)(ByVal terms As IReadOnlyKeyedCollection(Of Guid, TermT), _
                                                                            Optional ByVal resolveFunc As Converter(Of System.Guid, System.Guid) = Nothing)

   Public MustOverride Function VerifyAllTermsResolved(Optional ByVal errLog As Log = Nothing) As Log

#End Region


   '---------------------------------
   '  Term Count Property
   '---------------------------------

   ''' <summary><c>MustOverride</c> - Gets the Term Count of the specified simple term property within this compound, and 
   ''' sets the Term Count of the specified simple term property within this compound.</summary>
   Protected MustOverride Property SimpleTermCount(ByVal ofTerm As IEquationTerm) As Integer

   ''' <summary>
   ''' Looks up the single-index TermCount overload, because the two-index overload is write-only
   ''' and cannot be read back. Undo entries replay changes through this property.
   ''' </summary>
   Protected Shared ReadOnly TERM_CT_PROP As PropertyInfo = GetType(Cutset).GetProperty("TermCount", New Type() {GetType(IEquationTerm)})

   ''' <summary>Gets the number times the specified simple term property occurs in the cutset.</summary>
   ''' <param name="ofTerm">The term to get the term count for.</param>
   ''' <returns>The count of the specified term.</returns>
   ''' <remarks>Sets the count of the specified term to the specified value.</remarks>
   Default Public Overloads Property TermCount(ByVal ofTerm As IEquationTerm) As Integer
      Get
         Return SimpleTermCount(ofTerm)
      End Get
      Set(ByVal Value As Integer)
         ' Leaving early when the value is unchanged means no undo pack is built and no events are
         ' raised.
         Dim oldCt As Integer = SimpleTermCount(ofTerm)
         If oldCt = Value Then Return
         ' A Nothing term still gets a readable undo description.
         Dim termStrID As String = "<None>"
         If ofTerm IsNot Nothing Then
            termStrID = ofTerm.StringID
         End If
         ' Each call through this setter gets its own undo pack. The two-index setter below does
         ' the events and undo recording.
         Dim uPack As New UndoPack("Change of count for equation term """ & termStrID & """ from " & CStr(oldCt) & " to " & CStr(Value) & ".")
         Me(ofTerm, uPack) = Value
      End Set
   End Property

   Default Public Overloads WriteOnly Property TermCount(ByVal ofTerm As IEquationTerm, ByVal undos As IUndoPack) As Integer
      Set(ByVal Value As Integer)
         ' No events or undo entries for an unchanged value.
         Dim oldCt As Integer = SimpleTermCount(ofTerm)
         If oldCt = Value Then Return

         Dim cev As New ModifyingDependentValueEventArgs(Of IEquationTerm, Integer)(oldCt, Value, ofTerm, "Equation term count change", False)

         ' Handlers may set Cancel to keep the count as it is.
         RaiseEvent ChangingTermCount(Me, cev)

         If Not cev.Cancel Then

            ' undos must not be Nothing. The old and new counts are recorded against ofTerm so the
            ' change can be replayed through TERM_CT_PROP.
            undos.Add(New UndoablePropertyChange(Me, TERM_CT_PROP, oldCt, Value, ofTerm))

            SimpleTermCount(ofTerm) = Value

            ' The Changed event reuses the Changing arguments and carries the undo pack that holds
            ' this change.
            RaiseEvent ChangedTermCount(Me, New ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer)(cev, undos))
            RaisePropertyChanged("TermCount")
         Else
            ' When cancelled, the count and the undo pack are left untouched and only this event
            ' is raised.
            RaiseEvent ChangeTermCountCanceled(Me, New ModifyDependentValueCanceledEventArgs(Of IEquationTerm, Integer)(cev))
         End If

      End Set
   End Property

   ''' <summary>Event that may be raised when the count of a term in this cutset is changed.</summary>
   ''' <remarks><c>Cancel</c> this event to stop the vector count from being modified.</remarks>
   Public Event ChangingTermCount As EventHandler(Of Cutset, ModifyingDependentValueEventArgs(Of IEquationTerm, Integer))

   ''' <summary>Event that may be raised when the count of a term in this cutset is changed.</summary>
   Public Event ChangedTermCount As EventHandler(Of Cutset, ModifiedDependentValueWithUndoEventArgs(Of IEquationTerm, Integer))

   ''' <summary>Event that is raised when a change to a cutset's count is canceled.</summary>
   Public Event ChangeTermCountCanceled As EventHandler(Of Cutset, ModifyDependentValueCanceledEventArgs(Of IEquationTerm, Integer))
#End Region


   ''' <summary>
   ''' WithEvents lets derived classes handle the function's events with Handles clauses.
   ''' </summary>
   Protected WithEvents myFunc As [Function]

   Public Overrides ReadOnly Property TypeName() As String
      Get
         Return GetTypeName(Of Cutset)(Me, "Name")
      End Get
   End Property

   ''' <summary>Function/Context for which this Cutset applies.</summary>
   Public ReadOnly Property [Function]() As [Function]
      Get
         Return myFunc
      End Get
   End Property

   ''' <summary><c>MustOverride</c> - Determines whether another <see cref="Cutset"/> is a subset of this
   ''' <see cref="Cutset"/>.</summary>
   Public MustOverride Function IsSubsetOf(ByVal other As Cutset) As Boolean

   ''' <summary>
   ''' Defaults to Me.IsSubsetOf(other). Derived cutsets can override this to change what counts as
   ''' consuming.
   ''' </summary>
   Public Overridable Function Consumes(ByVal other As Cutset) As Boolean
      Return Me.IsSubsetOf(other)
   End Function

   Public Overrides Sub Detach()
      ' Drops the function reference before the base detach runs.
      Me.myFunc = Nothing
      MyBase.Detach()
   End Sub

#Region "Clone Construction"
   Protected Sub New(ByVal copy As Cutset, Optional ByVal copyUID As Boolean = False)
      ' The clone stays attached to the same function as the source.
      Me.New(copy, copy.Function, copyUID)
   End Sub

   Protected Sub New(ByVal copy As Cutset, ByVal forFunc As [Function], Optional ByVal copyUID As Boolean = False)
      MyBase.New(copy, copyUID)
      Me.myFunc = forFunc
   End Sub

   Public Overloads MustOverride Function Clone(ByVal forFunc As [Function], Optional ByVal copyUID As Boolean = False) As Cutset
#End Region

#Region "Constructor"
   Protected Sub New(ByVal forFunc As [Function])
      ' A cutset created without a name gets String.Empty.
      Me.New(forFunc, String.Empty)
   End Sub
   ''' <summary>Creates a new <c>Cutset</c> with the specified name.</summary>
   Protected Sub New(ByVal forFunc As [Function], ByVal name As String)
      MyBase.New(name, True, True)
      myFunc = forFunc
   End Sub

#End Region


   Public Overrides Function Equals(obj As Object) As Boolean
      If obj Is Me Then
         Return True
      End If

      Dim c As Cutset = TryCast(obj, Cutset)
      ' The casts make this use Entity's equality operator rather than calling this method again.
      ' Nothing or a non-Cutset gives False.
      Return (c IsNot Nothing) AndAlso CType(Me, Entity) = CType(c, Entity)
   End Function


   Public Overrides Function Equals(other As IEntity, idMap As GUIDMapManager) As Boolean
      If other Is Me Then
         Return True
      End If

      Dim c As Cutset = TryCast(other, Cutset)
      ' Only another Cutset can be equal. The comparison itself, with the GUID map, is done by the
      ' base.
      Return (c IsNot Nothing AndAlso MyBase.Equals(other, idMap))
   End Function
   Public Overrides Function NonGUIDEquals(other As IUniquelyIdentified) As Boolean
      If other Is Me Then
         Return True
      End If

      Dim c As Cutset = TryCast(other, Cutset)
      ' Only another Cutset can match. The base performs the comparison that ignores GUIDs.
      Return (c IsNot Nothing AndAlso MyBase.NonGUIDEquals(other))
   End Function

End Class
