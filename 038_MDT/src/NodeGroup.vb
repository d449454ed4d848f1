' Defines an abstract site entity whose own state is a rectangle, a color, a text alignment and a
' font that govern how its name is drawn. Every public setter funnels into an overload taking an
' IUndoPack. That overload hands the old and new value, the four matching events and a shared
' PropertyInfo to UndoManager.ExecuteUndoablePropertyChange. Location and Size are views of the
' one rectangle field, so setting either builds a new rectangle and goes through Bounds. Private
' handlers then split each Bounds event into Location and Size events for only the parts that
' differ. Equality, serialization and the copy constructors all cover the same four fields on top
' of the base entity.
Imports MDT
Imports System.ComponentModel.DataAnnotations
Imports Common
Imports Common.Entities
Imports Common.Events
Imports Common.Identified
Imports Common.Logging
Imports Common.Serialization
Imports Common.Util
Imports Common.Undoing
Imports System.Drawing

Namespace Global.MDT
  ''' <summary>
  ''' Base for grouping items of a network site.
  ''' </summary>
  ''' <remarks>
  ''' <see cref="NodeGroup.Bounds"/>, <see cref="NodeGroup.Color"/>,
  ''' <see cref="NodeGroup.TextAlignment"/>, and <see cref="NodeGroup.TextFont"/>
  ''' only govern how the group's name or other such info is drawn, when it is drawn;
  ''' these have no connection to any member nodes or sites (none are changed when these are).
  ''' </remarks>
  <TypeName("node group")>
  Public MustInherit Class NodeGroup : Inherits SiteEntity : Implements ILocated, ISized

    ''' <summary>
    ''' Enumeration of text alignment options among a bounds representing a dimensional volume.
    ''' </summary>
    ''' <remarks>Meaning analogous to System.Windows.Forms.ContentAlignment.</remarks>
    Public Enum TextAlignEnum

      ''' <summary>
      ''' Declared without explicit values, so members number 0 to 8 in row-major order (TopLeft 0,
      ''' MiddleCenter 4, BottomRight 8). Serialize stores that number as an Int32, so reordering or
      ''' inserting members changes what saved files mean.
      ''' </summary>
      <Display(Name:="Top Left")> TopLeft
      <Display(Name:="Top Center")> TopCenter
      <Display(Name:="Top Right")> TopRight
      <Display(Name:="Middle Left")> MiddleLeft
      <Display(Name:="Middle Center")> MiddleCenter
      <Display(Name:="Middle Right")> MiddleRight
      <Display(Name:="Bottom Left")> BottomLeft
      <Display(Name:="Bottom Center")> BottomCenter
      <Display(Name:="Bottom Right")> BottomRight
    End Enum

    ' Do NOT change these, they are used in serialization code!
    Private Const BOUNDS_TAG As String = "Bounds"
    ''' <summary>
    ''' Each tag is the archive key for one field, and Bounds and Color also pass their tag to the
    ''' undo manager. The text-alignment setter passes the literal "TextAlignment" to the manager
    ''' instead of TXT_ALIGN_TAG.
    ''' </summary>
    Private Const COLOR_TAG As String = "Color"
    Private Const TXT_ALIGN_TAG As String = "TextAlign"
    Private Const TXT_FONT_TAG As String = "TextFont"

    ''' <summary>
    ''' Bounds, Color, TextAlignment and TextFont each also have an indexed write-only overload.
    ''' Passing Type.EmptyTypes selects the parameterless property; a lookup by name alone would
    ''' find two candidates and raise an ambiguity error when the type initializes.
    ''' </summary>
    Private Shared ReadOnly BOUNDS_PROP As System.Reflection.PropertyInfo = GetType(NodeGroup).GetProperty("Bounds", Type.EmptyTypes)
    Private Shared ReadOnly COLOR_PROP As System.Reflection.PropertyInfo = GetType(NodeGroup).GetProperty("Color", Type.EmptyTypes)
    Private Shared ReadOnly TXT_ALIGN_PROP As System.Reflection.PropertyInfo = GetType(NodeGroup).GetProperty("TextAlignment", Type.EmptyTypes)
    Private Shared ReadOnly TXT_FONT_PROP As System.Reflection.PropertyInfo = GetType(NodeGroup).GetProperty("TextFont", Type.EmptyTypes)

