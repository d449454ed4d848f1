' Shows one complex option as a group box holding a realization combo box, a selection check box
' and a color button, and forwards their selection and mouse activity as events raised by this
' control. The constructor binds the option to the inner group box and color button, then fills
' the combo box through Reload. When the option reports taboo-list changes or invalidated
' realizations, the handlers only set a flag. The next Application.Idle pass reloads once and
' tries to keep the same realization selected. Disposal unhooks the idle handler and detaches the
' option from the child controls.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports Common.Events
Imports Common.Identified
Imports Common.Identified.GUI


Partial Public Class ucDesignOptionSelectorControl

#Region "Events"

    ''' <summary>
    ''' Raised whenever the combo box's selected value changes, including changes made by Reload
    ''' when it rebinds and reselects.
    ''' </summary>
    Public Event ChangedSelectedRealization As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    Public Event SelectCheckBoxCheckChanged As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    Public Event SelectorDoubleClick As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    ''' <summary>
    ''' The mouse enter, leave and hover events are raised for the group box and for each of its
    ''' three child controls, so moving between children raises a leave and enter pair.
    ''' </summary>
    Public Event SelectorMouseEnter As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    Public Event SelectorMouseHover As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    Public Event SelectorMouseLeave As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, EventArgs)

    Public Event SelectorMouseUp As Common.Events.UtilFuncs.EventHandler(Of ucDesignOptionSelectorControl, MouseEventArgs)

#End Region 'Events

