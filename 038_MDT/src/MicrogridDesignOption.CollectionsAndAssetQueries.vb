Imports System.Drawing
Imports Common
Imports Common.Events
Imports Common.Events.UtilFuncs
Imports Common.Entities
Imports Common.Identified
Imports Common.Identified.IdentifiedFunc
Imports Common.Entities.EntityFunc
Imports Common.Time.TimeFunc
Imports Common.ManagedUnits.IGeneratorFunc
Imports Common.Databinding.DataBindingFunc
Imports Common.Util
Imports Common.Exceptions.ExceptionFuncs
Imports Common.DataManagement.DataManagementFuncs
Imports Common.Databinding

Partial Public Class MicrogridDesignOption
    Inherits MicrogridEntity
    Implements IOptionalEntity
    Implements IComplexOption








    ''' <summary>
    ''' All nodes.
    ''' </summary>
    Private WithEvents myNodes As UIDObservableKeyedBindingListWithUndo(Of Node)

    ''' <summary>
    ''' The design options for the buses.
    ''' </summary>
    Private WithEvents myBusOpts As BusOptionMap

    ''' <summary>
    ''' All lines.
    ''' </summary>
    Private WithEvents myLines As UIDObservableKeyedBindingListWithUndo(Of Line)

    ''' <summary>
    ''' All switches.
    ''' </summary>
    Private WithEvents mySwitches As UIDObservableKeyedBindingListWithUndo(Of Switch)

    ''' <summary>
    ''' All transformers.
    ''' </summary>
    Private WithEvents myTransformers As UIDObservableKeyedBindingListWithUndo(Of Transformer)

    ''' <summary>
    ''' All diesel tanks.
    ''' </summary>
    Private WithEvents myDieselTanks As UIDObservableKeyedBindingListWithUndo(Of DieselTank)

    ''' <summary>
    ''' All propane tanks.
    ''' </summary>
    Private WithEvents myPropaneTanks As UIDObservableKeyedBindingListWithUndo(Of PropaneTank)

    ''' <summary>
    ''' All thermal loads.
    ''' </summary>
    Private WithEvents myThermalLoads As UIDObservableKeyedBindingListWithUndo(Of ThermalLoad)

    ''' <summary>
    ''' All node insertions.
    ''' </summary>
    Private WithEvents myInsertions As UIDObservableKeyedBindingListWithUndo(Of MicrogridDesignOptionNodeInsertion)

    Private WithEvents myTabooReals As TabooList

    ''' <summary>
    ''' Checks if this object has any data or if it is purely metadata.
    ''' i.e. if no assets are present
    ''' </summary>
    Public ReadOnly Property IsEmpty As Boolean Implements IComplexOption.IsEmpty
        Get
            ' A bus option that exists but holds nothing does not make this option non-empty, so
            ' each one is asked for its own emptiness rather than counted.
            For Each bop In myBusOpts
                If Not bop.IsEmpty Then Return False
            Next

            ' Taboo realizations are not checked here, so an option that holds only taboo entries
            ' still reports empty. A new asset list must be added to this chain, or options
            ' holding only that kind of asset will read as empty.
            Return FixedParts.IsEmpty AndAlso myLines.Count = 0 AndAlso myDieselTanks.Count = 0 AndAlso myPropaneTanks.Count = 0 AndAlso myThermalLoads.Count = 0 AndAlso myTransformers.Count = 0 AndAlso mySwitches.Count = 0 AndAlso myInsertions.Count = 0 AndAlso myNodes.Count = 0
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether any of the bus design options has renewable generators.
    ''' </summary>
    Public ReadOnly Property HasRenewableGenerators As Boolean
        Get
            ' Only bus options are consulted, so this is False when there are no bus options.
            For Each bop In BusOptions
                If bop.HasRenewableGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether any of the bus design options has fossil generators.
    ''' </summary>
    Public ReadOnly Property HasFossilGenerators As Boolean
        Get
            ' Only bus options are consulted, so this is False when there are no bus options.
            For Each bop In BusOptions
                If bop.HasFossilGenerators Then Return True
            Next
            Return False
        End Get
    End Property

    Public Function ContainsAsset(Of AssetT As IUniquelyIdentified)(asset As AssetT) As Boolean
        If FixedParts.ContainsAsset(asset) Then Return True
        For Each nop In myBusOpts
            If nop.ContainsAsset(asset) Then Return True
        Next

        ' Every asset list must be passed here, or its members are never found. Fixed parts and
        ' bus options are searched first and return on the first match.
        Return FindAsset(asset, mySwitches, myTransformers, myLines, myDieselTanks, myThermalLoads, myNodes, myInsertions, myPropaneTanks)
    End Function

    Public ReadOnly Property Owner() As IEntity Implements IComplexOption.Owner
        Get
            Return Microgrid
        End Get
    End Property

    Public Overridable Function ComputeBounds() As RectangleF Implements IComplexOption.ComputeBounds
        ' Lines and node insertions are not passed, so they never widen the bounds. The fixed-part
        ' bounds are the starting rectangle.
        Dim bounds As RectangleF = UtilFuncs.ComputeBounds(FixedParts.ComputeBounds(), myTransformers, mySwitches, myDieselTanks, myNodes, myThermalLoads, myPropaneTanks)
        For Each bop In myBusOpts
            ' Each bus option's rectangle is merged into the running bounds, so the result covers
            ' the fixed parts, the direct lists and every bus option.
            bounds = UtilFuncs.ComputeBounds(bounds, bop.ComputeBounds())
        Next
        Return bounds
    End Function

End Class
