Imports System.ComponentModel.DataAnnotations

Public Interface IUndoable

#Region "nested Action Type"

    ''' <summary>
    ''' Used to distinguiush the method being called within the Undo() and Redo() methods
    ''' </summary>
    Enum Action As Byte
        Undo
        Redo
    End Enum

#End Region 'nested Action Type

#Region "Description"

    ''' <summary>
    ''' Used as the line text in history summaries. A pack with one child and the same text as that
    ''' child gets no line of its own.
    ''' </summary>
    Property Description As String

#End Region 'Description

#Region "Can Undo/Redo"

    ReadOnly Property CanUndo As Boolean
    ReadOnly Property CanRedo As Boolean

#End Region 'Can Undo/Redo

#Region "IsStacked"
    ''' <summary>
    ''' An IUndoable is stacked if either all of its child Atoms are well as all of its UndoPacks.
    ''' </summary>
    Property IsStacked As Boolean
#End Region 'IsStacked

#Region "Disabled"
    ''' <summary>
    ''' While disabled for an action, running that action changes nothing, yet the step reports
    ''' success and moves on as if it had run.
    ''' </summary>
    Property Disabled(act As Action) As Boolean
#End Region 'Disabled

#Region "Undo and Redo"

    Function Undo() As Boolean
    Function Redo() As Boolean

#End Region 'Undo and Redo

#Region "Tag"

    Property Tag As Object

#End Region 'Tag

End Interface
