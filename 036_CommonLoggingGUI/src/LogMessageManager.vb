Public Class LogMessageManager
    Inherits Common.GUI.Util.GraphicalUserControlMessageManager(Of ucLogEntryViewer)

#Region " Private Methods "
    Private Sub me_ShowingDialog(ByVal who As Common.GUI.Util.GraphicalMessageManager,
                                 ByVal args As Common.Events.SingleValueEventArgs(Of Common.GUI.Util.GraphicalMessageManager.Dialog)) _
            Handles Me.ShowingDialog
        ' Only these styles get default buttons here; any other style leaves the form's
        ' AcceptButton and CancelButton as they were. The cast needs the Dialog to be a Form, or
        ' it throws InvalidCastException.
        Select Case MyBase.DialogStyle
            Case Common.GUI.Util.GraphicalMessageManager.Style.EXIT_NO_CANCEL
                ' set accept button as NO CANCEL, cancel button as NO
                With CType(args.Value, Form)
                    .AcceptButton = args.Value.CancelButton
                    .CancelButton = args.Value.NoButton
                End With

            Case Common.GUI.Util.GraphicalMessageManager.Style.CANCEL_YES_NO, _
                    Common.GUI.Util.GraphicalMessageManager.Style.CANCEL_YES
                ' set accept button as YES, cancel button as CANCEL
                With CType(args.Value, Form)
                    .AcceptButton = args.Value.YesButton
                    .CancelButton = args.Value.CancelButton
                End With

            Case Common.GUI.Util.GraphicalMessageManager.Style.ABORT_YES_NO, _
                    Common.GUI.Util.GraphicalMessageManager.Style.OK_NO, _
                    Common.GUI.Util.GraphicalMessageManager.Style.YES_NO
                ' set accept button as YES, cancel button as NO
                With CType(args.Value, Form)
                    .AcceptButton = args.Value.YesButton
                    .CancelButton = args.Value.NoButton
                End With

            Case Common.GUI.Util.GraphicalMessageManager.Style.RETRY_CANCEL
                ' set accept button as RETRY, cancel button as CANCEL
                With CType(args.Value, Form)
                    .AcceptButton = args.Value.YesButton
                    .CancelButton = args.Value.CancelButton
                End With

        End Select
    End Sub

    ''' <summary>
    ''' Shared because the constructors call it inside the MyBase.New argument list, where instance
    ''' members cannot be used. With no log, the blank icon is shown rather than Nothing.
    ''' </summary>
    Protected Shared Function GetIcon(ByVal forLog As Log) As Icon
        If forLog Is Nothing Then
            Return Logging.Log.BLANK_ICON
        Else
            Return forLog.Icon
        End If
    End Function
#End Region

