' Shows an error icon beside any WinForms control that has error text, and shows the text in a
' C1SuperTooltip attached to that icon. A dictionary keyed by control holds each control's state:
' message, icon, its 16x16 bitmap, alignment, PictureBox and blink timer. GetOrCreateControlData
' creates an entry and hooks Move, Resize, ParentChanged and VisibleChanged so the icon follows
' the control. Setting ErrorText or Icon, and visibility changes, all lead to ManageIcon.
' ManageIcon creates the PictureBox as a sibling in the control's parent, hides it when there is
' no message, no icon or a hidden control, and otherwise positions it, sets the tooltip and starts
' blinking according to BlinkStyle. Clear and Dispose unhook the handlers and dispose every
' PictureBox and timer.
#Region "Option Statements"

Option Explicit On
Option Infer Off
Option Strict On

#End Region

#Region "Imports"

Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Threading

#End Region

Namespace SuperTooltip

#Region "ErrorProvider"

    '''----------------------------------------------------------------------------------
    ''' <summary>
    ''' Provides user interface for indicating that a control on a form has an error
    ''' associated with it.
    ''' This is basically an exact copy of the System.Windows.Forms.ErrorProvider class
    ''' except that it uses a C1SuperTooltip to display the tooltip instead of
    ''' an ordinary Windows tooltip.
    ''' </summary>
    '''----------------------------------------------------------------------------------
    Public Class ErrorProvider
        Inherits System.ComponentModel.Component

#Region "Instance Fields"

        ''' <summary>
        ''' Owns the tooltip created in InitializeComponent; disposing it in Dispose releases that
        ''' tooltip along with this component.
        ''' </summary>
        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' Shows each control's message on that control's icon PictureBox. The Tooltip property can
        ''' replace it and moves the existing texts to the new instance.
        ''' </summary>
        Friend WithEvents sttMain As C1.Win.C1SuperTooltip.C1SuperTooltip 'to display the info

        ''' <summary>
        ''' Holds one entry per control that was given error text or an alignment. Entries are added
        ''' only in GetOrCreateControlData and removed only by Clear and Dispose.
        ''' </summary>
        Private ReadOnly _conts As Dictionary(Of Control, ControlData)

        ''' <summary>
        ''' Read by BlinkIcon each time an icon is shown, so changing the style does not affect a
        ''' blink that is already running.
        ''' </summary>
        Private _blinkStyle As ErrorBlinkStyle = ErrorBlinkStyle.BlinkIfDifferentError
        ''' <summary>
        ''' Passed to Timer.Interval, which rejects values below 1, so a zero or negative rate
        ''' throws when a blink starts.
        ''' </summary>
        Private _blinkRate As Integer = 250

        ''' <summary>
        ''' Entries still on the default share this exact reference. The DefaultIcon setter finds
        ''' them by reference identity.
        ''' </summary>
        Private _defIcon As Drawing.Icon
        ''' <summary>
        ''' Kept paired with _defIcon because the PictureBox displays the bitmap, while sizing and
        ''' positioning use the icon's size.
        ''' </summary>
        Private _defIconBM As Drawing.Bitmap

#End Region

#Region "Constructor"

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <remarks>
        ''' Note: _conts, containing a dictionary object, does NOT do memory cleanup onto
        ''' the controls for which space was created in this collection
        ''' </remarks>
        '''-----------------------------------------------------------------------------
        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            ' Runs the parameterless constructor first, so the dictionary and tooltip exist before
            ' the component joins the container. A null container just skips registration.
            MyClass.New()
            container?.Add(Me)
        End Sub

        <System.Diagnostics.DebuggerNonUserCode()>
        Public Sub New()
            MyBase.New()

            ' The capacity of 10 is only a sizing hint; the dictionary grows as controls are
            ' added.
            _conts = New Dictionary(Of Control, ControlData)(10)

            'This call is required by the Component Designer.
            InitializeComponent()

            'set the default icon to exclamation mark usually used by ErrorProvider
            Me.DefaultIcon = My.Resources._error
        End Sub

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Clean up any resources being used by a component and its container.
        ''' </summary>
        '''-----------------------------------------------------------------------------
        <System.Diagnostics.DebuggerNonUserCode()>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            Try
                If disposing Then
                    ' Removes each entry's event handlers and disposes its PictureBox and blinker
                    ' before the dictionary is cleared, so the controls no longer raise events
                    ' into a disposed provider.
                    For Each kvp As KeyValuePair(Of Control, ControlData) In Me._conts
                        Me.ReleaseControlData(kvp.Key, kvp.Value)
                    Next kvp
                    Me._conts.Clear()
                    ' Disposes the designer-created tooltip through the container. A tooltip
                    ' assigned through the Tooltip property is not added here and is left to
                    ' whoever created it.
                    If components IsNot Nothing Then components.Dispose()
                End If
            Finally
                ' Sits in Finally so base disposal, including removal from the container, still
                ' runs if releasing an entry throws.
                MyBase.Dispose(disposing)
            End Try
        End Sub

#End Region

#Region "Component Designer generated code"

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Required method for Designer support - do not modify
        ''' the contents of this method with the code editor.
        ''' </summary>
        '''-----------------------------------------------------------------------------
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.sttMain = New C1.Win.C1SuperTooltip.C1SuperTooltip(Me.components)

            'init the tip
            Me.sttMain.Font = New System.Drawing.Font("Tahoma", 8)
        End Sub

