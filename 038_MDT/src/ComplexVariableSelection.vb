Imports System.ComponentModel
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Util
Imports Common.Undoing

''' <summary>
''' Represents a design variable selection to use as part of a selection set
''' </summary>
<TypeNameAttribute("parameter study design option variable selection")>
Public Class ComplexVariableSelection
  Inherits Entity


#Region " EVENTS "

      ''' <summary>
      ''' Type.EmptyTypes picks the parameterless SelectedRealization overload, not the indexed
      ''' one that takes an undo pack.
      ''' </summary>
      Private Shared ReadOnly DESIGNOPTREALIZATION_PROP As Reflection.PropertyInfo = GetType(ComplexVariableSelection).GetProperty("SelectedRealization", Type.EmptyTypes)

''' <summary>
''' Event raised before the realization is changed.
''' </summary>
Public Event ChangingRealization As EventHandler(Of ComplexVariableSelection, ModifyingValueEventArgs(Of IComplexOptionRealization))

''' <summary>
''' Event raised before the realization was changed.
''' </summary>
Public Event AfterChangingRealization As EventHandler(Of ComplexVariableSelection, ModifyingValueEventArgs(Of IComplexOptionRealization))

''' <summary>
''' Event raised after the realization was changed.
''' </summary>
Public Event ChangedRealization As EventHandler(Of ComplexVariableSelection, ModifiedValueWithUndoEventArgs(Of IComplexOptionRealization))

''' <summary>
''' Event raised after changing the realization was canceled.
''' </summary>
Public Event ChangeRealizationCanceled As EventHandler(Of ComplexVariableSelection, ModifyValueCanceledEventArgs(Of IComplexOptionRealization))

#End Region

#Region " FIELDS "

  Private _designOption As IComplexOption
  Private _selectedRealization As IComplexOptionRealization

#End Region

#Region " CREATION AND COPYING "

  Public Sub New()
    MyBase.New("", True, True)
  End Sub
Public Sub New(copy As ComplexVariableSelection, Optional copyUID As Boolean = False)
	MyBase.New(copy, copyUID)
	' The design option is not copied, so the copy's DesignOption and EntityName are
	' Nothing until it is set.
	Me._selectedRealization = copy._selectedRealization
End Sub
  Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
    Return New ComplexVariableSelection(Me, copyUID)
  End Function

#End Region

#Region " PROPERTIES "

  Public Overrides ReadOnly Property TypeName As String
    Get
      Return GetTypeName(Me, "Name")
    End Get
  End Property

''' <summary>
''' The design option associated with this variable selection
''' </summary>
<Description("The design option associated with this variable selection")>
Public Property DesignOption As IComplexOption
	Get
		Return _designOption
	End Get
	Set(Value As IComplexOption)
		_designOption = Value
		' Assigning Nothing leaves StringID unchanged.
		If (_designOption IsNot Nothing) Then Me.StringID = _designOption.StringID
	End Set
End Property

''' <summary>
''' The realization chosen for this design option
''' </summary>
<Description("The realization chosen for this design option")>
<EventAffiliatedValue("Realization")>
Public Property SelectedRealization As IComplexOptionRealization
	Get
		Return _selectedRealization
	End Get
	Set(r As IComplexOptionRealization)
		' Each plain assignment gets its own unnamed undo pack, so it undoes as a separate
		' step.
		Me.SelectedRealization(New UndoPack("")) = r
	End Set
End Property

''' <summary>
''' The realization chosen for this design option
''' </summary>
Public WriteOnly Property SelectedRealization(undos As IUndoPack) As IComplexOptionRealization
	Set(r As IComplexOptionRealization)
		' Nothing is ignored, so a selection can't be cleared here; no events are raised
		' and no undo step is recorded.
		If (r Is Nothing) Then Exit Property

		' The ...Event fields are the events' backing delegates, so this passes the
		' subscribers present at the moment of the call; any of them can be Nothing.
		Me.UndoManager.ExecuteUndoablePropertyChange(Of ComplexVariableSelection, IComplexOptionRealization)(
		  Me,
		  "Realization",
		  _selectedRealization, r,
		  ChangingRealizationEvent, AfterChangingRealizationEvent, ChangedRealizationEvent, ChangeRealizationCanceledEvent,
		  Sub(s As String) Me.RaisePropertyChanged(s), DESIGNOPTREALIZATION_PROP,
		  "realization change", Common.Entities.UtilFuncs.BuildChangeDescription("Realization", Me, _selectedRealization, r), undos,
		  Nothing, True
		)
	End Set
End Property

''' <summary>
''' The design option name associated with this variable selection
''' </summary>
<Description("The design option name associated with this variable selection")>
Public ReadOnly Property EntityName As String
	Get
		' This reads the option's StringID now, while StringID was copied when
		' DesignOption was assigned.
		Return If(_designOption IsNot Nothing, _designOption.StringID, Nothing)
	End Get
End Property

#End Region

End Class
