Option Explicit On
Option Strict On
Option Infer Off

Imports C1.Win.C1FlexGrid
Imports Common
Imports Common.Logging
Imports Common.Util
Imports Common.Units
Imports Common.Units.Managed
Imports Common.Entities
Imports Common.Identified
Imports Common.Time
Imports Common.Undoing
Imports Northwoods.Go
Imports MDT.MDTGoLinks
Imports MDT.MDTGoNodes

<Serializable>
Public Class BusDropRep : Inherits DroppableDiagramItemRep

#Region "Public Properties"

  Public ReadOnly Property BusName As String
    Get
      Return MyBase.StringID
    End Get
  End Property

#End Region

#Region "Overridden Public Methods"

  ''' <summary>Overridden; defined in items that represent Entities that can
  ''' be dropped onto the Diagram's background (e.g., not on existing Nodes
  ''' or connections, so the Item is being dropped in free-space).</summary>
  ''' <param name="onto">The Diagram onto which the dropping took place.</param>
  ''' <param name="evt">The associated <see cref="DragEventArgs"/> that
  ''' signifies the drop.</param>
  Public Overrides Sub DoDrop(ByVal onto As ucDiagram,
                              ByVal evt As System.Windows.Forms.DragEventArgs)

    ' Drop on empty part of Diagram Background.
    Dim pt As PointF = onto.gvDiagram.LastInput.DocPoint
    ' Only a point with no diagram object under it creates a new bus; any hit object sends the
    ' drop to dispatch instead.
    Dim objsDropped As GoObject = onto.GetObjectAtPoint(pt, True, True, True, False)
    If objsDropped Is Nothing Then
      ' Drop onto microgrid's background.
      Dim dropTarget As Microgrid = onto.Microgrid

      Dim entDropped As Bus = Me.MakeItem(dropTarget)
      entDropped.Location = pt
      ' The undo pack is built before the insert so that adding the bus is recorded as one
      ' undoable step.
      Dim undos As UndoPack = Me.MakeDropOnMicrogridUndoPack(entDropped)
      ' Index 0 places the new bus first in the microgrid's bus list, and the location is set
      ' first so it is recorded with the insert.
      dropTarget.Busses.Insert(0, entDropped, undos)

    Else ' Drop on or into (or onto a label of) an existing Node or Link.
      DispatchDropAction(Of BusDropRep)(onto, Me, objsDropped, evt)

    End If
  End Sub

  ''' <summary>Creates and returns an Entity corresponding to this Rep.</summary>
  Public Function MakeItem(ByVal mg As Microgrid) As Bus
    Dim baseName As String = Me.BusName
    Dim idx As Integer = 1
    ' The temporary name is generated from BusName against the microgrid's existing buses,
    ' starting from index 1.
    Dim tempName As String = GenerateTempName(Of Bus)(baseName, idx, mg.Busses, True, False)
    Dim rval As New Bus(mg, tempName)
    Return rval
  End Function

  ''' <summary>Overridden implementation that dispatches to type-specific methods.</summary>
  Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject,
                                                ByVal evt As System.Windows.Forms.DragEventArgs) _
    As Pair(Of System.Windows.Forms.DragDropEffects, Log)

    ' The type argument selects each target's BusDropRep overload; a fuel line, for example,
    ' rejects all effects for a bus.
    Return DispatchAllowedDropEffects(Of BusDropRep)(Me, onNode, evt, Nothing)
  End Function

  ''' <summary>Overridden method that obtains an representative image for this DiagramItemRep.</summary>
  ''' <returns>The <see cref="Image"/> that represents this DiagramItem Rep.</returns>
  Public Overrides Function GetImage() As System.Drawing.Image
    Return My.Resources.Bus
  End Function

  Public Overrides ReadOnly Property EntityType As String
    Get
      Return Common.Util.UtilFuncs.GetTypeName(GetType(Bus), "Name")
    End Get
  End Property

#End Region

#Region "Constructor"

  ''' <summary>Creates a new <see cref="BusDropRep"/>-style Item using the specified info.</summary>
  ''' <param name="newBusName">The name of the new Rep; will *not* be modified with ID info
  ''' because this constructor is used to represent a single Bus entity, so the name
  ''' need not be mutated.</param>
  Public Sub New(ByVal newBusName As String)
    ' The name is passed to the base unchanged.
    MyBase.New(newBusName)
  End Sub

#End Region

End Class
