Imports Common.Events
Imports System.Reflection
''' <summary>
''' A wrapper that takes a stringIdentified object, a string and formats it
''' into a property of an item.
''' </summary>
''' <typeparam name="T">The item type.</typeparam>
Public Class StringIDPropertyBinder(Of T As Class)
    ''' <summary>
    ''' Because the field is WithEvents, assigning a new source unhooks ChangedStringID from the old
    ''' one and hooks the new one. Only the current source updates the target.
    ''' </summary>
    Private WithEvents myStringIdentified As IStringIdentified
    Private _tmplStr As String
    Private _emptyStr As String
    Private _item As T
    Private ReadOnly _prop As PropertyInfo
    Private ReadOnly _args() As Object
    Private _doubleAmpersands As Boolean = False

    ''' <summary>
    ''' Changes the set value of the property, refreshing on change.
    ''' </summary>
    Public Property StringIdentified() As IStringIdentified
        Get
            Return myStringIdentified
        End Get
        Set(ByVal value As IStringIdentified)
            ' Compared by reference, so assigning the same object again does not refresh.
            If Me.myStringIdentified IsNot value Then
                myStringIdentified = value
                RefreshProp()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates that the string id should have all ampersands ("&") doubled.
    ''' This is necessary for strings such as menu items which will have the first
    ''' character after a single ampersand converted to the hot key in the menu.
    ''' </summary>
    Property DoubleAmpersands As Boolean
        Get
            Return _doubleAmpersands
        End Get
        Set(value As Boolean)
            _doubleAmpersands = value
        End Set
    End Property

    ''' <summary>
    ''' Changes the value of the template (describing the location of the 
    ''' string ID in the <c>Value</c> of the property.  All instances of
    ''' <c>%s</c> are replaced by the StringIdentified.StringID.  Value
    ''' property, refreshing on change.
    ''' </summary>
    Public Property TemplateString() As String
        Get
            Return _tmplStr
        End Get
        Set(ByVal value As String)
            ' VB string comparison treats Nothing and "" as equal, so switching between them does
            ' not refresh.
            If _tmplStr <> value Then
                _tmplStr = value
                RefreshProp()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes the item of the property, refreshing on change.
    ''' </summary>
    Public Property Item() As T
        Get
            Return _item
        End Get
        Set(ByVal value As T)
            If _item IsNot value Then
                _item = value
                RefreshProp()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes the value of the property to use the String.Empty field whenever
    ''' the myStringIdentified is null.  When changed, the property is refreshed.
    ''' </summary>
    Public Property EmptyString() As String
        Get
            Return _emptyStr
        End Get
        Set(ByVal value As String)
            If _emptyStr <> value Then
                _emptyStr = value
                ' The empty text shows only while there is no source, so no refresh is needed
                ' otherwise.
                If myStringIdentified Is Nothing Then
                    RefreshProp()
                End If
            End If
        End Set
    End Property

    Private Sub myStringIdentified_ChangedStringID( _
     ByVal who As IStringIdentified, _
     ByVal args As Events.ModifiedValueWithUndoEventArgs(Of String)) _
       Handles myStringIdentified.ChangedStringID
        RefreshProp()
    End Sub

    Private Sub RefreshProp()
        ' GetProperty returns Nothing for an unknown name, so a wrong property name makes every
        ' refresh do nothing, without any error.
        If _item Is Nothing OrElse _prop Is Nothing Then Return
        If myStringIdentified Is Nothing Then
            _prop.SetValue(_item, _emptyStr, _args)
        Else
            Dim value As String = myStringIdentified.StringID
            If _doubleAmpersands AndAlso value IsNot Nothing Then
                value = value.Replace("&", "&&")
            End If
            ' Every "%s" is replaced. Template "Open %s" with StringID "A&B" and DoubleAmpersands
            ' set gives "Open A&&B".
            _prop.SetValue(_item, If(_tmplStr, String.Empty).Replace("%s", value), _args)
        End If
    End Sub

    Public Sub New(ByVal strIded As IStringIdentified, ByVal item As T,
                   Optional ByVal propName As String = "Text", _
                   Optional ByVal tmplStr As String = "%s", _
                   Optional ByVal emptyStr As String = "", _
                   Optional ByVal args() As Object = Nothing, _
                   Optional ByVal dblAmps As Boolean = False)
        myStringIdentified = strIded
        _item = item
        ' With an item, its runtime type is searched, so properties declared only on a subtype of
        ' T are found.
        If item IsNot Nothing Then _prop = item.GetType().GetProperty(propName) _
        Else _prop = GetType(T).GetProperty(propName)
        _tmplStr = tmplStr
        _emptyStr = emptyStr
        _args = args
        _doubleAmpersands = dblAmps
        ' The target is set once here, before any change event arrives.
        RefreshProp()
    End Sub

    Public Sub New(ByVal strIded As IStringIdentified, ByVal item As T,
                   ByVal propDesc As PropertyInfo,
                   Optional ByVal tmplStr As String = "%s",
                   Optional ByVal emptyStr As String = "",
                   Optional ByVal args() As Object = Nothing,
                   Optional ByVal dblAmps As Boolean = False)
        myStringIdentified = strIded
        _item = item
        _prop = propDesc
        _tmplStr = tmplStr
        _emptyStr = emptyStr
        _args = args
        _doubleAmpersands = dblAmps
        RefreshProp()
    End Sub

End Class
