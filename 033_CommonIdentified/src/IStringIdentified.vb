Imports System.ComponentModel
Imports Common.Util
Imports Common.Undoing
Imports Common.Events

''' <summary>
''' An interface to allow the definition of a StringID. A StringID is usually the
''' DisplayName of the class implementing this interface, but it need not be.
''' </summary>
Public Interface IStringIdentified
    Inherits INotifyPropertyChanged

#Region " Events "
    ''' <summary>
    ''' This event is invoked just before the value of <c>StringID</c> is changed.
    ''' During this event handler, the CancelEventArgs may be used to prevent the 
    ''' value from being changed.
    ''' </summary>
    Event ChangingStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyingValueEventArgs(Of String))
    ''' <summary>
    ''' This event is invoked after the <c>StringID</c> has been changed
    ''' successfully.  During this event handler, the value may be set
    ''' to something else.  This would result in the event being invoked again.
    ''' This event is also invoked if this object was observable and it's sub
    '''  object's StringID changes.
    ''' </summary>
    Event AfterChangingStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyingValueEventArgs(Of String))
    ''' <summary>
    ''' This event is invoked after the <c>StringID</c> has been changed
    ''' successfully.  At this point, the part of the change has just been completed
    ''' and cannot be prevented.  If value is set inside of one of these events, 
    ''' it will be ignored.  This event is also invoked if this object was 
    ''' observable and it's sub object's StringID changes.
    ''' </summary>
    Event ChangedStringID As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifiedValueWithUndoEventArgs(Of String))
    ''' <summary>
    ''' This event is invoked after a <c>ChangingStringID</c> event's <c>Cancel</c> 
    ''' property has been set to true or when the new value was <c>equal to</c>
    ''' the old value.
    ''' </summary>
    Event ChangeStringIDCanceled As Common.Events.UtilFuncs.EventHandler(Of IStringIdentified, _
     ModifyValueCanceledEventArgs(Of String))
#End Region

