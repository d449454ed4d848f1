Imports Common.Logging.UtilFuncs
Imports Common.Logging
Imports Common.Logging.GUI

''' <summary>
''' Shared helpers only; the private constructor below blocks instances.
''' </summary>
Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' Formats and sets an error on the parameter control.<br/>
    ''' Use this instead of the given ErrorProvider control to set error messages if you want the log information to be better integrated.
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="msg"></param>
    ''' <param name="ep"></param>
    ''' <param name="showTags"></param>
    ''' <param name="showCats"></param>
    ''' <param name="alignment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetError(control As Control, msg As LogEntry, ep As C1Common.SuperTooltip.ErrorProvider, showTags As Boolean, Optional showCats As Boolean = True, Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight, Optional htmlIfyMsg As Boolean = True) As LogEntry
        ' Alignment, text and icon are set per control, so other controls on the same provider
        ' keep their own errors. The entry is returned unchanged so the call can wrap its
        ' creation.
        ep.IconAlignment(control) = alignment
        ep.ErrorText(control) = HTMLTabularLogData(msg, showTags, showCats, htmlIfyMsg)
        ep.Icon(control) = msg.Icon
        Return msg
    End Function
    ''' <summary>
    ''' Formats and sets an error on the parameter control.<br/>
    ''' Use this instead of the given ErrorProvider control to set error messages if you want the log information to be better integrated.
    ''' </summary>
    ''' <param name="control"></param>
    ''' <param name="msg"></param>
    ''' <param name="ep"></param>
    ''' <param name="showTags"></param>
    ''' <param name="showCats"></param>
    ''' <param name="alignment"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SetError(control As Control, msg As Log, ep As C1Common.SuperTooltip.ErrorProvider, showTags As Boolean, Optional showCats As Boolean = True, Optional alignment As ErrorIconAlignment = ErrorIconAlignment.MiddleRight, Optional maxEntries As Integer = 12, Optional htmlIfyMsg As Boolean = True) As Log
        ' Same as the LogEntry overload, but formats a whole Log; maxEntries, default 12, goes to
        ' the formatter.
        ep.IconAlignment(control) = alignment
        ep.ErrorText(control) = HTMLTabularLogData(msg, showTags, showCats, maxEntries, htmlIfyMsg)
        ep.Icon(control) = msg.Icon
        Return msg
    End Function

#Region "Real Valued"
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function uRealBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        ' Double.TryParse follows the current culture's decimal and group separators. NaN parses
        ' but fails every comparison, so only realBinding_Parse lets it through.
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        Return Double.TryParse(v, x) AndAlso x >= 0
                                                    End Function, "a non-negative real number")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function realBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        ' No range test here: any text Double.TryParse
                                                        ' reads, including the culture's infinity and NaN
                                                        ' strings, is accepted.
                                                        Return Double.TryParse(v, x)
                                                    End Function, "a real number")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function positiveRealBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        ' Zero is rejected here but accepted by
                                                        ' uRealBinding_Parse.
                                                        Return Double.TryParse(v, x) AndAlso x > 0
                                                    End Function, "a strictly positive real number (>0)")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function negativeRealBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        Return Double.TryParse(v, x) AndAlso x < 0
                                                    End Function, "a strictly negative real number (<0)")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function boundedRealBinding_Parse(qty As String, e As ConvertEventArgs, lower As Double, upper As Double, reset As Double, msgMgr As LogMessageManager) As Boolean
        ' lower and upper are joined into the message in the current culture's number format.
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        ' Both bounds are inclusive: with lower 0 and upper
                                                        ' 10, "10" passes and "10.5" fails. If lower exceeds
                                                        ' upper, every value is rejected.
                                                        Return Double.TryParse(v, x) AndAlso x >= lower AndAlso x <= upper
                                                    End Function, "a real number in the range [" & lower & ", " & upper & "]")
    End Function

    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function lowerBoundedRealBinding_Parse(qty As String, e As ConvertEventArgs, lower As Double, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        Return Double.TryParse(v, x) AndAlso x >= lower
                                                    End Function, "a real number greater than or equal to " & lower)
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function upperBoundedRealBinding_Parse(qty As String, e As ConvertEventArgs, upper As Double, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Double = 0
                                                        Return Double.TryParse(v, x) AndAlso x <= upper
                                                    End Function, "a real number less than or equal to " & upper)
    End Function
