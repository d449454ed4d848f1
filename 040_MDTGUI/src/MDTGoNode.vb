Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Common.Entities
Imports Common.Identified
Imports Common.Logging
Imports Common.Logging.GUI
Imports Common.Undoing
Imports Common.Util
Imports Northwoods.Go

''' <summary>
''' Base class for the nodes of the microgrid and water network diagrams. A node stands for one
''' entity of the model: it draws the entity's icon with its label, eight ports around the icon,
''' the error icon and the result indicators, keeps the entity's location in step with its own,
''' and answers which connections and drops it accepts.
''' </summary>
''' <remarks>
''' Connections and drops are dispatched twice: first on the type of the other node or of the
''' dropped item (<see cref="CanBeConnectedTo(MDTGoNode)"/>, the drop reps' reflection on
''' IsDropEffectAllowed and ExecuteDrop), then on the type of this node through the overrides of
''' the typed overloads declared here.
''' </remarks>
Partial Public MustInherit Class MDTGoNode
    Inherits GoIconicNode
    Implements IHighlightable, IHasEntity, IHasLocation, IDisposable

#Region "Types"

    ''' <summary>
    ''' What a parameter study started from a node's context menu varies: the node's own entity,
    ''' the complex design option holding it, or the entity as an element of that option.
    ''' </summary>
    Public Enum PARAM_STUDY_TYPE
        SIMPLE_DESIGN_ELEMENT
        COMPLEX_DESIGN_OPTION
        COMPLEX_DESIGN_OPTION_ELEMENT
    End Enum

    ''' <summary>
    ''' The label of a node. It knows the entity it names, so a drop on the label or a move of
    ''' the label can be passed on to the node (<see cref="GoObject.ParentNode"/>).
    ''' </summary>
    Public Class MyLabel
        Inherits GoText

        Public ReadOnly Property Entity As IEntity

        Public Sub New(forEnt As IEntity)
            MyBase.New()
            Me.Entity = forEnt
            Me.Text = If(forEnt Is Nothing, String.Empty, forEnt.StringID)
        End Sub
    End Class

#End Region

