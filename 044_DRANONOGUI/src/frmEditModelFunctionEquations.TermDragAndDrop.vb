' Handles drag-and-drop, clipboard copy, message display and a tooltip for the model function
' form's function grid and its six term grids (current and potential simple, parallel and M of N
' cutsets). Holding Ctrl in a term grid calls EnterDragMode, and while _inDragMode is set a mouse
' press starts a Copy drag of that grid's selected bound rows; releasing Ctrl calls ExitDragMode.
' A grid accepts a drag in DragOver only when the data carries one cutset or a LinkedList of
' cutsets of its own kind. DragDrop then passes a single item to a per-item drop method, or loops
' the list through that method. Delete presses size shared progress tracking to the selection,
' context menu items copy grid contents, and show-all-messages items run the data tester on the
' selected entity.
Imports System.ComponentModel
Imports Common.Collections
Imports Common.Databinding
Imports Common.Entities
Imports Common.GUI.CustomControls.Databinding
Imports Common.GUI.CustomControls.Grid
Imports Common.GUI.Util
Imports Common.Logging
Imports Common.Logging.GUI
Imports DRANONO.EditContext
Imports DRANONO.GUI.UtilFuncs
Partial Public Class frmEditModelFunctionEquations
    Inherits TMOModelForm

#Region "Messages"

    ''' <summary>
    ''' Shared OK-style message manager with a 500 by 125 box and the caption "Deletion Failed".
    ''' Because it is Shared, one instance serves every open copy of this form.
    ''' </summary>
    Private Shared ReadOnly MMRemoveFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , , True, , "Deletion Failed")
    ''' <summary>
    ''' Counterpart of MMRemoveFailed for failed additions. It is built with the same style, size
    ''' and flags, so the two failures look alike.
    ''' </summary>
    Private Shared ReadOnly MMAddFailed As New LogMessageManager(GraphicalMessageManager.Style.OK, New Size(500, 125), Nothing, , , , True, , "Addition Failed")
#End Region '/Message definitions.

