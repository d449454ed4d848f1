' Carries a tank name and optional starting specifications from the inventory tree, and turns a
' drop into a new PropaneTank. A drop on empty diagram space creates the tank at the drop point
' and adds it to the diagram's microgrid. A drop onto an existing object is passed to
' DispatchDropAction instead. MakeItem picks a label unique among the microgrid's tanks and copies
' the starting specs.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Windows.Forms

Imports Common
Imports Common.Util
Imports Common.Logging
Imports Common.Undoing

Imports Northwoods.Go

''' <summary>
''' Represents a <see cref="PropaneTank"/> that can be dragged from the <see cref="ucInventoryTree">inventory tree</see>
''' to be dropped on a document.
''' </summary>
Public Class PropaneTankDropRep
    Inherits DroppableDiagramItemRep

#Region "Properties"
    Public ReadOnly Property InitialBaselineSpec() As PropaneTankSpec
    Public ReadOnly Property InitialAllowableSpecs() As IEnumerable(Of PropaneTankSpec)

    Public ReadOnly Property PropaneTankName() As String
        Get
            Return Me.StringID
        End Get
    End Property
#End Region 'Properties

#Region "Methods"
    Public Overrides Sub DoDrop(ByVal onto As ucDiagram, ByVal evt As DragEventArgs)
		' The drop point is the view's last input in document coordinates, and GetObjectAtPoint
		' finds what, if anything, lies under it.
		Dim docPoint As System.Drawing.PointF = onto.gvDiagram.LastInput.DocPoint, obj As GoObject = onto.GetObjectAtPoint(docPoint, True, True, True, False)
        If obj Is Nothing Then
            Dim myMG As Microgrid = onto.Microgrid
            Dim PTank As PropaneTank = Me.MakeItem(myMG)
			' Setting Location before Add places the new tank where the drop happened.
			PTank.Location = docPoint
            ' The undo pack from the inherited helper goes with the Add.
            Dim Undos As UndoPack = Me.MakeDropOnMicrogridUndoPack(PTank)
            myMG.PropaneTanks.Add(PTank, Undos)
        Else
            DroppableDiagramItemRep.DispatchDropAction(onto, Me, obj, evt)
        End If
    End Sub

    Public Function MakeItem(ByVal mg As Microgrid) As PropaneTank
        Dim Label As String = Me.PropaneTankName
        Dim Count As Integer = 1
        ' The label is checked against every tank already in the microgrid, starting from a count
        ' of 1.
        Dim NewCntrLbl As String = Identified.UtilFuncs.GenerateTempName(Of PropaneTank)(Label, Count, mg.PropaneTanks, True, False)
        Dim retval As New PropaneTank(mg, NewCntrLbl)
        '
        retval.BaselineSpecification = Me.InitialBaselineSpec
        Dim iAS As IEnumerable(Of PropaneTankSpec) = Me.InitialAllowableSpecs
        If (iAS IsNot Nothing) Then
			Collections.UtilFuncs.CopyTo(iAS, retval.Specifications)
        End If
        Return retval
    End Function

    Public Overrides Function IsDropEffectAllowed(ByVal onNode As Northwoods.Go.GoObject, ByVal evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function

    Public Overrides Function GetImage() As System.Drawing.Image
        Return My.Resources.PropaneTank
    End Function
#End Region 'Methods

#Region "Constructor(s)"
    Public Overrides ReadOnly Property EntityType() As String
        Get
            Return Util.UtilFuncs.GetTypeName(GetType(PropaneTank), "Name")
        End Get
    End Property

    Public Sub New(ByVal newDTName As String)
        MyBase.New(newDTName)
    End Sub

    Public Sub New(ByVal newGenName As String, ByVal initSpec As PropaneTankSpec)
        MyBase.New(newGenName)
        Me.InitialBaselineSpec = initSpec
        ' The baseline is also the only allowable spec, so MakeItem copies it into the new tank's
        ' Specifications.
        Me.InitialAllowableSpecs = {initSpec}
    End Sub
#End Region 'Constructorts
End Class 'PropaneTankDropRep
