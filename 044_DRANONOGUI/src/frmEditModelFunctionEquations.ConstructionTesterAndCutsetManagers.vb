#Region "Using directives"
Imports System.ComponentModel
Imports C1.Win.C1FlexGrid
Imports Common.Wizard.GUI
#End Region ' Using directives

#Region "<Main Form>"

Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region "<Setup Properties>"

#Region "<General>"

    ' Dictionary that contains Component, Descriptor Pairs
    Private ReadOnly _propDescs As New Common.Collections.Dictionary(Of C1.Win.C1FlexGrid.C1FlexGrid, _
                                            Common.Collections.IReadOnlyDictionary(Of String, String))(3)

#End Region ' <General>

#End Region ' <Setup Properties>

#Region "<Timing and Counter Properties>"
    Private _num2Add As Integer = 1
    Private _inDragMode As Boolean = False
    Private ReadOnly _opProg As New CountProgressStore(0, 0)
#End Region ' TimingandCountersProperties

#Region "<Constructors>"

    ''' <summary>
    ''' This constructor only builds the controls; no model, parent form or utilities are passed
    ''' to the base form.
    ''' </summary>
    Protected Sub New()
        InitializeComponent()
    End Sub

    Public Sub New(model As Model, parent As System.Windows.Forms.Form, utils As TMOForm.Utilities)
        MyBase.New(model, parent, utils)
        InitializeComponent()
    End Sub

#End Region ' <Constructors>