#Region "Attributes"

    ''' <summary>
    ''' The only storage for position and extent: Location and Size read from and write through this
    ''' rectangle, so they can never disagree with Bounds.
    ''' </summary>
    Private _rect As RectangleF
    Private _color As Drawing.Color ' native .Net color
    Private _txtAlign As TextAlignEnum ' hint for how best to display name
    Private _txtFont As Font ' default name display font
    ''' <summary>
    ''' Supplied by each concrete subclass; nothing in this class reads it.
    ''' </summary>
    Public MustOverride ReadOnly Property Owner As IEntity

#End Region

#Region "Affiliate Events"

    ''' <summary>
    ''' See <see cref="Location"/>
    ''' </summary>
    Public Event ChangingLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF)) Implements ILocated.ChangingLocation
    ''' <summary>
    ''' See <see cref="Location"/>
    ''' </summary>
    Public Event AfterChangingLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyingValueEventArgs(Of PointF)) Implements ILocated.AfterChangingLocation
    ''' <summary>
    ''' See <see cref="Location"/>
    ''' </summary>
    Public Event ChangedLocation As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifiedValueWithUndoEventArgs(Of PointF)) Implements ILocated.ChangedLocation
    ''' <summary>
    ''' See <see cref="Location"/>
    ''' </summary>
    Public Event ChangeLocationCanceled As Common.Events.UtilFuncs.EventHandler(Of ILocated, ModifyValueCanceledEventArgs(Of PointF)) Implements ILocated.ChangeLocationCanceled

    ''' <summary>
    ''' See <see cref="Size"/>
    ''' </summary>
    Public Event ChangingSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyingValueEventArgs(Of SizeF)) Implements ISized.ChangingSize
    ''' <summary>
    ''' See <see cref="Size"/>
    ''' </summary>
    Public Event AfterChangingSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyingValueEventArgs(Of SizeF)) Implements ISized.AfterChangingSize
    ''' <summary>
    ''' See <see cref="Size"/>
    ''' </summary>
    Public Event ChangedSize As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifiedValueWithUndoEventArgs(Of SizeF)) Implements ISized.ChangedSize
    ''' <summary>
    ''' See <see cref="Size"/>
    ''' </summary>
    Public Event ChangeSizeCanceled As Common.Events.UtilFuncs.EventHandler(Of ISized, ModifyValueCanceledEventArgs(Of SizeF)) Implements ISized.ChangeSizeCanceled

    ''' <summary>
    ''' See <see cref="Bounds"/>
    ''' </summary>
    Public Event ChangingBounds As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of RectangleF))
    ''' <summary>
    ''' See <see cref="Bounds"/>
    ''' </summary>
    Public Event AfterChangingBounds As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of RectangleF))
    ''' <summary>
    ''' See <see cref="Bounds"/>
    ''' </summary>
    Public Event ChangedBounds As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifiedValueWithUndoEventArgs(Of RectangleF))
    ''' <summary>
    ''' See <see cref="Bounds"/>
    ''' </summary>
    Public Event ChangeBoundsCanceled As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyValueCanceledEventArgs(Of RectangleF))

    ''' <summary>
    ''' See <see cref="TextAlignment"/>
    ''' </summary>
    Public Event ChangingTextAlignment As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of TextAlignEnum))
    ''' <summary>
    ''' See <see cref="TextAlignment"/>
    ''' </summary>
    Public Event AfterChangingTextAlignment As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of TextAlignEnum))
    ''' <summary>
    ''' See <see cref="TextAlignment"/>
    ''' </summary>
    Public Event ChangedTextAlignment As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifiedValueWithUndoEventArgs(Of TextAlignEnum))
    ''' <summary>
    ''' See <see cref="TextAlignment"/>
    ''' </summary>
    Public Event ChangeTextAlignmentCanceled As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyValueCanceledEventArgs(Of TextAlignEnum))

    ''' <summary>
    ''' See <see cref="TextFont"/>
    ''' </summary>
    Public Event ChangingTextFont As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of Font))
    ''' <summary>
    ''' See <see cref="TextFont"/>
    ''' </summary>
    Public Event AfterChangingTextFont As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of Font))
    ''' <summary>
    ''' See <see cref="TextFont"/>
    ''' </summary>
    Public Event ChangedTextFont As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifiedValueWithUndoEventArgs(Of Font))
    ''' <summary>
    ''' See <see cref="TextFont"/>
    ''' </summary>
    Public Event ChangeTextFontCanceled As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyValueCanceledEventArgs(Of Font))

    ''' <summary>
    ''' See <see cref="Color"/>
    ''' </summary>
    Public Event ChangingColor As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of Drawing.Color))
    ''' <summary>
    ''' See <see cref="Color"/>
    ''' </summary>
    Public Event AfterChangingColor As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyingValueEventArgs(Of Drawing.Color))
    ''' <summary>
    ''' See <see cref="Color"/>
    ''' </summary>
    Public Event ChangedColor As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifiedValueWithUndoEventArgs(Of Drawing.Color))
    ''' <summary>
    ''' See <see cref="Color"/>
    ''' </summary>
    Public Event ChangeColorCanceled As Common.Events.UtilFuncs.EventHandler(Of NodeGroup, ModifyValueCanceledEventArgs(Of Drawing.Color))

#End Region

#Region "Properties"

    <EventAffiliatedValue()>
    Public Property Bounds As RectangleF
      Get
        Return _rect
      End Get
      Set(value As RectangleF)
        ' A fresh pack is built for each plain assignment, so a standalone change is recorded on
        ' its own. Callers that want several changes in one pack use the indexed overload
        ' directly.
        Bounds(New UndoPack("")) = value
      End Set
    End Property
    ''' <summary>
    ''' group.Bounds(undos) = rect sets the bounds within the given pack.
    ''' </summary>
    Public WriteOnly Property Bounds(ByVal undos As IUndoPack) As RectangleF
      Set(ByVal value As RectangleF)
        ' An equal rectangle skips the call entirely, so no events are raised and nothing is
        ' recorded. No line here assigns _rect; the manager receives the current value, the new
        ' value and BOUNDS_PROP, together with the hidden delegate fields VB generates for the
        ' four Bounds events.
        If value <> _rect Then UndoManager.ExecuteUndoablePropertyChange(Me, BOUNDS_TAG,
                                                                         _rect, value,
                                                                         ChangingBoundsEvent, AfterChangingBoundsEvent, ChangedBoundsEvent, ChangeBoundsCanceledEvent,
                                                                         Sub(s) RaisePropertyChanged(s),
                                                                         BOUNDS_PROP, "bounds change", Common.Entities.UtilFuncs.BuildChangeDescription(BOUNDS_TAG, Me, _rect, value),
                                                                         undos, Nothing, True)
      End Set
    End Property

    <EventAffiliatedValue()>
    Public Property Color As Drawing.Color
      Get
        Return _color
      End Get
      Set(value As Drawing.Color)
        ' Same pattern as Bounds: a new pack per plain assignment, with the real work in the
        ' indexed overload below.
        Color(New UndoPack("")) = value
      End Set
    End Property
    Public WriteOnly Property Color(ByVal undos As IUndoPack) As Drawing.Color
      Set(ByVal value As Drawing.Color)
        ' Unlike the other three setters, this one has no comparison in front. The manager is
        ' called for every assignment, including one equal to the current color.
        UndoManager.ExecuteUndoablePropertyChange(Me, COLOR_TAG,
                                                  _color, value,
                                                  ChangingColorEvent, AfterChangingColorEvent, ChangedColorEvent, ChangeColorCanceledEvent,
                                                  Sub(s) RaisePropertyChanged(s),
                                                  COLOR_PROP, "color change", Common.Entities.UtilFuncs.BuildChangeDescription(COLOR_TAG, Me, _color, value),
                                                  undos, Nothing, True)
      End Set
    End Property

    <EventAffiliatedValue()>
    Public Property TextAlignment As TextAlignEnum
      Get
        Return _txtAlign
      End Get
      Set(value As TextAlignEnum)
        ' Routes through the indexed overload with a new pack, like the other plain setters.
        TextAlignment(New UndoPack("")) = value
      End Set
    End Property
    Public WriteOnly Property TextAlignment(ByVal undos As IUndoPack) As TextAlignEnum
      Set(ByVal value As TextAlignEnum)
        ' Compares enum values directly; an unchanged alignment raises nothing. The change
        ' description uses the spaced label "Text Alignment" rather than a tag constant.
        If value <> _txtAlign Then UndoManager.ExecuteUndoablePropertyChange(Me, "TextAlignment",
                                                                             _txtAlign, value,
                                                                             ChangingTextAlignmentEvent, AfterChangingTextAlignmentEvent, ChangedTextAlignmentEvent, ChangeTextAlignmentCanceledEvent,
                                                                             Sub(s) RaisePropertyChanged(s),
                                                                             TXT_ALIGN_PROP, "text alignment change",
                                                                             Common.Entities.UtilFuncs.BuildChangeDescription("Text Alignment", Me, _txtAlign, value),
                                                                             undos, Nothing, True)
      End Set
    End Property

    <EventAffiliatedValue()>
    Public Property TextFont As Font
      Get
        Return _txtFont
      End Get
      Set
        ' Routes a plain font assignment through the indexed overload with its own pack.
        TextFont(New UndoPack("")) = value
      End Set
    End Property
    Public WriteOnly Property TextFont(ByVal undos As IUndoPack) As Font
      Set(ByVal value As Font)
        ' The new font must not be Nothing, because Equals is called on it before anything else.
        ' Font.Equals compares font attributes, so a distinct but identical Font counts as no
        ' change.
        If Not value.Equals(_txtFont) Then UndoManager.ExecuteUndoablePropertyChange(Me, TXT_FONT_TAG,
                                                                                     _txtFont, value,
                                                                                     ChangingTextFontEvent, AfterChangingTextFontEvent, ChangedTextFontEvent, ChangeTextFontCanceledEvent,
                                                                                     Sub(s) RaisePropertyChanged(s),
                                                                                     TXT_FONT_PROP, "text font change", Common.Entities.UtilFuncs.BuildChangeDescription("Text Font", Me, _txtFont, value),
                                                                                     undos, Nothing, True)
      End Set
    End Property

    Public Property Location As PointF Implements ILocated.Location
      Get
        ' Derived from the rectangle field; there is no separate location state.
        Return _rect.Location
      End Get
      Set(ByVal value As PointF)
        ' A plain location assignment gets its own pack, then follows the indexed path below.
        Location(New UndoPack("")) = value
      End Set
    End Property

    Public WriteOnly Property Location(ByVal undos As IUndoPack) As PointF Implements ILocated.Location
      Set(ByVal value As PointF)
        ' Keeps the current size. For example, with _rect at (10, 20) sized 100×50, assigning (30,
        ' 40) sets Bounds to (30, 40, 100×50). The ChangingBounds handler then raises only the
        ' location events, since the size is unchanged.
        Bounds(undos) = New RectangleF(value, _rect.Size)
      End Set
    End Property

    Public Property Size As SizeF Implements ISized.Size
      Get
        ' Derived from the rectangle field, like Location.
        Return _rect.Size
      End Get
      Set(ByVal value As SizeF)
        Size(New UndoPack("")) = value
      End Set
    End Property

    Public WriteOnly Property Size(ByVal undos As IUndoPack) As SizeF Implements ISized.Size
      Set(ByVal value As SizeF)
        ' Keeps the current location; setting 100×50 to 120×50 changes only the size, so only size
        ' events follow from the Bounds handlers.
        Bounds(undos) = New RectangleF(_rect.Location, value)
      End Set
    End Property

    ' for use in UI tree-views and property grids
    Public Overrides ReadOnly Property TypeName As String
      Get
        ' Forwards this instance and "Name" to GetTypeName for tree-view and property-grid labels.
        Return GetTypeName(Me, "Name")
      End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns True for the same reference, False for Nothing or a non-NodeGroup, and otherwise
    ''' defers to the overloaded = operator below.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
      If obj Is Me Then Return True
      Dim other As NodeGroup = TryCast(obj, NodeGroup)
      Return other IsNot Nothing AndAlso Me = other
    End Function

    ''' <summary>
    ''' Checks the base entity through the GUID-map-aware comparison first. Only then does it
    ''' compare the four drawing fields, with the font compared by Font.Equals.
    ''' </summary>
    Public Overrides Function Equals(ByVal other As IEntity, ByVal idMap As GUIDMapManager) As Boolean
      If other Is Me Then Return True
      Dim otherMg As NodeGroup = TryCast(other, NodeGroup)
      If otherMg Is Nothing Then Return False
      If Not MyBase.Equals(other, idMap) Then Return False
      Return otherMg._rect = _rect AndAlso otherMg._color = _color AndAlso otherMg._txtAlign = _txtAlign AndAlso otherMg._txtFont.Equals(_txtFont)
    End Function

    ''' <summary>
    ''' Same field comparison as the GUID-map overload, but the base part is checked with
    ''' NonGUIDEquals, so two groups with different identifiers but equal content compare equal.
    ''' </summary>
    Public Overrides Function NonGUIDEquals(ByVal other As IUniquelyIdentified) As Boolean
      If other Is Me Then Return True
      Dim otherMg As NodeGroup = TryCast(other, NodeGroup)
      If otherMg Is Nothing Then Return False
      If Not MyBase.NonGUIDEquals(other) Then Return False
      Return otherMg._rect = _rect AndAlso otherMg._color = _color AndAlso otherMg._txtAlign = _txtAlign AndAlso otherMg._txtFont.Equals(_txtFont)
    End Function

    Public Shared Operator =(ByVal o1 As NodeGroup, ByVal o2 As NodeGroup) As Boolean
      If o1 Is o2 Then Return True
      ' Casting both sides to Entity makes this line use the Entity comparison for inherited state
      ' instead of recursing into this operator.
      If Not CType(o1, Entity) = CType(o2, Entity) Then Return False
      Return o1._rect = o2._rect AndAlso o1._color = o2._color AndAlso o1._txtAlign = o2._txtAlign AndAlso o1._txtFont.Equals(o2._txtFont)
    End Operator

    Public Shared Operator <>(ByVal o1 As NodeGroup, ByVal o2 As NodeGroup) As Boolean
      ' Not binds more loosely than =, so this is Not (o1 = o2) and always agrees with the =
      ' operator.
      Return Not o1 = o2
    End Operator

    Public Overrides Function Serialize(typeTag As Object, into As IOutputArchiveNode,
                                        forAppVersion As Version, Optional errLog As Log = Nothing) As Log

      ' The base writes its own data first. The log it returns is threaded through and returned,
      ' so callers see messages from both levels.
      errLog = MyBase.Serialize(typeTag, into, forAppVersion, errLog)

      into.AddObject(BOUNDS_TAG, _rect)
      ' Stored as a packed ARGB integer, alpha included; Deserialize rebuilds it with
      ' Color.FromArgb.
      into.AddInt32(COLOR_TAG, _color.ToArgb)
      ' The enum is written as its number, for example 4 for MiddleCenter.
      into.AddInt32(TXT_ALIGN_TAG, _txtAlign)
      into.AddObject(TXT_FONT_TAG, _txtFont)

      Return errLog
    End Function

    Public Overrides Function Deserialize(typeTag As Object, from As IInputArchiveNode,
                                          forAppVersion As Version, Optional errLog As Log = Nothing) As Log

      ' Mirrors Serialize: the base reads first with the same log, then each field is pulled by
      ' the same tag it was written under.
      errLog = MyBase.Deserialize(typeTag, from, forAppVersion, errLog)

      ' Each extraction passes a fallback and a text naming it, along with errLog and StringID.
      ' Nothing for a RectangleF is its default value, a zero-size rectangle at the origin, which
      ' is what the text says.
      _rect = from.ExtractObject(Of RectangleF)(BOUNDS_TAG, Nothing, errLog, StringID, "A zero size rectangle at [0, 0]")
      ' The fallback is white at alpha 160, which differs from the constructor's alpha-125
      ' ControlLight default.
      _color = Drawing.Color.FromArgb(from.ExtractInt32(COLOR_TAG, Drawing.Color.FromArgb(160, 255, 255, 255).ToArgb, errLog, StringID, "160, 255, 255, 255"))
      ' Read as an integer and cast back to the enum, with TopLeft (0) as the fallback and its
      ' display name as the text.
      _txtAlign = CType(from.ExtractInt32(TXT_ALIGN_TAG, TextAlignEnum.TopLeft, errLog, StringID, GetEnumDisplayValue(TextAlignEnum.TopLeft, "Name")), TextAlignEnum)
      ' Falls back to the system default font, the same font the constructors start with.
      _txtFont = from.ExtractObject(Of Font)(TXT_FONT_TAG, SystemFonts.DefaultFont, errLog, StringID, Nothing)

      Return errLog
    End Function

    ''' <summary>
    ''' Splits a bounds notification into location and size notifications, raising each only when
    ''' that component differs. Moving (0, 0, 10×10) to (5, 0, 10×10) raises AfterChangingLocation
    ''' alone. The bounds Context and Cancel are passed along.
    ''' </summary>
    Private Sub me_AfterChangingBounds(sender As NodeGroup, args As ModifyingValueEventArgs(Of RectangleF)) Handles Me.AfterChangingBounds
      If args.CurrentValue.Location <> args.NewValue.Location Then RaiseEvent AfterChangingLocation(sender, New ModifyingValueEventArgs(Of PointF)(args.CurrentValue.Location, args.NewValue.Location, args.Context, args.Cancel))
      If args.CurrentValue.Size <> args.NewValue.Size Then RaiseEvent AfterChangingSize(sender, New ModifyingValueEventArgs(Of SizeF)(args.CurrentValue.Size, args.NewValue.Size, args.Context, args.Cancel))
    End Sub

    ''' <summary>
    ''' Same split for a cancelled change, comparing the current value with the rejected one, so
    ''' listeners on Location or Size also learn their part was refused.
    ''' </summary>
    Private Sub me_ChangeBoundsCanceled(sender As NodeGroup, args As ModifyValueCanceledEventArgs(Of RectangleF)) Handles Me.ChangeBoundsCanceled
      If args.CurrentValue.Location <> args.RejectedValue.Location Then RaiseEvent ChangeLocationCanceled(sender, New ModifyValueCanceledEventArgs(Of PointF)(args.CurrentValue.Location, args.RejectedValue.Location, args.Context))
      If args.CurrentValue.Size <> args.RejectedValue.Size Then RaiseEvent ChangeSizeCanceled(sender, New ModifyValueCanceledEventArgs(Of SizeF)(args.CurrentValue.Size, args.RejectedValue.Size, args.Context))
    End Sub

    ''' <summary>
    ''' For a completed change it compares old with new, and hands the bounds UndoPack to each
    ''' derived event so all of them refer to the same recorded change.
    ''' </summary>
    Private Sub me_ChangedBounds(sender As NodeGroup, args As ModifiedValueWithUndoEventArgs(Of RectangleF)) Handles Me.ChangedBounds
      If args.OldValue.Location <> args.NewValue.Location Then RaiseEvent ChangedLocation(sender, New ModifiedValueWithUndoEventArgs(Of PointF)(args.OldValue.Location, args.NewValue.Location, args.UndoPack))
      If args.OldValue.Size <> args.NewValue.Size Then RaiseEvent ChangedSize(sender, New ModifiedValueWithUndoEventArgs(Of SizeF)(args.OldValue.Size, args.NewValue.Size, args.UndoPack))
    End Sub

    ''' <summary>
    ''' Location and Size events are raised only from these handlers, so their listeners hear about
    ''' a change during the matching Bounds event, while it is still in progress.
    ''' </summary>
    Private Sub me_ChangingBounds(sender As NodeGroup, args As ModifyingValueEventArgs(Of RectangleF)) Handles Me.ChangingBounds
      If args.CurrentValue.Location <> args.NewValue.Location Then RaiseEvent ChangingLocation(sender, New ModifyingValueEventArgs(Of PointF)(args.CurrentValue.Location, args.NewValue.Location, args.Context, args.Cancel))
      If args.CurrentValue.Size <> args.NewValue.Size Then RaiseEvent ChangingSize(sender, New ModifyingValueEventArgs(Of SizeF)(args.CurrentValue.Size, args.NewValue.Size, args.Context, args.Cancel))
    End Sub

