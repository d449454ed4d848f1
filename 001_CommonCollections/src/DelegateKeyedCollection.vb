Imports Common.Util.UtilFuncs
Imports System.Runtime.Serialization

''' <summary>A Keyed collection that uses a user-defined delegate to extract keys from values</summary>
''' <typeparam name="KeyT">The Key class</typeparam><typeparam name="T">The Class of values we are stashing</typeparam>
''' <remarks>Unlike a normal KeyedCollection, you do not have to implement GetKeyForItem(); with this class,
''' keys are extracted from the values by invoking the Extractor delegate.</remarks>
<Serializable()> _
Public Class DelegateKeyedCollection(Of KeyT, T)
    Inherits KeyedCollection(Of KeyT, T)
#Region "Member Data"
    ''' <summary>The function we invoke to get the Key From a given item</summary>
    Private _extractor As UnaryFunction(Of KeyT, T)
#End Region
#Region "Properties"
    ''' <summary>The function we invoke to get the Key From a given item</summary>
    Public ReadOnly Property Extractor() As UnaryFunction(Of KeyT, T)
        Get
            Return _extractor
        End Get
    End Property
#End Region
#Region "Methods"
    ''' <summary>Getting the key for a given Item by invoking the user-supplied delegate</summary>
    ''' <param name="item">The Item we are getting a Key for</param>
    ''' <returns>The Key</returns>
    Protected Overrides Function GetKeyForItem(ByVal item As T) As KeyT
        ' Keys are computed by calling the extractor. It must give the same key for an item for as
        ' long as the item is held. Any exception it throws comes out of this method.
        Return _extractor.Invoke(item)
    End Function
#End Region
#Region "Constructors"
    ''' <summary>Creates a Delegate Keyed Collection that uses a given Delegate to extract keys and the Default Comparer</summary>
    ''' <param name="extractor">The function we want to invoke to get the key from a given item</param>
    Public Sub New(ByVal extractor As UnaryFunction(Of KeyT, T))
        MyBase.New()
        _extractor = extractor
        ' A Nothing extractor fails here as an ArgumentException, rather than at the first key
        ' lookup.
        If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
    End Sub


    ''' <summary>Creates a Delegate Keyed Collection that uses a given Delegate to extract keys and a given comparer</summary>
    ''' <param name="extractor">The function we want to invoke to get the key from a given item</param>
    ''' <param name="compare">The functor we will use for comparing keys</param>
    ''' <param name="threshold">The number of elements allowed before we start calculating hash codes?
    ''' 1 Means do not calculate hash codes except at rank one.  -1 Means never calculate hash codes.</param>
    Public Sub New(ByVal extractor As UnaryFunction(Of KeyT, T), ByVal compare As IEqualityComparer(Of KeyT), Optional ByVal threshold As Integer = 0)
        ' The comparer and threshold go straight to the base class unchanged.
        MyBase.New(compare, threshold)
        _extractor = extractor
        If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
    End Sub


    ''' <summary>Creates a Delegate Keyed Collection that uses a given Delegate to extract keys and the Default Comparer</summary>
    ''' <param name="extractor">The function we want to invoke to get the key from a given item</param>
    ''' <param name="copy">A Collection of objects that we want to be copied in</param>
    ''' <param name="threshold">The number of elements allowed before we start calculating hash codes?
    ''' 1 Means do not calculate hash codes except at rank one.  -1 Means never calculate hash codes.</param>
    ''' <exception cref="ArgumentException">If any of the items in the input Collection
    ''' cannot be added to this dictionary</exception>
    Public Sub New(ByVal extractor As UnaryFunction(Of KeyT, T), ByVal copy As IEnumerable(Of T), Optional ByVal threshold As Integer = 0)
        ' Passing Nothing as the comparer leaves the key comparer to the base class's default.
        MyBase.New(CType(Nothing, IEqualityComparer(Of KeyT)), threshold)
        _extractor = extractor
        If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
        ' The extractor must be assigned and checked before this loop, because each Add derives
        ' its key through GetKeyForItem. A Nothing copy throws here.
        For Each i In copy
            ' Items go in one at a time, so a duplicate key aborts construction at the first
            ' repeat.
            MyBase.Add(i)
        Next
    End Sub


    ''' <summary>Creates a Delegate Keyed Collection that uses a given Delegate to extract keys and a given comparer</summary>
    ''' <param name="extractor">The function we want to invoke to get the key from a given item</param>
    ''' <param name="copy">Another Collection to be copied</param>
    ''' <param name="compare">The functor we will use for comparing keys</param>
    ''' <param name="threshold">The number of elements allowed before we start calculating hash codes?
    ''' 1 Means do not calculate hash codes except at rank one.  -1 Means never calculate hash codes.</param>
    ''' <exception cref="ArgumentException">If any of the items in the input Collection
    ''' cannot be added to this dictionary</exception>
    Public Sub New(ByVal extractor As UnaryFunction(Of KeyT, T), ByVal copy As IEnumerable(Of T), _
                   ByVal compare As IEqualityComparer(Of KeyT), Optional ByVal threshold As Integer = 0)
        MyBase.New(compare, threshold)
        _extractor = extractor
        If _extractor Is Nothing Then Throw New ArgumentException("The extractor supplied to a DelegateKeyedCollection cannot be a null reference")
        ' As above, the items go in only once the extractor is set.
        For Each i In copy
            MyBase.Add(i)
        Next
    End Sub


    ''' <summary>Serialization Constructor</summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region
End Class