#Region "Constants and Shared Fields"

    ''' <summary>The standard size of the node icons.</summary>
    Public Shared ReadOnly ICON_SIZE As New SizeF(40, 40)

    Public Const DEF_INDICATOR_SIDE As Integer = 12

    ''' <summary>
    ''' The ports sit around the icon, numbered clockwise from the top: 0 top, 1 top right,
    ''' 2 right, 3 bottom right, 4 bottom, 5 bottom left, 6 left and 7 top left. Each port's id
    ''' is kept in its UserFlags.
    ''' </summary>
    Public Const PORT_COUNT As Integer = 8

    ''' <summary>
    ''' One empty log shared by every node; callers must not add entries to it.
    ''' </summary>
    Public Shared ReadOnly EMPTY_LOG As New Log

    Protected Shared ReadOnly MMEditFailed As New LogMessageManager(GraphicalMessageManager.Style.OK,
                                                                    New Size(500, 125), Nothing, , , , True, False, "Cannot Edit Node")

#End Region

#Region "Fields"

    Private ReadOnly _entity As Entity
    Private _outlineColor As Color = Color.Empty
    Private _outlineDashStyle As DashStyle = DashStyle.Solid
    Private _backColor As Color = Color.Empty
    Private _taskIndicator As TasksIndicator = Nothing

    ''' <summary>
    ''' Indicator locations are relative to the icon's top-left corner. The list starts with
    ''' room for 6.
    ''' </summary>
    Private ReadOnly _dgIndicators As New System.Collections.Generic.List(Of DiagramIndicator)(6)

#End Region

#Region "Events"

    ''' <summary>
    ''' Raised with the entity as sender whenever a property of the entity changes, so that views
    ''' showing the entity can refresh.
    ''' </summary>
    Public Event EntityPropertyChanged(sender As Object, args As PropertyChangedEventArgs)

#End Region

#Region "Construction"

    ''' <summary>
    ''' Derived nodes set their own fields after this constructor and then call
    ''' <see cref="Initialize"/>, which builds the icon, label, ports and indicators.
    ''' </summary>
    Public Sub New(forEnt As Entity, onView As MDTGoView, [readOnly] As Boolean)
        MyBase.New()
        _entity = forEnt
        _IsReadOnly = [readOnly]
        MDTView = onView
        UserObject = forEnt
        ' Nodes move only through the user dragging them in an editable diagram; their size is
        ' fixed.
        Movable = Not [readOnly]
        Resizable = False
        Reshapable = False
        ResizesRealtime = False
        If forEnt IsNot Nothing Then AddHandler forEnt.PropertyChanged, AddressOf entity_PropertyChanged
    End Sub

    ''' <summary>
    ''' Builds the node's parts. The order matters: the icon size is set before the ports are
    ''' placed and the indicator locations computed, because both read the icon geometry.
    ''' </summary>
    Protected Overridable Overloads Sub Initialize()
        Initialize(Nothing, Me.GetImageString(), Nothing)
        Icon.Size = ICON_SIZE
        Dim loc As PointF = EntityLocation
        If loc <> NULL_LOC Then Location = loc
        AddLabel(GetEntity())
        AddAllPorts()
        CreateResultIndicators(If(MDTView Is Nothing, Nothing, MDTView.FindUCDiagram()?.CurrentSolution))
    End Sub

    Private Shared ReadOnly NULL_LOC As New PointF(-1, -1)

    Private Sub AddLabel(forEnt As IEntity)
        Label = New MyLabel(forEnt)
        With Label
            .Text = GetLabelText()
            .SetSpotLocation(GoObject.MiddleTop, Icon, GoObject.MiddleBottom)
            .Editable = Not IsReadOnly
            .Multiline = True
            .Wrapping = True
            ' Text wraps at twice the icon width.
            .WrappingWidth = 2 * ICON_SIZE.Width
            .Alignment = GoObject.MiddleTop
            .AddObserver(Me)
        End With
        DraggableLabel = False
    End Sub

#End Region

#Region "Properties"

    Public Overrides ReadOnly Property IsReadOnly As Boolean

    Public Property MDTView As MDTGoView

    ''' <summary>
    ''' The type name of the entity, used in messages ("a battery cannot ...").
    ''' </summary>
    Public Overridable ReadOnly Property EntityType As String
        Get
            Dim ent As IEntity = GetEntity()
            Return If(ent Is Nothing, "node", ent.TypeName)
        End Get
    End Property

    ''' <summary>
    ''' Passed with EntityType to the article helpers ("a UPS" rather than "an UPS").
    ''' </summary>
    Public Overridable ReadOnly Property EntityTypeIsAcronym As Boolean
        Get
            Dim ent As IEntity = GetEntity()
            Return ent IsNot Nothing AndAlso ent.TypeNameIsAcronym()
        End Get
    End Property

    Public ReadOnly Property AorAnEntityType As String
        Get
            Return Common.Util.UtilFuncs.MakeAorAnPhrase(EntityType, EntityTypeIsAcronym)
        End Get
    End Property

    ''' <summary>True for the nodes of water network entities.</summary>
    Public Overridable ReadOnly Property IsWaterNode As Boolean
        Get
            Return TypeOf GetEntity() Is IWaterNode
        End Get
    End Property

    ''' <summary>True for the placeholder nodes that stand at the open end of a line or pipe.</summary>
    Public Overridable ReadOnly Property IsBlank As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property EntityIsInComplexOption As Boolean
        Get
            Dim ent As IGridComponent = TryCast(GetEntity(), IGridComponent)
            Return ent IsNot Nothing AndAlso ent.IsInComplexOption
        End Get
    End Property

    Public ReadOnly Property EntityComplexOption As IComplexOption
        Get
            Dim ent As IGridComponent = TryCast(GetEntity(), IGridComponent)
            Return If(ent Is Nothing, Nothing, ent.ComplexOption)
        End Get
    End Property

    ''' <summary>
    ''' The location the entity holds in the model, or (-1, -1) when the entity has none yet.
    ''' </summary>
    Public ReadOnly Property EntityLocation As PointF
        Get
            Dim loc As ILocated = TryCast(GetEntity(), ILocated)
            Return If(loc Is Nothing, NULL_LOC, loc.Location)
        End Get
    End Property

