Imports Common.Logging
Imports Common.Units.Managed
Imports Common.Entities
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go
Imports C1.Win.C1FlexGrid

Public Class DieselFuelLineDiagramLink : Inherits MDTGoLink

#Region "Public Methods"

  ''' <summary>Overridden to return the displayable name used for the type of Entity represented by
  '''   implementing classes.</summary>
  Public Overrides ReadOnly Property EntityType As String
    Get
      Return "fuel line"
    End Get
  End Property

  ' GetEntity returns nothing because we're doing it all in Shapes.
  Public Overrides Function GetEntity() As IEntity
    Return Nothing
  End Function

  ' Display properties returns nothing rather than this link's entity, because in reality, we
  ' should provide the incoming and/or outgoing entity's properties.
  Public Overrides Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) _
    As PropertyEntry
    Return Nothing
  End Function

  Public Overrides Sub DeleteEntity(ByVal undos As IUndoPack)
    ' Is one end a tank?
    Dim tn As DieselTankDiagramNode = TryCast(FromNode, DieselTankDiagramNode)
    If tn Is Nothing Then _
    tn = TryCast(ToNode, DieselTankDiagramNode)
    If tn IsNot Nothing Then
      ' Is the other end a generator?
      Dim gn As DieselGeneratorDiagramNode = TryCast(FromNode, DieselGeneratorDiagramNode)
      If gn Is Nothing Then _
      gn = TryCast(ToNode, DieselGeneratorDiagramNode)
      If gn IsNot Nothing Then
        gn.DieselGenerator.Tanks.Remove(tn.DieselTank, undos)
      End If
    End If
  End Sub

  ''' <summary>Provides access to the tank at the tank end of the fuel line.</summary>
  ''' <remarks>Will return nothing if neither of the end nodes represents a diesel tank.</remarks>
  Public ReadOnly Property Tank As DieselTank
    Get
      Dim tn As DieselTankDiagramNode = TryCast(FromNode, DieselTankDiagramNode)
      If tn Is Nothing Then _
      tn = TryCast(ToNode, DieselTankDiagramNode)
      Return tn?.DieselTank
    End Get
  End Property

  ''' <summary>Provides access to the generator at the generator end of the fuel line.</summary>
  ''' <remarks>Will return nothing if neither of the end nodes represents a diesel generator.</remarks>
  Public ReadOnly Property Generator As DieselGenerator
    Get
      Dim dg As DieselGeneratorDiagramNode = TryCast(FromNode, DieselGeneratorDiagramNode)
      If dg Is Nothing Then _
      dg = TryCast(ToNode, DieselGeneratorDiagramNode)
      Return dg?.DieselGenerator
    End Get
  End Property

#End Region

