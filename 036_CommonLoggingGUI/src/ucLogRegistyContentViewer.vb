' A generic user control that lists the prototypes held by a log entry registry in a bound grid,
' and hosts a taboo viewer for the same registry on a tab page. Loading the control, or assigning
' a different registry, refills one binding list from the registry's prototype values and then
' redraws the category icons in column 0. The Issuer column has no bound field: each cell is
' computed on request by looking up the issuer type for the row's tag. Sorting on Issuer is taken
' over and done on the list itself with a comparer that uses the same lookup. Because icons belong
' to row positions rather than to items, every refill or reorder is followed by a fresh pass over
' the icons.
Imports Common.Logging
Imports Common.Collections

Public Class ucLogRegistyContentViewer(Of IIDT, TagT)
    Inherits System.Windows.Forms.UserControl
    '------------------------------------------------------------------------------------------
    '   Private Members
    '------------------------------------------------------------------------------------------
#Region "Private Members"
    ''' <summary>
    ''' Wraps a possibly null type so that a grid cell shows only its short Name, or an empty string
    ''' for null, instead of the full name Type.ToString would give.
    ''' </summary>
    Protected Class TypeWrap
        Dim _toWrap As System.Type

        Public Overrides Function ToString() As String
            If _toWrap Is Nothing Then
                Return String.Empty
            End If
            Return _toWrap.Name
        End Function

        Public Function FullName() As String
            If _toWrap Is Nothing Then
                Return String.Empty
            End If
            Return _toWrap.FullName
        End Function

        Public Sub New(forType As System.Type)
            MyBase.New()
            _toWrap = forType
        End Sub
    End Class

    ''' <summary>
    ''' Binding list that reports itself as sortable. Sorting always ends in an in-place insertion
    ''' sort of the list's own items.
    ''' </summary>
    Protected Class Source : Inherits System.ComponentModel.BindingList(Of LogEntryPrototype)

        Private _isSorted As Boolean = False
        Dim _currDir As System.ComponentModel.ListSortDirection
        Dim _currProp As System.ComponentModel.PropertyDescriptor

        ''' <summary>
        ''' Maps the grid's sort flag to a list direction; any flag other than Descending, None
        ''' included, counts as ascending.
        ''' </summary>
        Public Sub Sort(comparer As IComparer(Of LogEntryPrototype), sortDir As C1.Win.C1FlexGrid.SortFlags)
            Me.Sort(comparer, If(sortDir = C1.Win.C1FlexGrid.SortFlags.Descending, System.ComponentModel.ListSortDirection.Descending, System.ComponentModel.ListSortDirection.Ascending))
        End Sub

        ''' <summary>
        ''' The direction is only recorded for SortDirectionCore; the comparer must apply it itself.
        ''' The state is set before the count check, so a list with zero or one item still reports
        ''' itself as sorted in the requested direction.
        ''' </summary>
        Public Sub Sort(comparer As IComparer(Of LogEntryPrototype), sortDir As System.ComponentModel.ListSortDirection)

            _currDir = sortDir

            _isSorted = True

            If Not Me.Count > 1 Then Exit Sub   '   nothing to sort, lists with max. 1 elem are already sorted
            '   this probably is implicit in the IsSorted property, but I am not sure about it & therefore perform the test again

            Common.Collections.UtilFuncs.InsertionSort(Me, comparer)
        End Sub

        ''' <summary>
        ''' The direction goes to the PropertyComparer because Sort does not apply it; the property
        ''' is kept so that SortPropertyCore can report it.
        ''' </summary>
        Protected Overrides Sub ApplySortCore(prop As System.ComponentModel.PropertyDescriptor, direction As System.ComponentModel.ListSortDirection)
            _currProp = prop
            Dim propComp As New PropertyComparer(Of LogEntryPrototype)(prop, direction, Nothing, False)
            Me.Sort(propComp, direction)
        End Sub

        Protected Overrides ReadOnly Property SupportsSortingCore() As Boolean
            Get
                Return True
            End Get
        End Property

        Protected Overrides ReadOnly Property IsSortedCore() As Boolean
            Get
                Return _isSorted
            End Get
        End Property

        Protected Overrides ReadOnly Property SortDirectionCore() As System.ComponentModel.ListSortDirection
            Get
                Return _currDir
            End Get
        End Property

        Protected Overrides ReadOnly Property SortPropertyCore() As System.ComponentModel.PropertyDescriptor
            Get
                Return _currProp
            End Get
        End Property

        Public Sub New()
            MyBase.New()
        End Sub

    End Class

    ''' <summary>
    ''' Orders prototypes by the short name of the issuer type found for their tag. Entries without
    ''' an issuer go last in both directions, because the null branches return before the multiplier
    ''' is applied. Example: x has no issuer and y has one, so the result is 1 and x follows y
    ''' whether ascending or descending.
    ''' </summary>
    Protected Class IssuerComparer : Implements System.Collections.Generic.IComparer(Of LogEntryPrototype)

        Private Shared ReadOnly STRCMP As IComparer(Of String) = Comparer(Of String).Default
        Private ReadOnly _reg As LogEntryRegistry(Of IIDT, TagT)
        Private ReadOnly _dirMult As Integer

        Public Function Compare(x As LogEntryPrototype, y As LogEntryPrototype) As Integer Implements IComparer(Of LogEntryPrototype).Compare

            ' Each comparison makes two registry lookups, so sorting n rows costs about two
            ' lookups for each comparison the insertion sort makes.
            Dim xT As System.Type = _reg.FindIssuerType(x.Tag)
            Dim yT As System.Type = _reg.FindIssuerType(y.Tag)

            If xT Is Nothing Then
                If yT Is Nothing Then
                    Return 0
                Else
                    Return 1
                End If
            ElseIf yT Is Nothing Then
                Return -1
            End If
            ' Example: "Alpha" against "Beta" gives a negative result; under Descending the
            ' multiplier -1 makes it positive, so Beta comes first.
            Return _dirMult * STRCMP.Compare(xT.Name, yT.Name)
        End Function

        Public Sub New(registry As LogEntryRegistry(Of IIDT, TagT), dir As C1.Win.C1FlexGrid.SortFlags)
            MyBase.New()
            _dirMult = 1
            _reg = registry
            If dir = C1.Win.C1FlexGrid.SortFlags.Descending Then
                _dirMult = -1
            End If
        End Sub
    End Class

#End Region
    '------------------------------------------------------------------------------------------
    '   Protected Members
    '------------------------------------------------------------------------------------------
#Region "Protected Members"

    Protected WithEvents myRegistry As LogEntryRegistry(Of IIDT, TagT)
    ''' <summary>
    ''' A new registry is passed on to the taboo viewer, then the list is refilled and the icons are
    ''' redrawn. Assigning the instance already held does nothing, so it cannot be used to force a
    ''' refresh.
    ''' </summary>
    Public Property Registry As LogEntryRegistry(Of IIDT, TagT)
        Get
            Return myRegistry
        End Get
        Set(value As LogEntryRegistry(Of IIDT, TagT))
            If value IsNot myRegistry Then
                myRegistry = value
                ucTaboo.Registry = myRegistry
                ReReadRegistryContent()
                ResetIcons()
            End If
        End Set
    End Property
    ''' <summary>
    ''' One list for the life of the control, bound in OnLoad. It is cleared and refilled in place
    ''' rather than replaced, so the grid stays bound to the same object.
    ''' </summary>
    Dim _source As New Source


    Protected Overrides Sub OnLoad(e As System.EventArgs)
        MyBase.OnLoad(e)

        AddHandler gridContent.GridChanged, New C1.Win.C1FlexGrid.GridChangedEventHandler(AddressOf C1Common.FlexGrid.UtilFuncs.ManageRowIndices)
        AddHandler gridContent.MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection)
        gridContent.AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.SingleColumn

        gridContent.Styles.Normal.WordWrap = True
        ' Column 0 holds the category icons that ResetIcons sets row by row.
        gridContent.Cols(0).Width = 45
        With gridContent.Cols(1)
            .DataType = GetType(Object)
            ' The Name values identify columns; "Issuer" is looked up by name in GetUnboundValue,
            ' BeforeSort and MouseMove, so renaming it breaks those handlers.
            .Caption = "Tag" : .Name = "Tag"
            .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.Custom
            .AllowSorting = True
            .AllowEditing = False
        End With
        With gridContent.Cols(2)
            .DataType = GetType(LogCategories)
            .Caption = "Category" : .Name = "Category"
            .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
            .AllowSorting = True
            .AllowEditing = False
        End With
        With gridContent.Cols(3)
            .DataType = GetType(System.Type)
            .Caption = "Issuer" : .Name = "Issuer"
            .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.None
            .AllowSorting = True
            .AllowEditing = False
        End With
        With gridContent.Cols(4)
            .DataType = GetType(System.String)
            ' Shown as "Message" but named TemplateText.
            .Caption = "Message" : .Name = "TemplateText"
            .Width = 200
            .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.Custom
            .AllowSorting = True
            .AllowEditing = False
        End With
        With gridContent.Cols(5)
            .DataType = GetType(System.String)
            .Caption = "Description" : .Name = "Description"
            .AllowFiltering = C1.Win.C1FlexGrid.AllowFiltering.Custom
            .AllowSorting = True
            .AllowEditing = False
        End With

        ' Content is read before binding, and icons are set only after binding, because ResetIcons
        ' gets each row's item through the bound grid.
        ReReadRegistryContent()

        gridContent.DataSource = _source
        ResetIcons()

        ' we reset the col width
        gridContent.AutoSizeCols(1, 3, 0)
        gridContent.AutoSizeRows()

    End Sub

    ''' <summary>
    ''' EndUpdate sits in Finally so that the grid is released even on the early exit for a null
    ''' registry, which leaves the list empty.
    ''' </summary>
    Protected Sub ReReadRegistryContent()
        gridContent.BeginUpdate()
        Try
            _source.Clear()
            If myRegistry Is Nothing Then Exit Sub
            For Each prototype As LogEntryPrototype In myRegistry.Prototypes.Values
                _source.Add(prototype)
            Next
        Finally
            gridContent.EndUpdate()
        End Try
    End Sub

    Private Sub ResetIcons()
        With gridContent.Rows
            ' Starts at the first non-fixed row so header rows get no icon. Each row's image is
            ' replaced from its current item's category.
            For i As Integer = .Fixed To .Count - 1
                gridContent.SetCellImage(i, 0, LogEntry.IconImage(GetCategory(i), 14, 14))
            Next
        End With
    End Sub

    Private Function GetCategory(ofRow As Integer) As LogCategories
        Dim lep As LogEntryPrototype
        lep = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LogEntryPrototype)(gridContent, ofRow)
        If lep Is Nothing Then
            ' A row with no bound item yields category 0, which is still passed on to IconImage.
            Return 0
        End If
        Return lep.Category
    End Function

    Private Function GetTag(ofRow As Integer) As TagT
        Dim lep As LogEntryPrototype
        lep = C1Common.FlexGrid.UtilFuncs.GetBoundRowItem(Of LogEntryPrototype)(gridContent, ofRow)
        If lep Is Nothing Then
            Return Nothing
        End If
        '   well the trick with the appropriate generic method will not work, as finding lep is unchecked (access error files). error is just ingorable.
        If TypeOf lep.Tag IsNot TagT Then Return Nothing
        Return lep.Tag   ' just forget about wrong tags
    End Function