#Region "Properties"

    ''' <summary>
    ''' Declared WithEvents so the taboo and invalidation handlers below receive the option's events
    ''' until the field is cleared on disposal.
    ''' </summary>
    Protected WithEvents myDO As IComplexOption

    ''' <summary>
    ''' Set by option events and consumed by application_Idle, so several changes between idle
    ''' passes cause only one reload.
    ''' </summary>
    Private _needsReload As Boolean = False

    Private _allowSelection As Boolean = True
    ''' <summary>
    ''' Turning selection off disables the combo box and the color button, while the check box stays
    ''' usable.
    ''' </summary>
    Public Property AllowSelection As Boolean
        Get
            Return _allowSelection
        End Get
        Set(value As Boolean)
            _allowSelection = value
            comboRealizationSelector.Enabled = value
            btnChooseColor.Enabled = value
        End Set
    End Property

    Public ReadOnly Property DesignOption As IComplexOption
        Get
            Return myDO
        End Get
    End Property

    ''' <summary>
    ''' Requires myDO to be set, since it enumerates the option directly.
    ''' </summary>
    Public Sub Reload()
        ' Captured before the rebinding, because replacing the DataSource changes what
        ' SelectedItem returns.
        Dim previouslySelected As IComplexOptionRealization = TryCast(comboRealizationSelector.SelectedItem, IComplexOptionRealization)

        Dim newReals As List(Of IComplexOptionRealization) = myDO.Enumerate(False).ToList()

        comboRealizationSelector.DataSource = newReals

        SetInitialSelection(newReals, previouslySelected)
    End Sub

    Public ReadOnly Property CurrentRealization As IComplexOptionRealization
        Get
            Return TryCast(comboRealizationSelector.SelectedItem, IComplexOptionRealization)
        End Get
    End Property

    Public Property SelectionChecked As Boolean
        Get
            Return ckbSelected.Checked
        End Get
        Set(value As Boolean)
            ckbSelected.Checked = value
        End Set
    End Property

#End Region 'Properties

#Region "Functions"

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' Application.Idle is a shared event, so this subscription keeps the control referenced
        ' until the Disposed handler removes it.
        AddHandler Application.Idle, AddressOf application_Idle

        ' Keeps the combo box above its siblings in the z-order.
        comboRealizationSelector.BringToFront()

        gbMain.StringIdentified = myDO
        ' Changing the check state here raises SelectCheckBoxCheckChanged through
        ' ckbSelected_CheckedChanged.
        ckbSelected.Checked = True
    End Sub

    Private Sub application_Idle(sender As Object, args As EventArgs)
        ' Skipped in the designer so the option is not enumerated there, and the flag stays set
        ' until a reload actually runs.
        If Not DesignMode AndAlso _needsReload Then
            Reload()
            _needsReload = False
        End If
    End Sub

    ''' <summary>
    ''' Restores selection by IndexInName rather than by object identity, because Reload builds a
    ''' new list of realizations. A negative index stands for the empty realization, and a
    ''' non-negative one is searched for by number. With no previous item, the first realization
    ''' whose StringID does not end with "Empty Realization" is chosen. If every entry is empty, the
    ''' first entry is chosen, or Nothing for an empty list.
    ''' </summary>
    Private Sub SetInitialSelection(reals As IList(Of IComplexOptionRealization), prevSel As IComplexOptionRealization)
        If prevSel IsNot Nothing Then
            Dim prevTrialNum As Integer = prevSel.IndexInName
            If prevTrialNum < 0 Then
                SelectEmptyRealization(reals)
                Exit Sub
            ElseIf prevTrialNum >= 0 Then
                SelectRealizationWithIntInName(reals, prevTrialNum)
                Exit Sub
            End If
        End If
        ' when we get here, there was no previous selection
        ' we will try to select a non-empty realization (Trial_xxx)
        Dim nonEmptySelected As Boolean = SelectNonEmptyRealization(reals)
        If Not nonEmptySelected Then
            ' if no non-empty realizations to select, just select first
            comboRealizationSelector.SelectedItem = reals.FirstOrDefault()
        End If
    End Sub

    ''' <summary>
    ''' If no entry matches, the selection is left as the rebinding set it. With an empty list, gtci
    ''' is -1 and neither loop runs.
    ''' </summary>
    Private Sub SelectRealizationWithIntInName(reals As IList(Of IComplexOptionRealization), nameInt As Integer)
        'selects the realization whose IndexInName equals the int in the parameter

        ' check upper bound
        Dim gtci As Integer = Math.Min(nameInt + 1, reals.Count - 1)

        ' search downward from gtci to the first index
        For i = gtci To 0 Step -1
            ' Example: nameInt 3 with 10 entries gives gtci 4. The search checks indexes 4, 3, 2,
            ' 1 and 0, then 5 through 9. When items are ordered by number, the match is usually
            ' found near the start.
            If reals(i).IndexInName = nameInt Then
                comboRealizationSelector.SelectedItem = reals(i)
                Exit Sub
            End If
        Next

        ' now we know not found between gtci and 0:
        For i = gtci + 1 To reals.Count - 1
            If reals(i).IndexInName = nameInt Then
                comboRealizationSelector.SelectedItem = reals(i)
                Exit Sub
            End If
        Next
    End Sub

    Private Function SelectNonEmptyRealization(reals As IEnumerable(Of IComplexOptionRealization)) As Boolean
        For Each r As IComplexOptionRealization In reals
            ' The empty realization is recognised only by this StringID suffix, in the same way as
            ' in SelectEmptyRealization.
            If Not r.StringID.EndsWith("Empty Realization") Then
                comboRealizationSelector.SelectedItem = r
                Return True
            End If
        Next
        Return False
    End Function

    Private Function SelectEmptyRealization(reals As IEnumerable(Of IComplexOptionRealization)) As Boolean
        For Each r As IComplexOptionRealization In reals
            If r.StringID.EndsWith("Empty Realization") Then
                comboRealizationSelector.SelectedItem = r
                Return True
            End If
        Next
        Return False
    End Function

    Private Sub ucDesignOptionSelectorControl_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed

        ' Without this, the shared Idle event would keep calling into the disposed control.
        RemoveHandler Application.Idle, AddressOf application_Idle

        ' release the DO
        gbMain.DesignOption = Nothing
        ' Clearing the WithEvents fields in the children detaches their ChangedColor handlers from
        ' the option.
        btnChooseColor.DesignOption = Nothing
        myDO = Nothing

    End Sub

    Private Sub cbRealizationSelector_SelectedValueChanged(sender As Object, e As EventArgs) Handles comboRealizationSelector.SelectedValueChanged
        RaiseEvent ChangedSelectedRealization(Me, EventArgs.Empty)
    End Sub

    Private Sub ckbSelected_CheckedChanged(sender As Object, e As EventArgs) Handles ckbSelected.CheckedChanged
        RaiseEvent SelectCheckBoxCheckChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub gbMain_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles gbMain.MouseDoubleClick
        RaiseEvent SelectorDoubleClick(Me, EventArgs.Empty)
    End Sub

    Private Sub gbMain_MouseEnter(sender As Object, e As EventArgs) Handles gbMain.MouseEnter, btnChooseColor.MouseEnter, ckbSelected.MouseEnter, comboRealizationSelector.MouseEnter
        RaiseEvent SelectorMouseEnter(Me, EventArgs.Empty)
    End Sub

    Private Sub gbMain_MouseLeave(sender As Object, e As EventArgs) Handles gbMain.MouseLeave, btnChooseColor.MouseLeave, ckbSelected.MouseLeave, comboRealizationSelector.MouseLeave
        RaiseEvent SelectorMouseLeave(Me, EventArgs.Empty)
    End Sub

    Private Sub gbMain_MouseHover(sender As Object, e As EventArgs) Handles gbMain.MouseHover, btnChooseColor.MouseHover, ckbSelected.MouseHover, comboRealizationSelector.MouseHover
        RaiseEvent SelectorMouseHover(Me, EventArgs.Empty)
    End Sub

    Private Sub comboRealizationSelector_MouseUp(sender As Object, e As MouseEventArgs) Handles comboRealizationSelector.MouseUp
        RaiseEvent SelectorMouseUp(Me, e)
    End Sub

    ''' <summary>
    ''' The taboo and invalidation handlers only mark the list stale, and the rebuild is deferred to
    ''' the idle handler.
    ''' </summary>
    Private Sub myMDO_AddedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDO.AddedTabooRealization
        _needsReload = True
    End Sub

    Private Sub myMDO_PreviousRealizationsInvalidated(sender As IComplexOption, args As UndoPackEventArgs) Handles myDO.PreviousRealizationsInvalidated
        _needsReload = True
    End Sub

    Private Sub myMDO_RemovedTabooRealization(sender As IComplexOption, args As ModifiedListWithUndoEventArgs(Of String)) Handles myDO.RemovedTabooRealization
        _needsReload = True
    End Sub

    Private Sub btnChooseColor_Click(sender As Object, e As EventArgs) Handles btnChooseColor.Click
        Using myColorDialog As New ColorDialog()
            ' The dialog opens on the option's current color, and the option is changed only on
            ' OK. The child controls repaint through their ChangedColor handlers when the option
            ' raises that event.
            myColorDialog.Color = myDO.Color
            myColorDialog.AnyColor = True
            myColorDialog.AllowFullOpen = True
            myColorDialog.FullOpen = True
            If myColorDialog.ShowDialog() = DialogResult.OK Then
                myDO.Color = myColorDialog.Color
            End If
        End Using
    End Sub

    ''' <summary>
    ''' InitializeComponent must run first, because the child controls it creates are used
    ''' immediately afterwards. forDO must not be Nothing, since Reload enumerates it.
    ''' </summary>
    Public Sub New(forDO As IComplexOption, Optional allowSelect As Boolean = True)
        InitializeComponent()

        myDO = forDO
        gbMain.DesignOption = myDO
        btnChooseColor.DesignOption = myDO

        ' Applied after InitializeComponent, because the setter touches the combo box and the
        ' color button.
        AllowSelection = allowSelect

        Reload()
    End Sub

