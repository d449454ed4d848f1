Imports System.ComponentModel

''' <summary>
''' Drop-down that lists the hazards of every design basis threat of a <see cref="Site"/>'s power
''' utility, plus a "None" entry, and lets one be picked. The pick is read through
''' <see cref="Selection"/> once the drop-down closes.
''' </summary>
Public Class ucHazardSelector
    Inherits C1.Win.C1Input.DropDownForm

    Private Const NONE_TEXT As String = "None"

    Private WithEvents gridHazards As C1.Win.C1FlexGrid.C1FlexGrid
    ''' <summary>
    ''' Only read when the grid is reloaded, so a new site shows up the next time the drop-down
    ''' becomes visible.
    ''' </summary>
    Private _site As Site = Nothing
    ''' <summary>
    ''' The picked hazard; Nothing stands for the "None" row, whose UserData is also Nothing.
    ''' </summary>
    Private _sel As Hazard = Nothing

    Public Sub New()
        MyBase.New()
        gridHazards = New C1.Win.C1FlexGrid.C1FlexGrid()
        ' Initialization and layout are suspended while columns are built, then resumed together
        ' at the end.
        CType(gridHazards, ISupportInitialize).BeginInit()
        SuspendLayout()
        gridHazards.Name = "gridHazards"
        gridHazards.Dock = DockStyle.Fill
        gridHazards.AllowEditing = False
        gridHazards.AllowAddNew = False
        gridHazards.AllowDelete = False
        gridHazards.SelectionMode = C1.Win.C1FlexGrid.SelectionModeEnum.Row
        ' Column 0 and row 0 are fixed, so data sits in columns 1 and 2 from row 1 down.
        gridHazards.Cols.Count = 3
        gridHazards.Cols.Fixed = 1
        gridHazards.Rows.Count = 1
        gridHazards.Rows.Fixed = 1
        gridHazards.Cols(0).Width = 22
        With gridHazards.Cols(1)
            .Name = "StringID"
            .Caption = "Hazard"
            .Width = 180
        End With
        With gridHazards.Cols(2)
            .Name = "DBTCol"
            .Caption = "Design Basis Threat"
            .Width = 180
        End With
        gridHazards.ExtendLastCol = True
        Controls.Add(gridHazards)
        ClientSize = New Size(400, 220)
        Name = "ucHazardSelector"
        CType(gridHazards, ISupportInitialize).EndInit()
        ResumeLayout(False)
    End Sub

    ''' <summary>The site whose hazards are offered.</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Site As Site
        Get
            Return _site
        End Get
        Set(value As Site)
            _site = value
        End Set
    End Property

    ''' <summary>The hazard picked, or Nothing for "None".</summary>
    <Browsable(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property Selection As Hazard
        Get
            Return _sel
        End Get
        Set(value As Hazard)
            _sel = value
            ' Setting the value also moves the grid's current row to match it, if that hazard is
            ' listed.
            SelectInGrid()
        End Set
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If DesignMode Then Return
        ReloadGrid()
    End Sub

    Protected Overrides Sub OnVisibleChanged(e As EventArgs)
        MyBase.OnVisibleChanged(e)
        ' The hazards may have changed since the last opening.
        If Visible AndAlso Not DesignMode Then ReloadGrid()
    End Sub

    Private Sub ReloadGrid()
        gridHazards.BeginUpdate()
        Try
            ' Keeps the header rows plus one row for "None"; with one fixed row the count becomes
            ' 2 and row 1 is "None".
            gridHazards.Rows.Count = gridHazards.Rows.Fixed + 1
            gridHazards(gridHazards.Rows.Fixed, 1) = NONE_TEXT
            gridHazards(gridHazards.Rows.Fixed, 2) = String.Empty
            gridHazards.Rows(gridHazards.Rows.Fixed).UserData = Nothing
            ' Exit Try still runs the Finally block, so updates resume and the selection is
            ' reapplied even with no site or power utility.
            If _site Is Nothing OrElse _site.PowerUtility Is Nothing Then Exit Try
            For Each dbt As DesignBasisThreat In _site.PowerUtility.DesignBasisThreats
                For Each haz As Hazard In dbt.Hazards
                    ' Appends one row per hazard per threat; a hazard listed under two threats
                    ' gets two rows.
                    Dim r As Integer = gridHazards.Rows.Count
                    gridHazards.Rows.Count = r + 1
                    gridHazards(r, 1) = haz.StringID
                    gridHazards(r, 2) = dbt.StringID
                    gridHazards.Rows(r).UserData = haz
                Next haz
            Next dbt
        Finally
            gridHazards.EndUpdate()
        End Try
        ' Reapplied after each reload so the highlight follows the stored pick.
        SelectInGrid()
    End Sub

    Private Sub SelectInGrid()
        For r As Integer = gridHazards.Rows.Fixed To gridHazards.Rows.Count - 1
            ' Matches by reference; the first matching row wins, and if none matches the current
            ' row is left as it was.
            If gridHazards.Rows(r).UserData Is _sel Then
                gridHazards.Row = r
                Exit Sub
            End If
        Next r
    End Sub

    Private Sub gridHazards_MouseUp(sender As Object, e As MouseEventArgs) Handles gridHazards.MouseUp
        Dim row As Integer = gridHazards.MouseRow
        ' Only a click on a data row picks a hazard and closes the drop-down.
        If row >= gridHazards.Rows.Fixed AndAlso row < gridHazards.Rows.Count Then
            ' TryCast yields Nothing for the "None" row, clearing the pick.
            _sel = TryCast(gridHazards.Rows(row).UserData, Hazard)
            CloseDropDown()
        End If
    End Sub
End Class
