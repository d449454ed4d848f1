Option Strict On
Option Explicit On
Option Infer Off

Imports System.ComponentModel
Imports System.Windows.Forms
Imports MDT.Entities

''' <summary>
''' User Control for finding nodes in a LibraryLimbsControl
''' </summary>
Public Class ucFindNode

#Region " Data Members "

    ''' <summary>
    ''' The MatchOptions that the user wants to use when searching
    ''' for Nodes
    ''' </summary>
    Public Enum MatchOptionsEnum
        ''' <summary>
        ''' NodeName must contain TextToFind. 
        ''' </summary>
        Contains
        ''' <summary>
        ''' NodeName must be equal to TextToFind. 
        ''' </summary>
        WholeWord
        ''' <summary>
        ''' NodeName must start with TextToFind. 
        ''' </summary>
        BeginsWith
        ''' <summary>
        ''' NodeName must end with TextToFind. 
        ''' </summary>
        EndsWith
    End Enum

#End Region ' Data Members

#Region " Events "

    ''' <summary>
    ''' Raised when the user has requested a find to be performed
    ''' </summary>
    Public Event OnFindNode(sender As ucFindNode, nodeName As FindNodeEventArgs)

    ''' <summary>
    ''' Raised whenever the user changes anything related to an active 
    ''' find operation
    ''' </summary>
    Public Event OnTextChanged(sender As ucFindNode, nodeName As FindNodeEventArgs)

    ''' <summary>
    ''' Raised whenever the user changes anything related to an active 
    ''' find operation
    ''' </summary>
    Public Event OnBeforeTextChanged(sender As ucFindNode, nodeName As FindNodeEventArgs)

#End Region ' Events

#Region " Properties / Functions "

    ''' <summary>
    ''' Activates this control and gives the textbox focus
    ''' </summary>
    Public Sub Activate()
        ' Selecting all the text means typing replaces the last search text instead of adding to
        ' it.
        txtNodeName.Focus()
        txtNodeName.SelectAll()
    End Sub

    ''' <summary>
    ''' Gets which MatchOptions the user wants to use when searching
    ''' for Nodes
    ''' </summary>
    Public ReadOnly Property MatchOptions() As MatchOptionsEnum
        Get
            If Me.rbContains.Checked Then
                Return MatchOptionsEnum.Contains
            ElseIf Me.rbWholeWord.Checked Then
                Return MatchOptionsEnum.WholeWord
            ElseIf Me.rbBeginsWith.Checked Then
                Return MatchOptionsEnum.BeginsWith
            ElseIf Me.rbEndsWith.Checked Then
                Return MatchOptionsEnum.EndsWith
            Else
                ' Reached only if no radio button is checked, so the default is a Contains match.
                Return MatchOptionsEnum.Contains
            End If
        End Get
    End Property ' MatchOptions As MatchOptionsEnum

    ''' <summary>
    ''' Gets whether to search for a Node with a case-sensitive match
    ''' </summary>
    Public ReadOnly Property MatchCase() As Boolean
        Get
            Return Me.ckbMatchCase.Checked
        End Get
    End Property ' MatchCase As Boolean

    ''' <summary>
    ''' Whether or not the user wants the find to include searching the notes.
    ''' </summary>
    Public ReadOnly Property SearchNotes As Boolean
        Get
            Return Me.ckbSearchNotes.Checked
        End Get
    End Property

    Public ReadOnly Property RequireFragility As Boolean
        Get
            Return Me.ckbHasFragility.Checked
        End Get
    End Property

    ''' <summary>
    ''' Backed by the box labelled "Has Failure Modes".
    ''' </summary>
    Public ReadOnly Property RequireFailureModes As Boolean
        Get
            Return Me.ckbHasUnrel.Checked
        End Get
    End Property
    ''' <summary>
    ''' Clears the text from the NodeName TextBox.  This
    ''' action should not perform a find within the current tree.
    ''' </summary>
    Public Sub Clear()
        ' If the box held text, clearing it raises TextChanged, which raises OnTextChanged with
        ' empty text and updates the count label.
        Me.txtNodeName.Clear()
    End Sub ' Clear

#End Region ' Properties / Functions