#End Region 'Functions

#Region "Classes"

    ''' <summary>
    ''' Paints the option's color behind the group box contents as a horizontal gradient that fades
    ''' into the back color.
    ''' </summary>
    Protected Friend Class CDOGroupBox
        Inherits StringIDBoundGroupBox

        Private WithEvents myDO As IComplexOption
        Public Property DesignOption As IComplexOption
            Get
                Return myDO
            End Get
            Set(value As IComplexOption)
                myDO = value
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing, the empty Color, when no option is attached, and OnPaint then skips the
        ''' fill.
        ''' </summary>
        Public ReadOnly Property Color As Color
            Get
                If myDO IsNot Nothing Then
                    Return myDO.Color
                End If
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)

            If Color <> Nothing Then
                ' The fill area is stretched two pixels upward and is drawn after the base
                ' painting, so it covers what the base class drew there.
                Dim fillRect As Rectangle = DisplayRectangle
                fillRect.Height += 2
                fillRect.Location = New Point(fillRect.X, fillRect.Y - 2)

                Using myBrush As New LinearGradientBrush(fillRect, Me.Color, Me.BackColor, 0)
                    e.Graphics.FillRectangle(myBrush, fillRect)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Repaints so the gradient follows the option's new color.
        ''' </summary>
        Private Sub myMDO_ChangedColor(sender As IComplexOption, args As ModifiedValueWithUndoEventArgs(Of Color)) Handles myDO.ChangedColor
            Invalidate()
        End Sub

        Public Sub New(desOpt As IComplexOption)
            Me.myDO = desOpt
        End Sub

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Button that shows the option's color as a gradient inset inside its face.
    ''' </summary>
    Protected Friend Class ColorSelectorButton
        Inherits Button

        Private WithEvents myDO As IComplexOption
        Public Property DesignOption As IComplexOption
            Get
                Return myDO
            End Get
            Set(value As IComplexOption)
                myDO = value
            End Set
        End Property

        Public ReadOnly Property Color As Color
            Get
                If myDO IsNot Nothing Then
                    Return myDO.Color
                End If
                Return Nothing
            End Get
        End Property

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)

            If Color <> Nothing Then
                Dim fillRect As Rectangle = ClientRectangle
                ' The 3-pixel inset on every side keeps the button's own border visible around the
                ' fill.
                fillRect.Inflate(-3, -3)

                Using myBrush As New LinearGradientBrush(fillRect, Me.Color, Me.BackColor, 0)
                    e.Graphics.FillRectangle(myBrush, fillRect)
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Repaints so the swatch follows the option's new color.
        ''' </summary>
        Private Sub myMDO_ChangedColor(sender As IComplexOption, args As ModifiedValueWithUndoEventArgs(Of Color)) Handles myDO.ChangedColor
            Invalidate()
        End Sub

        Public Sub New(desOpt As IComplexOption)
            Me.myDO = desOpt
        End Sub

        Public Sub New()

        End Sub
    End Class

#End Region 'Classes

End Class
