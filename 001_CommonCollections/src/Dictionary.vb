Imports System.Runtime.Serialization
Imports Out = System.Collections.Generic

''' <summary>A Better Dictionary that also makes use of stuff in other namespaces</summary>
''' <typeparam name="KeyT">The Type used for the keys of the dictionary</typeparam>
''' <typeparam name="T">The Type used for the value Instances</typeparam>
<Serializable()> _
Public Class Dictionary(Of KeyT, T)
    Inherits Generic.Dictionary(Of KeyT, T)
    Implements IDictionary(Of KeyT, T)
#Region "ReadOnly Members"
    ''' <summary>Gets an IReadOnlyCollection that contains the keys in the dictionary</summary>
    Public ReadOnly Property ReadOnlyKeys() As IReadOnlyCollection(Of KeyT) Implements IDictionary(Of KeyT, T).Keys, IReadOnlyDictionary(Of KeyT, T).Keys
        Get
            ' Each call allocates a new CollectionWrapper around the base dictionary's Keys.
            Return New CollectionWrapper(Of KeyT)(Keys)
        End Get
    End Property


    ''' <summary>Gets an IReadOnlyCollection that contains the values in the dictionary</summary>
    Public ReadOnly Property ReadOnlyValues() As IReadOnlyCollection(Of T) Implements IDictionary(Of KeyT, T).Values, IReadOnlyDictionary(Of KeyT, T).Values
        Get
            ' Each call allocates a new CollectionWrapper around the base dictionary's Values.
            Return New CollectionWrapper(Of T)(Values)
        End Get
    End Property
#End Region
#Region "Contains And Related Methods"
#Region "IReadOnlyCollection(Of KeyValuePair(Of KeyT, T)) Implementations"
    ''' <summary>Copies the entries of this dictionary to an array</summary>
    ''' <param name="array">The array we want to copy the entires into</param>
    ''' <param name="arrayIndex">The index of the array where we want the copy operation to start</param>
    ''' <remarks>The Ordering within the array is the Same as the Ordering within the Dictionary.</remarks>
    Private Sub _IReadOnlyCollection_CopyTo(ByVal array() As Out.KeyValuePair(Of KeyT, T), _
                                            ByVal arrayIndex As Integer) _
                                            Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, T)).CopyTo
        ' Generic.Dictionary exposes this CopyTo only through ICollection, so the cast is needed
        ' to reach it.
        DirectCast(Me, Out.ICollection(Of Out.KeyValuePair(Of KeyT, T))).CopyTo(array, arrayIndex)
    End Sub


    ''' <summary>Reports Whether or not this dictionary contains an Entry with the same Key and Value as the argument</summary>
    ''' <param name="item">The entry to look for</param>
    Private Function _IReadOnlyCollection_Contains(ByVal item As Generic.KeyValuePair(Of KeyT, T)) As Boolean _
                                                   Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, T)).Contains
        ' Through ICollection, the key is matched with the dictionary's key comparer and the value
        ' with the default comparer for T. A missing key gives False.
        Return DirectCast(Me, Out.ICollection(Of Out.KeyValuePair(Of KeyT, T))).Contains(item)
    End Function


    ''' <summary>Determines whether the dictionary contains an entry that equals a specific Key/Value pair.</summary>
    ''' <param name="item">The object to locate in the dictionary.</param>
    ''' <param name="comparer">An equality comparer that we will use to determine equality
    ''' between the item and items in the dictionary.</param>
    Public Overloads Function Contains(ByVal item As Generic.KeyValuePair(Of KeyT, T), _
                                       ByVal comparer As Generic.IEqualityComparer(Of Generic.KeyValuePair(Of KeyT, T))) As Boolean _
                                       Implements IReadOnlyCollection(Of Out.KeyValuePair(Of KeyT, T)).Contains
        ' The comparer is applied to whole pairs, so the dictionary's key comparer plays no part.
        ' This is a linear scan. The comparer must not be Nothing unless the dictionary is empty.
        For Each i In Me
            If comparer.Equals(i, item) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region
#Region "IReadOnlyDictionary(Of KeyT, T) Implementation"
    ''' <summary>determines whether the dictionary contains an entry with a given key.</summary><param name="key">The key to look for.</param>
    Private Function ReadOnlyContainsKey(ByVal key As KeyT) As Boolean _
                                         Implements IReadOnlyDictionary(Of KeyT, T).ContainsKey, IDictionary(Of KeyT, T).ContainsKey
        ' These private members are reachable only through the interfaces. Each one forwards
        ' straight to the Generic.Dictionary member.
        Return MyBase.ContainsKey(key)
    End Function


    ''' <summary>Indicates the number of entries in the dictionary</summary>
    Private ReadOnly Property ReadOnlyCount() As Integer Implements IDictionary(Of KeyT, T).Count
        Get
            ' Count resolves to the inherited Generic.Dictionary property, not to this one.
            Return Count
        End Get
    End Property
#End Region
#End Region
#Region "Indexers"
#Region "IDictionary(Of KeyT, T) Implementation"
    ''' <summary>Retrieves or sets the entry in the dictionary associated with a given key.</summary>
    ''' <param name="key">The key of the value to find.</param>
    ''' <value>The value associated with that key.</value>
    Private Property KeyedItem(ByVal key As KeyT) As T _
    Implements IDictionary(Of KeyT, T).Item, IReadOnlyDictionary(Of KeyT, T).Item
        Get
            ' A missing key throws KeyNotFoundException.
            Return MyBase.Item(key)
        End Get
        Set(ByVal value As T)
            ' The setter adds a new entry or overwrites an existing one.
            MyBase.Item(key) = value
        End Set
    End Property
