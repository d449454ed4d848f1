Imports System.Windows.Forms
Imports System.Drawing

Imports Common.Exceptions
Imports Common.Windows

Namespace GUI.Util
''' <summary>
''' A bunch of common functions used for
''' modifying and working with System.Windows.Forms
''' components
''' </summary>
Public NotInheritable Class UtilFuncs

    ''' <summary>
    ''' Undocumented function from user32.dll which returns a pointer to the
    ''' Control which currently has the focus.
    ''' </summary>
    ''' <returns></returns>
    Public Declare Function GetFocus Lib "user32" () As IntPtr

    ''' <summary>
    ''' Adds a KeyUp event handler to your input
    ''' control which, in response to an [ESC] press, binds its 'Text' field to the property (out member)
    ''' of the underlying data object. 
    ''' </summary>
    ''' <param name="sender">Should be a TextBox</param>
    ''' <param name="e"></param>
    ''' <remarks>Will throw an exception if sender is not a TextBox</remarks>
    Public Shared Sub boundTextBox_KeyUp_EscapeRevert(ByVal sender As Object, ByVal e As KeyEventArgs)

        ' Only Escape reverts the field. The sender type is checked only inside this branch, so a
        ' wrong sender goes unnoticed until Escape is pressed.
        If (e.KeyCode = Keys.Escape) Then
            ' ESCAPE is pressed, revert
            Dim tb As TextBox = TryCast(sender, TextBox)
            ' TryCast gives Nothing for a wrong type. This check throws before that Nothing can
            ' reach RevertBoundTextField.
            If (Not TypeOf sender Is TextBox) Then
                Throw New ApplicationError("The sender argument to the boundTextBox_KeyUp_EscapeRevert method must be a TextBox. Received a """ + sender.GetType().Name + """.")
            End If

            ' Revert to stored
            UtilFuncs.RevertBoundTextField(tb, "Text")

        End If


    End Sub

    ''' <summary>
    ''' When sent to a TextBox's Validated event, will reload the contents
    ''' of the underlying data object display the same contents in the textbox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub boundTextBox_Validated_Revert(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Reload stored info into BB form
        Dim tb As TextBox = TryCast(sender, TextBox)
        ' This runs after every successful validation, not only on Escape, so the box always ends
        ' up showing the value the data source holds.
        If (TypeOf sender Is TextBox) Then
            UtilFuncs.RevertBoundTextField(tb, "Text")
        Else
            Throw New ApplicationError("The sender argument to the boundTextBox_Validated_Revert method must be a TextBox.  Received a """ + sender.GetType().Name + """.")
        End If

    End Sub

    ''' <summary>
    ''' Adds a KeyUp event handler to your input
    ''' control which, in response to an [ESC] press, binds its 'Value' field to the property (out member)
    ''' of the underlying data object. 
    ''' </summary>
    ''' <param name="sender">Should be a DateTimePicker</param>
    ''' <param name="e"></param>
    ''' <remarks>Will throw an exception if sender is not a DateTimePicker</remarks>
    Public Shared Sub boundDateTimePicker_KeyUp_EscapeRevert(ByVal sender As Object, ByVal e As KeyEventArgs)

        If (e.KeyCode = Keys.Escape) Then
            ' ESCAPE is pressed, revert
            Dim dtp As DateTimePicker = TryCast(sender, DateTimePicker)
            If (Not TypeOf sender Is DateTimePicker) Then
                Throw New ApplicationError("The sender argument to the boundDatTimePicker_KeyUp method must be a DateTimePicker.  Received a """ + sender.GetType().Name + """.")
            End If

            ' Revert to stored
            RevertBoundDateTimePicker(dtp, "Value")

        End If

    End Sub

    ''' <summary>
    ''' When sent to a DateTimePicker's Validated event, will reload the contents
    ''' of the underlying data object and display the same contents in the DateTimePicker.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub boundDateTimePicker_Validated_Revert(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Reload stored info into BB form
        Dim dtp As DateTimePicker = TryCast(sender, DateTimePicker)
        ' As with the TextBox handler, every validation reloads the bound Value from the data
        ' source.
        If (Not TypeOf sender Is DateTimePicker) Then
            Throw New ApplicationError("The sender argument to the boundDateTimePicker_Validated_Revert method must be a DateTimePicker.  Received a """ + sender.GetType().Name + """.")
        End If

        ' Revert to stored
        RevertBoundDateTimePicker(dtp, "Value")

    End Sub


    ''' <summary>
    ''' Adds a KeyUp event handler to your input
    ''' control which, in response to an [ESC] press, binds its 'SelectedItem' field to the property (out member)
    ''' of the underlying data object. 
    ''' </summary>
    ''' <param name="sender">Should be a ComboBox</param>
    ''' <param name="e"></param>
    ''' <remarks>Will throw an exception if sender is not a ComboBox</remarks>
    Public Shared Sub boundComboBox_KeyUp_EscapeRevert(ByVal sender As Object, ByVal e As KeyEventArgs)

        If (e.KeyCode = Keys.Escape) Then
            ' ESCAPE is pressed, revert
            Dim cbx As ComboBox = TryCast(sender, ComboBox)
            If (Not TypeOf sender Is ComboBox) Then
                Throw New ApplicationError("The sender argument to the boundComboBox_KeyUp_EscapeRevert method must be a ComboBox.  Received a """ + sender.GetType().Name + """.")
            End If

            ' Revert to stored
            RevertBoundComboBox(cbx, "SelectedItem")

        End If

    End Sub

    ''' <summary>
    ''' When sent to a ComboBox's Validated event, will reload the contents
    ''' of the underlying data object and display the same contents in the ComboBox.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub boundComboBox_Validated_Revert(ByVal sender As Object, ByVal e As System.EventArgs)

        ' Reload stored info into BB form
        Dim cbx As ComboBox = TryCast(sender, ComboBox)
        ' Every validation reloads SelectedItem from the data source.
        If (Not TypeOf sender Is ComboBox) Then
            Throw New ApplicationError("The sender argument to the boundComboBox_Validated_Revert method must be a ComboBox.  Received a """ + sender.GetType().Name + """.")
        End If

        ' Revert to stored
        RevertBoundComboBox(cbx, "SelectedItem")

    End Sub


    ''' <summary>
    ''' Resizes a control if (and only if) it is not currently of the given dimensions.
    ''' </summary>
    ''' <param name="c">Component to resize</param>
    ''' <param name="wdth">Desired width</param>
    ''' <param name="hght">Desired height</param>
    ''' <returns>true if resized, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function ResizeIf(ByVal c As Control, ByVal wdth As Integer, ByVal hght As Integer) As Boolean
        Return ResizeIf(c, New Size(wdth, hght))
    End Function

    ''' <summary>
    ''' Resizes a control if (and only if) it is not currently of the given dimensions.
    ''' </summary>
    ''' <param name="c">Component to resize</param>
    ''' <param name="sze">Desired size</param>
    ''' <returns>true if resized, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function ResizeIf(ByVal c As Control, ByVal sze As Size) As Boolean
        ' The return value tells callers whether the layout changed. For example, a 100x20 control
        ' asked for 100x20 returns False and is not touched.
        Dim resized As Boolean = (c.Height <> sze.Height OrElse c.Width <> sze.Width)
        If resized Then
            ' Change resizable component's size to preferred size
            c.Size = sze
        End If
        Return resized
    End Function

    ''' <summary>
    ''' Moves a control if (and only if) it is not already at the given location.
    ''' </summary>
    ''' <param name="c">Component to move</param>
    ''' <param name="top">Desired top</param>
    ''' <param name="left">Desired left</param>
    ''' <returns>true if moved, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function MoveIf(ByVal c As Control, ByVal top As Integer, ByVal left As Integer) As Boolean
        ' The arguments are top then left, but Point takes X (left) first, so they are swapped
        ' here. MoveIf(c, 10, 30) moves to X=30, Y=10.
        Return MoveIf(c, New Point(left, top))
    End Function

    ''' <summary>
    ''' Moves a control if (and only if) it is not already at the given location.
    ''' </summary>
    ''' <param name="c">Component to move</param>
    ''' <param name="loc">Desired location</param>
    ''' <returns>true if moved, false if not</returns>
    ''' <remarks></remarks>
    Public Shared Function MoveIf(ByVal c As Control, ByVal loc As Point) As Boolean
        Dim moved As Boolean = (c.Top <> loc.Y OrElse c.Left <> loc.X)
        If moved Then
            ' Move component to the desired location
            c.Location = loc
        End If
        Return moved
    End Function

    ''' <summary>
    ''' Returns the smaller Width and Height of the two given Sizes
    ''' </summary>
    ''' <param name="sz1"></param>
    ''' <param name="sz2"></param>
    ''' <returns>Size(Min(sz1.Width, sz2.Width), Min(sz1.Height, sz2.Height))</returns>
    ''' <remarks></remarks>
    Public Shared Function MinimumSize(ByVal sz1 As Size, ByVal sz2 As Size) As Size
        ' Width and height are taken separately, so the result may match neither input. (100,50)
        ' and (80,60) give (80,50).
        Return New Size(Math.Min(sz1.Width, sz2.Width), Math.Min(sz1.Height, sz2.Height))
    End Function

    ''' <summary>
    ''' Returns the Control of the application which currently holds the Focus.
    ''' If no control on the current thread has Focus, will return Nothing.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetFocusControl() As Control
        Dim c As Control = Nothing

        ' GetFocus only reports focus for windows on the calling thread's message queue. It
        ' returns IntPtr.Zero when none has focus.
        Dim ptr As IntPtr = UtilFuncs.GetFocus()
        If (Not IntPtr.Zero.Equals(ptr)) Then
            ' FromHandle returns Nothing for a handle that is not a WinForms control, so a focused
            ' native window also yields Nothing.
            c = Control.FromHandle(ptr)
        End If

        Return c
    End Function

    ''' <summary>
    ''' Returns the larger Width and Height of the two given Sizes
    ''' </summary>
    ''' <param name="sz1"></param>
    ''' <param name="sz2"></param>
    ''' <returns>Size(greater of sz1.Width or sz2.Width), (greater of sz1.Height or sz2.Height))</returns>
    ''' <remarks></remarks>
    Public Shared Function BoundingSize(ByVal sz1 As Size, ByVal sz2 As Size) As Size
        ' (100,50) and (80,60) give (100,60), the smallest size that holds both.
        Return New Size(Math.Max(sz1.Width, sz2.Width), Math.Max(sz1.Height, sz2.Height))
    End Function

    ''' <summary>
    ''' Safely disposes all the children from a Component and then clears that
    ''' child collection.
    ''' </summary>
    ''' <param name="c">Component to dispose of Children from</param>
    ''' <remarks></remarks>
    Public Shared Sub DisposeAllChildren(ByVal c As Control)
        ' The collection is copied to an array first, because disposing a child removes it from
        ' its parent's Controls and would break enumeration of the live collection.
        For Each child As Control In c.Controls.Cast(Of Control)().ToArray()
            child.Dispose()
        Next
        c.Controls.Clear()
    End Sub

    ''' <summary>
    ''' Applies the given anchor style to a Control
    ''' </summary>
    ''' <param name="c">Control which needs Anchor logic applied</param>
    ''' <param name="l">True if left side is "Anchored", False if not</param>
    ''' <param name="t">True if top side is "Anchored", False if not</param>
    ''' <param name="r">True if right side is "Anchored", False if not</param>
    ''' <param name="b">True if bottom side is "Anchored", False if not</param>
    ''' <returns>The anchor style which was applied to the control (after modification)</returns>
    ''' <remarks></remarks>
    Public Shared Function Anchor(ByVal c As Control, Optional ByVal l As Boolean = True, Optional ByVal t As Boolean = True, Optional ByVal r As Boolean = True, Optional ByVal b As Boolean = True) As AnchorStyles

        ' OR in Bit flags as requested
        Dim modded As AnchorStyles = AnchorStyles.None
        ' The defaults anchor all four sides, so the control stretches with its parent. All False
        ' gives AnchorStyles.None.
        If l Then
            modded = modded Or AnchorStyles.Left
        End If
        If t Then
            modded = modded Or AnchorStyles.Top
        End If
        If r Then
            modded = modded Or AnchorStyles.Right
        End If
        If b Then
            modded = modded Or AnchorStyles.Bottom
        End If

        ' Assign specified Anchor style to control
        c.Anchor = modded

        ' Return new AnchorStyle
        Return modded

    End Function


    ''' <summary>
    ''' Reloads all of the values from an underlying bound data object
    ''' into a component by way of a binding
    ''' </summary>
    ''' <param name="field">Field which is bound</param>
    ''' <param name="prop">Property which is bound to the data field.  Will be "Text" by default</param>
    ''' <remarks></remarks>
    Public Shared Sub RevertBoundTextField(ByVal [field] As TextBox, Optional ByVal prop As String = "Text")
        UtilFuncs.RevertBoundControl([field], prop)
    End Sub

    ''' <summary>
    ''' Reloads all of the values from an underlying bound data object
    ''' into a component by way of a binding
    ''' </summary>
    ''' <param name="box">ComboBox which is bound</param>
    ''' <param name="prop">Property which is bound to the data field.  Will be "SelectedItem" by default.</param>
    ''' <remarks></remarks>
    Public Shared Sub RevertBoundComboBox(ByVal box As ComboBox, Optional ByVal prop As String = "SelectedItem")
        UtilFuncs.RevertBoundControl(box, prop)
    End Sub

    ''' <summary>
    ''' Reloads all of the values from an underlying bound data object
    ''' into a component by way of a binding
    ''' </summary>
    ''' <param name="dtp">DateTimePicker which is bound.</param>
    ''' <param name="prop">Property which is bound to the data field.  Will be "Value" by default.</param>
    ''' <remarks></remarks>
    Public Shared Sub RevertBoundDateTimePicker(ByVal dtp As DateTimePicker, Optional ByVal prop As String = "Value")
        UtilFuncs.RevertBoundControl(dtp, prop)
    End Sub

    ''' <summary>
    ''' Reloads all of the values from an underlying bound data object
    ''' into a component by way of a binding
    ''' </summary>
    ''' <param name="cont">Control which contains a binding</param>
    ''' <param name="prop">Property which is bound to a underlying field</param>
    ''' <remarks></remarks>
    Public Shared Sub RevertBoundControl(ByVal cont As Control, ByVal prop As String)
        ' The indexer returns Nothing when prop is not bound, so an unbound control is left
        ' unchanged instead of throwing.
        Dim b As Binding = cont.DataBindings(prop)
        If (Not b Is Nothing) Then
            ' ReadValue pushes the data source value back into the control and discards the user's
            ' unsaved edit.
            b.ReadValue()
        End If
    End Sub


    ''' <summary>
    ''' Clears all DataBindings from all Children of a certain Control
    ''' </summary>
    ''' <param name="ofCont"></param>
    ''' <remarks></remarks>
    Public Shared Sub ClearAllBindings(ByVal ofCont As Control)
        ' The given control's own bindings are cleared as well as every descendant's. Recursion
        ' goes as deep as the control nesting.
        ofCont.DataBindings.Clear()
        For Each c As Control In ofCont.Controls
            ClearAllBindings(c)
        Next
    End Sub

    ''' <summary>
    ''' Paints a Control deeply (Children) to a Graphics buffer.
    ''' </summary>
    ''' <param name="g"></param>
    ''' <param name="cont"></param>
    ''' <remarks></remarks>
    Public Shared Sub PaintControl(ByVal g As Graphics, ByVal cont As Control, Optional ByVal paintClientArea As Boolean = True, Optional ByVal paintNonClientArea As Boolean = True, Optional ByVal paintChildren As Boolean = True)

        Const PRF_NONCLIENT As Integer = 2
        Const PRF_CLIENT As Integer = 4
        Const PRF_CHILDREN As Integer = 16

        Const WM_PRINT As Integer = 791

        ' The flags are separate bits, so adding them equals OR-ing them. All three True gives
        ' 4+2+16=22.
        Dim theWMPrintFrlgs As Integer = (If(paintClientArea, PRF_CLIENT, 0) + If(paintNonClientArea, PRF_NONCLIENT, 0) + If(paintChildren, PRF_CHILDREN, 0))
        ' The Graphics object must not draw while it holds the HDC, so it is released straight
        ' after the message.
        Dim hdc As IntPtr = g.GetHdc()
        ' Reading cont.Handle creates the window handle if it does not exist yet.
        API.SendMessage(cont.Handle, WM_PRINT, CInt(hdc), theWMPrintFrlgs)
        g.ReleaseHdc(hdc)

    End Sub

    ''' <summary>
    ''' Should never be instantiated as an instance of UtilFuncs.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub New()

    End Sub

End Class
End Namespace