#Region "Construction and Cloning"

    Public Sub New(ByVal forMg As Site)
      ' Forwards with an empty name.
      Me.New(forMg, String.Empty)
    End Sub

    Public Sub New(ByVal forSite As Site, ByVal name As String)
      ' The rectangle is not set, so a new group starts as a zero-size rectangle at the origin
      ' until Bounds is assigned.
      MyBase.New(forSite, name, True, True)

      _txtAlign = TextAlignEnum.TopLeft
      _txtFont = SystemFonts.DefaultFont
      ' Keeps ControlLight's RGB but sets alpha to 125, so the group's fill is partly transparent
      ' by default.
      _color = Drawing.Color.FromArgb(125, SystemColors.ControlLight)
      _txtFont = SystemFonts.DefaultFont
    End Sub

    Public Sub New(ByVal copy As NodeGroup, Optional copyUID As Boolean = False)
      ' Copies onto the source group's own site. copyUID is passed straight to the base copy
      ' constructor.
      Me.New(copy, copy.Site, copyUID)
    End Sub

    Public Sub New(ByVal copy As NodeGroup, ByVal forSite As Site, Optional copyUID As Boolean = False)
      ' The base copy runs first; the lines after it first assign defaults, then overwrite all
      ' four fields from the source.
      MyBase.New(copy, forSite, copyUID)

      _txtAlign = TextAlignEnum.TopLeft
      _txtFont = SystemFonts.DefaultFont

      _rect = copy._rect
      _color = copy._color
      _txtAlign = copy._txtAlign
      ' Font is a reference type, so the copy holds the same Font instance as the source, not a
      ' new one.
      _txtFont = copy._txtFont
    End Sub

#End Region

  End Class

End Namespace
