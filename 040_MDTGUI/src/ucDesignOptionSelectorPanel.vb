' Shows one ucDesignOptionSelectorControl for each design option of the assigned Microgrid,
' stacked with top docking, plus a tri-state checkbox that checks or unchecks them all. Assigning
' Microgrid moves the sort handler to the new option list and rebuilds every child through Reload.
' Added options wait in NeedsNewControls and get their control on the next application idle, while
' moved, sorted and removed options are handled at once. Child events are raised again as the
' panel's Option* events, carrying the child's design option. A right-click on a child opens a
' menu that starts a modal parameter study for that option.
Imports MDT.GUI.ucDesignOptionSelectorControl
Imports Common.Util
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Linq
Imports Common.Events
Imports Common.Collections
Imports Common.Entities.Entity
Imports Common.Identified.GUI
Partial Public Class ucDesignOptionSelectorPanel
#Region "Events"

	''' <summary>
	''' Each of these events is raised with the panel as sender and an OptionEventArgs built from
	''' the child control's DesignOption.
	''' </summary>
	Public Event OptionComboEntered(ByVal sender As Object, ByVal args As OptionEventArgs)
	Public Event OptionComboDoubleClicked(ByVal sender As Object, ByVal args As OptionEventArgs)
	Public Event OptionComboExited(ByVal sender As Object, ByVal args As OptionEventArgs)
	Public Event OptionComboHover(ByVal sender As Object, ByVal args As OptionEventArgs)
	Public Event OptionRealizationChanged(ByVal sender As Object, ByVal args As OptionEventArgs)
	Public Event OptionCheckBoxCheckChanged(ByVal sender As Object, ByVal args As OptionEventArgs)
	'This is specialized to handle the drawing of the invisible control onto the
	'visible field that represents the profile controls.  Basically, it draws the inner
	'control against its background, but leaves the visible border drawn outside of it.
	Private Class CDOGroupBox
		Inherits StringIDBoundGroupBox

		''' <summary>
		''' Auto-implemented and read-only, so it is set once in the constructor and fixed for the
		''' life of the box.
		''' </summary>
		Public ReadOnly Property HighlightColor As Color
		''' <summary>
		''' After the base paint, fills the display rectangle, moved up 2 pixels and made 2 taller,
		''' with a left-to-right gradient (angle 0) from HighlightColor to BackColor. For example,
		''' (3,16,100,50) becomes (3,14,100,52), so the bottom edge stays where it was.
		''' </summary>
		Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
			MyBase.OnPaint(e)
			Dim rect As Rectangle = Me.DisplayRectangle
			rect.Height = rect.Height + 2
			rect.Location = New Point(rect.X, rect.Y - 2)
			Using lgBrush As New LinearGradientBrush(rect, Me.HighlightColor, Me.BackColor, 0.0F)
				e.Graphics.FillRectangle(lgBrush, rect)
			End Using
		End Sub

		Public Sub New(ByVal innerBGColor As Color)
			Me._HighlightColor = innerBGColor
		End Sub
	End Class

#End Region

#Region "Properties"
	''' <summary>
	''' WithEvents means reassigning this field also moves the Handles subscriptions for
	''' AddedDesignOption, MovedDesignOption and RemovedDesignOption to the new value.
	''' </summary>
	Private WithEvents myMicrogrid As Microgrid = Nothing
	''' <summary>
	''' The palette is shared by all panels; 31 colors are added, so the capacity of 20 is only a
	''' starting size.
	''' </summary>
	Private Shared ReadOnly CDO_COLORS As List(Of Color) = New Common.Collections.List(Of Color)(20)

	Private WithEvents myWaterNet As WaterNetwork = Nothing

	''' <summary>
	''' Per-panel cursor into CDO_COLORS. It is incremented before it is read, so the first color
	''' handed out is index 1, and index 0 comes only after a wrap.
	''' </summary>
	Private _colorIndex As Integer = 0

	''' <summary>
	''' Holds at most one pending option; OnApplicationIdle builds its control and then clears it.
	''' </summary>
	Public Property NeedsNewControls As IComplexOption = Nothing
	''' <summary>
	''' Passed to each new child in MakeControls, and pushed to existing children by the
	''' AllowSelection setter.
	''' </summary>
	Private _allowSelection As Boolean = True
	''' <summary>
	''' The last context menu shown. It is disposed when a new one replaces it and when the panel is
	''' disposed.
	''' </summary>
	Private _optionMenu As ContextMenuStrip = Nothing

