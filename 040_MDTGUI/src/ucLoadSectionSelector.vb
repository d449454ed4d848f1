#Region " Imports "

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Identified
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports System.Linq
Imports System.ComponentModel
#End Region ' Imports

''' <summary>A form that lets you select a LoadSection in a grid.</summary>
Public Class ucLoadSectionSelector : Inherits DropDownForm

#Region " Component Fields "

    ''' <summary>
    ''' Holds the currently selected section, or Nothing.
    ''' </summary>
    Private _selLoadSect As ILoadSection

    ''' <summary>Holds the possible LoadSections to choose from.</summary>
    Private _allowedSects As IList(Of ILoadSection)
    ''' <summary>A blank list.</summary>
    Private Shared ReadOnly EMPTY_SECTS As New UIDObservableKeyedBindingList(Of ILoadSection)

#End Region ' Component Fields

#Region " Component Properties "

    ''' <summary>Gets or sets the <see cref="ILoadSection"/>s that are allowed to be selected.</summary>
    <DefaultValue(True), _
     Browsable(True), EditorBrowsable(EditorBrowsableState.Always), _
     Description("Sets the lower bound for the grid control.")> _
    Public Property AllowedSections As IEnumerable(Of ILoadSection)
        Get
            ' Returns the private copy made by the setter, not the sequence the caller passed in.
            Return _allowedSects
        End Get
        Set(ByVal value As IEnumerable(Of ILoadSection))
            ' This is a reference check against the private copy, so only assigning the getter's
            ' own result back skips the rebuild. Any other sequence, even an equal one, is copied
            ' and rebound.
            If value IsNot _allowedSects Then
                gridLoadSects.BeginUpdate()
                Try
                    ' The copy keeps later changes to the caller's sequence out of the grid. A
                    ' Nothing value makes the List constructor throw.
                    _allowedSects = New List(Of ILoadSection)(value)
                    ' Binding to the item type first detaches the old list before the new one is
                    ' attached. BeginUpdate hides the empty grid in between.
                    gridLoadSects.DataSource = GetType(ILoadSection)
                    gridLoadSects.DataSource = _allowedSects
                    If _selLoadSect IsNot Nothing AndAlso Not _allowedSects.Contains(_selLoadSect) Then _selLoadSect = Nothing
                Finally
                    ' Painting resumes even if the copy throws.
                    gridLoadSects.EndUpdate()
                End Try
            End If
        End Set
    End Property
    ''' <summary>Gets or sets a value indicating whether or not to show the owner column in the load section grid table.</summary>
    ''' <value><c>true</c> to show the column; otherwise, <c>false</c>. Default is <c>false</c>.</value>
    <DefaultValue(False), _
     Browsable(True), EditorBrowsable(EditorBrowsableState.Always), _
     Description("Sets whether or not to show the owner column in the load section grid table.")> _
    Public Property ShowOwnerColumn As Boolean
        Get
            ' OwnerCol must exist in the grid's column layout, or both accessors fail.
            Return gridLoadSects.Cols("OwnerCol").Visible
        End Get
        Set(ByVal value As Boolean)
            gridLoadSects.Cols("OwnerCol").Visible = value
        End Set
    End Property
    ''' <summary>Gets or sets the <see cref="LoadSection"/> that is currently selected.</summary>
    ''' <value>Can be set to null, in which case the grid selection will be cleared.</value>
    ''' <exception cref="ApplicationError">Thrown when attempting to select a section that is not in the list <see cref="AllowedSections"/>.</exception>
    <DefaultValue(GetType(ILoadSection), Nothing), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), _
     RefreshProperties(RefreshProperties.Repaint)> _
    Public Property SelectedLoadSection() As ILoadSection
        Get
            Return _selLoadSect
        End Get
        Set(ByVal value As ILoadSection)
            ' A section outside AllowedSections throws and leaves the current selection unchanged.
            ' Nothing is always accepted.
            If value IsNot Nothing AndAlso Not _allowedSects.Contains(value) Then _
                Throw New ApplicationError("Attempt to set the current load section to " & value.StringID & " failed because it is not in the list of allowed sections.")
            _selLoadSect = value
            ' The list index is shifted past the fixed header rows. -1 clears the grid selection.
            gridLoadSects.Row = If(value Is Nothing, -1, _allowedSects.IndexOf(value) + gridLoadSects.Rows.Fixed)
        End Set
    End Property

#End Region ' Component Properties

