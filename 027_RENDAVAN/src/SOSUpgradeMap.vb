''' <summary>
''' Represents post-optimization upgrades at a System-Of-Systems (SOS) level.
''' </summary>
<Serializable>
Public Class SOSUpgradeMap
    Inherits UpgradeMap

    ''' <summary>
    ''' This collection is keyed by each map's Model name, which is the same key that
    ''' ResetModelUpgrade removes by. Clone(False) yields an empty collection of this same type, and
    ''' Clone(True) copies the contents.
    ''' </summary>
    <Serializable>
    Private Class ModUpgKeyedCol
        Inherits KeyedCollection(Of String, ModelUpgradeMap)


        Public Sub New()
        End Sub

        Public Sub New(copy As KeyedCollection(Of String, ModelUpgradeMap))
            MyBase.New(copy)
        End Sub

        Protected Overrides Function GetKeyForItem(item As ModelUpgradeMap) As String
            Return item.Model
        End Function

        Public Overrides Function Clone(Optional withContents As Boolean = True) As KeyedCollection(Of String, ModelUpgradeMap)
            If Not withContents Then
                Return New ModUpgKeyedCol
            Else
                Return New ModUpgKeyedCol(Me)
            End If
        End Function
    End Class

    ''' <summary>
    ''' This collection is keyed by each map's Echelon name, which matches the key that
    ''' ResetEchelonUpgrade removes by.
    ''' </summary>
    <Serializable>
    Private Class EchUpgKeyedCol
        Inherits KeyedCollection(Of String, EchelonUpgradeMap)


        Public Sub New()
        End Sub

        Public Sub New(copy As KeyedCollection(Of String, EchelonUpgradeMap))
            MyBase.New(copy)
        End Sub

        Protected Overrides Function GetKeyForItem(item As EchelonUpgradeMap) As String
            Return item.Echelon
        End Function

        Public Overrides Function Clone(Optional withContents As Boolean = True) As KeyedCollection(Of String, EchelonUpgradeMap)
            If Not withContents Then
                Return New EchUpgKeyedCol
            Else
                Return New EchUpgKeyedCol(Me)
            End If
        End Function
    End Class

    ''' <summary>
    ''' Shared, empty placeholders used whenever a map has no model or echelon upgrades. Writers
    ''' replace them with a new collection before adding, so the shared instance stays empty.
    ''' </summary>
    <NonSerialized>
    Private Shared ReadOnly EMPTY_MODEL_MAP As New ModUpgKeyedCol
    <NonSerialized>
    Private Shared ReadOnly EMPTY_ECHELON_MAP As New EchUpgKeyedCol

    Private _sos As String
    Private _modelUpgrades As KeyedCollection(Of String, ModelUpgradeMap)
    Private _echelonUpgrades As KeyedCollection(Of String, EchelonUpgradeMap)
    Private _evalNum As Integer

    Private _IsAnInjection As Boolean

    ''' <summary>
    ''' IsAnInjection is a plain flag. The copy constructor does not carry it over, so a clone
    ''' starts with False.
    ''' </summary>
    Public Property IsAnInjection As Boolean
        Get
            Return Me._IsAnInjection
        End Get
        Set(value As Boolean)
            Me._IsAnInjection = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the name of the SOS.
    ''' </summary>
    Public Property SystemOfSystems As String
        Get
            Return Me._sos
        End Get
        Protected Friend Set(value As String)
            Me._sos = value
        End Set
    End Property

    ''' <summary>
    ''' Gets upgrades for the specified model.
    ''' </summary>
    Default Public ReadOnly Property ModelUpgradeMap(ofModel As String) As ModelUpgradeMap
        Get
            ' Returns Nothing when the model has no entry, rather than raising an error.
            Dim upgs As ModelUpgradeMap = Nothing
            Me._modelUpgrades.TryGetItem(ofModel, upgs)
            Return upgs
        End Get
    End Property

    ''' <summary>
    ''' Gets upgrades for the model at the specified index.
    ''' </summary>
    Default Public ReadOnly Property ModelUpgradeMap(index As Integer) As ModelUpgradeMap
        Get
            ' Positional access follows the collection's order. ResetModelUpgrade appends at the
            ' end, while the mutable subclass can insert at a chosen index.
            Return Me._modelUpgrades.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets upgrades for each model.
    ''' </summary>
    Public ReadOnly Property ModelUpgradeMaps As ReadOnlyKeyedCollection(Of String, ModelUpgradeMap)
        Get
            Return New ReadOnlyKeyedCollection(Of String, ModelUpgradeMap)(Me._modelUpgrades)
        End Get
    End Property

    ''' <summary>
    ''' Gets upgrades for the specified echelon.
    ''' </summary>
    Public ReadOnly Property EchelonUpgradeMap(ofEchelon As String) As EchelonUpgradeMap
        Get
            Dim upgs As EchelonUpgradeMap = Nothing
            Me._echelonUpgrades.TryGetItem(ofEchelon, upgs)
            Return upgs
        End Get
    End Property

    ''' <summary>
    ''' Gets upgrades for the echelon at the specified index.
    ''' </summary>
    Public ReadOnly Property EchelonUpgradeMap(index As Integer) As EchelonUpgradeMap
        Get
            Return Me._echelonUpgrades.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' Gets upgrades for each echelon.
    ''' </summary>
    Public ReadOnly Property EchelonUpgradeMaps As ReadOnlyKeyedCollection(Of String, EchelonUpgradeMap)
        Get
            Return New ReadOnlyKeyedCollection(Of String, EchelonUpgradeMap)(Me._echelonUpgrades)
        End Get
    End Property

    ''' <summary>
    ''' Gets the evaluation number for which these upgrades apply.
    ''' </summary>
    Public Property EvaluationNumber As Integer
        Get
            Return Me._evalNum
        End Get
        Protected Friend Set(value As Integer)
            Me._evalNum = value
        End Set
    End Property

    ''' <summary>
    ''' Both results go through the copy constructor. The mutable flag is passed down, so the nested
    ''' model and echelon maps are cloned with the same mutability.
    ''' </summary>
    Public Overrides Function Clone(Optional mutable As Boolean = False) As UpgradeMap
        If Not mutable Then
            Return New SOSUpgradeMap(Me)
        Else
            Return New MutableSOSUpgradeMap(Me)
        End If
    End Function

    ''' <summary>
    ''' The fields are pointed back at the placeholders instead of emptying the collections, so any
    ''' collection shared with another holder is left as it was. The evaluation number and injection
    ''' flag keep their values.
    ''' </summary>
    Protected Friend Overrides Sub Clear()
        Me._sos = String.Empty
        Me._modelUpgrades = EMPTY_MODEL_MAP
        Me._echelonUpgrades = EMPTY_ECHELON_MAP
        MyBase.Clear()
    End Sub

    ''' <summary>
    ''' Only Nothing is replaced by the placeholder. An empty, non-null collection is adopted as it
    ''' is.
    ''' </summary>
    Protected Friend Sub ResetModelUpgrades(modUpgs As KeyedCollection(Of String, ModelUpgradeMap))
        Me._modelUpgrades = If(modUpgs, EMPTY_MODEL_MAP)
    End Sub

    ''' <summary>
    ''' This either replaces or adds, keyed by Model. Example: with A and B stored, resetting A
    ''' removes the old A and adds the new one at the end, giving the order B, A.
    ''' </summary>
    Protected Friend Sub ResetModelUpgrade(upgMap As ModelUpgradeMap)
        If Me._modelUpgrades Is EMPTY_MODEL_MAP Then
            Me._modelUpgrades = New ModUpgKeyedCol
        End If

        Me._modelUpgrades.Remove(upgMap.Model)
        Me._modelUpgrades.Add(upgMap)
    End Sub

    ''' <summary>
    ''' This exposes the live collection, not a wrapper. The mutable subclass removes and inserts
    ''' through it directly.
    ''' </summary>
    Protected Friend ReadOnly Property ModelUpgrades As KeyedCollection(Of String, ModelUpgradeMap)
        Get
            Return Me._modelUpgrades
        End Get
    End Property

    Protected Friend Sub ResetEchelonUpgrades(modUpgs As KeyedCollection(Of String, EchelonUpgradeMap))
        Me._echelonUpgrades = If(modUpgs, EMPTY_ECHELON_MAP)
    End Sub

    ''' <summary>
    ''' This mirrors ResetModelUpgrade, keyed by Echelon.
    ''' </summary>
    Protected Friend Sub ResetEchelonUpgrade(upgMap As EchelonUpgradeMap)
        If Me._echelonUpgrades Is EMPTY_ECHELON_MAP Then
            Me._echelonUpgrades = New EchUpgKeyedCol
        End If

        Me._echelonUpgrades.Remove(upgMap.Echelon)
        Me._echelonUpgrades.Add(upgMap)
    End Sub

    Protected Friend ReadOnly Property EchelonUpgrades As KeyedCollection(Of String, EchelonUpgradeMap)
        Get
            Return Me._echelonUpgrades
        End Get
    End Property

    ''' <summary>
    ''' The base receives the timeframe, option upgrades and requested responses. A Nothing model or
    ''' echelon collection becomes the placeholder, while non-null collections are adopted by
    ''' reference.
    ''' </summary>
    Protected Friend Sub New(
                   sos As String,
                   tfi As TimeframeInformation,
                   optUpgrades As KeyedCollection(Of String, OptionUpgradeMap),
                   desResps As KeyedCollection(Of String, RequestedResponse),
                   modUpgs As KeyedCollection(Of String, ModelUpgradeMap),
                   echUpgs As KeyedCollection(Of String, EchelonUpgradeMap),
                   evalNum As Integer)

        MyBase.New(tfi, optUpgrades, desResps)
        Me._sos = sos
        Me.ResetModelUpgrades(modUpgs)
        Me.ResetEchelonUpgrades(echUpgs)
        Me._evalNum = evalNum
    End Sub

    ''' <summary>
    ''' This makes a deep copy. Clone(False) gives an empty collection of the source's own type, and
    ''' then each nested map is cloned with the mutable flag and added, so the copy and the source
    ''' share no nested map objects.
    ''' </summary>
    Protected Friend Sub New(copy As SOSUpgradeMap, Optional mutable As Boolean = False)
        MyBase.New(copy, mutable)

        Me._sos = copy._sos
        Me._evalNum = copy._evalNum

        ' An empty source, whether the placeholder or an adopted collection with zero items, maps
        ' to the placeholder rather than to a new empty collection.
        If copy._modelUpgrades Is EMPTY_MODEL_MAP OrElse copy._modelUpgrades.Count = 0 Then
            Me._modelUpgrades = EMPTY_MODEL_MAP
        Else
            Me._modelUpgrades = copy._modelUpgrades.Clone(False)
            For Each mu As ModelUpgradeMap In copy._modelUpgrades
                Me._modelUpgrades.Add(mu.Clone(mutable))
            Next
        End If

        If copy._echelonUpgrades Is EMPTY_ECHELON_MAP OrElse copy._echelonUpgrades.Count = 0 Then
            Me._echelonUpgrades = EMPTY_ECHELON_MAP
        Else
            Me._echelonUpgrades = copy._echelonUpgrades.Clone(False)
            For Each eu As EchelonUpgradeMap In copy._echelonUpgrades
                Me._echelonUpgrades.Add(eu.Clone(mutable))
            Next
        End If
    End Sub
End Class