#End Region

#Region "Constructor"

	''' <summary>
	''' Runs once for the type before first use, so the palette is full before any panel hands out a
	''' color.
	''' </summary>
	Shared Sub New()
		CDO_COLORS.Add(Color.AliceBlue)
		CDO_COLORS.Add(Color.Aquamarine)
		CDO_COLORS.Add(Color.Beige)
		CDO_COLORS.Add(Color.Blue)
		CDO_COLORS.Add(Color.BlueViolet)
		CDO_COLORS.Add(Color.Brown)
		CDO_COLORS.Add(Color.CadetBlue)
		CDO_COLORS.Add(Color.Chartreuse)
		CDO_COLORS.Add(Color.CornflowerBlue)
		CDO_COLORS.Add(Color.Cyan)
		CDO_COLORS.Add(Color.DarkBlue)
		CDO_COLORS.Add(Color.DarkCyan)
		CDO_COLORS.Add(Color.DarkGoldenrod)
		CDO_COLORS.Add(Color.DarkGray)
		CDO_COLORS.Add(Color.DarkKhaki)
		CDO_COLORS.Add(Color.DarkMagenta)
		CDO_COLORS.Add(Color.DarkSlateGray)
		CDO_COLORS.Add(Color.DeepPink)
		CDO_COLORS.Add(Color.Green)
		CDO_COLORS.Add(Color.GreenYellow)
		CDO_COLORS.Add(Color.Indigo)
		CDO_COLORS.Add(Color.LightCoral)
		CDO_COLORS.Add(Color.Maroon)
		CDO_COLORS.Add(Color.Olive)
		CDO_COLORS.Add(Color.Orange)
		CDO_COLORS.Add(Color.Red)
		CDO_COLORS.Add(Color.RosyBrown)
		CDO_COLORS.Add(Color.SlateGray)
		CDO_COLORS.Add(Color.Teal)
		CDO_COLORS.Add(Color.Tomato)
		CDO_COLORS.Add(Color.YellowGreen)
	End Sub

	Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub
#End Region

