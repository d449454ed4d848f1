Imports System.Reflection
Imports Common.Exceptions
Imports Common.Logging
Imports Common.Reflection
Imports Common.Util

Partial Public Class ArchiveNodeImpl

    ''' <summary>
    ''' Creates the object this node holds and has it read its data from this node. The object
    ''' is of the node's type, or of <typeparamref name="T"/> where the node's type is abstract or
    ''' an interface. A constructor taking <paramref name="conArgs"/> is used where one exists,
    ''' else the argument-less one.
    ''' </summary>
    Public Function Deserialize(Of T As ISerializable)(typeTag As Object, errLog As Log, ParamArray conArgs() As Object) As Pair(Of T, Log) _
    Implements IInputArchiveNode.Deserialize
        Common.Logging.UtilFuncs.ValidateLog(errLog)
        Dim makeType As Type = _type
        If makeType Is Nothing OrElse makeType.IsAbstract OrElse makeType.IsInterface Then makeType = GetType(T)
        If Not IsA(makeType, GetType(T), False) Then
            Throw New ApplicationError("The archive node """ & _name & """ holds an item of type """ & makeType.FullName &
                                       """, which cannot be deserialized as a """ & GetType(T).FullName & """.")
        End If
        Dim item As T = CreateItem(Of T)(makeType, conArgs)
        errLog = item.Deserialize(typeTag, Me, _version, errLog)
        Return New Pair(Of T, Log)(item, errLog)
    End Function

    Private Function CreateItem(Of T)(makeType As Type, conArgs() As Object) As T
        Const flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
        If conArgs Is Nothing Then conArgs = New Object() {}
        Try
            Try
                Return DirectCast(Activator.CreateInstance(makeType, flags, Nothing, conArgs, Nothing), T)
            Catch exM As MissingMethodException When conArgs.Length > 0
                Return DirectCast(Activator.CreateInstance(makeType, flags, Nothing, New Object() {}, Nothing), T)
            End Try
        Catch exI As TargetInvocationException When exI.InnerException IsNot Nothing
            Throw New ApplicationError("Creating an item of type """ & makeType.FullName & """ for archive node """ & _name &
                                       """ failed: " & exI.InnerException.Message, exI.InnerException)
        Catch exM As MissingMethodException
            Throw New ApplicationError("An item of type """ & makeType.FullName & """ for archive node """ & _name &
                                       """ cannot be created: it has no constructor taking the " & conArgs.Length &
                                       " supplied argument(s) nor one taking none.", exM)
        End Try
    End Function

End Class
