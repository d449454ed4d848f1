Imports Common
Imports Common.Entities
Imports Common.Logging
Imports DRANONO

''' <summary>
''' Represents a microgrid dispatchable technology option
''' </summary>
''' <remarks></remarks>
Public MustInherit Class TechnologyOption
    Inherits ModelTechnologyOption

    '''<summary>The name of this type</summary>
    Private Const TYPE_NAME As String = "MDT technology option"

    ''Methods

    '''<summary>Installs this option into the given realization</summary>
    Public MustOverride Sub Install(ByVal subOpt As ModelTechnologySuboption, ByVal into As MicrogridRealization)

    '''<summary>Obtains the purchase cost of the tech</summary>
    Public MustOverride Function ComputePurchaseCost(ByVal subOpt As ModelTechnologySuboption) As Decimal

    '''<summary>Obtains the volume occupied by the tech</summary>
    Public MustOverride Function ComputeVolume(ByVal subOpt As ModelTechnologySuboption) As Double

    '''<summary>Obtains the weight of the tech</summary>
    Public MustOverride Function ComputeWeight(ByVal subOpt As ModelTechnologySuboption) As Double

    ''Properties
    '''<inheritdoc/>
    Public Overrides ReadOnly Property TypeName As String
        Get
            Return TYPE_NAME
        End Get
    End Property

    ''' <summary>The microgrid model myentity is stored in</summary>
    Public Overloads ReadOnly Property Microgrid As Microgrid
        Get
            ' Throws InvalidCastException if the model is not a Microgrid. The constructors
            ' here only take a Microgrid.
            Return DirectCast(myModel, Microgrid)
        End Get
    End Property

    ''Methods
    '''<summary>Create an empty microgrid dispatchable technology option</summary>
    Public Sub New(ByVal forGrid As Microgrid, Optional ByVal name As String = "")
        ' The name defaults to empty. DesignOptionOption passes its design option's StringID
        ' instead.
        MyBase.New(forGrid, name)
    End Sub

    ''' <summary>Clone constructor</summary>
    Public Sub New(ByVal copy As TechnologyOption, ByVal forGrid As Microgrid, Optional copyUID As Boolean = True)
        ' The target microgrid is passed on unchanged to the base clone constructor.
        MyBase.New(copy, forGrid, copyUID)
    End Sub

    ''' <summary>Copy constructor</summary>
    Public Sub New(ByVal copy As TechnologyOption, Optional copyUID As Boolean = True)
        ' The copy stays in the source's microgrid. Use the clone constructor to place it in
        ' another one.
        Me.New(copy, DirectCast(copy.Model, Microgrid), copyUID)
    End Sub
End Class
