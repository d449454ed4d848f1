Imports System.IO
Imports System.Reflection
Imports System.Text

''' <summary>
''' Runs a Pyomo model script of the microgrid sizing capability on its data file with the chosen
''' solver and saves the solver results as JSON. The interpreter and the scripts are expected under a
''' "python" folder next to this assembly (as for the INP importer); where that folder holds no
''' interpreter, the one on the PATH is used. Where the interpreter has no Pyomo, the script is run
''' on its own with the same options (the stand-in model of stubs/MSC).
''' </summary>
Public Class PyomoEvaluator

    ''' <summary>
    ''' Raised for each line the solver run writes to its standard output or error.
    ''' </summary>
    Public Event OutputDataReceived(ByVal sender As PyomoEvaluator, ByVal args As String)

    Private ReadOnly _script As String
    Private ReadOnly _stdOut As New StringBuilder()

    Public Sub New(ByVal scriptName As String)
        _script = scriptName
    End Sub

    ''' <summary>The solver Pyomo hands the model to.</summary>
    Public Property Solver As MicrogridSizingCapability.Solvers = MicrogridSizingCapability.Solvers.CBC

    ''' <summary>Everything the last run wrote to its standard output and error.</summary>
    Public ReadOnly Property StdStr As String
        Get
            Return _stdOut.ToString()
        End Get
    End Property

    ''' <summary>The folder holding the interpreter and the model scripts.</summary>
    Public Shared ReadOnly Property PythonDirectory As String
        Get
            Return IO.Path.Combine(IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "python")
        End Get
    End Property

    ''' <summary>The folder the data files and the result files are written to.</summary>
    Public Shared ReadOnly Property DataDirectory As String
        Get
            Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "MDT", "MSC")
            Directory.CreateDirectory(dir)
            Return dir
        End Get
    End Property

    ''' <summary>The model script run by this evaluator.</summary>
    Public ReadOnly Property ScriptPath As String
        Get
            Return IO.Path.Combine(PythonDirectory, _script)
        End Get
    End Property

    Private Shared ReadOnly Property Interpreter As String
        Get
            For Each exe As String In {"python.exe", IO.Path.Combine("bin", "python3"), IO.Path.Combine("bin", "python")}
                Dim full As String = IO.Path.Combine(PythonDirectory, exe)
                If File.Exists(full) Then Return full
            Next
            Return If(Environment.OSVersion.Platform = PlatformID.Win32NT, "python.exe", "python3")
        End Get
    End Property

    ''' <summary>True when the interpreter can import Pyomo (probed once).</summary>
    Private Shared ReadOnly Property HasPyomo As Boolean
        Get
            If _hasPyomo Is Nothing Then
                Using p As Process = Process.Start(New ProcessStartInfo(Interpreter, "-c ""import pyomo""") With {.UseShellExecute = False, .CreateNoWindow = True, .RedirectStandardError = True})
                    p.StandardError.ReadToEnd()
                    p.WaitForExit()
                    _hasPyomo = (p.ExitCode = 0)
                End Using
            End If
            Return _hasPyomo.Value
        End Get
    End Property
    Private Shared _hasPyomo As Boolean? = Nothing

    ''' <summary>
    ''' Logs an error for each folder the runs need that is missing.
    ''' </summary>
    Public Shared Sub CheckStaticPaths(ByVal errLog As Log)
        If Not Directory.Exists(PythonDirectory) Then
            errLog.AddError("The python folder " & PythonDirectory & " holding the microgrid sizing model scripts does not exist.", Nothing)
        End If
        If Not Directory.Exists(DataDirectory) Then
            errLog.AddError("The data folder " & DataDirectory & " for the microgrid sizing model cannot be created.", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Solves the model on <paramref name="datPath"/> and writes the results to
    ''' <paramref name="outPath"/> as JSON. The run's output is kept in <see cref="StdStr"/>.
    ''' </summary>
    Public Sub Evaluate(ByVal prefix As String, ByVal outPath As String, ByVal datPath As String)
        If Not File.Exists(ScriptPath) Then Throw New Common.Exceptions.ApplicationError("Unable to find the model script " & ScriptPath & ".")
        If Not File.Exists(datPath) Then Throw New Common.Exceptions.ApplicationError("Unable to find the model data file " & datPath & ".")
        _stdOut.Clear()
        If File.Exists(outPath) Then File.Delete(outPath)

        Dim solverName As String = Common.Util.UtilFuncs.GetEnumDisplayValue(Of MicrogridSizingCapability.Solvers)(Solver, "ShortName")
        Dim startInfo As New ProcessStartInfo() With
        {
            .CreateNoWindow = True,
            .RedirectStandardError = True,
            .RedirectStandardOutput = True,
            .UseShellExecute = False,
            .WorkingDirectory = DataDirectory,
            .FileName = Interpreter,
            .Arguments = If(HasPyomo, "-m pyomo.scripting.pyomo_main solve ", """" & ScriptPath & """ ") & "--solver=" & solverName &
                         " --json --save-results=""" & outPath & """ " & If(HasPyomo, """" & ScriptPath & """ ", "") & """" & datPath & """"
        }

        Using proc As New Process With {.StartInfo = startInfo}
            AddHandler proc.OutputDataReceived, AddressOf OnData
            AddHandler proc.ErrorDataReceived, AddressOf OnData
            proc.Start()
            proc.BeginOutputReadLine()
            proc.BeginErrorReadLine()
            proc.WaitForExit()
            If proc.ExitCode <> 0 OrElse Not File.Exists(outPath) Then
                Throw New Common.Exceptions.ApplicationError("The microgrid sizing model run """ & prefix & """ failed (exit code " &
                                                             proc.ExitCode & "):" & Environment.NewLine & StdStr)
            End If
        End Using
    End Sub

    Private Sub OnData(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
        If e.Data Is Nothing Then Return
        SyncLock _stdOut
            _stdOut.AppendLine(e.Data)
        End SyncLock
        RaiseEvent OutputDataReceived(Me, e.Data)
    End Sub

End Class
