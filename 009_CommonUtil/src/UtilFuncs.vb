Imports System.ComponentModel.DataAnnotations
Imports System.Reflection
Imports System.Text.RegularExpressions

''' <summary>
''' Just a general cache of utility methods that would
''' be nice to have and simply cannot be found in the .NET library.
''' </summary>
Public NotInheritable Class UtilFuncs

#Region "Utility Types"
    ''' <summary>
    ''' Easy way to get something to call .Equals that doesn't
    ''' ever accidentally return true even when the objects are actually
    ''' pointer (reference) equal.
    ''' </summary>
    ''' <remarks>
    ''' I hope your collections are rather small if you use this.
    ''' </remarks>
    Public Class FalseEqualsTester(Of T)
        Implements IEqualityComparer(Of T)
        ''' <summary>
        ''' Singleton instance to reduce instantiations.
        ''' </summary>
        Public Shared ReadOnly INSTANCE As New FalseEqualsTester(Of T)

        ''' <summary>
        ''' Equals never reports a match, not even for the same reference. A Dictionary or
        ''' HashSet using this comparer treats every added item as new and never finds a key on
        ''' lookup.
        ''' </summary>
        Public Overloads Function Equals(x As T, y As T) As Boolean Implements IEqualityComparer(Of T).Equals
            Return False
        End Function

        ''' <summary>
        ''' When T is a reference type, obj must not be Nothing here.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As T) As Integer Implements IEqualityComparer(Of T).GetHashCode
            Return obj.GetHashCode
        End Function

    End Class

    ''' <summary>
    ''' Wrapper class to turn a delegate comparison into an IComparer.
    ''' </summary>
    Public Class DelegateComparer(Of T)
        Implements IComparer(Of T)

        ''' <summary>
        ''' CompFunc is set only by the constructor. A Nothing f makes every Compare throw.
        ''' </summary>
        Public ReadOnly Property CompFunc As Func(Of T, T, Integer)

        ''' <summary>
        ''' The arguments pass through in order, so f must follow IComparer's sign convention.
        ''' </summary>
        Public Function Compare(ByVal x As T, ByVal y As T) As Integer Implements IComparer(Of T).Compare
            Return CompFunc(x, y)
        End Function

        Public Sub New(ByVal f As Func(Of T, T, Integer))
            _CompFunc = f
        End Sub
    End Class

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Convenience class to reduce a lot of noise in creating HTML-related strings.
    ''' </summary>
    ''' <remarks>
    ''' Many methods herein have an optional parameter that controls whether
    ''' the string is meant to be inserted into HTML or not.<br/>
    ''' For instance, Bold returns "&lt;b&gt;Hello&lt;/b&gt;" if inHTML is true (the default),
    ''' or merely "Hello" otherwise.<br/>
    ''' Because HTML uses Tab and Space differently, that usage should conform to
    ''' the intended semantics.
    ''' </remarks>
    Public NotInheritable Class HTML
        ''' <summary>
        ''' The private constructor leaves only the shared members usable.
        ''' </summary>
        Private Sub New()
        End Sub
        ''' <summary>
        ''' Make everything in str into bold.
        ''' </summary>
        ''' <param name="str">The string to be transformed</param>
        ''' <param name="inHTML">If equals False, just return str and ignore rest of params</param>
        ''' <returns>The bolded string if inHTML = true, else returns str</returns>
        Public Shared Function Bold(ByVal str As String, Optional inHTML As Boolean = True) As String
            Return TagWrap(str, "b", inHTML)
        End Function

        ''' <summary>
        ''' Make everything in str into italic.
        ''' </summary>
        ''' <param name="str">The string to be transformed</param>
        ''' <param name="inHTML">If equals False, just return str and ignore rest of params</param>
        ''' <returns>The italicized string if inHTML = true, else returns str</returns>
        Public Shared Function Italic(ByVal str As String, Optional inHTML As Boolean = True) As String
            Return TagWrap(str, "i", inHTML)
        End Function

        ''' <summary>
        ''' Make everything in str into underlined.
        ''' </summary>
        ''' <param name="str">The string to be transformed</param>
        ''' <param name="inHTML">If equals False, just return str and ignore rest of params</param>
        ''' <returns>The underlined string if inHTML = true, else returns str</returns>
        Public Shared Function Underline(ByVal str As String, Optional inHTML As Boolean = True) As String
            Return TagWrap(str, "u", inHTML)
        End Function

        ''' <summary>
        ''' Make everything in str into the given tag and its matching close tag.
        ''' </summary>
        ''' <param name="str">The string to be transformed</param>
        ''' <param name="tag">The formatting tag name</param>
        ''' <param name="inHTML">If equals False, just return str and ignore rest of params</param>
        ''' <returns>The transformed string if inHTML = true, else returns str</returns>
        Public Shared Function TagWrap(ByVal str As String, ByVal tag As String, Optional inHTML As Boolean = True) As String
            If Not inHTML Then Return str
            ' str and tag go in verbatim with no escaping. A Nothing str concatenates as "",
            ' giving "<b></b>".
            Return "<" & tag & ">" & str & "</" & tag & ">"
        End Function

        ''' <summary>
        ''' Return count copies of a space (" ") roughly equivalent to tabbing by count tabs.
        ''' </summary>
        ''' <param name="inHTML">If equals False, return plain spaces</param>
        ''' <param name="count">The number of times to space</param>
        ''' <returns>The spaces if inHTML = true, else returns count copies of " "</returns>
        Public Shared Function Space(Optional inHTML As Boolean = True, Optional count As Integer = 1) As String
            ' "&nbsp;" keeps browsers from collapsing repeated spaces.
            Dim spaceStr = If(inHTML, "&nbsp;", " ")
            ' A count of 0 gives "". A negative count makes Enumerable.Repeat throw
            ' ArgumentOutOfRangeException.
            Return If(count = 1, spaceStr, String.Concat(Enumerable.Repeat(spaceStr, count)))
        End Function

        ''' <summary>
        ''' Return count copies of a tab, whether HTML or actual tab char.
        ''' </summary>
        ''' <param name="inHTML">If equals False, return actual tab chars</param>
        ''' <param name="count">The number of times to tab</param>
        ''' <returns>The tabs if inHTML = true, else returns count copies of "&lt;tab&gt;"</returns>
        Public Shared Function Tab(Optional inHTML As Boolean = True, Optional count As Integer = 1) As String
            ' Four &nbsp; per tab is the same width HTMLifyBlock uses and PlainTextify turns
            ' back into a tab.
            Dim spaceStr = If(inHTML, "&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
            Return If(count = 1, spaceStr, String.Concat(Enumerable.Repeat(spaceStr, count)))
        End Function

#Disable Warning BC40000 ' Type or member is obsolete
        ''' <summary>
        ''' Return "&amp;lt;" for HTML, or "&lt;" otherwise.
        ''' </summary>
        ''' <param name="inHTML">If equals False, return the plain character</param>
        ''' <returns>"&amp;lt;" if inHTML = true, else returns "&lt;"</returns>
        Public Shared Function LessThan(Optional inHTML As Boolean = True) As String
            Return If(Not inHTML, "<", "&lt;")
        End Function

        ''' <summary>
        ''' Return "&amp;gt;" for HTML, or "&gt;" otherwise.
        ''' </summary>
        ''' <param name="inHTML">If equals False, return the plain character</param>
        ''' <returns>"&amp;gt;" if inHTML = true, else returns "&gt;"</returns>
        Public Shared Function GreaterThan(Optional inHTML As Boolean = True) As String
            Return If(Not inHTML, ">", "&gt;")
        End Function
#Enable Warning BC40000 ' Type or member is obsolete

        ''' <summary>
        ''' Return a carriage return/new line properly for HTML or not.
        ''' </summary>
        ''' <param name="inHTML">If equals False, use Environment.NewLine</param>
        ''' <param name="count">The number of times to new line</param>
        ''' <returns>The line breaks if inHTML = true, else returns count copies of Environment.NewLine</returns>
        Public Shared Function Newline(Optional inHTML As Boolean = True,
                                       Optional count As Integer = 1) As String
            ' "<br>" exactly is what PlainTextify converts back; other spellings would be
            ' removed as tags.
            Dim retVal As String = If(inHTML, "<br>", Environment.NewLine)
            Return If(count = 1, retVal, String.Concat(System.Linq.Enumerable.Repeat(retVal, count)))
        End Function
    End Class
#Enable Warning BC42105 ' Function doesn't return a value on all code paths
#Enable Warning BC42105 ' Function doesn't return a value on all code paths

#Region "Delegates"
    Public Delegate Function NAryFunction(Of RetT)() As RetT
    Public Delegate Sub NArySub()
    ''' <summary>
    ''' RetT comes first here, unlike Func, where the result type is last.
    ''' </summary>
    Public Delegate Function UnaryFunction(Of RetT, ArgT)(ByVal arg As ArgT) As RetT
    Public Delegate Sub UnarySub(Of ArgT)(ByVal arg As ArgT)
    Public Delegate Function BinaryFunction(Of RetT, ArgT1, ArgT2)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2) As RetT
    Public Delegate Sub BinarySub(Of ArgT1, ArgT2)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2)
    Public Delegate Function TernaryFunction(Of RetT, ArgT1, ArgT2, ArgT3)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3) As RetT
    Public Delegate Sub TernarySub(Of ArgT1, ArgT2, ArgT3)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3)

    ''' <summary>
    ''' NullaryFunction and NAryFunction(Of RetT) have the same signature but are distinct
    ''' delegate types, so one is not assignable to a variable of the other.
    ''' </summary>
    Public Delegate Function NullaryFunction(Of RetT)() As RetT
    Public Delegate Sub NullarySub()

    ''' <summary>
    ''' NAryFunction and NArySub are overloaded on type-parameter count, from zero to nine
    ''' arguments.
    ''' </summary>
    Public Delegate Function NAryFunction(Of RetT, ArgT1)(ByVal arg1 As ArgT1) As RetT
    Public Delegate Sub NArySub(Of ArgT1)(ByVal arg1 As ArgT1)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4, ArgT5)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4, ArgT5)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7, ArgT8)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7, ByVal arg8 As ArgT8) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7, ArgT8)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7, ByVal arg8 As ArgT8)
    Public Delegate Function NAryFunction(Of RetT, ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7, ArgT8, ArgT9)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7, ByVal arg8 As ArgT8, ByVal arg9 As ArgT9) As RetT
    Public Delegate Sub NArySub(Of ArgT1, ArgT2, ArgT3, ArgT4, ArgT5, ArgT6, ArgT7, ArgT8, ArgT9)(ByVal arg1 As ArgT1, ByVal arg2 As ArgT2, ByVal arg3 As ArgT3, ByVal arg4 As ArgT4, ByVal arg5 As ArgT5, ByVal arg6 As ArgT6, ByVal arg7 As ArgT7, ByVal arg8 As ArgT8, ByVal arg9 As ArgT9)
#End Region
#End Region ' Utility Types

#Region "String functions"
    ''' <summary>
    ''' Create a property list of the passed items, dropping any with count = 0.
    ''' </summary>
    ''' <param name="includeZeroCountItems">
    ''' False = drop any with count = 0;
    ''' True = behave exactly like MakeItemList(items)
    ''' </param>
    ''' <param name="items">An array or collection of (count, name) where name is the string to output.</param>
    ''' <returns>The string, as per the singleton case if there is only one item, as a two item list if two, and as a property list if more.</returns>
    Public Shared Function MakeItemList(includeZeroCountItems As Boolean, ParamArray items() As (Integer, String)) As String
        If includeZeroCountItems Then
            Return MakeItemList(items)
        End If
        Dim newItems As New List(Of (Integer, String))(items.Count)
        For Each cntStr In items
            ' The Integer converts to Boolean, so any nonzero count, negatives included, keeps
            ' the item; only 0 drops it. If every count is 0, the result is "".
            If cntStr.Item1 Then
                newItems.Add(cntStr)
            End If
        Next
        Return MakeItemList(newItems.ToArray)
    End Function

    ''' <summary>
    ''' Create a property list of the passed items.
    ''' </summary>
    ''' <param name="items">An array or collection of (count, name) where name is the string to output.</param>
    ''' <returns>The string, as per the singleton case if there is only one item, as a two item list if two, and as a property list if more.</returns>
    Public Shared Function MakeItemList(ParamArray items() As (Integer, String)) As String
        Dim itemCount As Integer = items.Count
        If itemCount = 0 Then
            Return String.Empty
        End If

        If itemCount = 1 Then
            ' MakePluralPhrase puts the count first: (1, "apple") gives "1 apple".
            Return MakePluralPhrase(items(0).Item2, items(0).Item1)
        End If

        If itemCount = 2 Then
            ' Two items take no comma: "2 apples and 1 pear".
            Return MakePluralPhrase(items(0).Item2, items(0).Item1) & " and " &
                   MakePluralPhrase(items(1).Item2, items(1).Item1)
        End If

        Dim retVal As New System.Text.StringBuilder(1024)
        ' Every item but the last gets ", ", and "and " follows the last comma: "2 apples, 1
        ' pear, and 3 figs".
        For idx = 0 To items.Count - 2
            retVal.Append(MakePluralPhrase(items(idx).Item2, items(idx).Item1))
            retVal.Append(", ")
        Next
        retVal.Append("and ")
        retVal.Append(MakePluralPhrase(items.Last.Item2, items.Last.Item1))
        Return retVal.ToString
    End Function

    ''' <summary>
    ''' Resolve any environment variables found in the string passed by the caller and replace them with their properly resolved values.
    '''</summary>
    ''' <param name="fromStr">The string to read for environment variables.</param>
    ''' <returns>A string that has any environment variables (in the form "%NAME%") replaced with their value.
    ''' When dealing with environment variables that evaluate to an empty string, it is possible for the 
    ''' returned value to contain invalid path characters (for example paths containing two consecutive back slashes). 
    ''' You should validate file and path name values when using them.
    ''' </returns>
    Public Shared Function ResolveEnvironmentVariables(ByVal fromStr As String) As String
        ' ExpandEnvironmentVariables leaves an undefined %NAME% as it is and throws
        ' ArgumentNullException for Nothing.
        Return System.Environment.ExpandEnvironmentVariables(fromStr)
    End Function

    ''' <summary>
    ''' Compare two items for equality, treating two nulls as equal and a null and a non-null as unequal.
    ''' </summary>
    ''' <typeparam name="T1">Type argument.</typeparam>
    ''' <typeparam name="T2">Type argument.</typeparam>
    ''' <param name="i1">Object.</param>
    ''' <param name="i2">Object.</param>
    ''' <param name="comparer">The comparison operator to use with i1 and i2, or nothing to use the default comparer.</param>
    ''' <returns>Boolean indicating equivalence.</returns>
    Public Shared Function EqualsMaybeNull(Of T1 As Class, T2 As T1)(ByVal i1 As T1, ByVal i2 As T2, Optional ByVal comparer As IEqualityComparer(Of T1) = Nothing) As Boolean
        ' The comparer is defaulted only when both items are non-null. T2 As T1 lets i2 be
        ' passed to a comparer of T1.
        If i1 Is Nothing Then
            Return i2 Is Nothing
        Else
            If i2 Is Nothing Then
                Return False
            Else
                If comparer Is Nothing Then comparer = EqualityComparer(Of T1).Default
                Return comparer.Equals(i1, i2)
            End If
        End If
    End Function

    ''' <summary>
    ''' Get the EnumMember whose Display Attribute's Name property matches dispName.
    ''' </summary>
    ''' <typeparam name="EnumT">The Enumeration in which we seek dispName.</typeparam>
    ''' <param name="dispName">Name to look for.</param>
    ''' <param name="valIfNotFound">Value to return if not found. Optional; defaults to default(EnumT).</param>
    ''' <param name="propName">The Enumeration DisplayAttribute property to compare dispName to.</param>
    ''' <returns>The Enumeration member whose DisplayAttribute's Name property matches dispName, else valIfNotFound.</returns>
    Public Shared Function FindEnumMemberByDisplay(Of EnumT)(ByVal dispName As String,
                                                             Optional ByVal valIfNotFound As EnumT = Nothing,
                                                             Optional ByVal propName As String = "Name") As EnumT

        ' Enum.GetValues returns members in ascending unsigned order of value, so among
        ' duplicate display names the lowest value wins. An EnumT that is not an enumeration
        ' makes GetValues throw ArgumentException.
        For Each val As EnumT In [Enum].GetValues(GetType(EnumT))
            If GetEnumDisplayValue(val, propName) = dispName Then Return val
        Next

        Return valIfNotFound
    End Function

    ''' <summary>
    ''' Get the enumeration whose Name property matches dispName.
    ''' </summary>
    ''' <typeparam name="EnumT">The Enumeration in which we seek dispName.</typeparam>
    ''' <param name="dispName">Name to look for.</param>
    ''' <param name="valIfNotFound">Value to return if not found; optional (defaults to default(EnumT)).</param>
    ''' <param name="propName">Enumeration DisplayAttribute property to compare dispName to.</param>
    ''' <param name="caseInsensitive">OPTIONAL true to lookup case-insensitive</param>
    ''' <returns>The Enumeration member whose DisplayAttribute's Name property matches dispName, else valIfNotFound.
    ''' If the EnumMember has no DisplayAttribute with a '.Name' equal to dispName, then the EnumMember's string
    ''' representation (ToString()) is compared to dispName (ordinal or ordinal ignore case,
    ''' depending on 'caseInsensitive').
    ''' </returns>
    Public Shared Function FindEnumMemberByDisplayOrString(Of EnumT)(ByVal dispName As String,
                                                             Optional ByVal valIfNotFound As EnumT = Nothing,
                                                             Optional ByVal propName As String = "Name",
                                                             Optional ByVal caseInsensitive As Boolean = True) As EnumT
        Dim cmp As StringComparison = If(caseInsensitive, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        For Each val As EnumT In [Enum].GetValues(GetType(EnumT))
            ' Each member's display value is tried before its name. An earlier member matching
            ' by name therefore beats a later member matching by display value.
            If GetEnumDisplayValue(val, propName) = dispName Then
                Return val
            ElseIf dispName.Equals(val.ToString, cmp) Then
                Return val
            End If
        Next
        Return valIfNotFound
    End Function

    ''' <summary>
    ''' Retrieve the string value for the given DisplayAttribute on ofVal.
    ''' </summary>
    ''' <typeparam name="T">Type of ofVal</typeparam>
    ''' <param name="ofVal">Value for which to read attribute property.</param>
    ''' <param name="propName">OPTIONAL: The DisplayAttribute property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetEnumDisplayValue(Of T)(ByVal ofVal As T,
                                                     ByVal Optional propName As String = "Name") As String

        ' ofVal.ToString gives the member name. A combined flags value such as "A, B", or an
        ' undefined number, names no member, so the result is Nothing. GetType(T) is the
        ' static type, so calling with T as [Enum] or Object fails the IsEnum check.
        Return GetEnumDisplayValue(GetType(T), ofVal.ToString, propName)
    End Function

    ''' <summary>
    ''' Retrieve the string value for the given DisplayAttribute on the given enum value.
    ''' </summary>
    ''' <param name="ofType">Enumeration to read.</param>
    ''' <param name="forProp">Member for which to get the attribute property.</param>
    ''' <param name="propName">OPTIONAL: The DisplayAttribute property to return as a string. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetEnumDisplayValue(ByVal ofType As System.Type, ByVal forProp As String, Optional ByVal propName As String = "Name") As String
        Return GetEnumAttributeValue(Of [DisplayAttribute])(ofType, forProp, propName)
    End Function

    ''' <summary>
    ''' Retrieve the string value for the ofVal of the AttributeT's property propName.
    ''' </summary>
    ''' <typeparam name="T">Type of ofVal.</typeparam>
    ''' <typeparam name="AttributeT">An attribute type applied to the enum</typeparam>
    ''' <param name="ofVal">Value for which to read attribute property.</param>
    ''' <param name="propName">OPTIONAL: The AttributeT property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetEnumAttributeValue(Of T, AttributeT As Attribute)(ByVal ofVal As T,
                                                                                ByVal Optional propName As String = "Name") As String
        ' As above, the member is found by ofVal.ToString and GetType(T) must be the
        ' enumeration type itself.
        Return GetEnumAttributeValue(Of AttributeT)(GetType(T), ofVal.ToString, propName)
    End Function

    ''' <summary>
    ''' Retrieve the string value for the forProp's AttributeT's propName.
    ''' </summary>
    ''' <typeparam name="AttributeT">An attribute type applied to the enum</typeparam>
    ''' <param name="ofType">The type of the enum.</param>
    ''' <param name="forProp">The particular enum member to read.</param>
    ''' <param name="propName">OPTIONAL: The AttributeT property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetEnumAttributeValue(Of AttributeT As Attribute)(ByVal ofType As System.Type,
                                                                             ByVal forProp As String,
                                                                             ByVal Optional propName As String = "Name") As String
        If Not ofType.IsEnum Then
            Throw New Common.Exceptions.ApplicationError( _
                        "Cannot use GetEnumAttributeValue On a type that Is Not an enumeration type.")
        End If

        ' Find the specific field info matching the given member.
        Dim memInfo As System.Reflection.MemberInfo() = ofType.GetMember(forProp)

        ' No match means there is no such member; with several matches, the first one is used.
        If memInfo.Length = 0 Then _
            Return Nothing

        ' Try to get the matching attributeValue:
        Dim attributeValue As AttributeT = memInfo.First.GetCustomAttribute(Of AttributeT)()
        ' Nothing unless ofVal has a matching attribute, which it should.
        If attributeValue Is Nothing Then _
            Return Nothing

        ' Hopefully, the specified attribute has the specified properties, find one matching propName
        Dim prop As System.Reflection.PropertyInfo = attributeValue.GetType().GetProperty(propName)

        ' If propName is not a property of the attribute, this is basically an assertion a caller's logic is wrong.
        If prop Is Nothing Then _
            Return Nothing

        ' ToString
        Dim val As Object = prop.GetValue(attributeValue)
        ' The property is read directly, so DisplayAttribute.Name gives the text or resource
        ' key as set, not the localized value GetName() returns.
        Return If(val IsNot Nothing, val.ToString(), Nothing)
    End Function

    ''' <summary>
    ''' Retrieve the string value for the ofType's property propName.
    ''' </summary>
    ''' <typeparam name="AttributeT">An attribute type applied to the type</typeparam>
    ''' <param name="ofType">Type whose attribute to read.</param>
    ''' <param name="propName">OPTIONAL: The AttributeT property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetAttributeValue(Of AttributeT As Attribute)(ByVal ofType As System.Type, Optional ByVal propName As String = "Name") As String
        ' Try to get the matching attributeValue:
        Dim attributeValue As AttributeT = System.Attribute.GetCustomAttribute(ofType, GetType(AttributeT))
        ' Attribute.GetCustomAttribute also considers inherited attributes, and throws
        ' AmbiguousMatchException when more than one matching attribute applies.
        If attributeValue Is Nothing Then _
            Return Nothing

        ' Hopefully, the specified attribute has the specified properties, find one matching propName
        Dim prop As System.Reflection.PropertyInfo = attributeValue.GetType.GetProperty(propName)

        ' If propName is not a property of the attribute, this is basically an assertion a caller's logic is wrong.
        If prop Is Nothing Then _
            Return Nothing

        ' ToString
        Dim val As Object = prop.GetValue(attributeValue)
        Return If(val IsNot Nothing, val.ToString(), Nothing)
    End Function

    ''' <summary>
    ''' Retrieve the string value for the item's property propName.
    ''' </summary>
    ''' <typeparam name="T">The type of the item</typeparam>
    ''' <typeparam name="AttributeT">An attribute type applied to the type</typeparam>
    ''' <param name="propName">OPTIONAL: The AttributeT property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's property value, if found, else nothing.</returns>
    Public Shared Function GetAttributeValue(Of T, AttributeT As Attribute)(
                                                           ByVal Optional propName As String = "Name") As String
        Return GetAttributeValue(Of AttributeT)(GetType(T), propName)
    End Function

    ''' <summary>
    ''' Get the Name property of the TypeName attribute of the given type.
    ''' </summary>
    ''' <param name="ofType">The type whose attribute to read.</param>
    ''' <param name="propName">OPTIONAL: The TypeName property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's "name" property value if found, else nothing.</returns>
    Public Shared Function GetTypeName(ofType As System.Type, Optional propName As String = "Name") As String
        Return GetAttributeValue(Of TypeNameAttribute)(ofType, propName)
    End Function

    ''' <summary>
    ''' Get the Name property of the TypeName attribute of the given T.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="propName">OPTIONAL: The TypeName property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's "name" property value if found, else nothing.</returns>
    Public Shared Function GetTypeName(Of T)(Optional propName As String = "Name") As String
        Return GetAttributeValue(Of TypeNameAttribute)(GetType(T), propName)
    End Function

    ''' <summary>
    ''' Get the Name property of the TypeName attribute of the given T.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="item">Only used to help the compiler infer T.</param>
    ''' <param name="propName">OPTIONAL: The TypeName property to cast to String and return. Default = "Name".</param>
    ''' <returns>String value of attribute's "name" property value if found, else nothing.</returns>
    Public Shared Function GetTypeName(Of T)(ByVal item As T,
                                             Optional ByVal propName As String = "Name") As String
        ' GetType(T) is the compile-time type, not item's runtime type. A derived object
        ' passed as its base type reads the base type's attribute, and item may be Nothing.
        Return GetAttributeValue(Of TypeNameAttribute)(GetType(T), propName)
    End Function

    ''' <summary>
    ''' Get the DisplayName property of the DisplayName attribute of the given type.
    ''' </summary>
    ''' <param name="ofType">The type whose attribute to read.</param>
    ''' <param name="propName">OPTIONAL: The DisplayName property to cast to String and return. Default = "DisplayName".</param>
    ''' <returns>String value of attribute's "DisplayName" property value if found, else nothing.</returns>
    Public Shared Function GetDisplayName(ofType As System.Type, Optional propName As String = "DisplayName") As String
        Return GetAttributeValue(Of System.ComponentModel.DisplayNameAttribute)(ofType, propName)
    End Function

    ''' <summary>
    ''' Get the DisplayName property of the DisplayName attribute of the given T.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="propName">OPTIONAL: The DisplayName property to cast to String and return. Default = "DisplayName".</param>
    ''' <returns>String value of attribute's "DisplayName" property value if found, else nothing.</returns>
    Public Shared Function GetDisplayName(Of T)(Optional propName As String = "DisplayName") As String
        Return GetAttributeValue(Of System.ComponentModel.DisplayNameAttribute)(GetType(T), propName)
    End Function

    ''' <summary>
    ''' Get the DisplayName property of the DisplayName attribute of the given T.
    ''' </summary>
    ''' <typeparam name="T"></typeparam>
    ''' <param name="item">Only used to help the compiler infer T.</param>
    ''' <param name="propName">OPTIONAL: The DisplayName property to cast to String and return. Default = "DisplayName".</param>
    ''' <returns>String value of attribute's "DisplayName" property value if found, else nothing.</returns>
    Public Shared Function GetDisplayName(Of T)(ByVal item As T,
                                                Optional ByVal propName As String = "DisplayName") As String
        ' As with GetTypeName, T decides the type read, not item's runtime type.
        Return GetAttributeValue(Of System.ComponentModel.DisplayNameAttribute)(GetType(T), propName)
    End Function

    ''' <summary>
    ''' Return ifTrue if cond = true, else ifFalse.
    ''' </summary>
    ''' <typeparam name="T">Type arg of ifTrue and ifFalse</typeparam>
    ''' <param name="cond">Condition on which to return one or the other.</param>
    ''' <param name="ifTrue">What to return if cond is true.</param>
    ''' <param name="ifFalse">What to return if cond is false.</param>
    ''' <returns>result is ifTrue if cond is true, else ifFalse.</returns>
    Public Shared Function IIf(Of T)(ByVal cond As Boolean, ByVal ifTrue As T, ByVal ifFalse As T) As T
        ' Both ifTrue and ifFalse are evaluated by the caller before the call, unlike the If
        ' operator.
        If cond Then
            Return ifTrue
        Else
            Return ifFalse
        End If
    End Function
    ''' <summary>
    ''' newVal is written into whichever variable cond selects and then returned; the other
    ''' variable is untouched.
    ''' </summary>
    Public Shared Function AssignIf(Of T)(ByVal cond As Boolean, ByRef ifTrue As T, ByRef ifFalse As T, ByVal newVal As T) As T
        If cond Then
            ifTrue = newVal
            Return ifTrue
        Else
            ifFalse = newVal
            Return ifFalse
        End If
    End Function

    ''' <summary>
    ''' OrdinalIgnoreCase lets "Goose" and "GOOSE" find the entry, and PluralizeIf restores the
    ''' caller's case. Entries whose plural equals the singular leave the word unchanged.
    ''' </summary>
    Private Shared ReadOnly CUSTOM_PLURALS As _
             IDictionary(Of String, String) = _
                 New Dictionary(Of String, String)(10, StringComparer.OrdinalIgnoreCase) From {
                    {"goose", "geese"},
                    {"foot", "feet"},
                    {"beef", "beeves"},
                    {"child", "children"},
                    {"ox", "oxen"},
                    {"datum", "data"},
                    {"data", "data"},
                    {"deer", "deer"},
                    {"moose", "moose"},
                    {"matrix", "matrices"}}
    ''' <summary>
    ''' A look-up table for special singular --> plural transformations.
    ''' </summary>
    ''' <returns>Dictionary(Of String, String) from singular to plural
    ''' of special-case objects like 'goose'.
    ''' </returns>
    Public Shared ReadOnly Property CustomPlurals() As IDictionary(Of String, String)
        Get
            ' This returns the shared dictionary itself, so entries changed through this
            ' property affect every later PluralizeIf call.
            Return CUSTOM_PLURALS
        End Get
    End Property


    ''' <summary>
    ''' Swap(t1, t2) places t1 into t2 and t2 into t1.
    ''' </summary>
    ''' <typeparam name="T">The type of items to be swapped.</typeparam>
    ''' <param name="t1">First object.</param>
    ''' <param name="t2">Second object.</param>
    Public Shared Sub Swap(Of T)(ByRef t1 As T, ByRef t2 As T)
        Dim x As T = t1
        t1 = t2
        t2 = x
    End Sub

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <param name="val1">Hash code to mix.</param>
    ''' <param name="val2">Hash code to mix.</param>
    ''' <returns>Combination of hash codes.</returns>
    Public Shared Function HashCombine(ByVal val1 As Integer, ByVal val2 As Integer) As Integer
        ' -1 - val maps every negative onto 0..Integer.MaxValue without overflow, even for
        ' Integer.MinValue, which plain negation would overflow. As a result x and -1 - x mix
        ' identically; 0 and -1 both become 0.
        Dim uval1 As UInteger = If(val1 >= 0, val1, -1 - val1)
        Dim uval2 As UInteger = If(val2 >= 0, val2, -1 - val2)
        ' The hex literal is typed Integer, so the additions widen to Long and cannot overflow
        ' here. The shifts on uval1 stay UInteger and drop high bits. Long.GetHashCode then
        ' folds both 32-bit halves into the Integer result. Example: HashCombine(0, 0) =
        ' 1640531526.
        Return (uval1 Xor (uval2 + &H9E3779B9 + (uval1 << 6) + (uval1 >> 2))).GetHashCode
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <param name="val1">Hash code to mix.</param>
    ''' <param name="val2">Hash code to mix.</param>
    ''' <param name="val3">Hash code to mix.</param>
    ''' <param name="vals">Hash codes to mix, if any.</param>
    ''' <returns>Combination of hash codes.</returns>
    Public Shared Function HashCombine(ByVal val1 As Integer, ByVal val2 As Integer, ByVal val3 As Integer, ParamArray vals() As Integer) As Integer
        ' This combines left to right, and vals may be empty.
        Dim retVal As Integer = HashCombine(val1, val2)
        retVal = HashCombine(retVal, val3)
        For Each v In vals
            retVal = HashCombine(retVal, v)
        Next
        Return retVal
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <returns>Combination of hash codes of both non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2)(ByVal o1 As T1, ByVal o2 As T2) As Integer
        Dim hash1 As Integer = 0
        Dim hash2 As Integer = 0

        ' A Nothing argument contributes 0, so it hashes like an object whose hash code is 0.
        ' For non-nullable value types this test is always true.
        If o1 IsNot Nothing Then
            hash1 = o1.GetHashCode
        End If

        If o2 IsNot Nothing Then
            hash2 = o2.GetHashCode
        End If

        Return HashCombine(hash1, hash2)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <returns>Combination of hash codes of all non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3)(ByVal o1 As T1, ByVal o2 As T2,
                                                      ByVal o3 As T3) As Integer
        ' Each higher arity folds left: (a, b, c) hashes as HashCombine(HashCombine(a, b),
        ' hash of c), because an Integer's hash code is the Integer itself. Reordering the
        ' arguments changes the result.
        Return HashCombine(Of Integer, T3)(HashCombine(Of T1, T2)(o1, o2), o3)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <returns>Combination of hash codes of all non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4)(ByVal o1 As T1, ByVal o2 As T2,
                                                          ByVal o3 As T3, ByVal o4 As T4) As Integer
        Return HashCombine(Of Integer, T4)(HashCombine(Of T1, T2, T3)(o1, o2, o3), o4)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <typeparam name="T5">Fifth Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <param name="o5">Fifth Object.</param>
    ''' <returns>Combination of hash codes of non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4, T5)(ByVal o1 As T1, ByVal o2 As T2,
                                                              ByVal o3 As T3, ByVal o4 As T4, ByVal o5 As T5) As Integer
        Return HashCombine(Of Integer, T5)(HashCombine(Of T1, T2, T3, T4)(o1, o2, o3, o4), o5)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <typeparam name="T5">Fifth Type.</typeparam>
    ''' <typeparam name="T6">Sixth Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <param name="o5">Fifth Object.</param>
    ''' <param name="o6">Sixth Object.</param>
    ''' <returns>Combination of hash codes non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4, T5,
                                        T6)(ByVal o1 As T1, ByVal o2 As T2, ByVal o3 As T3,
                                           ByVal o4 As T4, ByVal o5 As T5, ByVal o6 As T6) As Integer
        Return HashCombine(Of Integer, T6)(HashCombine(Of T1, T2, T3, T4, T5)(o1, o2, o3, o4, o5), o6)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <typeparam name="T5">Fifth Type.</typeparam>
    ''' <typeparam name="T6">Sixth Type.</typeparam>
    ''' <typeparam name="T7">Seventh Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <param name="o5">Fifth Object.</param>
    ''' <param name="o6">Sixth Object.</param>
    ''' <param name="o7">Seventh Object.</param>
    ''' <returns>Combination of all non-null hash codes.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4, T5,
                                             T6, T7)(ByVal o1 As T1, ByVal o2 As T2, ByVal o3 As T3,
                                                     ByVal o4 As T4, ByVal o5 As T5, ByVal o6 As T6, ByVal o7 As T7) As Integer
        Return HashCombine(Of Integer, T7)(HashCombine(Of T1, T2, T3, T4, T5, T6)(o1, o2, o3, o4, o5, o6), o7)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <typeparam name="T5">Fifth Type.</typeparam>
    ''' <typeparam name="T6">Sixth Type.</typeparam>
    ''' <typeparam name="T7">Seventh Type.</typeparam>
    ''' <typeparam name="T8">Eighth Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <param name="o5">Fifth Object.</param>
    ''' <param name="o6">Sixth Object.</param>
    ''' <param name="o7">Seventh Object.</param>
    ''' <param name="o8">Eighth Object.</param>
    ''' <returns>Combination of hash codes from all non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4, T5,
                                             T6, T7, T8)(ByVal o1 As T1, ByVal o2 As T2, ByVal o3 As T3,
                                                         ByVal o4 As T4, ByVal o5 As T5, ByVal o6 As T6,
                                                         ByVal o7 As T7, ByVal o8 As T8) As Integer
        Return HashCombine(Of Integer, T8)(HashCombine(Of T1, T2, T3, T4, T5, T6, T7)(o1, o2, o3, o4, o5, o6, o7), o8)
    End Function

    ''' <summary>
    ''' Hash code combination.
    ''' </summary>
    ''' <typeparam name="T1">First Type.</typeparam>
    ''' <typeparam name="T2">Second Type.</typeparam>
    ''' <typeparam name="T3">Third Type.</typeparam>
    ''' <typeparam name="T4">Fourth Type.</typeparam>
    ''' <typeparam name="T5">Fifth Type.</typeparam>
    ''' <typeparam name="T6">Sixth Type.</typeparam>
    ''' <typeparam name="T7">Seventh Type.</typeparam>
    ''' <typeparam name="T8">Eighth Type.</typeparam>
    ''' <typeparam name="T9">Ninth Type.</typeparam>
    ''' <param name="o1">First Object.</param>
    ''' <param name="o2">Second Object.</param>
    ''' <param name="o3">Third Object.</param>
    ''' <param name="o4">Fourth Object.</param>
    ''' <param name="o5">Fifth Object.</param>
    ''' <param name="o6">Sixth Object.</param>
    ''' <param name="o7">Seventh Object.</param>
    ''' <param name="o8">Eighth Object.</param>
    ''' <param name="o9">Ninth Object.</param>
    ''' <returns>Combination of hash codes from all non-null items.</returns>
    Public Shared Function HashCombine(Of T1, T2, T3, T4, T5,
                                             T6, T7, T8, T9)(ByVal o1 As T1, ByVal o2 As T2, ByVal o3 As T3,
                                                             ByVal o4 As T4, ByVal o5 As T5, ByVal o6 As T6,
                                                             ByVal o7 As T7, ByVal o8 As T8, ByVal o9 As T9) As Integer
        Return HashCombine(Of Integer, T9)(HashCombine(Of T1, T2, T3, T4, T5, T6, T7, T8)(o1, o2, o3, o4, o5, o6, o7, o8), o9)
    End Function

    ''' <summary>
    ''' Convert an InputT object to the derived type OutputT.
    ''' </summary>
    ''' <typeparam name="InputT">Input type parameter.</typeparam>
    ''' <typeparam name="OutputT">Output type parameter; a subclass of InputT.</typeparam>
    ''' <param name="input">InputT object to convert to OutputT</param>
    ''' <returns>OutputT.</returns>
    Public Shared Function NullConverter(Of InputT, OutputT As InputT)(ByVal input As InputT) As OutputT
        ' CType to a type parameter is a runtime cast. An input that is not an OutputT throws
        ' InvalidCastException, while Nothing stays Nothing for reference types.
        Return CType(input, OutputT)
    End Function

    Public Shared Function MakePair(Of T1, T2)(ByVal first As T1, ByVal second As T2) As Pair(Of T1, T2)
        Return New Pair(Of T1, T2)(first, second)
    End Function

    Public Shared Function MakePair(Of T1, T2)(ByVal tup As (T1, T2)) As Pair(Of T1, T2)
        Return New Pair(Of T1, T2)(tup)
    End Function

    ''' <summary>
    ''' HTML-ify a string: convert to HTML-safe entities.
    ''' </summary>
    ''' <param name="txt">The source text to be htmlified</param>
    ''' <param name="ignoreHTMLBlocks">If true or omitted, ignore text between {lt}html{gt} and {lt}/html{gt} blocks</param>
    ''' <returns>Properly htmlified text</returns>
    Public Shared Function HTMLify(ByVal txt As String, Optional ByVal ignoreHTMLBlocks As Boolean = True) As String
        ' Only the exact lowercase markers "<html>" and "</html>" are recognized. With
        ' ignoreHTMLBlocks False, everything is escaped, the markers included.
        If Not ignoreHTMLBlocks Then _
            Return HTMLifyBlock(txt)

        ' Find first HTML block
        Dim start As Integer = txt.IndexOf("<html>")

        ' If no blocks, convert the whole thing
        If start = -1 Then _
            Return HTMLifyBlock(txt)

        ' Gather up the pieces
        Dim sb As New Text.StringBuilder
        ' First do everything before the block
        sb.Append(HTMLifyBlock(txt.Substring(0, start)))
        ' Now, for each block, append it and then convert everything between this and the next block
        While (start <> -1)
            ' The search starts after the 6-character "<html>", so a closing tag only counts
            ' if it follows the opening one.
            Dim endBlock As Integer = txt.IndexOf("</html>", start + 6)

            ' No end block?
            If endBlock = -1 Then
                ' Just grab the remainder, and return
                sb.Append(txt.Substring(start))
                ' With no closing tag, the rest is copied unescaped, including the "<html>"
                ' marker itself.
                Return sb.ToString
            End If

            ' Found a complete block.  Append it
            Dim length As Integer = endBlock - (start + 6)
            ' Block content is copied verbatim and the markers are dropped. Example: "a<b
            ' <html><i>x</i></html> c" becomes "a&lt;b <i>x</i> c".
            sb.Append(txt.Substring(start + 6, length))

            ' Skip the 7-character "</html>".
            start = endBlock + 7

            ' Look for next block
            Dim nextStart As Integer = txt.IndexOf("<html>", start)
            If nextStart = -1 Then
                ' No more blocks. Just do the remainder of the string
                sb.Append(HTMLifyBlock(txt.Substring(start)))
                Return sb.ToString
            End If

            ' Convert everything from start to nextstart
            Dim len As Integer = nextStart - start
            sb.Append(HTMLifyBlock(txt.Substring(start, len)))
            start = nextStart
        End While

        Return sb.ToString
    End Function
    Private Shared Function HTMLifyBlock(txt As String) As String
        ' "&" must be replaced first. Done later, it would turn the "&lt;", "&gt;" and
        ' "&nbsp;" produced here into "&amp;lt;" and so on. Only Environment.NewLine becomes
        ' "<br>", so a lone line feed stays. Each tab becomes four &nbsp;, the same as
        ' HTML.Tab, which PlainTextify turns back.
        Return HTMLifyOrdinals(txt.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace(Environment.NewLine, "<br>").
                                   Replace(vbTab, "&nbsp;&nbsp;&nbsp;&nbsp;"))
    End Function
    ''' <summary>
    ''' Transform a string with HTML back into plain text, removing tags.
    ''' </summary>
    ''' <param name="txt">A string with HTML, presumably</param>
    ''' <returns>The cleaned string</returns>
    Public Shared Function PlainTextify(ByVal txt As String) As String
        ' We can only evaluate certain patterns
        txt = txt.Replace("<br>", Environment.NewLine)
        ' This removes every remaining tag, including the <sup> wrappers added by
        ' HTMLifyOrdinals, so "3<sup>rd</sup>" returns to "3rd". Only "<br>" exactly became a
        ' newline above; "<br/>" is simply removed here.
        txt = RegEx.Replace(txt, HTML_PAT, String.Empty)
        txt = txt.Replace("&lt;", "<")
        txt = txt.Replace("&gt;", ">")
        ' The four-&nbsp; run must become a tab before single &nbsp; become spaces. In the
        ' other order every tab would come back as four spaces.
        txt = txt.Replace("&nbsp;&nbsp;&nbsp;&nbsp;", vbTab)
        txt = txt.Replace("&nbsp;", " ")
        txt = txt.Replace("&amp;", "&")
        Return txt
    End Function
    ''' <summary>
    ''' Convert ordinals so they display properly (eg from "3rd" to "3<sup>rd</sup>")
    ''' </summary>
    ''' <param name="txt">The text containing the ordinals</param>
    ''' <returns>The string, properly formatted for ordinals</returns>
    Public Shared Function HTMLifyOrdinals(ByVal txt As String) As String
        ' Convert ordinals so they display properly
        txt = RegEx.Replace(txt, TEENS_PAT, "$1<sup>th</sup>")
        ' The teens pass above runs first. "${1}" keeps the group number apart from the
        ' literal 1 that follows, so the two are never read as one number. Example: " 21st"
        ' becomes " 21<sup>st</sup>".
        txt = RegEx.Replace(txt, FIRST_PAT, "${1}1<sup>st</sup>")
        txt = RegEx.Replace(txt, SECOND_PAT, "${1}2<sup>nd</sup>")
        txt = RegEx.Replace(txt, THIRD_PAT, "${1}3<sup>rd</sup>")
        ' This pattern needs no leading whitespace. Numbers converted above are now followed
        ' by "<sup>", not "th", so they are not wrapped twice.
        txt = RegEx.Replace(txt, ORDINAL_PAT, "$1<sup>th</sup>")

        ' Don't worry about teens, the above takes care of them.
        Return txt
    End Function

    ''' <summary>
    ''' Convert Environment.Newline to a line break tag. Good for going from text to HTML.
    ''' </summary>
    ''' <param name="txt">Text to convert</param>
    ''' <returns>Returns text with all Environment.NewLine replaced by a line break tag</returns>
    Public Shared Function HTMLifyNewlines(ByVal txt As String) As String
        Return txt.Replace(Environment.NewLine, "<br>")
    End Function

    ''' <summary>
    ''' Return the given string with the first char uppercased.
    ''' </summary>
    ''' <param name="ofStr">The string to uppercase</param>
    ''' <returns>String with first char uppercased. Empty input returns empty output.</returns>
    Public Shared Function FirstCharUpper(ofStr As String) As String
        If String.IsNullOrEmpty(ofStr) Then _
            Return String.Empty
        ' Char.ToUpper uses the current culture. Nothing input gives "", not Nothing.
        Return Char.ToUpper(ofStr(0)) & ofStr.Substring(1)
    End Function

    ''' <summary>
    ''' Convert the given string to have each word start with an uppercase letter
    ''' </summary>
    ''' <param name="ofStr">String to convert</param>
    ''' <returns>A string with each word converted so that its first character is uppercase</returns>
    Public Shared Function EachWordUpper(ofStr As String) As String
        ' Only an ASCII lowercase letter after whitespace or a hyphen is raised, and nothing
        ' is lowered: "mary-ann o'neil" becomes "Mary-Ann O'neil". Nothing and "" both give
        ' "".
        If String.IsNullOrEmpty(ofStr) Then Return String.Empty
        ' Make first word upper
        ' Make every word that comes after some whitespace start with an upper
        Return RegEx.Replace(FirstCharUpper(ofStr), "[\s-][a-z]", AddressOf CharToUpper)
    End Function
#End Region ' String functions

#Region "English Grammar"
    ''' <summary>
    ''' Break the given phrase into its component words
    ''' </summary>
    ''' <param name="phrase">Phrase to break</param>
    ''' <returns>Array of the component words of the phrase</returns>
    Public Shared Function BreakIntoWords(phrase As String) As String()
        ' Split() with no arguments breaks on any whitespace and keeps empty strings between
        ' adjacent separators, so "a  b" gives {"a", "", "b"}.
        Return phrase.Split()
    End Function

    ''' <summary>
    ''' Return "a phrase" or "an acronym" as appropriate.
    ''' </summary>
    ''' <param name="toPrecede">The phrase that needs an a/an</param>
    ''' <param name="wordIsAcronym">OPTIONAL: if true, treat toPrecede as an acronym</param>
    ''' <returns>"a toPrecede" or "an toPrecede", as appropriate</returns>
    ''' <remarks>Even if wordIsAcronym, we are still looking for the first [sounded] letter of word</remarks>
    Public Shared Function MakeAorAnPhrase(toPrecede As String, Optional wordIsAcronym As Boolean = False) As String
        ' toPrecede is appended as given, untrimmed.
        Return AorAn(toPrecede, wordIsAcronym) & " " & toPrecede
    End Function

    ''' <summary>
    ''' Return the string "a" or "an", which ever is appropriate for the word that follows.
    ''' </summary>
    ''' <param name="toPrecede">The phrase that needs an a/an</param>
    ''' <param name="wordIsAcronym">OPTIONAL: if true, treat toPrecede as an acronym</param>
    ''' <returns>"an" if toPrecede starts with a vowel (or, for an acronym, a letter whose name starts with one); else "a"</returns>
    ''' <remarks>Even if wordIsAcronym, we are still looking for the first [sounded] letter of word</remarks>
    Public Shared Function AorAn(toPrecede As String, Optional wordIsAcronym As Boolean = False) As String
        If toPrecede Is Nothing Then Return "a"

        ' Surrounding whitespace is ignored for the decision. Nothing or blank input gives
        ' "a".
        Dim precede As String = toPrecede.Trim
        If String.IsNullOrEmpty(precede) Then Return "a"

        If wordIsAcronym Then
            ' For acronyms the listed letters take "an": "an FBI" but "a CIA".
            Return If(("aefhilmnorsx".Contains(Char.ToLower(precede.First))), "an", "a")
        Else
            ' Only the first letter decides, not its sound, so "unit" gets "an" and "hour"
            ' gets "a".
            Return If(("aeiou".Contains(Char.ToLower(precede.First))), "an", "a")
        End If
    End Function

    ''' <summary>
    ''' Returns "was" or "were" as appropriate.
    ''' </summary>
    ''' <param name="qty">Number of items</param>
    ''' <returns>"was" if qty is between -1 and +1 inclusive; "were" otherwise</returns>
    Public Shared Function WereOrWas(qty As Double) As String
        ' Every quantity from -1 to 1, including 0 and 0.5, takes "was". IsorAre and ItorThey
        ' treat only exactly 1 as singular.
        If qty <= 1 AndAlso qty >= -1 Then
            Return "was"
        End If
        Return "were"
    End Function

    ''' <summary>
    ''' Returns "was toPrecede" or "were toPrecede" as appropriate.
    ''' </summary>
    ''' <param name="qty">Quantity</param>
    ''' <param name="toPrecede">The phrase that follows was/were</param>
    ''' <returns>WereOrWas(qty) + " " + toPrecede</returns>
    Public Shared Function WereOrWasPhrase(qty As Double, toPrecede As String) As String
        Return WereOrWas(qty) & " " & toPrecede
    End Function

    ''' <summary>
    ''' Returns 1st, 2nd, 3rd, etc.
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns>An int-like representation of value, suffixed with the appropriate English-language ordinal suffix of th/nd/rd/st</returns>
    Public Shared Function ToOrdinal(ByVal value As Integer) As String
        Return value & OrdinalSuffix(value)
    End Function

    ''' <summary>
    ''' Convert value to a st/nd/rd/th appropriate for the suffix of its representation.
    ''' </summary>
    ''' <param name="value">to compute the suffix for.</param>
    ''' <returns>st/nd/rd/th</returns>
    Public Shared Function OrdinalSuffix(value As Integer) As String
        ' VB Mod keeps the sign of value, so negatives never match 1, 2 or 3 below and always
        ' get "th" (-1 gives "-1th"). Examples: 21 gives "st", 111 and 112 give "th", 102
        ' gives "nd".
        Dim check = value Mod 100
        If check < 11 OrElse check > 13 Then ' Teens always take th
            Select Case value Mod 10
                Case 1 : Return "st"
                Case 2 : Return "nd"
                Case 3 : Return "rd"
            End Select
        End If
        Return "th"
    End Function

    ''' <summary>
    ''' Make a phrase of the quantity followed by basePhrase, pluralized unless quantity is 1.
    ''' </summary>
    ''' <param name="basePhrase">Phrase to pluralize.</param>
    ''' <param name="quantity">Number of items.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <returns>"quantity phrase", with the phrase pluralized as needed.</returns>
    Public Shared Function MakePluralPhrase(basePhrase As String, quantity As Integer, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True) As String
        ' Examples: ("item", 0) gives "0 items"; ("red fox", 2) gives "2 red foxes".
        Return quantity.ToString & " " & PluralizeIf(basePhrase, quantity, baseIsAcronym, breakIntoWords)
    End Function

    ''' <summary>
    ''' Same as above, for long numbers.
    ''' </summary>
    ''' <param name="basePhrase">Phrase to pluralize.</param>
    ''' <param name="quantity">Long number.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <returns>"quantity phrase", with the phrase pluralized as needed.</returns>
    Public Shared Function MakePluralPhrase(basePhrase As String, quantity As ULong, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True) As String
        ' ULong widens only to the Double overload of PluralizeIf, since the Integer overload
        ' would be narrowing. The comparison with 1 stays exact.
        Return quantity.ToString & " " & PluralizeIf(basePhrase, quantity, baseIsAcronym, breakIntoWords)
    End Function

    ''' <summary>
    ''' Same as above, for floating point quantities.
    ''' </summary>
    ''' <param name="basePhrase">Phrase to pluralize.</param>
    ''' <param name="quantity">Quantity.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <param name="qtyFormat">Format string for the quantity.</param>
    ''' <returns>"quantity phrase", with the phrase pluralized as needed.</returns>
    Public Shared Function MakePluralPhrase(basePhrase As String, quantity As Double, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True, Optional qtyFormat As String = "N") As String
        ' "N" formats with the current culture and two decimals, so 1.5 gives "1.50 items" and
        ' 1 gives "1.00 item". A value that prints as "1.00" but is not exactly 1 still takes
        ' the plural.
        Return quantity.ToString(qtyFormat) & " " & PluralizeIf(basePhrase, quantity, baseIsAcronym, breakIntoWords)
    End Function

    ''' <summary>
    ''' Pluralize the given word or phrase.
    ''' </summary>
    ''' <param name="baseWord">Word or phrase to pluralize.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <returns>The plural.</returns>
    Public Shared Function Pluralize(baseWord As String, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True) As String
        ' Passing 0 means the quantity-1 shortcut never applies.
        Return PluralizeIf(baseWord, 0, baseIsAcronym, breakIntoWords)
    End Function

    ''' <summary>
    ''' Pluralize the given word or phrase unless quantity is 1.
    ''' </summary>
    ''' <param name="baseWord">Word or phrase to pluralize.</param>
    ''' <param name="quantity">Number of items.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <returns>The plural, or baseWord if quantity is 1.</returns>
    Public Shared Function PluralizeIf(baseWord As String, quantity As Integer, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True) As String
        Return PluralizeIf(baseWord, CDbl(quantity), baseIsAcronym, breakIntoWords)
    End Function

    ''' <summary>
    ''' Pluralize the given word or phrase unless quantity is 1.
    ''' </summary>
    ''' <param name="baseWord">Word or phrase to pluralize.</param>
    ''' <param name="quantity">Quantity.</param>
    ''' <param name="baseIsAcronym">True if acronym.</param>
    ''' <param name="breakIntoWords">True to pluralize only the last word of the phrase.</param>
    ''' <returns>The plural, or baseWord if quantity is 1.</returns>
    Public Shared Function PluralizeIf(baseWord As String, quantity As Double, Optional baseIsAcronym As Boolean = False, Optional breakIntoWords As Boolean = True) As String
        ' The quantity test comes before the Nothing test, so a quantity of exactly 1 returns
        ' baseWord unchanged, even Nothing. Only exactly 1 counts; 1.0000001 pluralizes.
        If quantity = 1 Then Return baseWord
        If baseWord Is Nothing Then Return Nothing
        ' Acronyms skip CUSTOM_PLURALS and the ending rules. "CPU " becomes "CPUs".
        If baseIsAcronym Then Return TrimBack(baseWord) & "s"

        baseWord = TrimBack(baseWord)
        Dim wordToPluralize As String = baseWord
        Dim prefix As String = String.Empty
        ' Break phrase up into words
        ' Make the last word plural
        ' Return first part + pluralized word
        If breakIntoWords Then
            ' Split() breaks on any whitespace, so the last element is the text after the
            ' final whitespace. Example: "red fox" gives "fox" with prefix "red ", and the
            ' final result is "red foxes".
            wordToPluralize = UtilFuncs.BreakIntoWords(baseWord).LastOrDefault
            If wordToPluralize Is Nothing Then _
                Return Nothing
            prefix = baseWord.Remove(baseWord.Length - wordToPluralize.Length, wordToPluralize.Length)
        End If

        ' Look for special-case items that don't follow the rules, or extra punctuation
        Dim pluralWord As String = Nothing
        ' The lookup ignores case, so "Goose" finds "geese", and MatchCase then gives "Geese".
        ' Entries that map to themselves, such as "deer" and "data", leave the word unchanged.
        If CUSTOM_PLURALS.TryGetValue(wordToPluralize, pluralWord) Then _
            Return prefix & MatchCase(wordToPluralize, pluralWord)

        If String.IsNullOrEmpty(wordToPluralize) Then _
            Return prefix & wordToPluralize
        Dim nonPunct As String = TrimBack(wordToPluralize)
        If String.IsNullOrEmpty(nonPunct) Then _
            Return prefix & wordToPluralize

        ' Example: "church" gives (0, "es"), so the result is "churches".
        Dim suffixInfo As Pair(Of Integer, String) = PluralSuffix(nonPunct)
        ' Compute how to properly pluralize this and find the correct form of the plural
        Return prefix & ApplySuffix(nonPunct, suffixInfo)
    End Function
    ''' <summary>
    ''' Convert quantity to "are" or "is" as appropriate
    ''' Use in the form "[There] [are] phrase"
    ''' </summary>
    ''' <param name="quantity">Quantity of things</param>
    ''' <returns>"are" or "is" as appropriate</returns>
    Public Shared Function IsorAre(quantity As Double) As String
        ' Only exactly 1 is singular, so 0 gives "are".
        Return If(quantity = 1, "is", "are")
    End Function

    ''' <summary>
    ''' Convert quantity to "it" or "they" as appropriate.
    ''' </summary>
    ''' <param name="quantity">Quantity of things</param>
    ''' <returns>"it" or "they" as appropriate</returns>
    Public Shared Function ItorThey(quantity As Double) As String
        Return If(quantity = 1, "it", "they")
    End Function

    ''' <summary>
    ''' Compute and apply the suffix transformation to the baseWord. Used internally for pluralization.
    ''' </summary>
    ''' <param name="baseWord">The word base to be transformed</param>
    ''' <param name="suffixInfo">How many chars to chop and what to replace them with</param>
    ''' <returns>The pluralized word</returns>
    Public Shared Function ApplySuffix(baseWord As String, suffixInfo As Pair(Of Integer, String)) As String
        ' Example: "city" with (1, "ies") drops the "y" and gives "cities". The chop count
        ' must not exceed baseWord's length, or Substring throws.
        If suffixInfo.First > 0 Then
            Return baseWord.Substring(0, baseWord.Length - suffixInfo.First) & suffixInfo.Second
        End If

        Return baseWord & suffixInfo.Second
    End Function

    ''' <summary>
    ''' Trim whitespace only from back of given string.
    ''' </summary>
    ''' <param name="fromStr"></param>
    ''' <returns>The string with whitespace trimmed from back</returns>
    Public Shared Function TrimBack(fromStr As String) As String
        ' fromStr must not be Nothing.
        Dim trailer As Integer = fromStr.Length
        While trailer > 0
            If Not Char.IsWhiteSpace(fromStr(trailer - 1)) Then _
                Exit While
            trailer = trailer - 1
        End While
        ' The same instance comes back when there is no trailing whitespace.
        If trailer = fromStr.Length Then _
            Return fromStr
        Return fromStr.Substring(0, trailer)
    End Function
#End Region ' English Grammar

#Region "System Functions"
    ''' <summary>
    ''' Get number of processors available.
    ''' </summary>
    ''' <returns>UInt32, number of processors, 1 if something goes awry.</returns>
    Public Shared Function GetNumberOfProcessors() As UInteger
        ' This reads the NUMBER_OF_PROCESSORS variable, not the runtime. A missing or
        ' non-numeric value, or any exception, gives 1.
        Try
            Dim val As String = Environment.GetEnvironmentVariable( _
                "NUMBER_OF_PROCESSORS")

            Dim result As UInteger = 1UI
            If Not UInteger.TryParse(val, result) Then
                Return 1UI
            End If

            ' TryParse accepts "0", so zero is raised to 1 here.
            If result < 1 Then
                result = 1UI
            End If

            Return result
        Catch ex As Exception
            ' Probably the environment is broken
            Return 1UI
        End Try
    End Function

    ''' <summary>
    ''' Check if str has no lowercase characters.
    ''' </summary>
    ''' <param name="str">string to check</param>
    ''' <returns>True/False</returns>
    Public Shared Function IsUpper(str As String) As Boolean
        ' A string without letters, "" included, counts as both upper and lower.
        For Each k As Char In str
            If Char.IsLower(k) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Check if str has no uppercase characters.
    ''' </summary>
    ''' <param name="str">string to check</param>
    ''' <returns>True/False</returns>
    Public Shared Function IsLower(str As String) As Boolean
        For Each k As Char In str
            If Char.IsUpper(k) Then
                Return False
            End If
        Next
        Return True
    End Function
#End Region ' System functions

#Region "Pluralization (Private)"
    ''' <summary>
    ''' The private constructor leaves only the shared members usable.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A caseChar that is not uppercase, digits and punctuation included, makes c lowercase.
    ''' </summary>
    Private Shared Function MatchCase(ByVal c As Char, ByVal caseChar As Char) As Char
        If Char.IsUpper(caseChar) Then
            Return Char.ToUpper(c)
        Else
            Return Char.ToLower(c)
        End If
    End Function

    ''' <summary>
    ''' Given a singular noun and its plural, return the plural adjusted for case consistency with the singular.
    ''' </summary>
    ''' <param name="baseWord">The singular to be used as a template for case</param>
    ''' <param name="pluralWord">The plural to be modified for case</param>
    ''' <returns>The case-corrected plural</returns>
    Private Shared Function MatchCase(baseWord As String, pluralWord As String) As String
        ' IsUpper is tested first, and a word with no letters passes it, so such a word gets a
        ' fully uppercased plural.
        If IsUpper(baseWord) Then
            Return pluralWord.ToUpper
        End If

        If IsLower(baseWord) Then
            Return pluralWord.ToLower
        End If

        Dim min As Integer = Math.Min(baseWord.Length, pluralWord.Length)
        ' chars is sized to the plural. The first loop writes only up to the divergence index,
        ' and that index never exceeds either word's length.
        Dim chars(pluralWord.Length - 1) As Char
        ' Find end of consistent case
        Dim tweak As Pair(Of Integer, String)
        tweak = ComputePluralDiff(baseWord, pluralWord)

        Dim i As Integer = 0
        ' The loops below share i on purpose. When a VB For loop ends, i holds one past its
        ' last index, so each loop picks up where the one before stopped. For "Goose"/"geese",
        ' tweak.First is 4, so only "G" is copied here and i is 1 when the next loop starts.
        For i = 0 To baseWord.Length - tweak.First - 1
            chars(i) = baseWord(i)
        Next

        ' Positions past the divergence that both words have take the case of the singular's
        ' letter at the same position. For "Goose" the plural letters stay lowercase, so the
        ' result is "Geese".
        For i = i To min - 1
            chars(i) = MatchCase(pluralWord(i), baseWord(i))
        Next

        ' Plural letters beyond the singular's length follow the case of the singular's last
        ' letter, so "Ox" gives "Oxen".
        Dim toCase = If(Char.IsUpper(baseWord.Last), Function(c As Char) Char.ToUpper(c),
                                                     Function(c As Char) Char.ToLower(c))
        For i = i To pluralWord.Length - 1
            chars(i) = toCase(pluralWord(i))
        Next

        Return New String(chars)
    End Function

    ''' <summary>
    ''' Given a singular and its plural, return a two-tuple of a minimum number of chars to chop off
    ''' and chars to append to turn the singular into the plural.
    ''' </summary>
    ''' <param name="baseWord">The singular to be compared to its plural</param>
    ''' <param name="plural">The pluralized singular</param>
    ''' <returns>How many chars of the singular follow the divergence and what chars the plural has after it</returns>
    Private Shared Function ComputePluralDiff(baseWord As String, plural As String) As Pair(Of Integer, String)
        ' If either word is empty, there is nothing to chop and nothing to add.
        If String.IsNullOrEmpty(baseWord) OrElse String.IsNullOrEmpty(plural) Then _
            Return MakePair(0, String.Empty)

        ' Zip to shortest word, chopping off the base word as necessary
        Dim min As Integer = Math.Min(baseWord.Length, plural.Length)
        Dim start As Integer = 0
        ' Find first non-mutual char
        While start < min
            ' Case is ignored so that only spelling differences count. "child"/"children" runs
            ' to 5, giving (0, "ren"); "goose"/"geese" stops at 1, giving (4, "eese").
            If Char.ToLower(baseWord(start)) <> Char.ToLower(plural(start)) Then _
                Exit While
            start = start + 1
        End While
        ' Anything left of baseWord must be chopped off per the def of suffix
        Dim chopped As Integer = Math.Max(0, baseWord.Length - start)

        ' Anything left of plural must be appended to base to get it plural, including everything after the end of base
        Dim appended As String = plural.Substring(start)

        Return MakePair(chopped, appended)
    End Function

    ''' <summary>
    ''' Given the singular, pluralize it and return a pair of the number of chars to chop
    ''' off the end of the singular and the string to append instead
    ''' </summary>
    ''' <param name="baseWord">The singular to be pluralized</param>
    ''' <param name="baseIsAcronym">True if baseWord is an acronym, false if it is an ordinary word</param>
    ''' <returns>Pair(HowManyCharsToChopOffTheEndOfBaseWord, WhatCharsToAppend)</returns>
    Public Shared Function PluralSuffix(ByVal baseWord As String,
                                        Optional ByVal baseIsAcronym As Boolean = False) As Pair(Of Integer, String)
        If String.IsNullOrEmpty(baseWord) Then
            Return MakePair(0, String.Empty)
        End If
        ' Acronyms always get a lowercase "s" and skip the ending rules.
        If baseIsAcronym Then Return MakePair(0, "s")
        ' Only whitespace is trimmed. Trailing punctuation stays and takes part in the ending
        ' tests below.
        Dim nonPunct = TrimBack(baseWord)
        If String.IsNullOrEmpty(nonPunct) Then _
            Return MakePair(0, String.Empty)

        ' A word already ending in "ies" gets no suffix at all. This test must precede the "s"
        ' rule, which would otherwise turn "series" into "serieses".
        If (nonPunct.EndsWith("ies", True, Nothing)) Then Return MakePair(0, String.Empty)
        ' These lowercase tests and the uppercase ones below are case-sensitive, so the suffix
        ' case follows the word's ending: "box" gives "boxes" and "BOX" gives "BOXES". The
        ' case-insensitive tests after them catch mixed endings such as "cH".
        If (nonPunct.EndsWith("s") OrElse
            nonPunct.EndsWith("x") OrElse
            nonPunct.EndsWith("z") OrElse
            nonPunct.EndsWith("ch") OrElse
            nonPunct.EndsWith("sh")) Then Return MakePair(0, "es")
        If (nonPunct.EndsWith("S") OrElse
            nonPunct.EndsWith("X") OrElse
            nonPunct.EndsWith("Z") OrElse
            nonPunct.EndsWith("CH") OrElse
            nonPunct.EndsWith("SH")) Then Return MakePair(0, "ES")
        If (nonPunct.EndsWith("ch", True, Nothing) OrElse
            nonPunct.EndsWith("sh", True, Nothing)) Then Return MakePair(0, "es")

        ' Example: "city" gives (1, "ies"), which ApplySuffix turns into "cities".
        If (nonPunct.EndsWith("y")) Then Return MakePair(1, "ies")
        If (nonPunct.EndsWith("Y")) Then Return MakePair(1, "IES")
        If (nonPunct.EndsWith("a")) Then Return MakePair(1, "ae")
        If (nonPunct.EndsWith("A")) Then Return MakePair(1, "AE")
        If (nonPunct.EndsWith("f")) Then Return MakePair(1, "ves")
        If (nonPunct.EndsWith("F")) Then Return MakePair(1, "VES")

        ' Example: "bureau" gives (3, "eaux"), so "bur" plus "eaux" becomes "bureaux".
        If (nonPunct.EndsWith("eau")) Then Return MakePair(3, "eaux")
        If (nonPunct.EndsWith("EAU")) Then Return MakePair(3, "EAUX")
        If (nonPunct.EndsWith("eau", True, Nothing)) Then Return MakePair(3, "eaux")

        If (nonPunct.EndsWith("nx")) Then Return MakePair(2, "nges")
        If (nonPunct.EndsWith("NX")) Then Return MakePair(2, "NGES")
        If (nonPunct.EndsWith("nx", True, Nothing)) Then Return MakePair(2, "nges")

        If (nonPunct.EndsWith("o")) Then Return MakePair(1, "oes")
        If (nonPunct.EndsWith("O")) Then Return MakePair(1, "OES")
        If (nonPunct.EndsWith("zoon")) Then Return MakePair(4, "zoa")
        If (nonPunct.EndsWith("ZOON")) Then Return MakePair(4, "ZOA")
        If (nonPunct.EndsWith("zoon", True, Nothing)) Then Return MakePair(4, "zoa")

        ' The fallback appends "s", in uppercase when the last character is uppercase: "Dog"
        ' gives "Dogs" and "DOG" gives "DOGS".
        Return MakePair(0, If(Char.IsUpper(nonPunct.Last), "S", "s"))
    End Function

    ''' <summary>
    ''' Uppercase the second character of a two-character match.
    ''' </summary>
    ''' <param name="m">The match.</param>
    ''' <returns>The first character followed by the uppercased second one.</returns>
    Private Shared Function CharToUpper(m As Text.RegularExpressions.Match) As String
        ' EachWordUpper's pattern always yields two characters, the separator and the letter.
        Dim txt As String = m.ToString
        If txt.Length < 2 Then Return String.Empty
        Return txt(0) & Char.ToUpper(txt(1))
    End Function
#End Region ' Pluralization (Private)

#Region "Private Variable Initializers"
    ' Grammar and tense rules
    Private Const FIRST_PAT As String = "(\s[02-9]*)1st" ' not 11th
    ''' <summary>
    ''' These follow FIRST_PAT's pattern: a whitespace, then digits other than 1, then the
    ''' ordinal. " 42nd" matches; " 12nd" does not.
    ''' </summary>
    Private Const SECOND_PAT As String = "(\s[02-9]*)2nd"
    Private Const THIRD_PAT As String = "(\s[02-9]*)3rd"
    ''' <summary>
    ''' This matches digits followed by "th" anywhere, with or without leading whitespace.
    ''' </summary>
    Private Const ORDINAL_PAT As String = "(\d+)th" ' th unless got special case
    ''' <summary>
    ''' Example: " 11th" becomes " 11&lt;sup&gt;th&lt;/sup&gt;", so the teens never reach the
    ''' st/nd/rd patterns.
    ''' </summary>
    Private Const TEENS_PAT As String = "(\s1\d)th" ' Default to a th

    ''' <summary>
    ''' The pattern is non-greedy, so each match stops at the first "&gt;". "." does not match a
    ''' newline, so a tag broken across lines is left in place.
    ''' </summary>
    Private Const HTML_PAT As String = "\<.*?\>" ' everything from < to the next >, since ? makes it non-greedy
#End Region ' Private Variable Initializers

End Class
