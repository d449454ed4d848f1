Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls
Imports Common.GUI

''' <summary>Control used to display a drop-down list of all available or just one
''' specification when editing diesel generators.</summary>
Public Class ucDieselGenSpecSelector
    Inherits C1.Win.C1Input.DropDownForm

    ''' <summary>
    ''' The baseline flag can be changed later through SelectBaselineSpec.
    ''' </summary>
    Sub New(Optional ByVal selectBaseline As Boolean = False)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me._selBaseline = selectBaseline

    End Sub

#Region "Public interface"

    ''' <summary>Gets/sets whether the grid should select only the baseline spec.</summary>
    ''' <value>If <c>True</c>, only the baseline spec can be selected. Otherwise, any
    ''' selected specification is allowed.</value>
    Public Property SelectBaselineSpec() As Boolean
        Get
            Return Me._selBaseline
        End Get
        Set(ByVal value As Boolean)
            Me._selBaseline = value
            ' Repaints the grid so the unbound "Selected" column is read again through
            ' GetUnboundValue with the new flag.
            Me.gridSpecs.Invalidate()
        End Set
    End Property
    Private _selBaseline As Boolean = False

    ''' <summary>Gets/sets the diesel generator this control will be used to edit.</summary>
    ''' <value>The generator object.</value>
    Public Property DieselGenerator() As DieselGenerator
        Get
            Return Me._dGen
        End Get
        Set(ByVal value As DieselGenerator)
            Me._dGen = value
            ' Same repaint for a new generator. Nothing is accepted and handed unchanged to the
            ' unbound handlers.
            Me.gridSpecs.Invalidate()
        End Set
    End Property
    Private _dGen As DieselGenerator

    ''' <summary>Gets the grid we're going to be selecting from so it can be configured to the
    ''' user's specifications.</summary>
    Public ReadOnly Property Grid() As C1FlexGrid
        Get
            Return Me.gridSpecs
        End Get
    End Property

    ''' <summary>Gives the focus to the grid we're going to be selecting from.</summary>
    Public Sub GrabFocus()
        Me.gridSpecs.Focus()
    End Sub

#End Region

#Region "Overridable event responders"

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        ' Set up the grid
        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(gridSpecs, True, True)
        ' Columns come from the designer column layout because AutoGenerateColumns is off; this
        ' only supplies the rows, replacing the designer binding source.
        Me.gridSpecs.DataSource = Driver.INSTANCE.DieselGeneratorSpecifications
        ' Requires a column named "StringID" in that layout.
        gridSpecs.AutoSizeCol(gridSpecs.Cols("StringID").Index)

        ' Merge down the header cells
        UtilFuncs.MergeDownAllHeaderCells(Me.gridSpecs, "RealVoltage", "ReactiveVoltage")

        ' Merge and format voltage cells
        UtilFuncs.MergeAndFormatVoltageCells(Me.gridSpecs, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Unassign the grid data source so it doesn't try to update its values when we get
        ' a chance to repaint (which could end up being immediately after we close).
        Me.gridSpecs.DataSource = Nothing
    End Sub

#End Region

#Region "Grid load/save handlers"

    ''' <summary>Handles generating the loading value from the diesel generator.</summary>
    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
                Handles gridSpecs.GetUnboundValue
        ' The "Selected" column has no backing property; its value is computed from the current
        ' generator and the baseline flag whenever the grid reads it.
        UtilFuncs.GetUnboundSpecSelectorValue(Me.gridSpecs, e, Me._dGen, Me._selBaseline, "Selected")
    End Sub

    ''' <summary>Handles saving a value to the diesel generator.</summary>
    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As UnboundValueEventArgs) _
                Handles gridSpecs.SetUnboundValue
        ' Edits in the "Selected" column go to the generator, not to the bound specification list.
        UtilFuncs.SetUnboundSpecSelectorValue(Of DieselGeneratorSpec, DieselGenerator)(Me.gridSpecs, e, Me._dGen, Me._selBaseline, Driver.INSTANCE.NullDieselGeneratorSpec, "Selected")
    End Sub

#End Region

End Class
