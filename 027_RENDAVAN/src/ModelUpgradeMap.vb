''' <summary>
''' Represents post-optimization upgrades at the level of one model of an SOS.
''' </summary>
<Serializable>
Public Class ModelUpgradeMap
    Inherits UpgradeMap

    Private _model As String

    ''' <summary>
    ''' Gets the name of the model.
    ''' </summary>
    Public Property Model As String
        Get
            Return Me._model
        End Get
        Protected Friend Set(value As String)
            Me._model = value
        End Set
    End Property

    ''' <summary>
    ''' The mutable flag picks the result type and is passed down to every option clone.
    ''' </summary>
    Public Overrides Function Clone(Optional mutable As Boolean = False) As UpgradeMap
        If Not mutable Then
            Return New ModelUpgradeMap(Me)
        Else
            Return New MutableModelUpgradeMap(Me)
        End If
    End Function

    Protected Friend Overrides Sub Clear()
        Me._model = String.Empty
        MyBase.Clear()
    End Sub

    Protected Friend Sub New(
                   model As String,
                   tfi As TimeframeInformation,
                   optUpgrades As KeyedCollection(Of String, OptionUpgradeMap),
                   desResps As KeyedCollection(Of String, RequestedResponse))

        MyBase.New(tfi, optUpgrades, desResps)
        Me._model = model
    End Sub

    ''' <summary>
    ''' Deep copy of the option upgrades; requested responses are shared with the source.
    ''' </summary>
    Protected Friend Sub New(copy As ModelUpgradeMap, Optional mutable As Boolean = False)
        MyBase.New(copy, mutable)
        Me._model = copy._model
    End Sub
End Class

''' <summary>
''' Represents a mutable ModelUpgradeMap instance.
''' </summary>
<Serializable>
Public Class MutableModelUpgradeMap
    Inherits ModelUpgradeMap

    ''' <summary>
    ''' The setter keys by the value's own Option through ResetOptionUpgrade. The ofOption
    ''' argument is used only by the getter.
    ''' </summary>
    Default Public Overloads Property OptionUpgradeMap(ofOption As String) As OptionUpgradeMap
        Get
            Return MyBase.OptionUpgradeMap(ofOption)
        End Get
        Set(value As OptionUpgradeMap)
            Me.ResetOptionUpgrade(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets upgrades for each option: the live collection, editable in place.
    ''' </summary>
    Public Overloads ReadOnly Property OptionUpgradeMaps As KeyedCollection(Of String, OptionUpgradeMap)
        Get
            Return Me.OptionUpgrades
        End Get
    End Property

    Public Sub New(
                   model As String,
                   tfi As TimeframeInformation,
                   optUpgrades As KeyedCollection(Of String, OptionUpgradeMap),
                   desResps As KeyedCollection(Of String, RequestedResponse))

        MyBase.New(model, tfi, optUpgrades, desResps)
    End Sub

    ''' <summary>
    ''' Always builds a mutable deep copy.
    ''' </summary>
    Public Sub New(copy As ModelUpgradeMap)
        MyBase.New(copy, True)
    End Sub
End Class