#Region "Public Functions"


	''' <summary>
	''' The setter updates only children found for options in the current microgrid; options without
	''' a control are skipped.
	''' </summary>
	Public Property AllowSelection() As Boolean
		Get
			Return Me._allowSelection
		End Get
		Set(ByVal value As Boolean)
			Me._allowSelection = value
			If Me.myMicrogrid Is Nothing = False Then
				For i As Integer = 0 To Me.myMicrogrid.DesignOptions.Count - 1
					Dim cont As ucDesignOptionSelectorControl = Me.FindControl(Me.myMicrogrid.DesignOptions(i))
					If cont Is Nothing = False Then
						cont.AllowSelection = value
					End If
				Next
			End If
		End Set
	End Property
	Public Property Microgrid() As Microgrid
		Get
			Return myMicrogrid
		End Get
		Set(ByVal value As Microgrid)
			' Compared by reference, so assigning the same instance does nothing. The handlers
			' come off the old list before the field changes, then go onto the new list, and the
			' children are rebuilt last.
			If Not (value Is myMicrogrid) Then
				Me.RemoveAllDesignOptionHandlers()
				myMicrogrid = value
				Me.AddAllMGDesignOptionHandlers()
				Me.Reload()
			End If
		End Set
	End Property
	''' <summary>
	''' Handlers are detached first so controls about to be disposed no longer reach this panel.
	''' Clear also removes the designer's checkbox, which is why it is added back.
	''' </summary>
	Public Sub Reload()
		Me.RemoveAllControlHandlers()
		Dim oldCtrls As ucDesignOptionSelectorControl() = Me.Controls.OfType(Of ucDesignOptionSelectorControl)().ToArray()
		Me.Controls.Clear()
		For Each oldCtrl As ucDesignOptionSelectorControl In oldCtrls
			oldCtrl.Dispose()
		Next oldCtrl
		Me.Controls.Add(Me.ckbHighlightOpts) 'need to manually add this back
		If Me.myMicrogrid Is Nothing = False Then
			For Each mdo As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
				Me.MakeControls(mdo)
			Next mdo
		End If
		' WinForms docks from the back of the z-order forward, so the checkbox at the back docks
		' before the option controls.
		Me.ckbHighlightOpts.SendToBack()
		Me.ResetSelectAllCheckBox()
		' Each control is brought to front in list order, so the top-docked children appear
		' top-down in DesignOptions order. For example, options A, B and C show A above B above C.
		Me.ArrangeDesignOptionControls()
	End Sub


	''' <summary>
	''' Returns Nothing when no child is bound to this exact option instance.
	''' </summary>
	Public Function GetCurrentRealization(forDO As IComplexOption) As IComplexOptionRealization
		Dim ctrl As ucDesignOptionSelectorControl = Me.FindControl(forDO)
		If ctrl Is Nothing Then Return Nothing
		Return ctrl.CurrentRealization
	End Function

	''' <summary>
	''' DirectCast throws if the child's realization is not a MicrogridDesignOptionRealization.
	''' </summary>
	Public Function GetCurrentRealization(forDO As MicrogridDesignOption) As MicrogridDesignOptionRealization
		Dim ctrl As ucDesignOptionSelectorControl = Me.FindControl(forDO)
		If ctrl Is Nothing Then Return Nothing
		Return DirectCast(ctrl.CurrentRealization, MicrogridDesignOptionRealization)
	End Function

	''' <summary>
	''' Returns Nothing, not an empty list, when no microgrid is set. Options with no control or no
	''' realization are skipped, so the list can be shorter than DesignOptions.
	''' </summary>
	Public Function GetCurrentMGRealizations() As IEnumerable(Of MicrogridDesignOptionRealization)
		If Me.myMicrogrid Is Nothing Then Return Nothing
		Dim lst As New List(Of MicrogridDesignOptionRealization)(Me.myMicrogrid.DesignOptions.Count)
		For Each dop As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
			Dim realz As MicrogridDesignOptionRealization = Me.GetCurrentRealization(dop)
			If realz Is Nothing = False Then lst.Add(realz)
		Next dop
		Return lst
	End Function

	''' <summary>
	''' Wraps with Mod over the 31 palette entries. For example, from index 30 the next call returns
	''' index 0.
	''' </summary>
	Public Function GetNextComplexOptionColor() As Color
		Me._colorIndex = (Me._colorIndex + 1) Mod CDO_COLORS.Count
		Return CDO_COLORS(Me._colorIndex)
	End Function

	Public Sub ResetToolTip(ByVal newTip As C1.Win.C1SuperTooltip.C1SuperTooltip)
		Me.toolTip = newTip
	End Sub

	''' <summary>
	''' onLoc is in screen coordinates and is converted to client coordinates. GetChildAtPoint looks
	''' only at direct children, which must be a GroupBox whose Tag is a MicrogridDesignOption.
	''' </summary>
	Public Function GetOption(ByVal onLoc As Point) As MicrogridDesignOption

		'Find control at point
		Dim ctrl1 As GroupBox = TryCast(Me.GetChildAtPoint(Me.PointToClient(onLoc)), GroupBox)
		If ctrl1 Is Nothing = False Then
			Return TryCast(ctrl1.Tag, MicrogridDesignOption)
		Else
			Return Nothing
		End If
	End Function

	''' <summary>
	''' Default property, so panel(opt) returns that child's checkbox state, or False when opt has
	''' no control.
	''' </summary>
	Default Public ReadOnly Property IsChecked(ByVal mdo As IComplexOption) As Boolean
		Get
			Dim dopc As ucDesignOptionSelectorControl = Me.FindControl(mdo)
			If dopc Is Nothing Then Return False
			Return dopc.SelectionChecked
		End Get
	End Property

#End Region