#Region "Constants"

    ''' <summary>
    ''' Empty binding list of model functions, held in a Shared field. One list object serves every
    ''' instance of the form, so anything added to it would be seen wherever it is used.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_FUNC_SRC As UIDObservableKeyedBindingList(Of ModelFunction) = New UIDObservableKeyedBindingList(Of ModelFunction)()
    ''' <summary>
    ''' Empty list of model components, with the same one-object-for-all-instances rule as
    ''' EMPTY_MOD_FUNC_SRC.
    ''' </summary>
    Private Shared ReadOnly EMPTY_MOD_COMP_SRC As UIDObservableKeyedBindingList(Of ModelComponent) = New UIDObservableKeyedBindingList(Of ModelComponent)()
    ''' <summary>
    ''' These three empty cutset lists, one for each cutset kind, are Shared in the same way. Each
    ''' is typed to its own cutset class, so one cannot stand in for another.
    ''' </summary>
    Private Shared ReadOnly EMPTY_SIMPLE_CUTSET_SOURCE As UIDObservableKeyedBindingList(Of SimpleCutset) = New UIDObservableKeyedBindingList(Of SimpleCutset)()
    Private Shared ReadOnly EMPTY_PARALLEL_CUTSET_SOURCE As UIDObservableKeyedBindingList(Of ParallelCutset) = New UIDObservableKeyedBindingList(Of ParallelCutset)()
    Private Shared ReadOnly EMPTY_MOFN_CUTSET_SOURCE As UIDObservableKeyedBindingList(Of MofNCutset) = New UIDObservableKeyedBindingList(Of MofNCutset)()

#Region "Drag and Drop"

    'to make reading the code easier.
    Private Shared ReadOnly SIMPLE_TERM_PROP As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(SimpleCutset))("Term")

#End Region '/Drag and Drop

#Region "Property Descriptions"

    ''' <summary>
    ''' Maps a model function property name to its description text. The 23 passed to the
    ''' constructor is only the dictionary's initial capacity; it neither limits nor requires the
    ''' number of entries, which here is two.
    ''' </summary>
    Private Shared ReadOnly MODFUNC_PROP_DESCS As New Dictionary(Of String, String)(23) From {
        {"StringID", "The name of the model function."},
        {"Notes", "Any user supplied notes associated with the model function."}
    }
    ''' <summary>
    ''' Descriptions for the contributing component columns, keyed by property name. Reading a name
    ''' that is not listed through the indexer throws KeyNotFoundException, so names outside these
    ''' two need TryGetValue or ContainsKey.
    ''' </summary>
    Private Shared ReadOnly CONTRIBCOMP_PROP_DESCS As New Dictionary(Of String, String)(2) From {
        {"StringID", "The list of components from which to choose those that contribute to the overall failure rate of the model function."},
        {"Quantity", "The number of this component contributing to the term / the total number available in the model."}
    }
    ''' <summary>
    ''' Simple cutset descriptions. The default string comparer is ordinal and case-sensitive, so
    ''' keys such as "Term_NoBind" must match a property name exactly, including the underscore and
    ''' case; a plain "Term" has no entry here.
    ''' </summary>
    Private Shared ReadOnly SIMPLE_CS_PROP_DESCS As New Dictionary(Of String, String)(4) From {
        {"StringID", "The name of the simple cutset."},
        {"Term_NoBind", "The current equation term represented by this simple cutset."},
        {"TermCount", "The number of instances of the equation term represented by this simple cutset."},
        {"Notes", "Any user supplied notes associated with the simple cutset."}
    }
    ''' <summary>
    ''' Parallel cutset descriptions. There are three entries, with TotalTermCount in place of the
    ''' per-term TermCount used for simple cutsets.
    ''' </summary>
    Private Shared ReadOnly PAR_CS_PROP_DESCS As New Dictionary(Of String, String)(3) From {
        {"StringID", "The name of the parallel cutset."},
        {"TotalTermCount", "The total number of instances of all equation terms represented by this parallel cutset."},
        {"Notes", "Any user supplied notes associated with the parallel cutset."}
    }
    ''' <summary>
    ''' M of N cutset descriptions. The keys "M" and "N" are single uppercase letters, and because
    ''' the lookup is case-sensitive, "m" or "n" would not be found.
    ''' </summary>
    Private Shared ReadOnly MOFN_CS_PROP_DESCS As New Dictionary(Of String, String)(4) From {
        {"StringID", "The name of the M of N cutset."},
        {"M", "The value of M in this M of N cutset."},
        {"N", "The value of N in this M of N cutset."},
        {"Notes", "Any user supplied notes associated with the M of N cutset."}
    }

#End Region '/Property Descriptions

#Region "implicit properties"
#End Region
#End Region '/Constants

#Region "Drag and Drop"

#Region "Simple Cutsets"

