Imports Common.Collections
Imports Common.Databinding
Imports Common.Logging
Imports Common.Entities.GUI
Imports C1Common
Imports C1Common.FlexGrid
Imports DRANONO.GUI.Controls
Imports System.ComponentModel
Imports System.Windows

Public Class frmSetBusProperties
    Inherits MDTForm

    ''' <summary>
    ''' One shared empty list for every instance, used as the grid's second source here and as its
    ''' placeholder binding after close.
    ''' </summary>
    Private Shared ReadOnly EMPTY_BUS_SRC As New UIDObservableKeyedBindingList(Of Bus)()

    Private Shared ReadOnly BUS_PROP_DESC As Common.Collections.IDictionary(Of String, String) = New Common.Collections.Dictionary(Of String, String) From _
        {{"Priority", Bus.PriorityDescription}}

    Private ReadOnly _editBus As Bus

    Private _notesBinder As FlexGridNoteEditorTie

    ''' <summary>
    ''' Tooltip text is keyed by column name; the shared constructor adds the entity and voltage
    ''' column descriptions to the priority entry.
    ''' </summary>
    Shared Sub New()
        UtilFuncs.AddEntityColumnDescriptions(BUS_PROP_DESC, "bus")
        UtilFuncs.AddVoltageColumnDescriptions(BUS_PROP_DESC, "bus", Nothing)
    End Sub

#Region " Error Logging and Checking "

    Public Overrides Function UpdateAllErrorIndicators(Optional errLog As Log = Nothing) As Log
        ' Base form errors come first, then the per-row checks from TestBus are merged into the
        ' same log.
        errLog = MyBase.UpdateAllErrorIndicators(errLog)
        Return UpdateRowErrorIndicators(errLog)
    End Function

    Protected Overrides Sub ClearErrorIndicators()
        MyBase.ClearErrorIndicators()
        ClearRowErrors(Me.gridBusses, True, False)
    End Sub

    Private Function UpdateRowErrorIndicators(Optional errLog As Log = Nothing) As Log
        Common.Logging.UtilFuncs.ValidateLog(errLog)

        Return errLog.Merge(UpdateRowErrors(Of Bus)(Me.gridBusses, AddressOf TestBus))
    End Function

    Private Function TestBus(b As Bus) As Log
        Dim errLog As New Log()

        'Check ID
        errLog.AddEntry(b.CheckStringID())

        'Check notes
        errLog.AddEntry(b.CheckNotes())

        'Check voltage
        b.CheckVoltage(errLog)

        'Check priority
        b.CheckPriority(errLog)

        Return errLog
    End Function

#End Region

#Region " Form Event Handlers "

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)

        Call DefaultInitializeGrid(Me.gridBusses, True, True)

        RebindBusGrid()

        _notesBinder = New FlexGridNoteEditorTie(Me.gridBusses, "Notes")

        'Merge and format the voltage cells
        MergeDownAllHeaderCells(Me.gridBusses, {"RealVoltage", "ReactiveVoltage"})
        MergeAndFormatVoltageCells(Me.gridBusses, "RealVoltage", "ReactiveVoltage")
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        MyBase.OnFormClosed(e)

        ' Rebinding to the shared empty list detaches the grid from the edited bus when the form
        ' closes, before the notes editor tie is closed.
        RebindGrid(Me.gridBusses, EMPTY_BUS_SRC, EMPTY_BUS_SRC, AddressOf list_SortApplied(Of Bus))
        _notesBinder.Close()
    End Sub

    'Allow ctrl-c to copy selected rows to the clipboard
    Private Sub gridBusses_KeyDown(sender As Object, e As KeyEventArgs) Handles gridBusses.KeyDown
        If e.Control AndAlso e.KeyCode = Forms.Keys.C Then
            'Copy selected rows
            CopySelectedItemsToClipboard(e)
        End If
    End Sub

    Private Sub CopySelectedItemsToClipboard(e As KeyEventArgs)
        'Check that one or more rows are selected before proceeding.
        Dim selectedArchives As Common.Collections.IReadOnlyCollection(Of Bus) = GetSelectedBoundRowItems(Of Bus)(Me.gridBusses, True)

        ' Handled is set only when bound rows are selected; otherwise Ctrl+C falls through to the
        ' grid's own AutoClipboard copy.
        If selectedArchives.Count > 0 Then
            'Copy them to the clipboard
            Call UtilFuncs.CopyItemsToClipboard(selectedArchives, "Archive", Nothing, Nothing)

            'Indicate that the ctrl-c was handled
            e.Handled = True
        End If
    End Sub

    Private Sub gridBusses_MouseMove(sender As Object, e As MouseEventArgs) Handles gridBusses.MouseMove
        Call HandleAllToolTip(Me.gridBusses, BUS_PROP_DESC, Me.toolTip, 13, e, True, False, True, 8, True)
    End Sub

#End Region

#Region " Databinding "

    Private Sub RebindBusGrid()
        ' The grid is bound to a one-item list holding only the bus passed to the constructor, so
        ' this form never shows more than that one row.
        Dim modBuses As New BindingList(Of Bus) From {_editBus}

        'Rebind grids as applicable
        RebindGrid(Me.gridBusses, modBuses, EMPTY_BUS_SRC, Nothing)
    End Sub

#End Region

    ''' <summary>
    ''' Initializes a new <see cref="frmSetBusProperties"/> instance
    ''' </summary>
    ''' <param name="bus2Edit">The bus whose properties you want to set using this form.</param>
    ''' <param name="utils">The <see cref="SubformUtilities"/> instance to use with this form.</param>
    Public Sub New(bus2Edit As Bus, utils As SubformUtilities)
        MyBase.New(utils)
        Call InitializeComponent()

        ' OnLoad reads this through RebindBusGrid, so it must be set before the form is shown.
        _editBus = bus2Edit
    End Sub
End Class
