''' <summary>
''' The SQL Server stand-in (stubs/SqlServerStandIn) that My.Settings' connection strings name, on
''' 127.0.0.1,14330: started here unless one runs, and ended with the test process.
''' </summary>
Friend Class SpecDbServer
    Friend Shared ReadOnly Root As String = FindRoot()
    Private Shared myServer As Process

    Private Shared Function FindRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.File.Exists(IO.Path.Combine(dir, "MDT.sln")) : dir = IO.Path.GetDirectoryName(dir) : End While
        Return dir
    End Function

    Private Shared Function PortOpen() As Boolean
        Try
            Using c As New Net.Sockets.TcpClient("127.0.0.1", 14330) : Return True : End Using
        Catch ex As Net.Sockets.SocketException
            Return False
        End Try
    End Function

    Friend Shared Sub Start()
        If PortOpen() Then Return
        myServer = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" --port 14330 --init ""{1}""",
            IO.Path.Combine(Root, "stubs/SqlServerStandIn/bin/Debug/SqlServerStandIn.exe"),
            IO.Path.Combine(Root, "038_MDT/src/Database/SpecificationDB.sql"))) With {.UseShellExecute = False})
        AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() If Not myServer.HasExited Then myServer.Kill()
        For i = 1 To 100 : If PortOpen() Then Exit For Else Threading.Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>Makes the specification database in a new folder (the stand-in builds a missing file
    ''' from its schema) and points the model's connection there, as the programs' start does; once a
    ''' test process, as the model's Driver keeps the database it started with.</summary>
    Friend Shared Function InitializeModelDB() As String
        Static dir As String
        If dir IsNot Nothing Then Return dir
        Start()
        dir = IO.Path.Combine(IO.Path.GetTempPath(), "mdt-test-" & Guid.NewGuid().ToString("N"))
        IO.Directory.CreateDirectory(dir)
        Using conn As New SqlClient.SqlConnection("Data Source=127.0.0.1,14330;AttachDbFilename=" & IO.Path.Combine(dir, "SpecificationDB.mdf") & ";User ID=mdt;Password=mdt")
            conn.Open()
        End Using
        MDT.UtilFuncs.InitializeDB(dir)
        Return dir
    End Function
End Class
