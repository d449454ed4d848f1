''' <summary>
''' Represents post-optimization upgrades at a System-Of-Systems (SOS) level.
''' </summary>
<Serializable>
Public Class MutableSOSUpgradeMap
    Inherits SOSUpgradeMap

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
    ''' Gets or sets upgrades for the option at the specified index.
    ''' </summary>
    Default Public Overloads Property OptionUpgradeMap(index As Integer) As OptionUpgradeMap
        Get
            Return MyBase.OptionUpgradeMap(index)
        End Get
        Set(value As OptionUpgradeMap)
            ' Removing first and then inserting moves the entry. Example: with [A, B, C],
            ' setting index 2 to B gives [A, C] after removal, then [A, C, B]. The index is
            ' checked against the count after removal.
            Dim allUpgs As KeyedCollection(Of String, OptionUpgradeMap) = Me.OptionUpgrades

            allUpgs.Remove(value.Option)
            allUpgs.Insert(index, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets upgrades for each option.
    ''' </summary>
    Public Overloads ReadOnly Property OptionUpgradeMaps As KeyedCollection(Of String, OptionUpgradeMap)
        Get
            ' Returns the live collection rather than a read-only wrapper, so edits go
            ' straight into this map.
            Return Me.OptionUpgrades
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets upgrades for the specified model.
    ''' </summary>
    Public Overloads Property ModelUpgradeMap(ofModel As String) As ModelUpgradeMap
        Get
            Return MyBase.ModelUpgradeMap(ofModel)
        End Get
        Set(value As ModelUpgradeMap)
            ' Replaces any map for value.Model; the ofModel argument is used only by the
            ' getter.
            Me.ResetModelUpgrade(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets upgrades for the model at the specified index.
    ''' </summary>
    Public Overloads Property ModelUpgradeMap(index As Integer) As ModelUpgradeMap
        Get
            Return MyBase.ModelUpgradeMap(index)
        End Get
        Set(value As ModelUpgradeMap)
            ' Same remove-then-insert move as for options. With [A, B, C], setting index 0 to
            ' C gives [C, A, B].
            Dim allUpgs As KeyedCollection(Of String, ModelUpgradeMap) = Me.ModelUpgrades

            allUpgs.Remove(value.Model)
            allUpgs.Insert(index, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets upgrades for each model.
    ''' </summary>
    Public Overloads ReadOnly Property ModelUpgradeMaps As KeyedCollection(Of String, ModelUpgradeMap)
        Get
            ' The live model collection, editable in place.
            Return Me.ModelUpgrades
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets upgrades for the specified echelon.
    ''' </summary>
    Public Overloads Property EchelonUpgradeMap(ofEchelon As String) As EchelonUpgradeMap
        Get
            Return MyBase.EchelonUpgradeMap(ofEchelon)
        End Get
        Set(value As EchelonUpgradeMap)
            ' Replaces any map for value.Echelon; the ofEchelon argument is used only by the
            ' getter.
            Me.ResetEchelonUpgrade(value)
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets upgrades for the echelon at the specified index.
    ''' </summary>
    Public Overloads Property EchelonUpgradeMap(index As Integer) As EchelonUpgradeMap
        Get
            Return MyBase.EchelonUpgradeMap(index)
        End Get
        Set(value As EchelonUpgradeMap)
            ' Same remove-then-insert move as for models, applied to the echelon collection.
            Dim allUpgs As KeyedCollection(Of String, EchelonUpgradeMap) = Me.EchelonUpgrades

            allUpgs.Remove(value.Echelon)
            allUpgs.Insert(index, value)
        End Set
    End Property

    ''' <summary>
    ''' Gets upgrades for each echelon.
    ''' </summary>
    Public Overloads ReadOnly Property EchelonUpgradeMaps As KeyedCollection(Of String, EchelonUpgradeMap)
        Get
            Return Me.EchelonUpgrades
        End Get
    End Property

    Public Sub New(
                   sos As String,
                   tfi As TimeframeInformation,
                   optUpgrades As KeyedCollection(Of String, OptionUpgradeMap),
                   desResps As KeyedCollection(Of String, RequestedResponse),
                   modUpgs As KeyedCollection(Of String, ModelUpgradeMap),
                   echUpgs As KeyedCollection(Of String, EchelonUpgradeMap),
                   evalNum As Integer)

        MyBase.New(sos, tfi, optUpgrades, desResps, modUpgs, echUpgs, evalNum)
    End Sub

    ''' <summary>
    ''' Always builds a mutable deep copy. Every child map is cloned as mutable.
    ''' </summary>
    Public Sub New(copy As SOSUpgradeMap)
        MyBase.New(copy, True)
    End Sub
End Class
