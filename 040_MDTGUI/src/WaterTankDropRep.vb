''' <summary>
''' Describes a water storage tank as a palette item that can be dragged onto the diagram. It
''' carries an optional starting spec and uses it to build a new WaterStorageTank inside a given
''' WaterNetwork. The diagram's drop dispatcher decides whether a drag is allowed. The rep's
''' StringID serves as the base name for new tanks.
''' </summary>
Public Class WaterTankDropRep
    Inherits DroppableDiagramItemRep

#Region "Properties"

    ''' <summary>
    ''' Left as Nothing by the one-argument constructor.
    ''' </summary>
    Public ReadOnly Property InitialBaselineSpec() As WaterStorageTankSpec
    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of WaterStorageTankSpec)

    Public ReadOnly Property TankName() As String
        Get
            Return Me.StringID
        End Get
    End Property

#End Region

#Region "Code"

    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As DragEventArgs)
        'Should never really drop tanks
    End Sub

    ''' <summary>
    ''' Builds a tank named from TankName and the network's existing tanks. The baseline spec is
    ''' always assigned, even when it is Nothing. The allowable specs are copied only when present,
    ''' so a rep made from a spec gives the tank that spec as its single allowable entry.
    ''' </summary>
    Public Function MakeItem(ByVal wn As WaterNetwork) As WaterStorageTank
        Dim wstName As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterStorageTank)(TankName, 1, wn.Tanks, True, False)
        Dim newWST As New WaterStorageTank(wn, wstName)
        newWST.BaselineSpecification = InitialBaselineSpec
        If Not InitialAllowableSpecs Is Nothing Then
            InitialAllowableSpecs.CopyTo(newWST.Specifications)
        End If
        Return newWST
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Common.Logging.Log)
        Return DispatchAllowedDropEffects(Of WaterTankDropRep)(Me, onNode, evt, Nothing)
    End Function

    Public Sub New(ByVal newWTName As String)
        MyBase.New(newWTName)
    End Sub

    Public Sub New(ByVal newGenName As String, ByVal initSpec As WaterStorageTankSpec)
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        ' The single spec serves as both the baseline and the only allowable choice.
        _InitialAllowableSpecs = {initSpec}
    End Sub

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.WaterTank
    End Function

    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterStorageTank), "Name")
        End Get
    End Property

#End Region 'Code

End Class
