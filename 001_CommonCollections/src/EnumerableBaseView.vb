Imports Out = System.Collections.Generic

''' <summary>A Read-Only View of a Collection Class, used to fake Covariance.</summary>
<Serializable()> _
Public Class EnumerableBaseView(Of TrueT As BaseT, BaseT)
    Implements Out.IEnumerable(Of BaseT)
#Region "Member Data"
    ''' <summary>The actual guts of what we are faking covariance to</summary>
    Private ReadOnly _guts As Out.IEnumerable(Of TrueT)
#End Region
#Region "Methods"
#Region "IEnumerable(Of T) Implementation"
    ''' <summary>Returns an enumerator that iterates through the collection.</summary>
    Function GetEnumerator() As Out.IEnumerator(Of BaseT) Implements Out.IEnumerable(Of BaseT).GetEnumerator
        ' Each call wraps a fresh enumerator from the wrapped sequence, so separate enumerations
        ' do not share position.
        Return New EnumerableBaseViewEnumerator(Of TrueT, BaseT)(_guts.GetEnumerator)
    End Function
#End Region
#Region "NonGeneric Implementations"
    ''' <summary>Returns an enumerator that iterates through a collection.</summary>
    Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Non-generic callers get the same wrapper, so their items are typed as BaseT as well.
        Return GetEnumerator()
    End Function
#End Region
#End Region
#Region "Constructors"
    Public Sub New(ByVal wrapped As Out.IEnumerable(Of TrueT))
        ' The reference is stored without copying. Enumeration always reflects the wrapped
        ' sequence as it is at that moment.
        _guts = wrapped
    End Sub
#End Region
End Class


''' <summary>Enumerates an EnumerableBaseView</summary>
Friend Class EnumerableBaseViewEnumerator(Of TrueT As BaseT, BaseT)
    Implements Out.IEnumerator(Of BaseT)
#Region "Member Data"
    ''' <summary>The IEnumerator we are wrapping</summary>
    Private _wrapped As Out.IEnumerator(Of TrueT)
#End Region
    Private _disposedValue As Boolean = False
#Region "IEnumerator(Of T) Implementation"
    ''' <summary>Gets the current element in the collection.</summary>
    Public ReadOnly Property Current() As BaseT Implements Global.System.Collections.Generic.IEnumerator(Of BaseT).Current
        Get
            Return _wrapped.Current 'Note, type safety prevents us from wrapping a value that can't be cast this way
        End Get
    End Property


    ''' <summary>Advances the enumerator to the next element of the collection.</summary>
    ''' <Returns>True if the enumerator was advanced to the first or next
    ''' element in the collection, and false if you are at the end.</Returns>
    Function MoveNext() As Boolean Implements Global.System.Collections.IEnumerator.MoveNext
        ' Position is held entirely by the wrapped enumerator.
        Return _wrapped.MoveNext()
    End Function


    ''' <summary>Sets the enumerator to its initial position, which is before the first element in the collection.</summary>
    Sub Reset() Implements Global.System.Collections.IEnumerator.Reset
        ' This only succeeds if the wrapped enumerator supports Reset.
        _wrapped.Reset()
    End Sub


    ''' <summary>Closes this enumerator</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>Closes this enumerator</summary>
    ''' <param name="disposing">Are we actually trying to clean everything up, or did somebody inadvertently clone this object?</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not _disposedValue Then _wrapped.Dispose()
        _disposedValue = True
    End Sub
#End Region

#Region "IEnumerator Implementation"
    ''' <summary>Gets the Current Value the Non-Generic Way</summary>
    Private ReadOnly Property NonGenericIEnumerator_Current() As Object Implements System.Collections.IEnumerator.Current
        Get
            ' This returns the same object the generic Current gives, boxed if TrueT is a value
            ' type.
            Return _wrapped.Current
        End Get
    End Property
#End Region
#Region "Constructors"
    ''' <summary>Wraps an existing IEnumerator class</summary>
    ''' <param name="wrapped">The wrapped IEnumerator.  Throw away all other references
    ''' to this IEnumerator if you pass it in here.</param>
    Public Sub New(ByVal wrapped As Out.IEnumerator(Of TrueT))
        _wrapped = wrapped
    End Sub
#End Region
End Class



''' <summary>A Read-Only View of a Collection Class, used to fake Covariance.</summary>
<Serializable()> _
Public Class EnumerableDerivedView(Of BaseT, DerivedT As BaseT)
    Implements Out.IEnumerable(Of DerivedT)
#Region "Member Data"
    ''' <summary>The actual guts of what we are faking covariance to</summary>
    Private ReadOnly _guts As Out.IEnumerable(Of BaseT)
#End Region
#Region "Methods"
#Region "IEnumerable(Of T) Implementation"
    ''' <summary>Returns an enumerator that iterates through the collection.</summary>
    Function GetEnumerator() As Out.IEnumerator(Of DerivedT) Implements Out.IEnumerable(Of DerivedT).GetEnumerator
        ' Each call wraps a fresh enumerator from the wrapped sequence.
        Return New EnumerableDerivedViewEnumerator(Of BaseT, DerivedT)(_guts.GetEnumerator)
    End Function
#End Region
#Region "NonGeneric Implementations"
    ''' <summary>Returns an enumerator that iterates through a collection.</summary>
    Function NonGenericGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function
#End Region
#End Region
#Region "Constructors"
    Public Sub New(ByVal wrapped As Out.IEnumerable(Of BaseT))
        ' The reference is stored without copying, so changes to wrapped show through.
        _guts = wrapped
    End Sub
#End Region
End Class
