' A user control that edits a node group's background color, text alignment and text font, built
' around the group box passed to its constructor. The constructor takes the node group from that
' box and gives it to an inner group box that paints a gradient of the group's color and lets
' mouse hit-tests pass through. Edits flow into the node group: color through OnColorPicked, font
' through a font dialog, alignment through data binding. The group's change events flow back to
' refresh the picker and font text. Mouse enter, leave and double-click on the control and its
' children are re-raised as this control's own events.
Imports System.Drawing.Drawing2D
Imports MDT.GUI.ucEditNodeGroupBoxProps
Imports Common.Identified.GUI
Imports Common.Events
Imports Common.Identified

Public Class ucEditNodeGroupBoxProps
    Inherits Global.System.Windows.Forms.UserControl

    'holds our identifying string field
    Private Class MouseInvisibleStringIDGroupBox
        Inherits StringIDBoundGroupBox
        Private WithEvents myNG As NodeGroup
        Public Property NodeGroup As NodeGroup
            Get
                Return myNG
            End Get
            Set(ByVal value As NodeGroup)
                myNG = value
            End Set
        End Property


        ''' <summary>
        ''' The rectangle grows by 2 and moves up 2, so a display rectangle at Y=16 with height 50
        ''' becomes Y=14 with height 52: the fill reaches 2 pixels higher with the same bottom edge.
        ''' Angle 0 runs the gradient left to right, from the group's color to BackColor. At run
        ''' time myNG must be set before the box paints.
        ''' </summary>
        Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
            MyBase.OnPaint(e)
            Dim lgb As LinearGradientBrush
            If Not DesignMode Then
                Dim rect As Rectangle = Me.DisplayRectangle
                rect.Height += 2
                rect.Location = New System.Drawing.Point(rect.X, rect.Y - 2)
                lgb = New LinearGradientBrush(rect, myNG.Color, Me.BackColor, 0.0F)
                e.Graphics.FillRectangle(lgb, rect)
                lgb.Dispose()
            End If
        End Sub

        ''' <summary>
        ''' Answering WM_NCHITTEST with HTTRANSPARENT makes Windows pass mouse hits to the window
        ''' beneath in the same thread, so the box never takes clicks or hover itself.
        ''' </summary>
        Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)

            Const WM_NCHITTEST As Int32 = &H84
            Const HTTRANSPARENT As Int32 = -1

            If m.Msg = WM_NCHITTEST Then
                m.Result = New IntPtr(HTTRANSPARENT)
            Else
                MyBase.WndProc(m)
            End If
        End Sub

        ''' <summary>
        ''' Repaints so the gradient follows the group's new color.
        ''' </summary>
        Private Sub myNG_ChangedColor(sender As NodeGroup, e As EventArgs) Handles myNG.ChangedColor
            Me.Invalidate()
        End Sub

        Public Sub New(ByVal ng As NodeGroup)
            myNG = ng
        End Sub
        Public Sub New()

        End Sub
    End Class


    Public Event Entered(sender As ucEditNodeGroupBoxProps, args As EventArgs)
    Public Event Exited(sender As ucEditNodeGroupBoxProps, args As EventArgs)
    Public Event DoubleClicked(sender As ucEditNodeGroupBoxProps, args As MouseEventArgs)
    ''' <summary>
    ''' The box being edited, and its node group; both are set once in the constructor and cleared
    ''' on dispose.
    ''' </summary>
    Private WithEvents myNGP As MDTGoGroupBox
    Private WithEvents myGP As NodeGroup

    Public ReadOnly Property NodeGroupBox As MDTGoGroupBox
        Get
            Return myNGP
        End Get
    End Property

    ''' <summary>
    ''' The picker and font text are filled from the current state, the combo gets every
    ''' TextAlignEnum value, and the binding source then points at the group.
    ''' </summary>
    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ResetPickerColor()

        comboTxtAlign.DataSource = [Enum].GetValues(GetType(NodeGroup.TextAlignEnum))

        MicrogridNodeGroupBindingSource.DataSource = myGP
        Dim fcTextFont As New FontConverter()
        txtFont.Text = fcTextFont.ConvertToString(myGP.TextFont)
    End Sub


    ''' <summary>
    ''' Writes only when a group is set; the group's ChangedColor event then comes back through
    ''' ResetPickerColor.
    ''' </summary>
    Protected Overridable Sub OnColorPicked(c As Color)
        If (myGP IsNot Nothing) Then
            myGP.Color = c
        End If
    End Sub

    ''' <summary>
    ''' Setting the inner box's NodeGroup to Nothing also detaches its WithEvents handler from the
    ''' group.
    ''' </summary>
    Private Sub me_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        gbNodeBox.NodeGroup = Nothing
        myNGP = Nothing
        myGP = Nothing
    End Sub

    Private Sub c1cpBkgColor_ValueChanged(sender As Object, e As EventArgs) Handles c1cpBkgColor.ValueChanged
        OnColorPicked(CType(c1cpBkgColor.Value, Color))
    End Sub
    ''' <summary>
    ''' The handler is detached while the picker is set from the box's BrushForeColor. Otherwise
    ''' this programmatic change would be written back through OnColorPicked, and picker and group
    ''' could keep updating each other.
    ''' </summary>
    Private Sub ResetPickerColor()
        RemoveHandler c1cpBkgColor.ValueChanged, AddressOf Me.c1cpBkgColor_ValueChanged
        c1cpBkgColor.Color = myNGP.BrushForeColor
        AddHandler c1cpBkgColor.ValueChanged, AddressOf Me.c1cpBkgColor_ValueChanged
    End Sub
    Private Sub ResetFontField()
        Dim fcTextFont As New FontConverter()
        txtFont.Text = fcTextFont.ConvertToString(myGP.TextFont)
    End Sub

    Private Sub myGP_ChangedColor(sender As NodeGroup, e As EventArgs) Handles myGP.ChangedColor
        ResetPickerColor()
    End Sub
    Private Sub myGP_ChangedTextFont(sender As NodeGroup, args As ModifiedValueWithUndoEventArgs(Of Font)) Handles myGP.ChangedTextFont
        ResetFontField()
    End Sub

    Private Sub ucEditNodeGroupBoxProps_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles Me.MouseDoubleClick, labTxtAlign.MouseDoubleClick _
        , btnModifyFont.MouseDoubleClick, comboTxtAlign.MouseDoubleClick, c1cpBkgColor.MouseDoubleClick

        RaiseEvent DoubleClicked(Me, e)

    End Sub
    Private Sub ucEditNodeGroupBoxProps_MouseEnter(sender As Object, e As EventArgs) Handles Me.MouseEnter, comboTxtAlign.MouseEnter _
        , c1cpBkgColor.MouseEnter, labTxtAlign.MouseEnter, btnModifyFont.MouseEnter, txtFont.MouseEnter

        RaiseEvent Entered(Me, e)
    End Sub
    Private Sub ucEditNodeGroupBoxProps_MouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave, comboTxtAlign.MouseLeave _
        , c1cpBkgColor.MouseLeave, labTxtAlign.MouseLeave, btnModifyFont.MouseLeave, txtFont.MouseLeave

        RaiseEvent Exited(Me, e)
    End Sub

    Private Sub comboTxtAlign_Format(sender As Object, e As ListControlConvertEventArgs) Handles comboTxtAlign.Format
        ' Shows each enum value by the display value looked up under "Name" instead of its raw
        ' name.
        e.Value = Common.Util.UtilFuncs.GetEnumDisplayValue(Of NodeGroup.TextAlignEnum)(DirectCast(e.Value, NodeGroup.TextAlignEnum), "Name")
    End Sub
    Private Sub comboTxtAlign_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboTxtAlign.SelectedValueChanged
        ' Pushes the selection into the bound group at once instead of waiting for validation.
        comboTxtAlign.DataBindings("SelectedItem").WriteValue()
    End Sub

    Private Sub btnModifyFont_Click(sender As Object, e As EventArgs) Handles btnModifyFont.Click
        ' Only OK assigns the font, which raises ChangedTextFont and refreshes the text field
        ' through ResetFontField.
        Using colorPanel As New FontDialog
            colorPanel.Font = myGP.TextFont
            colorPanel.FontMustExist = True
            colorPanel.ShowColor = False
            colorPanel.ShowApply = False
            If colorPanel.ShowDialog = DialogResult.OK Then
                myGP.TextFont = colorPanel.Font
            End If
        End Using
    End Sub

    ''' <summary>
    ''' ngb must already carry its node group. The inner box gets that group both for painting and
    ''' as its string-identified object.
    ''' </summary>
    Public Sub New(ngb As MDTGoGroupBox)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        myNGP = ngb
        myGP = myNGP.NodeGroup

        gbNodeBox.NodeGroup = myGP
        gbNodeBox.StringIdentified = myGP
    End Sub
End Class
