' Stands in for the EPC remote-execution client library (EPCRemoteDLL) through which the LSC model
' evaluator submits batches of trials to a compute server. That library and its server can't be had,
' so this client runs a job's trials on this machine: it connects only to a server address naming this
' machine, lays each job out under the user path, and runs every trial's commands with the system shell.

Imports System.IO

Namespace EPCRemoteDLL

    ''' <summary>State of a whole job.</summary>
    Public Enum eJobStatus
        Pending
        Running
        Complete
        Failed
        Canceled
    End Enum

    ''' <summary>State of one trial of a job.</summary>
    Public Enum eTrialStatus
        Pending
        Running
        Complete
        Failed
    End Enum

    ''' <summary>
    ''' What to run: the files each trial gets and the commands each trial runs. In file names and
    ''' commands, &lt;PATH&gt; stands for the job folder and &lt;TRIAL&gt; for the trial number (three digits).
    ''' </summary>
    Public Class JobRequest
        Public Property Name As String
        Public Property Tag As String
        Public Property Type As String
        Public Property NumberOfTrials As Integer
        Public Property Priority As Integer

        Friend ReadOnly InputFiles As New List(Of KeyValuePair(Of String, String))
        Friend ReadOnly Commands As New List(Of String)

        ''' <summary>Copies <paramref name="source"/> of the job folder to <paramref name="target"/> for each trial.</summary>
        Public Sub AddInputFile(source As String, target As String)
            InputFiles.Add(New KeyValuePair(Of String, String)(source, target))
        End Sub

        ''' <summary>Adds a command every trial runs, in the order added.</summary>
        Public Sub AddCommandTrial(command As String)
            Commands.Add(command)
        End Sub
    End Class

    ''' <summary>What one command of a trial left behind.</summary>
    Public Class RunDetails
        Public Property Command As String
        Public Property ExitCode As Integer
        Public Property ErrorStream As String
    End Class

    ''' <summary>One trial of a job.</summary>
    Public Class Trial
        Public Property ID As Integer
        Public Property Status As eTrialStatus
        Public Property TimeStarted As Date
        Public Property ErrorMessage As String = String.Empty
        Public ReadOnly Property RunDetails As New List(Of RunDetails)
    End Class

    ''' <summary>A submitted job and its trials.</summary>
    Public Class Job
        Public Property Request As JobRequest
        Public ReadOnly Property Trials As New List(Of Trial)
    End Class

    ''' <summary>Summary of a job's progress.</summary>
    Public Class JobHeader
        Public Property Message As String = String.Empty
        Public Property TrialComplete As Integer
        Public Property TrialFailed As Integer
    End Class

    ''' <summary>Client connection: submits one job at a time and reports on it.</summary>
    Public Class EPCSubmit

        Private _connStr As String
        Private _job As Job
        Private _runner As Threading.Tasks.Task
        Private _status As eJobStatus = eJobStatus.Pending
        Private _header As New JobHeader

        ''' <summary>True once connected to a server address naming this machine.</summary>
        Public ReadOnly Property IsOnline As Boolean

        ''' <summary>The folder under which the jobs of this user are laid out.</summary>
        Public ReadOnly Property UserPath As String
            Get
                Return Path.Combine(Path.GetTempPath(), "EPC", Environment.UserName)
            End Get
        End Property

        ''' <summary>
        ''' Connects to the server at <paramref name="connStr"/> (as in tcp://host:port/service); only
        ''' this machine can serve, so the connection holds when the host is this machine.
        ''' </summary>
        Public Sub ServerConnect(connStr As String)
            _connStr = connStr
            Dim host As String = String.Empty
            Dim uri As Uri = Nothing
            If connStr IsNot Nothing AndAlso Uri.TryCreate(connStr, UriKind.Absolute, uri) Then host = uri.Host
            _IsOnline = String.Equals(host, "localhost", StringComparison.OrdinalIgnoreCase) OrElse host = "127.0.0.1" OrElse
                        String.Equals(host, Environment.MachineName, StringComparison.OrdinalIgnoreCase)
        End Sub

        ''' <summary>Starts the job's trials; False when not connected or the request is empty.</summary>
        Public Function SubmitJob(req As JobRequest) As Boolean
            If Not IsOnline OrElse req Is Nothing OrElse req.NumberOfTrials <= 0 Then Return False
            _job = New Job With {.Request = req}
            For i As Integer = 1 To req.NumberOfTrials
                _job.Trials.Add(New Trial With {.ID = i, .Status = eTrialStatus.Pending})
            Next
            _status = eJobStatus.Running
            _runner = Threading.Tasks.Task.Run(Sub() RunJob(_job))
            Return True
        End Function

        ''' <summary>Blocks until the job has finished, checking every <paramref name="pollMs"/> milliseconds.</summary>
        Public Sub WaitForJobComplete(pollMs As Integer)
            If _runner Is Nothing Then Return
            Do Until _runner.Wait(Math.Max(1, pollMs))
            Loop
        End Sub

        ''' <summary>Refreshes <see cref="JobStatus"/> and <see cref="JobHeader"/> from the trials.</summary>
        Public Sub UpdateJobStatus()
            If _job Is Nothing Then Return
            Dim failed = _job.Trials.Where(Function(t) t.Status = eTrialStatus.Failed).Count()
            Dim done = _job.Trials.Where(Function(t) t.Status = eTrialStatus.Complete).Count()
            _header = New JobHeader With {.TrialFailed = failed, .TrialComplete = done,
                                          .Message = $"{done} of {_job.Trials.Count} trials complete, {failed} failed."}
            If _runner IsNot Nothing AndAlso Not _runner.IsCompleted Then
                _status = eJobStatus.Running
            Else
                _status = If(failed = _job.Trials.Count, eJobStatus.Failed, eJobStatus.Complete)
            End If
        End Sub

        Public ReadOnly Property JobDetail As Job
            Get
                Return _job
            End Get
        End Property

        Public ReadOnly Property JobStatus As eJobStatus
            Get
                Return _status
            End Get
        End Property

        Public ReadOnly Property JobHeader As JobHeader
            Get
                Return _header
            End Get
        End Property

        ''' <summary>Forgets the job and removes its folder.</summary>
        Public Sub DeleteJob()
            If _job Is Nothing Then Return
            WaitForJobComplete(50)
            Dim folder = JobFolder(_job.Request)
            If Directory.Exists(folder) Then Directory.Delete(folder, True)
            _job = Nothing
            _runner = Nothing
            _status = eJobStatus.Pending
            _header = New JobHeader
        End Sub

        Private Function JobFolder(req As JobRequest) As String
            Return If(Path.IsPathRooted(req.Name), req.Name, Path.Combine(UserPath, req.Name))
        End Function

        Private Sub RunJob(job As Job)
            Dim folder = JobFolder(job.Request)
            Directory.CreateDirectory(folder)
            For Each tr In job.Trials
                tr.TimeStarted = Date.Now
                tr.Status = eTrialStatus.Running
                Dim trialNum = tr.ID.ToString("000")
                Try
                    For Each inFile In job.Request.InputFiles
                        Dim src = Path.Combine(folder, inFile.Key)
                        Dim dst = Path.Combine(folder, inFile.Value.Replace("<TRIAL>", trialNum))
                        If Not String.Equals(src, dst, StringComparison.OrdinalIgnoreCase) Then File.Copy(src, dst, True)
                    Next
                    Dim ok As Boolean = True
                    For Each cmd In job.Request.Commands
                        Dim rd = RunCommand(cmd.Replace("<PATH>", folder).Replace("<TRIAL>", trialNum), folder)
                        tr.RunDetails.Add(rd)
                        If rd.ExitCode <> 0 Then
                            ok = False
                            tr.ErrorMessage = $"Command ""{rd.Command}"" ended with code {rd.ExitCode}."
                            Exit For
                        End If
                    Next
                    tr.Status = If(ok, eTrialStatus.Complete, eTrialStatus.Failed)
                Catch ex As Exception
                    tr.ErrorMessage = ex.Message
                    tr.Status = eTrialStatus.Failed
                End Try
            Next
        End Sub

        Private Shared Function RunCommand(command As String, workDir As String) As RunDetails
            Dim rd As New RunDetails With {.Command = command}
            Dim onWindows = Environment.OSVersion.Platform = PlatformID.Win32NT
            Dim psi As New ProcessStartInfo(If(onWindows, "cmd.exe", "/bin/sh"),
                                            If(onWindows, "/c " & command, "-c """ & command.Replace("""", "\""") & """")) With {
                .WorkingDirectory = workDir, .UseShellExecute = False, .RedirectStandardError = True,
                .RedirectStandardOutput = True, .CreateNoWindow = True}
            Try
                Using p = Process.Start(psi)
                    Dim errTask = p.StandardError.ReadToEndAsync()
                    p.StandardOutput.ReadToEnd()
                    p.WaitForExit()
                    rd.ErrorStream = errTask.Result
                    rd.ExitCode = p.ExitCode
                End Using
            Catch ex As Exception
                rd.ErrorStream = ex.Message
                rd.ExitCode = -1
            End Try
            Return rd
        End Function

    End Class

End Namespace
