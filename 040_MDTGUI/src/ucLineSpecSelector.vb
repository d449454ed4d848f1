' A drop-down form that lists the driver's line specifications in a grid so the user can pick one
' for a line, either as its spec or as its baseline spec. The "Selected" column is unbound: shared
' helpers fill and apply it from the current line and the baseline flag. Changing either property
' invalidates the grid so those cells are fetched again. The data source is bound in OnLoad and
' cleared in OnFormClosed.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports C1.Win.C1FlexGrid
Imports DRANONO.GUI.Controls

Public Class ucLineSpecSelector
    Inherits C1.Win.C1Input.DropDownForm


#Region " Designer Properties "
#End Region

#Region " Properties "

    Private _selBaseline As Boolean = False

    Public Property SelectBaselineSpec As Boolean
        Get
            Return _selBaseline
        End Get
        Set(value As Boolean)
            _selBaseline = value
            ' Repainting raises GetUnboundValue again, so the "Selected" column shows the mode
            ' that was just chosen.
            gridSpecs.Invalidate()
        End Set
    End Property

    Private _line As Line
    Public Property Line As Line
        Get
            Return _line
        End Get
        Set(value As Line)
            _line = value
            ' Repainting makes the selection marks follow the new line.
            gridSpecs.Invalidate()
        End Set
    End Property

    Public ReadOnly Property Grid As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return Me.gridSpecs
        End Get
    End Property

#End Region

#Region " Methods "

    Public Sub GrabFocus()
        gridSpecs.Focus()
    End Sub

#End Region

#Region " Event Handlers "

#End Region

#Region " Private Classes "

#End Region

#Region " Overrides "

    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        MyBase.OnLoad(e)

        DRANONO.GUI.Controls.UtilFuncs.DefaultInitializeGrid(Me.gridSpecs, True, True)

        Me.gridSpecs.DataSource = Driver.INSTANCE.LineSpecifications
        ' The "StringID" column exists only after binding, so sizing and merging must follow the
        ' DataSource assignment.
        Me.gridSpecs.AutoSizeCol(Me.gridSpecs.Cols("StringID").Index)
        MDT.GUI.UtilFuncs.MergeDownAllHeaderCells(Me.gridSpecs, "Resistance", "Reactance")
        MDT.GUI.UtilFuncs.MergeAndFormatImpedanceCells(Me.gridSpecs, "Resistance", "Reactance")

    End Sub

    Protected Overrides Sub OnFormClosed(ByVal e As System.Windows.Forms.FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        Me.gridSpecs.DataSource = Nothing

    End Sub


    Private Sub gridSpecs_GetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.GetUnboundValue
        ' Reads go through the shared helper with the current line and mode, so this form keeps no
        ' selection state of its own.
        MDT.GUI.UtilFuncs.GetUnboundSpecSelectorValue(Me.gridSpecs, e, Me._line, Me._selBaseline, "Selected")
    End Sub

    Private Sub gridSpecs_SetUnboundValue(ByVal sender As Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridSpecs.SetUnboundValue
        ' Writes pass the driver's null line spec to the helper along with the line and mode.
        UtilFuncs.SetUnboundSpecSelectorValue(Me.gridSpecs, e, Me._line, Me._selBaseline, Driver.INSTANCE.NullLineSpec, "Selected")
    End Sub

#End Region

#Region " Construction "

    ''' <summary>
    ''' The constructor sets the field rather than the property, so the grid is not invalidated
    ''' during construction.
    ''' </summary>
    Public Sub New(Optional ByVal selectBaseline As Boolean = False)

        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me._selBaseline = selectBaseline

    End Sub

#End Region

End Class