#Region " Properties "
    ''' <summary>
    ''' This and the next properties store nothing themselves. They read and write the hosted
    ''' ucLogEntryViewer, so changes show in the open dialog.
    ''' </summary>
    Public Overloads Property PrototypeProvider() As ucLogEntryViewer.IPrototypeProvider
        Get
            Return MyBase.UserControl.PrototypeProvider
        End Get
        Set(ByVal value As ucLogEntryViewer.IPrototypeProvider)
            MyBase.UserControl.PrototypeProvider = value
        End Set
    End Property

    Public Overloads Property Log() As Log
        Get
            Return MyBase.UserControl.Log
        End Get
        Set(ByVal value As Log)
            MyBase.UserControl.Log = value
        End Set
    End Property

    Public Overloads Property HeaderText() As String
        Get
            Return MyBase.UserControl.HeaderText
        End Get
        Set(ByVal value As String)
            MyBase.UserControl.HeaderText = value
        End Set
    End Property

    Public Overloads Property FooterText() As String
        Get
            Return MyBase.UserControl.FooterText
        End Get
        Set(ByVal value As String)
            MyBase.UserControl.FooterText = value
        End Set
    End Property

    ''' <summary>
    ''' Lives on the viewer's grid, not on the viewer itself.
    ''' </summary>
    Public Overloads Property ShowTagColumn() As Boolean
        Get
            Return MyBase.UserControl.Grid.ShowTagColumn
        End Get
        Set(ByVal value As Boolean)
            MyBase.UserControl.Grid.ShowTagColumn = value
        End Set
    End Property
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Same as the provider overload with no prototype provider.
    ''' </summary>
    Public Sub New(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        Me.New(Nothing, sty, forLog, headText, footText, maxEntries, showCheckBox, showTagCol, title)

    End Sub

    Public Sub New(ByVal protoProvider As ucLogEntryViewer.IPrototypeProvider,
                   ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        ' The dialog icon is fixed from forLog at construction, but the Icon getter still falls
        ' back to the current log while the base holds DEFAULT_ICON.
        MyBase.New(sty,
                   New ucLogEntryViewer(protoProvider, forLog, headText, footText, maxEntries),
                   GetIcon(forLog),
                   showCheckBox,
                   title)

        ' set the default tag column
        MyBase.UserControl.Grid.ShowTagColumn = showTagCol
    End Sub

    ''' <summary>
    ''' Same as the provider overload with no prototype provider.
    ''' </summary>
    Public Sub New(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal loc As Drawing.Point,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        Me.New(Nothing, sty, loc, forLog, headText, footText, maxEntries, showCheckBox, showTagCol, title)

    End Sub

    ''' <summary>
    ''' ucLogEntryViewer takes no tag column argument, so it is set on the grid once the base has
    ''' taken the viewer.
    ''' </summary>
    Public Sub New(ByVal protoProvider As ucLogEntryViewer.IPrototypeProvider,
                   ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal loc As Drawing.Point,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        MyBase.New(sty,
                   New ucLogEntryViewer(protoProvider, forLog, headText, footText, maxEntries),
                   loc,
                   showCheckBox,
                   title)

        ' set the default tag column
        MyBase.UserControl.Grid.ShowTagColumn = showTagCol
    End Sub

    ''' <summary>
    ''' Same as the provider overload with no prototype provider.
    ''' </summary>
    Public Sub New(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal prefSz As Size,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        Me.New(Nothing, sty, prefSz, forLog, headText, footText, maxEntries, showCheckBox, showTagCol, title)

    End Sub

    ''' <summary>
    ''' As with the location overload, the tag column can only be set after MyBase.New hands back
    ''' the viewer.
    ''' </summary>
    Public Sub New(ByVal protoProvider As ucLogEntryViewer.IPrototypeProvider,
                   ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal prefSz As Size,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        MyBase.New(sty,
                   New ucLogEntryViewer(protoProvider, forLog, headText, footText, maxEntries),
                   prefSz,
                   showCheckBox,
                   title)

        ' set the default tag column
        MyBase.UserControl.Grid.ShowTagColumn = showTagCol
    End Sub

    ''' <summary>
    ''' Same as the provider overload with no prototype provider.
    ''' </summary>
    Public Sub New(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal loc As Drawing.Point,
                   ByVal prefSz As Size,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        Me.New(Nothing, sty, loc, prefSz, forLog, headText, footText, maxEntries, showCheckBox, showTagCol, title)

    End Sub

    ''' <summary>
    ''' The full form: location and preferred size both go to the base, and the tag column is set
    ''' afterwards.
    ''' </summary>
    Public Sub New(ByVal protoProvider As ucLogEntryViewer.IPrototypeProvider,
                   ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                   ByVal loc As Drawing.Point,
                   ByVal prefSz As Size,
                   Optional ByVal forLog As Log = Nothing,
                   Optional ByVal headText As String = "",
                   Optional ByVal footText As String = "",
                   Optional ByVal maxEntries As Integer = -1,
                   Optional ByVal showCheckBox As Boolean = True,
                   Optional ByVal showTagCol As Boolean = False,
                   Optional ByVal title As String = "")
        MyBase.New(sty,
                   New ucLogEntryViewer(protoProvider, forLog, headText, footText, maxEntries),
                   loc,
                   prefSz,
                   showCheckBox,
                   title)

        ' set the default tag column
        MyBase.UserControl.Grid.ShowTagColumn = showTagCol
    End Sub
#End Region

#Region " Non-Hidden Methods "
    Public Overrides Function Show() As Boolean
        Return MyBase.Show()
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the style).
    ''' </summary>
    Public Overloads Function Show(ByVal errLog As Log) As Boolean
        ' change the log and display
        Me.Log = errLog
        ' Log is set before Me.Icon is read, so a manager with no explicit icon shows the new
        ' log's icon, or the blank icon for Nothing. Every value not passed comes from the
        ' manager's current settings.
        Return Me.Show(Me.DialogStyle, Me.ShowCheckBox, Me.Title, Me.PreferredMessagePanelSize, Me.Icon, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal errLog As Log) As Boolean
        ' change the style and log and display
        Me.Log = errLog
        ' Same order as above: Log first so Me.Icon resolves against errLog.
        Return Me.Show(sty, Me.ShowCheckBox, Me.Title, Me.PreferredMessagePanelSize, Me.Icon, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    ''' <param name="showCheck">The value to set for <see cref="ShowCheckBox"/>.</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal showCheck As Boolean,
                                   ByVal errLog As Log) As Boolean
        ' change the style and log and display
        Me.Log = errLog
        ' Log must be assigned before Me.Icon is evaluated in the argument list.
        Return Me.Show(sty, showCheck, Me.Title, Me.PreferredMessagePanelSize, Me.Icon, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    ''' <param name="showCheck">The value to set for <see cref="ShowCheckBox"/>.</param>
    ''' <param name="title">The title of the dialog to show.</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal showCheck As Boolean,
                                   ByVal title As String,
                                   ByVal errLog As Log) As Boolean
        Me.Log = errLog
        ' Log must be assigned before Me.Icon is evaluated in the argument list.
        Return Me.Show(sty, showCheck, title, Me.PreferredMessagePanelSize, Me.Icon, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    ''' <param name="showCheck">The value to set for <see cref="ShowCheckBox"/>.</param>
    ''' <param name="title">The title of the dialog to show.</param>
    ''' <param name="prefPanSize">The preferred size of the message panel</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal showCheck As Boolean,
                                   ByVal title As String,
                                   ByVal prefPanSize As Size,
                                   ByVal errLog As Log) As Boolean
        Me.Log = errLog
        ' Log must be assigned before Me.Icon is evaluated in the argument list.
        Return Me.Show(sty, showCheck, title, prefPanSize, Me.Icon, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    ''' <param name="showCheck">The value to set for <see cref="ShowCheckBox"/>.</param>
    ''' <param name="title">The title of the dialog to show.</param>
    ''' <param name="prefPanSize">The preferred size of the message panel</param>
    ''' <param name="ico">The icon to show.</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal showCheck As Boolean,
                                   ByVal title As String,
                                   ByVal prefPanSize As Size,
                                   ByVal ico As Icon,
                                   ByVal errLog As Log) As Boolean
        ' The icon is given, so the log does not need to be set first; the final overload sets it.
        Return Me.Show(sty, showCheck, title, prefPanSize, ico, Me.DialogLocation, errLog)
    End Function

    ''' <summary>
    ''' Sets the given log and displays the message (with the appropriate buttons according to the given style).
    ''' </summary>
    ''' <param name="sty">The style of dialog to show.</param>
    ''' <param name="showCheck">The value to set for <see cref="ShowCheckBox"/>.</param>
    ''' <param name="title">The title of the dialog to show.</param>
    ''' <param name="prefPanSize">The preferred size of the message panel</param>
    ''' <param name="ico">The icon to show.</param>
    ''' <param name="dlgLoc">The location of the dialog.</param>
    Public Overloads Function Show(ByVal sty As Common.GUI.Util.GraphicalMessageManager.Style,
                                   ByVal showCheck As Boolean,
                                   ByVal title As String,
                                   ByVal prefPanSize As Size,
                                   ByVal ico As Icon,
                                   ByVal dlgLoc As Point,
                                   ByVal errLog As Log) As Boolean
        ' All other Show overloads end here, so the log is always in place before the base shows
        ' the dialog.
        Me.Log = errLog
        Return MyBase.Show(sty, showCheck, title, prefPanSize, ico, dlgLoc)
    End Function

#End Region

#Region " GraphicalMessageManager Overrides "
    ''' <summary>
    ''' The getter decides again on each read rather than storing a result, so it follows later Log
    ''' changes.
    ''' </summary>
    Public Overrides Property Icon() As Icon
        Get
            Dim ico As Icon = MyBase.Icon
            ' A reference comparison, so an icon set to DEFAULT_ICON on purpose also gives way to
            ' the log's icon.
            If ico IsNot Common.GUI.Util.GraphicalMessageManager.DEFAULT_ICON Then Return ico

            ' If Log is Nothing this returns the blank icon.
            Return GetIcon(Me.Log)
        End Get
        Set(ByVal value As Icon)
            MyBase.Icon = value
        End Set
    End Property

    Public Overrides Property WillShow() As Boolean
        Get
            Return MyBase.WillShow
        End Get
        Set(ByVal value As Boolean)
            MyBase.WillShow = value
        End Set
    End Property
#End Region

End Class