#Region "Current Simple"

    ''' <summary>
    ''' Pulls the LinkedList payload and hands each cutset, in list order, to DropCurrSimpleTerm. It
    ''' passes the source's AllowedEffect rather than the Effect set in DragOver. An empty list
    ''' makes no calls. It is reached from gridCurrSimpleTerms_DragDrop after GetDataPresent has
    ''' confirmed the list format.
    ''' </summary>
    Private Sub DropMultipleCurrSimple(e As DragEventArgs)

        ' GetData with a Type looks up the format named by that type's full name. For a generic
        ' type the name includes the element type, so a LinkedList of parallel or M of N cutsets
        ' does not match here.
        Dim droppedArray As LinkedList(Of SimpleCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of SimpleCutset))), LinkedList(Of SimpleCutset))
        For Each dropped As SimpleCutset In droppedArray
            DropCurrSimpleTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' The single-cutset format is tested before the list format. If a data object carried both,
    ''' only the single item would be dropped and the list ignored. Data with neither format falls
    ''' through silently.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridCurrSimpleTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of SimpleCutset))
        Dim sbt As Type = GetType(SimpleCutset)

        If (e.Data.GetDataPresent(sbt)) Then
            DropSingleCurrSimple(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultipleCurrSimple(e)
        End If
    End Sub

    ''' <summary>
    ''' Either simple cutset format is accepted with Copy, matching the only effect the drag sources
    ''' offer in DoDragDrop. Leaving None shows the no-drop cursor, and WinForms then does not raise
    ''' DragDrop for this grid.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridCurrSimpleTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of SimpleCutset))
        Dim sbt As Type = GetType(SimpleCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(sbt) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If

    End Sub

    ''' <summary>
    ''' Ctrl passes this grid to EnterDragMode, so the next mouse press starts a drag instead of an
    ''' ordinary click. Delete removes nothing in this handler; it only prepares progress tracking
    ''' sized to the current selection.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridCurrSimpleTerms.KeyDown

        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridCurrSimpleTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Example: with four rows selected, deleteCount is 4, and both _opProg and the general
            ' progress bar are reset with 4 as their first argument and zeroes after it. The bar
            ' is captioned "Deleting".
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrSimpleTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Pairs with KeyDown. Key events go only to the focused control, so if Ctrl is released after
    ''' focus has moved elsewhere, this grid never sees the KeyUp.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridCurrSimpleTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridCurrSimpleTerms)
        End If
    End Sub

    ''' <summary>
    ''' While _inDragMode is set, a press starts a drag of the grid's selected bound SimpleCutset
    ''' rows, offering only Copy. DoDragDrop blocks until the drop ends. The receiving handlers look
    ''' for a LinkedList(Of SimpleCutset) or a single SimpleCutset, so the payload's runtime type
    ''' decides whether any grid accepts it.
    ''' </summary>
    Private Sub gridCurrSimpleTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridCurrSimpleTerms.MouseDown
        If (_inDragMode) Then
            gridCurrSimpleTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SimpleCutset)(gridCurrSimpleTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#Region "Potential Simple"

    Private Sub DropPotSimpleTerm(dropped As SimpleCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Casts the payload to SimpleCutset and hands it to DropPotSimpleTerm with the source's
    ''' AllowedEffect. The DirectCast would throw InvalidCastException for any other type, which the
    ''' GetDataPresent check in the caller rules out.
    ''' </summary>
    Private Sub DropSinglePotSimple(e As DragEventArgs)
        Dim sbt As Type = GetType(SimpleCutset)
        DropPotSimpleTerm(DirectCast(e.Data.GetData(sbt), SimpleCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Same loop as DropMultipleCurrSimple, aimed at the potential grid. Each list element goes to
    ''' DropPotSimpleTerm in order, and an empty list does nothing.
    ''' </summary>
    Private Sub DropMultiplePotSimple(e As DragEventArgs)
        Dim droppedArray As LinkedList(Of SimpleCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of SimpleCutset))), LinkedList(Of SimpleCutset))
        For Each dropped As SimpleCutset In droppedArray
            DropPotSimpleTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same precedence as the current simple grid: a single SimpleCutset is tried before a
    ''' list.
    ''' </summary>
    Private Sub gridPotSimpleTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridPotSimpleTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of SimpleCutset))
        Dim sbt As Type = GetType(SimpleCutset)

        If (e.Data.GetDataPresent(sbt)) Then
            DropSinglePotSimple(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultiplePotSimple(e)
        End If

    End Sub

    ''' <summary>
    ''' Accepts the same two formats as the current simple grid, so either simple grid can receive
    ''' rows dragged from the other, or from itself.
    ''' </summary>
    Private Sub gridPotSimpleTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridPotSimpleTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of SimpleCutset))
        Dim sbt As Type = GetType(SimpleCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(sbt) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Same key handling as the current simple grid, scoped to gridPotSimpleTerms. Ctrl hands this
    ''' grid to EnterDragMode, and Delete sizes the progress tracking.
    ''' </summary>
    Private Sub gridPotSimpleTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPotSimpleTerms.KeyDown
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridPotSimpleTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Only this grid's selection is counted; rows selected in other grids do not add to
            ' the total.
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotSimpleTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Releasing Ctrl ends drag mode for the potential simple grid, balancing the EnterDragMode
    ''' call made on key down.
    ''' </summary>
    Private Sub gridPotSimpleTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridPotSimpleTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridPotSimpleTerms)
        End If
    End Sub

    ''' <summary>
    ''' Drag source for the potential simple grid. It uses the same payload rules and Copy-only
    ''' effect as the current simple grid.
    ''' </summary>
    Private Sub gridPotSimpleTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridPotSimpleTerms.MouseDown
        If (_inDragMode) Then
            gridPotSimpleTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of SimpleCutset)(gridPotSimpleTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#End Region

#Region "Parallel Cutsets"

#Region "Current Parallel"

    Private Sub DropCurrParTerm(dropped As ParallelCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Casts the payload to ParallelCutset and passes it to DropCurrParTerm along with the source's
    ''' AllowedEffect.
    ''' </summary>
    Private Sub DropSingleCurrParallel(e As DragEventArgs)
        Dim sbt As Type = GetType(ParallelCutset)
        DropCurrParTerm(DirectCast(e.Data.GetData(sbt), ParallelCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Drops each ParallelCutset of the dragged list into the current parallel grid, in list order.
    ''' An empty list makes no calls.
    ''' </summary>
    Private Sub DropMultipleCurrParallel(e As DragEventArgs)
        Dim droppedArray As LinkedList(Of ParallelCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of ParallelCutset))), LinkedList(Of ParallelCutset))
        For Each dropped As ParallelCutset In droppedArray
            DropCurrParTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' DragOver has already refused simple and M of N cutsets. This order still gives a single
    ''' ParallelCutset priority over a list of them.
    ''' </summary>
    Private Sub gridCurrParTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridCurrParTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of ParallelCutset))
        Dim pcst As Type = GetType(ParallelCutset)

        If (e.Data.GetDataPresent(pcst)) Then
            DropSingleCurrParallel(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultipleCurrParallel(e)
        End If
    End Sub

    ''' <summary>
    ''' Only ParallelCutset formats are accepted, so dragging rows of another cutset kind onto this
    ''' grid shows the no-drop cursor and never reaches DragDrop.
    ''' </summary>
    Private Sub gridCurrParTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridCurrParTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of ParallelCutset))
        Dim pcst As Type = GetType(ParallelCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(pcst) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode for the current parallel grid; Delete prepares deletion progress for
    ''' its selected rows.
    ''' </summary>
    Private Sub gridCurrParTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridCurrParTerms.KeyDown
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridCurrParTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' With no rows selected, deleteCount is 0 and both progress trackers are reset to
            ' zero.
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrParTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Leaves drag mode when Ctrl is released over the current parallel grid.
    ''' </summary>
    Private Sub gridCurrParTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridCurrParTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridCurrParTerms)
        End If
    End Sub

    ''' <summary>
    ''' Starts a Copy-only drag of the selected ParallelCutset rows while drag mode is on. Any
    ''' parallel grid's DragOver accepts it if the payload is a single ParallelCutset or a
    ''' LinkedList of them.
    ''' </summary>
    Private Sub gridCurrParTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridCurrParTerms.MouseDown
        If (_inDragMode) Then
            gridCurrParTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ParallelCutset)(gridCurrParTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#Region "Potential Parallel"

    Private Sub DropPotParTerm(dropped As ParallelCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Single ParallelCutset drop for the potential grid, forwarded to DropPotParTerm with the
    ''' source's AllowedEffect.
    ''' </summary>
    Private Sub DropSinglePotParallel(e As DragEventArgs)
        Dim sbt As Type = GetType(ParallelCutset)
        DropPotParTerm(DirectCast(e.Data.GetData(sbt), ParallelCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List drop for the potential parallel grid. Elements are passed one at a time, in order, to
    ''' DropPotParTerm.
    ''' </summary>
    Private Sub DropMultiplePotParallel(e As DragEventArgs)
        Dim droppedArray As LinkedList(Of ParallelCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of ParallelCutset))), LinkedList(Of ParallelCutset))
        For Each dropped As ParallelCutset In droppedArray
            DropPotParTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' The single-item check runs first, then the list check, so the two formats cannot both be
    ''' dropped from one event.
    ''' </summary>
    Private Sub gridPotParTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridPotParTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of ParallelCutset))
        Dim pcst As Type = GetType(ParallelCutset)

        If (e.Data.GetDataPresent(pcst)) Then
            DropSinglePotParallel(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultiplePotParallel(e)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the current parallel grid's DragOver, letting parallel cutsets move between the two
    ''' parallel grids.
    ''' </summary>
    Private Sub gridPotParTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridPotParTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of ParallelCutset))
        Dim pcst As Type = GetType(ParallelCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(pcst) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Key handling for the potential parallel grid: Ctrl enters drag mode, and Delete resets the
    ''' progress trackers to the selected row count.
    ''' </summary>
    Private Sub gridPotParTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPotParTerms.KeyDown
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridPotParTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Counts the selected rows of gridPotParTerms only.
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotParTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Ends drag mode for the potential parallel grid on Ctrl release.
    ''' </summary>
    Private Sub gridPotParTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridPotParTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridPotParTerms)
        End If
    End Sub

    ''' <summary>
    ''' Drag source for the potential parallel grid, carrying its selected bound ParallelCutset
    ''' rows.
    ''' </summary>
    Private Sub gridPotParTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridPotParTerms.MouseDown
        If (_inDragMode) Then
            gridPotParTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of ParallelCutset)(gridPotParTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#End Region

#Region "MofN Cutsets"

#Region "Current MofN"

    Private Sub DropCurrMofNTerm(dropped As MofNCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Casts the payload to MofNCutset and forwards it to DropCurrMofNTerm with the source's
    ''' AllowedEffect.
    ''' </summary>
    Private Sub DropSingleCurrMofN(e As DragEventArgs)
        Dim mbt As Type = GetType(MofNCutset)
        DropCurrMofNTerm(DirectCast(e.Data.GetData(mbt), MofNCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' Loops a dragged list of M of N cutsets into the current grid, one DropCurrMofNTerm call per
    ''' element, in order.
    ''' </summary>
    Private Sub DropMultipleCurrMofN(e As DragEventArgs)
        Dim droppedArray As LinkedList(Of MofNCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of MofNCutset))), LinkedList(Of MofNCutset))
        For Each dropped As MofNCutset In droppedArray
            DropCurrMofNTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' A single MofNCutset takes priority over a list; data of neither format is ignored.
    ''' </summary>
    Private Sub gridCurrMofNTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridCurrMofNTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of MofNCutset))
        Dim mbt As Type = GetType(MofNCutset)

        If (e.Data.GetDataPresent(mbt)) Then
            DropSingleCurrMofN(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultipleCurrMofN(e)
        End If
    End Sub

    ''' <summary>
    ''' Accepts only M of N formats, so simple and parallel cutsets cannot be dropped onto this
    ''' grid.
    ''' </summary>
    Private Sub gridCurrMofNTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridCurrMofNTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of MofNCutset))
        Dim mbt As Type = GetType(MofNCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(mbt) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode for the current M of N grid; Delete sizes the deletion progress to its
    ''' selection.
    ''' </summary>
    Private Sub gridCurrMofNTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridCurrMofNTerms.KeyDown
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridCurrMofNTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Example: two selected rows give deleteCount 2, which is passed as the first argument
            ' of both resets.
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridCurrMofNTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Ends drag mode for the current M of N grid when Ctrl is released.
    ''' </summary>
    Private Sub gridCurrMofNTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridCurrMofNTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridCurrMofNTerms)
        End If
    End Sub

    ''' <summary>
    ''' Starts a Copy-only drag of the selected MofNCutset rows while drag mode is on.
    ''' </summary>
    Private Sub gridCurrMofNTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridCurrMofNTerms.MouseDown
        If (_inDragMode) Then
            gridCurrMofNTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of MofNCutset)(gridCurrMofNTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#Region "Potential MofN"

    Private Sub DropPotMofNTerm(dropped As MofNCutset, effect As DragDropEffects)

    End Sub

    ''' <summary>
    ''' Single MofNCutset drop for the potential grid, forwarded to DropPotMofNTerm.
    ''' </summary>
    Private Sub DropSinglePotMofN(e As DragEventArgs)
        Dim mbt As Type = GetType(MofNCutset)
        DropPotMofNTerm(DirectCast(e.Data.GetData(mbt), MofNCutset), e.AllowedEffect)
    End Sub

    ''' <summary>
    ''' List drop for the potential M of N grid, forwarding each element in order; an empty list
    ''' does nothing.
    ''' </summary>
    Private Sub DropMultiplePotMofN(e As DragEventArgs)
        Dim droppedArray As LinkedList(Of MofNCutset) = DirectCast(e.Data.GetData(GetType(LinkedList(Of MofNCutset))), LinkedList(Of MofNCutset))
        For Each dropped As MofNCutset In droppedArray
            DropPotMofNTerm(dropped:=dropped, effect:=e.AllowedEffect)
        Next
    End Sub

    ''' <summary>
    ''' Uses the same single-before-list precedence as every other term grid.
    ''' </summary>
    Private Sub gridPotMofNTerms_DragDrop(sender As Object, e As DragEventArgs) Handles gridPotMofNTerms.DragDrop
        Dim llbt As Type = GetType(LinkedList(Of MofNCutset))
        Dim mbt As Type = GetType(MofNCutset)

        If (e.Data.GetDataPresent(mbt)) Then
            DropSinglePotMofN(e)
        ElseIf (e.Data.GetDataPresent(llbt)) Then
            DropMultiplePotMofN(e)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same M of N formats as the current M of N grid, so the two grids can exchange rows.
    ''' </summary>
    Private Sub gridPotMofNTerms_DragOver(sender As Object, e As DragEventArgs) Handles gridPotMofNTerms.DragOver
        Dim llbt As Type = GetType(LinkedList(Of MofNCutset))
        Dim mbt As Type = GetType(MofNCutset)

        If e.Data.GetDataPresent(llbt) OrElse e.Data.GetDataPresent(mbt) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Ctrl enters drag mode and Delete resets the progress trackers, scoped to the potential M of
    ''' N grid.
    ''' </summary>
    Private Sub gridPotMofNTerms_KeyDown(sender As Object, e As KeyEventArgs) Handles gridPotMofNTerms.KeyDown
        If (e.KeyCode = Keys.ControlKey) Then
            EnterDragMode(gridPotMofNTerms)
        ElseIf (e.KeyCode = Keys.Delete) Then
            ' Only gridPotMofNTerms' selection is counted.
            Dim deleteCount As Integer = C1Common.FlexGrid.UtilFuncs.SelectedRowCount(gridPotMofNTerms, True)
            _opProg.Reset(deleteCount, 0)
            ResetGeneralProgressBar(deleteCount, 0, 0, True, 0, "Deleting")
        End If
    End Sub

    ''' <summary>
    ''' Ends drag mode for the potential M of N grid on Ctrl release.
    ''' </summary>
    Private Sub gridPotMofNTerms_KeyUp(sender As Object, e As KeyEventArgs) Handles gridPotMofNTerms.KeyUp
        If (e.KeyCode = Keys.ControlKey) Then
            ExitDragMode(gridPotMofNTerms)
        End If
    End Sub

    ''' <summary>
    ''' Drag source for the potential M of N grid, offering only Copy.
    ''' </summary>
    Private Sub gridPotMofNTerms_MouseDown(sender As Object, e As MouseEventArgs) Handles gridPotMofNTerms.MouseDown
        If (_inDragMode) Then
            gridPotMofNTerms.DoDragDrop(C1Common.FlexGrid.UtilFuncs.GetSelectedBoundRowItems(Of MofNCutset)(gridPotMofNTerms, True), DragDropEffects.Copy)
        End If
    End Sub

#End Region

#End Region

#End Region '/Drag and Drop

#Region "Copy and Paste"

#Region "function"

    ''' <summary>
    ''' DataAndColumnHeaders puts the function grid's column header row on the clipboard together
    ''' with its data.
    ''' </summary>
    Private Sub cmsItemFuncCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemFuncCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    ''' <summary>
    ''' ClipboardCopyModeEnum.None copies the function grid's data without the header row, for
    ''' pasting under existing headings.
    ''' </summary>
    Private Sub cmsItemFuncCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemFuncCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridFuncs, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "current simple"

    ''' <summary>
    ''' Copies the current simple grid's data with column headers.
    ''' </summary>
    Private Sub cmsItemCurrSimpCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrSimpleTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    ''' <summary>
    ''' Copies the current simple grid's data without column headers.
    ''' </summary>
    Private Sub cmsItemCurrSimpCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrSimpleTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "potential simple"

    ''' <summary>
    ''' Same pair of copy modes for the potential simple grid, starting here with headers.
    ''' </summary>
    Private Sub cmsItemPotSimpCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotSimpleTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    Private Sub cmsItemPotSimpCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotSimpleTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "current parallel"

    ''' <summary>
    ''' Copies the current parallel grid with headers; the handler after it omits them.
    ''' </summary>
    Private Sub cmsItemCurrParCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrParTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    Private Sub cmsItemCurrParCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrParTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "potential parallel"

    ''' <summary>
    ''' Copies the potential parallel grid with headers; the handler after it omits them.
    ''' </summary>
    Private Sub cmsItemPotParCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotParCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotParTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    Private Sub cmsItemPotParCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotParCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotParTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "current MofN"

    ''' <summary>
    ''' Copies the current M of N grid with headers; the handler after it omits them.
    ''' </summary>
    Private Sub cmsItemCurrMofNCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrMofNTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    Private Sub cmsItemCurrMofNCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridCurrMofNTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#Region "potential MofN"

    ''' <summary>
    ''' Copies the potential M of N grid with headers; the handler after it omits them.
    ''' </summary>
    Private Sub cmsItemPotMofNCopyWithHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNCopyWithHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotMofNTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataAndColumnHeaders)
    End Sub

    Private Sub cmsItemPotMofNCopyWithoutHead_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNCopyWithoutHead.Click
        C1Common.FlexGrid.UtilFuncs.CopyGridData(gridPotMofNTerms, C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None)
    End Sub