#End Region
#End Region
#Region "Reads"
#Region "IReadOnlyDictionary(Of KeyT, T) Implementation"
    ''' <summary>Returns the value associated with a given key if there
    ''' exists one, otherwise returns False and gives the default value for that type.</summary>
    ''' <param name="key">The Key to look up</param>
    ''' <param name="value">Receives the Value that has the given key.  If the key cannot 
    ''' be found, we set this value to some sort of default value</param>
    ''' <returns>False if the key was not found, otherwise returns true.</returns>
    Private Function ReadOnlyTryGetValue(ByVal key As KeyT, ByRef value As T) As Boolean _
                                         Implements IReadOnlyDictionary(Of KeyT, T).TryGetValue, IDictionary(Of KeyT, T).TryGetValue
        ' On a miss, value receives the default of T and the result is False.
        Return MyBase.TryGetValue(key, value)
    End Function
#End Region
#End Region
#Region "Constructors"
#Region "Parameterless"
    ''' <summary>Creates an empty Dictionary with the Default Capacity and Key Comparer</summary>
    Public Sub New()
        MyBase.New()
    End Sub
#End Region
#Region "Copy Constructors"
    ''' <summary>Creates a Dictionary that wraps a plain old regular dictionary</summary>
    Public Sub New(ByVal copy As Generic.IDictionary(Of KeyT, T))
        ' Generic.Dictionary's copy constructor uses the default key comparer, not the comparer of
        ' copy.
        MyBase.New(copy)
    End Sub


    ''' <summary>Creates a new Dictionary that copies the entries of an existing IReadOnly Dictionary</summary>
    ''' <param name="copy">An IReadOnlyDictionary to copy from</param>
    ''' <exception cref="ArgumentException">If the input dictionary contains duplicate keys</exception>
    Public Sub New(ByVal copy As IReadOnlyDictionary(Of KeyT, T))
        ' A Nothing comparer makes Generic.Dictionary fall back to the default key comparer.
        Me.New(copy, Nothing)
    End Sub


    ''' <summary>Creates a Dictionary that wraps a plain old regular dictionary</summary>
    Public Sub New(ByVal copy As Out.Dictionary(Of KeyT, T))
        ' copy must not be Nothing, because its Comparer is read before the base constructor runs.
        ' Keeping that comparer means key matching in the copy behaves as it did in the source.
        MyBase.New(copy, copy.Comparer)
    End Sub


    ''' <summary>Creates a Dictionary that wraps a plain old regular dictionary</summary>
    Public Sub New(ByVal copy As Dictionary(Of KeyT, T))
        ' This is the same as the overload above. It is chosen for this class, and it also keeps
        ' the source's comparer.
        MyBase.New(copy, copy.Comparer)
    End Sub
#End Region
#Region "Comparer Constructors"
    ''' <summary>Creates an empty Dictionary with the Default Capacity and a given Key Comparer</summary>
    ''' <param name="comparer">The Key Comparer we will use for this Dictionary</param>
    Public Sub New(ByVal comparer As Generic.IEqualityComparer(Of KeyT))
        MyBase.New(comparer)
    End Sub


    ''' <summary>Creates an empty Dictionary with a given Initial Capacity and Default Key Comparer</summary>
    ''' <param name="initCap">The Initial Capacity that this Dictionary should have</param>
    Public Sub New(ByVal initCap As Integer)
        MyBase.New(initCap)
    End Sub


    ''' <summary>Creates a Dictionary that wraps a plain old regular dictionary, and has a given Comparer</summary>
    ''' <param name="comparer">The Key Comparer we will use for Dictionary</param>
    Public Sub New( _
    ByVal copy As Generic.IDictionary(Of KeyT, T), _
    ByVal comparer As Generic.IEqualityComparer(Of KeyT))
        MyBase.New(copy, comparer)
    End Sub


    ''' <summary>Creates a new Dictionary that copies the entries of an existing IReadOnly Dictionary, and has a given Comparer</summary>
    ''' <param name="copy">An IReadOnlyDictionary to copy from</param>
    ''' <param name="comparer">The Key Comparer we will use for Dictionary</param>
    ''' <exception cref="ArgumentException">If the input dictionary contains duplicate keys</exception>
    Public Sub New( _
    ByVal copy As IReadOnlyDictionary(Of KeyT, T), _
    ByVal comparer As Generic.IEqualityComparer(Of KeyT))
        ' Pre-sizing to copy.Count avoids regrowth while adding. copy must not be Nothing.
        MyBase.New(copy.Count, comparer)
        For Each i In copy
            ' Add throws ArgumentException when two source keys are equal under the given
            ' comparer, even if the source kept them apart.
            MyBase.Add(i.Key, i.Value)
        Next
    End Sub


    ''' <summary>Creates an empty Dictionary with a given Initial Capacity and given Key Comparer</summary>
    ''' <param name="initCap">The Initial Capacity that this Dictionary should have</param>
    ''' <param name="comparer">The Key Comparer we will use for Dictionary</param>
    Public Sub New(ByVal initCap As Integer, ByVal comparer As Generic.IEqualityComparer(Of KeyT))
        MyBase.New(initCap, comparer)
    End Sub


    ''' <summary>Serialization Constructor</summary>
    Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub
#End Region
#End Region
End Class