#End Region

#Region "Properties"

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' gets/sets style used for passive blinking in case of multiple errors; default
        ''' value: BlinkIfDifferentError
        ''' </summary>
        '''----------------------------------------------------------------------------------
        Public Property BlinkStyle() As ErrorBlinkStyle
            Get
                Return _blinkStyle
            End Get
            Set(ByVal value As ErrorBlinkStyle)
                _blinkStyle = value
            End Set
        End Property

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' gets/sets blink rate in milliseconds used for passive blinking in case of
        ''' multiple errors; default value: 250ms
        ''' </summary>
        '''----------------------------------------------------------------------------------
        Public Property BlinkRate() As Integer
            Get
                Return _blinkRate
            End Get
            Set(ByVal value As Integer)
                _blinkRate = value
            End Set
        End Property

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' get/sets the superToolTip component used to display informations from object
        ''' </summary>
        '''----------------------------------------------------------------------------------
        Public Property Tooltip() As C1.Win.C1SuperTooltip.C1SuperTooltip
            Get
                Return Me.sttMain
            End Get

            Set(value As C1.Win.C1SuperTooltip.C1SuperTooltip)
                ' Ignores Nothing and the instance already in use, so the getter cannot return
                ' Nothing because of this setter.
                If Not value Is Nothing AndAlso value IsNot Me.sttMain Then
                    Dim nonMain As C1.Win.C1SuperTooltip.C1SuperTooltip = Me.sttMain

                    Me.sttMain = value
                    'transfer contents
                    For Each kvp As KeyValuePair(Of Control, ControlData) In Me._conts
                        ' Only entries that have shown an icon have a PictureBox. The others get
                        ' their tooltip from whichever sttMain is current when ManageIcon first
                        ' shows them.
                        Dim picBx As PictureBox = kvp.Value.picBox

                        If Not picBx Is Nothing Then
                            ' Clears the text on the old tooltip before setting it on the new one,
                            ' so the PictureBox does not carry two tips. The old tooltip itself is
                            ' not disposed.
                            nonMain.SetToolTip(picBx, Nothing)
                            sttMain.SetToolTip(picBx, kvp.Value.message)
                        End If
                    Next kvp
                End If
            End Set
        End Property

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets or set the default icon used by the error provider. Note: setter expects
        ''' Icons with a dim of 16 x 16, but it will handle other sizes
        ''' </summary>
        '''-----------------------------------------------------------------------------
        Public Property DefaultIcon() As Icon
            Get
                Return Me._defIcon
            End Get
            Set(ByVal value As Icon)
                ' Remembered so that entries still holding the old default by reference can be
                ' switched to the new one below. Entries given their own icon are left as they
                ' are.
                Dim oldDefIcon As Drawing.Icon = Me._defIcon

                If Not (value Is Nothing) Then
                    ' A 16x16 icon is stored as given. Any other size is drawn scaled into a new
                    ' 16x16 bitmap and rebuilt as an icon, so the default is always 16x16 or
                    ' Nothing; for example, a 32x32 icon is drawn into the rectangle 0,0,16,16.
                    If (value.Width = 16) AndAlso (value.Height = 16) Then
                        Me._defIcon = value
                        Me._defIconBM = Me._defIcon.ToBitmap
                    Else
                        Dim newSzeBM As Drawing.Bitmap = New Bitmap(16, 16)

                        Using grfx As Graphics = Graphics.FromImage(newSzeBM)
                            grfx.DrawIcon(value, New Rectangle(0, 0, 16, 16))
                        End Using
                        Me._defIconBM = newSzeBM
                        ' Builds the icon from the scaled bitmap so the icon's Size matches the
                        ' bitmap. ManageIcon sizes the PictureBox from the icon.
                        Me._defIcon = IconFromBitmap(newSzeBM)
                    End If
                Else
                    Me._defIcon = Nothing
                    Me._defIconBM = Nothing
                End If

                ' Only the image of an existing PictureBox is swapped here. Visibility, size and
                ' position wait for the next ManageIcon or PositionIcon call for that control.
                For Each cd As ControlData In Me._conts.Values
                    If cd.icon Is oldDefIcon Then
                        cd.icon = Me._defIcon
                        cd.iconBM = Me._defIconBM

                        If Not cd.picBox Is Nothing Then
                            cd.picBox.Image = cd.iconBM
                        End If
                    End If
                Next cd
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the property grid because the property is indexed by control. It is also the
        ''' class's default property, so provider(ctrl) reads or sets it.
        ''' </summary>
        <System.ComponentModel.Browsable(False)>
        Default Public Property Icon(forCont As Control) As Icon
            Get
                Dim retIcn As Icon
                Dim cDta As ControlData

                ' A control without an entry reports the current default icon even though no icon
                ' is displayed for it.
                cDta = GetControlData(forCont)
                If cDta Is Nothing Then
                    retIcn = Me._defIcon
                Else
                    retIcn = cDta.icon
                End If

                ' Assigning to the property name sets the getter's return value, just like Return;
                ' the IconAlignment and ErrorText getters do the same.
                Icon = retIcn
            End Get
            Set(ByVal values As Icon)
                ' Only controls already registered are changed. Setting an icon before ErrorText
                ' or IconAlignment has been set for that control does nothing, and the entry
                ' created later starts with the default icon.
                If Not forCont Is Nothing Then
                    Dim cDta As ControlData = GetControlData(forCont)

                    If Not cDta Is Nothing Then
                        ' With a Nothing icon, ManageIcon hides the PictureBox even when a message
                        ' exists.
                        If values Is Nothing Then
                            'no icon specified
                            cDta.icon = Nothing
                            cDta.iconBM = Nothing
                        ElseIf (values.Width = 16) AndAlso (values.Height = 16) Then
                            cDta.icon = values
                            cDta.iconBM = cDta.icon.ToBitmap
                        Else
                            Dim newSzeBM As Drawing.Bitmap = New Bitmap(16, 16)

                            Using grfx As Graphics = Graphics.FromImage(newSzeBM)
                                grfx.DrawIcon(values, New Rectangle(0, 0, 16, 16))
                            End Using
                            cDta.iconBM = newSzeBM
                            cDta.icon = IconFromBitmap(newSzeBM)
                        End If

                        ' Passing the current message as the old one means an icon change restarts
                        ' blinking only under AlwaysBlink.
                        ManageIcon(forCont, cDta, cDta.message)
                    End If
                End If
            End Set
        End Property

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets or sets the location where the icon should be displayed in relation 
        ''' to the associated control.
        ''' </summary>
        '''-----------------------------------------------------------------------------
        Public Property IconAlignment(forCont As Control) As ErrorIconAlignment
            Get
                Dim algn As ErrorIconAlignment
                Dim cDta As ControlData

                cDta = GetControlData(forCont)
                If cDta Is Nothing Then
                    ' Matches the alignment a new ControlData starts with.
                    algn = ErrorIconAlignment.MiddleRight
                Else
                    algn = cDta.align
                End If

                IconAlignment = algn
            End Get
            Set(ByVal values As ErrorIconAlignment)
                ' Registers an unknown control and hooks its events, with an empty message so no
                ' icon appears. PositionIcon does nothing until a PictureBox exists.
                Dim cDta As ControlData = GetOrCreateControlData(forCont)

                cDta.align = values

                PositionIcon(forCont, cDta)
            End Set
        End Property

        '''-----------------------------------------------------------------------------
        ''' <summary>
        ''' Gets or set the error description string for the specified control.
        ''' Setting this to null turns off the error.
        ''' </summary>
        '''-----------------------------------------------------------------------------
        Public Property ErrorText(forCont As Control) As String
            Get
                Dim lGet As String
                Dim cDta As ControlData

                cDta = GetControlData(forCont)
                If cDta Is Nothing Then
                    ' An unregistered control reports an empty string, not Nothing.
                    lGet = String.Empty
                Else
                    lGet = cDta.message
                End If

                ErrorText = lGet
            End Get
            Set(ByVal values As String)
                ' The first call for a control registers it and hooks its events, even when the
                ' value is empty.
                Dim cDta As ControlData = GetOrCreateControlData(forCont)
                Dim oldms As String

                ' Blinker.Stop also makes the icon visible, so a new blink starts from a shown
                ' icon and a hide done later by ManageIcon is not undone.
                If Me.IsBlinking(forCont, cDta) Then cDta.blinker.Stop()

                ' The previous text lets BlinkIcon tell whether the error changed. Under
                ' BlinkIfDifferentError, setting "Required" again shows the icon without blinking,
                ' while changing it to "Too long" blinks.
                oldms = cDta.message
                cDta.message = values
                ManageIcon(forCont, cDta, oldms)
            End Set
        End Property

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' clear all error icon and executes a ErrorText = string.Empty for every icon
        ''' </summary>
        '''----------------------------------------------------------------------------------
        Public Sub Clear()
            For Each kvp As KeyValuePair(Of Control, ControlData) In Me._conts
                ' The key already exists, so the setter finds the entry and adds nothing to
                ' _conts, which keeps this enumeration valid. The setter also stops any blink and
                ' hides the icon.
                Me.ErrorText(kvp.Key) = String.Empty

                If kvp.Value.picBox Is Nothing = False Then
                    ' Detaching takes the PictureBox out of its parent's Controls before
                    ' ReleaseControlData disposes it.
                    kvp.Value.picBox.Parent = Nothing
                End If
                Me.ReleaseControlData(kvp.Key, kvp.Value)
            Next kvp

            ' After this, the next ErrorText or IconAlignment call creates a fresh entry and hooks
            ' the events again.
            Me._conts.Clear()
        End Sub

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' returns true if error icon for given control is blinking, else false
        ''' </summary>
        '''----------------------------------------------------------------------------------
        Protected ReadOnly Property IsBlinking(forCont As Control) As Boolean
            Get
                Dim res As Boolean = False
                ' A control without an entry is reported as not blinking.
                Dim cd As ControlData = Me.GetControlData(forCont)

                If cd Is Nothing = False Then
                    res = Me.IsBlinking(forCont, cd)
                End If

                Return res
            End Get
        End Property

        ''' <summary>
        ''' Reads the Blinker's own flag, which turns false when a timed blink ends, rather than the
        ''' PictureBox's visibility.
        ''' </summary>
        Private ReadOnly Property IsBlinking(forCont As Control, cd As ControlData) As Boolean
            Get
                Dim res As Boolean

                If cd Is Nothing Then
                    'there is no controldata -> can not be blinking
                    res = False
                ElseIf cd.blinker Is Nothing Then
                    'no blinker -> can not be blinking
                    res = False
                Else
                    'ask blinker...
                    res = cd.blinker.IsRunning
                End If

                Return res
            End Get
        End Property

