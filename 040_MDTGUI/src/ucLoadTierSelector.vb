#Region " Imports "

Imports Common
Imports Common.Collections
Imports Common.Databinding
Imports Common.Exceptions
Imports Common.Identified
Imports C1Common.FlexGrid
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Input

Imports System.ComponentModel
#End Region ' Imports

''' <summary>A form that lets you select a LoadTier in a grid.</summary>
Public Class ucLoadTierSelector : Inherits DropDownForm

#Region " Component Fields "

    ''' <summary>Holds the currently selected LoadTier</summary>
    Private _selLoadTier As LoadTier

    ''' <summary>Holds the possible tiers to choose from.</summary>
    Private _allowedTiers As IList(Of LoadTier)

#End Region ' Component Fields

#Region " Component Properties "

    ''' <summary>Gets or sets the <see cref="LoadTier"/>s that are allowed to be selected.</summary>
    <DefaultValue(True), _
     Browsable(True), EditorBrowsable(EditorBrowsableState.Always), _
     Description("Sets the lower bound for the grid control.")> _
    Public Property AllowedTiers As IEnumerable(Of LoadTier)
        Get
            ' Returns the private copy made by the setter, not the sequence the caller passed in.
            Return _allowedTiers
        End Get
        Set(ByVal value As IEnumerable(Of LoadTier))
            If value IsNot _allowedTiers Then
                gridTiers.BeginUpdate()
                Try
                    ' The copy keeps later changes to the caller's sequence out of the grid. A
                    ' Nothing value makes the List constructor throw.
                    _allowedTiers = New List(Of LoadTier)(value)
                    ' Binding to the item type first detaches the old list before the new one is
                    ' attached. BeginUpdate hides the empty grid in between.
                    gridTiers.DataSource = GetType(LoadTier)
                    gridTiers.DataSource = _allowedTiers
                Finally
                    gridTiers.EndUpdate()
                End Try
            End If
        End Set
    End Property
    ''' <summary>Gets or sets the <see cref="LoadTier"/> that is currently selected.</summary>
    ''' <value>Can be set to null, in which case the grid selection will be cleared.
    '''   A tier that is not in the list <see cref="AllowedTiers"/> clears the selection.</value>
    <DefaultValue(GetType(LoadTier), Nothing), Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced), _
     RefreshProperties(RefreshProperties.Repaint)> _
    Public Property SelectedLoadTier() As LoadTier
        Get
            Return _selLoadTier
        End Get
        Set(ByVal value As LoadTier)
            ' Unlike the load-section selector, a tier outside AllowedTiers does not throw. It
            ' quietly becomes Nothing and clears the selection.
            If value IsNot Nothing AndAlso Not _allowedTiers.Contains(value) Then value = Nothing
            _selLoadTier = value
            ' The list index is shifted past the fixed header rows. -1 clears the grid selection.
            gridTiers.Row = If(value Is Nothing, -1, _allowedTiers.IndexOf(value) + gridTiers.Rows.Fixed)
        End Set
    End Property

#End Region ' Component Properties

#Region " Constructors "

    ''' <summary>Creates a new instance of the Load Tier Selector Grid.</summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub
    ''' <summary>Creates a new instance of the Load Tier Selector Grid.</summary>
    ''' <param name="allowedTiers">Option parameter to set the data collection to given one</param>
    Public Sub New(ByVal allowedTiers As IList(Of LoadTier))

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        If Not DesignMode Then
            ' Without a list, the driver's own LoadTiers list is bound directly rather than
            ' copied, so changes to it show in the grid.
            _allowedTiers = If(allowedTiers, Driver.INSTANCE.LoadTiers) ' Sets the allowed tiers to the allowed tiers or the load tiers
            gridTiers.DataSource = _allowedTiers    ' Sets the data collection to what is in the allowed tiers list
        End If
    End Sub

#End Region ' Constructor

#Region " Methods "

    Public Sub GrabFocus()
        gridTiers.Focus() ': BUG: This doesn't work well, and probably never will.
    End Sub

#Region " Misc Behavior "

    ''' <summary>Behavior for when the load tier selector closes.</summary>
    Protected Overrides Sub OnFormClosed(ByVal e As FormClosedEventArgs)
        ' Unbinding the grid from the list leaves the stored selection and _allowedTiers as they
        ' were.
        MyBase.OnFormClosed(e)
        'Fail-safe: Now that we are closed, there shouldn't be a single edit going amongst the rows.
        gridTiers.DataSource = GetType(LoadTier)
    End Sub

#Region " Event Handlers "

    Private Sub ucLoadTierSelector_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' The grid may already be disposed while the form is disposing, so it is rebound only
        ' while it is still alive.
        If Not gridTiers.IsDisposed Then    ' If the grid isn't disposed
            gridTiers.DataSource = GetType(LoadTier)    ' Set the data source to the data type of load tier
        End If
    End Sub

#End Region ' Event Handlers

#End Region ' Misc Behavior

#End Region ' Methods

#Region " Methods: Event Handlers "

    ''' <summary>Event handler for click of the grid.
    '''   Selects the tier that is clicked in the dropdown.</summary>
    Private Sub gridTiers_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles gridTiers.MouseUp
        ' Get the row that the mouse is over.
        Dim r = gridTiers.MouseRow
        ' If the row is a real row (i.e. not a heading or blank row),
        If r >= gridTiers.Rows.Fixed AndAlso r < gridTiers.Rows.Count Then
            ' then select that row.
            _selLoadTier = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LoadTier)(gridTiers, r)
            ' The choice is stored before closing so that the owner can read SelectedLoadTier
            ' after the drop-down has closed.
            Me.CloseDropDown()
        End If
    End Sub

#End Region ' Methods: Event Handlers

End Class
