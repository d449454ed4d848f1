Imports Common.Collections
Imports Common.Logging
Imports Common.Util

''' <summary>
''' Drop representation for a transformer: creates a new transformer on empty diagram space, or
''' passes the drop to whatever object lies under the cursor.
''' </summary>
Public Class TransformerDropRep
    Inherits DroppableDiagramItemRep

#Region "Construction"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="newTransName"> The name of the new transformer model template to be created.  Must not be null or empty. </param>
    Public Sub New(newTransName As String)
        MyBase.New(newTransName)
    End Sub

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="newGenName"> The name of the new transformer model template to be created.  Must not be null or empty. </param>
    ''' <param name="initSpec"> The specification to use as the initial baseline spec for the transformer. </param>
    Public Sub New(newGenName As String, initSpec As TransformerSpec)
        ' The given spec becomes both the baseline and the only initial allowable spec. The
        ' one-argument constructor leaves both Nothing.
        MyBase.New(newGenName)
        _InitialBaselineSpec = initSpec
        _InitialAllowableSpecs = {initSpec}
    End Sub

#End Region

#Region "Properties"

    Private _InitialBaselineSpec As TransformerSpec
    ''' <summary> Get the initial specification to use as the baseline spec when creating the template.  May be null if no initial baseline spec was provided or if the implementing class does not want to support an initial spec. </summary>
    Public ReadOnly Property InitialBaselineSpec As TransformerSpec
        Get
            Return _InitialBaselineSpec
        End Get
    End Property

    Private _InitialAllowableSpecs As IEnumerable(Of TransformerSpec)
    ''' <summary> Get the initial specifications to add to the collection of allowable specifications.  May be null if none were provided or if the implementing class does not want to support initial allowable specs. </summary>
    Public ReadOnly Property InitialAllowableSpecs As IEnumerable(Of TransformerSpec)
        Get
            Return _InitialAllowableSpecs
        End Get
    End Property

    ''' <summary> Get the name of the transformer template to be created. </summary>
    Public ReadOnly Property TransformerName As String
        Get
            Return StringID
        End Get
    End Property

#End Region

#Region "Static Drop Methods"

    ''' <inheritdoc />
    Public Overrides Sub DoDrop(onto As ucDiagram, evt As DragEventArgs)
        Dim pt As System.Drawing.PointF
        Dim n As Northwoods.Go.GoObject
        ' Uses the view's last input point in document coordinates, so the new item lands where
        ' the cursor was in the diagram.
        pt = onto.gvDiagram.LastInput.DocPoint
        ' Only Nothing counts as empty space; any hit object receives the drop instead.
        n = onto.GetObjectAtPoint(pt, True, True, True, False)
        If n Is Nothing Then
            ' Dropping transformer model onto the diagram.  Create a new transformer model template based on this specification.
            Dim mg = onto.Microgrid
            Dim nt = MakeItem(mg)
            ' The location is set before the undo pack is built and the item is added.
            nt.Location = pt
            Dim undoPack = MakeDropOnMicrogridUndoPack(nt)
            mg.Transformers.Add(nt, undoPack)
        Else
            ' Dropping transformer model on an existing object.  Dispatch the drop to the receiving object.
            DispatchDropAction(onto, Me, n, evt)
        End If
    End Sub

    ''' <summary>
    ''' Create a new transformer model template based on this drop representation.
    ''' </summary>
    ''' <param name="mg"> The microgrid where the transformer will be placed. </param>
    ''' <returns> the new transformer model template. </returns>
    Public Function MakeItem(mg As Microgrid) As Transformer
        Dim nuName As String = TransformerName, nt As Transformer
        Dim suffix = 1
        ' Picks a name not already used in mg.Transformers, so repeated drops do not collide.
        nuName = Common.Identified.UtilFuncs.GenerateTempName(nuName, suffix, mg.Transformers, True, False)
        nt = New Transformer(mg, nuName)
        ' May be Nothing when no initial spec was given.
        nt.BaselineSpecification = InitialBaselineSpec
        ' Nothing when built with the name-only constructor.
        If InitialAllowableSpecs IsNot Nothing Then
            InitialAllowableSpecs.CopyTo(nt.Specifications)
        End If
        Return nt
    End Function

    ''' <inheritdoc />
    Public Overrides Function IsDropEffectAllowed(onNode As Northwoods.Go.GoObject, evt As DragEventArgs) As Pair(Of DragDropEffects, Log)
        Return DispatchAllowedDropEffects(Me, onNode, evt, Nothing)
    End Function

    ''' <inheritdoc />
    Public Overrides Function GetImage() As Image
        Return My.Resources.Transformer
    End Function

    ''' <inheritdoc />
    Public Overrides ReadOnly Property EntityType As String
        Get
            Return Common.Util.UtilFuncs.GetTypeName(GetType(Transformer), "Name")
        End Get
    End Property

#End Region

End Class