#Region "<ModelDataTester>"

    ' Class that tests the Model Function (consistency and completeness checks)
    Private Class MyModelDataTester
        Inherits ModelDataTester

        ''' <summary>
        ''' Tests the model of this tester and returns the resulting errLog
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function TestEntry(entry As WizardTreeEntry, mgr As WizardTreeManager) As Common.Logging.Log
            ' Tests the whole model held by this tester and ignores the entry and manager
            ' passed in.
            Return Test(MyBase.Model)
        End Function

        ''' <summary>
        ''' Tests the model function with a new errLog
        ''' </summary>
        ''' <param name="modFunc"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function Test(modFunc As ModelFunction) As Common.Logging.Log
            Return Test(modFunc, Nothing)
        End Function

        ''' <summary>
        ''' Adds the string ID check of the model function to the given log and returns that
        ''' same log, so several checks can share one log.
        ''' </summary>
        Public Shared Function Test(modFunc As ModelFunction,
                                        ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            errLog.AddEntry(modFunc.CheckStringID)

            Return errLog
        End Function

        'Creates the errLog
        Public Shared Function Test(comp As ModelComponent) As Common.Logging.Log
            Return Test(comp, Nothing)
        End Function

        Public Shared Function Test(comp As ModelComponent,
                                    ByVal errLog As Common.Logging.Log) As Common.Logging.Log
            Common.Logging.UtilFuncs.ValidateLog(errLog)
            Return errLog
        End Function

        Public Shared Function Test(cs As SimpleCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(cs As MofNCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(cs As ParallelCutset) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

        Public Shared Function Test(m As Model) As Common.Logging.Log
            Return New Common.Logging.Log()
        End Function

#Region "<MyModelDataTester Class Methods>"

        Public Sub New(m As Model)
            MyBase.New(m)
        End Sub

#End Region ' <MyModelDataTester class Methods>

    End Class

#End Region '</ModelDataTester>

#Region "<Comparers>"

#Region "<Quantity Comparer>"

    ''' <summary>
    ''' Orders components by how many times each appears as a term of one cutset, in the
    ''' direction given by the sort flags.
    ''' </summary>
    Private Class QuantityComparer
        Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent)

        Protected _cs As Cutset
        Protected _sortDir As SortFlags
#Region "<Properties>"

#Region "<IDirectionAwareComparer>"
        ''' <summary>
        ''' Gets the sort direction associated with this comparer which tells which
        ''' direction should be used when sorting data.
        ''' </summary>
        ''' <value></value>
        ''' <remarks></remarks>
        Public ReadOnly Property Direction _
                                       As System.ComponentModel.ListSortDirection _
            Implements Common.Collections.IDirectionAwareComparer(Of ModelComponent).Direction
            Get
                ' Any flag other than Descending is reported as Ascending, which matches
                ' Compare, where every other flag uses a multiplier of 1.
                If _sortDir = SortFlags.Descending _
                  Then Return System.ComponentModel.ListSortDirection.Descending _
                  Else Return System.ComponentModel.ListSortDirection.Ascending
            End Get
        End Property
#End Region ' <IDirectionAwareComparer>

#End Region ' <Properties>

        ' Compares the quantity of the components in the cutset
        Public Function Compare(ByVal x As ModelComponent, ByVal y As ModelComponent) _
                                    As Integer Implements  _
                                    Common.Collections.IDirectionAwareComparer(Of ModelComponent).Compare
            ' Gets the quantity of the components 
            Dim qx As Integer = 0
            Dim qy As Integer = 0
            ' TermCount is only called when a cutset is set. Without one, both counts stay 0,
            ' so every pair compares equal and the sort leaves the order to the sorting
            ' algorithm.
            If _cs IsNot Nothing Then qx = _cs.TermCount(x)
            If _cs IsNot Nothing Then qy = _cs.TermCount(y)

            ' Descending flips the sign of the count comparison. For example, with counts 3
            ' and 1, ascending returns 1 and descending returns -1, so the component used
            ' three times sorts first.
            Return If(_sortDir = SortFlags.Descending, -1, 1) * qx.CompareTo(qy)

        End Function

#Region "<QuantityComparer Class Methods>"

        ''' <summary>
        ''' The cutset may be Nothing; Compare then treats every component as having a count of
        ''' zero.
        ''' </summary>
        Public Sub New(ByVal cs As Cutset, ByVal sortDir As SortFlags)
            _cs = cs
            _sortDir = sortDir
        End Sub
#End Region ' <QuantityComparer Class Methods>

    End Class

#End Region ' <Quantity Comparer>

#End Region '</Comparers>

#Region "<CutsetManager>"

    ''' <summary>
    ''' Keeps the component checkboxes consistent with the cutset selected in the given grid.
    ''' Each subclass handles one kind of cutset, and the form and grid are fixed at
    ''' construction.
    ''' </summary>
    Private MustInherit Class CutsetManager

#Region "<Methods>"

        ''' <summary>
        ''' Called after the component has been checked within the component grid
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <remarks></remarks>
        Public MustOverride Sub OnChecked(comp As ModelComponent)

        ''' <summary>
        ''' After the component has been unchecked within the component grid, then the function removes
        ''' the component from the cutsets terms
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub OnUnchecked(comp As ModelComponent)

        ''' <summary>
        ''' Changes the check status of the component(s) based on the selected cutset
        ''' in the cutset grid.
        ''' </summary>
        ''' <remarks></remarks>
        Public MustOverride Sub UpdateComponentChecks()

        Public MustOverride Sub UpdateComponentCellStyles()

#End Region '<Methods>

        Private _frm As frmEditModelFunctionEquations
        Protected ReadOnly Property Form As frmEditModelFunctionEquations
            Get
                Return _frm
            End Get
        End Property

        Private _grid As C1.Win.C1FlexGrid.C1FlexGrid
        Protected ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                Return _grid
            End Get
        End Property


#Region "<CutsetManager Class Methods>"
        Protected Sub New(form As frmEditModelFunctionEquations,
                       grid As C1.Win.C1FlexGrid.C1FlexGrid)
            Me._frm = form
            Me._grid = grid
        End Sub
#End Region ' <CutsetManager Class Methods>

    End Class

#End Region ' <CutsetManager>

#Region "<SimpleCutsetManager>"

    ''' <summary>
    ''' Handles simple cutsets, which hold a single term, so only unchecking can change the
    ''' cutset.
    ''' </summary>
    Private Class SimpleCutsetManager
        Inherits CutsetManager

#Region "<Method Overrides>"

        ''' <summary>
        ''' After a component is checked, no operation is required due to a component only 
        ''' having one term and the updating of both the component combobox and the term 
        ''' within the cutset grid will be handled either in the cutset or component grids.
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnChecked(comp As ModelComponent)
            ' Nothing to do
        End Sub

        ''' <summary>
        ''' If the unchecked component is the cutsets term, then remove this component from the 
        ''' cutset
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnUnchecked(comp As ModelComponent)
            ' Nothing is returned when the selected row holds no simple cutset. The term is
            ' cleared only when the unchecked component is the same object as the term, so
            ' unchecking any other component leaves the cutset unchanged.
            Dim cs As SimpleCutset = frmEditModelFunctionEquations.GetSelectedCutset(Of SimpleCutset)(Grid)
            ' if the unchecked component is the cutsets term then remove this component from the cutset
            If cs IsNot Nothing AndAlso comp Is cs.Term Then cs.Term = Nothing
        End Sub

        ''' <summary>
        ''' Performs a manual updating of the component grid
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub UpdateComponentChecks()
            ' The components grid is managed first, and the checks are then set from the
            ' selected simple cutset, which may be Nothing.
            Form.ManageComponentsGrid()
            Form.UpdateComponentChecks( _
                    frmEditModelFunctionEquations.GetSelectedCutset(Of SimpleCutset)(Grid))
        End Sub

        Public Overrides Sub UpdateComponentCellStyles()
            ' Cell styles are recalculated for every component against the selected simple
            ' cutset.
            Form.UpdateAllCompGridCellStyles(
                    GetSelectedCutset(Of SimpleCutset)(Grid))
        End Sub

#End Region '<Method Overrides> 

#Region "<SimpleCutsetManager Class Methods>"

        Public Sub New(form As frmEditModelFunctionEquations,
                       grid As C1.Win.C1FlexGrid.C1FlexGrid)
            MyBase.New(form, grid)
        End Sub

#End Region '<SimpleCutsetManager Class Methods>
    End Class

#End Region ' <SimpleCutsetManager>

#Region "<CompoundCutsetManager>"

    ''' <summary>
    ''' Handles compound cutsets, which hold a list of terms; checking adds nothing here, and
    ''' unchecking removes the component's term.
    ''' </summary>
    Private Class CompoundCutsetManager
        Inherits CutsetManager

#Region "<Method Overrides>"

        ''' <summary>
        ''' When the component is checked, nothing to be done as specific components are not related to
        ''' a specific unique term 
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnChecked(comp As ModelComponent)
            ' Nothing to do
        End Sub

        ''' <summary>
        ''' When a component is unchecked, its term is removed from the selected compound cutset
        ''' and the cutset's grid row is invalidated.
        ''' </summary>
        ''' <param name="comp"></param>
        ''' <remarks></remarks>
        Public Overrides Sub OnUnchecked(comp As ModelComponent)
            Dim cs As CompoundCutset = frmEditModelFunctionEquations.GetSelectedCutset(Of CompoundCutset)(Grid)
            ' With no compound cutset selected, nothing is removed and no row is invalidated.
            If cs IsNot Nothing Then
                ' This removes the unchecked component from the terms of the selected cutset
                ' only; other cutsets that use it keep their terms.
                cs.Terms.Remove(comp)
                ' Invalidate row to have the cell editor properly 
                ' recalculate its visible rectangle.
                Grid.Rows(Grid.Row).Invalidate()
            End If
        End Sub

        ''' <summary>
        ''' Performs a manual updating of the component grids
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub UpdateComponentChecks()
            ' The components grid is managed first, and the checks are then set from the
            ' selected compound cutset, which may be Nothing.
            Form.ManageComponentsGrid()
            Form.UpdateComponentChecks( _
                    frmEditModelFunctionEquations.GetSelectedCutset(Of CompoundCutset)(Grid))
        End Sub

        Public Overrides Sub UpdateComponentCellStyles()
            ' Cell styles are recalculated for every component against the selected compound
            ' cutset.
            Form.UpdateAllCompGridCellStyles(
                                    GetSelectedCutset(Of CompoundCutset)(Grid))
        End Sub

#End Region '<Method Overrides> 

#Region "<CompoundCutsetManager Class Methods>"

        Public Sub New(form As frmEditModelFunctionEquations,
           grid As C1.Win.C1FlexGrid.C1FlexGrid)
            MyBase.New(form, grid)
        End Sub
#End Region '<Class Methods>

    End Class

#End Region ' <CompoundCutsetManager>

End Class

#End Region ' </Main Form>