#End Region
#Region "Integer Valued"
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function uIntegerBinding_Parse(qty As String, e As ConvertEventArgs, reset As UInteger, msgMgr As LogMessageManager) As Boolean
        ' Parsed as Int64, so text with a decimal point or exponent, such as "2.0", is rejected
        ' even when the value is whole.
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        Return Int64.TryParse(v, x) AndAlso x >= 0
                                                    End Function, "a non-negative integral value")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function uIntegerBinding_Parse(qty As String, e As ConvertEventArgs, reset As Integer, msgMgr As LogMessageManager) As Boolean
        ' Same test as the overload above; only the type of reset differs.
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        Return Int64.TryParse(v, x) AndAlso x >= 0
                                                    End Function, "a non-negative integral value")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function integerBinding_Parse(qty As String, e As ConvertEventArgs, reset As Integer, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        ' Any value in the Int64 range passes, not only
                                                        ' values that fit in an Integer.
                                                        Return Int64.TryParse(v, x)
                                                    End Function, "an integral value")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function positiveIntegerBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        ' Zero is rejected here but accepted by
                                                        ' uIntegerBinding_Parse.
                                                        Return Int64.TryParse(v, x) AndAlso x > 0
                                                    End Function, "a strictly positive integer (>0)")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function negativeIntegerBinding_Parse(qty As String, e As ConvertEventArgs, reset As Double, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        Return Int64.TryParse(v, x) AndAlso x < 0
                                                    End Function, "a strictly negative integer (<0)")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function boundedIntegerBinding_Parse(qty As String, e As ConvertEventArgs, lower As Integer, upper As Integer, reset As Integer, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        ' Bounds are inclusive and compared as Int64, so
                                                        ' lower 1 and upper 5 accept "1" through "5" and
                                                        ' reject "0" and "6".
                                                        Return Int64.TryParse(v, x) AndAlso x >= lower AndAlso x <= upper
                                                    End Function, "an integer in the range [" & lower & ", " & upper & "]")
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function lowerBoundedIntegerBinding_Parse(qty As String, e As ConvertEventArgs, lower As Integer, reset As Integer, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        Return Int64.TryParse(v, x) AndAlso x >= lower
                                                    End Function, "an integer greater than or equal to " & lower)
    End Function
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    Public Shared Function upperBoundedIntegerBinding_Parse(qty As String, e As ConvertEventArgs, upper As Integer, reset As Integer, msgMgr As LogMessageManager) As Boolean
        Return binding_Parse(qty, e, reset, msgMgr, Function(v As String)
                                                        Dim x As Int64 = 0
                                                        Return Int64.TryParse(v, x) AndAlso x <= upper
                                                    End Function, "an integer less than or equal to " & upper)
    End Function
#End Region

    ''' <summary>
    ''' Takes an entered string value from the UI and determines whether to accept the new value before binding it to the model.
    ''' </summary>
    ''' <typeparam name="ResetT">The type parameter of the value to cast to on validated values.</typeparam>
    ''' <param name="qty">The name of the variable.</param>
    ''' <param name="e">The ConvertEventArgs instance filled by .NET when parsing data.</param>
    ''' <param name="reset">The value to assign in e on invalidated values.  Can be of type ResetT, a convertible type, or an implicitly convertible type.</param>
    ''' <param name="msgMgr">A LogMessageManager object to handle errors in reading</param>
    ''' <param name="validTest">A function which takes the string value and converts contained values returning true if acceptable and false otherwise</param>
    ''' <param name="reqStr">A string explaining the requirements of the value.  Typically fits into the sentence "The so and so value must be " & reqStr & "."</param>
    ''' <returns>True on valid values, False otherwise</returns>
    ''' <remarks>
    ''' Note that this function is the default for all UtilFuncs.*binding_Parse functions.
    ''' </remarks>
    Public Shared Function binding_Parse(Of ResetT)(qty As String,
                                                    e As ConvertEventArgs,
                                                    reset As ResetT,
                                                    msgMgr As LogMessageManager,
                                                    validTest As Func(Of String, Boolean),
                                                    reqStr As String) As Boolean
        ' e.Value must not be Nothing, or ToString throws before any check runs.
        Dim val As String = e.Value.ToString()
        If Not validTest(val) Then
            ' The message is built only when the manager will show it; the reset and the False
            ' result happen either way.
            If msgMgr.WillShow Then
                msgMgr.HeaderText = Common.Util.UtilFuncs.EachWordUpper(qty) & " change canceled for the following reason:"
                ' With qty "speed", val "abc" and reqStr "a real number", this reads: Cannot
                ' assign "abc" to the speed field.  The speed value must be a real number.
                msgMgr.Show(MakeErrorLog("Cannot assign """ & val & """ to the " & qty & " field.  The " & qty & " value must be " & reqStr & "."))
            End If
            ' The rejected text is replaced by reset, so the bound value receives reset rather
            ' than what was typed.
            e.Value = reset
            Return False
        End If
        ' On success e.Value is left as entered; converting it to the property type is left to the
        ' binding.
        Return True
    End Function

    ''' <summary>
    ''' Blocks instantiation of the class.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()
    End Sub
End Class
