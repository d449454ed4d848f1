' Draws a titled group box whose caption can carry an image, and defines three controls that paint
' no background of their own. OnPaint chooses one of three private painters, depending on whether
' an image is set and on the alignment. Each painter measures the caption, draws the border below
' the caption's midline, blanks the strip of border behind the caption and image, then calls the
' overridable PaintImage and PaintText. The image comes either straight from Image or from
' ImageList and ImageIndex together, and ImageRect reports where it was last drawn.
Imports System.ComponentModel

Public Class ImageGroupBox
    Inherits System.Windows.Forms.Panel

    'Private DIMENSIONS
    Private _text As String = ""
    Private _img As System.Drawing.Image = Nothing
    Private _align As ImageAlignment = ImageAlignment.Left
    Private _imgBox As Rectangle = New Rectangle()
    Private _imgList As ImageList = Nothing
    ''' <summary>
    ''' Minus one means no list entry is chosen; the index is stored even with no list, and is
    ''' applied once ImageList is assigned.
    ''' </summary>
    Private _imgIndex As Integer = -1
    Private _useVisualStyle As Boolean = False

    'PROPERTIES
    <Description("The text to show along with the image."), _
        AmbientValue(CStr(Nothing)), _
        Category("Appearance"), _
        Localizable(True)> _
    Public Property BoxText() As String
        Get
            Return _text
        End Get
        Set(ByVal value As String)
            If value IsNot _text Then
                _text = value
                Invalidate(False)
            End If
        End Set
    End Property

    <Description("The list of images to use for this group box.  Setting the image index property once this is assigned to a list will control the image on the box."), _
        Category("Appearance")> _
    Public Property ImageList() As ImageList
        Get
            Return _imgList
        End Get
        Set(ByVal value As ImageList)
            ' When a list is assigned while the index is negative, the current Image is kept;
            ' clearing the list while the index is set clears Image.
            If _imgList IsNot value Then
                _imgList = value
                If _imgIndex >= 0 Then
                    UpdateImageUsingIndexAndList()
                End If
            End If
        End Set
    End Property

    <Description("The index of the image to use in the image list.  If the image list has not yet been assigned, this is ignored."), _
        Category("Appearance")> _
    Public Property ImageIndex() As Integer
        Get
            Return _imgIndex
        End Get
        Set(ByVal value As Integer)
            ' Stored on every set, so the chosen index survives until a list arrives.
            _imgIndex = value
            If _imgList IsNot Nothing Then
                UpdateImageUsingIndexAndList()
            End If
        End Set
    End Property

    <Description("The image to show along with the text label."), _
        AmbientValue(CStr(Nothing)), _
        Category("Appearance"), _
        Localizable(True)> _
    Public Property Image() As System.Drawing.Image
        Get
            Return _img
        End Get
        Set(ByVal value As System.Drawing.Image)
            If value IsNot _img Then
                _img = value
                Invalidate(False)
            End If
        End Set
    End Property

    <Description("Whether to show the image on the right or left side of the text."), _
        Category("Appearance")> _
    Public Property ImageAlign() As ImageAlignment
        Get
            Return _align
        End Get
        Set(ByVal value As ImageAlignment)
            If value <> _align Then
                _align = value
                Invalidate(False)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Holds the rectangle from the most recent paint that drew an image, so it is empty until the
    ''' first such paint and reflects layout only after painting.
    ''' </summary>
    <Browsable(False)> _
    Public ReadOnly Property ImageRect() As Rectangle
        Get
            Return _imgBox
        End Get
    End Property

    'PROTECTED METHODS
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' BoxTopRight and BottomCenter place the image away from the caption; Left, TopLeft, Right
        ' and TopRight keep it inline with the caption.
        If _img Is Nothing Then
            PaintWithoutImage(e)
        ElseIf _align = ImageAlignment.BoxTopRight OrElse _align = ImageAlignment.BottomCenter Then
            PaintWithDetachedImage(e)
        Else
            PaintWithImage(e)
        End If
    End Sub

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
    End Sub

    Protected Overridable Sub PaintBorder(ByVal g As Graphics, ByVal rect As Rectangle)
        ' The border state follows Enabled, so disabling the box greys its frame.
        System.Windows.Forms.GroupBoxRenderer.DrawGroupBox(g, rect, If(Enabled, System.Windows.Forms.VisualStyles.GroupBoxState.Normal, System.Windows.Forms.VisualStyles.GroupBoxState.Disabled))
    End Sub

    Protected Overridable Sub PaintImage(ByVal g As Graphics, ByVal rect As Rectangle)
        If Enabled Then
            g.DrawImage(_img, New System.Drawing.Point(rect.X, rect.Y))
        Else
            System.Windows.Forms.ControlPaint.DrawImageDisabled(g, _img, rect.X, rect.Y, Color.Empty)
        End If
    End Sub

    Protected Overridable Sub PaintText(ByVal g As Graphics, ByVal rect As Rectangle)
        System.Windows.Forms.TextRenderer.DrawText(g, BoxText, Font, rect, ForeColor)
    End Sub

    'PRIVATE METHODS
    Private Sub PaintWithoutImage(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        'Get the whole rect
        Dim rect As New Rectangle(0, 0, Width, Height)
        ' Fourteen pixels are taken off the width to leave a 7 pixel inset on each side for
        ' wrapping.
        Dim textSize As Size = System.Windows.Forms.TextRenderer.MeasureText(g, BoxText, Font, New Size(rect.Width - 14, rect.Height))

        'Get box dimensions
        Dim startingHeight As Integer = CInt(Int(textSize.Height) / 2) + 1
        Dim groupRect As Rectangle = ClientRectangle
        Dim groupBoxRect As New Rectangle(groupRect.X, groupRect.Y + startingHeight, groupRect.Width, groupRect.Height - startingHeight)

        PaintBorder(g, groupBoxRect)

        'Paint the background over the segment of the group box border
        Dim bgRect As New Rectangle(5, startingHeight - 2, textSize.Width + 4, 4)
        ' The strip is 4 pixels tall around the border line and 4 pixels wider than the text, so
        ' the line does not show through the caption.
        DrawBackgroundSegment(g, bgRect)

        'DRAW THE TEXT
        'Get the text dimensions
        Dim textY As Integer = startingHeight - CInt(textSize.Height / 2) - 1
        Dim textX As Integer = groupRect.X + 7

        'Get the rect for it, draw it
        Dim textRect As New Rectangle(textX, textY, textSize.Width, textSize.Height)
        PaintText(g, textRect)
    End Sub

    Private Sub PaintWithImage(ByVal e As PaintEventArgs)
        Dim g As Graphics = e.Graphics
        'Get the whole rect
        Dim rect As New Rectangle(0, 0, Width, Height)
        Dim textSize As Size = System.Windows.Forms.TextRenderer.MeasureText(g, BoxText, Font, New Size(rect.Width - 14, rect.Height))

        'Get box dimensions
        Dim startingHeight As Integer = Int(Math.Max(textSize.Height, _img.Height) / 2) + 1
        Dim groupRect As Rectangle = ClientRectangle
        Dim groupBoxRect As New Rectangle(groupRect.X, groupRect.Y + startingHeight, groupRect.Width, groupRect.Height - startingHeight)

        PaintBorder(g, groupBoxRect)

        'Paint the background over the segment of the group box border
        Dim bgRect As New Rectangle(5, startingHeight - 2, _img.Width + textSize.Width + 4, 4)
        DrawBackgroundSegment(g, bgRect)

        'DRAW THE IMAGE
        'Get the image dimensions
        Dim imgY As Integer = startingHeight - CInt(_img.Height / 2) - 1
        Dim textY As Integer = startingHeight - CInt(textSize.Height / 2) - 1
        Dim imgRect As Rectangle, textX As Integer, textRect As Rectangle

        'Should we draw the image on the left or right?
        If _align = ImageAlignment.Left Then
            Dim imgX As Integer = groupRect.X + 7
            imgRect = New Rectangle(imgX, imgY, _img.Width, _img.Height)
            _imgBox = imgRect
            PaintImage(g, imgRect)

            'Get the text dimensions
            textX = imgX + _img.Width + 4

            'Get the rect for it, draw it
            textRect = New Rectangle(textX, textY, textSize.Width, textSize.Height)
            PaintText(g, textRect)
        Else
            'Get the text dimensions
            Dim textX2 As Integer = groupRect.X + 7

            'Get the rect for it, draw it
            textRect = New Rectangle(textX2, textY, textSize.Width, textSize.Height)
            PaintText(g, textRect)

            'Next the image
            Dim imgX2 As Integer = textX2 + textSize.Width - 2
            imgRect = New Rectangle(imgX2, imgY, _img.Width, _img.Height)
            _imgBox = imgRect
            PaintImage(g, imgRect)
        End If
    End Sub

    ''' <summary>
    ''' Draws the box and caption as without an image, then the image apart from the caption: at
    ''' the right end of the top border (BoxTopRight) or centred on the bottom edge (BottomCenter).
    ''' </summary>
    Private Sub PaintWithDetachedImage(ByVal e As PaintEventArgs)
        ' The caption and border are drawn first exactly as with no image, and the image is
        ' painted over them afterwards.
        PaintWithoutImage(e)
        Dim g As Graphics = e.Graphics
        Dim textSize As Size = System.Windows.Forms.TextRenderer.MeasureText(g, BoxText, Font, New Size(Width - 14, Height))
        Dim imgRect As Rectangle
        If _align = ImageAlignment.BoxTopRight Then
            ' Centred on the top border line (kept inside the box), 7 px in from the right edge.
            Dim borderY As Integer = CInt(Int(textSize.Height) / 2) + 1
            ' A tall image is clamped at 0: with borderY 9 and a 24 pixel image, 9 - 12 - 1 = -4
            ' becomes 0.
            imgRect = New Rectangle(ClientRectangle.Right - 7 - _img.Width, System.Math.Max(0, borderY - CInt(_img.Height / 2) - 1), _img.Width, _img.Height)
        Else
            ' Integer division centres horizontally: a 200 pixel box and a 24 pixel image give x =
            ' 88; the image rests 1 pixel above the bottom edge.
            imgRect = New Rectangle((ClientRectangle.Width - _img.Width) \ 2, ClientRectangle.Bottom - _img.Height - 1, _img.Width, _img.Height)
        End If
        ' The erased area is 2 pixels wider on each side than the image, so no border remains
        ' visible beside it.
        DrawBackgroundSegment(g, New Rectangle(imgRect.X - 2, imgRect.Y, imgRect.Width + 4, imgRect.Height))
        _imgBox = imgRect
        PaintImage(g, imgRect)
    End Sub

    Private Sub UpdateImageUsingIndexAndList()
        If _imgList Is Nothing OrElse _imgIndex < 0 Then
            Image = Nothing
        Else
            ' Goes through the Image property, so a changed image triggers a repaint.
            Image = _imgList.Images(_imgIndex)
        End If
    End Sub

    Private Sub DrawBackgroundSegment(ByVal g As Graphics, ByVal rect As Rectangle)
        If _useVisualStyle Then
            'The background will repaint itself properly *unless* the backcolor is transparent.
            If BackColor = Color.Transparent Then
                System.Windows.Forms.GroupBoxRenderer.DrawParentBackground(g, rect, Me)
            Else
                g.FillRectangle(New SolidBrush(BackColor), rect)
            End If
        Else
            ' Without visual styles, the colour comes from the first non-transparent control up
            ' the parent chain.
            g.FillRectangle(New SolidBrush(GetBackColor(Me)), rect)
        End If
    End Sub

    Private Function GetBackColor(ByVal fromCont As Control) As Color
        If fromCont Is Nothing Then
            Return SystemColors.Control
        End If
        ' Recurses up the Parent chain past transparent colours, and falls back to the system
        ' control colour when it runs out of parents.
        Return If(fromCont.BackColor = Color.Transparent, GetBackColor(fromCont.Parent), fromCont.BackColor)
    End Function

    'PUBLIC CONSTRUCTORS
    Public Sub New()
        ' Visual styles are used only when the renderer is supported and both the normal and
        ' disabled group box elements are defined.
        _useVisualStyle = (System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsSupported AndAlso System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(System.Windows.Forms.VisualStyles.VisualStyleElement.Button.GroupBox.Normal) AndAlso System.Windows.Forms.VisualStyles.VisualStyleRenderer.IsElementDefined(System.Windows.Forms.VisualStyles.VisualStyleElement.Button.GroupBox.Disabled))
        ' The 10 pixel top padding keeps docked children below the caption area.
        Padding = New Padding(5, 10, 5, 5)
    End Sub

    Public Enum ImageAlignment
        Right = 0
        Left = 1
        ''' <summary>Left of the caption, as Left.</summary>
        TopLeft = Left
        ''' <summary>Right of the caption, as Right.</summary>
        TopRight = Right
        ''' <summary>At the right end of the top border, apart from the caption.</summary>
        BoxTopRight = 2
        ''' <summary>Centred on the bottom edge of the box.</summary>
        BottomCenter = 3
    End Enum
End Class

''' <summary>
''' Makes a label draw only its text over whatever lies beneath it.
''' </summary>
Public Class TransparentLabel
    Inherits Label

#Region "Override Transparency"

    Protected Overrides ReadOnly Property CreateParams As Windows.Forms.CreateParams
        Get
            Dim cParams As CreateParams = MyBase.CreateParams
            ' Adds an extended window style bit to the parameters the base control would create.
            cParams.ExStyle = cParams.ExStyle Or &H20
            Return cParams
        End Get
    End Property

    ''' <summary>
    ''' Left empty so no background fill covers the pixels behind the control.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub

#End Region

#Region "Constructor"

    Public Sub New()
        MyBase.New()
        ' Allows a transparent BackColor to be set and, with Opaque, keeps the framework from
        ' erasing the background before painting.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.Opaque, True)
    End Sub

#End Region

End Class

''' <summary>
''' Same extended style and empty background paint as the label, applied to a panel.
''' </summary>
Public Class TransparentPanel
    Inherits Panel

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides ReadOnly Property CreateParams As Windows.Forms.CreateParams
        Get
            Dim cParams As CreateParams = MyBase.CreateParams
            cParams.ExStyle = cParams.ExStyle Or &H20
            Return cParams
        End Get
    End Property

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub


End Class
''' <summary>
''' Same extended style and empty background paint, applied to a picture box so only its image is
''' drawn.
''' </summary>
Public Class TransparentPictureBox
    Inherits PictureBox
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides ReadOnly Property CreateParams As Windows.Forms.CreateParams
        Get
            Dim cParams As CreateParams = MyBase.CreateParams
            cParams.ExStyle = cParams.ExStyle Or &H20
            Return cParams
        End Get
    End Property


    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
    End Sub
End Class