#End Region

#End Region '/Copy and Paste

#Region "Show All Messages"

#Region "Funcs"

    ''' <summary>
    ''' When GetSelectedModFunc yields Nothing, the click does nothing and no dialog appears.
    ''' </summary>
    Private Sub cmsItemFuncShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemFuncShowAllMsgs.Click
        Dim mf As ModelFunction = GetSelectedModFunc()

        If (mf IsNot Nothing) Then
            ' MMShowAllMessages is reached through the TMOForm type, so it is one Shared manager
            ' for every show-all handler. Each handler sets HeaderText before Show so that an
            ' earlier entity's header does not carry over.
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of " & mf.GetTypeAndIDString

            ' Runs the data tester on the function at click time and passes its result straight to
            ' Show, so the dialog reflects the current data.
            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(mf))

        End If

    End Sub

#End Region

#Region "Terms"

#Region "Simple"

#Region "potential"

    ''' <summary>
    ''' Reads the selection from the potential simple grid and prefixes the header with "potential",
    ''' so the dialog tells which list the cutset came from.
    ''' </summary>
    Private Sub cmsItemPotSimpleShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotSimpleShowAllMsgs.Click
        Dim sc As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridPotSimpleTerms)

        If (sc IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & sc.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(sc))
        End If
    End Sub
#End Region

#Region "current"
    ''' <summary>
    ''' Same as the potential handler but reads gridCurrSimpleTerms, and the header says "current".
    ''' </summary>
    Private Sub cmsItemCurrSimpleShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrSimpleShowAllMsgs.Click
        Dim sc As SimpleCutset = GetSelectedCutset(Of SimpleCutset)(gridCurrSimpleTerms)

        If (sc IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of current " & sc.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(sc))
        End If
    End Sub
#End Region

#End Region

#Region "Parallel"

#Region "potential"
    ''' <summary>
    ''' Tests the selected potential parallel cutset. No selection means no dialog.
    ''' </summary>
    Private Sub cmsItemPotParShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotParShowAllMsgs.Click
        Dim ps As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridPotParTerms)

        If (ps IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & ps.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(ps))
        End If
    End Sub

#End Region

#Region "current"
    ''' <summary>
    ''' Tests the selected current parallel cutset, setting the header before showing the results.
    ''' </summary>
    Private Sub cmsItemCurrParShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrParShowAllMsgs.Click
        Dim ps As ParallelCutset = GetSelectedCutset(Of ParallelCutset)(gridCurrParTerms)

        If (ps IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of current " & ps.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(ps))
        End If
    End Sub
#End Region

#End Region

#Region "MofN"

#Region "potential"
    ''' <summary>
    ''' Tests the selected potential M of N cutset. No selection means no dialog.
    ''' </summary>
    Private Sub cmsItemPotMofNShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemPotMofNShowAllMsgs.Click
        Dim ms As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridPotMofNTerms)

        If (ms IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of potential " & ms.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(ms))
        End If
    End Sub
#End Region

#Region "current"
    ''' <summary>
    ''' Tests the selected current M of N cutset, setting the header before showing the results.
    ''' </summary>
    Private Sub cmsItemCurrMofNShowAllMsgs_Click(sender As Object, e As EventArgs) Handles cmsItemCurrMofNShowAllMsgs.Click
        Dim ms As MofNCutset = GetSelectedCutset(Of MofNCutset)(gridCurrMofNTerms)

        If (ms IsNot Nothing) Then
            TMOForm.MMShowAllMessages.HeaderText = "The following are all reported messages of current " & ms.GetTypeAndIDString

            TMOForm.MMShowAllMessages.Show(MyModelDataTester.Test(ms))
        End If
    End Sub
#End Region

#End Region

#End Region

#End Region '/Show All Messages

#Region "Tool Tips"

    ''' <summary>
    ''' Runs on every mouse move over gbFuncs. It hands the group box, the form's toolTip and the
    ''' mouse arguments to HandleAllToolTip, so any work done there repeats at mouse-move frequency.
    ''' </summary>
    Private Sub gbFuncs_MouseMove(sender As Object, e As MouseEventArgs) Handles gbFuncs.MouseMove
        UtilFuncs.HandleAllToolTip(gbFuncs, Me.toolTip, e, True, 8)
    End Sub

#End Region '/Tool tips

#Region "BeforeDragRow"

#Region "Functions"

    Private Sub gridFuncs_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridFuncs.BeforeDragRow

    End Sub

#End Region

#Region "Simple"

#Region "Current"

    Private Sub gridCurrSimpleTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridCurrSimpleTerms.BeforeDragRow

    End Sub

#End Region

#Region "Potential"

    Private Sub gridPotSimpleTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPotSimpleTerms.BeforeDragRow

    End Sub

#End Region

#End Region

#Region "Parallel"

#Region "Current"

    Private Sub gridCurrParTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridCurrParTerms.BeforeDragRow

    End Sub

#End Region

#Region "Potential"

    Private Sub gridPotParTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPotParTerms.BeforeDragRow

    End Sub

#End Region

#End Region

#Region "MofN"

#Region "Current"

    Private Sub gridCurrMofNTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridCurrMofNTerms.BeforeDragRow

    End Sub

#End Region

#Region "Potential"

    Private Sub gridPotMofNTerms_BeforeDragRow(sender As Object, e As C1.Win.C1FlexGrid.DragRowColEventArgs) Handles gridPotMofNTerms.BeforeDragRow

    End Sub

#End Region

#End Region

#End Region '/BeforeDragRow

End Class