#End Region

#Region "Entity"

    Public Overridable Function GetEntity() As IEntity Implements IHasEntity.GetEntity
        Return _entity
    End Function

    Public Overridable Function GetSpecification() As Specification
        Return Nothing
    End Function

    Public Overridable Function GetImageString() As String
        Return "EmptyNode"
    End Function

    Public Overridable Function GetLabelText() As String
        Dim ent As IEntity = GetEntity()
        Return If(ent Is Nothing, String.Empty, ent.ToString())
    End Function

    Public Overridable Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim pe As New PropertyEntry("", Nothing, "", "", Nothing, Nothing, Nothing)
        Dim ent As IEntity = GetEntity()
        If ent IsNot Nothing Then MDT.UtilFuncs.GetEntityProperties(ent, pe)
        Return pe
    End Function

    ''' <summary>
    ''' Removes the entity from the model, recording the change in undos. The base has nothing to
    ''' remove.
    ''' </summary>
    Public Overridable Sub DeleteEntity(undos As IUndoPack)
    End Sub

    ''' <summary>The form that edits the entity; Nothing when it has none.</summary>
    Public Overridable Function GetEditor(sfUtils As SubformUtilities) As Form
        Return Nothing
    End Function

    ''' <summary>
    ''' Without an entity, only a valid empty log is returned.
    ''' </summary>
    Public Overridable Function TestUsability(Optional errLog As Log = Nothing) As Log
        Dim ent As IEntity = GetEntity()
        Return If(ent Is Nothing, Common.Logging.UtilFuncs.ValidateLog(errLog), ent.VerifyUsability(errLog))
    End Function

    Private Sub entity_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        RaiseEvent EntityPropertyChanged(sender, e)
        If e.PropertyName = "Notes" Then EntityChangedNotes(GetEntity())
    End Sub

#End Region

#Region "Label and Image"

    ''' <summary>Rebuilds the label text from <see cref="GetLabelText"/>.</summary>
    Public Sub ResetText()
        If Label IsNot Nothing Then Label.Text = GetLabelText()
    End Sub

    ''' <summary>Reloads the icon's image from <see cref="GetImageString"/>, keeping its size.</summary>
    Public Sub ResetImage()
        Dim img As GoImage = TryCast(Icon, GoImage)
        If img Is Nothing Then Return
        Dim bnds As RectangleF = img.Bounds
        img.Name = GetImageString()
        img.Bounds = bnds
        InvalidateViews()
    End Sub

    ''' <summary>
    ''' Called after the user edited the label; overrides rename the entity.
    ''' </summary>
    Protected Overridable Sub OnLabelChanged(oldLabel As String)
    End Sub

    Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer, oldI As Integer,
                                              oldVal As Object, oldRect As RectangleF, newI As Integer,
                                              newVal As Object, newRect As RectangleF)
        ' Text set while the node is built, before it is in a document, is not passed on.
        If observed Is Label AndAlso subhint = GoText.ChangedText AndAlso IsInDocument Then
            OnLabelChanged(If(oldVal Is Nothing, String.Empty, oldVal.ToString()))
        End If
        MyBase.OnObservedChanged(observed, subhint, oldI, oldVal, oldRect, newI, newVal, newRect)
    End Sub

#End Region

#Region "Highlight and Drawing"

    ''' <summary>
    ''' The colour of the outline drawn around the icon; Color.Empty draws none.
    ''' </summary>
    Public Property OutlineColor As Color
        Get
            Return _outlineColor
        End Get
        Set(value As Color)
            _outlineColor = value
            InvalidateViews()
        End Set
    End Property

    Public Property OutlineDashStyle As DashStyle
        Get
            Return _outlineDashStyle
        End Get
        Set(value As DashStyle)
            _outlineDashStyle = value
            InvalidateViews()
        End Set
    End Property

    ''' <summary>
    ''' The colour filled behind the icon, such as the colour of the complex option the entity
    ''' belongs to; Color.Empty fills nothing.
    ''' </summary>
    Public Property BackColor As Color
        Get
            Return _backColor
        End Get
        Set(value As Color)
            _backColor = value
            InvalidateViews()
        End Set
    End Property

    Public Property HighlightColor As Color Implements IHighlightable.HighlightColor
        Get
            Return OutlineColor
        End Get
        Set(value As Color)
            OutlineColor = value
        End Set
    End Property

    Public Property IsHighlighted As Boolean Implements IHighlightable.IsHighlighted
        Get
            Return _outlineColor <> Color.Empty
        End Get
        Set(value As Boolean)
            OutlineColor = If(value, MDTGoView.DEFAULT_DRAG_HIGHLIGHT_COLOR, Color.Empty)
        End Set
    End Property

    Public Overrides Sub Paint(g As Graphics, view As GoView)
        Dim iconBnds As RectangleF = If(Icon Is Nothing, Bounds, Icon.Bounds)
        If _backColor <> Color.Empty Then
            Using br As New SolidBrush(_backColor)
                g.FillRectangle(br, iconBnds)
            End Using
        End If

        MyBase.Paint(g, view)

        If _outlineColor <> Color.Empty Then
            Using pn As New Pen(_outlineColor, 3) With {.DashStyle = _outlineDashStyle}
                g.DrawRectangle(pn, iconBnds.X - 2, iconBnds.Y - 2, iconBnds.Width + 4, iconBnds.Height + 4)
            End Using
        End If

        ' The error image is drawn first, so the result indicators painted afterwards sit on top.
        Dim origin As PointF = iconBnds.Location
        If HasVisibleErrorIndicator Then
            g.DrawImage(ErrorLog.IconImage(16, 16), origin.X, origin.Y)
        End If
        Dim iconLoc As New Point(CInt(origin.X), CInt(origin.Y))
        For Each indctr As DiagramIndicator In _dgIndicators
            indctr.Paint(g, iconLoc)
        Next
    End Sub