#Region "Overridden Delinking ""Rules"""

  ''' <summary>Overridden to reject dropping a bus onto this link.</summary>
  ''' <param name="droppable">The bus Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As BusDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a switch onto this link.</summary>
  ''' <param name="droppable">The switch Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As SwitchDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a transformer onto this link.</summary>
  ''' <param name="droppable">The transformer Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As TransformerDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a battery onto this link.</summary>
  ''' <param name="droppable">The battery Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As BatteryDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a diesel generator onto this link.</summary>
  ''' <param name="droppable">The generator Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As DieselGeneratorDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a load section onto this link.</summary>
  ''' <param name="droppable">The load section Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As LoadSectionDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a solar generator onto this link.</summary>
  ''' <param name="droppable">The solar generator Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As SolarGeneratorDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a wind generator onto this link.</summary>
  ''' <param name="droppable">The wind generator Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As WindGeneratorDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a hydro generator onto this link.</summary>
  ''' <param name="droppable">The hydro generator Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As HydroGeneratorDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a natural gas generator onto this link.</summary>
  ''' <param name="droppable">The natural gas generator Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As NaturalGasGeneratorDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a core node onto this link.</summary>
  ''' <param name="droppable">The core node Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As NodeDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a diesel tank onto this link.</summary>
  ''' <param name="droppable">The diesel tank Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As DieselTankDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping an inverter onto this link.</summary>
  ''' <param name="droppable">The inverter Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As InverterDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

  ''' <summary>Overridden to reject dropping a UPS onto this link.</summary>
  ''' <param name="droppable">The UPS Rep being dropped.</param>
  ''' <param name="evt">The related <see cref="DragEventArgs">DragEventArgs</see>.</param>
  ''' <returns>A reject all indication.</returns>
  Public Overrides Function IsDropEffectAllowed(ByVal droppable As UPSDropRep,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
  As Pair(Of System.Windows.Forms.DragDropEffects, Log)
    Return Me.GetRejectAllMethods()
  End Function

#End Region

#Region "Overridden Property Editor ""Subform""-Related Functions"

  ''' <summary>Overridden to return the editor for this link.</summary>
  ''' <param name="sfUtils">The subform utilities used to obtain the editor.</param>
  Protected Overrides Function ExtractEditor(ByVal sfUtils As SubformUtilities) _
    As System.Windows.Forms.Form
    Return GetEditor(sfUtils)
  End Function

  ''' <summary>Overridden to clear this link's relink info once the relinking
  ''' operation is finished.</summary>
  Protected Overrides Sub ShutDownRelinkingOperation()
    MyBase.ShutDownRelinkingOperation()
    _rli = Nothing
  End Sub

  ''' <summary>Overridden to describe the generator and tank connected by this fuel line.</summary>
  Protected Overrides Function GetDefaultTooltipText(Optional ByVal unitSys As Global.Common.Units.Managed.System = Nothing,
                                                     Optional ByVal inHTML As Boolean = True) As String
    Dim gen As DieselGenerator = Me.Generator
    Dim tnk As DieselTank = Me.Tank
    Dim genStr As String = If(gen Is Nothing, "<no generator>", gen.GetTypeAndIDString())
    Dim tankStr As String = If(tnk Is Nothing, "<no tank>", tnk.GetTypeAndIDString())
    Return "Fuel Line Connecting " & genStr & " to " & tankStr
  End Function

  ''' <summary>Overridden; handles the case where a link is noticed to have one of its ends
  ''' especially marked for disconnection.  Having had that happen, this method's job is
  ''' to parse what was disconnected, and then make an application-policy-based decision
  ''' about how to handle the effects.</summary>
  ''' <param name="observed">The object being observed; should be this link.</param>
  ''' <param name="subhint">The observed item's hint that data was changed.</param>
  ''' <param name="oldI">The observed item's old integer value.</param>
  ''' <param name="oldVal">The observed item's old object value.</param>
  ''' <param name="oldRect">The extent of any visible change caused by the modification.</param>
  ''' <param name="newI">The observed item's new integer value.</param>
  ''' <param name="newVal">The observed item's new object value.</param>
  ''' <param name="newRect">The extent of any visible change caused by the modification.</param>
  Protected Overrides Sub OnObservedChanged(observed As Northwoods.Go.GoObject,
                                            subhint As Integer,
                                            oldI As Integer,
                                            oldVal As Object,
                                            oldRect As RectangleF,
                                            newI As Integer,
                                            newVal As Object,
                                            newRect As RectangleF)

    If observed Is Me AndAlso (subhint = 1302 OrElse subhint = 1303) Then
      Dim pOld As GoPort = TryCast(oldVal, GoPort)
      Dim pNew As GoPort = TryCast(newVal, GoPort)
      If pOld IsNot pNew Then

        ' Like the node's method, we know that the obs changed has taken place.
        ' So what we need to do now is figure out what remains after the relinking took place.
        Dim remainingNode As MDTGoNode = TryCast(pOld?.Node, MDTGoNode)
        Dim disconnectedNode As MDTGoNode = TryCast(pNew?.Node, MDTGoNode)
        If disconnectedNode Is Nothing AndAlso _rli Is Nothing Then

          ' First, be sure that the link is still connected to the node that is expected
          ' to remain connected to it, and if not, set up a relink info for that case.
          OnInitialDelinking(remainingNode, TryCast(observed, MDTGoLink))
        ElseIf Not remainingNode Is disconnectedNode AndAlso
               disconnectedNode IsNot Nothing AndAlso
               _rli IsNot Nothing AndAlso
               remainingNode Is Nothing Then

          Dim newGenerator As DieselGenerator = TryCast(disconnectedNode.GetEntity(), DieselGenerator)
          If newGenerator IsNot _rli.Generator Then

            Dim newTank As DieselTank = TryCast(disconnectedNode.GetEntity(), DieselTank)

            ' Reconnected to the same tank; nothing changes.
            If newTank Is _rli.Tank Then

              ShutDownRelinkingOperation()
              Return
            Else

              ' Here, the disconnected  should still retain the previous generator
              Dim upWrap As New UndoPack(ICompoundUndoable.BehaviorType.Sequential)

              _rli.Generator.Tanks.Remove(_rli.Tank, upWrap)
              If _rli.MovingFromTank Then
                upWrap.Description = "Remove " & _rli.Tank.GetTypeAndIDString() & " from " &
                                     _rli.Generator.GetTypeAndIDString() & " add " &
                                     newTank.GetTypeAndIDString() & "."


                ' Add the new tank
                _rli.Generator.Tanks.Add(newTank, upWrap)
              Else
                upWrap.Description = "Remove " & _rli.Tank.GetTypeAndIDString() & " from " &
                                     _rli.Generator.GetTypeAndIDString() & " add it to " &
                                     newGenerator.GetTypeAndIDString() & "."


                ' Add the tank to the new generator
                newGenerator.Tanks.Add(_rli.Tank, upWrap)
              End If

              ' Then, shut down the relink operation
              ShutDownRelinkingOperation()

            End If
          Else
            ShutDownRelinkingOperation()
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>Intended to be called when a relinking operation is taking place; provides a
  ''' concrete implementation of the determination as to whether or not the link is being moved
  ''' from the diesel tank to a generator, or from a generator to a diesel tank (relative to this
  ''' type of diagram link's relinking behavior).</summary>
  Protected Overrides Function MakeRelinkInfo(ByVal remNode As MDTGoNode,
                                              ByVal detNode As MDTGoNode,
                                              ByVal link As MDTGoLink) _
    As MDTGoLink.RelinkInfo
    _rli = New FLRelinkInfo() With {.RemainingNode = remNode,
                                    .DisconnectedNode = detNode,
                                    .Generator = TryCast(remNode.GetEntity(), DieselGenerator),
                                    .Tank = TryCast(remNode.GetEntity(), DieselTank),
                                    .Link = link}

    ' Note, this needs to be done BEFORE the tank stuff below
    ' because the movingFromTank flag is based on whether or not
    ' the remaining node is a tank - if it isn't, the link is
    ' being moved from the tank.
    _rli.MovingFromTank = _rli.Tank Is Nothing

    ' Figure out the generator and the tank in case the link has to
    ' be deleted or reattached, when the delinking event happens.

    ' Generator
    If _rli.Generator Is Nothing Then
      _rli.Generator = TryCast(FromNode, DieselGeneratorDiagramNode)?.DieselGenerator
    End If
    If _rli.Generator Is Nothing Then
      _rli.Generator = TryCast(ToNode, DieselGeneratorDiagramNode)?.DieselGenerator
    End If

    ' Tank
    If _rli.Tank Is Nothing Then
      _rli.Tank = TryCast(FromNode, DieselTankDiagramNode)?.DieselTank
    End If
    If _rli.Tank Is Nothing Then
      _rli.Tank = TryCast(ToNode, DieselTankDiagramNode)?.DieselTank
    End If

    ' Finally, return the fully constructed relinking stuff.
    Return _rli
  End Function

  Private Class FLRelinkInfo : Inherits MDTGoLink.RelinkInfo
    Public Property Generator As DieselGenerator
    Public Property Tank As DieselTank
    Public Property MovingFromTank As Boolean
  End Class

  ''' <summary>Private Relink Info used to store the entity information and suggested diagram node tags
  ''' </summary>
  ''' <remarks>The tank will be used if moving the connection from  the tank INTO a generator, otherwise
  ''' it will be from the generator being moved onto the tank.</remarks>
  Private _rli As FLRelinkInfo = Nothing

#End Region

#Region "Constructor"

  ''' <summary>Creates a new fuel line link between the two specified nodes.</summary>
  Public Sub New(ByVal nodeA As MDTGoNode,
                 ByVal nodeB As MDTGoNode,
                 ByVal onView As MDTGoView,
                 ByVal [readOnly] As Boolean)
    MyBase.New(nodeA, nodeB, onView, [readOnly])
    Me.PenColor = System.Drawing.Color.DarkSlateGray
    Me.Pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot
    Me.AddObserver(Me)
  End Sub

#End Region

End Class
