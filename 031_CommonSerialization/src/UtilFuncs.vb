' Reads typed values by tag from an IInputArchiveNode, and normalizes and compares file-extension
' strings. Each typed wrapper passes the node's matching Try method as a TryGet(Of T) delegate to
' one of two generic ExtractValue(Of T) cores. The first core returns a caller-supplied default
' when the tag is missing, and logs a warning if a Log is given. The second core throws when the
' tag is missing. The non-generic ExtractValue overloads pick the element type from the static
' type of the default argument and forward to the named Extract methods. The class holds no state,
' so the calls can be made in any order.
Option Strict On
Option Explicit On
Option Infer Off

Imports Common.Logging
Imports System.Numerics

''' <summary>
''' Static holder: it is NotInheritable and its only constructor is private, so every member is
''' reached through the class name.
''' </summary>
Public NotInheritable Class UtilFuncs

   ''' <summary>
   ''' Private so that the class cannot be instantiated from outside.
   ''' </summary>
   Private Sub New()
   End Sub

   ''' <summary>
   ''' Returns an extension in dotted form. Nothing and "" become "", as does whitespace-only input
   ''' once trimmed. " txt " becomes ".txt", and ".bmp" is returned unchanged apart from trimming.
   ''' Only one dot is ever added; a value that already starts with a dot keeps whatever follows it.
   ''' </summary>
   Public Shared Function PrepareExtension(ByVal ext As String) As String
      If (String.IsNullOrEmpty(ext)) Then Return String.Empty
      ext = ext.Trim()
      ' The length check is needed because Trim can leave an empty string, and ext(0) would then
      ' throw.
      If (ext.Length > 0 AndAlso ext(0) <> "."c) Then Return "." & ext
      Return ext
   End Function

   ''' <summary>
   ''' Compares case-insensitively under the current culture, so "TXT" matches "txt". It does not
   ''' run PrepareExtension first, so "txt" and ".txt" are unequal. It calls an instance method on
   ''' ext1, so ext1 must not be Nothing; ext2 may be.
   ''' </summary>
   Public Shared Function Equals(ByVal ext1 As String, ByVal ext2 As String) As Boolean
      Return (ext1.Equals(ext2, StringComparison.CurrentCultureIgnoreCase))
   End Function

   ''' <summary>
   ''' Untyped form of the defaulting object read: it forwards to the generic version with T =
   ''' Object, so no cast can fail.
   ''' </summary>
   Public Shared Function ExtractObject(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Object, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Object
      Return ExtractObject(Of Object)(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractObject(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Object
      Return ExtractObject(Of Object)(from, name, nodeName)
   End Function

   ''' <summary>
   ''' Reads through TryGetObject as Object and then casts the result to T. If the stored object is
   ''' not a T, CType raises InvalidCastException. On a miss the default, boxed as Object, is what
   ''' gets cast back.
   ''' </summary>
   Public Shared Function ExtractObject(Of T)(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As T, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As T
      Return CType(ExtractValue(Of Object)(AddressOf from.TryGetObject, name, [default], errLog, nodeName, defDesc), T)
   End Function

   ''' <summary>
   ''' Strict object read: a missing tag throws from the core before the cast to T is attempted.
   ''' </summary>
   Public Shared Function ExtractObject(Of T)(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As T
      Return CType(ExtractValue(Of Object)(AddressOf from.TryGetObject, name, nodeName), T)
   End Function

   ''' <summary>
   ''' This is the first of the per-type groups, and each group below follows the same three-member
   ''' shape. The first member defaults and optionally logs. The second is an ExtractValue overload
   ''' selected by the default's type. The third throws on a missing tag. Only the bound Try method
   ''' and the type differ between groups.
   ''' </summary>
   Public Shared Function ExtractInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Short, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Short
      Return ExtractValue(Of Short)(AddressOf from.TryGetInt16, name, [default], errLog, nodeName, defDesc)
   End Function

   ''' <summary>
   ''' Overload resolution chooses this member only when the default argument is statically Short. A
   ''' plain integer literal such as 5 is Integer in VB, so it resolves to the Int32 overload
   ''' instead; pass CShort(5) or 5S to reach this one.
   ''' </summary>
   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Short, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Short
      Return ExtractInt16(from, name, [default], errLog, nodeName, defDesc)
   End Function

   ''' <summary>
   ''' Strict form: it uses no default and no log, and throws when the tag is absent.
   ''' </summary>
   Public Shared Function ExtractInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Short
      Return ExtractValue(Of Short)(AddressOf from.TryGetInt16, name, nodeName)
   End Function

   Public Shared Function ExtractUInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UShort, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UShort
      Return ExtractValue(Of UShort)(AddressOf from.TryGetUInt16, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UShort, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UShort
      Return ExtractUInt16(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractUInt16(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As UShort
      Return ExtractValue(Of UShort)(AddressOf from.TryGetUInt16, name, nodeName)
   End Function

   ''' <summary>
   ''' Same pattern for Int32. Because VB types integer literals as Int32, this is the overload an
   ''' untyped literal default reaches through ExtractValue.
   ''' </summary>
   Public Shared Function ExtractInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int32, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int32
      Return ExtractValue(Of Int32)(AddressOf from.TryGetInt32, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int32, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int32
      Return ExtractInt32(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Int32
      Return ExtractValue(Of Int32)(AddressOf from.TryGetInt32, name, nodeName)
   End Function

   Public Shared Function ExtractUInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UInt32, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UInt32
      Return ExtractValue(Of UInt32)(AddressOf from.TryGetUInt32, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UInt32, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UInt32
      Return ExtractUInt32(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractUInt32(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As UInt32
      Return ExtractValue(Of UInt32)(AddressOf from.TryGetUInt32, name, nodeName)
   End Function

   ''' <summary>
   ''' For Int64 the literal suffix L, or a Long variable, is needed to steer ExtractValue to this
   ''' overload rather than the Int32 one.
   ''' </summary>
   Public Shared Function ExtractInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int64, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int64
      Return ExtractValue(Of Int64)(AddressOf from.TryGetInt64, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Int64, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Int64
      Return ExtractInt64(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Int64
      Return ExtractValue(Of Int64)(AddressOf from.TryGetInt64, name, nodeName)
   End Function

   Public Shared Function ExtractUInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UInt64, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UInt64
      Return ExtractValue(Of UInt64)(AddressOf from.TryGetUInt64, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As UInt64, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As UInt64
      Return ExtractUInt64(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractUInt64(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As UInt64
      Return ExtractValue(Of UInt64)(AddressOf from.TryGetUInt64, name, nodeName)
   End Function

   ''' <summary>
   ''' Single uses the F suffix on literals. A literal like 1.5 is Double and selects the Double
   ''' overload.
   ''' </summary>
   Public Shared Function ExtractSingle(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Single, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Single
      Return ExtractValue(Of Single)(AddressOf from.TryGetSingle, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Single, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Single
      Return ExtractSingle(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractSingle(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Single
      Return ExtractValue(Of Single)(AddressOf from.TryGetSingle, name, nodeName)
   End Function

   ''' <summary>
   ''' Double group. Under Option Strict, a Double default cannot silently narrow to Single, which
   ''' keeps the choice between these two overloads unambiguous.
   ''' </summary>
   Public Shared Function ExtractDouble(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Double, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Double
      Return ExtractValue(Of Double)(AddressOf from.TryGetDouble, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Double, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Double
      Return ExtractDouble(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractDouble(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Double
      Return ExtractValue(Of Double)(AddressOf from.TryGetDouble, name, nodeName)
   End Function

   ''' <summary>
   ''' Decimal group; D-suffixed literals select the ExtractValue overload here.
   ''' </summary>
   Public Shared Function ExtractDecimal(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Decimal, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Decimal
      Return ExtractValue(Of Decimal)(AddressOf from.TryGetDecimal, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Decimal, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Decimal
      Return ExtractDecimal(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractDecimal(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Decimal
      Return ExtractValue(Of Decimal)(AddressOf from.TryGetDecimal, name, nodeName)
   End Function

   ''' <summary>
   ''' Boolean group; when logged, the default is shown via ToString as "True" or "False".
   ''' </summary>
   Public Shared Function ExtractBoolean(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Boolean, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Boolean
      Return ExtractValue(Of Boolean)(AddressOf from.TryGetBoolean, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Boolean, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Boolean
      Return ExtractBoolean(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractBoolean(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Boolean
      Return ExtractValue(Of Boolean)(AddressOf from.TryGetBoolean, name, nodeName)
   End Function

   ''' <summary>
   ''' Date group. When logged, the default's text comes from Date.ToString, so its format follows
   ''' the current culture.
   ''' </summary>
   Public Shared Function ExtractDate(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Date, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Date
      Return ExtractValue(Of Date)(AddressOf from.TryGetDate, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Date, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Date
      Return ExtractDate(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractDate(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Date
      Return ExtractValue(Of Date)(AddressOf from.TryGetDate, name, nodeName)
   End Function

   ''' <summary>
   ''' TimeSpan group. A logged default appears in TimeSpan's standard text form, for example
   ''' "00:05:00" for five minutes.
   ''' </summary>
   Public Shared Function ExtractTimeSpan(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As TimeSpan, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As TimeSpan
      Return ExtractValue(Of TimeSpan)(AddressOf from.TryGetTimeSpan, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As TimeSpan, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As TimeSpan
      Return ExtractTimeSpan(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractTimeSpan(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As TimeSpan
      Return ExtractValue(Of TimeSpan)(AddressOf from.TryGetTimeSpan, name, nodeName)
   End Function

   Public Shared Function ExtractByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Byte, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Byte
      Return ExtractValue(Of Byte)(AddressOf from.TryGetByte, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Byte, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Byte
      Return ExtractByte(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Byte
      Return ExtractValue(Of Byte)(AddressOf from.TryGetByte, name, nodeName)
   End Function

   ''' <summary>
   ''' SByte group; as with Short, a literal default must be converted explicitly to select the
   ''' ExtractValue overload here.
   ''' </summary>
   Public Shared Function ExtractSByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As SByte, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As SByte
      Return ExtractValue(Of SByte)(AddressOf from.TryGetSByte, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As SByte, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As SByte
      Return ExtractSByte(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractSByte(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As SByte
      Return ExtractValue(Of SByte)(AddressOf from.TryGetSByte, name, nodeName)
   End Function

   ''' <summary>
   ''' Guid group. Guid is a structure, so a default of Guid.Empty is still a real value and is
   ''' logged as its text form rather than as "Nothing".
   ''' </summary>
   Public Shared Function ExtractGuid(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Guid, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Guid
      Return ExtractValue(Of Guid)(AddressOf from.TryGetGuid, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Guid, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Guid
      Return ExtractGuid(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractGuid(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Guid
      Return ExtractValue(Of Guid)(AddressOf from.TryGetGuid, name, nodeName)
   End Function

   ''' <summary>
   ''' String group. The default may be Nothing: it is returned as is on a miss, and the log text
   ''' shows "Nothing" unless defDesc is given.
   ''' </summary>
   Public Shared Function ExtractString(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As String, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As String
      Return ExtractValue(Of String)(AddressOf from.TryGetString, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As String, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As String
      Return ExtractString(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractString(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As String
      Return ExtractValue(Of String)(AddressOf from.TryGetString, name, nodeName)
   End Function

   ''' <summary>
   ''' Complex group for System.Numerics.Complex. A logged default uses Complex.ToString, whose
   ''' exact text comes from that library.
   ''' </summary>
   Public Shared Function ExtractComplex(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Complex, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Complex
      Return ExtractValue(Of Complex)(AddressOf from.TryGetComplex, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractValue(ByVal from As IInputArchiveNode, ByVal name As String, ByVal [default] As Complex, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As Complex
      Return ExtractComplex(from, name, [default], errLog, nodeName, defDesc)
   End Function

   Public Shared Function ExtractComplex(ByVal from As IInputArchiveNode, ByVal name As String, ByVal nodeName As String) As Complex
      Return ExtractValue(Of Complex)(AddressOf from.TryGetComplex, name, nodeName)
   End Function

   ' this will be the standard value extraction function that all the others in this class will call - it leverages the "try" idiom
   Public Delegate Function TryGet(Of T)(ByVal key As String, ByRef value As T) As Boolean
   ''' <summary>
   ''' Defaulting core. It calls tryFunc once, returns the read value on success, and on a miss
   ''' returns [default] unchanged. The Log only decides whether the miss is also recorded; it never
   ''' changes the result. Example: ExtractInt32(node, "Count", 10, log) on a node without "Count",
   ''' with no nodeName, returns 10 and logs: A value of type "Int32" with tag "Count" was not found
   ''' in the input node for "UNKNOWN". Used the default value of "10".
   ''' </summary>
   Public Shared Function ExtractValue(Of T)(ByVal tryFunc As TryGet(Of T), ByVal name As String, ByVal [default] As T, ByVal errLog As Log, Optional ByVal nodeName As String = "", Optional ByVal defDesc As String = "") As T
      ' Gives the ByRef argument a defined starting value. Whatever tryFunc writes there is
      ' ignored when it returns False.
      Dim value As T = CType(Nothing, T)
      If (Not tryFunc(name, value)) Then
         ' Without a log a miss is silent, which suits callers for which an absent tag is normal.
         If (errLog Is Nothing) Then
            Return [default]
         Else
            ' These reassign only the local parameter copies, so the caller's strings are
            ' untouched.
            If (String.IsNullOrEmpty(nodeName)) Then nodeName = "UNKNOWN"
            ' IsNothing is True only for a null reference, so value-type defaults such as 0 or
            ' False always go through ToString. A String or Object default of Nothing prints as
            ' "Nothing" instead of causing a null call. A caller-supplied defDesc replaces this
            ' text, for example to describe the default in domain terms.
            If (String.IsNullOrEmpty(defDesc)) Then defDesc = (If(IsNothing([default]), "Nothing", [default].ToString()))
            ' Logged as a warning with Nothing as the third argument. GetType(T).Name gives the
            ' runtime type name, such as "Int16" or "Object", not the VB keyword.
            errLog.AddEntry(LogCategories.Warning, String.Format("A value of type ""{0}"" with tag ""{1}"" was not found in the input node for ""{2}"".  Used the default value of ""{3}"".", GetType(T).Name, name, nodeName, defDesc), Nothing)
            Return [default]
         End If
      Else
         ' A found value is returned without any logging, even when it equals the default.
         Return value
      End If
   End Function

   ''' <summary>
   ''' Strict core: the tag must be present. Unlike the defaulting core, an empty nodeName is not
   ''' replaced with "UNKNOWN", so the message then reads for "".
   ''' </summary>
   Public Shared Function ExtractValue(Of T)(ByVal tryFunc As TryGet(Of T), ByVal name As String, ByVal nodeName As String) As T
      Dim value As T = Nothing
      ' Throws the base System.Exception type, so only a handler for Exception itself catches it.
      ' The message names the type, tag and node to help trace a malformed input.
      If (Not tryFunc(name, value)) Then Throw New Exception(String.Format("A value of type ""{0}"" with tag ""{1}"" was not found in the input node for ""{2}"" and no default value is available.", GetType(T).Name, name, nodeName))
      Return value
   End Function

End Class
