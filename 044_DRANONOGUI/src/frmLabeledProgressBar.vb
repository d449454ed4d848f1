Imports Common.Progress
Imports Common.Progress.GUI

''' <summary>
''' Represents a form with a progress bar and a label, used to visually display the progress of and information about a certain operation.
''' </summary>
Public Class frmLabeledProgressBar

#Region "Properties"

    Public Property ProgressMin As Integer
        Get
            Return pbProgress.Minimum
        End Get
        Set(value As Integer)
            pbProgress.Minimum = value
        End Set
    End Property

    Public Property ProgressMax As Integer
        Get
            Return pbProgress.Maximum
        End Get
        Set(value As Integer)
            pbProgress.Maximum = value
        End Set
    End Property

    Public ReadOnly Property ProgressValue As Integer
        Get
            Return pbProgress.Value
        End Get
    End Property

    Public Property Message As String
        Get
            Return labInfo.Text
        End Get
        Set(value As String)
            labInfo.Text = value
        End Set
    End Property

#End Region 'Properties

    ''' <summary>
    ''' Each call adds another close handler, so binding the same monitorable twice subscribes
    ''' twice.
    ''' </summary>
    Public Function BindMonitorable(monitorable As IProgressMonitorable) As ProgressBarBinder
        'set the close behavior
        AddHandler monitorable.ProgressChanged, AddressOf monitorable_ProgressChanged

        'return binder
        Return New ProgressBarBinder(monitorable, pbProgress)
    End Function

    Private Sub monitorable_ProgressChanged(sender As Object, args As ProgressChangedEventArgs)
        'figure out whether operation is complete from sender
        Dim monitorable = TryCast(sender, IProgressMonitorable)
        If monitorable IsNot Nothing Then
            'Check whether monitorable has known duration and is now complete
            If monitorable.HasKnownDuration AndAlso monitorable.Progress >= monitorable.Max Then
                ' Unhook first so that later progress events cannot queue a second close.
                RemoveHandler monitorable.ProgressChanged, AddressOf monitorable_ProgressChanged
                ' The event may be raised off the UI thread. BeginInvoke marshals Close onto it
                ' and runs it after this handler returns. If the form is already closed, there
                ' is nothing left to close.
                If Not Me.IsDisposed AndAlso Me.IsHandleCreated Then
                    Try
                        Me.BeginInvoke(Sub() Me.Close())
                    Catch ex As InvalidOperationException
                        ' The form was closed in the meantime.
                    End Try
                End If
            End If
        End If
    End Sub

    Sub New(Optional infoTxt As String = "", Optional progMax As Integer = 1, Optional progMin As Integer = 0, Optional progVal As Integer = 0)
        InitializeComponent()
        Me.labInfo.Text = infoTxt
        ' Value must lie within progMin..progMax, or setting it throws. With the defaults, the
        ' range is 0..1 and the value is 0.
        Me.pbProgress.Minimum = progMin
        Me.pbProgress.Maximum = progMax
        Me.pbProgress.Value = progVal
    End Sub

End Class
