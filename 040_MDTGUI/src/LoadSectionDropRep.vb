' Turns a drop onto the diagram into a new LoadSection on a bus. The shared bus-drop helper calls
' MakeItem to build it and adds it to the bus's LoadSections under an undo pack. The new section
' then gets the stored configuration.
Imports Common.Undoing

Public Class LoadSectionDropRep
  Inherits DroppableDiagramItemRep
  Public Property StoredTierLoadConfiguration As StoredTierLoadConfiguration

  Public ReadOnly Property LoadSectionName As String
    Get
      Return StringID
    End Get
  End Property
  Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)
    ' Item1 is the created section; the line and undo pack are not used further here.
    Dim baseVals As (LoadSection, Line, IUndoPack) = DoDropBusItemOntoDiagram(Of LoadSection)(onto, evt, Function(b As Bus) MakeItem(b), Function(b As Bus, i As LoadSection, u As IUndoPack) b.LoadSections.Add(i, u))
    MDTGoNode.ApplyStoredConfiguration(Me, baseVals.Item1, Nothing)
  End Sub
  Public Overloads Function MakeItem(forBus As Bus) As LoadSection
    Dim startIndex As Integer = 1
    ' The name is built from LoadSectionName, counting from 1, against the sections already on
    ' forBus.
    Dim newName As String = Common.Identified.UtilFuncs.GenerateTempName(Of ILoadSection)(LoadSectionName, startIndex, forBus.LoadSections, True, False)
    Return New LoadSection(forBus, newName)
  End Function
  Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As DragEventArgs) As Common.Util.Pair(Of DragDropEffects, Common.Logging.Log)
    Return DispatchAllowedDropEffects(Of LoadSectionDropRep)(Me, onNode, evt, Nothing)
  End Function
  Public Overrides Function GetImage() As Image
    Return My.Resources.Load
  End Function
  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(LoadSection), "Name")
    End Get
  End Property
  Public Sub New(newLSName As String)
    MyBase.New(newLSName)
  End Sub

  ''' <summary>
  ''' Keeps the given configuration; the single-argument constructor leaves it Nothing.
  ''' </summary>
  Public Sub New(newLSName As String, stlConfig As StoredTierLoadConfiguration)
    MyBase.New(newLSName)
    StoredTierLoadConfiguration = stlConfig
  End Sub
End Class
