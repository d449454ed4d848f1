Imports System.Runtime.CompilerServices
Imports Common.Collections

''' <summary>
''' Several Common libraries give shared helpers of the same name (each with its own overloads), and
''' the files here call them unqualified through the project's imports, which would make every such
''' call ambiguous. This module, being found before the imports, gathers those overloads in one place
''' so that ordinary overload resolution picks among them; each one hands on to its library.
''' </summary>
Friend Module SharedHelperOverloads

    ''' <summary>The type name set by the TypeName attribute of <paramref name="ofType"/>.</summary>
    Friend Function GetTypeName(ofType As Type, Optional propName As String = "Name") As String
        Return Common.Util.UtilFuncs.GetTypeName(ofType, propName)
    End Function

    ''' <summary>
    ''' Takes the type only as a type argument, with no instance, so it also works where no object
    ''' of T exists yet; propName defaults to "Name" in all three overloads.
    ''' </summary>
    Friend Function GetTypeName(Of T)(Optional propName As String = "Name") As String
        Return Common.Util.UtilFuncs.GetTypeName(Of T)(propName)
    End Function

    ''' <summary>
    ''' Also hands the item itself on to the library, so which overload runs depends only on whether
    ''' an item argument is given.
    ''' </summary>
    Friend Function GetTypeName(Of T)(item As T, Optional propName As String = "Name") As String
        Return Common.Util.UtilFuncs.GetTypeName(Of T)(item, propName)
    End Function

    ''' <summary>
    ''' This one is not an extension, unlike the two collection overloads below, so it is called as
    ''' IsNullOrEmpty(someLog); a Log argument selects it and it forwards to the logging library.
    ''' </summary>
    Friend Function IsNullOrEmpty(l As Log) As Boolean
        Return Common.Logging.UtilFuncs.IsNullOrEmpty(l)
    End Function

    <Extension>
    Friend Function IsNullOrEmpty(Of T)(cont As IEnumerable(Of T)) As Boolean
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(cont)
    End Function

    ''' <summary>
    ''' A separate overload for untyped Array values, which implement only the non-generic
    ''' IEnumerable and so would not match the IEnumerable(Of T) overload above.
    ''' </summary>
    <Extension>
    Friend Function IsNullOrEmpty(cont As Array) As Boolean
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(cont)
    End Function

    ''' <summary>
    ''' The GUIDMapManager argument is what tells this overload from the next one: with an idMap the
    ''' entities library compares, without one the collections library does, with an optional
    ''' comparer. T2 As T1 lets the second list hold a subtype of the first list's items. inOrder
    ''' defaults to False.
    ''' </summary>
    Friend Function ItemListEquality(Of T1 As IEntity, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                              idMap As GUIDMapManager, Optional inOrder As Boolean = False) As Boolean
        Return Common.Entities.UtilFuncs.ItemListEquality(d1, d2, idMap, inOrder)
    End Function

    Friend Function ItemListEquality(Of T1, T2 As T1)(d1 As IReadOnlyCollection(Of T1), d2 As IReadOnlyCollection(Of T2),
                                                      Optional comparer As IEqualityComparer(Of T1) = Nothing) As Boolean
        Return Common.Collections.UtilFuncs.ItemListEquality(d1, d2, comparer)
    End Function

    ''' <summary>
    ''' Guid-keyed dictionaries compared with an idMap go to the entities library; the next overload
    ''' accepts any key type and no idMap, and goes to the collections library.
    ''' </summary>
    Friend Function ItemDictionaryEquality(Of T1, T2 As T1)(d1 As IReadOnlyDictionary(Of Guid, T1), d2 As IReadOnlyDictionary(Of Guid, T2),
                                                            idMap As GUIDMapManager, Optional itemComparer As IEqualityComparer(Of T1) = Nothing) As Boolean
        Return Common.Entities.UtilFuncs.ItemDictionaryEquality(d1, d2, idMap, itemComparer)
    End Function

    Friend Function ItemDictionaryEquality(Of KeyT, T1, T2 As T1)(d1 As IReadOnlyDictionary(Of KeyT, T1), d2 As IReadOnlyDictionary(Of KeyT, T2),
                                                                  Optional itemComparer As IEqualityComparer(Of T1) = Nothing) As Boolean
        Return Common.Collections.UtilFuncs.ItemDictionaryEquality(d1, d2, itemComparer)
    End Function

    ''' <summary>
    ''' A call without an idMap lands here even when both items are entities, because the IEntity
    ''' overload below requires the idMap argument.
    ''' </summary>
    Friend Function EqualsMaybeNull(Of T1 As Class, T2 As T1)(i1 As T1, i2 As T2, Optional comparer As IEqualityComparer(Of T1) = Nothing) As Boolean
        Return Common.Util.UtilFuncs.EqualsMaybeNull(i1, i2, comparer)
    End Function

    Friend Function EqualsMaybeNull(Of T1 As IEntity, T2 As T1)(i1 As T1, i2 As T2, idMap As GUIDMapManager) As Boolean
        Return Common.Entities.UtilFuncs.EqualsMaybeNull(i1, i2, idMap)
    End Function

    ''' <summary>
    ''' Throws when <paramref name="obj"/> (known as a <typeparamref name="FromT"/>) is not a
    ''' <typeparamref name="ToT"/>: for handlers joined to the items of a typed collection.
    ''' </summary>
    Friend Sub VerifyType(Of FromT, ToT)(obj As FromT)
        ' A Nothing argument passes without error; only a non-null object whose runtime type is
        ' not ToT throws. For example, with FromT Object and ToT String, passing 5 throws, while
        ' passing "a" or Nothing returns normally.
        If obj IsNot Nothing AndAlso Not TypeOf obj Is ToT Then
            ' The message gives the runtime type actually received and the full name of the type
            ' required.
            Throw New ApplicationError("An object of type " & obj.GetType().FullName & " was given where a " &
                                       GetType(ToT).FullName & " is required.")
        End If
    End Sub

    ''' <summary>
    ''' <paramref name="d"/> itself, seen as a read-only dictionary: the Common collections take a copy
    ''' from either a Generic.IDictionary or a Common IReadOnlyDictionary, and a Common IDictionary
    ''' is both, so a copy constructor needs to be told which.
    ''' </summary>
    <Extension>
    Friend Function AsReadOnlyDictionary(Of K, V)(d As Common.Collections.IReadOnlyDictionary(Of K, V)) As Common.Collections.IReadOnlyDictionary(Of K, V)
        ' Returns the same instance, so no copy or wrapper is made and later changes to d still
        ' show through; only the compile-time type changes, and that is what steers the copy
        ' constructor's overload choice.
        Return d
    End Function

    ''' <summary><paramref name="c"/> itself, seen as a read-only collection (see <see cref="AsReadOnlyDictionary"/>).</summary>
    <Extension>
    Friend Function AsReadOnlyCollection(Of T)(c As Common.Collections.IReadOnlyCollection(Of T)) As Common.Collections.IReadOnlyCollection(Of T)
        ' Like AsReadOnlyDictionary, the same object comes back, now typed as the read-only
        ' collection.
        Return c
    End Function

    ' The helpers below are shared functions of the Common UtilFuncs classes, which the files here
    ' also call in extension form.

    <Extension>
    Friend Function ExtractUIDs(Of T As IUniquelyIdentified)(fromCol As IEnumerable(Of T), into As ICollection(Of Guid),
                                                           Optional skipNullEntries As Boolean = True) As Integer
        ' Adds the GUIDs from fromCol to the collection the caller supplies, with skipNullEntries
        ' defaulting to True; the overload below returns a new list instead.
        Return Common.Identified.UtilFuncs.ExtractUIDs(fromCol, into, skipNullEntries)
    End Function

    <Extension>
    Friend Function ExtractUIDs(Of T As IUniquelyIdentified)(fromCol As IEnumerable(Of T), Optional skipNullEntries As Boolean = True) As System.Collections.Generic.List(Of Guid)
        Return Common.Identified.UtilFuncs.ExtractUIDs(fromCol, skipNullEntries)
    End Function

    ''' <summary>
    ''' The dictionary form keeps each value but replaces each entity key with its GUID, returning a
    ''' new Dictionary; the Sub below fills a dictionary the caller supplies instead.
    ''' </summary>
    <Extension>
    Friend Function ExtractUIDs(Of T As IUniquelyIdentified, ValT)(fromCol As IDictionary(Of T, ValT)) As System.Collections.Generic.Dictionary(Of Guid, ValT)
        Return Common.Identified.UtilFuncs.ExtractUIDs(fromCol)
    End Function

    <Extension>
    Friend Sub ExtractUIDs(Of T As IUniquelyIdentified, ValT)(fromCol As IDictionary(Of T, ValT), into As IDictionary(Of Guid, ValT))
        Common.Identified.UtilFuncs.ExtractUIDs(fromCol, into)
    End Sub

    ''' <summary>
    ''' Each Extract helper comes in two forms told apart by their arguments: a default plus an
    ''' error log, or a node name alone. Both pass their arguments unchanged to the serialization
    ''' library.
    ''' </summary>
    <Extension>
    Friend Function ExtractObject(from As IInputArchiveNode, name As String, [default] As Object, errLog As Log,
                                  Optional nodeName As String = "", Optional defDesc As String = "") As Object
        Return Common.Serialization.UtilFuncs.ExtractObject(from, name, [default], errLog, nodeName, defDesc)
    End Function

    <Extension>
    Friend Function ExtractObject(from As IInputArchiveNode, name As String, nodeName As String) As Object
        Return Common.Serialization.UtilFuncs.ExtractObject(from, name, nodeName)
    End Function

    ''' <summary>
    ''' The generic form returns T, so callers need no cast from Object.
    ''' </summary>
    <Extension>
    Friend Function ExtractObject(Of T)(from As IInputArchiveNode, name As String, [default] As T, errLog As Log,
                                        Optional nodeName As String = "", Optional defDesc As String = "") As T
        Return Common.Serialization.UtilFuncs.ExtractObject(Of T)(from, name, [default], errLog, nodeName, defDesc)
    End Function

    <Extension>
    Friend Function ExtractObject(Of T)(from As IInputArchiveNode, name As String, nodeName As String) As T
        Return Common.Serialization.UtilFuncs.ExtractObject(Of T)(from, name, nodeName)
    End Function

    <Extension>
    Friend Function ExtractBoolean(from As IInputArchiveNode, name As String, [default] As Boolean, errLog As Log,
                                   Optional nodeName As String = "", Optional defDesc As String = "") As Boolean
        Return Common.Serialization.UtilFuncs.ExtractBoolean(from, name, [default], errLog, nodeName, defDesc)
    End Function

    <Extension>
    Friend Function ExtractBoolean(from As IInputArchiveNode, name As String, nodeName As String) As Boolean
        Return Common.Serialization.UtilFuncs.ExtractBoolean(from, name, nodeName)
    End Function

    ''' <summary>
    ''' The same two forms for Guid values; the suboption variant's Deserialize calls the library's
    ''' node-name form directly rather than through here.
    ''' </summary>
    <Extension>
    Friend Function ExtractGuid(from As IInputArchiveNode, name As String, [default] As Guid, errLog As Log,
                                Optional nodeName As String = "", Optional defDesc As String = "") As Guid
        Return Common.Serialization.UtilFuncs.ExtractGuid(from, name, [default], errLog, nodeName, defDesc)
    End Function

    <Extension>
    Friend Function ExtractGuid(from As IInputArchiveNode, name As String, nodeName As String) As Guid
        Return Common.Serialization.UtilFuncs.ExtractGuid(from, name, nodeName)
    End Function

    <Extension>
    Friend Function ExtractIDDictionary(Of ValT)(from As IInputArchiveNode, tag As String, nodeName As String,
                                                 Optional errLog As Log = Nothing, Optional defDesc As String = "") As System.Collections.Generic.IDictionary(Of Guid, ValT)
        ' Unlike the forwarders around it, this one names UtilFuncs without a namespace, so the
        ' library it reaches is settled by the imports in force for this file.
        Return UtilFuncs.ExtractIDDictionary(Of ValT)(from, tag, nodeName, errLog, defDesc)
    End Function

    ''' <summary>
    ''' By default inner exceptions are included and call stacks are left out.
    ''' </summary>
    <Extension>
    Friend Function ExtractFullMessage(ex As Exception, Optional withInner As Boolean = True, Optional withCallStacks As Boolean = False) As String
        Return Common.Exceptions.UtilFuncs.ExtractFullMessage(ex, withInner, withCallStacks)
    End Function

    ''' <summary>
    ''' The extension form lets callers write name.FirstCharUpper(); the suboption variant's
    ''' AddingVariant handler calls the library function by its full name instead.
    ''' </summary>
    <Extension>
    Friend Function FirstCharUpper(ofStr As String) As String
        Return Common.Util.UtilFuncs.FirstCharUpper(ofStr)
    End Function

    <Extension>
    Friend Function GetEnumDisplayValue(Of T)(ofVal As T, Optional propName As String = "Name") As String
        Return Common.Util.UtilFuncs.GetEnumDisplayValue(Of T)(ofVal, propName)
    End Function

    ''' <summary>
    ''' This one is not an extension: it takes the enum type and a member name as a string, so no
    ''' value of the type is needed.
    ''' </summary>
    Friend Function GetEnumDisplayValue(ofType As Type, forProp As String, Optional propName As String = "Name") As String
        Return Common.Util.UtilFuncs.GetEnumDisplayValue(ofType, forProp, propName)
    End Function

End Module