#End Region

#Region "Errors and Indicators"

    Public Property ErrorLog As Log

    ''' <summary>
    ''' Only warnings or more serious entries show the error image. A missing or empty log shows
    ''' none.
    ''' </summary>
    Public ReadOnly Property HasVisibleErrorIndicator As Boolean
        Get
            If ErrorLog Is Nothing OrElse ErrorLog.IsEmpty Then Return False
            Return ErrorLog.MostSeriousEntryCategory >= LogCategories.Warning
        End Get
    End Property

    ''' <summary>
    ''' True within the 16 by 16 area at the icon's top-left corner, where Paint draws the error
    ''' image.
    ''' </summary>
    Default Public ReadOnly Property IsOnErrorIcon(dgPt As PointF) As Boolean
        Get
            If Icon Is Nothing Then Return False
            Dim myLoc As PointF = Icon.Position
            Dim dx As Single = dgPt.X - myLoc.X
            Dim dy As Single = dgPt.Y - myLoc.Y
            Return dx >= 0 AndAlso dy >= 0 AndAlso dx < 16 AndAlso dy < 16
        End Get
    End Property

    Public ReadOnly Property IsOnResultIndicator(dgPt As PointF) As Boolean
        Get
            Return FindResultIndicator(New Point(CInt(dgPt.X), CInt(dgPt.Y))) IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property DiagramIndicators As IReadOnlyList(Of DiagramIndicator)
        Get
            Return _dgIndicators
        End Get
    End Property

    ''' <summary>
    ''' The base adds the to-do indicator when the entity's notes hold to-do items; overrides add
    ''' the indicators of their results after calling it.
    ''' </summary>
    Public Overridable Sub CreateResultIndicators(forSol As SiteUpgradeConfiguration)
        Dim ent As IEntity = GetEntity()
        If ent Is Nothing Then Return
        Dim tasks As Log = ent.CheckNotesForToDos(, True)
        If tasks IsNot Nothing AndAlso Not tasks.IsEmpty Then
            _taskIndicator = New TasksIndicator(tasks, ComputeNextIndicatorLocation())
            AddIndicator(_taskIndicator)
        End If
    End Sub

    Protected Sub AddIndicator(indicator As DiagramIndicator)
        _dgIndicators.Add(indicator)
        InvalidateViews()
    End Sub

    Protected Sub RemoveIndicator(indicator As DiagramIndicator)
        _dgIndicators.Remove(indicator)
        InvalidateViews()
    End Sub

    ''' <summary>
    ''' The point is in document coordinates; it is made relative to the icon to match the
    ''' indicator locations.
    ''' </summary>
    Protected Function FindResultIndicator(onPt As Point) As DiagramIndicator
        If Icon Is Nothing Then Return Nothing
        Dim myLoc As PointF = Icon.Position
        Dim checkPt As New Point(CInt(onPt.X - myLoc.X), CInt(onPt.Y - myLoc.Y))
        For Each indctr As DiagramIndicator In _dgIndicators
            If indctr.ContainsPoint(checkPt) Then Return indctr
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Indicators stack down a column from the icon's top-right, then start a second column at
    ''' the top-left: with the 40-wide icon, the first sits at (28, 0), the next two below it,
    ''' the fourth at (0, 16), below the error image, and the fifth below that.
    ''' </summary>
    Protected Function ComputeNextIndicatorLocation() As Point
        Dim width As Single = If(Icon Is Nothing, ICON_SIZE.Width, Icon.Width)
        If _dgIndicators.Count = 0 Then
            Return New Point(CInt(width) - DEF_INDICATOR_SIDE, 0)
        ElseIf _dgIndicators.Count = 3 Then
            Return New Point(0, 16)
        Else
            Dim lastIndic As DiagramIndicator = _dgIndicators(_dgIndicators.Count - 1)
            Return New Point(lastIndic.Location.X, lastIndic.Location.Y + lastIndic.Size.Height)
        End If
    End Function

    ''' <summary>
    ''' Removes the to-do indicator when the notes hold no to-do items, and updates it in place
    ''' when it already exists.
    ''' </summary>
    Protected Sub EntityChangedNotes(ent As IEntity)
        If ent Is Nothing Then Return
        Dim tasks As Log = ent.CheckNotesForToDos(, True)
        If tasks Is Nothing OrElse tasks.IsEmpty Then
            If _taskIndicator IsNot Nothing Then RemoveIndicator(_taskIndicator)
            _taskIndicator = Nothing
        ElseIf _taskIndicator Is Nothing Then
            _taskIndicator = New TasksIndicator(tasks, ComputeNextIndicatorLocation())
            AddIndicator(_taskIndicator)
        Else
            _taskIndicator.Tasks = tasks
            InvalidateViews()
        End If
    End Sub

#End Region

#Region "Tooltips"

    ''' <summary>
    ''' An indicator under the point supplies the tooltip; otherwise the entity is described.
    ''' </summary>
    Public Overridable Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                               Optional unitSys As Common.Units.Managed.System = Nothing,
                                               Optional inHtml As Boolean = True) As String
        Dim defText As String = GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(defText) Then Return defText
        Return DescribeEntity(GetEntity(), realSite, inHtml)
    End Function

    ''' <summary>
    ''' The tooltip of the indicator under the point, or an empty string when the point is on
    ''' none; the node-specific texts are built when this is empty.
    ''' </summary>
    Protected Overridable Function GetDefaultTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing,
                                                         Optional unitSys As Common.Units.Managed.System = Nothing,
                                                         Optional inHtml As Boolean = True) As String
        Dim indctr As DiagramIndicator = FindResultIndicator(New Point(CInt(dgPt.X), CInt(dgPt.Y)))
        Return If(indctr Is Nothing, String.Empty, indctr.GetTooltipText(realSite, unitSys, inHtml))
    End Function

    ''' <summary>
    ''' The indicator's tooltip when the point is on one; otherwise the entity's type and name,
    ''' the specification it uses in the realization (or its specifications), its complex option
    ''' and its notes.
    ''' </summary>
    Protected Function ExtractTooltipText(Of EntT As IEntity)(ent As EntT, dgPt As PointF,
                                                                Optional realSite As SiteRealization = Nothing,
                                                                Optional unitSys As Common.Units.Managed.System = Nothing,
                                                                Optional inHtml As Boolean = True) As String
        Dim defText As String = GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(defText) Then Return defText
        Return DescribeEntity(ent, realSite, inHtml)
    End Function

    ''' <summary>
    ''' As <see cref="ExtractTooltipText"/>, with the voltage added when the power flow is
    ''' computed: the entity's own voltage, or else that of the specification it uses.
    ''' </summary>
    Protected Function ExtractVoltageSpecifiedTooltipText(Of EntT As IEntity, SpecT As Specification)(
                            ent As EntT, dgPt As PointF,
                            Optional realSite As SiteRealization = Nothing,
                            Optional unitSys As Common.Units.Managed.System = Nothing,
                            Optional inHtml As Boolean = True) As String
        Return ExtractVoltageSpecifiedTooltipText(Of EntT)(ent, dgPt, realSite, unitSys, inHtml)
    End Function

    Protected Function ExtractVoltageSpecifiedTooltipText(Of EntT As IEntity)(
                            ent As EntT, dgPt As PointF,
                            Optional realSite As SiteRealization = Nothing,
                            Optional unitSys As Common.Units.Managed.System = Nothing,
                            Optional inHtml As Boolean = True) As String
        Dim defText As String = GetDefaultTooltipText(dgPt, realSite, unitSys, inHtml)
        If Not String.IsNullOrEmpty(defText) Then Return defText
        Dim txt As String = DescribeEntity(ent, realSite, inHtml)
        Dim vNode As IVoltageNode = If(TryCast(ent, IVoltageNode), TryCast(GetSpecification(), IVoltageNode))
        If vNode IsNot Nothing AndAlso Driver.INSTANCE.PRMSettings.WillComputePowerflow Then
            txt &= Common.Util.UtilFuncs.HTML.Newline(inHtml) & Common.Util.UtilFuncs.HTML.Tab(inHtml) &
                   Common.Util.UtilFuncs.HTML.Bold("Voltage: ", inHtml) & MDT.UtilFuncs.VoltageString(vNode.Voltage)
        End If
        Return txt
    End Function

    Private Function DescribeEntity(ent As IEntity, realSite As SiteRealization, inHtml As Boolean) As String
        If ent Is Nothing Then Return String.Empty
        Dim nl As String = Common.Util.UtilFuncs.HTML.Newline(inHtml)
        Dim tab As String = Common.Util.UtilFuncs.HTML.Tab(inHtml)
        Dim txt As String = Common.Util.UtilFuncs.HTML.Bold(Common.Util.UtilFuncs.FirstCharUpper(ent.GetTypeAndIDString()), inHtml)

        Dim spcd As ISpecifiedBase = TryCast(ent, ISpecifiedBase)
        If spcd IsNot Nothing Then
            Dim spec As Specification = GetSpecification()
            If spec IsNot Nothing Then
                txt &= nl & tab & Common.Util.UtilFuncs.HTML.Bold("Specification: ", inHtml) & spec.StringID
            Else
                Dim specNames As New System.Collections.Generic.List(Of String)
                For Each s As Specification In spcd.AllSpecifications
                    If s IsNot Nothing AndAlso Not s.IsNull Then specNames.Add(s.StringID)
                Next
                If specNames.Count > 0 Then
                    txt &= nl & tab & Common.Util.UtilFuncs.HTML.Bold("Specifications: ", inHtml) & String.Join(", ", specNames)
                End If
            End If
        End If

        Dim co As IComplexOption = EntityComplexOption
        If co IsNot Nothing Then txt &= nl & "*Part of " & Common.Util.UtilFuncs.EachWordUpper(co.GetTypeAndIDString())
        If Not String.IsNullOrEmpty(ent.Notes) Then txt &= nl & ent.Notes
        Return txt
    End Function

#End Region

#Region "Ports"

    ''' <summary>
    ''' No port is put over the whole icon while Initialize runs; the eight edge ports are added
    ''' afterwards through AddAllPorts.
    ''' </summary>
    Protected Overrides Function CreatePort() As GoPort
        If Initializing Then Return Nothing
        Return New MDTGoNodePort(IsReadOnly)
    End Function

    Public ReadOnly Property GetPort(id As Integer) As MDTGoNodePort
        Get
            For Each p As IGoPort In Ports
                If p.UserFlags = id Then Return TryCast(p, MDTGoNodePort)
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>The port across the icon from the given one: 0 and 4, 2 and 6, and so on.</summary>
    Public Shared Function OppositePort(portId As Integer) As Integer
        Return (portId + PORT_COUNT \ 2) Mod PORT_COUNT
    End Function

    Public Function AddPort(id As Integer, iconOffset As SizeF, linkSpot As Integer) As GoPort
        Dim port As GoPort = CreatePort()
        If port IsNot Nothing Then
            Dim nodePort As MDTGoNodePort = TryCast(port, MDTGoNodePort)
            If nodePort IsNot Nothing Then nodePort.AddObserver(Me)
            port.UserFlags = id
            Dim pl As PointF = Icon.Position
            port.Center = New PointF(pl.X + iconOffset.Width, pl.Y + iconOffset.Height)
            port.FromSpot = linkSpot
            port.ToSpot = linkSpot
            Add(port)
        End If
        Return port
    End Function

    Protected Overridable Sub AddAllPorts()
        Dim w As Single = Icon.Width
        Dim h As Single = Icon.Height
        AddPort(0, New SizeF(w / 2, 0), GoObject.MiddleTop)
        AddPort(1, New SizeF(w, 0), GoObject.TopRight)
        AddPort(2, New SizeF(w, h / 2), GoObject.MiddleRight)
        AddPort(3, New SizeF(w, h), GoObject.BottomRight)
        AddPort(4, New SizeF(w / 2, h), GoObject.MiddleBottom)
        AddPort(5, New SizeF(0, h), GoObject.BottomLeft)
        AddPort(6, New SizeF(0, h / 2), GoObject.MiddleLeft)
        AddPort(7, New SizeF(0, 0), GoObject.TopLeft)
    End Sub

#End Region

#Region "Location"

    ''' <summary>
    ''' Writes the node's location back to the entity after the user moved it. A new undo pack is
    ''' made only when the caller passes none.
    ''' </summary>
    Public Overridable Sub OnMoveComplete(Optional undos As IUndoPack = Nothing)
        Dim loc As ILocated = TryCast(GetEntity(), ILocated)
        If loc Is Nothing OrElse loc.Location = Location Then Return
        If undos Is Nothing Then
            undos = New UndoPack("Move " & Common.Entities.UtilFuncs.GetTypeAndIDString(GetEntity()) & " on the diagram from """ &
                                 loc.Location.ToString() & """ to """ & Location.ToString() & """.")
        End If
        loc.Location(undos) = Location
    End Sub

    ''' <summary>Writes the node's location back to the entity, as after a layout.</summary>
    Public Sub RefreshEntityLocation(Optional undos As IUndoPack = Nothing)
        OnMoveComplete(undos)
    End Sub

    Private ReadOnly Property IHasLocation_Location As PointF Implements IHasLocation.Location
        Get
            Return Location
        End Get
    End Property