#End Region
    '------------------------------------------------------------------------------------------
    '   Event Handlers
    '------------------------------------------------------------------------------------------
    Private Sub ucLogRegistyContentViewer_Disposed(sender As Object, e As System.EventArgs) Handles Me.Disposed
        ' Setting the WithEvents field to Nothing also detaches any handlers declared on it.
        myRegistry = Nothing
    End Sub

    Private Sub gridContent_AfterFilter(sender As Object, e As System.EventArgs) Handles gridContent.AfterFilter
        ' Filtering changes which rows are visible, so wrapped rows are sized again.
        gridContent.AutoSizeRows()
    End Sub

    Private Sub gridContent_GetUnboundValue(sender As Object, e As C1.Win.C1FlexGrid.UnboundValueEventArgs) Handles gridContent.GetUnboundValue
        If e.Col = gridContent.Cols("Issuer").Index Then
            ' Computed anew each time the grid asks for the cell; nothing is cached, so the cell
            ' follows the registry's current lookup.
            e.Value = New TypeWrap(Me.myRegistry.FindIssuerType(Me.GetTag(e.Row)))
        End If
    End Sub

    Private Sub gridContent_BeforeSort(sender As System.Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridContent.BeforeSort
        Dim col As Integer = gridContent.Cols("Issuer").Index
        ' For Issuer, Handled stops the grid's own sort, and this handler calls AfterSort itself
        ' so that icons and row heights follow the new order.
        If e.Col = col Then
            _source.Sort(New IssuerComparer(myRegistry, e.Order), e.Order)
            e.Handled = True
            Me.gridContent_AfterSort(sender, e)
        End If
    End Sub

    Private Sub gridContent_AfterSort(sender As Object, e As C1.Win.C1FlexGrid.SortColEventArgs) Handles gridContent.AfterSort
        ResetIcons()
        gridContent.AutoSizeRows()
    End Sub

    Private Sub gridContent_Resize(sender As Object, e As System.EventArgs) Handles gridContent.Resize
        gridContent.AutoSizeRows()
    End Sub

    Private Sub gridContent_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles gridContent.MouseMove
        Dim col As Integer = gridContent.MouseCol
        Dim row As Integer = gridContent.MouseRow
        With Me.gridContent
            ' Clears the tooltip for header rows and positions outside the rows, including the -1
            ' returned off the grid.
            If row < .Rows.Fixed OrElse row >= .Rows.Count Then
                Me.toolTip.SetToolTip(gridContent, String.Empty)
                Exit Sub
            End If
            If col <> .Cols("Issuer").Index Then
                Me.toolTip.SetToolTip(gridContent, String.Empty)
                Exit Sub
            End If
        End With
        Dim issType As System.Type = myRegistry.FindIssuerType(Me.GetTag(row))
        If issType Is Nothing Then
            Me.toolTip.SetToolTip(gridContent, String.Empty)
            Exit Sub
        End If
        ' The cell shows the short name, so the tooltip adds the full name of the same type.
        Me.toolTip.SetToolTip(Me.gridContent, issType.FullName)

    End Sub

    '------------------------------------------------------------------------------------------
    '   Construction
    '------------------------------------------------------------------------------------------

    Public Sub New()
        ' The taboo viewer starts without a registry; the Registry setter gives it one later.
        MyBase.New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.ucTaboo = New ucLogRegistryTabooViewer(Of IIDT, TagT)(False) With {.Dock = System.Windows.Forms.DockStyle.Fill}
        tpTaboo.Controls.Add(ucTaboo)

    End Sub

    Public Sub New(registry As LogEntryRegistry(Of IIDT, TagT))
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Assigns the field directly, bypassing the setter, so nothing is read here; OnLoad reads
        ' the content when the control loads.
        myRegistry = registry
        ' Add any initialization after the InitializeComponent() call.

        Me.ucTaboo = New ucLogRegistryTabooViewer(Of IIDT, TagT)(registry, False) With {.Dock = System.Windows.Forms.DockStyle.Fill}

        tpTaboo.Controls.Add(ucTaboo)
    End Sub
End Class
