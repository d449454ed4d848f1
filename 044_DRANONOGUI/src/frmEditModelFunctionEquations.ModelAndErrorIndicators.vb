' Extends the equation-editing form with model switching and error-indicator handling. The Model
' setter removes all cutset listeners and binds every grid to an empty source. It then passes the
' new model to the base class and rebinds the components and function grids. Last, it refreshes
' tab labels, component cell styles and button states. Updating error indicators runs the base
' update, resizes the fixed columns of seven grids, then adds row indicators. Clearing resets the
' function group box, the row errors of seven grids and the images of nine tab pages.
Imports DRANONO
Imports Common.Databinding
Imports Common.Logging
Imports C1Common.FlexGrid.UtilFuncs

Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Each item is declared WithEvents so that Handles clauses in this class can attach to its
    ''' events.
    ''' </summary>
    Protected Friend WithEvents cmsItemCurrSimpCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotSimpCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPotSimpCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrParCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCurrParCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotParCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPotParCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator7 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrMofNCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemCurrMofNCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripSeparator8 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotMofNCopyWithHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents cmsItemPotMofNCopyWithoutHead As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem8 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemFuncShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem9 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrSimpleShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem10 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotSimpleShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem11 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrParShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem12 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotParShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem13 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemCurrMofNShowAllMsgs As System.Windows.Forms.ToolStripMenuItem
    Protected Friend WithEvents ToolStripMenuItem14 As System.Windows.Forms.ToolStripSeparator
    Protected Friend WithEvents cmsItemPotMofNShowAllMsgs As System.Windows.Forms.ToolStripMenuItem

#End Region

#Region " Properties "

    ''' <summary>
    ''' The setter works in three stages: detach from the old model, store the new one in the base
    ''' class, then rebuild the views that depend on it.
    ''' </summary>
    Public Overrides Property Model As Model
        Get
            Return MyBase.Model
        End Get
        Set(value As Model)
            ' Listeners are removed and all eight grids get empty sources before the base model
            ' changes. This way no grid still shows data from the old model while the model is
            ' swapped.
            RemoveAllCutsetListeners()
            RebindModFuncGrid(EMPTY_MOD_FUNC_SRC)
            RebindComponentsGrid(EMPTY_MOD_COMP_SRC)
            RebindCurrSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
            RebindPotSimpleCutsetGrid(EMPTY_SIMPLE_CUTSET_SOURCE)
            RebindCurrParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
            RebindPotParallelCutsetGrid(EMPTY_PARALLEL_CUTSET_SOURCE)
            RebindCurrMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)
            RebindPotMofNCutsetGrid(EMPTY_MOFN_CUTSET_SOURCE)

            ' Every call below reads the new model, so this assignment must stay between the
            ' emptying and the rebinding.
            MyBase.Model = value

            ' Only the components and function grids are rebound here, with Nothing as the source.
            ' The six cutset grids keep their empty sources within this setter.
            RebindComponentsGrid(Nothing)
            RebindModFuncGrid(Nothing)

            ' These refresh steps run after rebinding, because they work on the newly bound grids
            ' and the new model.
            ManageAllTermTabLabels()
            ManageComponentsGrid()
            UpdateAllCompGridCellStyles()
            ManageAllAddNewButtons()
            ManageAllCreateFromSelButtons()
            ManageAllCutsetDeleteButtons()
        End Set
    End Property

    ''' <summary>
    ''' The method is Shared, so a tester can be built without a form instance. The override below
    ''' delegates to it, so both paths return a MyModelDataTester.
    ''' </summary>
    Public Shared Function CreateModelDataTester(m As Model) As ModelDataTester
        Return New MyModelDataTester(m)
    End Function

    Public Overrides Function GetModelDataTester(m As Model) As ModelDataTester
        Return CreateModelDataTester(m)
    End Function

#End Region

#Region " Error Handling "

    ''' <summary>
    ''' The log from the base update is passed on to UpdateRowErrorIndicators, and that call's
    ''' result is what this method returns.
    ''' </summary>
    Protected Overrides Function UpdateAllErrorIndicators(Optional errLog As Common.Logging.Log = Nothing) As Log
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        ' The fixed columns of the function grid and all six term grids are resized between the
        ' base update and the row indicators.
        AutosizeFixedColumns(gridFuncs)
        AutosizeFixedColumns(gridCurrSimpleTerms)
        AutosizeFixedColumns(gridCurrParTerms)
        AutosizeFixedColumns(gridCurrMofNTerms)
        AutosizeFixedColumns(gridPotSimpleTerms)
        AutosizeFixedColumns(gridPotParTerms)
        AutosizeFixedColumns(gridPotMofNTerms)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()

        ' Both Tag and Image are reset, so the group box keeps no error state after clearing.
        gbFuncs.Tag = Nothing
        gbFuncs.Image = Nothing
        ' The same arguments go to the function grid and all six term grids, so they are all
        ' cleared the same way.
        ClearRowErrors(gridFuncs, True, False)
        ClearRowErrors(gridCurrSimpleTerms, True, False)
        ClearRowErrors(gridPotSimpleTerms, True, False)
        ClearRowErrors(gridCurrParTerms, True, False)
        ClearRowErrors(gridPotParTerms, True, False)
        ClearRowErrors(gridCurrMofNTerms, True, False)
        ClearRowErrors(gridPotMofNTerms, True, False)
        ' An ImageIndex of -1 shows no image on the tab page. This applies to the six cutset pages
        ' and the three term pages.
        tpCurrSimple.ImageIndex = -1
        tpPotSimple.ImageIndex = -1
        tpCurrParallel.ImageIndex = -1
        tpPotParallel.ImageIndex = -1
        tpCurrMofN.ImageIndex = -1
        tpPotMofN.ImageIndex = -1
        tpSimpleTerms.ImageIndex = -1
        tpParallelTerms.ImageIndex = -1
        tpMofNTerms.ImageIndex = -1
    End Sub

#End Region

End Class
