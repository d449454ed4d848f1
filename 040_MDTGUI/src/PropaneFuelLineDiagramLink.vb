' A diagram link that draws a propane generator's use of a propane tank as a dash-dot line between
' their nodes; the tie itself lives in the generator's Tanks collection. Deleting the link removes
' the tank from that collection. The link observes its own end-port changes: detaching an end with
' no relink under way starts relinking, MakeRelinkInfo records the generator, tank and moved side
' in _rli, and reattaching to a new node moves the tank tie in one undo pack.
' ShutDownRelinkingOperation clears _rli after each relink.
Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Entities
Imports Common.Logging
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D

Public Class PropaneFuelLineDiagramLink

  Inherits MDTGoLink

  ''' <summary>
  ''' Relink state: the generator and tank the link joined before the drag, and MovingFromTank,
  ''' which is True when the remaining node is not a tank, meaning the tank end was dragged.
  ''' </summary>
  Private Class FLRelinkInfo
    Inherits RelinkInfo

    Public Property Generator As PropaneGenerator
    Public Property Tank As PropaneTank
    Public Property MovingFromTank As Boolean

    Public Sub New()
      MyBase.New()
    End Sub

  End Class

#Region "Properties"
  Public Overrides ReadOnly Property EntityType As String
    Get
      Return "fuel line"
    End Get
  End Property

#End Region

#Region "Methods"

  ''' <summary>
  ''' The link has no entity or property panel of its own; both calls give Nothing.
  ''' </summary>
  Public Overrides Function GetEntity() As IEntity
    Return Nothing
  End Function

  Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
    Return Nothing
  End Function

  ''' <summary>
  ''' Each end may hold either node, so the tank and generator are each looked for on both ends. The
  ''' tank is removed, with the change recorded in undos, only when both are found; otherwise
  ''' nothing happens.
  ''' </summary>
  Public Overrides Sub DeleteEntity(undos As IUndoPack)
    Dim tankNode As PropaneTankDiagramNode = TryCast(FromNode, PropaneTankDiagramNode)
    If tankNode Is Nothing Then tankNode = TryCast(ToNode, PropaneTankDiagramNode)
    If tankNode IsNot Nothing Then
      Dim genNode As PropaneGeneratorDiagramNode = TryCast(FromNode, PropaneGeneratorDiagramNode)
      If genNode Is Nothing Then genNode = TryCast(ToNode, PropaneGeneratorDiagramNode)
      If genNode IsNot Nothing Then
        genNode.PropaneGenerator.Tanks.Remove(tankNode.PropaneTank, undos)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Checks FromNode, then ToNode, so the link's direction does not matter; gives Nothing when
  ''' neither end is a tank node.
  ''' </summary>
  Public ReadOnly Property Tank As PropaneTank
    Get
      Dim FromPN As PropaneTankDiagramNode = TryCast(FromNode, PropaneTankDiagramNode)
      If FromPN Is Nothing Then FromPN = TryCast(ToNode, PropaneTankDiagramNode)
      Return If(FromPN Is Nothing, Nothing, FromPN.PropaneTank)
    End Get
  End Property

  ''' <summary>
  ''' Same two-end lookup as Tank, for the generator node.
  ''' </summary>
  Public ReadOnly Property Generator As PropaneGenerator
    Get
      Dim FromPN As PropaneGeneratorDiagramNode = TryCast(FromNode, PropaneGeneratorDiagramNode)
      If FromPN Is Nothing Then FromPN = TryCast(ToNode, PropaneGeneratorDiagramNode)
      Return If(FromPN Is Nothing, Nothing, FromPN.PropaneGenerator)
    End Get
  End Property
#End Region


#Region "MDTGoLink Overrides"
  ''' <summary>
  ''' Each drop type listed in this region gets the result of GetRejectAllMethods.
  ''' </summary>
  Public Overrides Function IsDropEffectAllowed(droppable As BusDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As SwitchDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As TransformerDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As BatteryDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As DieselGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As PropaneGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As LoadSectionDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As SolarGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As WindGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As HydroGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As NaturalGasGeneratorDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As NodeDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As DieselTankDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As InverterDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function
  Public Overrides Function IsDropEffectAllowed(droppable As UPSDropRep, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
    Return GetRejectAllMethods()
  End Function

  Protected Overrides Function ExtractEditor(sfUtils As SubformUtilities) As Form
    Return GetEditor(sfUtils)
  End Function

  ''' <summary>
  ''' OnObservedChanged starts a relink only while _rli is Nothing, so clearing it here lets the
  ''' next detachment begin a new one.
  ''' </summary>
  Protected Overrides Sub ShutDownRelinkingOperation()
    MyBase.ShutDownRelinkingOperation()
    _rli = Nothing
  End Sub

  ''' <summary>
  ''' Gives, for example, "Fuel Line Connecting &lt;no generator&gt; to " plus the tank's type and
  ''' ID when only the tank end is on a generator-less node.
  ''' </summary>
  Protected Overrides Function GetDefaultTooltipText(Optional unitSys As Units.Managed.System = Nothing, Optional inHTML As Boolean = True) As String
    Dim gen As PropaneGenerator = Generator
    Dim tk As PropaneTank = Tank

    Dim genStr As String = If(gen Is Nothing, "<no generator>", gen.GetTypeAndIDString())
    Dim tkStr As String = If(tk Is Nothing, "<no tank>", tk.GetTypeAndIDString())

    Return "Fuel Line Connecting " & genStr & " to " & tkStr
  End Function

#End Region


#Region "Event handling"
  Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer, oldI As Integer, oldVal As Object, oldRect As System.Drawing.RectangleF, newI As Integer, newVal As Object, newRect As System.Drawing.RectangleF)

    ' Reacts only to this link's own From or To port being replaced; the constructor's
    ' AddObserver(Me) is what delivers these events.
    If observed Is Me AndAlso (subhint = GoLink.ChangedFromPort OrElse subhint = GoLink.ChangedToPort) Then
      Dim pOld As GoPort = TryCast(oldVal, GoPort)
      Dim pNew As GoPort = TryCast(newVal, GoPort)
      If Not pOld Is pNew Then
        Dim remNode As MDTGoNode = TryCast(pOld?.Node, MDTGoNode)
        Dim detNode As MDTGoNode = TryCast(pNew?.Node, MDTGoNode)
        ' A Nothing new node means the end was pulled off its node and now hangs free.
        If detNode Is Nothing AndAlso _rli Is Nothing Then
          'Disconnecting end 1 of this link from a node begins the relinking process.
          OnInitialDelinking(remNode, TryCast(observed, MDTGoLink))

        ElseIf Not remNode Is detNode AndAlso detNode IsNot Nothing AndAlso _rli IsNot Nothing AndAlso remNode Is Nothing Then
          'Finish the relink.
          Dim gen As PropaneGenerator = TryCast(detNode.GetEntity(), PropaneGenerator)
          ' Dropping the end back on the original generator fails this test and ends the relink
          ' with no change. Example: with link G1–T1, dragging the T1 end onto tank T2 gives gen
          ' Nothing, which differs from G1, so the move goes ahead.
          If gen IsNot _rli.Generator Then
            Dim tank As PropaneTank = TryCast(detNode.GetEntity(), PropaneTank)
            ' Reattaching to the original tank likewise cancels without changes.
            If tank Is _rli.Tank Then
              ShutDownRelinkingOperation()
              Return
            End If

            ' The remove and the add are put in one sequential undo pack, in that order, so the
            ' generator never holds both tanks.
            Dim pck As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)
            _rli.Generator.Tanks.Remove(_rli.Tank, pck)
            ' MovingFromTank means the generator stayed, so it gets the new tank. Otherwise the
            ' tank stayed and is added to the newly reached generator.
            If _rli.MovingFromTank Then
              pck.Description = "Remove " & _rli.Tank.GetTypeAndIDString() & " from " & _
                _rli.Generator.GetTypeAndIDString() & " add " & tank.GetTypeAndIDString() & "."
              _rli.Generator.Tanks.Add(tank, pck)
            Else
              pck.Description = "Remove " & _rli.Tank.GetTypeAndIDString() & " from " & _
                _rli.Generator.GetTypeAndIDString() & " add it to " & gen.GetTypeAndIDString() & "."
              gen.Tanks.Add(_rli.Tank, pck)
            End If

            ' Each finishing path clears the relink state, so the next detachment can start a new
            ' relink.
            ShutDownRelinkingOperation()

          Else
            ShutDownRelinkingOperation()
          End If
        End If
      End If
    End If

  End Sub

