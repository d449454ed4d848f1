Imports System.ComponentModel
Imports Common.Collections
Imports C1.Win
Imports C1.Win.C1FlexGrid
Imports Common.Serialization
Imports Common.Logging
Imports Common.GUI

Public Class ucLogEntryViewer
    ''' <summary>
    ''' Win32 edit-control message that returns the number of lines the box currently shows,
    ''' counting lines wrapped to its width.
    ''' </summary>
    Private Const EM_GETLINECOUNT = &HBA

    Public Interface IPrototypeProvider
        Default ReadOnly Property Prototype(forEnt As LogEntry) As LogEntryPrototype
        ReadOnly Property IssuerType(forEnt As LogEntry) As Type
    End Interface

    Private _protoGetter As IPrototypeProvider = Nothing
    Public Property PrototypeProvider As IPrototypeProvider
        Get
            Return _protoGetter
        End Get
        Set(value As IPrototypeProvider)
            _protoGetter = value
        End Set
    End Property


    <ComponentModel.Browsable(False)>
    Public Property Log As Log
        Get
            Return gridEntries.Log
        End Get
        Set(value As Log)
            gridEntries.Log = value
        End Set
    End Property

    Public Property HeaderText As String
        Get
            Return txtHeader.Text
        End Get
        Set(value As String)
            ' Relayout happens only when the text actually changes.
            If txtHeader.Text <> value Then
                txtHeader.Text = value

                ResizeComponents()
            End If
        End Set
    End Property

    Public Property FooterText As String
        Get
            Return txtFooter.Text
        End Get
        Set(value As String)
            If txtFooter.Text <> value Then
                txtFooter.Text = value

                ResizeComponents()
            End If
        End Set
    End Property

    Public ReadOnly Property Grid As LogEntryGrid
        Get
            Return gridEntries
        End Get
    End Property


    <ComponentModel.Browsable(False)>
    Default Public ReadOnly Property EntryAt(loc As Point) As LogEntry
        Get
            Return gridEntries(loc)
        End Get
    End Property

    <ComponentModel.Browsable(False)>
    Default Public ReadOnly Property EntryAt(index As Integer) As LogEntry
        Get
            Return gridEntries(index)
        End Get
    End Property

	Public Function GetSelectedEntries() As Common.Collections.IReadOnlyCollection(Of LogEntry)
		Return gridEntries.GetSelectedEntries()
	End Function

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        ' The grid's own load work is skipped inside the designer.
        If Me.DesignMode Then Return

        gridEntries.OnLoad()
    End Sub

    Private Sub ucLogEntryViewer_Load(sender As Object, e As EventArgs) Handles Me.Load
        ResizeComponents()
    End Sub

    ''' <summary>
    ''' Fits the grid between the header and footer, giving the grid the space of any box whose text
    ''' is empty or only whitespace.
    ''' </summary>
    Private Sub ResizeComponents()
        If gridEntries Is Nothing Then Return

        Dim topOfEntriesDesired As Integer = gridEntries.Top
        Dim bottomOfEntriesDesired As Integer = gridEntries.Bottom


        If txtHeader.Text.Trim.Length = 0 Then
            txtHeader.Visible = False

            ' With no header, the grid starts where the header would have started.
            topOfEntriesDesired = txtHeader.Top
        Else
            txtHeader.Visible = True
            txtHeader.Height = GetPreferredHeight(txtHeader)

            ' Leaves a 2-pixel gap between the header and the grid.
            topOfEntriesDesired = txtHeader.Bottom + 2
        End If

        If txtFooter.Text.Trim.Length = 0 Then
            txtFooter.Visible = False

            ' With no footer, the grid reaches down to the footer's bottom edge.
            bottomOfEntriesDesired = txtFooter.Bottom
        Else
            txtFooter.Visible = True
            Dim desiredHeight As Integer = GetPreferredHeight(txtFooter)
            ' Top is set before Height so the footer grows upward and its bottom edge stays put.
            ' For example, a bottom of 401 and a desired height of 26 give a Top of 375.
            txtFooter.Top = txtFooter.Bottom - desiredHeight
            txtFooter.Height = desiredHeight

            bottomOfEntriesDesired = txtFooter.Top - 2
        End If

        gridEntries.Top = topOfEntriesDesired
        gridEntries.Height = bottomOfEntriesDesired - topOfEntriesDesired
    End Sub

    Private Function GetLineCount(ofBox As TextBox) As Integer
        ' Reading Handle creates the window if it does not exist yet, so the count is always taken
        ' from a live control.
        Dim lineCount As Integer = SendMessage(ofBox.Handle, EM_GETLINECOUNT, 0, 0)
        ' A box always holds at least one line, so 0 means the message went unanswered (as under
        ' Mono); the count then comes from the box's own mapping of characters to lines, taken
        ' from the first line's number since Mono numbers lines from 1.
        If lineCount < 1 Then lineCount = ofBox.GetLineFromCharIndex(ofBox.TextLength) - ofBox.GetLineFromCharIndex(0) + 1
        Return lineCount
    End Function

    Private Function GetPreferredHeight(ofBox As TextBox) As Integer
        Dim lineCount As Integer = GetLineCount(ofBox)

        ' A box is sized to exactly its text. For example, a font height of 13 and 2 lines give 26
        ' pixels.
        Return ofBox.Font.Height * lineCount
    End Function


    Private Sub ucLogEntryViewer_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' When both texts are empty the anchored grid already fills the control, so no relayout is
        ' needed.
        If Not String.IsNullOrEmpty(Me.HeaderText) OrElse Not String.IsNullOrEmpty(Me.FooterText) Then
            ResizeComponents()
        End If
    End Sub

    Private Sub cmsItemShowHideTags_Click(sender As Object, e As EventArgs) Handles cmsItemShowHideTags.Click
        gridEntries.ShowTagColumn = Not gridEntries.ShowTagColumn
    End Sub

    Private Sub cmsLogGrid_Opening(sender As Object, args As CancelEventArgs) Handles cmsLogGrid.Opening
        ' The label is refreshed on each opening to match the current column state.
        cmsItemShowHideTags.Text = If(gridEntries.ShowTagColumn, "Hide Tags", "Show Tags")

        ' Without a provider, the details item and its separator are hidden rather than disabled.
        If _protoGetter Is Nothing Then
            tssBeforeDetails.Visible = False
            cmsItemShowEntryDetails.Visible = False
            Return
        End If

        Dim ents As Common.Collections.IReadOnlyCollection(Of LogEntry) = Me.Grid.GetSelectedEntries()

        tssBeforeDetails.Visible = True
        cmsItemShowEntryDetails.Visible = True

        ' Details are offered only for exactly one selected entry, and only when the provider has
        ' a prototype for it.
        If ents.Count = 1 Then
            cmsItemShowEntryDetails.Enabled = True
            Dim loadEnt As LogEntry = ents.ElementAtOrDefault(0)

            'Don't show the proto details if there isn't one for that entry.
            If _protoGetter(loadEnt) Is Nothing Then
                cmsItemShowEntryDetails.Enabled = False
            End If
        Else
            cmsItemShowEntryDetails.Enabled = False
        End If
    End Sub

    Private Sub cmsItemShowEntryDetails_Click(sender As Object, e As EventArgs) Handles cmsItemShowEntryDetails.Click
        If _protoGetter Is Nothing Then Return

        Dim ents As Common.Collections.IReadOnlyCollection(Of LogEntry) = Me.Grid.GetSelectedEntries()

        ' This repeats the single-selection check from Opening before the dialog is built.
        If ents.Count <> 1 Then Return

        Dim loadEnt As LogEntry = ents.First()
        Dim proto As LogEntryPrototype = _protoGetter(loadEnt)

        Dim frmProto As New GUI.ucLogEntryPrototypeViewer(proto, _protoGetter.IssuerType(loadEnt), True)
        Using dtls As New Common.GUI.Util.BasicDialog(Of GUI.ucLogEntryPrototypeViewer)("Log Entry Prototype", frmProto, True, True)
            dtls.ShowDialog()
        End Using
        frmProto.Dispose()
    End Sub

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    ''' <summary>Initializes a new instance of a <see cref="ucLogEntryViewer"/>.
    ''' </summary>
    Public Sub New()
        ' The cast makes the call resolve to the Log overload rather than the IPrototypeProvider
        ' one.
        Me.New(CType(Nothing, Log), String.Empty, String.Empty, -1)
    End Sub

    ''' <summary>Initializes a new instance of a <see cref="ucLogEntryViewer"/>.
    ''' </summary>
    ''' <param name="protoProvider">An object that returns the appropriate <see cref="LogEntryPrototype"/> for a given <see cref="LogEntry"/>.</param>
    Public Sub New(protoProvider As IPrototypeProvider)
        Me.New(protoProvider, Nothing, String.Empty, String.Empty, -1)
    End Sub

    ''' <summary>Initializes a new instance of a <see cref="ucLogEntryViewer"/>.
    ''' </summary>
    ''' <param name="l">The <see cref="Log"/> to display.</param>
    ''' <param name="headText">Header text to display about the log.</param>
    ''' <param name="footText">Footer text to display about the log.</param>
    ''' <param name="maxEntries">The maximum number of log entries to show in the grid.  Use -1 to show all that can fit.</param>
    Public Sub New(l As Log, Optional headText As String = "", Optional footText As String = "", Optional maxEntries As Integer = -1)
        Me.New(Nothing, l, headText, footText, maxEntries)

    End Sub

    ''' <summary>Initializes a new instance of a <see cref="ucLogEntryViewer"/>.
    ''' </summary>
    ''' <param name="protoProvider">An object that returns the appropriate <see cref="LogEntryPrototype"/> for a given <see cref="LogEntry"/>.</param>
    ''' <param name="l">The <see cref="Log"/> to display.</param>
    ''' <param name="headText">Header text to display about the log.</param>
    ''' <param name="footText">Footer text to display about the log.</param>
    ''' <param name="maxEntries">The maximum number of log entries to show in the grid.  Use -1 to show all that can fit.</param>
    Public Sub New(protoProvider As IPrototypeProvider, l As Log, Optional headText As String = "", Optional footText As String = "", Optional maxEntries As Integer = -1)


        ' This call is required by the designer.
        InitializeComponent()

        If Me.DesignMode Then Return

        ' Add any initialization after the InitializeComponent() call.
        If gridEntries IsNot Nothing Then
            gridEntries.MaxEntries = maxEntries
            Me.Log = l
        End If


        ' These set the boxes directly rather than through HeaderText and FooterText, so no resize
        ' runs here. The layout is applied on Load.
        txtHeader.Text = headText
        txtFooter.Text = footText

        _protoGetter = protoProvider
    End Sub

End Class
