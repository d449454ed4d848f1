Partial Public Class ucTransformerSpecSelector
    Inherits C1.Win.C1Input.DropDownForm

#Region " Spec Selector Methods "

    ''' <summary>
    ''' Gets the transformer underlying this spec selector
    ''' </summary>
    Private _trans As Transformer

    ''' <summary>
    ''' Gets what item should be selected in grid (normal or baseline version)
    ''' </summary>
    Private _selBaseline As Boolean = False

#End Region

#Region "Spec Selector Properties"

    ''' <summary>
    ''' Gets whether or not this spec selector selects
    ''' baseline spec versions
    ''' </summary>
    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            ' The Selected column is unbound and computed while painting, so a repaint makes the
            ' check mark follow the new baseline choice.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the transformer shown in this spec selector
    ''' </summary>
    Public Property Transformer As Transformer
        Get
            Return _trans
        End Get
        Set(value As Transformer)
            _trans = value
            ' Repaint so the Selected column is recomputed against the new transformer.
            gridSpecs.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Gets  The grid in this spec Selector
    ''' </summary>
    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return gridSpecs
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Grabs focus for the grid
    ''' </summary>
    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' The designer binding source only supplies the TransformerSpec type for the column
        ' layout; the shared library list replaces it here.
        gridSpecs.DataSource = Driver.INSTANCE.TransformerSpecifications
        ' Sized after binding so the width fits the loaded IDs. The layout must contain a StringID
        ' column.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        'Merge header cells names
        UtilFuncs.MergeDownAllHeaderCells(gridSpecs,
                                          NameOf(TransformerSpec.Resistance),
                                          NameOf(TransformerSpec.Reactance)
                                         )
        ' With AllowMerging set to Custom, these are the only merges; the grid has two fixed
        ' header rows.
        UtilFuncs.MergeAndFormatImpedanceCells(gridSpecs,
                                               NameOf(TransformerSpec.Resistance),
                                               NameOf(TransformerSpec.Reactance)
                                              )
    End Sub

    ''' <summary>
    ''' After the base close handling, the grid is detached from the shared list held by
    ''' Driver.INSTANCE.
    ''' </summary>
    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)
        'just in case
        gridSpecs.DataSource = Nothing
    End Sub

    Private Sub gridSpecs_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' "Selected" must match the unbound column name in the grid layout.
        UtilFuncs.GetUnboundSpecSelectorValue(gridSpecs, e, _trans, _selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Edits to the Selected cell are passed on with the transformer, the baseline flag and the
        ' library's null transformer spec.
        UtilFuncs.SetUnboundSpecSelectorValue(Of TransformerSpec, Transformer)(gridSpecs, e, _trans, _selBaseline, Driver.INSTANCE.NullTransformerSpec, "Selected")
    End Sub

    Public Sub New(Optional selectBaseline As Boolean = False)
        ' The field is set directly, which skips the Invalidate in SelectBaselineSpec; nothing has
        ' been drawn yet.
        MyBase.New
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _selBaseline = selectBaseline
    End Sub

End Class