#End Region

  ''' <summary>
  ''' The remaining node decides which of Generator or Tank is set first. MovingFromTank is set
  ''' inside the With block, before the fallbacks below fill Tank, so it reflects only the remaining
  ''' node.
  ''' </summary>
  Protected Overrides Function MakeRelinkInfo(remNode As MDTGoNode, detNode As MDTGoNode, link As MDTGoLink) As RelinkInfo
    _rli = New FLRelinkInfo
    With _rli
      .RemainingNode = remNode
      .DisconnectedNode = detNode
      .Generator = TryCast(remNode.GetEntity(), PropaneGenerator)
      .Tank = TryCast(remNode.GetEntity(), PropaneTank)
      .Link = link
      .MovingFromTank = _rli.Tank Is Nothing
    End With

    ' Whichever entity the remaining node did not supply is taken from the link's current ends,
    ' searching FromNode before ToNode.
    If _rli.Generator Is Nothing Then _rli.Generator = TryCast(FromNode, PropaneGeneratorDiagramNode)?.PropaneGenerator
    If _rli.Generator Is Nothing Then _rli.Generator = TryCast(ToNode, PropaneGeneratorDiagramNode)?.PropaneGenerator
    If _rli.Tank Is Nothing Then _rli.Tank = TryCast(FromNode, PropaneTankDiagramNode)?.PropaneTank
    If _rli.Tank Is Nothing Then _rli.Tank = TryCast(ToNode, PropaneTankDiagramNode)?.PropaneTank
    Return _rli
  End Function


  ''' <summary>
  ''' Styles the line dark slate gray with a dash-dot pattern, then registers the link as its own
  ''' observer so OnObservedChanged sees its port changes.
  ''' </summary>
  Public Sub New(ByVal nodeA As MDTGoNode, ByVal nodeB As MDTGoNode, ByVal onView As MDTGoView, [readOnly] As Boolean)
    MyBase.New(nodeA, nodeB, onView, [readOnly])

    Me.PenColor = Color.DarkSlateGray
    Pen.DashStyle = Drawing2D.DashStyle.DashDot
    AddObserver(Me)

  End Sub


  ''' <summary>
  ''' Holds an in-progress relink: set by MakeRelinkInfo and reset to Nothing by
  ''' ShutDownRelinkingOperation.
  ''' </summary>
  Private _rli As FLRelinkInfo = Nothing

End Class