#End Region

#Region "Implementation"

        Private Function GetControlData(forCont As Control) As ControlData
            Dim cdRes As ControlData = Nothing

            ' TryGetValue leaves cdRes as Nothing for unknown controls, and callers treat Nothing
            ' as "no entry".
            Me._conts.TryGetValue(forCont, cdRes)
            Return cdRes
        End Function

        Private Function GetOrCreateControlData(forCont As Control) As ControlData
            Dim cdRes As ControlData = Nothing

            If Me._conts.TryGetValue(forCont, cdRes) = False Then
                ' New entries share the provider's current default icon and bitmap references. The
                ' DefaultIcon setter relies on that shared identity.
                cdRes = New ControlData() With {.icon = Me._defIcon, .iconBM = Me._defIconBM}

                Me._conts.Add(forCont, cdRes)
                ' Handlers are hooked only when an entry is added, so each control is subscribed
                ' once. RemoveControlHandlers in ReleaseControlData undoes this.
                Me.AddControlHandlers(forCont)
            End If

            Return cdRes
        End Function

        ''' <summary>
        ''' Frees a native icon handle, such as the one Bitmap.GetHicon creates.
        ''' </summary>
        <DllImport("user32.dll")>
        Private Shared Function DestroyIcon(hIcon As IntPtr) As Boolean
        End Function

        Private Shared Function IconFromBitmap(bm As Drawing.Bitmap) As Drawing.Icon
            ' Icon.FromHandle does not take ownership of this handle. The Clone makes an
            ' independent icon, so the handle can be destroyed in Finally without affecting the
            ' returned icon.
            Dim hIcn As IntPtr = bm.GetHicon
            Try
                Using tmpIcn As Drawing.Icon = Drawing.Icon.FromHandle(hIcn)
                    Return CType(tmpIcn.Clone(), Drawing.Icon)
                End Using
            Finally
                ' The handle is a native icon only on Windows; elsewhere (Mono) user32 has no
                ' DestroyIcon and the temporary icon's own bitmap holds the image.
                If Environment.OSVersion.Platform = PlatformID.Win32NT Then DestroyIcon(hIcn)
            End Try
        End Function

        Private Sub ReleaseControlData(forCont As Control, cd As ControlData)
            Me.RemoveControlHandlers(forCont)
            ' Disposes the timer before the PictureBox it toggles.
            If cd.blinker IsNot Nothing Then cd.blinker.Dispose()
            If cd.picBox IsNot Nothing Then cd.picBox.Dispose()
        End Sub

        Private Sub ManageAllIcons()
            For Each item As KeyValuePair(Of Control, ControlData) In Me._conts
                ManageIcon(item.Key, item.Value, item.Value.message)
            Next item
        End Sub

        'creates the error icon PictureBox control &
        Private Sub ManageIcon(forCont As Control, data As ControlData, oldMsg As String)
            ' An entry with no PictureBox and an empty message is skipped, so clearing text never
            ' creates a box. Once a box exists, every call updates it, hiding it if needed.
            If Not data Is Nothing _
                    AndAlso (data.picBox Is Nothing = False OrElse Not String.IsNullOrEmpty(data.message)) Then
                ' Created once per entry and disposed only in ReleaseControlData.
                If data.picBox Is Nothing Then
                    ' The icon is a sibling placed in the parent's coordinates; without a parent it
                    ' is attached once the control gets one.
                    data.picBox = New PictureBox() With {.Parent = forCont.Parent, .BackColor = Color.Transparent}
                    If forCont.Parent IsNot Nothing Then forCont.Parent.Controls.Add(data.picBox)
                End If

                ' Refreshed on every call, so a changed icon is already in place even while the
                ' box is hidden.
                data.picBox.Image = data.iconBM

                ' Hides the icon when there is no icon, the control is not visible or the message
                ' is empty; this is how ErrorText = "" or Nothing turns an error off.
                ' Control.Visible is also false while any parent is hidden.
                If data.icon Is Nothing OrElse Not forCont.Visible OrElse String.IsNullOrEmpty(data.message) Then
                    If Me.IsBlinking(forCont, data) Then data.blinker.Stop()
                    'hide icon
                    data.picBox.Visible = False
                Else
                    ' Positions the box before sizing it; PositionIcon uses the icon's size, not
                    ' the PictureBox's.
                    PositionIcon(forCont, data)

                    ' After normalization the icon is 16x16, so the box is 16x16.
                    data.picBox.Size = data.icon.Size

                    data.picBox.Visible = True
                    ' Brings the icon in front of any sibling that overlaps its spot.
                    data.picBox.BringToFront()

                    ' Set each time the icon is shown, so a changed message reaches whichever
                    ' tooltip is current.
                    Me.sttMain.SetToolTip(data.picBox, data.message)

                    ' VB's string <> treats Nothing and "" as equal, so going from Nothing to ""
                    ' is not a change, while going from "" to "x" is.
                    BlinkIcon(data, oldMsg <> data.message)
                End If
            End If
        End Sub

        '''----------------------------------------------------------------------------------
        ''' <summary>
        ''' Controls the blinking process for this controldata object based on current
        ''' blink style and current rate
        ''' </summary>
        ''' <param name="data">controldata to be considered when blinking icon</param>
        ''' <param name="errChnged">indicating whether error changed before calling this</param>
        '''----------------------------------------------------------------------------------
        Private Sub BlinkIcon(data As ControlData, errChnged As Boolean)
            ' NeverBlink never blinks, AlwaysBlink blinks whenever the icon is shown, and
            ' BlinkIfDifferentError blinks only when the text changed.
            If Me._blinkStyle <> ErrorBlinkStyle.NeverBlink _
                    AndAlso (Me._blinkStyle = ErrorBlinkStyle.AlwaysBlink OrElse errChnged) Then
                If data.blinker Is Nothing Then
                    ' Created lazily and bound to this entry's PictureBox for the entry's
                    ' lifetime.
                    data.blinker = New Blinker(data.picBox)
                End If

                ' Restarts the run using the default 2000 ms duration; with the default 250 ms
                ' rate, that gives about eight ticks.
                data.blinker.DoBlinking(Me._blinkRate)
            End If
        End Sub

        Private Sub PositionIcon(forCont As Control, data As ControlData)
            ' Does nothing until the entry has both an icon and a PictureBox.
            If Not data Is Nothing AndAlso Not data.picBox Is Nothing AndAlso Not data.icon Is Nothing Then
                Dim yPos As Integer = 0
                Dim xPos As Integer = 0

                ' Sets the top edge. For MiddleRight with Top 10, Height 21 and a 16-pixel icon:
                ' 10 + CInt(10.5 - 8) = 10 + 2 = 12, since CInt rounds 2.5 to the even 2.
                Select Case data.align
                    Case ErrorIconAlignment.TopLeft, ErrorIconAlignment.TopRight
                        yPos = forCont.Top
                    Case ErrorIconAlignment.MiddleLeft, ErrorIconAlignment.MiddleRight
                        yPos = forCont.Top + CInt(forCont.Height / 2 - data.icon.Height / 2)
                    Case ErrorIconAlignment.BottomLeft, ErrorIconAlignment.BottomRight
                        yPos = forCont.Bottom - data.icon.Height
                End Select

                ' Leaves a 6-pixel gap. For left alignment with Left 100 and icon width 16, x =
                ' 100 - 6 - 16 = 78; for right alignment, x = Right + 6.
                Select Case data.align
                    Case ErrorIconAlignment.TopLeft, ErrorIconAlignment.MiddleLeft, ErrorIconAlignment.BottomLeft
                        xPos = forCont.Left - 6 - data.icon.Width
                    Case ErrorIconAlignment.TopRight, ErrorIconAlignment.MiddleRight, ErrorIconAlignment.BottomRight
                        xPos = forCont.Right + 6
                End Select

                ' The coordinates are in the control's parent, because the box is a sibling of the
                ' control.
                data.picBox.Location = New Point(xPos, yPos)
            End If
        End Sub

        ''' <summary>
        ''' Used by the Move and Resize handlers; ignores controls that have no entry.
        ''' </summary>
        Private Sub PositionIcon(forCont As Control)
            Dim cdta As ControlData = GetControlData(forCont)

            If Not cdta Is Nothing Then PositionIcon(forCont, cdta)
        End Sub

        Private Sub AddControlHandlers(toCont As Control)
            ' Move and Resize reposition the icon, ParentChanged moves it into the new parent, and
            ' VisibleChanged runs ManageIcon again.
            AddHandler toCont.Move, AddressOf control_Move
            AddHandler toCont.Resize, AddressOf control_Resize
            AddHandler toCont.ParentChanged, AddressOf control_ParentChanged
            AddHandler toCont.VisibleChanged, AddressOf control_VisibleChanged
        End Sub

        Private Sub RemoveControlHandlers(fromCont As Control)
            ' RemoveHandler with the same method on the same instance matches the delegates added
            ' in AddControlHandlers.
            RemoveHandler fromCont.Move, AddressOf control_Move
            RemoveHandler fromCont.Resize, AddressOf control_Resize
            RemoveHandler fromCont.ParentChanged, AddressOf control_ParentChanged
            RemoveHandler fromCont.VisibleChanged, AddressOf control_VisibleChanged
        End Sub

        Private Sub control_Move(sender As Object, e As EventArgs)
            'adjust icon position
            PositionIcon(CType(sender, Control))
        End Sub

        ''' <summary>
        ''' Resizing changes Right, Bottom and Height, which the right, middle and bottom alignments
        ''' depend on.
        ''' </summary>
        Private Sub control_Resize(sender As Object, e As EventArgs)
            'adj. pos
            PositionIcon(CType(sender, Control))
        End Sub

        Private Sub control_ParentChanged(sender As Object, e As EventArgs)
            'adj. parent
            Dim cont As Control = CType(sender, Control)
            Dim cdta As ControlData = Me.GetControlData(cont)

            If Not cdta Is Nothing AndAlso Not cdta.picBox Is Nothing Then
                ' Moves the box into the control's new parent, or detaches it when that parent is
                ' Nothing, then repositions it, because its coordinates are relative to that
                ' parent.
                cdta.picBox.Parent = cont.Parent
                If cont.Parent IsNot Nothing Then cont.Parent.Controls.Add(cdta.picBox)
                cdta.picBox.BackColor = Color.Transparent

                PositionIcon(cont, cdta)
            End If
        End Sub

        Private Sub control_VisibleChanged(sender As Object, e As EventArgs)
            'adj. visibility
            Dim cont As Control = CType(sender, Control)
            Dim cdta As ControlData = Me.GetControlData(cont)

            If Not cdta Is Nothing Then
                ' Passes the current message as the old one, so a visibility change never counts
                ' as a new error; it restarts blinking only under AlwaysBlink.
                Me.ManageIcon(cont, cdta, cdta.message)
            End If
        End Sub

