Imports Common.GUI.Util
Imports Common.Logging

''' <summary>
''' Defines the event arguments that the exporter sends when requesting
''' the developer + user do something.
''' </summary>
Public Class ImporterExporterInputArgs : Inherits EventArgs

    ''' <summary>
    ''' The message being sent to the interactor.
    ''' </summary>
    Public ReadOnly Property Message As String

    ''' <summary>
    ''' The log of messages being sent to the interactor.
    ''' </summary>
    Public ReadOnly Property Messages As Log

    ''' <summary>
    ''' The allowed responses to this message.
    ''' </summary>
    Public ReadOnly Property Responses As GraphicalMessageManager.Style

    ''' <summary>
    ''' The response that the developer chose.  Initially, this is set to
    ''' <see cref="GraphicalMessageManager.OperationResult.Yes"/>, but
    ''' the developer can change.
    ''' </summary>
    Public Property Response As GraphicalMessageManager.OperationResult

    ''' <summary>
    ''' Output field the interactor can use to insert custom information.
    ''' </summary>
    Public Property Answer As Object

    ''' <summary>
    ''' The log to put any errors into.
    ''' </summary>
    Public ReadOnly Property ErrorLog As Log

    ''' <summary>
    ''' Dumps all this information into a set of args.
    ''' </summary>
    ''' <param name="msgLog">The full set of output messages.</param>
    ''' <param name="allowedResponses">The set of allowed responses.</param>
    ''' <param name="message">The message being sent to the interactor.</param>
    ''' <param name="errors">The error log to put errors into.</param>
    Public Sub New(msgLog As Log, allowedResponses As GraphicalMessageManager.Style, message As String, errors As Log)
        ' Read-only auto properties can be assigned only here, through their backing fields.
        _Messages = msgLog
        ' Yes is the default, so a handler that never sets Response answers Yes. The default is
        ' not checked against allowedResponses, and Answer starts as Nothing.
        Response = GraphicalMessageManager.OperationResult.Yes
        _Responses = allowedResponses
        _Message = message
        _ErrorLog = errors
    End Sub

End Class
