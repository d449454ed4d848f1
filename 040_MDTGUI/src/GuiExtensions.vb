Imports System.Runtime.CompilerServices
Imports Common.Entities
Imports Common.Logging

''' <summary>
''' The helpers of the lower Common parts in the extension form the GUI calls them in
''' (<c>name.FirstCharUpper()</c>, <c>list.IsNullOrEmpty</c>, <c>specs.CopyTo(into)</c>, ...). Each
''' only forwards to the shared member of the lower part's UtilFuncs class.
''' </summary>
Friend Module GuiExtensions

    <Extension()> Public Function FirstCharUpper(ofStr As String) As String
        Return Common.Util.UtilFuncs.FirstCharUpper(ofStr)
    End Function

    <Extension()> Public Function EachWordUpper(ofStr As String) As String
        Return Common.Util.UtilFuncs.EachWordUpper(ofStr)
    End Function

    <Extension()> Public Function HTMLify(txt As String, Optional ignoreHTMLBlocks As Boolean = True) As String
        Return Common.Util.UtilFuncs.HTMLify(txt, ignoreHTMLBlocks)
    End Function

    ''' <summary>
    ''' Any receiver whose static type widens to IEntity resolves to this overload. Only values held
    ''' as Object, or as some other unrelated type, reach the Object overload below.
    ''' </summary>
    <Extension()> Public Function GetTypeAndIDString(from As IEntity) As String
        Return Common.Entities.UtilFuncs.GetTypeAndIDString(from)
    End Function

    <Extension()> Public Function GetTypeAndIDString(from As Object) As String
        Return Common.Entities.UtilFuncs.GetTypeAndIDString(from)
    End Function

    ''' <summary>
    ''' IntoColT is inferred from tc, so the caller gets back its own collection type rather than
    ''' ICollection(Of T) and can chain further calls on it.
    ''' </summary>
    <Extension()> Public Function CopyTo(Of T, IntoColT As System.Collections.Generic.ICollection(Of T))(fc As IEnumerable(Of T), tc As IntoColT) As IntoColT
        Return Common.Collections.UtilFuncs.CopyTo(Of T, IntoColT)(fc, tc)
    End Function

    ''' <summary>
    ''' As an extension method this can be called on a variable that is Nothing without a prior null
    ''' check, since no instance member is dereferenced at the call site.
    ''' </summary>
    <Extension()> Public Function IsNullOrEmpty(Of T)(cont As IEnumerable(Of T)) As Boolean
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(cont)
    End Function

    <Extension()> Public Function IsNullOrEmpty(cont As Array) As Boolean
        Return Common.Collections.UtilFuncs.IsNullOrEmpty(cont)
    End Function

    <Extension()> Public Function IsNullOrEmpty(l As Log) As Boolean
        Return Common.Logging.UtilFuncs.IsNullOrEmpty(l)
    End Function

    ''' <summary>
    ''' Cast(Of IEntity) is needed because T may be a value type, and IEnumerable(Of T) then has no
    ''' covariant conversion to IEnumerable(Of IEntity). A Nothing fromEnts makes Cast throw
    ''' ArgumentNullException.
    ''' </summary>
    <Extension()> Public Function CheckNotesForToDos(Of T As IEntity)(fromEnts As IEnumerable(Of T), Optional toDoLog As Log = Nothing, Optional ignoreCase As Boolean = True) As Log
        Return Common.Entities.UtilFuncs.CheckNotesForToDos(fromEnts.Cast(Of IEntity)(), toDoLog, ignoreCase)
    End Function

    ''' <summary>
    ''' The default threshold of 500 applies only when the caller omits it. Otherwise the caller's
    ''' value is passed on unchanged.
    ''' </summary>
    <Extension()> Public Sub ExecuteForEach(Of T)(vals As IEnumerable(Of T), act As Action(Of T), Optional threshold As Integer = 500)
        Common.Threading.UtilFuncs.ExecuteForEach(Of T)(vals, act, threshold)
    End Sub

End Module