#Region " Properties "
    ''' <summary>
    ''' The string id of an object.  This could change, but good programming would
    ''' minimize the number of changes.  Usually, this is the DisplayName property of the
    ''' object.  This is done so objects can be referenced by a name.  This is usually the
    ''' same as the DisplayName property of the object.
    ''' </summary>
    Overloads Property StringID() As String

    ''' <summary>
    ''' The indexer on an IUndoPack is used to set the value of a property as
    ''' though it is inside of an undo call.  So, the changing event is not fired
    ''' because it is no an undo event.  The changed event is fired as an undo event,
    ''' meaning the ModifiedValueWithUndoEventArgs.IsUndo property is true. In both
    ''' cases, the IsPartOnly property is always false.
    ''' </summary>
    Overloads WriteOnly Property StringID(ByVal undos As IUndoPack) As String

#End Region

End Interface

''' <summary>
''' Shared helpers for string, integer and GUID identities. It cannot be inherited, and the private
''' constructor keeps it from being instantiated.
''' </summary>
Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' Ensures that all StringIDs contained in the given collection are
    ''' unique.
    ''' </summary>
    ''' <typeparam name="T">The type of object within the collection.</typeparam>
    ''' <param name="item">The item whose StringID should be checked.</param>
    ''' <param name="col">The collection which contains the object to make sure
    ''' that there are no two objects (except the object) that have the same 
    ''' stringId as the object.</param>
    ''' <returns>true if the object's StringID is unique.</returns>
    Public Shared Function CheckIDUniqueness(Of T As IStringIdentified)( _
     ByVal item As IStringIdentified, ByVal col As IEnumerable(Of T)) As Boolean

        ' A missing item counts as unique without looking at the collection, so col may even be
        ' Nothing in that case.
        If IsNothing(item) Then Return True

        ' The StringID is read once, before the loop, so the property is not read again for every
        ' entry.
        Dim s As String = If((item Is Nothing), String.Empty, item.StringID)
        ' col must not be Nothing here, because For Each over Nothing throws
        ' NullReferenceException. An empty collection falls through and returns True.
        For Each cur As T In col
            ' The item is excluded by reference, not by StringID, so a second, distinct object
            ' with the same StringID is still a clash. Null entries are skipped rather than
            ' compared.
            If Not ReferenceEquals(cur, item) AndAlso cur IsNot Nothing AndAlso _
             Common.Util.UtilFuncs.EqualsMaybeNull(s, cur.StringID, Nothing) Then
                ' The first clash ends the search, and later duplicates are not looked at.
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Ensures that all StringIDs contained in the given collection are
    ''' unique.
    ''' </summary>
    ''' <typeparam name="T">The type of object within the collection.</typeparam>
    ''' <param name="str">The string id of the object.</param>
    ''' <param name="col">The collection which contains the object to make sure
    ''' that there are no two objects (except the object) that have the same 
    ''' stringId as the object.</param>
    ''' <returns>true if the object's StringID is unique.</returns>
    Public Shared Function CheckIDUniqueness(Of T As IStringIdentified)( _
     ByVal str As String, ByVal col As IEnumerable(Of T)) As Boolean
        ' No entry is excluded here. If the object that owns str is already in col, its own entry
        ' makes this return False, so use the overload taking except to check an object against
        ' its own collection.
        For Each cur As T In col
            If cur IsNot Nothing AndAlso _
             Common.Util.UtilFuncs.EqualsMaybeNull(cur.StringID, str, Nothing) Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Ensures that all StringIDs contained in the given collection are
    ''' unique except for the given object.
    ''' </summary>
    ''' <typeparam name="T">The type of object within the collection.</typeparam>
    ''' <param name="str">The string id of the object.</param>
    ''' <param name="except">The object that should be excluded from 
    ''' validation.</param>
    ''' <param name="col">The collection which contains the object to make sure
    ''' that there are no two objects (except the object) that have the same 
    ''' stringId as the object.</param>
    ''' <returns>true if the object's StringID is unique.</returns>
    Public Shared Function CheckIDUniqueness(Of T As IStringIdentified)( _
     ByVal str As String, ByVal except As IStringIdentified, _
     ByVal col As IEnumerable(Of T)) As Boolean
        ' except is matched by reference. Passing Nothing excludes no real entry, so this then
        ' behaves like the two-argument overload.
        For Each cur As T In col
            If Not Object.ReferenceEquals(cur, except) AndAlso _
             cur IsNot Nothing AndAlso _
             Common.Util.UtilFuncs.EqualsMaybeNull(cur.StringID, str, Nothing) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' A method for generating unique strings which can be added to the string
    ''' length.  This is a good way to generate uniq names for stringID types.
    ''' <code>
    '''    Dim unNamedCount As Integer = 1
    '''    Dim newName As String = UtilFuncs.GenerateTempname("New Item", unNamedCount, allInstances)
    ''' </code>
    ''' </summary>
    ''' <typeparam name="T">The type of object within the collection.</typeparam>
    ''' <param name="base">The name from which new names should be generated.</param>
    ''' <param name="startAt">The starting value for numeric incrementing.  Leave
    ''' blank or use one (1) to start at one.</param>
    ''' <param name="uniqueIn">A collection of </param>
    ''' <param name="tryRaw">Should GenerateTempname try to use the base without any
    ''' numeric concatenation.</param>
    ''' <returns></returns>
    Public Shared Function GenerateTempName(Of T As IStringIdentified)( _
     ByVal base As String, Optional ByRef startAt As Integer = 1, _
     Optional ByVal uniqueIn As IEnumerable(Of T) = Nothing, _
     Optional ByVal tryRaw As Boolean = False, _
     Optional ByVal blind As Boolean = False) As String
        ' If we can use the straight base, do so.
        If tryRaw Then
            ' This check runs before a null base is replaced by String.Empty, so with tryRaw set
            ' and no uniqueIn a Nothing base is returned as Nothing.
            If ((uniqueIn Is Nothing) OrElse _
             (Common.Identified.UtilFuncs.CheckIDUniqueness(base,
                                    uniqueIn))) Then
                Return base
            End If
        End If

        ' The number is normally set off by one space: "New Item" with startAt 1 gives "New Item
        ' 1".
        Dim gap As String = " "
        If (base Is Nothing) Then base = String.Empty
        ' Unless blind is set, a base that already ends in digits continues that number instead of
        ' getting a new one appended.
        If Not blind Then
            Dim digCount As Integer = 0
            ' Counts the run of digits at the end of base, stopping at the first non-digit from
            ' the right.
            For i As Integer = base.Length - 1 To 0 Step -1
                If (Not Char.IsDigit(base(i))) Then Exit For
                digCount = digCount + 1
            Next
            ' A nonzero count converts to True. For example, "Item12" gives digCount 2, base
            ' "Item", no gap and startAt 13, so the first candidate is "Item13". The caller's
            ' startAt is overwritten because it is passed ByRef. A digit run too large for an
            ' Integer makes Integer.Parse throw OverflowException.
            If digCount Then
                gap = String.Empty
                startAt = Integer.Parse( _
                 base.Substring(base.Length - digCount)) + 1
                base = base.Substring(0, base.Length - digCount)
            End If
        End If

        ' Without a collection, only one candidate is built and no uniqueness is tested.
        If uniqueIn Is Nothing Then
            Return base & gap & startAt
        Else
            ' Each candidate is checked against the whole collection, so the cost grows with both
            ' the run of taken names and the collection size. startAt is left at the number
            ' actually used, so a caller reusing it continues from there.
            Do Until Common.Identified.UtilFuncs.CheckIDUniqueness(base & gap & _
           startAt, uniqueIn)
                startAt = startAt + 1
            Loop
            Return base & gap & startAt

        End If
    End Function

    ''' <summary>
    ''' These three each read one identity from an item and have the shape of a one-argument
    ''' function, so they can be passed as a key selector. from must not be Nothing.
    ''' </summary>
    Public Shared Function ExtractUID(Of FromT As IUniquelyIdentified)( _
     ByVal from As FromT) As Guid
        Return from.GUID
    End Function

    Public Shared Function ExtractIID(Of FromT As IIntegerIdentified)( _
 ByVal from As FromT) As Integer
        Return from.ID
    End Function

    Public Shared Function ExtractSID(Of FromT As IStringIdentified)( _
     ByVal from As FromT) As String
        Return from.StringID
    End Function

    ''' <summary>
    ''' Grabs the UIDs out of a collection.  Be sure to check the <c>cannotAdd</c> 
    ''' param if you are setting <c>skipNullEntries"</c> to <c>false</c>.
    ''' </summary>
    ''' <typeparam name="T">The type of item in <c>fromCol</c>.</typeparam>
    ''' <param name="fromCol">The collection of items from which UID should
    ''' be extracted.</param>
    ''' <param name="into">The collection ito which UIDs should go.</param>
    ''' <param name="skipNullEntries">if false, for entries that are null, null 
    ''' is added to the collection.  If <c>true</c>, those entries are ignored.
    ''' </param>
    ''' <returns>The number of null entries.</returns>
    Public Shared Function ExtractUIDs(Of T As IUniquelyIdentified)( _
     ByVal fromCol As IEnumerable(Of T), ByVal into As ICollection(Of Guid), _
     Optional ByVal skipNullEntries As Boolean = True) As Integer
        ' A null source adds nothing and returns 0.
        If fromCol Is Nothing Then Return 0
        Dim cnt As Integer = 0
        For Each entry As T In fromCol
            If entry Is Nothing Then cnt = cnt + 1
            ' With skipNullEntries False, a null entry adds Guid.Empty, since a Guid cannot hold
            ' Nothing. into then cannot tell it apart from an item whose GUID is Guid.Empty.
            If ((Not skipNullEntries) OrElse (entry IsNot Nothing)) Then
                into.Add(If((entry Is Nothing), Guid.Empty, entry.GUID))
            End If
        Next
        Return cnt
    End Function

    ''' <summary>
    ''' Grabs the UIDs out of a collection.  
    ''' </summary>
    ''' <typeparam name="T">The type of item in <c>fromCol</c>.</typeparam>
    ''' <param name="fromCol">The collection of items from which UID should
    ''' be extracted.</param>
    ''' <param name="skipNullEntries">if false, for entries that are null, null 
    ''' is added to the collection.  If <c>true</c>, those entries are ignored.
    ''' </param>
    ''' <returns>A list of the GUIDs.</returns>
    Public Shared Function ExtractUIDs(Of T As IUniquelyIdentified)( _
     ByVal fromCol As IEnumerable(Of T), _
     Optional ByVal skipNullEntries As Boolean = True) As List(Of Guid)
        ' A null source gives Nothing rather than an empty list, so callers must check for it.
        If fromCol Is Nothing Then Return Nothing
        ' The list is sized to the source count up front. When null entries are skipped it simply
        ' ends up shorter.
        Dim ret As New List(Of Guid)(fromCol.Count)
        ExtractUIDs(fromCol, ret, skipNullEntries)
        Return ret
    End Function

    ''' <summary>
    ''' Grabs the UIDs out of a collection.  
    ''' </summary>
    ''' <typeparam name="T">The type of item in <c>fromCol</c>.</typeparam>
    ''' <param name="fromCol">The collection of items from which UID should
    ''' be extracted.</param>
    ''' <param name="into">The Dictionary into which the GUIDs and values should go.</param>
    Public Shared Sub ExtractUIDs(Of T As IUniquelyIdentified, _
     ValT)(ByVal fromCol As IDictionary(Of T, ValT), _
     ByVal into As IDictionary(Of Guid, ValT))
        If fromCol Is Nothing Then Return
        ' A null key maps to Guid.Empty. If into is a Dictionary, two entries with the same GUID
        ' make Add throw ArgumentException, and the entries before it stay added.
        For Each entry As KeyValuePair(Of T, ValT) In fromCol
            into.Add(If((entry.Key Is Nothing), Guid.Empty, entry.Key.GUID), _
                       entry.Value)
        Next
    End Sub

    ''' <summary>
    ''' Grabs the UIDs out of a collection.  
    ''' </summary>
    ''' <typeparam name="T">The type of item in <c>fromCol</c>.</typeparam>
    ''' <param name="fromCol">The collection of items from which UID should
    ''' be extracted.</param>
    ''' <returns>A dictionary mapping the guids to the values in the other
    ''' collection.</returns>
    Public Shared Function ExtractUIDs(Of T As IUniquelyIdentified, _
     ValT)(ByVal fromCol As IDictionary(Of T, ValT)) As _
     Dictionary(Of Guid, ValT)
        ' A null source gives Nothing, not an empty dictionary.
        If fromCol Is Nothing Then Return Nothing
        Dim ret As New Dictionary(Of Guid, ValT)(fromCol.Count)
        ExtractUIDs(fromCol, ret)
        Return ret
    End Function

    ''' <summary>
    ''' Checks whether two values are equal to each other.  It handles the
    ''' null checks.
    ''' </summary>
    ''' <typeparam name="T1">A type that extends the IUniquelyIdentified
    ''' interface.  <c>T2</c> in turn extends this.</typeparam>
    ''' <typeparam name="T2">A type that extends <c>T1</c>.</typeparam>
    ''' <param name="i1">One of the values to compare for equality.</param>
    ''' <param name="i2">The other of the values to compare for equality.
    ''' </param>
    ''' <returns><c>true</c> iff the values are equal.  Note that if 
    ''' <c>i1</c> is null while <c>i2</c> is not or vice versa, <c>false</c>
    ''' is returned.</returns>
    ''' <remarks>Since, non GUID equals are expensive and expensive to GUID 
    ''' comparisons themselves, only non GUID comparison is done if the GUIDs
    ''' are different. </remarks>
    Public Shared Function NonGUIDEqualsMaybeNull(Of T1 As IUniquelyIdentified, _
     T2 As {T1})(ByVal i1 As T1, ByVal i2 As T2) As Boolean
        ' Two Nothing values are equal and a single Nothing is unequal. NonGUIDEquals is called
        ' only when both exist, and the DirectCast always succeeds because T2 is constrained to
        ' T1.
        If i1 Is Nothing Then
            Return (i2 Is Nothing)
        Else
            If i2 Is Nothing Then
                Return False
            Else
                Return i1.NonGUIDEquals(DirectCast(i2, T1))
            End If
        End If
    End Function

    ''' <summary>
    ''' Checks whether two values are equal to each other.  It handles the
    ''' null checks.
    ''' </summary>
    ''' <typeparam name="T1">A type that extends the IUniquelyIdentified
    ''' interface.  <c>T2</c> in turn extends this.</typeparam>
    ''' <typeparam name="T2">A type that extends <c>T1</c>.</typeparam>
    ''' <param name="i1">One of the values to compare for equality.</param>
    ''' <param name="i2">The other of the values to compare for equality.
    ''' </param>
    ''' <returns><c>true</c> iff the values are equal.  Note that if 
    ''' <c>i1</c> is null while <c>i2</c> is not or vice versa, <c>false</c>
    ''' is returned.</returns>
    ''' <remarks>Since, non GUID equals are expensive and expensive and since
    ''' the objects behind the GUIDs are usually already in memory with the 
    ''' additional cost that that requires, this method accomodates for that.
    ''' </remarks>
    Public Shared Function GUIDEqualsMaybeNull(Of T1 As IUniquelyIdentified, _
     T2 As {T1})(ByVal i1 As T1, ByVal i2 As T2) As Boolean
        ' Same null handling as NonGUIDEqualsMaybeNull, but the final decision is made by
        ' GUIDEquals.
        If i1 Is Nothing Then
            Return (i2 Is Nothing)
        Else
            If i2 Is Nothing Then
                Return False
            Else
                Return i1.GUIDEquals(DirectCast(i2, T1))
            End If
        End If
    End Function

    ''' <summary>
    ''' Only Shared members are used, so no instance is ever needed.
    ''' </summary>
    Private Sub New()
    End Sub

End Class