#Region " Event Handlers "

    ''' <summary>
    ''' User clicked middle FindButton
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        RaiseFindNode()
    End Sub ' btnFind_Click

    ''' <summary>
    ''' Makes a FindOptions from the current state of the UserControl
    ''' </summary>
    ''' <returns></returns>
    Private Function MakeFindOptions() As FindNodeEventArgs
        ' Arguments go in constructor order: fragility comes before failure modes.
        Return New FindNodeEventArgs(Me.txtNodeName.Text, Me.MatchOptions, Me.MatchCase, Me.SearchNotes, Me.RequireFragility, Me.RequireFailureModes)
    End Function ' MakeFindOptions() As FindOptions

    ''' <summary>
    ''' Handles key presses for the entire UserControl by raising the 
    ''' FindNode event when the user hits Enter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub ucFindNode_KeyPress(sender As Object, e As KeyPressEventArgs) Handles Me.KeyPress
        ' ControlChars.Cr is the character the Enter key sends in KeyPress.
        If e.KeyChar = ControlChars.Cr Then
            RaiseFindNode()
        End If
    End Sub ' ucFindNode_KeyPress

    ''' <summary>
    ''' Handles key presses for the NodeName textbox by raising the 
    ''' FindNode event when the user hits Enter
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub txtNodeName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtNodeName.KeyPress
        If e.KeyChar = ControlChars.Cr Then
            RaiseFindNode()
        End If
    End Sub ' txtNodeName_KeyPress

    Private Sub txtNodeName_TextChanged(sender As Object, e As EventArgs) Handles txtNodeName.TextChanged
        RaiseTextChanged()
    End Sub

    ''' <summary>
    ''' Call to raise the FindNode event
    ''' </summary>
    Private Sub RaiseFindNode()
        ' OnFindNodeEvent is the delegate behind OnFindNode, so with no subscriber no args are
        ' built and the label keeps its old count. RaiseEvent runs the handlers before returning,
        ' so a handler must write NumFoundItems into args for the label to show it.
        If OnFindNodeEvent IsNot Nothing Then
            Dim args As FindNodeEventArgs = MakeFindOptions()
            RaiseEvent OnFindNode(Me, args)
            SetNumItemsLabel(args.NumFoundItems)
        End If
    End Sub ' RaiseFindNode

    Private Sub RaiseTextChanged()
        ' Same as RaiseFindNode, but for OnTextChanged. It runs on every keystroke and option
        ' change, so handlers get a fresh args object each time.
        If OnTextChangedEvent IsNot Nothing Then
            Dim args As FindNodeEventArgs = MakeFindOptions()
            RaiseEvent OnTextChanged(Me, args)
            SetNumItemsLabel(args.NumFoundItems)
        End If
    End Sub

    Private Sub SetNumItemsLabel(ByVal numItems As Integer)
        Me.labNumItems.Text = Common.Util.UtilFuncs.MakePluralPhrase("Item", numItems, False, True) & " Found"
    End Sub

    ''' <summary>
    ''' Called when the user clicks on the Clear button to
    ''' clear the selected nodes
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub btnClear_Click(sender As Object, e As EventArgs) Handles btnClear.Click
        Me.Clear()
    End Sub ' btnClear_Click

    ''' <summary>
    ''' All four checkboxes share one handler, so any tick or untick raises OnTextChanged.
    ''' </summary>
    Private Sub ckb_CheckedChanged(sender As Object, e As EventArgs) Handles ckbMatchCase.CheckedChanged, ckbSearchNotes.CheckedChanged, ckbHasUnrel.CheckedChanged, ckbHasFragility.CheckedChanged
        RaiseTextChanged()
    End Sub

    Private Sub rb_CheckedChanged(sender As Object, e As EventArgs) Handles rbContains.CheckedChanged, rbWholeWord.CheckedChanged, rbBeginsWith.CheckedChanged, rbEndsWith.CheckedChanged
        ' Raise this event only when one of them is checked. Prevents duplicate calls.
        If CType(sender, RadioButton).Checked Then
            RaiseTextChanged()
        End If
    End Sub

    ''' <summary>
    ''' Runs when the control is shown, when it is hidden, and when the control itself gets focus,
    ''' so focus goes to the textbox with its text selected.
    ''' </summary>
    Private Sub ucFindNode_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged, Me.GotFocus
        Me.Activate()
    End Sub

#End Region ' Event Handlers

End Class ' ucFindNode