#End Region

#Region "class ControlData"

        ''' <summary>
        ''' Mutable per-control state shared by reference between the dictionary and every method
        ''' that changes it.
        ''' </summary>
        Private Class ControlData

            Public align As ErrorIconAlignment = ErrorIconAlignment.MiddleRight
            Public message As String = String.Empty 'use empty string and not nothing so user doesn't get default icon automatically
            Public icon As Drawing.Icon
            Public iconBM As Drawing.Bitmap
            Public picBox As PictureBox = Nothing
            Public blinker As Blinker = Nothing

            Public Sub New()
            End Sub

        End Class 'ControlData

#End Region

#Region "class Blinker"

        ''' <summary>
        ''' A Forms Timer, so ticks run on the UI thread and can change Visible directly. Start and
        ''' Stop are Shadows, not Overrides, so only calls made through a Blinker reference, as all
        ''' calls here are, update _running.
        ''' </summary>
        Private Class Blinker
            Inherits System.Windows.Forms.Timer

            ''' <summary>
            ''' The start of the current run, compared against _blinkTm on each tick.
            ''' </summary>
            Private _tkStrt As DateTime

            Private _blinkTm As Integer 'time to blink in milliseconds
            Private ReadOnly _toBlink As PictureBox 'the pictureBox to be blinked
            Private _running As Boolean = False

            Public ReadOnly Property IsRunning() As Boolean
                Get
                    Return Me._running
                End Get
            End Property

            Public Shadows Sub Start()
                Me._running = True
                MyBase.Start()
            End Sub

            Public Shadows Sub [Stop]()
                ' Stopping always leaves the icon visible, so a blink cut off mid-cycle never
                ' leaves it hidden.
                Me._toBlink.Visible = True
                Me._running = False

                MyBase.Stop()
            End Sub

            Public Sub DoBlinking(blinkRate As Integer, Optional blinkTm As Integer = 2000)
                ' Stops first, so calling this during a run restarts both the timing and the
                ' interval.
                Me.Stop()

                'set the new config
                Me.Interval = blinkRate
                Me._blinkTm = blinkTm

                'start blinking
                Me._tkStrt = DateTime.Now
                Me.Start()
            End Sub

            Protected Overrides Sub OnTick(e As EventArgs)
                MyBase.OnTick(e)

                ' With a 250 ms rate and 2000 ms duration, the ticks at roughly 250 to 1750 ms
                ' toggle seven times, and the tick at or after 2000 ms shows the icon and stops.
                ' The timings are approximate, because Forms timers are not exact.
                If (DateTime.Now - Me._tkStrt).TotalMilliseconds >= Me._blinkTm Then
                    'safety measurement used to prevent endless blinking
                    Me._toBlink.Visible = True
                    Me.Stop()
                Else
                    Me._toBlink.Visible = Not Me._toBlink.Visible
                End If
            End Sub

            ''' <summary>
            ''' The PictureBox is fixed here and never replaced, since the field is ReadOnly.
            ''' </summary>
            Public Sub New(forPB As PictureBox)
                Me._toBlink = forPB
            End Sub

        End Class

#End Region

    End Class

#End Region

End Namespace
