Imports System.Runtime.Serialization

''' <summary>
''' Binds only the types that the program's binary files hold: those of the program's own (unsigned)
''' assemblies, and framework types of the System, System.Collections, System.Collections.Generic,
''' System.Drawing and System.Numerics namespaces that are no delegate, with generic arguments and
''' array elements of such types. Any other type is refused with a <see cref="TypeLoadException"/>.
''' </summary>
Public Class RestrictedSerializationBinder
    Inherits SerializationBinder

    Private Shared ReadOnly FRAMEWORK_NAMESPACES As String() = {"System", "System.Collections", "System.Collections.Generic", "System.Drawing", "System.Numerics"}

    Public Overrides Function BindToType(assemblyName As String, typeName As String) As Type
        Return Allowed(Type.GetType(typeName & ", " & assemblyName, True))
    End Function

    ''' <summary>Returns <paramref name="t"/> where a file may hold it; throws a <see cref="TypeLoadException"/> otherwise.</summary>
    Public Shared Function Allowed(t As Type) As Type
        If IsAllowed(t) Then Return t
        Throw New TypeLoadException("The type """ & t.AssemblyQualifiedName & """ is not one that a file of this program holds, and is not loaded.")
    End Function

    Private Shared Function IsAllowed(t As Type) As Boolean
        If t.HasElementType Then Return IsAllowed(t.GetElementType())
        If t.IsGenericType AndAlso Not t.GetGenericArguments().All(AddressOf IsAllowed) Then Return False
        Dim token As Byte() = t.Assembly.GetName().GetPublicKeyToken()
        If token Is Nothing OrElse token.Length = 0 Then Return True
        Return FRAMEWORK_NAMESPACES.Contains(t.Namespace) AndAlso Not GetType([Delegate]).IsAssignableFrom(t) AndAlso
               Not t.FullName.StartsWith("System.DelegateSerializationHolder", StringComparison.Ordinal)
    End Function

End Class
