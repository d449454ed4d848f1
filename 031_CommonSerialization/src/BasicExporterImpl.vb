Imports Common.Progress
Imports Common.Conversion
Imports Common.Properties
Imports Common.Logging

''' <summary>
''' Base Class Implementation of the <see cref="IExporter"/> Interface.
''' </summary>
Public MustInherit Class BasicExporterImpl
    Inherits BasicProgressMonitorable
    Implements IExporter

    Public Event OnNeedUserInput As IExporter.OnNeedUserInputEventHandler Implements IExporter.OnNeedUserInput
    Private _fmtGp As FileFormatGroup

    Public MustOverride Function Export(toFile As String) As Logging.Log Implements IExporter.Export
    Public ReadOnly Property FileFormatGroup As FileFormatGroup Implements IExporter.FileFormatGroup
        Get
            Return _fmtGp
        End Get
    End Property


    ''' <summary>
    ''' Must be called by derived classes from their constructors.
    ''' </summary>
    ''' <param name="fmtGp">The value of <see cref="FileFormatGroup"/> for this exporter.</param>
    Protected Sub SetFormatGroup(fmtGp As FileFormatGroup)
        Me._fmtGp = fmtGp
    End Sub

    ''' <summary>
    ''' Raises the <see cref="OnNeedUserInput"/> event, communicating the given parameters to the event.
    ''' </summary>
    ''' <param name="msgLog">Receives a log of the input.  Will be merged with <paramref name="errLog"/> after
    ''' the event is processed.  In any case, all errors and warnings in this log, and <paramref name="errLog"/>
    ''' will be reported using the <see cref="BasicMessageManager"/></param>
    ''' <param name="allowedResponses">The allowed response styles</param>
    ''' <param name="message">Provides any guage message to pass to the user.  This will be displayed in
    ''' a modal dialog box (such as <see cref="Common.GUI.Util.ErrorList"/> or <see cref="Common.GUI.Util.OKCancelDialog"/></param>
    ''' <param name="errLog">Provides a log of any errors that occurred in a prior step and require user input
    ''' before the step is continued.</param>
    ''' <returns>The response from the user, or <see cref="Common.GUI.Util.GraphicalMessageManager.OperationResult.OK"/> if <see cref="OnNeedUserInput"/>
    ''' is not handled by the subscriber.</returns>
    Protected Function RaiseNeedUserInput(msgLog As Log, allowedResponses As Common.GUI.Util.GraphicalMessageManager.Style,
                                       message As String, errLog As Log) As Common.GUI.Util.GraphicalMessageManager.OperationResult
        If OnNeedUserInputEvent IsNot Nothing Then
            Dim args As New ImporterExporterInputArgs(msgLog, allowedResponses, message, errLog)
            RaiseEvent OnNeedUserInput(Me, args)
            Return args.Response
        Else
            Return Common.GUI.Util.GraphicalMessageManager.OperationResult.OK
        End If
    End Function


    Public Sub New(Optional fmtGp As FileFormatGroup = Nothing)
        _fmtGp = fmtGp
    End Sub

End Class