#Region " Constructors "

    ''' <summary>Creates a new instance of the Load Section Selector Grid.</summary>
    Public Sub New(Optional ByVal showOwner As Boolean = False)
        ' No list means the shared empty list is used.
        Me.New(Nothing, showOwner)
    End Sub
    ''' <summary>Creates a new instance of the Load Section Selector Grid.</summary>
    ''' <param name="allowedSects">Option parameter to set the data collection to given one.</param>
    Public Sub New(ByVal allowedSects As IList(Of ILoadSection), Optional ByVal showOwner As Boolean = False)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not DesignMode Then  ' If not in design mode
            ' EMPTY_SECTS is shared by every instance built without a list, so it must not be
            ' filled. In design mode _allowedSects stays Nothing and the grid keeps the designer's
            ' BindingSource.
            _allowedSects = If(allowedSects, EMPTY_SECTS)   ' Sets the allowed section to the entered allowed sections list
            gridLoadSects.DataSource = _allowedSects    ' Sets the data collection to the allowed sectionds list
        End If
        ' Set the showOwner column to the entered showOwner value and otherwise defaulted to false.
        Me.ShowOwnerColumn = showOwner
    End Sub

#End Region ' Constructor

#Region " Methods "

    Public Sub GrabFocus()
        gridLoadSects.Focus() ': BUG: This doesn't work well, and probably never will.
    End Sub

#Region " EnterLeave Behavior "

    ''' <summary>Event handler for when the form is loaded.</summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

#End Region ' EnterLeave

#End Region ' Methods

#Region " Methods: Event Handlers "

    ''' <summary>Fires as each value in the grid needs to be filled in, but can be filled in by a formula or bound field.</summary>
    Private Sub gridLoadSects_GetUnboundValue(ByVal sender As System.Object, ByVal e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridLoadSects.GetUnboundValue

        ' Both StringID and OwnerCol are filled here rather than by binding, and every other
        ' column is left to the grid.
        Dim isColIndex As Integer = gridLoadSects.Cols("StringID").Index    ' Find the index for the StringID column
        Dim ownerColIndex As Integer = gridLoadSects.Cols("OwnerCol").Index ' Find the index for the owner column

        If e.Col = ownerColIndex OrElse e.Col = isColIndex Then ' If this is the owner column or StringID column
            Dim ls = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadSection)(gridLoadSects, e.Row)   ' Get the load section
            If ls IsNot Nothing Then    ' If the load section isn't nothing
                ' Look through all busses and all MicrogridDesignOptions and all BusDesignOptions 
                ' to find one having this LoadSection, and when found, use that as the value."
                If e.Col = ownerColIndex Then   ' If the column is the owner column
                    ' Sets the value equal to the string returned by the find owner function
                    Dim tmpOwner = FindOwner(ls)
                    ' A section that is found under no bus or design option shows "Unknown".
                    e.Value = If(tmpOwner, "Unknown")
                Else    ' If the column is not the owner column
                    e.Value = ls.StringID    ' Returns the string ID of the load section
                End If
            End If
        End If

    End Sub

    ''' <summary>Event handler for click of the grid.
    '''   Selects the section that is clicked in the dropdown.</summary>
    Private Sub gridLoadSects_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridLoadSects.MouseUp
        ' Get the row that the mouse is over.
        Dim r = gridLoadSects.MouseRow
        ' If the row is a real row (i.e. not a heading or blank row),
        If r >= gridLoadSects.Rows.Fixed AndAlso r < gridLoadSects.Rows.Count Then
            ' then select that row.
            _selLoadSect = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadSection)(gridLoadSects, r)
            ' The choice is stored before closing so that the owner can read SelectedLoadSection
            ' after the drop-down has closed.
            Me.CloseDropDown()
        End If
    End Sub

#End Region ' Methods: Event Handlers

#Region " Methods: Private "

    ''' <summary>
    ''' Design options are searched before busses, so a section held by both reports the
    ''' design-option path. Returns Nothing when no owner holds the section. ofLS.Microgrid must not
    ''' be Nothing.
    ''' </summary>
    Private Function FindOwner(ByVal ofLS As LoadSection) As Object
        Dim oms As Microgrid = ofLS.Microgrid   ' Get the microgrid for the load section
        For Each omdo In oms.DesignOptions  ' For each MicrogridDesignOption in the microgrid's design options
            For Each ombdo In omdo.BusOptions   ' For each BusDesignOption in the MicrogridDesignOption's BusOptions
                If ombdo.LoadSections.Contains(ofLS) Then ' If the load section is found
                    ' For example, microgrid "MG1", design option "D1" and bus option "B2" give
                    ' "MG1/D1/B2". A bus found in the second loop gives "MG1/B2".
                    Return String.Concat(oms.StringID, "/", omdo.StringID, "/", ombdo.StringID)
                End If
            Next ombdo
        Next omdo
        For Each om In oms.Busses  ' For each Bus in the Microgrid's Busses
            If om.LoadSections.Contains(ofLS) Then    ' If the load section is found
                Return String.Concat(oms.StringID, "/", om.StringID)
            End If
        Next om
        Return Nothing
    End Function

#End Region ' Methods: Private

End Class
