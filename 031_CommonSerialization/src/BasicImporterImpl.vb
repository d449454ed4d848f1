Imports Common.Progress
Imports Common.Conversion
Imports Common.Properties
Imports Common.Logging

''' <summary>
''' Base Class Implementation of the <see cref="IImporter"/> Interface.
''' </summary>
Public MustInherit Class BasicImporterImpl
    Inherits BasicProgressMonitorable
    Implements IImporter

    Public Event OnNeedUserInput As IImporter.OnNeedUserInputEventHandler Implements IImporter.OnNeedUserInput
    Private _fmtGp As FileFormatGroup


    ''' <param name="fmtGp">Optional, unless the implementing instance is a generic type.  If that is the case,
    ''' then you MUST define a <see cref="FileFormatGroup"/> for the implementing class, and override
    ''' <see cref="IPersistanceSupporter.CustomProperty">CustomProperty</see>.  Failure to do so will result in
    ''' computing the value for each class instance indvidually.</param>
    Public Sub New(Optional fmtGp As FileFormatGroup = Nothing)
        _fmtGp = fmtGp
    End Sub

    Public MustOverride Function Import(fromFile As String) As Logging.Log Implements IImporter.Import
    Public ReadOnly Property FileFormatGroup As FileFormatGroup Implements IImporter.FileFormatGroup
        Get
            Return _fmtGp
        End Get
    End Property

    ''' <summary>
    ''' Raises the <see cref="OnNeedUserInput"/> event, communicating the given parameters to the event.
    ''' </summary>
    ''' <returns>The response from the user, or <see cref="Common.GUI.Util.GraphicalMessageManager.OperationResult.OK"/> if <see cref="OnNeedUserInput"/>
    ''' is not handled by the subscriber.</returns>
    ''' <inheritdoc cref="RaiseNeedUserInput(ByVal ImporterExporterInputArgs)"/>
    Protected Function RaiseNeedUserInput(msgLog As Log, allowedResponses As Common.GUI.Util.GraphicalMessageManager.Style, message As String, errLog As Log) As Common.GUI.Util.GraphicalMessageManager.OperationResult
        If OnNeedUserInputEvent IsNot Nothing Then
            Return RaiseNeedUserInput(New ImporterExporterInputArgs(msgLog, allowedResponses, message, errLog))
        Else
            Return Common.GUI.Util.GraphicalMessageManager.OperationResult.OK
        End If
    End Function

    ''' <summary>
    ''' Raises the <see cref="OnNeedUserInput"/> event.
    ''' </summary>
    ''' <param name="args">Args to be passed to the subscriber.</param>
    ''' <returns><paramref name="args"/>.<see cref="ImporterExporterInputArgs.Response"/>.</returns>
    Protected Function RaiseNeedUserInput(args As ImporterExporterInputArgs) As Common.GUI.Util.GraphicalMessageManager.OperationResult
        If args Is Nothing Then
            Return Common.GUI.Util.GraphicalMessageManager.OperationResult.OK
        ElseIf OnNeedUserInputEvent IsNot Nothing Then
            RaiseEvent OnNeedUserInput(Me, args)
            Return args.Response
        Else
            Return Common.GUI.Util.GraphicalMessageManager.OperationResult.OK
        End If
    End Function

End Class
