Imports Common.Logging
Imports Common.Collections

''' <summary>
''' Lists the taboos of a <see cref="LogEntryRegistry(Of IIDT, TagT)" />: the tags taboo for every
''' issuer, those taboo for an issuer type and those taboo for a single issuer object. The list
''' follows the registry's AddedTaboo and RemovedTaboo events; when built editable, the selected
''' taboos can be removed from the registry through the context menu or the Delete key.
''' </summary>
Public Class ucLogRegistryTabooViewer(Of IIDT, TagT)

    ''' <summary>
    ''' Which of the registry's three taboo collections a row comes from.
    ''' </summary>
    Public Enum TabooScope As Byte
        AllIssuers = 0
        IssuerType = 1
        IssuerObject = 2
    End Enum

    ''' <summary>
    ''' One row of the grid: a taboo tag with its scope, its issuer (type or object) and the
    ''' registered prototype's category and template text, when the tag has one.
    ''' </summary>
    Public Class TabooItem
        Private ReadOnly _scope As TabooScope
        Private ReadOnly _issuer As Object
        Private ReadOnly _tag As TagT
        Private ReadOnly _proto As LogEntryPrototype

        Public ReadOnly Property Scope As TabooScope
            Get
                Return _scope
            End Get
        End Property

        ''' <summary>
        ''' The issuer type's name for a type taboo, the object's text for an object taboo, empty
        ''' for a taboo that holds for all issuers.
        ''' </summary>
        Public ReadOnly Property Issuer As String
            Get
                If _issuer Is Nothing Then Return String.Empty
                If _scope = TabooScope.IssuerType Then Return DirectCast(_issuer, System.Type).Name
                Return _issuer.ToString()
            End Get
        End Property

        Public ReadOnly Property IssuerObject As Object
            Get
                Return _issuer
            End Get
        End Property

        Public ReadOnly Property Tag As TagT
            Get
                Return _tag
            End Get
        End Property

        Public ReadOnly Property Category As String
            Get
                Return If(_proto Is Nothing, String.Empty, _proto.Category.ToString())
            End Get
        End Property

        Public ReadOnly Property Message As String
            Get
                Return If(_proto Is Nothing, String.Empty, _proto.TemplateText)
            End Get
        End Property

        Public Sub New(scope As TabooScope, issuer As Object, tag As TagT, proto As LogEntryPrototype)
            _scope = scope
            _issuer = issuer
            _tag = tag
            _proto = proto
        End Sub
    End Class

    Private WithEvents myRegistry As LogEntryRegistry(Of IIDT, TagT)
    Private ReadOnly _source As New System.ComponentModel.BindingList(Of TabooItem)
    Private ReadOnly _editable As Boolean

    Public Property Registry As LogEntryRegistry(Of IIDT, TagT)
        Get
            Return myRegistry
        End Get
        Set(value As LogEntryRegistry(Of IIDT, TagT))
            If value IsNot myRegistry Then
                myRegistry = value
                ReReadTaboos()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The taboos shown, in the order of the grid's rows.
    ''' </summary>
    Public ReadOnly Property Taboos As IReadOnlyList(Of TabooItem)
        Get
            Return New List(Of TabooItem)(_source)
        End Get
    End Property

    Protected Sub ReReadTaboos()
        gridTaboos.BeginUpdate()
        Try
            _source.Clear()
            If myRegistry Is Nothing Then Exit Sub

            For Each t As TagT In myRegistry.TabooTags
                _source.Add(New TabooItem(TabooScope.AllIssuers, Nothing, t, myRegistry.Prototype(t)))
            Next
            For Each kvp As KeyValuePair(Of Type, IReadOnlyCollection(Of TagT)) In myRegistry.TabooTagsForTypes
                For Each t As TagT In kvp.Value
                    _source.Add(New TabooItem(TabooScope.IssuerType, kvp.Key, t, myRegistry.Prototype(t)))
                Next
            Next
            For Each kvp As KeyValuePair(Of Object, IReadOnlyCollection(Of TagT)) In myRegistry.TabooTagsForObjects
                For Each t As TagT In kvp.Value
                    _source.Add(New TabooItem(TabooScope.IssuerObject, kvp.Key, t, myRegistry.Prototype(t)))
                Next
            Next
        Finally
            gridTaboos.EndUpdate()
        End Try
        gridTaboos.AutoSizeCols(1, 4, 0)
    End Sub

    ''' <summary>
    ''' Removes the given taboos from the registry; the registry's RemovedTaboo event then reloads
    ''' the list.
    ''' </summary>
    Protected Sub RemoveTaboos(items As IEnumerable(Of TabooItem))
        If myRegistry Is Nothing Then Return
        For Each ti As TabooItem In items.ToList()
            Select Case ti.Scope
                Case TabooScope.AllIssuers
                    myRegistry.RemoveTabooTag(ti.Tag)
                Case TabooScope.IssuerType
                    myRegistry.RemoveTabooType(DirectCast(ti.IssuerObject, System.Type), ti.Tag)
                Case TabooScope.IssuerObject
                    myRegistry.RemoveTabooReference(ti.IssuerObject, ti.Tag)
            End Select
        Next
    End Sub

    Private Sub myRegistry_TaboosChanged(who As LogEntryRegistry(Of IIDT, TagT), args As TabooEventArgs(Of TagT)) _
                Handles myRegistry.AddedTaboo, myRegistry.RemovedTaboo
        ' Taboos may change on another thread; the list is rebuilt on the control's own.
        If Me.IsHandleCreated AndAlso Me.InvokeRequired Then
            Me.BeginInvoke(New Action(AddressOf ReReadTaboos))
        Else
            ReReadTaboos()
        End If
    End Sub

    Private Sub cmsTaboos_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmsTaboos.Opening
        ' Only an editable viewer offers removal, and only with something selected.
        cmsItemRemoveTaboo.Visible = _editable
        cmsItemRemoveTaboo.Enabled = _editable AndAlso
            C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of TabooItem)(gridTaboos, True).Count > 0
        If Not _editable Then e.Cancel = True
    End Sub

    Private Sub cmsItemRemoveTaboo_Click(sender As Object, e As EventArgs) Handles cmsItemRemoveTaboo.Click
        RemoveTaboos(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of TabooItem)(gridTaboos, True))
    End Sub

    Private Sub gridTaboos_KeyDown(sender As Object, e As KeyEventArgs) Handles gridTaboos.KeyDown
        If _editable AndAlso e.KeyCode = Keys.Delete Then
            RemoveTaboos(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of TabooItem)(gridTaboos, True))
            e.Handled = True
        End If
    End Sub

    ''' <summary>Initializes a viewer with no registry.</summary>
    ''' <param name="editable">True to let the user remove taboos from the registry.</param>
    Public Sub New(editable As Boolean)
        Me.New(Nothing, editable)
    End Sub

    ''' <summary>Initializes a viewer for the taboos of the given registry.</summary>
    ''' <param name="registry">The registry whose taboos are listed.</param>
    ''' <param name="editable">True to let the user remove taboos from the registry.</param>
    Public Sub New(registry As LogEntryRegistry(Of IIDT, TagT), editable As Boolean)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        _editable = editable
        AddHandler gridTaboos.MouseDown, New System.Windows.Forms.MouseEventHandler(AddressOf C1Common.FlexGrid.UtilFuncs.ManageRightClickSelection)
        gridTaboos.DataSource = _source
        Me.Registry = registry
    End Sub
End Class
