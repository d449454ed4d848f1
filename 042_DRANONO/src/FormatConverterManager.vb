' Keeps a registry that maps application versions to converter types for one pair of native input
' and output types, and creates a converter for a requested version. SetConverter checks and
' stores types, and GetConverterInstance looks up a version and instantiates the matching type
' with the given arguments. Both share the sorted map, so converters must be registered before
' they are looked up.
Imports Common.Exceptions
Imports Common.Reflection

Public Class FormatConverterManager(Of NativeInputT, NativeOutputT)

  Private ReadOnly _managedType As Type
  ''' <summary>
  ''' Sorted ascending by version, so the loop in GetConverterInstance meets the lowest qualifying
  ''' version first.
  ''' </summary>
  Private ReadOnly _converterMap As SortedDictionary(Of Version, Type)

  ''' <summary>
  ''' The object type name of the format converter interface specified by the generic parameters
  ''' of this template
  ''' </summary>
  Private Shared ReadOnly CONVERTER_TYPE_NAME As String =
          GetType(IFormatConverter(Of NativeInputT, NativeOutputT)).Name

  Public Sub SetConverter(forAppVersion As Version, convType As Type)

    ' The type must implement this exact closed interface, so implementing it with other type
    ' arguments fails the check.
    If Array.IndexOf(convType.GetInterfaces(),
                     GetType(IFormatConverter(Of NativeInputT, NativeOutputT))) < 0 Then Throw New ApplicationError(
               "An attempt was made to register a serialized data format converter of type """ &
                convType.FullName & """ which does not inherit from " & CONVERTER_TYPE_NAME &
                " for native input type """ & GetType(NativeInputT).Name &
                """ and native output type """ & GetType(NativeOutputT).Name & """.")

    ' A later registration for the same version replaces the earlier type.
    _converterMap(forAppVersion) = convType

  End Sub

  Public Function GetConverterInstance(forAppVersion As Version, ParamArray args() As Object) _
                As IFormatConverter(Of NativeInputT, NativeOutputT)

    Dim retConvType As Type = Nothing
    If Not _converterMap.TryGetValue(forAppVersion, retConvType) Then

      ' Iterate through the registered converters and find the first one
      ' for which the key is greater than or equal to the specified version
      For Each keyValuePair As KeyValuePair(Of Version, Type) In _converterMap
        ' With converters for 1.0 and 2.0, a request for 1.5 gets the 2.0 type, while a request
        ' for 2.5 finds none and throws below.
        If keyValuePair.Key >= forAppVersion Then
          retConvType = keyValuePair.Value
          Exit For
        End If
      Next
    End If

    If retConvType Is Nothing Then Throw New ApplicationError(
               "An attempt was made to retrieve a serialized data format converter" &
               " for application version " & forAppVersion.ToString() &
               " of type """ & _managedType.FullName & """.  There is no record of" &
               " a suitable converter for that version.")

    Return CreateObjectInstance(Of IFormatConverter(Of NativeInputT, NativeOutputT))(retConvType, args)

  End Function

  Public Sub New(managedType As Type)
    ' The map starts empty, so any lookup before SetConverter throws.
    _converterMap = New SortedDictionary(Of Version, Type)
    _managedType = managedType
  End Sub


End Class
