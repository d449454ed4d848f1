' Shows a NodeGroup entity on a GoDiagram view as a group made of a rounded rectangle plus a
' label, and keeps the two sides in step. Entity change events reach the WithEvents handlers at
' the end of the class, which update the rectangle's colors, location, size and the label. User
' edits flow back the other way: label edits go through OnObservedChanged, and finished moves or
' resizes go through OnMoveComplete and OnResizeComplete into the entity's Bounds, optionally
' inside an undo pack. A Ctrl+Alt resize can also scale the selected objects inside the box. That
' path runs PrepareForScaleSizing first, then ExecuteResizeScaling on each DoResize step, then
' OnResizeComplete, which commits the change and clears the scaling state. Handle resizing waits
' for Application.Idle through the NeedsHandleResize flag, and Dispose detaches that handler.
Imports Common
Imports Common.Collections.UtilFuncs
Imports Common.Databinding
Imports Common.Entities
Imports Common.Identified
Imports Common.Util
Imports Common.Util.UtilFuncs
Imports Common.Undoing
Imports Common.Events
Imports Northwoods.Go

Public Class MDTGoGroupBox : Inherits GoGroup : Implements IHighlightable, IHasEntity, IHasLocation, IDisposable

    Public Event EntityPropertyChanged(sender As MDTGoGroupBox, args As System.ComponentModel.PropertyChangedEventArgs)
    Public Event DoubleClicked(sender As MDTGoGroupBox, args As MouseEventArgs)
    ''' <summary>
    ''' Shared template only; each instance clones it into _pen so per-box dash style changes don't
    ''' alter other boxes.
    ''' </summary>
    Private Shared ReadOnly DEFAULT_PEN As New Pen(Brushes.Black, 3)
    ''' <summary>
    ''' Filled once by the shared constructor and drawn in Paint as a marker on site-level groups.
    ''' </summary>
    Private Shared ReadOnly MULTI_DOC_IMG As Bitmap = Nothing


    ''' <summary>
    ''' Screen-pixel size of resize handles; ResetHandleSizes divides it by the view's scale.
    ''' </summary>
    Public Shared ReadOnly RESIZE_HANDLE_SIZE As New Size(6, 6)


    ''' <summary>
    ''' Redraws the resource image into a 16x16 bitmap once, so Paint can draw it at that size
    ''' without scaling it again.
    ''' </summary>
    Shared Sub New()

        MULTI_DOC_IMG = New Bitmap(16, 16)

        Using canvas As Graphics = Graphics.FromImage(MULTI_DOC_IMG)
            canvas.DrawImage(My.Resources.MultiDiagram, 0, 0, 16, 16)
        End Using
    End Sub
    ''' <summary>
    ''' The rectangle and label take their initial geometry, colors, text and font from the entity.
    ''' When readOnly is True, both the group and the rectangle are locked against moving, resizing
    ''' and reshaping, and the label cannot be edited.
    ''' </summary>
    Public Sub New(forGp As NodeGroup, onView As MDTGoView, [readOnly] As Boolean)
        MyBase.New()

        Me.myGP = forGp
        Me.MDTView = onView

        Dim rect As New GoRoundedRectangle
        With rect
            .Selectable = False
            .Pen = _pen
            .Visible = True
            .Resizable = Not [readOnly]
            .Reshapable = Not [readOnly]
            .ResizesRealtime = False
            .Location = myGP.Location
            .Size = myGP.Size
            .BrushStyle = CType(6, GoBrushStyle)
            .BrushForeColor = myGP.Color
            .BrushMidColor = myGP.Color
        End With
        _rect = rect

        ' Setup the graph objects.
        Me.Add(_rect)

        ' The label is observed by the group, so in-place text edits reach OnObservedChanged and
        ' are written back to the entity.
        Me.Label = New GoText() With {.Selectable = False, .Text = Me.myGP.StringID, .Editable = Not [readOnly], .Font = Me.myGP.TextFont}
        Me.Label.AddObserver(Me)
        ' Placed before being added, using the entity's alignment and the rectangle's size.
        RepositionLabel()
        Me.Add(Me.Label)

        Me.Movable = Not [readOnly]
        Me.Resizable = Not [readOnly]
        Me.Reshapable = Not [readOnly]
        Me.ResizesRealtime = False

        Me._IsReadOnly = [readOnly]
        Me.Selectable = True

        ' Shared static event; Dispose must remove this handler.
        AddHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub
    ''' <summary>
    ''' WithEvents binds the myGP_* handlers below, so every entity change is pushed into the
    ''' graphics.
    ''' </summary>
    Private WithEvents myGP As NodeGroup
    Private ReadOnly _rect As GoRoundedRectangle
    ''' <summary>
    ''' Clone so that OutlineDashStyle, which mutates this pen in place, affects only this box.
    ''' </summary>
    Private _pen As Pen = CType(DEFAULT_PEN.Clone(), Pen)
    ''' <summary>
    ''' Color.Empty doubles as "not highlighted"; see IsHighlighted.
    ''' </summary>
    Private _highlightColor As Color = Color.Empty
    Public Property Label As GoText
    Public Property MDTView As MDTGoView
    ''' <summary>
    ''' Read-only auto property, set once in the constructor through its backing field.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly As Boolean
    ''' <summary>
    ''' Scaling state written by PrepareForScaleSizing and FindOppositeHandle, and read by
    ''' ExecuteResizeScaling. OnResizeComplete clears DragScaleObjects and both points, but not the
    ''' lock, direction or MinSize values; PrepareForScaleSizing overwrites those on the next
    ''' resize.
    ''' </summary>
    Private Property DragScaleObjects As IEnumerable(Of GoObject)
    Private Property InitialScalePoint As PointF
    Private Property FixedScalePoint As PointF
    Private Property XLocked As Boolean
    Private Property YLocked As Boolean
    Private Property MinSize As SizeF
    Private Property FixedIsHigherX As Boolean
    Private Property FixedIsHigherY As Boolean
    ''' <summary>
    ''' Set by the location and size handlers and cleared by application_Idle after the handles are
    ''' resized.
    ''' </summary>
    Public Property NeedsHandleResize As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True) ' Dispose of this object only
        GC.SuppressFinalize(Me) ' This object no longer requires the system to call it's finalizer
    End Sub
    ''' <summary>
    ''' Builds a property tree grouped by category names for a property display. Notes appear only
    ''' when non-empty, and a Site row is added only when the owner is not the group's own site, for
    ''' example when a microgrid owns the group. Color is passed as a style on an empty-valued entry
    ''' rather than as text.
    ''' </summary>
    Public Function GetDisplayProperties(Optional sr As SiteRealization = Nothing) As PropertyEntry
        Dim gp As NodeGroup = Me.myGP

        Dim rslt As New PropertyEntry("", Nothing)
        rslt.AddSubProperty("Name", gp.StringID, "Basic Properties")

        If Not String.IsNullOrEmpty(gp.Notes) Then
            rslt.AddSubProperty("Notes", gp.Notes, "Basic Properties")
        End If

        Dim owner As IEntity = gp.Owner
        rslt.AddSubProperty(owner.TypeName.FirstCharUpper(), CType(gp.Owner, IStringIdentified).StringID, "Location")
        If owner IsNot CType(gp, SiteEntity).Site Then
            rslt.AddSubProperty("Site", CType(gp, SiteEntity).Site.StringID, "Location")
        End If
        rslt.AddSubProperty("X", gp.Location.X, "Diagram Position")
        rslt.AddSubProperty("Y", gp.Location.Y, "Diagram Position")
        rslt.AddSubProperty("Width", gp.Size.Width, "Size")
        rslt.AddSubProperty("Height", gp.Size.Height, "Size")

        rslt.AddSubProperty("Color", "", "Appearance", "", New PropertyStyle("", "", gp.Color, ""))
        rslt.AddSubProperty("Font", gp.TextFont.ToString(), "Appearance")
        rslt.AddSubProperty("Text Location", GetEnumDisplayValue(Of NodeGroup.TextAlignEnum)(gp.TextAlignment), "Appearance")

        Return rslt
    End Function
    Public Property TextAlign As NodeGroup.TextAlignEnum
        Get
            Return myGP.TextAlignment
        End Get
        Set(value As NodeGroup.TextAlignEnum)
            ' InvalidateViews is still needed for repaint, since the label move alone is done by
            ' the handler.
            myGP.TextAlignment = value ' Note that this will fire an event handler that will ultimately call RepositionLabel()
            InvalidateViews()
        End Set
    End Property
    Public Property Font As Font
        Get
            Return myGP.TextFont
        End Get
        Set(value As Font)
            myGP.TextFont = value ' Note that this will fire an event handler that will ultimately call RepositionLabel()
            InvalidateViews()
        End Set
    End Property
    ''' <summary>
    ''' True exactly when the highlight color is non-empty, so setting HighlightColor to any real
    ''' color also turns highlighting on.
    ''' </summary>
    Public Overloads Property IsHighlighted As Boolean Implements IHighlightable.IsHighlighted
        Get
            Return Me._highlightColor <> Color.Empty
        End Get
        Set(value As Boolean)
            ' Turning the highlight on always resets the color to the view's default drag color,
            ' replacing any custom HighlightColor.
            Me._highlightColor = If(value, MDTGoView.DEFAULT_DRAG_HIGHLIGHT_COLOR, Color.Empty)

            Me.InvalidateViews()
        End Set
    End Property
    Public Property HighlightColor As Color Implements IHighlightable.HighlightColor
        Get
            Return Me._highlightColor
        End Get
        Set(value As Color)
            Me._highlightColor = value

            Me.InvalidateViews()
        End Set
    End Property
    ''' <summary>
    ''' Changes the shared _pen in place; Paint also copies this dash style onto the highlight pen.
    ''' </summary>
    Public Property OutlineDashStyle As Drawing2D.DashStyle
        Get
            Return _pen.DashStyle
        End Get
        Set(value As Drawing2D.DashStyle)
            _pen.DashStyle = value

            Me.InvalidateViews()
        End Set
    End Property
    ''' <summary>
    ''' Copies the box's current bounds into the entity. The entity's change events then come back
    ''' to myGP_ChangedLocation and myGP_ChangedSize, which skip reassigning values that already
    ''' match.
    ''' </summary>
    Public Overridable Sub OnMoveComplete(Optional undos As IUndoPack = Nothing)
        If undos Is Nothing Then
            myGP.Bounds = Me.Bounds
        Else
            myGP.Bounds(undos) = Me.Bounds
        End If
    End Sub

    ''' <summary>
    ''' When contents were scaled and no pack was supplied, one undo pack is created here so that
    ''' the box resize and every scaled object undo as a single step.
    ''' </summary>
    Public Overridable Sub OnResizeComplete(Optional undos As IUndoPack = Nothing)
        If (undos Is Nothing) AndAlso Not IsNullOrEmpty(DragScaleObjects) Then
            undos = New UndoPack($"Resized {myGP.GetTypeAndIDString()} and scaled all selected objects within it.")
        End If

        ' The label is repositioned from the rectangle's new size before the bounds are committed.
        RepositionLabel()

        If undos Is Nothing Then
            myGP.Bounds = Me.Bounds
        Else
            myGP.Bounds(undos) = Me.Bounds
            ' Only reached with a pack, which is always the case when DragScaleObjects is
            ' non-empty.
            DoResizeCompleteOnDragScaleObjects(undos)
        End If

        ' Clears the per-drag state so a later plain resize does not scale stale objects.
        DragScaleObjects = Nothing
        InitialScalePoint = Nothing
        FixedScalePoint = Nothing
    End Sub
    ''' <summary>
    ''' The base handler runs first and its result is returned unchanged; the DoubleClicked event is
    ''' raised regardless of that result.
    ''' </summary>
    Public Overrides Function OnDoubleClick(evt As GoInputEventArgs, view As GoView) As Boolean
        Dim rv As Boolean = MyBase.OnDoubleClick(evt, view)
        RaiseEvent DoubleClicked(Me, evt.MouseEventArgs)
        Return rv
    End Function

    Public ReadOnly Property NodeGroup As NodeGroup
        Get
            Return myGP
        End Get
    End Property
    Public Function GetEntity() As IEntity Implements IHasEntity.GetEntity

        Return myGP
    End Function
    ''' <summary>
    ''' Delete appears only when not read-only. Conversion items appear only when the owner is a
    ''' Microgrid or a Site; any other owner gets neither.
    ''' </summary>
    Public Overrides Function GetContextMenu(view As GoView) As GoContextMenu

        Dim contextMenu As New GoContextMenu(view)

        Dim ent As IEntity = GetEntity()

        If Not Me.IsReadOnly Then
            contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem($"Delete {EachWordUpper(ent.TypeName)}", AddressOf DeleteEntity))
            contextMenu.MenuItems.Add("-")
        End If

        contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Scroll Into View", AddressOf ScrollSelectionIntoView))
        contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Select All Items in Group", AddressOf SelectGroupAndAll))
        contextMenu.MenuItems.Add("-")

        If TypeOf myGP.Owner Is Microgrid Then ' If this is a Microgrid group
            contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Convert to Site Level Group", AddressOf ConvertToSiteGroup))
            contextMenu.MenuItems.Add("-")
        ElseIf TypeOf myGP.Owner Is Site Then ' If this is a Site group
            contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Convert to Microgrid Level Group", AddressOf ConvertToMicrogridGroup))
            contextMenu.MenuItems.Add("-")
        End If
        contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Send to Back", AddressOf SendToBack))
        contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Bring to Front", AddressOf BringToFront))

        contextMenu.MenuItems.Add("-")
        contextMenu.MenuItems.Add(New System.Windows.Forms.MenuItem("Properties", AddressOf DisplayProperties))

        Return contextMenu
    End Function
    Public Property Pen As Pen
        Get
            Return _pen
        End Get
        Set(value As Pen)
            _pen = value
            Me.InvalidateViews()
        End Set
    End Property
    Public Property BrushStyle As GoBrushStyle
        Get
            Return _rect.BrushStyle
        End Get
        Set(value As GoBrushStyle)
            _rect.BrushStyle = value
        End Set
    End Property
    Public Property BrushForeColor As Color
        Get
            Return _rect.BrushForeColor
        End Get
        Set(value As Color)
            _rect.BrushForeColor = value
        End Set
    End Property
    Public Property BrushMidColor As Color
        Get
            Return _rect.BrushMidColor
        End Get
        Set(value As Color)
            _rect.BrushMidColor = value
        End Set
    End Property
    ''' <summary>
    ''' The observer is detached around the assignment so setting the label text does not fire
    ''' OnObservedChanged and write the same text back to the entity. Finally restores it even if
    ''' the assignment throws.
    ''' </summary>
    Public Overridable Sub ResetText()
        Label.RemoveObserver(Me)
        Try
            Label.Text = myGP.StringID

        Finally
            Label.AddObserver(Me)
        End Try
    End Sub

    ''' <summary>
    ''' Microgrid groups are removed from their microgrid's collection by instance; any other group
    ''' is treated as a site entity and removed from its site's collection by GUID. A null undos is
    ''' passed on as is.
    ''' </summary>
    Public Sub DeleteEntity(undos As IUndoPack)
        If myGP IsNot Nothing Then
            Dim myGpAsMG As MicrogridNodeGroup = TryCast(myGP, MicrogridNodeGroup)
            If myGpAsMG IsNot Nothing Then
                myGpAsMG.Microgrid.NodeGroups.Remove(myGpAsMG, undos)
            Else
                CType(Me.myGP, SiteEntity).Site.NodeGroups.Remove(CType(myGP, BasicStringAndUniquelyIdentified).GUID, undos)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns an empty string, bolded when inHtml, if there is no entity.
    ''' </summary>
    Public Function GetTooltipText(dgPt As PointF, Optional realSite As SiteRealization = Nothing, Optional inHtml As Boolean = True) As String

        Dim rv As String = If(myGP Is Nothing, String.Empty, myGP.StringID)

        If inHtml Then rv = "<b>" & rv & "</b>"
        Return rv
    End Function
    ''' <summary>
    ''' Nothing is painted for a zero-width or zero-height rectangle.
    ''' </summary>
    Public Overrides Sub Paint(g As Graphics, view As GoView)
        If _rect.Width = 0 OrElse _rect.Height = 0 Then Return

        ' A new 6-wide pen in the box's dash style is built on every highlighted paint. Otherwise
        ' the box's own pen is used.
        _rect.Pen = If(IsHighlighted, New Pen(HighlightColor, 6) With {.DashStyle = _pen.DashStyle}, _pen)

        MyBase.Paint(g, view)

        ' Site-level groups get the marker image, drawn so it overlaps the top-right corner by 4
        ' units.
        If TypeOf Me.myGP Is SiteNodeGroup Then
            Dim paintLoc As New PointF(Right - MULTI_DOC_IMG.Width + 4, Top - 4)
            g.DrawImage(MULTI_DOC_IMG, paintLoc.X, paintLoc.Y)
        End If
    End Sub
    ''' <summary>
    ''' Re-evaluated on every mouse-over: while Shift is held the box is not selectable.
    ''' </summary>
    Public Overrides Function OnMouseOver(evt As GoInputEventArgs, view As GoView) As Boolean

        Me.Selectable = Not Control.ModifierKeys.HasFlag(Keys.Shift)

        Return MyBase.OnMouseOver(evt, view)
    End Function
    ''' <summary>
    ''' The base resize runs first, then contained objects are scaled toward the new handle point.
    ''' </summary>
    Public Overrides Sub DoResize(view As GoView, origRect As RectangleF, newPoint As PointF, whichHandle As Integer, evttype As GoInputState, min As SizeF, max As SizeF)
        MyBase.DoResize(view, origRect, newPoint, whichHandle, evttype, min, max)

        ExecuteResizeScaling(view, newPoint)
    End Sub
    ''' <summary>
    ''' Scaling applies only when Ctrl and Alt are held and Shift is not. Candidates are the other
    ''' selected objects, excluding links, whose Location lies inside the box. The list is stored
    ''' only when it holds more than one object, so a single contained object is never scaled. The
    ''' fixed and initial points are still recorded, but ExecuteResizeScaling returns early without
    ''' a list.
    ''' </summary>
    Public Sub PrepareForScaleSizing(gtr As GoToolResizing)
        If gtr Is Nothing Then Return

        Dim thisGroupBox As MDTGoGroupBox = TryCast(gtr.CurrentObject, MDTGoGroupBox)

        If thisGroupBox Is Nothing Then Return

        Dim ctrlDown As Boolean = Control.ModifierKeys.HasFlag(Keys.Control)
        Dim altDown As Boolean = Control.ModifierKeys.HasFlag(Keys.Alt)
        Dim shftDown As Boolean = Control.ModifierKeys.HasFlag(Keys.Shift)

        If Not ctrlDown Then Return
        If Not altDown OrElse shftDown Then Return

        Dim sel As GoSelection = gtr.Selection
        Dim grpBounds As RectangleF = thisGroupBox.Bounds

        Dim scaleObjects As New List(Of GoObject)(sel.Count) ' Trying to get the exact number, so there's no array resizing

        For Each obj As GoObject In sel
            If obj IsNot thisGroupBox AndAlso grpBounds.Contains(obj.Location) AndAlso Not TypeOf obj Is IGoLink Then
                scaleObjects.Add(obj)
            End If
        Next

        If scaleObjects.Count > 1 Then
            thisGroupBox.DragScaleObjects = scaleObjects
        End If

        ' Also sets XLocked and YLocked for the dragged handle.
        Dim fixedHandle As PointF = FindOppositeHandle(gtr)
        Dim handlePoint As PointF = gtr.ResizeHandle.GoObject.Location
        Me.InitialScalePoint = handlePoint

        Me.FixedScalePoint = fixedHandle

        ' Records which side of the fixed point the handle starts on, so ExecuteResizeScaling can
        ' measure distance in the right direction.
        Me.FixedIsHigherX = Me.FixedScalePoint.X > Me.InitialScalePoint.X
        Me.FixedIsHigherY = Me.FixedScalePoint.Y > Me.InitialScalePoint.Y
        Me.MinSize = gtr.MinimumSize
    End Sub
    ''' <summary>
    ''' Keeps handles the same on-screen size at any zoom. For example, a DocScale of 2 gives 3x3
    ''' document units, which render as 6x6 pixels.
    ''' </summary>
    Public Sub ResetHandleSizes()

        ResizeAllHandles(Me, MDTView, New SizeF(RESIZE_HANDLE_SIZE.Width / MDTView.DocScale, RESIZE_HANDLE_SIZE.Height / MDTView.DocScale))
    End Sub
    ''' <summary>
    ''' Only the Idle handler is released; without this the shared event keeps the instance
    ''' reachable.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean) ' Just here in case we ever derive from this class
        RemoveHandler System.Windows.Forms.Application.Idle, AddressOf application_Idle
    End Sub
    ''' <summary>
    ''' Scales contents step by step relative to the last handle position. With fixed (0,0), initial
    ''' (100,50) and a move to (150,50), scaleX = 150/100 = 1.5 and scaleY = 50/50 = 1.
    ''' InitialScalePoint then becomes (150,50), so a next move to (165,50) scales by 165/150 = 1.1.
    ''' An axis is not scaled when it is locked, when the fixed and initial coordinates are equal
    ''' (which also avoids dividing by zero), or when the new distance to the fixed point is at or
    ''' below the minimum size.
    ''' </summary>
    Protected Sub ExecuteResizeScaling(view As GoView, newMovePt As PointF)

        If DragScaleObjects Is Nothing Then Return

        Dim fixedX As Single = Me.FixedScalePoint.X
        Dim fixedY As Single = Me.FixedScalePoint.Y

        Dim initialX As Single = Me.InitialScalePoint.X
        Dim initialY As Single = Me.InitialScalePoint.Y

        Dim newX As Single = newMovePt.X
        Dim newY As Single = newMovePt.Y

        Dim newDX As Single = newX - fixedX
        Dim newDY As Single = newY - fixedY

        Dim yNotScaled As Boolean
        Dim xNotScaled As Boolean

        Dim scaleX As Double = 1
        Dim scaleY As Double = 1

        Dim toMoveX As Single
        Dim toMoveY As Single

        Dim newToFixedDistX As Single = If(FixedIsHigherX, fixedX - newX, newX - fixedX)
        Dim newToFixedDistY As Single = If(FixedIsHigherY, fixedY - newY, newY - fixedY)

        xNotScaled = XLocked OrElse (fixedX = initialX) OrElse (newToFixedDistX <= Me.MinSize.Width)
        yNotScaled = YLocked OrElse (fixedY = initialY) OrElse (newToFixedDistY <= Me.MinSize.Height)

        If Not xNotScaled Then
            scaleX = (newDX) / (initialX - fixedX)
        End If

        If Not yNotScaled Then
            scaleY = (newDY) / (initialY - fixedY)
        End If

        If Not xNotScaled OrElse Not yNotScaled Then
            ExecuteRectilinearScale(DragScaleObjects,
                                    view,
                                    Function(xDist As Double) xDist * scaleX, ' xScaleFunc
                                    Function(yDist As Double) yDist * scaleY, ' yScaleFunc
                                    Function() FixedScalePoint, ' fixedPointFunc
                                    Nothing,
                                    True)

            ' An unscaled axis keeps its old initial coordinate, so the next ratio on that axis is
            ' still measured from it.
            toMoveX = If(xNotScaled, initialX, newX)
            toMoveY = If(yNotScaled, initialY, newY)
            Me.InitialScalePoint = New PointF(toMoveX, toMoveY)
        End If
    End Sub

    ''' <summary>
    ''' Handles a label change reported with subhint 1501 while the group is in a document. The
    ''' entity's ChangedStringID handler and the label observer are both detached, so writing
    ''' StringID does not call ResetText or re-enter this method mid-update. ResetText then shows
    ''' whatever StringID the entity actually holds after the assignment. The finally block
    ''' reattaches both, even on failure.
    ''' </summary>
    Protected Overrides Sub OnObservedChanged(observed As GoObject, subhint As Integer, oldI As Integer, oldVal As Object, oldRect As RectangleF, newI As Integer, newVal As Object, newRect As RectangleF)
        If Object.ReferenceEquals(observed, Me.Label) AndAlso subhint = 1501 AndAlso IsInDocument Then
            RemoveHandler Me.myGP.ChangedStringID, AddressOf myGP_ChangedStringID
            Me.Label.RemoveObserver(Me)

            Try
                Me.OnLabelChanged(oldVal.ToString())
                Me.ResetText()

            Finally
                Me.Label.AddObserver(Me)
                AddHandler Me.myGP.ChangedStringID, AddressOf myGP_ChangedStringID
            End Try
        End If

        MyBase.OnObservedChanged(observed, subhint, oldI, oldVal, oldRect, newI, newVal, newRect)
    End Sub
    ''' <summary>
    ''' Writes the edited label text into the entity; oldLabel is available to overrides.
    ''' </summary>
    Protected Overridable Sub OnLabelChanged(oldLabel As String)
        Me.myGP.StringID = Me.Label.Text
    End Sub
    ''' <summary>
    ''' Index -1 is turned into the last index by ExecuteMove; SendToBack passes 0.
    ''' </summary>
    Protected Overridable Sub BringToFront(sender As Object, args As EventArgs)
        ExecuteMove(-1, New UndoPack($"Bring {myGP.GetTypeAndIDString()} to the front of the display."))
    End Sub
    Protected Overridable Sub SendToBack(sender As Object, args As EventArgs)
        ExecuteMove(0, New UndoPack($"Send {myGP.GetTypeAndIDString()} to the back of the display."))
    End Sub
    Protected Overridable Sub DisplayProperties(sender As Object, args As EventArgs)
        MDTView.DisplayProperties(Me)
    End Sub

    Protected Overridable Sub ScrollSelectionIntoView(sender As Object, args As EventArgs)
        MDTView.ScrollSelectionIntoView()
    End Sub

    ''' <summary>
    ''' Selects whatever the view finds within the box's current bounds.
    ''' </summary>
    Protected Overridable Sub SelectGroupAndAll(sender As Object, args As EventArgs)

        MDTView.SelectInRectangle(Me.Bounds)
    End Sub
    ''' <summary>
    ''' The new site group is added before the old one is removed, both in one undo pack, so a
    ''' single undo restores the original. Does nothing for a group that is not microgrid-level.
    ''' </summary>
    Protected Overridable Sub ConvertToSiteGroup(sender As Object, args As EventArgs)

        Dim myGpAsMG As MicrogridNodeGroup = TryCast(myGP, MicrogridNodeGroup)
        If myGpAsMG IsNot Nothing Then
            Dim undos As New UndoPack($"Convert {myGpAsMG.GetTypeAndIDString()} from a microgrid level group to a site level group.")
            myGpAsMG.Site.NodeGroups.Add(New SiteNodeGroup(myGpAsMG, False), undos)
            myGpAsMG.Microgrid.NodeGroups.Remove(myGpAsMG, undos)
        End If
    End Sub
    Protected Overridable Sub ConvertToMicrogridGroup(sender As Object, args As EventArgs)

        Dim myGpAsSite As SiteNodeGroup = TryCast(myGP, SiteNodeGroup)
        If myGpAsSite IsNot Nothing Then
            Dim undos As New UndoPack($"Convert {myGpAsSite.GetTypeAndIDString()} from a site level group to a microgrid level group.")
            ' The target microgrid comes from the view, not from the group.
            Dim useMicrogrid As Microgrid = MDTView.FindMicrogrid()
            useMicrogrid.NodeGroups.Add(New MicrogridNodeGroup(myGpAsSite, useMicrogrid, False), undos)
            myGpAsSite.Site.NodeGroups.Remove(myGpAsSite, undos)
        End If
    End Sub

    Protected Overridable Sub DeleteEntity(sender As Object, args As EventArgs)
        DeleteEntity(Nothing)
    End Sub

    ''' <summary>
    ''' Offsets are relative to the rectangle's top-left with a 5-unit margin. No alignment value
    ''' outside these nine cases moves the label.
    ''' </summary>
    Protected Overridable Sub RepositionLabel()

        Select Case Me.TextAlign

            Case NodeGroup.TextAlignEnum.TopLeft
                Me.Label.Location = Me._rect.Location + New SizeF(5, 5)

            Case NodeGroup.TextAlignEnum.TopCenter
                Me.Label.Location = Me._rect.Location + New SizeF(TextCenterLocation(), 5)

            Case NodeGroup.TextAlignEnum.TopRight
                Me.Label.Location = Me._rect.Location + New SizeF(TextRightLocation(), 5)

            Case NodeGroup.TextAlignEnum.MiddleLeft
                Me.Label.Location = Me._rect.Location + New SizeF(5, TextMiddleLocation())

            Case NodeGroup.TextAlignEnum.MiddleCenter
                Me.Label.Location = Me._rect.Location + New SizeF(TextCenterLocation(), TextMiddleLocation())

            Case NodeGroup.TextAlignEnum.MiddleRight
                Me.Label.Location = Me._rect.Location + New SizeF(TextRightLocation(), TextMiddleLocation())

            Case NodeGroup.TextAlignEnum.BottomLeft
                Me.Label.Location = Me._rect.Location + New SizeF(5, TextBottomLocation())

            Case NodeGroup.TextAlignEnum.BottomCenter
                Me.Label.Location = Me._rect.Location + New SizeF(TextCenterLocation(), TextBottomLocation())

            Case NodeGroup.TextAlignEnum.BottomRight
                Me.Label.Location = Me._rect.Location + New SizeF(TextRightLocation(), TextBottomLocation())
        End Select
    End Sub

    ''' <summary>
    ''' System.Windows.Forms.Application.Idle is a shared event, so it holds this instance until Dispose removes the
    ''' handler.
    ''' </summary>
    Private Sub application_Idle(sender As Object, args As EventArgs)
        ' The flag is cleared only after ResetHandleSizes returns.
        If NeedsHandleResize Then
            ResetHandleSizes()        ' MS recommends that you avoid doing these tasks when handling events
            NeedsHandleResize = False ' like Invalidate, Update, and Refresh. The problem is that the Paint and
        End If                        ' GotFocus events occur repeatedly and can cause a deadly embrace. Therefore
    End Sub                           ' we set a flag, redraw when the Idle event fires, and then reset the flag.
    ''' <summary>
    ''' Commits each scaled object with the same undo pack. Nodes commit as moves and nested group
    ''' boxes as resizes, which in turn commit their own scaled contents; other object types are
    ''' skipped.
    ''' </summary>
    Private Sub DoResizeCompleteOnDragScaleObjects(undos As IUndoPack)
        If Not IsNullOrEmpty(DragScaleObjects) Then
            For Each drg As GoObject In DragScaleObjects
                Dim asNode As MDTGoNode = TryCast(drg, MDTGoNode)
                If asNode IsNot Nothing Then
                    asNode.OnMoveComplete(undos)
                Else
                    Dim asGrp As MDTGoGroupBox = TryCast(drg, MDTGoGroupBox)
                    If asGrp IsNot Nothing Then
                        asGrp.OnResizeComplete(undos)
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the fixed point for the dragged handle and sets the axis locks. Handles 64 and 256
    ''' lock Y, so only width scales; 32 and 128 lock X, so only height scales. The other four IDs
    ''' return a box corner and lock neither axis. An unknown ID returns an empty point with both
    ''' locks cleared.
    ''' </summary>
    Private Function FindOppositeHandle(gtr As GoToolResizing) As PointF

        Dim myObj As MDTGoGroupBox = TryCast(gtr.CurrentObject, MDTGoGroupBox)
        If myObj Is Nothing Then Return Nothing

        Dim selHandle As Integer = gtr.ResizeHandle.HandleID
        Dim halfRight As Single = (myObj.Right - myObj.Left) / 2
        Dim halfBottom As Single = (myObj.Bottom - myObj.Top) / 2

        Me.YLocked = False
        Me.XLocked = False

        Select Case selHandle
            Case 4
                Return New PointF(myObj.Left, myObj.Bottom)

            Case 64
                Me.YLocked = True
                Return New PointF(myObj.Left, halfBottom)

            Case 8
                Return New PointF(myObj.Left, myObj.Top)

            Case 32
                Me.XLocked = True
                Return New PointF(halfRight, myObj.Bottom)

            Case 128
                Me.XLocked = True
                Return New PointF(halfRight, myObj.Top)

            Case 2
                Return New PointF(myObj.Right, myObj.Bottom)

            Case 256
                Me.YLocked = True
                Return New PointF(myObj.Right, halfBottom)

            Case 16
                Return New PointF(myObj.Right, myObj.Top)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' toIndex -1 becomes the last index, e.g. 3 for four groups; 0 is the first. A group that is
    ''' not microgrid-level is cast to SiteNodeGroup and moved within its site's collection.
    ''' </summary>
    Private Sub ExecuteMove(toIndex As Integer, undos As IUndoPack)

        Dim groupAsMG As MicrogridNodeGroup = TryCast(Me.myGP, MicrogridNodeGroup)
        If groupAsMG IsNot Nothing Then
            Dim parentGroups As IKeyedCollectionWithUndo(Of Guid, MicrogridNodeGroup) = groupAsMG.Microgrid.NodeGroups
            If toIndex = -1 Then
                toIndex = parentGroups.Count - 1
            End If

            parentGroups.Move(parentGroups.IndexOf(groupAsMG), toIndex, undos)

        Else

            Dim groupAsSite As SiteNodeGroup = TryCast(Me.myGP, SiteNodeGroup)
            Dim parentGroups As IKeyedCollectionWithUndo(Of Guid, SiteNodeGroup) = groupAsSite.Site.NodeGroups
            If toIndex = -1 Then
                toIndex = parentGroups.Count - 1
            End If

            parentGroups.Move(parentGroups.IndexOf(groupAsSite), toIndex, undos)

        End If

    End Sub
    ''' <summary>
    ''' Measured with GDI text rendering on every access; nothing is cached.
    ''' </summary>
    Private ReadOnly Property TextSize As Size
        Get
            Return TextRenderer.MeasureText(Me.Label.Text, Me.Label.Font)
        End Get
    End Property
    Private Function TextCenterLocation() As Single
        Dim fontSize As Size = Me.TextSize

        ' For example, width 200 and text 60 give 100 - 30 = 70. Text wider than the box is
        ' clamped to the 5-unit margin.
        Return Math.Max((_rect.Width / 2) - (fontSize.Width / 2), 5)        ' This centers it inside the "group square".
    End Function
    Private Function TextMiddleLocation() As Single
        Dim fontSize As Size = Me.TextSize

        Return Math.Max((_rect.Height / 2) - (fontSize.Height / 2), 5)
    End Function
    ''' <summary>
    ''' For example, width 200 and text 60 give 200 - 60 - 5 = 135, with a minimum of 5.
    ''' </summary>
    Private Function TextRightLocation() As Single
        Dim fontSize As Size = Me.TextSize

        Return Math.Max(_rect.Width - fontSize.Width - 5, 5)
    End Function
    Private Function TextBottomLocation() As Single
        Dim fontSize As Size = Me.TextSize

        Return Math.Max(_rect.Height - fontSize.Height - 5, 5)
    End Function

    Private ReadOnly Property IHasLocation_Location As PointF Implements IHasLocation.Location
        Get
            Return Me.Location
        End Get
    End Property
    ''' <summary>
    ''' Both rectangle colors are set to the entity's single color.
    ''' </summary>
    Private Sub myGP_ChangedColor(sender As NodeGroup, args As ModifiedValueWithUndoEventArgs(Of Color)) Handles myGP.ChangedColor
        Me.BrushForeColor = Me.myGP.Color
        Me.BrushMidColor = Me.myGP.Color
    End Sub


    ''' <summary>
    ''' The location is reassigned only when it differs, so the echo of OnMoveComplete does not move
    ''' the box again. Handle resizing is deferred to the next idle.
    ''' </summary>
    Private Sub myGP_ChangedLocation(sender As ILocated, args As ModifiedValueWithUndoEventArgs(Of PointF)) Handles myGP.ChangedLocation

        If args.NewValue <> Me.Location Then
            Me.Location = args.NewValue
        End If

        NeedsHandleResize = True
    End Sub
    ''' <summary>
    ''' Goes through MyBase.Size and only when it differs; handle resizing is likewise deferred to
    ''' idle.
    ''' </summary>
    Private Sub myGP_ChangedSize(sender As ISized, args As ModifiedValueWithUndoEventArgs(Of SizeF)) Handles myGP.ChangedSize

        If args.NewValue <> MyBase.Size Then
            MyBase.Size = args.NewValue
        End If

        NeedsHandleResize = True
    End Sub

    Private Sub myGP_ChangedStringID(sender As IStringIdentified, args As ModifiedValueWithUndoEventArgs(Of String)) Handles myGP.ChangedStringID

        ResetText()
    End Sub
    Private Sub myGP_ChangedTextAlignment(sender As NodeGroup, args As ModifiedValueWithUndoEventArgs(Of NodeGroup.TextAlignEnum)) Handles myGP.ChangedTextAlignment

        Me.RepositionLabel()
    End Sub
    ''' <summary>
    ''' The label font changes its measured size, so the label is repositioned after it.
    ''' </summary>
    Private Sub myGP_ChangedTextFont(sender As NodeGroup, args As ModifiedValueWithUndoEventArgs(Of Font)) Handles myGP.ChangedTextFont

        Me.Label.Font = args.NewValue
        Me.RepositionLabel()
    End Sub
    ''' <summary>
    ''' Relays every entity property change to this box's listeners, with the box as sender.
    ''' </summary>
    Private Sub myGP_PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles myGP.PropertyChanged
        RaiseEvent EntityPropertyChanged(Me, e)
    End Sub
End Class