#End Region

#Region "Editing"

    ''' <summary>
    ''' The left mouse button was double-clicked: the entity's editor is shown as a dialog.
    ''' A read-only node still reports the click as handled.
    ''' </summary>
    Public Overrides Function OnDoubleClick(evt As GoInputEventArgs, view As GoView) As Boolean
        If IsReadOnly Then
            If MMEditFailed.WillShow Then MMEditFailed.Show(MDT.UtilFuncs.MakeErrorLog(ReadOnlyString))
            Return True
        End If
        Dim subformUtils As SubformUtilities = UtilFuncs.GetParentSubformUtilites(view)
        Using editForm As Form = GetEditor(subformUtils)
            If editForm Is Nothing Then Return False
            editForm.StartPosition = FormStartPosition.CenterParent
            editForm.ShowDialog()
        End Using
        Return True
    End Function

    Protected ReadOnly Property ReadOnlyString As String
        Get
            Dim ent As IEntity = GetEntity()
            If ent Is Nothing Then Return "The selected node is read only."
            Return "The node for " & ent.GetTypeAndIDString() & " is read only."
        End Get
    End Property

#End Region

#Region "Disposal"

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Detaches the node from its entity; overrides clear their own WithEvents fields after
    ''' calling it.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If disposing AndAlso _entity IsNot Nothing Then
            RemoveHandler _entity.PropertyChanged, AddressOf entity_PropertyChanged
        End If
    End Sub

#End Region

End Class
