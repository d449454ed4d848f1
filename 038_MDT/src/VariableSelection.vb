' Pairs a chosen specification with a model entity for a parameter study, copying the entity's
' StringID as its own. Setting the selected specification through either property goes through the
' undo manager, which raises the changing, after-changing, changed and canceled events declared
' here and a property-changed notification. The plain setter wraps a fresh undo pack, while the
' indexed overload lets a caller gather the change into its own pack.
Imports System.ComponentModel
Imports Common
Imports Common.Events
Imports Common.Util
Imports Common.Entities
Imports Common.Undoing
Imports Common.Identified

<TypeNameAttribute("parameter study variable selection")> _
Public Class VariableSelection
    Inherits Entity
    ''' <summary>
    ''' Type.EmptyTypes picks the parameterless SelectedSpecification rather than the overload
    ''' indexed by an undo pack; the result is handed to the undo manager on each change.
    ''' </summary>
    Private Shared ReadOnly VARIABLESELECTION_PROP As System.Reflection.PropertyInfo = _
        GetType(VariableSelection).GetProperty("SelectedSpecification", Type.EmptyTypes)

    Public Overrides ReadOnly Property TypeName As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(Of VariableSelection)(Me, "Name")
        End Get
    End Property

    Private _entity As IEntity
    <Description("The microgrid node associated with this variable selection")>
    Public Property Entity As IEntity
        Get
            Return _entity
        End Get
        Set(value As IEntity)
            _entity = value

            ' A Nothing entity leaves StringID as it was, so clearing the link does not rename the
            ' selection.
            If _entity IsNot Nothing Then
                StringID = _entity.StringID
            End If
        End Set
    End Property

    <EventAffiliatedValue()>
    <Description("The specification chosen for this variable")>
    Public Property SelectedSpecification As Specification
        Get
            Return _selectedSpec
        End Get
        Set(value As Specification)
            ' Routes through the indexed setter with a new, unnamed undo pack, so even simple
            ' assignments fire the change events.
            Me.SelectedSpecification(New UndoPack("")) = value
        End Set
    End Property

    Public WriteOnly Property SelectedSpecification(undos As IUndoPack) As Specification
        Set(value As Specification)
            ' Nothing is ignored without any event, so once set, the selection cannot be cleared
            ' through this property.
            If value Is Nothing Then Return

            ' The ...Event names are Visual Basic's hidden delegate fields for the events declared
            ' below, which lets the undo manager raise each stage itself.
            UndoManager.ExecuteUndoablePropertyChange(Of VariableSelection, Specification)(
                Me, "Specification", _selectedSpec, value, ChangingSelectedSpecificationEvent,
                AfterChangingSelectedSpecificationEvent, ChangedSelectedSpecificationEvent, ChangeSelectedSpecificationCanceledEvent,
                Sub(s) MyBase.RaisePropertyChanged(s), VARIABLESELECTION_PROP, "specification change",
                Common.Entities.UtilFuncs.BuildChangeDescription(Of Specification)("Specification", Me, _selectedSpec, value),
                undos, Nothing, True)
        End Set
    End Property
    Private _selectedSpec As Specification

    Public Event ChangingSelectedSpecification As Common.Events.UtilFuncs.EventHandler(Of VariableSelection, ModifyingValueEventArgs(Of Specification))
    Public Event AfterChangingSelectedSpecification As Common.Events.UtilFuncs.EventHandler(Of VariableSelection, ModifyingValueEventArgs(Of Specification))
    Public Event ChangedSelectedSpecification As Common.Events.UtilFuncs.EventHandler(Of VariableSelection, ModifiedValueWithUndoEventArgs(Of Specification))
    Public Event ChangeSelectedSpecificationCanceled As Common.Events.UtilFuncs.EventHandler(Of VariableSelection, ModifyValueCanceledEventArgs(Of Specification))

    <Description("The microgrid node name associated with this variable selection")>
    Public ReadOnly Property EntityName As String
        Get
            ' Returns Nothing while no entity is attached.
            Return If(_entity Is Nothing, Nothing, _entity.StringID)
        End Get
    End Property

    Public Overrides Function Clone(Optional copyUID As Boolean = False) As IEntity
        Return New VariableSelection(Me, copyUID)
    End Function

    Public Sub New()
        MyBase.New("", True, True)
    End Sub
    Public Sub New(copy As VariableSelection, Optional copyUID As Boolean = False)
        MyBase.New(copy, copyUID)

        ' Copies the specification reference straight into the field, so no events or undo steps
        ' arise; _entity stays Nothing on the copy.
        _selectedSpec = copy._selectedSpec
    End Sub
End Class
