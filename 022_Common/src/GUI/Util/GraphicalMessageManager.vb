' Shows a modal message dialog whose body control comes from a subclass and whose buttons follow a
' chosen Style, then records which button the user pressed. Each Show overload fills the arguments
' it lacks from the manager's properties and passes them to the six-argument Show. That Show
' builds the nested Dialog, applies stored button texts, asks GetMessageControl for the body,
' raises ShowingDialog and blocks on ShowDialog. Afterwards it reads back the response and the
' check box, then disposes the dialog, so a Dialog exists only during that call. Button texts set
' through the properties are kept in five fields and reapplied to each new dialog.
Imports System.Drawing
Imports System.Windows.Forms

Imports Common.Events
Imports Common.Misc

Namespace GUI.Util
''' <summary>
''' Provides functionality for displaying of messages to
''' the end user in a manner similar to <see cref="MsgBox" />.
''' </summary>
Partial Public MustInherit Class GraphicalMessageManager
	Inherits MessageManager

	'--Event Declarations--

	Protected Event ShowingDialog As Events.UtilFuncs.EventHandler(Of GraphicalMessageManager, SingleValueEventArgs(Of Dialog))

	'--Backing Fields--
	Private _title As String
	''' <summary>
	''' Has no initializer, so before the first Show it holds the enum's zero value, ABORT. After
	''' that it is NOTSHOWN whenever a Show was suppressed.
	''' </summary>
	Private _userResponse As OperationResult
	Private _dlgStyle As Style
	Private _showCheckBox As Boolean
	Private _dlgLoc As Point = DEFAULT_DLG_LOC
	Private _prefSize As Size = DEFAULT_MSG_PAN_SIZE
	Private _icon As Icon = DEFAULT_ICON
	''' <summary>
	''' Unlike _userResponse, a suppressed Show leaves this alone, so it keeps the answer from the
	''' last dialog that really appeared.
	''' </summary>
	Private _lastResponse As OperationResult = OperationResult.NOTSHOWN
	''' <summary>
	''' Non-null only between the dialog's creation and its disposal inside Show. The button-text
	''' properties and IsVisible test it to decide whether to touch a live dialog.
	''' </summary>
	Private _dialog As Dialog = Nothing
	''' <summary>
	''' The five text fields are shared by buttons that sit on the same physical control. Nothing
	''' means keep the default text the Dialog constructor chose for the style.
	''' </summary>
	Private _abortNoTxt As String = Nothing
	Private _yesToAllTxt As String = Nothing
	Private _noToAllTxt As String = Nothing
	Private _cancelIgnoreTxt As String = Nothing
	Private _okRetryYesTxt As String = Nothing

	'--Constants--
	Protected Shared ReadOnly DEFAULT_ICON As Icon = SystemIcons.Exclamation
	''' <summary>
	''' Preferred body size. The Dialog adds a fixed frame of 105 by 108 pixels around it.
	''' </summary>
	Protected Shared ReadOnly DEFAULT_MSG_PAN_SIZE As New Size(100, 40)
	Protected Shared ReadOnly DEFAULT_DLG_LOC As New Point(50, 50)

	'--Enumerations--
	Public Enum OperationResult As Byte
		ABORT
		CANCEL
		IGNORE
		NO
		NOTOALL
		NOTSHOWN
		OK
		RETRY
		YES
		YESTOALL
	End Enum

	''' <summary>
	''' Each style picks which of the dialog's five buttons are visible, their captions and their
	''' left-to-right order. The click handlers turn the shared buttons back into an
	''' OperationResult.
	''' </summary>
	Public Enum Style As Byte
		ABORT_RETRY_IGNORE
		OK
		OK_CANCEL
		YES_NO
		YES_NO_CANCEL
		YES_NO_YESTOALL_NOTOALL
		YES_NO_YESTOALL_NOTOALL_CANCEL
		EXIT_NO_CANCEL
		CANCEL_YES_NO
		CANCEL_YES
		ABORT_YES_NO
		OK_NO
		RETRY_CANCEL
	End Enum

	'--Methods--

	Public MustOverride Function GetMessageControl(ByRef actSize As Size) As Control

	''' <summary>
	''' Uses every stored setting. The overloads below each replace one more setting with an
	''' argument.
	''' </summary>
	Public Overrides Function Show() As Boolean
		Return Show(DialogStyle, ShowCheckBox, Title, PreferredMessagePanelSize, Icon, DialogLocation)
	End Function

	Public Overloads Function Show(ByVal sty As Style) As Boolean
		Return Show(sty, ShowCheckBox, Title, PreferredMessagePanelSize, Icon, DialogLocation)
	End Function

	Public Overloads Function Show(ByVal sty As Style, ByVal showCheck As Boolean) As Boolean
		Return Show(sty, showCheck, Title, PreferredMessagePanelSize, Icon, DialogLocation)
	End Function

	Public Overloads Function Show(ByVal sty As Style, ByVal showCheck As Boolean, ByVal dlgTitle As String) As Boolean
		Return Show(sty, showCheck, dlgTitle, PreferredMessagePanelSize, Icon, DialogLocation)
	End Function

	Public Overloads Function Show(ByVal sty As Style, ByVal showCheck As Boolean, ByVal dlgTitle As String, _
								   ByVal prefPanSize As Size) As Boolean
		Return Show(sty, showCheck, dlgTitle, prefPanSize, Icon, DialogLocation)
	End Function

	Public Overloads Function Show(ByVal sty As Style, ByVal showCheck As Boolean, ByVal dlgTitle As String, _
								   ByVal prefPanSize As Size, ByVal ico As Icon) As Boolean
		Return Show(sty, showCheck, dlgTitle, prefPanSize, ico, DialogLocation)
	End Function

	''' <summary>
	''' When WillShow is False, nothing is built and the call returns False with UserResponse set to
	''' NOTSHOWN.
	''' </summary>
	Public Overloads Function Show(ByVal sty As Style, ByVal showCheck As Boolean, ByVal dlgTitle As String, _
								   ByVal prefPanSize As Size, ByVal ico As Icon, ByVal dlgLoc As Point) As Boolean
		If Not WillShow Then
			Me._userResponse = OperationResult.NOTSHOWN
			Return False
		End If

		' The Dialog constructor sets the captions for the style first, so custom texts must be
		' applied after it.
		_dialog = New Dialog(sty, prefPanSize, ico, showCheck, dlgTitle, dlgLoc)
		ResetButtonTexts()

		With _dialog.MessagePanel
			' The panel's Size property is passed ByRef, so Visual Basic writes back any size the
			' subclass assigns and the panel is resized before the control is fitted to it below.
			Dim msgCtrl As Control = GetMessageControl(.Size)
			With msgCtrl
				.Top = 0
				.Left = 0
				.Width = _dialog.MessagePanel.Width
				.Height = _dialog.MessagePanel.Height
				' Anchoring on all four sides keeps the body filling the panel if the form is
				' resized.
				UtilFuncs.Anchor(msgCtrl, True, True, True, True)
			End With
			.Controls.Add(msgCtrl)
		End With

		' Lets subclasses reach the fully built dialog before it is shown, for example to change
		' buttons through OpenDialog.
		RaiseEvent ShowingDialog(Me, New SingleValueEventArgs(Of Dialog)(_dialog))

		' Blocks until a button handler closes the form.
		Me._dialog.ShowDialog()
		_userResponse = _dialog.UserResponse
		_lastResponse = _userResponse
		' A ticked check box clears WillShow, so later Show calls return False without displaying
		' anything.
		WillShow = Not _dialog.DontShow
		' The message control can be one the manager hands out on every show (a user control
		' manager keeps one), so it is taken off the panel before the dialog is disposed.
		_dialog.MessagePanel.Controls.Clear()
		_dialog.Dispose()
		_dialog = Nothing

		' Reached only after the dialog was shown; the base class produces the return value.
		Return MyBase.Show
	End Function

	'--Properties--

	Public ReadOnly Property IsVisible As Boolean
		Get
			' True only while Show is running and the form is on screen, for example when queried
			' from a ShowingDialog handler.
			Return _dialog IsNot Nothing AndAlso _dialog.Visible
		End Get
	End Property

	Public Overridable Property Title As String
		Get
			Return _title
		End Get

		Set(value As String)
			_title = value
		End Set
	End Property

	Public Overridable ReadOnly Property UserResponse As OperationResult
		Get
			Return _userResponse
		End Get
	End Property

	Public Overridable ReadOnly Property LastResponse As OperationResult
		Get
			Return _lastResponse
		End Get
	End Property

	Public Overridable Property DialogStyle As Style
		Get
			Return _dlgStyle
		End Get

		Set(value As Style)
			_dlgStyle = value
		End Set
	End Property

	Public Overridable Property DialogLocation As Point
		Get
			Return _dlgLoc
		End Get

		Set(value As Point)
			_dlgLoc = value
		End Set
	End Property

	Public Overridable Property ShowCheckBox As Boolean
		Get
			Return _showCheckBox
		End Get

		Set(value As Boolean)
			_showCheckBox = value
		End Set
	End Property

	Public Overridable Property PreferredMessagePanelSize As Size
		Get
			Return _prefSize
		End Get

		Set(value As Size)
			_prefSize = value
		End Set
	End Property

	Public Overridable Property Icon As Icon
		Get
			Return _icon
		End Get

		Set(value As Icon)
			_icon = value
		End Set
	End Property

	Public Property AbortButtonText() As String
		Get
			' With no dialog open the getter returns the style's usual caption, not a stored
			' custom text. The stored text is applied only when the next Show builds a dialog.
			Return If(_dialog IsNot Nothing, _dialog.NoButton.Text, "Abort")
		End Get

		Set(value As String)
			_abortNoTxt = value
			If _dialog IsNot Nothing Then _dialog.NoButton.Text = value
		End Set
	End Property

	Public Property NoButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.NoButton.Text, "No")
		End Get

		Set(value As String)
			' Writes the same field as AbortButtonText, because Abort and No are the same button.
			' Setting either changes both.
			_abortNoTxt = value
			If _dialog IsNot Nothing Then _dialog.NoButton.Text = value
		End Set
	End Property

	Public Property CancelButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.CancelButton.Text, "Cancel")
		End Get

		Set(value As String)
			_cancelIgnoreTxt = value
			If _dialog IsNot Nothing Then _dialog.CancelButton.Text = value
		End Set
	End Property

	Public Property IgnoreButtonText() As String
		Get
			' Cancel and Ignore share one button and one backing field, as do Yes, Retry and OK.
			Return If(_dialog IsNot Nothing, _dialog.CancelButton.Text, "Ignore")
		End Get

		Set(value As String)
			_cancelIgnoreTxt = value
			If _dialog IsNot Nothing Then _dialog.CancelButton.Text = value
		End Set
	End Property

	Public Property YesToAllButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.YesToAllButton.Text, "Yes To All")
		End Get

		Set(value As String)
			_yesToAllTxt = value
			If _dialog IsNot Nothing Then _dialog.YesToAllButton.Text = value
		End Set
	End Property

	Public Property NoToAllButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.NoToAllButton.Text, "No To All")
		End Get

		Set(value As String)
			_noToAllTxt = value
			If _dialog IsNot Nothing Then _dialog.NoToAllButton.Text = value
		End Set
	End Property

	Public Property YesButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.YesButton.Text, "Yes")
		End Get

		Set(value As String)
			_okRetryYesTxt = value
			If _dialog IsNot Nothing Then _dialog.YesButton.Text = value
		End Set
	End Property

	Public Property RetryButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.YesButton.Text, "Retry")
		End Get

		Set(value As String)
			_okRetryYesTxt = value
			If _dialog IsNot Nothing Then _dialog.YesButton.Text = value
		End Set
	End Property

	Public Property OkButtonText() As String
		Get
			Return If(_dialog IsNot Nothing, _dialog.YesButton.Text, "OK")
		End Get

		Set(value As String)
			_okRetryYesTxt = value
			If _dialog IsNot Nothing Then _dialog.YesButton.Text = value
		End Set
	End Property

	''' <summary>
	''' Lets subclasses reach the live form during Show. Outside Show it returns Nothing.
	''' </summary>
	Protected ReadOnly Property OpenDialog As Dialog
		Get
			Return _dialog
		End Get
	End Property

	''' <summary>
	''' Overrides the style's default captions with any texts the caller set. Fields still Nothing
	''' leave those captions unchanged.
	''' </summary>
	Private Sub ResetButtonTexts()
		If _dialog IsNot Nothing Then
			If _yesToAllTxt IsNot Nothing Then _dialog.YesToAllButton.Text = _yesToAllTxt
			If _noToAllTxt IsNot Nothing Then _dialog.NoToAllButton.Text = _noToAllTxt
			If _okRetryYesTxt IsNot Nothing Then _dialog.YesButton.Text = _okRetryYesTxt
			If _cancelIgnoreTxt IsNot Nothing Then _dialog.CancelButton.Text = _cancelIgnoreTxt
			If _abortNoTxt IsNot Nothing Then _dialog.NoButton.Text = _abortNoTxt
		End If
	End Sub

	'Default Location
	Public Sub New(ByVal sty As Style, Optional ByVal showCheck As Boolean = True, _
				   Optional ByVal dlgTitle As String = "Message")
		' Location, panel size and icon keep their defaults: (50,50), 100 by 40 and the
		' exclamation icon.
		Me._title = dlgTitle
		Me._dlgStyle = sty
		Me._showCheckBox = showCheck
	End Sub

	Public Sub New(ByVal sty As Style, ByVal loc As Point, Optional ByVal showCheck As Boolean = True, _
				   Optional ByVal dlgTitle As String = "Message")
		Me._title = dlgTitle
		Me._dlgStyle = sty
		Me._showCheckBox = showCheck
		Me._dlgLoc = loc
	End Sub

	Public Sub New(ByVal sty As Style, ByVal prefSz As Size, Optional ByVal showCheck As Boolean = True, _
				   Optional ByVal dlgTitle As String = "Message")
		' Chains to the first constructor, which sets title, style and check box, and then adds
		' the size.
		Me.New(sty, showCheck, dlgTitle)
		Me._prefSize = prefSz
	End Sub

	Public Sub New(ByVal sty As Style, ByVal ico As Icon, Optional ByVal showCheck As Boolean = True, _
				   Optional ByVal dlgTitle As String = "Message")
		Me.New(sty, showCheck, dlgTitle)
		Me._icon = ico
	End Sub

	Public Sub New(ByVal sty As Style, ByVal prefSz As Size, ByVal ico As Icon, _
				   Optional ByVal showCheck As Boolean = True, Optional ByVal dlgTitle As String = "Message")
		' Builds through the icon constructor, which itself chains to the first one, then sets the
		' size. The location constructors below extend these chains the same way.
		Me.New(sty, ico, showCheck, dlgTitle)
		Me._prefSize = prefSz
	End Sub

	Public Sub New(ByVal sty As Style, ByVal loc As Point, ByVal ico As Icon, _
				   Optional ByVal showCheck As Boolean = True, Optional ByVal dlgTitle As String = "Message")
		Me.New(sty, ico, showCheck, dlgTitle)
		Me._dlgLoc = loc
	End Sub

	Public Sub New(ByVal sty As Style, ByVal loc As Point, ByVal prefSz As Size, _
				   Optional ByVal showCheck As Boolean = True, Optional ByVal dlgTitle As String = "Message")
		Me.New(sty, prefSz, showCheck, dlgTitle)
		Me._dlgLoc = loc
	End Sub

	Public Sub New(ByVal sty As Style, ByVal loc As Point, ByVal prefSz As Size, ByVal ico As Icon, _
				   Optional ByVal showCheck As Boolean = True, Optional ByVal dlgTitle As String = "Message")
		Me.New(sty, prefSz, ico, showCheck, dlgTitle)
		Me._dlgLoc = loc
	End Sub

	'--Nested Type: Form--

	Partial Protected Class Dialog

		'--Backing Properties--
		Private _style As Style = Style.OK
		''' <summary>
		''' Stays NOTSHOWN unless one of the button handlers runs before the form closes.
		''' </summary>
		Private _result As OperationResult = OperationResult.NOTSHOWN

		''' <summary>
		''' The ShouldSerialize-prefixed methods returning False tell the designer's serializer not
		''' to persist these controls' properties.
		''' </summary>
		Private Shared Function ShouldSerializebtnAbortNo() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializebtnYesToAll() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializebtnNoToAll() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializebtnCancelIgnore() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializebtnOkRetryYes() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializepicNotifyIcon() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializepanMessage() As Boolean
			Return False
		End Function

		Private Shared Function ShouldSerializechkDontShowAnymore() As Boolean
			Return False
		End Function

		''' <summary>
		''' Read by Show after the form closes but before it is disposed, while the check box still
		''' exists.
		''' </summary>
		Public ReadOnly Property DontShow As Boolean
			Get
				Return chkDontShowAnymore.Checked
			End Get
		End Property

		'--Event Handlers--
		Private Sub btnOkRetryYes_Click(ByVal sender As System.Object, ByVal e As EventArgs) _
		Handles btnOkRetryYes.Click
			' One physical button stands for OK, Retry or Yes. Here EXIT_NO_CANCEL, YES_NO and
			' similar styles reach the last branch and report YES.
			If _style = Style.OK OrElse _style = Style.OK_CANCEL OrElse _style = Style.OK_NO Then
				_result = OperationResult.OK
			ElseIf _style = Style.ABORT_RETRY_IGNORE OrElse _style = Style.RETRY_CANCEL Then
				_result = OperationResult.RETRY
			Else
				_result = OperationResult.YES
			End If
			Me.Close()
		End Sub

		Private Sub btnAbortNo_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnAbortNo.Click
			' Only ABORT_RETRY_IGNORE turns this button into Abort. In ABORT_YES_NO it is labelled
			' No and reports NO.
			If _style = Style.ABORT_RETRY_IGNORE Then
				_result = OperationResult.ABORT
			Else
				_result = OperationResult.NO
			End If
			Me.Close()
		End Sub

		Private Sub btnYesToAll_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnYesToAll.Click
			_result = OperationResult.YESTOALL
			Me.Close()
		End Sub

		Private Sub btnNoToAll_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnNoToAll.Click
			_result = OperationResult.NOTOALL
			Me.Close()
		End Sub

		Private Sub btnCancelIgnore_Click(ByVal sender As System.Object, ByVal e As EventArgs) _
		Handles btnCancelIgnore.Click
			' In ABORT_YES_NO the Abort caption sits on this button, so it reports ABORT. In all
			' other styles it reports CANCEL.
			If _style = Style.ABORT_RETRY_IGNORE Then
				_result = OperationResult.IGNORE
			ElseIf _style = Style.ABORT_YES_NO Then
				_result = OperationResult.ABORT
			Else
				_result = OperationResult.CANCEL
			End If
			Me.Close()
		End Sub

		'--Properties--
		Public ReadOnly Property YesButton As Button
			Get
				Return btnOkRetryYes
			End Get
		End Property

		Public ReadOnly Property NoButton As Button
			Get
				Return btnAbortNo
			End Get
		End Property

		''' <summary>
		''' Shadows the Form's own CancelButton, so callers get the concrete button rather than the
		''' form's cancel-button setting.
		''' </summary>
		Public Shadows ReadOnly Property CancelButton As Button
			Get
				Return btnCancelIgnore
			End Get
		End Property

		Public ReadOnly Property YesToAllButton As Button
			Get
				Return btnYesToAll
			End Get
		End Property

		Public ReadOnly Property NoToAllButton As Button
			Get
				Return btnNoToAll
			End Get
		End Property

		Public ReadOnly Property MessagePanel As Panel
			Get
				Return panMessage
			End Get
		End Property

		'--Methods--
		Public Function UserResponse() As OperationResult
			Return _result
		End Function

		Private Sub CenterButtons(ByVal ParamArray btns() As Button)
			' The total assumes every button is as wide as btnNoToAll, with 6-pixel gaps. With
			' three 75-pixel buttons the total is 3 × 75 + 2 × 6 = 237.
			Dim actualBtnTotalWidth As Integer = btns.Length * btnNoToAll.Width + (btns.Length - 1) * 6
			' On a 400-pixel form: CInt(200) - CInt(118.5), and banker's rounding gives 118, so
			' 82. The buttons then start at 82, 163 and 244, in argument order.
			Dim btnLeft As Integer = CInt(Me.Width / 2) - CInt(actualBtnTotalWidth / 2)
			For Each btn As Button In btns
				btn.Left = btnLeft
				btnLeft += btn.Width + 6
			Next
		End Sub

		Private Sub DisableXButton()
			Me.ControlBox = False
		End Sub

		Private Sub Dialog_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
			' The bitmap comes from ico.ToBitmap in the constructor, so the form releases that
			' copy itself.
			If picNotifyIcon.Image IsNot Nothing Then picNotifyIcon.Image.Dispose()
		End Sub

		Public Sub New(ByVal dlgStyle As Style, ByVal msgPanSize As Size, ByVal ico As Icon, _
					   ByVal showCheckBox As Boolean, ByVal title As String, ByVal loc As Point)
			MyBase.New()

			InitializeComponent()

			Me.Text = title
			_style = dlgStyle
			Me.Location = loc
			' Default 100 by 40 panel gives a 205 by 148 form, unless the designer's MinimumSize
			' is larger.
			Me.Height = Math.Max(108 + msgPanSize.Height, Me.MinimumSize.Height)
			Me.Width = Math.Max(105 + msgPanSize.Width, Me.MinimumSize.Width)
			picNotifyIcon.Image = ico.ToBitmap
			If Not showCheckBox Then
				Me.chkDontShowAnymore.Hide()
				' The panel takes the 25 pixels the hidden check box would have used.
				Me.panMessage.Height += 25
			End If

			' With no control box there is no close button, so the form is meant to close through
			' a button handler that sets the result.
			DisableXButton()

			' Each branch sets captions, hides unused buttons and passes the visible ones to
			' CenterButtons in display order.
			If _style = Style.ABORT_RETRY_IGNORE Then
				btnAbortNo.Text = "Abort"
				btnCancelIgnore.Text = "Ignore"
				btnOkRetryYes.Text = "Retry"
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				CenterButtons(btnAbortNo, btnOkRetryYes, btnCancelIgnore)
			ElseIf (_style = Style.OK) Then
				btnAbortNo.Hide()
				btnCancelIgnore.Hide()
				btnOkRetryYes.Text = "OK"
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				CenterButtons(btnOkRetryYes)
			ElseIf _style = Style.OK_CANCEL Then
				btnAbortNo.Hide()
				btnCancelIgnore.Text = "Cancel"
				btnOkRetryYes.Text = "OK"
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				CenterButtons(btnOkRetryYes, btnCancelIgnore)
			ElseIf _style = Style.YES_NO Then
				btnAbortNo.Text = "No"
				btnCancelIgnore.Hide()
				btnOkRetryYes.Text = "Yes"
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				CenterButtons(btnOkRetryYes, btnAbortNo)
			ElseIf _style = Style.YES_NO_CANCEL Then
				btnAbortNo.Text = "No"
				btnCancelIgnore.Text = "Cancel"
				btnOkRetryYes.Text = "Yes"
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				CenterButtons(btnOkRetryYes, btnAbortNo, btnCancelIgnore)
			ElseIf _style = Style.YES_NO_YESTOALL_NOTOALL Then
				btnAbortNo.Text = "No"
				btnCancelIgnore.Hide()
				btnOkRetryYes.Text = "Yes"
				CenterButtons(btnOkRetryYes, btnAbortNo, btnYesToAll, btnNoToAll)
			ElseIf _style = Style.YES_NO_YESTOALL_NOTOALL_CANCEL Then
				' This style hides no button and skips CenterButtons, so all five keep the
				' positions set in InitializeComponent.
				btnAbortNo.Text = "No"
				btnCancelIgnore.Text = "Cancel"
				btnOkRetryYes.Text = "Yes"
			Else
				' The styles named by their buttons: the OK/Retry/Yes/Exit button reports OK, RETRY
				' or YES, the No button NO, and the Cancel/Abort button CANCEL or ABORT.
				btnYesToAll.Hide()
				btnNoToAll.Hide()
				Select Case _style
					Case Style.EXIT_NO_CANCEL
						btnOkRetryYes.Text = "Exit" : btnAbortNo.Text = "No" : btnCancelIgnore.Text = "Cancel"
						CenterButtons(btnOkRetryYes, btnAbortNo, btnCancelIgnore)
					Case Style.CANCEL_YES_NO
						btnOkRetryYes.Text = "Yes" : btnAbortNo.Text = "No" : btnCancelIgnore.Text = "Cancel"
						CenterButtons(btnCancelIgnore, btnOkRetryYes, btnAbortNo)
					Case Style.CANCEL_YES
						btnOkRetryYes.Text = "Yes" : btnAbortNo.Hide() : btnCancelIgnore.Text = "Cancel"
						CenterButtons(btnCancelIgnore, btnOkRetryYes)
					Case Style.ABORT_YES_NO
						btnOkRetryYes.Text = "Yes" : btnAbortNo.Text = "No" : btnCancelIgnore.Text = "Abort"
						CenterButtons(btnCancelIgnore, btnOkRetryYes, btnAbortNo)
					Case Style.OK_NO
						btnOkRetryYes.Text = "OK" : btnAbortNo.Text = "No" : btnCancelIgnore.Hide()
						CenterButtons(btnOkRetryYes, btnAbortNo)
					Case Style.RETRY_CANCEL
						btnOkRetryYes.Text = "Retry" : btnAbortNo.Hide() : btnCancelIgnore.Text = "Cancel"
						CenterButtons(btnOkRetryYes, btnCancelIgnore)
				End Select
			End If
		End Sub
	End Class
End Class
End Namespace
