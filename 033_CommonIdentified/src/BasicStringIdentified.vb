Imports System.ComponentModel
Imports System.Reflection
Imports Common.Events
Imports Common.Undoing

''' <summary>
''' A base class that implements <see cref="IStringIdentified"/>: it holds the StringID, raises
''' the changing, changed and canceled events when it is set, and records the change in the undo
''' pack given to the <c>StringID(undos)</c> setter.
''' </summary>
<Serializable()> _
Public Class BasicStringIdentified
    Inherits Common.Util.PropertyChangedBase
    Implements IStringIdentified

    ''' <summary>
    ''' The StringID property without index parameters, which undo and redo set back.
    ''' </summary>
    Private Shared ReadOnly STRING_ID_PROP As PropertyInfo = _
     GetType(BasicStringIdentified).GetProperty("StringID", GetType(String), Type.EmptyTypes)

    Private _stringID As String

#Region " Events "
    <NonSerialized()> _
    Public Event ChangingStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyingValueEventArgs(Of String)) Implements IStringIdentified.ChangingStringID

    <NonSerialized()> _
    Public Event AfterChangingStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyingValueEventArgs(Of String)) Implements IStringIdentified.AfterChangingStringID

    <NonSerialized()> _
    Public Event ChangedStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifiedValueWithUndoEventArgs(Of String)) Implements IStringIdentified.ChangedStringID

    <NonSerialized()> _
    Public Event ChangeStringIDCanceled As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyValueCanceledEventArgs(Of String)) Implements IStringIdentified.ChangeStringIDCanceled
#End Region

#Region " Properties "
    ''' <summary>
    ''' Gets or sets the StringID. Setting it raises the events and records the undo step in the
    ''' pack the changed event hands on (a new one, as Entity.Notes gives), so a listener that
    ''' pushes that pack can undo the change.
    ''' </summary>
    Public Overridable Overloads Property StringID() As String Implements IStringIdentified.StringID
        Get
            Return _stringID
        End Get
        Set(ByVal value As String)
            StringID(New UndoPack("")) = value
        End Set
    End Property

    ''' <summary>
    ''' Sets the StringID, raising the events and, when the change is not canceled, adding an undo
    ''' step for it to <paramref name="undos"/> (if given).
    ''' </summary>
    Public Overloads WriteOnly Property StringID(ByVal undos As IUndoPack) As String Implements IStringIdentified.StringID
        Set(ByVal value As String)
            Dim oldVal As String = _stringID
            Dim result As ReasonedCancelEventArgs = _
             Common.Events.UtilFuncs.SimpleSetWithCallbacks(Of IStringIdentified, String)(Me, _stringID, value, _
              Sub(v As String) RaisePropertyChanged("StringID"), _
              ChangingStringIDEvent, AfterChangingStringIDEvent, ChangedStringIDEvent, ChangeStringIDCanceledEvent, _
              "StringID change", undos)
            If undos IsNot Nothing AndAlso Not result.Cancel Then
                undos.Add(New UndoablePropertyChange(Me, STRING_ID_PROP, oldVal, value, _
                 "Change of name from """ & oldVal & """ to """ & value & """"))
            End If
        End Set
    End Property
#End Region

#Region " Methods "
    ''' <summary>
    ''' Sets the StringID directly, with no events and no undo.
    ''' </summary>
    Protected Overridable Sub ResetStringID(ByVal toSID As String)
        _stringID = toSID
    End Sub


    Public Overrides Function ToString() As String
        Return _stringID
    End Function

    ''' <summary>
    ''' Compares the StringIDs only (ordinal); two Nothing values are equal.
    ''' </summary>
    Public Shared Operator =(ByVal o1 As BasicStringIdentified, ByVal o2 As IStringIdentified) As Boolean
        If o1 Is Nothing OrElse o2 Is Nothing Then Return o1 Is o2
        Return String.Equals(o1.StringID, o2.StringID)
    End Operator

    Public Shared Operator <>(ByVal o1 As BasicStringIdentified, ByVal o2 As IStringIdentified) As Boolean
        Return Not (o1 = o2)
    End Operator
#End Region

    Public Sub New(Optional ByVal stringID As String = "")
        _stringID = stringID
    End Sub

End Class
