''' <summary>
''' Describes a water valve as a palette item that can be dragged onto the diagram. It holds an
''' optional starting spec and uses it to build a new WaterValve inside a given WaterNetwork. Drop
''' permission goes through the shared dispatcher, and the rep's StringID is the base name for new
''' valves.
''' </summary>
Public Class WaterValveDropRep
    Inherits DroppableDiagramItemRep

#Region "Properties"

    Public ReadOnly Property InitialBaselineSpec() As WaterValveSpec
    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of WaterValveSpec)

    Public ReadOnly Property ValveName() As String
        Get
            Return Me.StringID
        End Get
    End Property

#End Region

#Region "Code"

    ''' <summary>
    ''' The body is empty, so a drop through this rep performs no action.
    ''' </summary>
    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As DragEventArgs)
    End Sub

    ''' <summary>
    ''' Builds a valve named from ValveName and the network's existing valves. The baseline spec is
    ''' always assigned, even when it is Nothing. The allowable specs are copied only when the rep
    ''' was built with a spec.
    ''' </summary>
    Public Function MakeItem(ByVal wn As WaterNetwork) As WaterValve
        Dim wstName As String = Common.Identified.UtilFuncs.GenerateTempName(Of WaterValve)(ValveName, 1, wn.Valves, True, False)
        Dim newWST As New WaterValve(wn, wstName)
        newWST.BaselineSpecification = InitialBaselineSpec
        If Not InitialAllowableSpecs Is Nothing Then
            InitialAllowableSpecs.CopyTo(newWST.Specifications)
        End If
        Return newWST
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Common.Logging.Log)
        Return DispatchAllowedDropEffects(Of WaterValveDropRep)(Me, onNode, evt, Nothing)
    End Function

    ''' <summary>
    ''' Leaves both spec properties as Nothing, so MakeItem yields a valve with no baseline spec and
    ''' no specs copied.
    ''' </summary>
    Public Sub New(ByVal newWVName As String)
        MyBase.New(newWVName)
    End Sub

    Public Sub New(ByVal newGenName As String, ByVal initSpec As WaterValveSpec)
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        ' The given spec becomes both the baseline and the single allowable spec.
        _InitialAllowableSpecs = {initSpec}
    End Sub

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.Valve
    End Function

    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(WaterValve), "Name")
        End Get
    End Property

#End Region 'Code

End Class