#Region "Private Functions"

	Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
		MyBase.OnLoad(e)
		' AddAllMGDesignOptionHandlers removes the sort handler before adding it, so running it
		' here and again from the Microgrid setter leaves a single subscription.
		Me.AddAllMGDesignOptionHandlers()

	End Sub

	'right now I'm only going to worry about being able to add new control using this 
	'app idle. so if you want to remove controls, you'll need to manually remove them
	Protected Overrides Sub OnApplicationIdle()
		' Builds the control for at most one pending option per idle pass, then clears the slot.
		MyBase.OnApplicationIdle()
		If Me.NeedsNewControls Is Nothing = False Then
			Me.OnOptionAdded(Me.NeedsNewControls)
			Me.NeedsNewControls = Nothing
		End If
	End Sub

	''' <summary>
	''' Does not recompute the select-all checkbox state.
	''' </summary>
	Private Sub OnOptionAdded(ByVal opt As IComplexOption)
		Me.MakeControls(opt)
		Me.ArrangeDesignOptionControls()
		Me.ckbHighlightOpts.SendToBack()
	End Sub

	Private Sub myMicrogrid_AddedDesignOption(ByVal sender As Microgrid, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.AddedDesignOption
		' If an earlier addition is still pending, its control is built now so the new item does
		' not overwrite it. For example, with two additions before any idle pass, the first
		' control is built during the second event and the second at idle.
		If Me.NeedsNewControls Is Nothing = False Then Me.OnOptionAdded(Me.NeedsNewControls)
		Me.NeedsNewControls = args.Item
	End Sub

	''' <summary>
	''' Only brings controls to front; it never creates or removes them.
	''' </summary>
	Private Sub ArrangeDesignOptionControls()
		'This should be able to simply arrange the ones that are bound to the current
		'MicrogridDesignOptions on this microgrid.
		If Me.myMicrogrid Is Nothing = False Then
			For i As Integer = 0 To Me.myMicrogrid.DesignOptions.Count - 1
				Dim cont As ucDesignOptionSelectorControl = Me.FindControl(Me.myMicrogrid.DesignOptions(i))
				If Not cont Is Nothing Then
					cont.BringToFront()
				End If
			Next
		End If
	End Sub

	Private Sub myMicrogrid_MovedDesignOption(ByVal sender As Microgrid, ByVal args As Common.Databinding.MovedListItemWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.MovedDesignOption
		Me.ArrangeDesignOptionControls()
	End Sub

	''' <summary>
	''' Handlers come off before the control is removed and disposed, so it cannot raise events back
	''' into the panel.
	''' </summary>
	Private Sub myMicrogrid_RemovedDesignOption(ByVal sender As Microgrid, ByVal args As Common.Events.ModifiedListWithUndoEventArgs(Of MicrogridDesignOption)) Handles myMicrogrid.RemovedDesignOption
		Dim cont As ucDesignOptionSelectorControl = Me.FindControl(args.Item)
		If cont Is Nothing = False Then
			Me.RemoveControlHandlers(cont)
			Me.Controls.Remove(cont)
			cont.Dispose()
			Me.RemoveDesignOptionHandlers(args.Item)
		End If
	End Sub

	''' <summary>
	''' Each handler added here has a matching removal in RemoveControlHandlers and
	''' RemoveMouseHandlers; the two must stay paired.
	''' </summary>
	Private Sub AddControlHandlers(c As ucDesignOptionSelectorControl)
		If c Is Nothing Then Return
		AddHandler c.ChangedSelectedRealization, AddressOf ucDesignOptionSelectorControl_ChangedSelectedRealization
		Me.AddMouseHandlers(c)
	End Sub

	''' <summary>
	''' Has no Nothing check; AddControlHandlers checks before calling it.
	''' </summary>
	Private Sub AddMouseHandlers(ByVal c As ucDesignOptionSelectorControl)
		AddHandler c.SelectorMouseHover, AddressOf ucDesignOptionSelectorControl_SelectorMouseHover
		AddHandler c.SelectorDoubleClick, AddressOf ucDesignOptionSelectorControl_SelectorDoubleClick
		AddHandler c.SelectorMouseEnter, AddressOf ucDesignOptionSelectorControl_SelectorMouseEnter
		AddHandler c.SelectorMouseLeave, AddressOf ucDesignOptionSelectorControl_SelectorMouseLeave
		AddHandler c.SelectorMouseUp, AddressOf ucDesignOptionSelectorControl_SelectorMouseUp
		AddHandler c.SelectCheckBoxCheckChanged, AddressOf ucDesignOptionSelectorControl_SelectCheckBoxCheckChanged
	End Sub

	Private Sub RemoveMouseHandlers(ByVal c As ucDesignOptionSelectorControl)
		If c Is Nothing Then Exit Sub
		RemoveHandler c.SelectorMouseHover, AddressOf ucDesignOptionSelectorControl_SelectorMouseHover
		RemoveHandler c.SelectorDoubleClick, AddressOf ucDesignOptionSelectorControl_SelectorDoubleClick
		RemoveHandler c.SelectorMouseEnter, AddressOf ucDesignOptionSelectorControl_SelectorMouseEnter
		RemoveHandler c.SelectorMouseLeave, AddressOf ucDesignOptionSelectorControl_SelectorMouseLeave
		RemoveHandler c.SelectorMouseUp, AddressOf ucDesignOptionSelectorControl_SelectorMouseUp
		RemoveHandler c.SelectCheckBoxCheckChanged, AddressOf ucDesignOptionSelectorControl_SelectCheckBoxCheckChanged
	End Sub

	''' <summary>
	''' Only detaches handlers and does not change Controls, so the For Each over it stays valid.
	''' </summary>
	Private Sub RemoveAllControlHandlers()
		For Each ctrl1 As Control In Me.Controls
			Dim c As ucDesignOptionSelectorControl = TryCast(ctrl1, ucDesignOptionSelectorControl)
			If c Is Nothing Then Continue For
			Me.RemoveControlHandlers(c)
		Next ctrl1
	End Sub
	Private Sub RemoveControlHandlers(ByVal c As ucDesignOptionSelectorControl)
		If c Is Nothing Then Return
		RemoveHandler c.ChangedSelectedRealization, AddressOf ucDesignOptionSelectorControl_ChangedSelectedRealization
		Me.RemoveMouseHandlers(c)
	End Sub
	''' <summary>
	''' Linear scan that matches by reference (Is) and returns the first match, or Nothing.
	''' </summary>
	Private Function FindControl(ByVal forMDO As IComplexOption) As ucDesignOptionSelectorControl
		For Each ctrlObj As Object In Me.Controls
			Dim myCtrl As ucDesignOptionSelectorControl = TryCast(ctrlObj, ucDesignOptionSelectorControl)
			If myCtrl Is Nothing = False AndAlso myCtrl.DesignOption Is forMDO Then
				Return myCtrl
			End If
		Next ctrlObj
		Return Nothing
	End Function

	''' <summary>
	''' 0 checked gives Unchecked, some gives Indeterminate, and all gives Checked. For example, 2
	''' of 5 is Indeterminate, and a microgrid with no options is Unchecked.
	''' </summary>
	Private Sub ResetSelectAllCheckBox()
		If Me.myMicrogrid Is Nothing = False Then
			Dim numChecked As Integer = 0
			For Each mdo As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
				If Me.IsChecked(mdo) Then numChecked += 1
			Next mdo
			' The handler is detached while the state is set, so ckbHighlightOpts_CheckedChanged
			' does not push this derived state back onto every child.
			RemoveHandler Me.ckbHighlightOpts.CheckedChanged, AddressOf ckbHighlightOpts_CheckedChanged
			If numChecked = 0 Then
				Me.ckbHighlightOpts.CheckState = CheckState.Unchecked
			ElseIf numChecked < Me.myMicrogrid.DesignOptions.Count Then
				Me.ckbHighlightOpts.CheckState = CheckState.Indeterminate
			Else
				Me.ckbHighlightOpts.CheckState = CheckState.Checked
			End If
			AddHandler Me.ckbHighlightOpts.CheckedChanged, AddressOf ckbHighlightOpts_CheckedChanged
		End If
	End Sub

	Private Function MakeControls(ByVal forDO As IComplexOption) As ucDesignOptionSelectorControl
		' A color is assigned only when the option has none; it is stored on the option, so Reload
		' keeps the same colors.
		If forDO.Color = Color.Empty Then forDO.Color = Me.GetNextComplexOptionColor()
		Dim tgt As New ucDesignOptionSelectorControl(forDO, Me._allowSelection) With {.Dock = DockStyle.Top}
		Me.AddControlHandlers(tgt)
		Me.Controls.Add(tgt)
		Return tgt
	End Function

	Private Sub AddAllMGDesignOptionHandlers()
		If Me.myMicrogrid Is Nothing Then Exit Sub
		' TryCast returns Nothing when the list is not sortable; then only the per-option step
		' runs.
		Dim sMGDOs As ISortable(Of MicrogridDesignOption) = TryCast(Me.myMicrogrid.DesignOptions, ISortable(Of MicrogridDesignOption))
		If sMGDOs Is Nothing = False Then RemoveHandler sMGDOs.SortApplied, AddressOf MGDesignOptions_SortApplied
		If sMGDOs Is Nothing = False Then AddHandler sMGDOs.SortApplied, AddressOf MGDesignOptions_SortApplied
		For Each mdo As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
			Me.AddMGDesignOptionHandlers(mdo)
		Next mdo
	End Sub

	Private Sub AddMGDesignOptionHandlers(ByVal mdo As MicrogridDesignOption)
	End Sub

	''' <summary>
	''' Only the sort handler is removed here; the per-option step runs for each option.
	''' </summary>
	Private Sub RemoveAllDesignOptionHandlers()
		If Me.myMicrogrid Is Nothing Then Exit Sub
		Dim sMGDOs As ISortable(Of MicrogridDesignOption) = TryCast(Me.myMicrogrid.DesignOptions, ISortable(Of MicrogridDesignOption))
		If sMGDOs Is Nothing = False Then RemoveHandler sMGDOs.SortApplied, AddressOf MGDesignOptions_SortApplied
		For Each mdo As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
			Me.RemoveDesignOptionHandlers(mdo)
		Next mdo
	End Sub

	Private Sub MGDesignOptions_SortApplied(ByVal sender As ISortable(Of MicrogridDesignOption), ByVal args As System.EventArgs)
		Me.ArrangeDesignOptionControls()
	End Sub

	Private Sub RemoveDesignOptionHandlers(ByVal mdo As MicrogridDesignOption)

	End Sub

	Private Sub ucDesignOptionSelectorControl_SelectorMouseUp(ByVal sender As ucDesignOptionSelectorControl, ByVal e As MouseEventArgs)

		' Only the right button opens a menu. The previous menu is disposed first, and the menu
		' item's Tag carries the option to PerformParameterStudy.
		If e.Button = MouseButtons.Right Then
			If Me._optionMenu Is Nothing = False Then Me._optionMenu.Dispose()
			Dim cms As New ContextMenuStrip
			Me._optionMenu = cms
			Dim mi As ToolStripMenuItem = New ToolStripMenuItem("Perform Parameter Study", Nothing,
																	Sub(s As Object, evt As EventArgs)
																		Me.PerformParameterStudy(s, evt)
																	End Sub) With {.Tag = sender.DesignOption}
			cms.Items.Add(mi)
			' e.Location is relative to the child control, so the menu opens where the click was.
			cms.Show(sender, e.Location)
		End If
	End Sub

	Private Sub PerformParameterStudy(ByVal sender As Object, ByVal e As EventArgs)
		Dim sfUtilities As SubformUtilities = GetParentSubformUtilites(Me)
		' The study gets a new UndoStack but reuses the parent's SolverRunner and UIConfiguration.
		Dim subformUtils = New SubformUtilities(New Common.Undoing.UndoStack, Nothing, Nothing, sfUtilities.SolverRunner, sfUtilities.UIConfiguration)
		Dim tsm As ToolStripMenuItem = TryCast(sender, ToolStripMenuItem)
		If tsm Is Nothing Then Exit Sub
		Dim mdo As MicrogridDesignOption = TryCast(tsm.Tag, MicrogridDesignOption)
		If mdo Is Nothing Then Exit Sub
		' Using disposes the form after the modal ShowDialog returns.
		Using frm As Form = Me.GetParameterStudySelectionControl(mdo, subformUtils)
			If frm Is Nothing = False Then frm.ShowDialog()
		End Using

	End Sub

	Private Function GetParameterStudySelectionControl(ByVal mdo As MicrogridDesignOption, ByVal sfUtils As SubformUtilities) As Form
		If mdo Is Nothing Then Return Nothing
		Dim psc As New ParameterStudyConfig
		' Records the current realization of every option in the microgrid. Dictionary.Add throws
		' on a repeated key, and the value is Nothing for an option with no control.
		Dim selRealz As Dictionary(Of IComplexOption, IComplexOptionRealization) = psc.SelectedRealizations
		For Each mdopt As MicrogridDesignOption In mdo.Microgrid.DesignOptions
			selRealz.Add(mdopt, GetCurrentRealization(mdopt))
		Next
		Dim frm As New frmParameterStudy(mdo, psc, sfUtils, False)
		frm.Text = "Parameter Study for Complex Design Option " & mdo.StringID
		Return frm
	End Function


	Private Sub ucDesignOptionSelectorControl_ChangedSelectedRealization(ByVal sender As ucDesignOptionSelectorControl, ByVal args As EventArgs)
		RaiseEvent OptionRealizationChanged(Me, New OptionEventArgs(sender.DesignOption))
	End Sub
	Private Sub ucDesignOptionSelectorControl_SelectorMouseHover(ByVal sender As ucDesignOptionSelectorControl, ByVal e As EventArgs)
		If Me.toolTip Is Nothing = False Then
			Dim tgtRealz As IComplexOptionRealization = sender.CurrentRealization
			' The tooltip text is empty when the child has no realization. OptionComboHover is
			' raised even when no tooltip is set.
			Dim txt As String = If(tgtRealz Is Nothing, "", tgtRealz.WriteText(0, 100, Nothing, False, True).ToString())
			Me.toolTip.SetToolTip(sender, HTMLify(txt, True))
		End If
		RaiseEvent OptionComboHover(Me, New OptionEventArgs(sender.DesignOption))
	End Sub

	Private Sub ucDesignOptionSelectorControl_SelectorMouseEnter(ByVal sender As ucDesignOptionSelectorControl, ByVal e As EventArgs)
		RaiseEvent OptionComboEntered(Me, New OptionEventArgs(sender.DesignOption))
	End Sub
	Private Sub ucDesignOptionSelectorControl_SelectorMouseLeave(ByVal sender As ucDesignOptionSelectorControl, ByVal e As EventArgs)
		RaiseEvent OptionComboExited(Me, New OptionEventArgs(sender.DesignOption))
	End Sub

	Private Sub ucDesignOptionSelectorControl_SelectorDoubleClick(ByVal sender As ucDesignOptionSelectorControl, ByVal e As EventArgs)
		RaiseEvent OptionComboDoubleClicked(Me, New OptionEventArgs(sender.DesignOption))
	End Sub

	''' <summary>
	''' True while the select-all handler sets every child, so their change events skip recomputing
	''' the tri-state in the middle of the loop.
	''' </summary>
	Private _suspendSelectAllReset As Boolean = False

	''' <summary>
	''' Even while suspended, OptionCheckBoxCheckChanged is still raised once for each child that
	''' changes.
	''' </summary>
	Private Sub ucDesignOptionSelectorControl_SelectCheckBoxCheckChanged(ByVal sender As ucDesignOptionSelectorControl, ByVal e As EventArgs)
		If Me._suspendSelectAllReset = False Then Me.ResetSelectAllCheckBox()
		RaiseEvent OptionCheckBoxCheckChanged(Me, New OptionEventArgs(sender.DesignOption))
	End Sub

	Private Sub me_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
		'Finalizers suck, so as a result, we need to explicitly remove the handler
		Me.RemoveAllDesignOptionHandlers()
		' Setting the WithEvents field to Nothing also detaches the Handles subscriptions to the
		' microgrid.
		Me.myMicrogrid = Nothing
		Me.toolTip = Nothing
		If Me._optionMenu Is Nothing = False Then Me._optionMenu.Dispose()
		Me._optionMenu = Nothing
	End Sub

	Private Sub ckbHighlightOpts_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ckbHighlightOpts.CheckedChanged
		If Me.myMicrogrid Is Nothing = False Then
			Me._suspendSelectAllReset = True
			For Each mdo As MicrogridDesignOption In Me.myMicrogrid.DesignOptions
				Dim cont As ucDesignOptionSelectorControl = Me.FindControl(mdo)
				' Checked is also True for Indeterminate, so each child is set to the boolean
				' value, not the tri-state.
				If cont Is Nothing = False Then cont.SelectionChecked = Me.ckbHighlightOpts.Checked
			Next mdo
			Me._suspendSelectAllReset = False
		End If
	End Sub


#End Region


End Class
